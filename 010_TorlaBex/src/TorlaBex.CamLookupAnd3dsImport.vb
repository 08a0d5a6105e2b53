' Builds a lookup table that maps texture pixels to camera pixels by hit-testing each camera pixel
' against a textured mesh in a WPF 3D viewport, imports 3DS models and cameras into the editor's
' mesh list, and provides small geometry helpers. ExportCamLookUp sends every camera pixel through
' calculateTexCoord, which turns the viewport hit's barycentric weights into a texture pixel, and
' then writes the inverted mapping to a binary file. Load3ds scales the model it reads, then
' either merges all geometry into one mesh or adds each part on its own, and hands cameras to the
' toolbox. Export and import share form state such as CamSize, triangleMesh, MeshIndex,
' CurrentMeshName and the toolbox controls, and the export checks StopExporting between pixels.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Management
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.UI
Imports Emgu.Util
Imports Microsoft.Win32
Imports Sellaza.Tools.Extensions
Imports Sellaza.Misc.interop

Imports Elvozo.Reader3ds
Imports Elvozo.Assimp
Imports Elvozo.Common.Cameras
Imports Elvozo.Common
Imports Elvozo.Meshes
Imports Elvozo.Visuals
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Media.Media3D
Imports System.Drawing.Image

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scratch state that calculateTexCoord overwrites on every call: the last viewport hit, its
    ''' mesh-specific form, and the texture coordinates of the three vertices of the triangle that
    ''' was hit.
    ''' </summary>
    Private m_hitResult As System.Windows.Media.HitTestResult
    Private m_meshHitResult As RayMeshGeometry3DHitTestResult
    Private m_texCoord1 As Point
    Private m_texCoord2 As Point
    Private m_texCoord3 As Point

    Private _mainReader3ds As Elvozo.Reader3ds

    ''' <summary>
    ''' Fills a texture-sized table so that each texture pixel holds the camera pixel that landed on
    ''' it, then saves it. Progress runs in 2% steps, and the loop can be stopped between pixels
    ''' through StopExporting.
    ''' </summary>
    Public Sub ExportCamLookUp()
        Dim startTime As DateTime
        Dim ystart As Integer
        Dim yend As Integer
        Dim xstart As Integer
        Dim xend As Integer
        Dim x, y As Integer

        ' ExportingCamLookup stays True while the pixel loop runs and is cleared on the cancel,
        ' finish and dialog-cancel paths below.
        ExportingCamLookup = True
        changesmade = True
        ' A stop asked for before this export, such as Escape to deselect, is not this export's.
        StopExporting = False

        ' The toolbox controls are locked because DoEvents inside the loop still lets user input
        ' through; they are unlocked again on every path that leaves the loop normally.
        General.toolbox.TabControl1.Enabled = False
        General.toolbox.MenuStrip1.Enabled = False
        General.toolbox.ToolStrip1.Enabled = False
        General.toolbox.ProgressBar1.Visible = True
        General.toolbox.Panel1.BringToFront()
        General.toolbox.ProgressBar1.Value = 0

        sfile.Filter = "Camera Calibration (*.dat)|*.dat"
        sfile.FileName = ""
        If sfile.ShowDialog = Windows.Forms.DialogResult.OK Then

            startTime = Now()

            ystart = 0
            yend = CamSize.Height
            xstart = 0
            xend = CamSize.Width

            Dim tempint As Integer = 0
            Dim maxint As Integer = CamSize.Width * CamSize.Height
            Dim proz As Double = 2
            Dim tx As Integer
            Dim ty As Integer
            ' The table is indexed by texture pixel (tx, ty), not by camera pixel. Cells that no
            ' camera pixel reaches keep the default (0, 0), and when several camera pixels land on
            ' the same texture pixel, the last one in row order wins.
            Dim tempout(CamSize.Width - 1, CamSize.Height - 1) As System.Drawing.Point
            Dim tempcoord As Point
            For y = ystart To CamSize.Height - 1
                For x = xstart To CamSize.Width - 1
                    ' Runs once per pixel so the UI keeps painting and a stop request can set
                    ' StopExporting before the check below.
                    System.Windows.Forms.Application.DoEvents()
                    tempcoord = calculateTexCoord(x, y)
                    tx = CInt(tempcoord.X)
                    ty = CInt(tempcoord.Y)

                    ' A miss comes back from calculateTexCoord as (0, 0), and the clamps move it
                    ' to (1, 1). Because the lower clamp goes to 1 and not 0, row 0 and column 0
                    ' of the table are never written.
                    If (ty <= 0) Then
                        ty = 1
                    End If

                    If (tx <= 0) Then
                        tx = 1
                    End If

                    If (tx >= CamSize.Width) Then
                        tx = CamSize.Width - 1
                    End If

                    If (ty >= CamSize.Height) Then
                        ty = CamSize.Height - 1
                    End If

                    tempout(tx, ty) = New System.Drawing.Point(x, y)
                    tempint = tempint + 1
                    ' Example: with a 100x100 camera, maxint is 10000; after 201 pixels the ratio
                    ' is 2.01% > 2, so proz becomes 4 and the bar shows 4. It moves again only
                    ' once 4% is passed.
                    If tempint / maxint * 100 > proz Then
                        proz = proz + 2
                        General.toolbox.ProgressBar1.Value = proz
                    End If

                    ' Cancelling restores the UI and returns without writing, so no partial file
                    ' is created.
                    If StopExporting Then
                        StopExporting = False
                        General.toolbox.TabControl1.Enabled = True
                        General.toolbox.MenuStrip1.Enabled = True
                        General.toolbox.ToolStrip1.Enabled = True
                        General.toolbox.ProgressBar1.Visible = False
                        ExportingCamLookup = False
                        General.toolbox.Panel1.SendToBack()
                        Exit Sub
                    End If
                Next
            Next

            ExportingCamLookup = False

            Dim tempstream As FileStream = Nothing
            Dim exportSaved As Boolean = False

            Try
                ' File layout: Int32 width, Int32 height, then for each row y and each column x
                ' the camera X and Y as two Int32 values. A 640x480 table therefore takes 8 +
                ' 640*480*8 = 2,457,608 bytes.
                tempstream = New FileStream(sfile.FileName, FileMode.Create)
                Dim writer As New BinaryWriter(tempstream)
                writer.Write(CamSize.Width)
                writer.Write(CamSize.Height)

                For y = ystart To CamSize.Height - 1
                    For x = xstart To CamSize.Width - 1
                        writer.Write(tempout(x, y).X)
                        writer.Write(tempout(x, y).Y)
                    Next
                Next
                ' Closing the writer also closes the FileStream under it, so the stream only needs
                ' explicit disposal on the error path.
                writer.Close()
                exportSaved = True
            Catch ex As Exception
                ' On a write error the stream is released and the exception text is shown;
                ' exportSaved stays False, so the success message is skipped.
                If tempstream IsNot Nothing Then
                    Try
                        tempstream.Dispose()
                    Catch
                    End Try
                End If
                Sellaza.Tools.Ui.MsgBox.Show(ex.ToString, Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try

            Dim spentTime = Now() - startTime

            If exportSaved Then
                Sellaza.Tools.Ui.MsgBox.Show("Export Done!", "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
            General.toolbox.TabControl1.Enabled = True
            General.toolbox.MenuStrip1.Enabled = True
            General.toolbox.ToolStrip1.Enabled = True
            General.toolbox.ProgressBar1.Visible = False

            General.toolbox.Panel1.SendToBack()
        Else
            StopExporting = False
            ExportingCamLookup = False
            General.toolbox.TabControl1.Enabled = True
            General.toolbox.MenuStrip1.Enabled = True
            General.toolbox.ToolStrip1.Enabled = True
            General.toolbox.ProgressBar1.Visible = False

            General.toolbox.Panel1.SendToBack()
        End If
    End Sub

    ''' <summary>
    ''' Maps camera pixel (ix, iy) to a texture pixel by hit-testing the viewport and interpolating
    ''' the triangle's texture coordinates. It returns Nothing, which is (0, 0) for a Point, when
    ''' nothing is hit or the hit is not triangleMesh.
    ''' </summary>
    Public Function calculateTexCoord(ix As Integer, iy As Integer) As Point

        ' Centers the camera frame inside the warp viewport. Example: WarpWidth 1920 and
        ' CamSize.Width 1280 put camera x = 0 at viewport x = 320.
        m_location = New Point(ix + WarpWidth / 2 - CamSize.Width / 2, iy + WarpHeight / 2 - CamSize.Height / 2)

        m_hitResult = System.Windows.Media.VisualTreeHelper.HitTest(VP3d, m_location)

        If Not m_hitResult Is Nothing Then
            m_meshHitResult = CType(m_hitResult, RayMeshGeometry3DHitTestResult)
            ' Only hits on triangleMesh count; a hit on any other mesh falls through to the
            ' Nothing return.
            If m_meshHitResult.MeshHit Is triangleMesh Then
                Me.m_texCoord1 = triangleMesh.TextureCoordinates(m_meshHitResult.VertexIndex1)
                Me.m_texCoord2 = triangleMesh.TextureCoordinates(m_meshHitResult.VertexIndex2)
                Me.m_texCoord3 = triangleMesh.TextureCoordinates(m_meshHitResult.VertexIndex3)

                ' The three vertex weights are barycentric and sum to 1. Example: weights 0.5,
                ' 0.25, 0.25 with texture X values 0, 1, 0 give 0.25, which times a width of 1280
                ' gives texture pixel 320.
                Return New Point((m_meshHitResult.VertexWeight1 * Me.m_texCoord1.X + m_meshHitResult.VertexWeight2 * Me.m_texCoord2.X + m_meshHitResult.VertexWeight3 * m_texCoord3.X) * CamSize.Width, (m_meshHitResult.VertexWeight1 * Me.m_texCoord1.Y + m_meshHitResult.VertexWeight2 * Me.m_texCoord2.Y + m_meshHitResult.VertexWeight3 * m_texCoord3.Y) * CamSize.Height)

            End If
        End If

        Return Nothing

    End Function


    ''' <summary>
    ''' Decides whether (X, Y) is inside the polygon by adding up the signed angles that each edge
    ''' spans as seen from the point. A point inside adds up to about ±2π and a point outside to
    ''' about 0, so π is the cut-off. An empty array throws, because index -1 does not exist.
    ''' </summary>
    Function PointInPolygon(ByVal points() As System.Drawing.PointF, ByVal X As Single, ByVal Y As Single) As Boolean

        Dim lastpoint As Integer
        Dim AngleSum As Single
        Dim i As Integer

        lastpoint = points.Length - 1

        ' Starts with the closing edge from the last vertex back to the first, so the loop only
        ' has to cover consecutive pairs. Example: square (0,0),(2,0),(2,2),(0,2) with point (1,1)
        ' gives four angles of magnitude π/2, |sum| = 2π, so it is inside.
        AngleSum = GetAngle(points(lastpoint).X, points(lastpoint).Y, X, Y, points(0).X, points(0).Y)

        For i = 0 To lastpoint - 1
            AngleSum += GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next i

        Return (Math.Abs(AngleSum) > Math.PI)

    End Function

    ''' <summary>
    ''' Signed angle at B between BA and BC in radians, in (-π, π]. Atan2 of the cross and dot
    ''' products keeps the turn direction, which the winding sum in PointInPolygon needs.
    ''' </summary>
    Function GetAngle(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single

        Dim DotProd, CrossProd As Single

        DotProd = DotProduct(Ax, Ay, Bx, By, Cx, Cy)
        CrossProd = CrossProductLength(Ax, Ay, Bx, By, Cx, Cy)

        Return Math.Atan2(CrossProd, DotProd)

    End Function

    ''' <summary>
    ''' Z component of BA × BC. Its sign gives the turn direction from BA to BC, and its magnitude
    ''' is |BA||BC|sin of the angle.
    ''' </summary>
    Function CrossProductLength(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        Dim BAx, BAy, BCx, BCy As Single

        BAx = Ax - Bx
        BAy = Ay - By
        BCx = Cx - Bx
        BCy = Cy - By

        Return (BAx * BCy - BAy * BCx)

    End Function

    ''' <summary>
    ''' BA · BC, equal to |BA||BC|cos of the angle at B; together with CrossProductLength it gives
    ''' Atan2 the full angle.
    ''' </summary>
    Private Function DotProduct(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single

        Dim BAx, BAy, BCx, BCy As Single

        BAx = Ax - Bx
        BAy = Ay - By
        BCx = Cx - Bx
        BCy = Cy - By

        Return (BAx * BCx + BAy * BCy)

    End Function


''' <summary>
''' Euclidean distance between two 3D points; for example (0,0,0) and (1,2,2) give √9 = 3.
''' </summary>
Function Distance3D(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As Double
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
    End Function


    ''' <summary>
    ''' Reads a 3DS file, optionally asks for a scale factor, and adds its geometry to the mesh
    ''' list, either merged into one item or one item per part. Perspective cameras in the file are
    ''' added through the toolbox. A factor the user accepts is written back through iscalefactor,
    ''' so a later call with askforscaling False can reuse it.
    ''' </summary>
    Sub Load3ds(filename As String, Optional ByRef iscalefactor As Double = 1.0, Optional askforscaling As Boolean = True, Optional loadparts As Boolean = False, Optional ByRef smoothNormals As Boolean = True)

        Try

            Dim red3d As New Elvozo.Reader3ds
            ' Phong shading and a default light only affect how the reader builds its model; the
            ' geometry is copied out below.
            red3d.TryReadBrokenFiles = True   'sometimes 3ds files have errors (wrong total size or number of entries)
            red3d.AddDefaultLight = True
            red3d.Shading = Elvozo.Reader3ds.ShadingType.Phong


            Dim loadedModel As Model3DGroup = red3d.ReadFile(filename)

            'rescale ask for scaling if bounds larger 12.0 (grid size 25.4 feet) during demo develop 500
            Dim scalefact As Double = 1.0

            ' The offsets are always 0 here, so position = position * scalefact in every transform
            ' below.
            Dim xoff As Double = 0.0
            Dim yoff As Double = 0.0
            Dim zoff As Double = 0.0

            Dim rescaleform As Import3dsRescale

            If askforscaling Then
                ' The dialog appears only when the model exceeds 12 units in X or Z, or 10 in Y.
                ' Cancelling it returns before anything is added.
                If (loadedModel.Bounds.SizeX > 12.0 Or loadedModel.Bounds.SizeY > 10.0 Or loadedModel.Bounds.SizeZ > 12.0) Then

                    rescaleform = New Import3dsRescale

                    rescaleform.SizeX = loadedModel.Bounds.SizeX
                    rescaleform.SizeY = loadedModel.Bounds.SizeY
                    rescaleform.SizeZ = loadedModel.Bounds.SizeZ

                    rescaleform.lblX.Text = loadedModel.Bounds.SizeX.ToString(Format("0.000"))
                    rescaleform.lblY.Text = loadedModel.Bounds.SizeY.ToString(Format("0.000"))
                    rescaleform.lblZ.Text = loadedModel.Bounds.SizeZ.ToString(Format("0.000"))

                    If rescaleform.ShowDialog(General.toolbox) = DialogResult.OK Then
                        scalefact = rescaleform.Factor
                        iscalefactor = scalefact
                    Else
                        Return
                    End If
                End If
            Else
                scalefact = iscalefactor
            End If

            Dim mergedmesh As New MeshGeometry3D
            Dim triangleModelVisual As New ModelVisual3D
            Dim verticesCount As Integer = 0

            mergedmesh.Positions.Clear()
            mergedmesh.TriangleIndices.Clear()
            mergedmesh.Normals.Clear()
            mergedmesh.TextureCoordinates.Clear()

            For Each nobj As Object In red3d.NamedObjects
                If (TypeOf (nobj.value) Is Model3DGroup) Then
                    ' This walk over group children takes no action; only the top-level named
                    ' objects below are used.
                    For Each sobj As Object In CType(nobj.value, Model3DGroup).Children
                        If (TypeOf (sobj) Is GeometryModel3D) Then
                        End If
                    Next
                End If

                'camera
                If (TypeOf (nobj.value) Is PerspectiveCamera) Then        ' ffp cam not usefull as special
                    Dim x As Double = CType(nobj.value, PerspectiveCamera).Position.X
                    Dim y As Double = CType(nobj.value, PerspectiveCamera).Position.Y
                    ' Z is negated for both the camera position and its look-at point, which
                    ' mirrors the scene along Z before the values reach AddCamFromValues.
                    Dim z As Double = CType(nobj.value, PerspectiveCamera).Position.Z * -1.0

                    Dim lookAtPoint As Point3D = CType(nobj.value, PerspectiveCamera).Position + CType(nobj.value, PerspectiveCamera).LookDirection
                    Dim xLook As Double = lookAtPoint.X
                    Dim yLook As Double = lookAtPoint.Y
                    Dim zLook As Double = lookAtPoint.Z * -1.0

                    Dim nearPlane As Double = CType(nobj.value, PerspectiveCamera).NearPlaneDistance
                    Dim farPlane As Double = CType(nobj.value, PerspectiveCamera).FarPlaneDistance
                    Dim fov As Double = CType(nobj.value, PerspectiveCamera).FieldOfView


                    Dim Up As Vector3D = CType(nobj.value, PerspectiveCamera).UpDirection
                    Dim myUp As New Vector3D(Up.X, Up.Y, Up.Z)
                    myUp.Normalize()
                    Dim myLook As Vector3D = CType(nobj.value, PerspectiveCamera).LookDirection
                    myLook = New Vector3D(myLook.X, myLook.Y, myLook.Z)
                    myLook.Normalize()
                    Dim rightV As Vector3D = Vector3D.CrossProduct(myLook, myUp)
                    ' The right vector loses its X component before normalizing. The dot product
                    ' of the unit up vector with it is then converted as if it were radians into
                    ' degrees, and non-finite results are forced to 0 so that a degenerate vector
                    ' does not pass NaN on.
                    rightV = New Vector3D(0.0, rightV.Y, rightV.Z)
                    rightV.Normalize()
                    Dim zangle As Double = Vector3D.DotProduct(myUp, rightV)
                    If Double.IsInfinity(zangle) Then zangle = 0.0
                    If Double.IsNegativeInfinity(zangle) Then zangle = 0.0
                    If Double.IsPositiveInfinity(zangle) Then zangle = 0.0
                    If Double.IsNaN(zangle) Then zangle = 0.0
                    Dim angle As Double = zangle * 180.0 / Math.PI

                    'scale with gridscale
                    x = (x * scalefact) + xoff
                    y = (y * scalefact) + yoff
                    z = (z * scalefact) + zoff

                    xLook = (xLook * scalefact) + xoff
                    yLook = (yLook * scalefact) + yoff
                    zLook = (zLook * scalefact) + zoff

                    General.toolbox.AddCamFromValues(x, y, z, xLook, yLook, zLook, 0.0, 0.0, nearPlane, farPlane, fov, angle, 1.0)

                End If

                Dim pspot As SpotLight = TryCast(nobj.value, SpotLight)

                If (TypeOf (nobj.value) Is GeometryModel3D) Then

                    If Not loadparts Then

                        ' Merge path: each part's vertices are appended after all earlier ones.
                        Dim curmesh3ds As MeshGeometry3D = DirectCast(DirectCast(nobj.value, GeometryModel3D).Geometry, MeshGeometry3D)

                        For i = 0 To curmesh3ds.Positions.Count - 1
                            Dim newPoint = New Point3D((curmesh3ds.Positions(i).X * scalefact) + xoff, (curmesh3ds.Positions(i).Y * scalefact) + yoff, (curmesh3ds.Positions(i).Z * scalefact) + zoff)
                            mergedmesh.Positions.Add(newPoint)
                        Next
                        ' Indices are shifted by the number of vertices already merged. Example:
                        ' after a first part with 100 vertices, index 5 of the second part becomes
                        ' 105.
                        For i = 0 To curmesh3ds.TriangleIndices.Count - 1
                            mergedmesh.TriangleIndices.Add(curmesh3ds.TriangleIndices(i) + verticesCount)
                        Next

                        For i = 0 To curmesh3ds.Normals.Count - 1
                            mergedmesh.Normals.Add(curmesh3ds.Normals(i))
                        Next

                        ' A part without normals gets computed ones, so merged normals keep lining
                        ' up with merged positions.
                        If (curmesh3ds.Normals.Count = 0) Then
                            For Each calcNormal In Elvozo.Utilities.MeshUtils.CalculateNormals(curmesh3ds)
                                mergedmesh.Normals.Add(calcNormal)
                            Next
                        End If

                        ' When the texture coordinate count does not match the vertices, (0, 0) is
                        ' added for each vertex so the later parts still line up with their
                        ' vertices.
                        If (curmesh3ds.TextureCoordinates.Count <> curmesh3ds.Positions.Count) Then
                            For i = 0 To curmesh3ds.Positions.Count - 1
                                Dim point2d As New Point(0.0, 0.0)
                                mergedmesh.TextureCoordinates.Add(point2d)
                            Next

                        Else
                            For i = 0 To curmesh3ds.TextureCoordinates.Count - 1

                                Dim newX As Double = curmesh3ds.TextureCoordinates(i).X
                                ' Flips V, because 3DS texture space starts at the bottom while
                                ' WPF starts at the top. Example: a V of 0.2 becomes 0.8.
                                Dim newY As Double = 1 - curmesh3ds.TextureCoordinates(i).Y
                                Dim point2d As New Point(newX, newY)
                                mergedmesh.TextureCoordinates.Add(point2d)
                            Next

                        End If
                        ' The running count is what gives the next part's indices their offset.
                        verticesCount += curmesh3ds.Positions.Count

                    Else

                        ' Separate-parts path: each part becomes its own mesh item. verticesCount
                        ' is never increased in this branch, so indices are copied without an
                        ' offset.
                        Dim triMesh As New MeshGeometry3D
                        Dim meshVisual As New ModelVisual3D


                        triMesh.Positions.Clear()
                        triMesh.TriangleIndices.Clear()
                        triMesh.Normals.Clear()
                        triMesh.TextureCoordinates.Clear()

                        Dim curmesh3ds As MeshGeometry3D = DirectCast(DirectCast(nobj.value, GeometryModel3D).Geometry, MeshGeometry3D)

                        For i = 0 To curmesh3ds.Positions.Count - 1
                            Dim newPoint = New Point3D((curmesh3ds.Positions(i).X * scalefact) + xoff, (curmesh3ds.Positions(i).Y * scalefact) + yoff, (curmesh3ds.Positions(i).Z * scalefact) + zoff)
                            triMesh.Positions.Add(newPoint)
                        Next
                        For i = 0 To curmesh3ds.TriangleIndices.Count - 1
                            triMesh.TriangleIndices.Add(curmesh3ds.TriangleIndices(i) + verticesCount)
                        Next

                        For i = 0 To curmesh3ds.Normals.Count - 1
                            triMesh.Normals.Add(curmesh3ds.Normals(i))
                        Next

                        If (curmesh3ds.Normals.Count = 0) Then
                            For Each calcNormal In Elvozo.Utilities.MeshUtils.CalculateNormals(curmesh3ds)
                                triMesh.Normals.Add(calcNormal)
                            Next
                        End If

                        If (curmesh3ds.TextureCoordinates.Count <> curmesh3ds.Positions.Count) Then
                            For i = 0 To curmesh3ds.Positions.Count - 1
                                Dim point2d As New Point(0.0, 0.0)
                                triMesh.TextureCoordinates.Add(point2d)
                            Next

                        Else
                            For i = 0 To curmesh3ds.TextureCoordinates.Count - 1

                                Dim newX As Double = curmesh3ds.TextureCoordinates(i).X
                                Dim newY As Double = 1 - curmesh3ds.TextureCoordinates(i).Y
                                Dim point2d As New Point(newX, newY)
                                triMesh.TextureCoordinates.Add(point2d)
                            Next

                        End If
                        ' MeshIndex grows with every added item, so names such as "3ds Obj3" stay
                        ' unique within a session.
                        MeshIndex += 1
                        CurrentMeshName = "3ds Obj" & CStr(MeshIndex)
                        AddMeshListItem3DS(CurrentMeshName, meshVisual, triMesh, Nothing)
                        General.toolbox.RefreshMeshItemList()
                        General.toolbox.tscmbMeshlist.SelectedItem = CurrentMeshName
                        changesmade = True

                        verticesCount = 0
                    End If

                End If

            Next

            ' The merged mesh is added only once, after all named objects have been walked.
            If Not loadparts Then
                MeshIndex += 1
                CurrentMeshName = "3ds Obj" & CStr(MeshIndex)
                AddMeshListItem3DS(CurrentMeshName, triangleModelVisual, mergedmesh, Nothing)
                General.toolbox.RefreshMeshItemList()
                General.toolbox.tscmbMeshlist.SelectedItem = CurrentMeshName
                changesmade = True
            End If

        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The 3ds file could not be loaded." & vbCrLf & "Please report the following error to support@vendor.example: " & vbCrLf & ex.ToString, "File Open Error", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        End Try

        'check if active current mesh is set
        If MeshCol.Contains(CurrentMeshName) = False AndAlso MeshCol.Count > 0 Then CurrentMeshName = CType(MeshCol(1), MeshItem).Name


    End Sub


    ''' <summary>
    ''' Replaces the mesh's normals with one per vertex: the average of the unit normals of the
    ''' triangles that use that vertex. With smoothNormals it also averages triangles that only
    ''' touch the same position through a duplicated vertex. The cost grows with vertices times
    ''' triangles.
    ''' </summary>
    Public Sub GenerateMeshVertexNormals(ByRef mesh As MeshGeometry3D, smoothNormals As Boolean)

        ' Existing normals are kept as a fallback: a vertex that no triangle uses keeps its old
        ' normal, or a zero vector if it had none.
        Dim verticesNormals(0 To mesh.Positions.Count - 1) As Vector3D
        For i = 0 To mesh.Normals.Count - 1
            verticesNormals(i) = mesh.Normals(i)
        Next
        mesh.Normals.Clear()

        ' Normals were just cleared, so this loop starts at 0 and visits every vertex.
        For vertexIndex As Integer = mesh.Normals.Count To mesh.Positions.Count - 1
            Dim sumNormal As New Vector3D(0, 0, 0)
            Dim normalsCount As Integer = 0
            Dim vertexPosition As Point3D = mesh.Positions(vertexIndex)
            For triangleIndex As Integer = 0 To mesh.TriangleIndices.Count - 1 Step 3


                Dim point1Index As Integer = mesh.TriangleIndices(triangleIndex)
                Dim point2Index As Integer = mesh.TriangleIndices(triangleIndex + 1)
                Dim point3Index As Integer = mesh.TriangleIndices(triangleIndex + 2)

                Dim point1 As Point3D = mesh.Positions(point1Index)
                Dim point2 As Point3D = mesh.Positions(point2Index)
                Dim point3 As Point3D = mesh.Positions(point3Index)

                Dim usePoint As Boolean = False
                Dim usePointPosition As Boolean = False
                If (point1Index = vertexIndex OrElse point2Index = vertexIndex OrElse point3Index = vertexIndex) Then
                    usePoint = True
                End If

                If (smoothNormals) Then
                    ' Comparing positions lets vertices split for texture seams share one smooth
                    ' normal, so the seams do not show up as shading edges.
                    If (vertexPosition = point1 OrElse vertexPosition = point2 OrElse vertexPosition = point3) Then
                        usePointPosition = True
                    End If
                End If
                If (usePoint Or usePointPosition) Then

                    Dim triangleNormal As Vector3D = FindTriangleNormal(mesh.Positions(point1Index), mesh.Positions(point2Index), mesh.Positions(point3Index))
                    sumNormal = New Vector3D(sumNormal.X + triangleNormal.X, sumNormal.Y + triangleNormal.Y, sumNormal.Z + triangleNormal.Z)
                    normalsCount = normalsCount + 1
                End If
            Next

            If (normalsCount > 0) Then
                ' The sum is divided by the count but not normalized again, so normals of adjacent
                ' faces that point in different directions average to less than unit length.
                verticesNormals(vertexIndex) = New Vector3D(sumNormal.X / normalsCount, sumNormal.Y / normalsCount, sumNormal.Z / normalsCount)
            End If

        Next
        For i = 0 To verticesNormals.Length - 1
            mesh.Normals.Add(New Vector3D(verticesNormals(i).X, verticesNormals(i).Y, verticesNormals(i).Z))
        Next


    End Sub

    ''' <summary>
    ''' Unit normal from the cross product (p2 - p1) × (p3 - p2). Its direction follows the vertex
    ''' winding: counter-clockwise points, seen from the front, give a normal toward the viewer.
    ''' </summary>
    Public Shared Function FindTriangleNormal(point1 As Point3D, point2 As Point3D, point3 As Point3D) As Vector3D
        ' Get vectors representing two triangle edges
        Dim v21 As Vector3D = point2 - point1
        Dim v32 As Vector3D = point3 - point2

        Dim triangleNormal As Vector3D = Vector3D.CrossProduct(v21, v32)
        triangleNormal.Normalize()

        Return triangleNormal
    End Function

End Class
