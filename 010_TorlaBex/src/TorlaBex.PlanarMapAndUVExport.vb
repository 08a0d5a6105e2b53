' Generates, mirrors and exports texture coordinates for the meshes in MeshCol, and picks how to
' treat a mesh by its name. Names containing "Mesh" use the OutP point grid (indices
' 0..ResolutionX by 0..ResolutionY) and its InP control grid. Names containing "3d" use the
' Positions and TextureCoordinates of Out3dsGeometry3D, and a name containing both goes through
' both branches. The planar mappers turn x/y positions into U/V, either against the WarpWidth by
' WarpHeight area or against the joint bounds of every mesh. The flip methods mirror either the
' whole grid, through CopyXYZVector, or only the U/V values, and ExportUVTemplate rasterises each
' triangle's U/V layout into an image file. The mapping and flip methods write only to the mesh
' named by CurrentMeshName.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.CvEnum
Imports BitmapProcessing
Imports Sellaza.Tools
Imports MathLibX
Imports Sellaza.Palettes
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Image
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports TorlaBex.Mesh
Imports TorlaBex.MeshItem


Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in two passes. The first gathers one bounding box, in warp pixel units, over every
    ''' mesh in MeshCol. The second normalises the current mesh's points into that box, so the
    ''' combined extent of all meshes fills 0..1. For example, with minx=100 and maxx=500, a point
    ''' at u=300 gets (300-100)/400 = 0.5.
    ''' </summary>
    Public Sub planarMapToBounds(Optional ByVal useInitValues As Boolean = False)
        ' These sentinels let the first real coordinate replace them. If no mesh contributes a
        ' point, they survive, and uw and vh below both come out as -2e10.
        Dim minx As Double = 10000000000.0
        Dim miny As Double = 10000000000.0
        Dim maxx As Double = -10000000000.0
        Dim maxy As Double = -10000000000.0
        Dim u, v As Double
        Dim ix, iy As Integer
        Dim wdu As Double
        Dim wdv As Double
        ' Height of the warp area in the 3d units used below, where the warp width spans 16 units
        ' centred on zero. For a 1920 by 1080 warp this is 1080/1920*16 = 9.
        Dim rat As Double = WarpHeight / WarpWidth * 16
        Dim sCurrentMeshName As String
        ' Saved because the loop calls SwitchObj for each mesh; the name is passed back to
        ' SwitchObj once the loop ends.
        sCurrentMeshName = CurrentMeshName

        For Each mi As MeshItem In MeshCol
            ' OutP is read right after this call, using this mesh's own ResolutionX and
            ' ResolutionY as limits.
            SwitchObj(mi.Name)
            '########################################################################
            'calculate bounds of all meshes

            If mi.Name.ToLower.Contains("mesh") Then
                For ix = 0 To mi.ResolutionX
                    For iy = 0 To mi.ResolutionY
                        If Not useInitValues Then
                            ' The row index is reversed here as in the second pass, but a min/max
                            ' scan gives the same result in any order.
                            u = OutP(ix, mi.ResolutionY - iy).x
                            v = OutP(ix, mi.ResolutionY - iy).y
                        Else
                            ' With useInitValues, the stored initial positions InitX/InitY are
                            ' used instead of the current x/y.
                            u = OutP(ix, mi.ResolutionY - iy).InitX
                            v = OutP(ix, mi.ResolutionY - iy).InitY
                        End If
                        If u > maxx Then maxx = u
                        If v > maxy Then maxy = v
                        If u < minx Then minx = u
                        If v < miny Then miny = v

                    Next
                Next
            End If
            If mi.Name.ToLower.Contains("3d") Then
                ' This branch reads the geometry of the mesh named by CurrentMeshName at this
                ' point of the loop.
                For ix = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                    ' Converts 3d units to warp pixels. X is scaled by WarpWidth/16, and Y is
                    ' negated and scaled by WarpHeight/rat, so that up in 3d becomes down in
                    ' pixels.
                    u = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).X / 16 * WarpWidth
                    v = (-1) * DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).Y / rat * WarpHeight


                    ' Adding half the warp size moves the origin from the centre to the corner.
                    ' With 1920 by 1080 and rat 9, X=-8 gives u=-960 and wdu=0, while Y=4.5 gives
                    ' v=-540 and wdv=0.
                    wdu = WarpWidth / 2 + u
                    wdv = WarpHeight / 2 + v

                    If wdu > maxx Then maxx = wdu
                    If wdv > maxy Then maxy = wdv
                    If wdu < minx Then minx = wdu
                    If wdv < miny Then miny = wdv
                Next
            End If
        Next
        SwitchObj(sCurrentMeshName)

        ' The joint extent of all meshes. If every point shares one x or one y, this is 0, and the
        ' divisions below give NaN or infinity.
        Dim uw As Double = maxx - minx
        Dim vh As Double = maxy - miny


        '########################################################################

        If CurrentMeshName.Contains("Mesh") Then
            ' Each point (ix, iy) takes its U/V from the position at row ResolutionY - iy, so the
            ' grid rows are reversed.
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    If Not useInitValues Then
                        u = OutP(ix, ResolutionY - iy).x
                        v = OutP(ix, ResolutionY - iy).y
                    Else
                        u = OutP(ix, ResolutionY - iy).InitX
                        v = OutP(ix, ResolutionY - iy).InitY
                    End If
                    'The U and V texture coordinates ()U=x,V=y) of each vertex are normalized between 0.0 and 1.0.
                    'The origin is in the lower left, with (0.0, 0.0) being the lowest left. (1.0, 1.0) is top right.
                    OutP(ix, iy).u = (u - minx) / uw
                    ' Example: with miny=50, vh=200 and v=150, this stores (150-50)/200 = 0.5.
                    OutP(ix, iy).v = (v - miny) / vh
                    ' Offsets are cleared so the new mapping is used as is, without earlier U/V
                    ' shifts.
                    OutP(ix, iy).uoffset = 0
                    OutP(ix, iy).voffset = 0
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then

            For ix = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                ' Shifting by +8 and +rat/2 puts the 3d origin at the warp corner. Then u/16 and 1
                ' - v/rat give a fraction of the full warp, which equals the pixel value from the
                ' first pass divided by the warp size.
                u = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).X + 8
                v = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).Y + rat / 2
                wdu = u / 16
                wdv = 1 - v / rat
                ' Rescales the full-warp fraction into the joint bounds, which are also converted
                ' to fractions. For example, X=0 gives wdu=0.5; with minx=480, uw=960 and
                ' WarpWidth=1920, the result is (0.5-0.25)/0.5 = 0.5.
                wdu = (wdu - minx / WarpWidth) / (uw / WarpWidth)
                wdv = (wdv - miny / WarpHeight) / (vh / WarpHeight)
                ' If the assignment throws, for instance when TextureCoordinates has fewer entries
                ' than Positions, the loop stops and the later coordinates keep their old values.
                Try
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(ix) = New System.Windows.Point(wdu, wdv)
                Catch ex As Exception
                    Exit For
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Maps x/y straight to U/V by dividing by the warp size, with no bounds pass. On a 1920 by
    ''' 1080 warp, a point at pixel (960, 540) gets (0.5, 0.5).
    ''' </summary>
    Public Sub planarMap(Optional ByVal useInitValues As Boolean = False)
        If CurrentMeshName.Contains("Mesh") Then
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    Dim u, v As Double
                    If Not useInitValues Then
                        ' As in planarMapToBounds, the rows are read reversed, so row iy receives
                        ' the position from row ResolutionY - iy.
                        u = OutP(ix, ResolutionY - iy).x
                        v = OutP(ix, ResolutionY - iy).y
                    Else
                        u = OutP(ix, ResolutionY - iy).InitX
                        v = OutP(ix, ResolutionY - iy).InitY
                    End If
                    OutP(ix, iy).u = u / WarpWidth
                    OutP(ix, iy).v = v / WarpHeight
                    OutP(ix, iy).uoffset = 0
                    OutP(ix, iy).voffset = 0
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then

            Dim u, v, t As Double

            ' With 16 units across the warp width, rat is the matching height in the same units.
            Dim rat As Double = WarpHeight / WarpWidth * 16

            For ix = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                ' Same conversion as the second pass of planarMapToBounds, but without rescaling
                ' to the joint bounds. X=-8 maps to t=0 and X=8 maps to t=1.
                u = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).X + 8
                v = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ix).Y + rat / 2
                t = u / 16
                v = 1 - v / rat
                ' Stops at the first coordinate that cannot be written; the earlier writes stay in
                ' place.
                Try
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(ix) = New System.Windows.Point(t, v)
                Catch ex As Exception
                    Exit For
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Copies every field of source into target. target is passed ByRef, so writes reach the array
    ''' element given even if XYZVector is a value type.
    ''' </summary>
    Private Sub CopyXYZVector(ByRef target As XYZVector, ByRef source As XYZVector, ByVal flipx As Boolean, ByVal flipy As Boolean)
        target.D3Dnx = source.D3Dnx
        target.D3Dny = source.D3Dny
        target.D3Dnz = source.D3Dnz
        target.D3Dx = source.D3Dx
        target.D3Dy = source.D3Dy
        target.D3Dz = source.D3Dz
        target.IDx = source.IDx
        target.IDy = source.IDy
        target.InitX = source.InitX
        target.InitY = source.InitY
        target.InitZ = source.InitZ
        target.ix = source.ix
        target.iy = source.iy
        target.iz = source.iz
        target.highlight = source.highlight
        target.NotInUse = source.NotInUse
        target.selected = source.selected
        target.softSelected = source.softSelected
        target.softSelectedDistance = source.softSelectedDistance
        target.Vertex3dsID = source.Vertex3dsID

        ' A flip mirrors the position about the warp width, negates the offset and mirrors U. For
        ' example, x=300 on a 1920 warp becomes 1620, and u=0.2 becomes 0.8.
        If Not flipx Then
            target.x = source.x
            target.xoffset = source.xoffset
            target.u = source.u
            target.uoffset = source.uoffset
        Else
            target.x = WarpWidth - source.x
            target.xoffset = -source.xoffset
            target.u = 1 - source.u
            target.uoffset = -source.uoffset
        End If
        If Not flipy Then
            target.y = source.y
            target.yoffset = source.yoffset
            target.v = source.v
            target.voffset = source.voffset
        Else
            target.y = WarpHeight - source.y
            target.yoffset = -source.yoffset
            target.v = 1 - source.v
            target.voffset = -source.voffset
        End If
        ' z and its offset are never mirrored.
        target.z = source.z
        target.zoffset = source.zoffset
    End Sub
    ''' <summary>
    ''' Mirrors the grid left to right. OutP is first copied into Temp, because flipping in place
    ''' would read points that had already been overwritten. With ResolutionX=10, column 2 then
    ''' receives column 8's point with its x and u mirrored.
    ''' </summary>
    Public Sub FlipMeshX()

        If CurrentMeshName.Contains("Mesh") Then
            '1. Temporary array
            Dim Temp(,) As XYZVector = New XYZVector(ResolutionX, ResolutionY) {}
            '2. Copy items
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    Temp(ix, iy) = New XYZVector
                    CopyXYZVector(Temp(ix, iy), OutP(ix, iy), False, False)
                Next
            Next
            '3. Operation :flip "temp" and copy the result to OutP
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    Dim tx As Integer
                    Dim ty As Integer
                    tx = ResolutionX - ix
                    ty = iy
                    CopyXYZVector(OutP(ix, iy), Temp(tx, ty), True, False)
                Next
            Next

            ' The InP control grid gets the same two-step treatment over indices 0..NX by 0..NY,
            ' so a surface evaluated from it later is mirrored as well.
            Dim Temp2(,) As XYZVector = New XYZVector(NX + 1, NY + 1) {}
            '2. Copy items
            For ix = 0 To NX
                For iy = 0 To NY
                    Temp2(ix, iy) = New XYZVector
                    CopyXYZVector(Temp2(ix, iy), InP(ix, iy), False, False)
                Next
            Next
            '3. Operation :flip "temp" and copy the result to InP
            For ix = 0 To NX
                For iy = 0 To NY
                    Dim tx As Integer
                    Dim ty As Integer
                    tx = NX - ix
                    ty = iy
                    CopyXYZVector(InP(ix, iy), Temp2(tx, ty), True, False)
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then
        End If
    End Sub
    ''' <summary>
    ''' The vertical counterpart of FlipMeshX: the row ResolutionY - iy is copied in with y, yoffset
    ''' and V mirrored, then InP is treated the same way over 0..NY.
    ''' </summary>
    Public Sub FlipMeshY()

        If CurrentMeshName.Contains("Mesh") Then
            '1. Temporary array
            Dim Temp(,) As XYZVector = New XYZVector(ResolutionX, ResolutionY) {}
            '2. Copy items
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    Temp(ix, iy) = New XYZVector
                    CopyXYZVector(Temp(ix, iy), OutP(ix, iy), False, False)
                Next
            Next
            '3. Operation :flip "temp" and copy the result to OutP
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    Dim tx As Integer
                    Dim ty As Integer
                    tx = ix
                    ty = ResolutionY - iy
                    CopyXYZVector(OutP(ix, iy), Temp(tx, ty), False, True)
                Next
            Next

            Dim Temp2(,) As XYZVector = New XYZVector(NX + 1, NY + 1) {}
            '2. Copy items
            For ix = 0 To NX
                For iy = 0 To NY
                    Temp2(ix, iy) = New XYZVector
                    CopyXYZVector(Temp2(ix, iy), InP(ix, iy), False, False)
                Next
            Next
            '3. Operation :flip "temp" and copy the result to InP
            For ix = 0 To NX
                For iy = 0 To NY
                    Dim tx As Integer
                    Dim ty As Integer
                    tx = ix
                    ty = NY - iy
                    CopyXYZVector(InP(ix, iy), Temp2(tx, ty), False, True)
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then
        End If
    End Sub
    ''' <summary>
    ''' Mirrors only U and leaves positions untouched, so calling it twice restores the original
    ''' values.
    ''' </summary>
    Public Sub FlipU()
        If CurrentMeshName.Contains("Mesh") Then
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    OutP(ix, iy).u = 1 - OutP(ix, iy).u
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then
            ' Any exception is swallowed. If one occurs partway through, the coordinates already
            ' processed stay flipped.
            Try
                Dim tmp As System.Windows.Point
                For i = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count - 1
                    tmp = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(i)
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(i) = New System.Windows.Point(1 - tmp.X, tmp.Y)
                Next
            Catch ex As Exception
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Same as FlipU but for V: each v becomes 1 - v.
    ''' </summary>
    Public Sub FlipV()

        If CurrentMeshName.Contains("Mesh") Then
            For ix = 0 To ResolutionX
                For iy = 0 To ResolutionY
                    OutP(ix, iy).v = 1 - OutP(ix, iy).v
                Next
            Next
        End If
        If CurrentMeshName.Contains("3d") Then
            Try
                Dim tmp As System.Windows.Point
                For i = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count - 1
                    tmp = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(i)
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(i) = New System.Windows.Point(tmp.X, 1 - tmp.Y)
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps U/V one-to-one to the grid index and rebuilds each point's position from the InP
    ''' control grid. For ResolutionX=4, column 1 gets u=0.25; the stored v is inverted, so row 0
    ''' gets v=1. If ResolutionX or ResolutionY is 0, the divisions give NaN or infinity.
    ''' </summary>
    Public Sub planarMap1to1()
        If CurrentMeshName.Contains("Mesh") Then
            Dim u, v As Double
            For ix = 0 To ResolutionX
                u = ix / ResolutionX
                For iy = 0 To ResolutionY
                    v = iy / ResolutionY
                    ' The position is zeroed because the Bezier sum below adds into it with +=.
                    OutP(ix, iy).x = 0
                    OutP(ix, iy).y = 0
                    OutP(ix, iy).z = 0
                    OutP(ix, iy).u = (ix * 1) / ResolutionX
                    OutP(ix, iy).v = 1 - (iy * 1) / ResolutionY


                    OutP(ix, iy).uoffset = 0
                    OutP(ix, iy).voffset = 0

                    Dim k0, k1 As Double

                    ' Evaluates a Bezier surface point as the sum of InP(i, j) weighted by
                    ' BezierBlend(i, u, NX) * BezierBlend(j, v, NY). Here v is the uninverted
                    ' iy/ResolutionY.
                    For i = 0 To NX
                        k0 = BezierBlend(i, u, NX)
                        For j = 0 To NY
                            k1 = BezierBlend(j, v, NY)
                            OutP(ix, iy).x += (InP(i, j).x * k0 * k1)
                            OutP(ix, iy).y += (InP(i, j).y * k0 * k1)
                            OutP(ix, iy).z += (InP(i, j).z * k0 * k1)
                        Next
                    Next
                    ' The stored per-point offsets are added after the surface evaluation, so
                    ' manual adjustments survive the remapping.
                    OutP(ix, iy).x += OutP(ix, iy).xoffset
                    OutP(ix, iy).y += OutP(ix, iy).yoffset
                    OutP(ix, iy).z += OutP(ix, iy).zoffset
                Next
            Next
        End If
        ' Maps each position linearly from the geometry's Bounds range to a..b, that is 0..1, then
        ' inverts V. For example, with Bounds.X=-2 and SizeX=4, a position at X=1 gives (1+2)/4 =
        ' 0.75.
        If CurrentMeshName.Contains("3d") Then
            Dim x1, y1, x2, y2, u1, v1 As Double
            Dim a, b As Double
            a = 0
            b = 1
            For i = 0 To DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                x1 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).X
                y1 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i).Y
                ' x2 and y2 are reused as the start and end of the current axis range; they are
                ' not a point. A zero-size axis makes the division give NaN or infinity.
                x2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.X
                y2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.X + DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.SizeX
                u1 = a + (x1 - x2) * ((b - a) / (y2 - x2))
                x2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.Y
                y2 = DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.Y + DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Bounds.SizeY
                v1 = a + (y1 - x2) * ((b - a) / (y2 - x2))
                v1 = 1 - v1
                Try
                    DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(i) = New System.Windows.Point(u1, v1)
                Catch ex As Exception
                    Exit For
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Searches the current mesh's Out3dsDoubleVectorList for an entry whose location and UV both
    ''' match exactly. It returns that entry's ID for the first match, or -1 if none matches. The
    ''' comparisons use exact Double equality, and And rather than AndAlso, so every comparison is
    ''' evaluated.
    ''' </summary>
    Private Function existsInCurrentMeshCol(ByVal inVector3D As Vector3D, ByVal inPoint As System.Windows.Point) As Integer
        For Each it As DVector3D In DirectCast(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsDoubleVectorList
            If (it.Location.X = inVector3D.X And it.Location.Y = inVector3D.Y And it.Location.Z = inVector3D.Z) _
                And (it.UV.X = inPoint.X And it.UV.Y = inPoint.Y) Then
                existsInCurrentMeshCol = it.ID
                Exit Function
            End If
        Next
        existsInCurrentMeshCol = -1
    End Function
    ''' <summary>
    ''' Draws U/V layouts into a new Width by Height bitmap and saves it to filename. When drawalpha
    ''' is set, the Black clear is skipped and the bitmap keeps its initial transparent pixels. With
    ''' ExportSelected only the current mesh is drawn; otherwise every mesh in MeshCol is drawn.
    ''' </summary>
    Public Sub ExportUVTemplate(ByVal Width As Integer, ByVal Height As Integer, ByVal filename As String, ByVal drawalpha As Boolean, ByVal drawlines As Boolean, ByVal drawpoints As Boolean, ByVal ExportSelected As Boolean)
        Dim m_width As Integer = Width
        Dim m_height As Integer = Height
        Dim m_filename As String = filename
        Dim nBmp As New System.Drawing.Bitmap(m_width, m_height)
        Dim ng As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(nBmp)
        If Not drawalpha Then
            ng.Clear(System.Drawing.Color.Black)
        End If
        ' SwitchObj is called on the current name before any drawing.
        SwitchObj(CurrentMeshName)

        If ExportSelected Then
            ExportUVDrawCurrentMesh(CurrentMeshName, ng, m_width, m_height, drawlines, drawpoints)
        Else
            For Each mi As MeshItem In MeshCol
                ExportUVDrawCurrentMesh(mi.Name, ng, m_width, m_height, drawlines, drawpoints)
            Next
        End If
        nBmp.Save(m_filename)
        ng.Dispose()
        nBmp.Dispose()
    End Sub
    ''' <summary>
    ''' Draws one mesh's triangles in U/V space, mapping U to pixel x and V to pixel y. Both
    ''' branches read TriangleIndices in groups of three, so a count that is not a multiple of three
    ''' makes the i+1 or i+2 lookup throw. Each outline is closed by going c, b, a, c.
    ''' </summary>
    Private Sub ExportUVDrawCurrentMesh(ByVal cMeshName As String, ByVal ng As System.Drawing.Graphics, ByVal m_width As Integer, ByVal m_height As Integer, ByVal drawlines As Boolean, ByVal drawpoints As Boolean)


        If cMeshName.Contains("3d") Then
            Dim tIDX1, tIDX2, tIDX3 As Integer

            For i = 0 To DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count - 1 Step 3

                tIDX1 = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i)
                tIDX2 = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i + 1)
                tIDX3 = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i + 2)

                Dim tp1 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(tIDX1)
                Dim tp2 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(tIDX2)
                Dim tp3 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(tIDX3)

                ' NaN coordinates are replaced by 0 so the pixel conversion below stays finite.
                If Double.IsNaN(tp1.X) Then tp1.X = 0
                If Double.IsNaN(tp1.Y) Then tp1.Y = 0
                If Double.IsNaN(tp2.X) Then tp2.X = 0
                If Double.IsNaN(tp2.Y) Then tp2.Y = 0
                If Double.IsNaN(tp3.X) Then tp3.X = 0
                If Double.IsNaN(tp3.Y) Then tp3.Y = 0

                Dim ax, ay, bx, by, cx, cy As Integer

                ' Coordinates are wrapped into 0..1 with Abs(x Mod 1) before scaling; the Double
                ' result is rounded when it is stored in an Integer. With a 512-pixel width, 1.25
                ' becomes 0.25 and lands at 128, and -0.25 also lands at 128.
                ax = Abs(tp1.X Mod 1) * m_width
                ay = Abs(tp1.Y Mod 1) * m_height
                bx = Abs(tp2.X Mod 1) * m_width
                by = Abs(tp2.Y Mod 1) * m_height
                cx = Abs(tp3.X Mod 1) * m_width
                cy = Abs(tp3.Y Mod 1) * m_height

                If drawpoints Then
                    ng.FillEllipse(System.Drawing.Brushes.White, ax - 1, ay - 1, 2, 2)
                    ng.FillEllipse(System.Drawing.Brushes.White, bx - 1, by - 1, 2, 2)
                    ng.FillEllipse(System.Drawing.Brushes.White, cx - 1, cy - 1, 2, 2)
                End If
                If drawlines Then
                    ' The outline is drawn only when all three unwrapped U values lie in [0, 1); V
                    ' is not checked. A triangle that needed wrapping still gets its points but no
                    ' outline.
                    If tp1.X < 1 And tp2.X < 1 And tp3.X < 1 And tp1.X >= 0 And tp2.X >= 0 And tp3.X >= 0 Then
                        Dim gPoints As System.Drawing.Point() = New System.Drawing.Point() {New System.Drawing.Point(cx, cy), New System.Drawing.Point(bx, by), New System.Drawing.Point(ax, ay), New System.Drawing.Point(cx, cy)}

                        ng.DrawLines(System.Drawing.Pens.White, gPoints)
                    End If
                End If

            Next
        End If
        ' Grid meshes are drawn from triangleMesh. Here U/V is not wrapped or cleaned of NaN, and
        ' points are drawn 4 pixels wide instead of 2.
        If cMeshName.Contains("Mesh") Then
            Dim tIDX1, tIDX2, tIDX3 As Integer
            For i = 0 To DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TriangleIndices.Count - 1 Step 3
                tIDX1 = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TriangleIndices(i)
                tIDX2 = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TriangleIndices(i + 1)
                tIDX3 = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TriangleIndices(i + 2)

                Dim tp1 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TextureCoordinates(tIDX1)
                Dim tp2 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TextureCoordinates(tIDX2)
                Dim tp3 As System.Windows.Point = DirectCast(MeshCol.Item(cMeshName), MeshItem).triangleMesh.TextureCoordinates(tIDX3)

                Dim ax, ay, bx, by, cx, cy As Integer

                ax = CInt(tp1.X * m_width)
                ay = CInt(tp1.Y * m_height)
                bx = CInt(tp2.X * m_width)
                by = CInt(tp2.Y * m_height)
                cx = CInt(tp3.X * m_width)
                cy = CInt(tp3.Y * m_height)

                If drawpoints Then
                    ng.FillEllipse(System.Drawing.Brushes.White, ax - 2, ay - 2, 4, 4)
                    ng.FillEllipse(System.Drawing.Brushes.White, bx - 2, by - 2, 4, 4)
                    ng.FillEllipse(System.Drawing.Brushes.White, cx - 2, cy - 2, 4, 4)
                End If
                If drawlines Then
                    ' Here the U test includes 1, so a triangle touching the right edge is still
                    ' outlined.
                    If tp1.X <= 1 And tp2.X <= 1 And tp3.X <= 1 And tp1.X >= 0 And tp2.X >= 0 And tp3.X >= 0 Then
                        Dim gPoints As System.Drawing.Point() = New System.Drawing.Point() {New System.Drawing.Point(cx, cy), New System.Drawing.Point(bx, by), New System.Drawing.Point(ax, ay), New System.Drawing.Point(cx, cy)}


                        ng.DrawLines(System.Drawing.Pens.White, gPoints)
                    End If
                End If
            Next
        End If

    End Sub
End Class
