' Projects the current 3D mesh through a camera into screen space and paints it as overlays. The
' camera fields feed RecalculateViewMatrix and RecalculateProjectionMatrix, which UpdateCam runs
' in that order before handing the results to WpfCam. The overlay methods multiply the two stored
' matrices into m_ViewProjection and map each projected point from the -1..1 range to pixels.
' Calc3dWireOverlay draws triangle edges and vertex markers into the WirePixels byte buffer
' through DrawWireLine, DrawWireCross, DrawWireSquare and SetWirePixel, then copies the buffer
' into wbitWire in one write. Cal3dsMeshGridOverlay instead paints vertex dots with GDI+ and turns
' that bitmap into a WPF image source.
Imports System.Collections.ObjectModel 'for editprofilescollection
Imports System.ComponentModel 'for Backgroundworker
Imports System.Xml 'for XML reading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Shell
Imports Microsoft.Win32
Imports Sellaza.Tools
Imports System.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Imaging


Partial Public Class TorlaBex
    Inherits Form

    'MainProgramVars
    'WPF CANVAS ELEMENTS
    'Wpf Camera settings
    Public WpfCam As MatrixCamera
    ''' <summary>
    ''' View and projection matrices use WPF's row-vector convention, so a point is transformed as
    ''' point * view * projection; both are rebuilt from the camera fields on every UpdateCam.
    ''' </summary>
    Private m_ViewMatrix, m_ViewRotationMatrix, m_ProjectionMatrix As Matrix3D
    Private m_ViewProjection As Matrix3D
    ''' <summary>
    ''' WirePixels is the CPU-side copy of wbitWire, laid out row by row with 4 bytes per pixel and
    ''' WarpWidth pixels per row, which is what SetWirePixel's addressing assumes.
    ''' </summary>
    Private wbitWire As WriteableBitmap
    Private WirePixels() As Byte
    ''' <summary>
    ''' Class-level scratch values reused by the wire drawing methods on every point and line, so
    ''' those methods share state and must not run interleaved.
    ''' </summary>
    Private _pt As Point3D
    Private _ptA As Point3D
    Private _ptB As Point3D
    Private _ptC As Point3D
    Private _x, _y As Single
    Private _stride As Integer
    Private _x1, _x2, _y1, _y2 As Single
    Private _aI, _bI, _cI As Integer
    Private _draw3Dwire As Boolean
    Private _xI, _yI, _xmax, _ymax As Double
    Private _AlphaAdr, _RedAdr, _GreenAdr, _BlueAdr As Integer

    ''' <summary>
    ''' The view must be rebuilt before the projection is pushed, and changesmade is only raised
    ''' when a camera exists to receive the matrices.
    ''' </summary>
    Public Sub UpdateCam()

        RecalculateViewMatrix()
        RecalculateProjectionMatrix()
        If WpfCam IsNot Nothing Then
            WpfCam.ViewMatrix = m_ViewMatrix
            WpfCam.ProjectionMatrix = m_ProjectionMatrix
            changesmade = True
        End If



    End Sub

    Public Sub RecalculateViewMatrix()
        ' Z is negated for both the position and the look target, flipping the camera into the
        ' handedness the matrix below expects; CamLook is used as a target point, not a direction.
        Dim position As New Windows.Media.Media3D.Vector3D(CamX, CamY, -CamZ)
        Dim lookDirection As New Windows.Media.Media3D.Vector3D(CamLookX, CamLookY, -CamLookZ)
        Dim upDirection As New Windows.Media.Media3D.Vector3D(0, 1, 0)

        ' The forward axis points from the camera to the target; if they coincide, or the forward
        ' axis is parallel to the fixed up vector, the normalized axes lose their direction and
        ' the matrix degenerates.
        Dim zaxis As Windows.Media.Media3D.Vector3D = lookDirection - position
        zaxis.Normalize()

        Dim xaxis As Windows.Media.Media3D.Vector3D = Windows.Media.Media3D.Vector3D.CrossProduct(upDirection, zaxis)
        xaxis.Normalize()

        ' zaxis and xaxis are unit length and perpendicular, so their cross product is already a
        ' unit vector and needs no Normalize.
        Dim yaxis As Windows.Media.Media3D.Vector3D = Windows.Media.Media3D.Vector3D.CrossProduct(zaxis, xaxis)

        ' The three axes go in as columns and the negated dot products as the translation row, so
        ' a world point lands in camera space with the camera at the origin looking along +Z.
        Me.m_ViewMatrix = New Windows.Media.Media3D.Matrix3D _
                                (xaxis.X, yaxis.X, zaxis.X, 0, _
                                 xaxis.Y, yaxis.Y, zaxis.Y, 0, _
                                 xaxis.Z, yaxis.Z, zaxis.Z, 0, _
                                 -Windows.Media.Media3D.Vector3D.DotProduct(xaxis, position), _
                                 -Windows.Media.Media3D.Vector3D.DotProduct(yaxis, position), _
                                 -Windows.Media.Media3D.Vector3D.DotProduct(zaxis, position), _
                                 1)


        ' rotation matrix
        Dim rotateRad As Double = CalcRadians(Cam_Roll)
        ' A rotation about the view's Z axis; multiplying it after the view matrix rolls the image
        ' around the line of sight by Cam_Roll degrees.
        Me.m_ViewRotationMatrix = New Windows.Media.Media3D.Matrix3D _
                                (Math.Cos(rotateRad), -Math.Sin(rotateRad), 0, 0, _
                                 Math.Sin(rotateRad), Math.Cos(rotateRad), 0, 0, _
                                 0, 0, 1, 0, _
                                 0, 0, 0, 1)

        ' Multiply with the roll rotation
        Me.m_ViewMatrix = Windows.Media.Media3D.Matrix3D.Multiply(m_ViewMatrix, m_ViewRotationMatrix)

    End Sub

    Public Sub RecalculateProjectionMatrix()
        ' The width is negated, so right minus left is negative and the X scale term comes out
        ' negative, mirroring the image horizontally.
        Dim width As Double = -GetPerspectiveWidth()
        Dim height As Double = GetPerspectiveHeight()

        ' Both offsets slide the whole frustum window sideways or vertically without changing its
        ' size, giving an off-axis projection.
        Dim left As Double = -(width / 2) - CalcSpatialValueCamOffset(Cam_Xoffset)
        Dim right As Double = (width / 2) - CalcSpatialValueCamOffset(Cam_Xoffset)
        Dim top As Double = -(height / 2) - CalcSpatialValueCamOffset(Cam_Yoffset)
        Dim bottom As Double = (height / 2) - CalcSpatialValueCamOffset(Cam_Yoffset)
        Dim zn As Double = CalcSpatialValueCamPlanes(Cam_NearPlane)
        Dim zf As Double = CalcSpatialValueCamPlanes(Cam_FarPlane)



        ' Off-center perspective with w taken from view Z: after the divide, depth zn maps to 0
        ' and zf to 1. With CamFov 90 and Cam_NearPlane 50, zn is 1 and width is -2, so the X
        ' scale is 2*1/-2 = -1. zn must differ from zf, and a near plane of zero makes the width
        ' zero so the scale terms divide by zero.
        Me.m_ProjectionMatrix = New Windows.Media.Media3D.Matrix3D _
            (2 * zn / (right - left), 0, 0, 0, _
             0, 2 * zn / (bottom - top), 0, 0, _
             (left + right) / (left - right), (bottom + top) / (top - bottom), zf / (zf - zn), 1, _
             0, 0, zn * zf / (zn - zf), 0)
    End Sub

    ''' <summary>
    ''' Overwrites the shared m_ViewProjection as a side effect; the Point3D multiply also divides
    ''' by w, so the result is in the -1..1 device range before it is scaled to WarpWidth by
    ''' WarpHeight.
    ''' </summary>
    Public Function CalcScreenPositionOf3DPoint(iPT As Windows.Media.Media3D.Point3D) As Windows.Point

        m_ViewProjection = Windows.Media.Media3D.Matrix3D.Multiply(m_ViewMatrix, m_ProjectionMatrix)

        Dim _pt As Windows.Media.Media3D.Point3D = _
            Windows.Media.Media3D.Point3D.Multiply(iPT, m_ViewProjection)

        ' X of -1 maps to pixel 0 and +1 to WarpWidth; Y is flipped so +1 lands on row 0. A point
        ' at device (0, 0) lands at the centre of the warp area.
        Dim x As Double = (_pt.X / 2 + 0.5) * WarpWidth
        Dim y As Double = (-_pt.Y / 2 + 0.5) * WarpHeight


        Return New Windows.Point(x, y)

    End Function

    ''' <summary>
    ''' Only acts when the current mesh name contains "3d"; the overlay is sized to the form rather
    ''' than to the warp area.
    ''' </summary>
    Public Sub Cal3dsMeshGridOverlay()
        If CurrentMeshName.Contains("3d") Then
            Me.m_ViewProjection = Windows.Media.Media3D.Matrix3D.Multiply(m_ViewMatrix, m_ProjectionMatrix)
            Dim _pt As Windows.Media.Media3D.Point3D
            Dim _x, _y As Single
            GC.Collect()
            Dim bmp As New Drawing.Bitmap(Me.Width, Me.Height) 'render to overlay image
            Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
            g.Clear(Drawing.Color.Transparent) 'paint transparent
            If doDrawMesh Then



                g.SmoothingMode = Drawing2D.SmoothingMode.None
                g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                ' This loop has an empty body, so the triangle indices are not used here.
                For i1 As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count - 1 Step 3

                Next
                ' Every position is projected; selected vertices, whose indices are stored as
                ' strings, get a 1x1 dot in VertexSelectedCol, and all others get a 2x2 red dot.
                For i2 As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                    _pt = Windows.Media.Media3D.Point3D.Multiply(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i2), m_ViewProjection)
                    _x = (_pt.X / 2 + 0.5) * bmp.Width
                    _y = (-_pt.Y / 2 + 0.5) * bmp.Height
                    If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(i2.ToString) Then
                        Using selBrush As New Drawing.SolidBrush(VertexSelectedCol)
                            g.FillRectangle(selBrush, _x, _y, 1, 1)
                        End Using
                    Else
                        g.FillRectangle(Drawing.Brushes.Red, _x, _y, 2, 2)
                    End If

                Next
            End If
            ' GetHbitmap creates a separate GDI bitmap that WPF copies from; DeleteObject releases
            ' it afterwards, since disposing bmp does not.
            Dim hBitMap As IntPtr = bmp.GetHbitmap
            imgMarkerOverlayBrush.ImageSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap( _
            hBitMap, IntPtr.Zero, System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
            g.Dispose()
            bmp.Dispose()

            DeleteObject(hBitMap)

        End If
    End Sub
    Public Sub Calc3dWireOverlay(updateSelectedOnly As Boolean)
        ' The buffer is cleared on every call, so whatever is not redrawn below disappears from
        ' the overlay.
        Array.Clear(WirePixels, 0, WirePixels.Length)


        If MeshCol.Contains(CurrentMeshName) Then ' has mesh?
            If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D IsNot Nothing Then 'is 3ds?
                ' Meshes under 10000 positions are always fully redrawn; only larger meshes honour
                ' updateSelectedOnly, which then leaves only triangles and vertices touching the
                ' selection.
                If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count < 10000 Then
                    updateSelectedOnly = False
                End If
            Else
                ' With no 3ds geometry, or no mesh under the current name, the cleared buffer is
                ' still written so the old wire overlay is erased.
                _stride = (wbitWire.PixelWidth * wbitWire.Format.BitsPerPixel / 8)
                wbitWire.WritePixels(New Windows.Int32Rect(0, 0, WarpWidth, WarpHeight), WirePixels, _stride, 0, 0) ' store changes
                Return
            End If
        Else
            _stride = (wbitWire.PixelWidth * wbitWire.Format.BitsPerPixel / 8)
            wbitWire.WritePixels(New Windows.Int32Rect(0, 0, WarpWidth, WarpHeight), WirePixels, _stride, 0, 0) ' store changes
            Return
        End If


        If MuteWire3ds = False Then
            If CurrentMeshName.Contains("3d") Then
                Me.m_ViewProjection = Windows.Media.Media3D.Matrix3D.Multiply(m_ViewMatrix, m_ProjectionMatrix)
                If doDrawMesh Then
                    ' TriangleIndices holds three vertex indices per triangle, so i advances by 3
                    ' and reads i, i+1 and i+2.
                    For i As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count - 1 Step 3
                        _draw3Dwire = False
                        _aI = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i)
                        _bI = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i + 1)
                        _cI = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(i + 2)
                        If updateSelectedOnly Then
                            If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(_aI.ToString) Or _
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(_bI.ToString) Or _
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(_cI.ToString) Then
                                _draw3Dwire = True
                            End If
                        Else
                            _draw3Dwire = True
                        End If

                        If _draw3Dwire Then
                            ' Only triangles that pass this check are drawn; the rest are skipped
                            ' entirely, not just some of their edges.
                            If CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera(_aI, _bI, _cI) Then
                                _ptA = Windows.Media.Media3D.Point3D.Multiply(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(_aI), m_ViewProjection)
                                _ptB = Windows.Media.Media3D.Point3D.Multiply(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(_bI), m_ViewProjection)
                                _ptC = Windows.Media.Media3D.Point3D.Multiply(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(_cI), m_ViewProjection)
                                ' No clipping against the near plane is done, so points near or
                                ' behind the camera can project to huge or non-finite values;
                                ' WireCoordFits rejects an edge whose endpoints could overflow the
                                ' Integer conversion.
                                _x1 = (_ptA.X / 2 + 0.5) * WarpWidth
                                _y1 = (-_ptA.Y / 2 + 0.5) * WarpHeight
                                _x2 = (_ptB.X / 2 + 0.5) * WarpWidth
                                _y2 = (-_ptB.Y / 2 + 0.5) * WarpHeight
                                ' draw triangle A to B
                                If WireCoordFits(_x1) And WireCoordFits(_y1) And WireCoordFits(_x2) And WireCoordFits(_y2) Then
                                    DrawWireLine(CInt(_x1), CInt(_y1), CInt(_x2), CInt(_y2), 255, 255, 255) 'draw triangle        
                                End If

                                ' Second edge, from corner B to corner C, reusing the same scratch
                                ' fields as the first edge.
                                _x1 = (_ptB.X / 2 + 0.5) * WarpWidth
                                _y1 = (-_ptB.Y / 2 + 0.5) * WarpHeight
                                _x2 = (_ptC.X / 2 + 0.5) * WarpWidth
                                _y2 = (-_ptC.Y / 2 + 0.5) * WarpHeight
                                If WireCoordFits(_x1) And WireCoordFits(_y1) And WireCoordFits(_x2) And WireCoordFits(_y2) Then
                                    DrawWireLine(CInt(_x1), CInt(_y1), CInt(_x2), CInt(_y2), 255, 255, 255) 'draw triangle        
                                End If
                                'draw triangle C to A
                                _x1 = (_ptC.X / 2 + 0.5) * WarpWidth
                                _y1 = (-_ptC.Y / 2 + 0.5) * WarpHeight
                                _x2 = (_ptA.X / 2 + 0.5) * WarpWidth
                                _y2 = (-_ptA.Y / 2 + 0.5) * WarpHeight
                                If WireCoordFits(_x1) And WireCoordFits(_y1) And WireCoordFits(_x2) And WireCoordFits(_y2) Then
                                    DrawWireLine(CInt(_x1), CInt(_y1), CInt(_x2), CInt(_y2), 255, 255, 255) 'draw triangle        
                                End If
                            End If
                        End If
                    Next
                End If

                ' Vertex markers are drawn after the edges, so they sit on top of any wire lines
                ' in the same pixels.
                If doDrawVertexCross Or doDrawVertexBounds Then


                    For i As Integer = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                        _draw3Dwire = False
                        If updateSelectedOnly Then
                            If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(i.ToString) Then
                                _draw3Dwire = True
                            End If
                        Else
                            _draw3Dwire = True
                        End If

                        If _draw3Dwire Then
                            ' This overload takes a single vertex index, so a vertex is marked
                            ' only if it passes the check.
                            If CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera(i) Then
                                _pt = Windows.Media.Media3D.Point3D.Multiply(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(i), m_ViewProjection)
                                ' X is held to the view and Y to twice its height, so the
                                ' Integer conversion cannot overflow. Rows outside the area are
                                ' dropped by SetWirePixel.
                                If _pt.X > -1 And _pt.X < 1 And _pt.Y > -2 And _pt.Y < 2 Then
                                    _x = (_pt.X / 2 + 0.5) * WarpWidth
                                    _y = (-_pt.Y / 2 + 0.5) * WarpHeight
                                    ' Selected vertices are marked only when doDrawVertexBounds is
                                    ' on: white cross and square for selected, yellow for soft
                                    ' selected. If both flags are set the yellow is drawn last and
                                    ' wins. Unselected vertices get a red cross only when
                                    ' doDrawVertexCross is on.
                                    If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(i.ToString) Then
                                        If doDrawVertexBounds Then
                                            If CType(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Item(i.ToString), XYZVector).selected Then
                                                DrawWireCross(_x, _y, 255, 255, 255, 2)
                                                DrawWireSquare(_x, _y, 255, 255, 255, 8)
                                            End If
                                            If CType(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Item(i.ToString), XYZVector).softSelected Then
                                                DrawWireCross(_x, _y, 255, 255, 0, 2)
                                                DrawWireSquare(_x, _y, 255, 255, 0, 8)
                                            End If
                                        End If
                                    Else
                                        If doDrawVertexCross Then
                                            DrawWireCross(_x, _y, 255, 0, 0, 2)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' The stride is the byte length of one bitmap row, for example 1920 * 32 / 8 = 7680 at 32
        ' bits per pixel. It must equal WarpWidth * 4 for the buffer layout used by SetWirePixel
        ' to line up.
        _stride = (wbitWire.PixelWidth * wbitWire.Format.BitsPerPixel / 8)
        wbitWire.WritePixels(New Windows.Int32Rect(0, 0, WarpWidth, WarpHeight), WirePixels, _stride, 0, 0) 'render

    End Sub
    ''' <summary>
    ''' Steps one pixel at a time along whichever axis spans farther and interpolates the other, so
    ''' no gaps appear. From (0,0) to (4,2), X runs 0..4 and Y is 0, 0.5, 1, 1.5, 2, which Integer
    ''' conversion rounds to 0, 0, 1, 2, 2. Equal endpoints draw nothing.
    ''' </summary>
    Private Sub DrawWireLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, red As Byte, green As Byte, blue As Byte)
        _xmax = x2 - x1
        _ymax = y2 - y1
        If Math.Abs(_xmax) > Math.Abs(_ymax) Then
            If _xmax <> 0 Then
                For x As Integer = 0 To CInt(_xmax) Step Math.Sign(_xmax)
                    _xI = x1 + (x)
                    _yI = y1 + (((_ymax * x) / _xmax))
                    SetWirePixel(_xI, _yI, red, green, blue)
                    ' Caps a single line at about 100000 steps, bounding the work for very long
                    ' edges.
                    If Math.Abs(x) > 100000 Then
                        Exit For
                    End If
                Next
            End If
        Else
            If _ymax <> 0 Then
                For y As Integer = 0 To CInt(_ymax) Step Math.Sign(_ymax)
                    _yI = y1 + y
                    _xI = x1 + (((_xmax * y) / _ymax))
                    SetWirePixel(_xI, _yI, red, green, blue)
                    If Math.Abs(y) > 100000 Then
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a plus sign with arms of size pixels each way, so size 2 gives a 5 by 5 cross; the
    ''' centre pixel is written twice.
    ''' </summary>
    Private Sub DrawWireCross(x As Integer, y As Integer, red As Byte, green As Byte, blue As Byte, size As Integer)


        For i As Integer = (-size) To size
            SetWirePixel(x + i, y, red, green, blue)
            SetWirePixel(x, y + i, red, green, blue)
        Next

    End Sub
    ''' <summary>
    ''' Draws a square outline centred on the point; size / 2 is a Double that is converted back to
    ''' Integer, so size 8 spans from x-4 to x+4, nine pixels per side.
    ''' </summary>
    Private Sub DrawWireSquare(x As Integer, y As Integer, red As Byte, green As Byte, blue As Byte, size As Integer)

        For i As Integer = 0 To size
            SetWirePixel(x - (size / 2) + i, y - (size / 2), red, green, blue)
            SetWirePixel(x - (size / 2) + i, y + (size / 2), red, green, blue)
            SetWirePixel(x - (size / 2), y - (size / 2) + i, red, green, blue)
            SetWirePixel(x + (size / 2), y - (size / 2) + i, red, green, blue)
        Next

    End Sub
    ''' <summary>
    ''' Pixels outside the warp area are dropped silently, which lets callers pass unclipped
    ''' coordinates.
    ''' </summary>
    Private Sub SetWirePixel(x As Integer, y As Integer, red As Byte, green As Byte, blue As Byte)
        If y >= 0 And y < WarpHeight And x >= 0 And x < WarpWidth Then

            ' Each pixel starts at 4 * (y * WarpWidth + x); at WarpWidth 1920, x 10 and y 2 that
            ' is 15400. Bytes 0, 1 and 2 receive blue, green and red, and byte 3 is set to 255, so
            ' drawn pixels are opaque while the cleared background stays at zero.
            _AlphaAdr = (y * (WarpWidth * 4) + (x * 4))
            _BlueAdr = ((y * (WarpWidth * 4) + ((x * 4) + 1)))
            _GreenAdr = ((y * (WarpWidth * 4) + ((x * 4) + 2)))
            _RedAdr = ((y * (WarpWidth * 4) + ((x * 4) + 3)))

            ' These checks keep the write inside WirePixels even if the buffer is shorter than
            ' WarpWidth * WarpHeight * 4.
            If _AlphaAdr >= 0 And _AlphaAdr < WirePixels.Length Then
                WirePixels(_AlphaAdr) = blue
            End If
            If _BlueAdr >= 0 And _BlueAdr < WirePixels.Length Then
                WirePixels(_BlueAdr) = green
            End If
            If _GreenAdr >= 0 And _GreenAdr < WirePixels.Length Then
                WirePixels(_GreenAdr) = red
            End If
            If _RedAdr >= 0 And _RedAdr < WirePixels.Length Then
                WirePixels(_RedAdr) = 255
            End If
        End If
    End Sub
   
    ''' <summary>
    ''' Linear scale from the offset setting to projection-window units: 250 gives 1.0.
    ''' </summary>
    Private Function CalcSpatialValueCamOffset(value As Double) As Double


        Return value * 0.004
      
    End Function

    ''' <summary>
    ''' Linear scale from the plane setting to depth units: 50 gives 1.0.
    ''' </summary>
    Private Function CalcSpatialValueCamPlanes(value As Double) As Double
        Return value / 50
    End Function

    Private Function WireCoordFits(value As Single) As Boolean
        ' Keeps a coordinate, and the span between two of them, inside the Integer range.
        ' NaN and the infinities fail the comparison too.
        Return Math.Abs(value) < Integer.MaxValue / 2
    End Function

    ''' <summary>
    ''' Degrees to radians: 180 gives pi. CalcDegrees below is its exact inverse.
    ''' </summary>
    Public Function CalcRadians(value As Double) As Double
        Return ((value) / 180) * (Math.PI)
    End Function

    Public Function CalcDegrees(value As Double) As Double
        Return (value) * 180 / Math.PI
    End Function

   
    ''' <summary>
    ''' Width of the frustum at the near plane, 2 * zn * tan(fov / 2), with CamFov in degrees; a 90
    ''' degree field of view with near plane 50 gives 2.
    ''' </summary>
    Private Function GetPerspectiveWidth() As Double
        Return CalcSpatialValueCamPlanes(Cam_NearPlane) * Math.Tan((CalcRadians(CamFov) / 2)) * 2

    End Function
    ''' <summary>
    ''' Height is the near-plane width divided by the aspect ratio times Cam_AspectMod: with 1600 by
    ''' 900 and a modifier of 1, 2 / 1.777 gives 1.125.
    ''' </summary>
    Private Function GetPerspectiveHeight() As Double
        Dim Ratio As Double = CamWidth / CamHeight
        Dim height As Double = Cam_AspectMod * Ratio
        Return GetPerspectiveWidth() / height

    End Function

End Class
