' Decides which WPF brush paints the warp material mat and every MeshItem material, and keeps the
' shared DxPoints, DxFaces, DxUVs and DxNormals arrays in step with the WPF MeshGeometry3D
' triangleMesh. The brush can be a background image file, a live capture device held in cplayer, a
' looping MediaElement wrapped in a VisualBrush, the mask brush, or each mesh's own wireframe
' brush. Geometry moves both ways. Init3DWarp and UpdatePaint3DWarp build triangleMesh from the Dx
' arrays that calcmesh and the generate* steps fill. The Convert3DWarpToDXPoints methods copy an
' imported mesh's Out3dsGeometry3D back into those arrays, negating some axes and reversing each
' triangle's index order. Several setters raise changesmade, and nextframe rebuilds the warp,
' wires, marker and overlay only while that flag is set.
Imports System.Runtime.InteropServices
Imports System
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Point
Imports System.Drawing.Bitmap
Imports System.Management
Imports Microsoft.Win32


Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.CV.UI
Imports Emgu.Util
Imports Emgu.CV.CvInvoke
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Util


Imports System.Windows.Media.Media3D.Model3DGroup
Imports System.Windows.Media.Media3D.GeometryModel3D
Imports System.Windows.Media.Media3D.Geometry3D
Imports System.Windows.Media.Media3D.ModelVisual3D
Imports System.Windows.Media.Media3D.MeshGeometry3D
Imports System.Windows.Media.Media3D.Material
Imports System.Windows.Media.Media3D.DiffuseMaterial
Imports System.Windows.Media.Imaging.BitmapFrame
Imports System.Windows.Media.Imaging.BitmapDecoder
Imports System.Windows.Media.Imaging.BitmapSource
Imports System.Windows.Media.Imaging.WriteableBitmap
Imports System.Windows.Media.RenderTargetBitmap

Imports BitmapProcessing
Imports BitmapProcessing.MarkerDetector
Imports TinyLinAlg

Imports MathLibX.Matrix3x3f
Imports MathLibX.Vector3f
Imports Elvozo.PowerToys
Imports Elvozo.PowerToys.Importers
Imports System.Windows.Media.Media3D
Imports RED.CameraControl
Imports System.Windows.Media
Imports System.Windows.Media.Imaging


Imports TorlaBex.TorlaBex.MeshItem
Imports TorlaBex.TorlaBex.CamControl.CCmessages
Imports TorlaBex.TorlaBex.MouseHook.MouseHandler

Imports mReader = Elvozo.Reader3ds.Reader3ds
Imports mvector = Elvozo.Reader3ds.Types.Vector
Imports mmaterial = Elvozo.Reader3ds.Types.Material
Imports TorlaBex.TorlaBex.SplineManagment
Imports TorlaBex.TorlaBex.TimelineItems

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    Public Sub UpdateBGTextureFile()
        ' This is a case-insensitive substring test. Only names containing .bmp, .jpg or .png
        ' load; any other name returns without a message.
        If BGTextureFile.ToLowerInvariant().Contains(".bmp") Or BGTextureFile.ToLowerInvariant().Contains(".jpg") Or BGTextureFile.ToLowerInvariant().Contains(".png") Then
            ' A failure while building the Uri or the BitmapImage, for example from a relative
            ' path, lands in the catch and shows the message, so the brush keeps its previous
            ' image.
            Try
                'NOTE: at this time it is possible to set a more fancy textureFile System.
                imgBGBrush.Stretch = System.Windows.Media.Stretch.Fill
                imgBGBrush.ImageSource = New Windows.Media.Imaging.BitmapImage(New Uri(BGTextureFile))
                ' The new ImageSource is set on the existing imgBGBrush, and UpdateBGImageBrush
                ' then assigns that brush to matBG.
                UpdateBGImageBrush()
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show("Could not open file!", "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' The file video is paused and marked as not playing first, so the capture device is not
    ''' competing with it. Errors here are ignored, for example when MEELDSVIDEO has not been
    ''' created yet.
    ''' </summary>
    Public Sub UpdateVideoInputBrush()
        Try
            MEELisPlaying = False

            MEELDSVIDEO.Pause()
        Catch ex As Exception

        End Try

        Try
            ' The previous capture player is stopped and disposed before any new one is made, so
            ' the device it held is released first.
            If cplayer IsNot Nothing Then
                cplayer.StopStream()
                cplayer.Dispose()
                cplayer = Nothing
            End If
            ' The test ignores case, so "None" or "NONE" also means no capture device. The index
            ' passed is SelectedIndex - 1, so combo entry 1 maps to device 0; this lines up only
            ' if the combo holds one extra leading entry such as none.
            If General.toolbox.cmbVideoInput.Text.ToLower <> "none" Then
                cplayer = New CapPlayer(General.toolbox.cmbVideoInput.SelectedIndex - 1, General.toolbox.cmbVideoInput.Text)
            End If


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills VideoInputDevices with one name per entry in CapDevice.DeviceMonikes, at the same
    ''' index. With no devices the range is 0 To -1, which gives an empty array. An exception leaves
    ''' the array as far as it got.
    ''' </summary>
    Public Sub LoadVideoInputDevices()
        Try
            ReDim VideoInputDevices(0 To CapDevice.DeviceMonikes.Length - 1)
            For pos As Integer = 0 To CapDevice.DeviceMonikes.Length - 1
                VideoInputDevices(pos) = CapDevice.DeviceMonikes(pos).Name
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reapplies whatever VideoBrush currently holds to mat and to every mesh, without reloading or
    ''' restarting the media.
    ''' </summary>
    Public Sub UpdateToVideoBrush()
        mat.Brush = VideoBrush

        For Each itm As MeshItem In MeshCol
            itm.Material.Brush = VideoBrush
        Next

    End Sub

    ''' <summary>
    ''' Every layer is taken out of wpfgrid first so that the new MediaElement can be added beneath
    ''' them. A Grid draws later children on top, so adding the layers back afterwards keeps them
    ''' above the video.
    ''' </summary>
    Public Sub UpdateVideoBrush(uri As String)

        If wpfgrid.Children.Contains(VPBorder) Then
            wpfgrid.Children.Remove(VPBorder)
        End If
        If wpfgrid.Children.Contains(wpfCanvas) Then
            wpfgrid.Children.Remove(wpfCanvas)
        End If

        If wpfgrid.Children.Contains(VP3d) Then
            wpfgrid.Children.Remove(VP3d)
        End If

        If wpfgrid.Children.Contains(VP3dOverlay) Then
            wpfgrid.Children.Remove(VP3dOverlay)
        End If

        If wpfgrid.Children.Contains(MEELDSVIDEO) Then
            wpfgrid.Children.Remove(MEELDSVIDEO)
        End If

        If wpfgrid.Children.Contains(wpfIPlabelShadow) Then
            wpfgrid.Children.Remove(wpfIPlabelShadow)
        End If
        If wpfgrid.Children.Contains(wpfIPlabel) Then
            wpfgrid.Children.Remove(wpfIPlabel)
        End If

        If wpfgrid.Children.Contains(wpfScreenIDlabelShadow) Then
            wpfgrid.Children.Remove(wpfScreenIDlabelShadow)
        End If
        If wpfgrid.Children.Contains(wpfScreenIDlabel) Then
            wpfgrid.Children.Remove(wpfScreenIDlabel)
        End If

        If wpfgrid.Children.Contains(wpfMarkerLabel) Then
            wpfgrid.Children.Remove(wpfMarkerLabel)
        End If

        ' A fresh MediaElement is created on each call. Manual LoadedBehavior means it plays only
        ' when Play is called, which the MediaOpened and MediaEnded handlers rely on.
        MEELDSVIDEO = New Windows.Controls.MediaElement()
        MEELDSVIDEO.LoadedBehavior = Windows.Controls.MediaState.Manual

        Try
            ' UriKind.Absolute makes a relative path throw. The catch then skips the whole brush
            ' setup, but the layers below are still added back.
            MEELDSVIDEO.Source = New Uri(uri, UriKind.Absolute)
            wpfgrid.Children.Add(MEELDSVIDEO)

            MEELDSVIDEO.Margin = New Windows.Thickness(0, 0, 10, 10)
            MEELDSVIDEO.Stretch = Stretch.None

            ' These handlers restart the video when it opens and loop it when it ends.
            AddHandler MEELDSVIDEO.MediaOpened, AddressOf MediaOpened
            AddHandler MEELDSVIDEO.MediaEnded, AddressOf MediaEnded

            MEELDSVIDEO.Play()

            ' A VisualBrush paints with the live appearance of MEELDSVIDEO, so each textured mesh
            ' shows the current video frame. The Cache hint lets WPF reuse the rendered content
            ' instead of redrawing the visual for every use.
            VideoBrush = New VisualBrush()
            VideoBrush.SetValue(RenderOptions.CachingHintProperty, CachingHint.Cache)
            VideoBrush.ViewportUnits = BrushMappingMode.Absolute
            VideoBrush.TileMode = TileMode.Tile

            VideoBrush.Visual = MEELDSVIDEO
            mat.Brush = VideoBrush

            For Each itm As MeshItem In MeshCol
                itm.Material.Brush = VideoBrush
            Next
            ' UseImageBrush False records that the materials now show video rather than the
            ' wireframe image brushes that UpdateImageBrush sets.
            UseImageBrush = False

        Catch ex As Exception

        End Try

        ' The layers are added back in a fixed order: canvas, 3D viewport, overlay, optional
        ' border, IP labels, screen ID labels, then the marker label. Each one therefore draws
        ' above the ones added before it.
        If wpfgrid.Children.Contains(wpfCanvas) = False Then
            wpfgrid.Children.Add(wpfCanvas)
        End If
        If wpfgrid.Children.Contains(VP3d) = False Then
            wpfgrid.Children.Add(VP3d)
        End If
        If wpfgrid.Children.Contains(VP3dOverlay) = False Then
            wpfgrid.Children.Add(VP3dOverlay)
        End If

        ' VPBorder comes back only when Border is set, so turning Border off and reloading the
        ' video drops the border layer.
        If Border Then
            If wpfgrid.Children.Contains(VPBorder) = False Then
                wpfgrid.Children.Add(VPBorder)
            End If
        End If

        If wpfgrid.Children.Contains(wpfIPlabelShadow) = False Then
            wpfgrid.Children.Add(wpfIPlabelShadow)
        End If
        If wpfgrid.Children.Contains(wpfIPlabel) = False Then
            wpfgrid.Children.Add(wpfIPlabel)
        End If

        If wpfgrid.Children.Contains(wpfScreenIDlabelShadow) = False Then
            wpfgrid.Children.Add(wpfScreenIDlabelShadow)
        End If
        If wpfgrid.Children.Contains(wpfScreenIDlabel) = False Then
            wpfgrid.Children.Add(wpfScreenIDlabel)
        End If

        If wpfgrid.Children.Contains(wpfMarkerLabel) = False Then
            wpfgrid.Children.Add(wpfMarkerLabel)
        End If

        ' Marks the scene as changed so that the next nextframe call rebuilds the warp and
        ' overlays.
        changesmade = True
    End Sub

    ''' <summary>
    ''' Stop followed by Play rewinds to the start, so the video loops for as long as it is loaded.
    ''' </summary>
    Private Sub MediaEnded(sender As Object, e As Windows.RoutedEventArgs)
        MEELDSVIDEO.Stop()
        MEELDSVIDEO.Play()
    End Sub

    ''' <summary>
    ''' Restarts from the beginning as soon as the media opens, in addition to the Play call made
    ''' right after setting Source.
    ''' </summary>
    Private Sub MediaOpened(sender As Object, e As Windows.RoutedEventArgs)
        MEELDSVIDEO.Stop()
        MEELDSVIDEO.Play()
    End Sub

    ''' <summary>
    ''' The caller's brush is assigned as it is to mat and to every mesh material, so all of them
    ''' share that one ImageBrush object. The reference is not replaced, even though it is passed
    ''' ByRef.
    ''' </summary>
    Public Sub UpdateVideoInputBrush(ByRef imbr As ImageBrush)
        mat.Brush = imbr
        For Each itm As MeshItem In MeshCol
            itm.Material.Brush = imbr
        Next

    End Sub

    ''' <summary>
    ''' mat takes the wireframe brush of the current mesh only when CurrentMeshName is a key in
    ''' MeshCol; otherwise mat keeps its previous brush.
    ''' </summary>
    Public Sub UpdateImageBrush()
        If MeshCol.Contains(CurrentMeshName) Then
            mat.Brush = DirectCast(MeshCol(CurrentMeshName), MeshItem).WireFrameBrush
        End If

        ' Each mesh is switched to the meshtexture draw mode and uses its own WireFrameBrush,
        ' which UpdateWireBrush then refreshes, so each mesh can show a different image.
        For Each itm As MeshItem In MeshCol
            itm.DrawMode = MeshItem.drawmodes.meshtexture
            itm.Material.Brush = itm.WireFrameBrush

            itm.UpdateWireBrush()
        Next

        UseImageBrush = True
    End Sub
    Public Sub UpdateBGImageBrush()
        matBG.Brush = imgBGBrush
    End Sub

    ''' <summary>
    ''' Applies the single maskBrush to mat and every mesh material, replacing any video or
    ''' wireframe brush.
    ''' </summary>
    Public Sub UpdateMaskBrush()
        mat.Brush = maskBrush

        For Each itm As MeshItem In MeshCol
            itm.Material.Brush = maskBrush
        Next

    End Sub

    ''' <summary>
    ''' Pulls focus straight back to the grid whenever it loses focus, so keyboard input stays on
    ''' the WPF content.
    ''' </summary>
    Private Sub WpfGrid_LostFocus(sender As Object, e As Windows.RoutedEventArgs)
        wpfgrid.Focus()
    End Sub

    ''' <summary>
    ''' nextframe is used to update 3d stuff...if required
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nextframe(sender As Object, e As System.EventArgs)
        ' Nothing happens while host is hidden. During a camera lookup export, the main, FFD and
        ' camera wires are emptied instead of rebuilt, so no overlay lines appear.
        If host.Visible Then
            If ExportingCamLookup = False Then
                ' Work is done only after a change, and changesmade is cleared before
                ' SolvoTo.UpdateMorph runs. The warp mesh is rebuilt before the wire, marker,
                ' helper and overlay updates.
                If changesmade Then
                    UpdatePaint3DWarp()
                    UpdateWire()
                    Update3DMarker()
                    UpdateHelper()
                    Calc3dWireOverlay(UpdateSelectedWireFrame)
                    changesmade = False
                    SolvoTo.UpdateMorph(True)
                End If
            Else
                ' SSoftWire, SVertex and FFDSoftwire are not cleared here, so they keep their last
                ' points during the export.
                Swire.Points.Clear()
                FFDWire.Points.Clear()
                CamWire.Points.Clear()

            End If
        End If
    End Sub

    ''' <summary>
    ''' VP3d is sized to the host and then given an explicit Measure and Arrange pass, so the render
    ''' uses the right layout even when the element is not on screen. At 96 DPI one
    ''' device-independent unit is one pixel, so a 640 by 480 host gives a 640 by 480 PNG.
    ''' </summary>
    Public Sub StoreMeshPNG(filename As String)

        VP3d.Width = host.Width
        VP3d.Height = host.Height
        'Ensure re-layout and re-render with the correct size
        'For stubborn elements we need to enforce the proper layout
        VP3d.Measure(New System.Windows.Size(host.Width, host.Height))
        VP3d.Arrange(New System.Windows.Rect(New System.Windows.Size(host.Width, host.Height)))

        'This renders all bindings, etc
        Dim rtb As New RenderTargetBitmap(host.Width, host.Height, 96, 96, PixelFormats.Pbgra32)
        rtb.Render(VP3d)

        'Create the file
        Dim png As New PngBitmapEncoder()
        'JPG and BMP available, too.

        png.Frames.Add(BitmapFrame.Create(rtb))
        ' File.Create replaces any existing file of that name.
        Dim fs As Stream = File.Create(filename)
        png.Save(fs)
        fs.Close()
    End Sub

    ''' <summary>
    ''' Renders VP3d exactly as StoreMeshPNG does, but encodes the image as BMP in memory and swaps
    ''' it into the caller's variable. The caller's old bitmap is disposed before the new one is
    ''' assigned.
    ''' </summary>
    Public Sub StoreVP3DtoBMP(ByRef bmp As System.Drawing.Bitmap)
        VP3d.Width = host.Width
        VP3d.Height = host.Height
        'Ensure re-layout and re-render with the correct size
        'For stubborn elements we need to enforce the proper layout
        VP3d.Measure(New System.Windows.Size(host.Width, host.Height))
        VP3d.Arrange(New System.Windows.Rect(New System.Windows.Size(host.Width, host.Height)))

        'This renders all bindings, etc
        Dim rtb As New RenderTargetBitmap(host.Width, host.Height, 96, 96, PixelFormats.Pbgra32)
        rtb.Render(VP3d)

        ' A System.Drawing.Bitmap built from a stream needs that stream open for as long as the
        ' bitmap lives, which is why memoryStream is not closed here.
        Dim memoryStream As New MemoryStream()
        Dim encoder As New BmpBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(rtb))
        encoder.Save(memoryStream)
        If bmp IsNot Nothing Then
            bmp.Dispose()
        End If
        bmp = Nothing
        bmp = New System.Drawing.Bitmap(memoryStream)
    End Sub

    ''' <summary>
    ''' Builds a quad as two triangles, (P2,P0,P3) and (P0,P2,P1), which share the diagonal from P0
    ''' to P2. Texture coordinate n belongs to position n, so TextureP0 maps to P0 and so on. The
    ''' model is also stored in the TriangleModel field.
    ''' </summary>
    Public Function Paint3DRectangle(P0 As Point3D, P1 As Point3D, P2 As Point3D, P3 As Point3D, TextureP0 As Windows.Point, TextureP1 As Windows.Point, TextureP2 As Windows.Point, TextureP3 As Windows.Point, Texture As  _
         Windows.Media.Media3D.Material) As GeometryModel3D
        Dim mesh As New MeshGeometry3D()
        'Add the positions.
        mesh.Positions.Add(P0)
        mesh.Positions.Add(P1)
        mesh.Positions.Add(P2)
        mesh.Positions.Add(P3)

        'Build the triangles.
        mesh.TriangleIndices.Add(2)
        mesh.TriangleIndices.Add(0)
        mesh.TriangleIndices.Add(3)
        mesh.TriangleIndices.Add(0)
        mesh.TriangleIndices.Add(2)
        mesh.TriangleIndices.Add(1)

        'Set The uv mapping
        mesh.TextureCoordinates.Add(TextureP0)
        mesh.TextureCoordinates.Add(TextureP1)
        mesh.TextureCoordinates.Add(TextureP2)
        mesh.TextureCoordinates.Add(TextureP3)

        TriangleModel = New GeometryModel3D(mesh, Texture)
        Return TriangleModel
    End Function

    ''' <summary>
    ''' Runs calcmesh, generatePointsLocalMesh, generateFaces and generateUV in that order to fill
    ''' the Dx arrays, then appends them to triangleMesh. Nothing is cleared first, so triangleMesh
    ''' has to be empty on entry. Unlike UpdatePaint3DWarp, faces flagged NotInUse are included
    ''' here.
    ''' </summary>
    Public Function Init3DWarp(Texture As  _
         Windows.Media.Media3D.Material) As GeometryModel3D

        calcmesh()
        generatePointsLocalMesh(False)
        generateFaces()
        generateUV(False)

        For v As Integer = 0 To DxPoints.Length - 1
            'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
            triangleMesh.Positions.Add(New Point3D(-1 * DxPoints(v).x, DxPoints(v).y, DxPoints(v).z))
        Next

        For f As Integer = 0 To DxFaces.Length - 1
            triangleMesh.TriangleIndices.Add(DxFaces(f).a)
            triangleMesh.TriangleIndices.Add(DxFaces(f).b)
            triangleMesh.TriangleIndices.Add(DxFaces(f).c)
        Next

        'Set The uv mapping
        For uv As Integer = 0 To DxUVs.Length - 1
            triangleMesh.TextureCoordinates.Add(New Windows.Point(DxUVs(uv).u, DxUVs(uv).v))
        Next


        ' Stores the model in TriangleModel as well as returning it. The x values were negated
        ' above, and ScaleX is set to -1 to go with them.
        TriangleModel = New GeometryModel3D(triangleMesh, Texture)
        'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
        XYZScale.ScaleX = -1

        Return TriangleModel
    End Function

    ''' <summary>
    ''' Runs only when CurrentMeshName contains "Mesh", and the test is case-sensitive. It
    ''' regenerates the Dx arrays and refills every triangleMesh collection in place, so the
    ''' existing GeometryModel3D keeps the same mesh object.
    ''' </summary>
    Public Sub UpdatePaint3DWarp()
        If CurrentMeshName.Contains("Mesh") Then
            calcmesh()
            generatePointsLocalMesh(False)
            generateFaces()
            generateUV(False)

            triangleMesh.Positions.Clear()

            For v As Integer = 0 To DxPoints.Length - 1
                'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
                triangleMesh.Positions.Add(New Point3D(-1 * DxPoints(v).x, DxPoints(v).y, DxPoints(v).z))
            Next

            triangleMesh.TriangleIndices.Clear()

            For f As Integer = 0 To DxFaces.Length - 1
                ' Faces flagged NotInUse are left out, so their vertices stay in Positions but
                ' draw nothing.
                If (DxFaces(f).NotInUse = False) Then
                    triangleMesh.TriangleIndices.Add(DxFaces(f).a)
                    triangleMesh.TriangleIndices.Add(DxFaces(f).b)
                    triangleMesh.TriangleIndices.Add(DxFaces(f).c)
                End If
            Next

            ' When DxNormals is Nothing the Normals collection stays empty, and WPF then works out
            ' the normals itself.
            triangleMesh.Normals.Clear()
            If DxNormals IsNot Nothing Then
                For f As Integer = 0 To DxNormals.Length - 1
                    triangleMesh.Normals.Add(New Vector3D(DxNormals(f).x, DxNormals(f).y, DxNormals(f).z))
                Next
            End If

            'Set The uv mapping
            triangleMesh.TextureCoordinates.Clear()
            For uv As Integer = 0 To DxUVs.Length - 1
                triangleMesh.TextureCoordinates.Add(New Windows.Point(DxUVs(uv).u, DxUVs(uv).v))
            Next

            'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
            XYZScale.ScaleX = -1
        End If
    End Sub

    ''' <summary>
    ''' convert3DwarpToDxPoints transfers the geometry model in the media3d to the local DX Points object. 
    ''' A nice point to transfer from the editing environment to the render.
    ''' If the user changes the geometry model in the editing environment, issue this after the change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Convert3DWarpToDXPoints(Optional iName As String = "")

        ' An empty iName means the current mesh. Any other value names a MeshCol key directly.
        Dim cName As String = ""
        If iName = "" Then
            cName = CurrentMeshName
        Else
            cName = iName
        End If

        ' Only names containing "3d" are copied, and the test is case-sensitive. Any exception,
        ' such as a missing key, is swallowed, and the arrays keep whatever was filled before the
        ' failure.
        If cName.Contains("3d") Then
            Try

                ReDim DxPoints(0 To DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Positions.Count - 1)

                ' The face count comes from the index count divided by 3. For example, 12 indices
                ' give DxFaces(0 To 3), which is four faces.
                ReDim DxFaces(0 To DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count / 3 - 1)
                ReDim DxUVs(0 To DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count - 1)
                ReDim DxNormals(0 To DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Normals.Count - 1)

                For v As Integer = 0 To DxPoints.Length - 1
                    'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
                    DxPoints(v).x = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Positions(v).X
                    DxPoints(v).y = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Positions(v).Y
                    ' Only z is negated, for positions here and for normals below. Mirroring one
                    ' axis flips handedness, which is why the face indices below are stored in
                    ' reverse.
                    DxPoints(v).z = -1 * DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Positions(v).Z
                Next

                ' After this loop CurrentFaceCount equals DxFaces.Length.
                CurrentFaceCount = 0
                For f As Integer = 0 To DxFaces.Length - 1
                    ' Each triangle's indices are stored in reverse order. For example, indices
                    ' 0,1,2 become a=2, b=1, c=0, which reverses the winding to match the mirrored
                    ' z axis.
                    DxFaces(f).c = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3)
                    DxFaces(f).b = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3 + 1)
                    DxFaces(f).a = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3 + 2)
                    CurrentFaceCount += 1
                    'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
                Next

                For n As Integer = 0 To DxNormals.Length - 1
                    'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
                    DxNormals(n).x = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Normals(n).X
                    DxNormals(n).y = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Normals(n).Y
                    DxNormals(n).z = -1 * DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.Normals(n).Z
                    ' NaN components become 0, so a normal that failed to compute becomes zero
                    ' instead of spreading NaN into the render.
                    If Double.IsNaN(DxNormals(n).x) Then
                        DxNormals(n).x = 0
                    End If
                    If Double.IsNaN(DxNormals(n).y) Then
                        DxNormals(n).y = 0
                    End If
                    If Double.IsNaN(DxNormals(n).z) Then
                        DxNormals(n).z = 0
                    End If

                Next
                ' DxNormalsIndices is replaced only when the mesh has normal indices; otherwise it
                ' keeps the value from an earlier mesh.
                If DirectCast(MeshCol(cName), MeshItem).Out3dsNormalIndices IsNot Nothing Then
                    DxNormalsIndices = DirectCast(MeshCol(cName), MeshItem).Out3dsNormalIndices

                End If

                'Set The uv mapping
                For uv As Integer = 0 To DxUVs.Length - 1
                    DxUVs(uv).u = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TextureCoordinates(uv).X
                    DxUVs(uv).v = DirectCast(MeshCol(cName), MeshItem).Out3dsGeometry3D.TextureCoordinates(uv).Y

                Next

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Convert3DWarpToDXPointsForMorphTarget transfers the geometry model in the media3d to the local DX Points object. A nice point to transfer from the editing environment to the render. If the user changes the geometry model in the editing environment, issue this after the change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Convert3DWarpToDXPointsForMorphTarget()


        ' The "3d" test reads the toolbox mesh list text, while the data is read from
        ' CurrentMeshName. A failure in the outer Try stops the copy and leaves the arrays partly
        ' filled.
        If General.toolbox.tscmbMeshlist.Text.Contains("3d") Then
            Try

                ReDim DxPoints(0 To DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1)
                ReDim DxFaces(0 To DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices.Count / 3 - 1)
                ReDim DxUVs(0 To DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count - 1)

                ' Here x and y are negated and z is kept, unlike Convert3DWarpToDXPoints, which
                ' negates only z.
                For v As Integer = 0 To DxPoints.Length - 1
                    'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates
                    DxPoints(v).x = -1 * DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).X
                    DxPoints(v).y = -1 * DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).Y
                    DxPoints(v).z = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(v).Z
                Next

                'NOTE: grab normals

                Try
                    ' The normals sit in their own Try, so a failure there still lets the faces
                    ' and UVs below be copied. Normals negate only z, as in
                    ' Convert3DWarpToDXPoints.
                    ReDim DxNormals(0 To DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Normals.Count - 1)
                    Dim v As New Vector3D(0.0, 0.0, 0.0)
                    Dim x As Double = 0.0
                    Dim y As Double = 0.0
                    Dim z As Double = 0.0
                    For n As Integer = 0 To DxNormals.Length - 1
                        x = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Normals(n).X
                        y = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Normals(n).Y
                        z = -1 * DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Normals(n).Z
                        If Double.IsNaN(x) Then
                            x = 0.0
                        End If
                        If Double.IsNaN(y) Then
                            y = 0.0
                        End If
                        If Double.IsNaN(z) Then
                            z = 0.0
                        End If

                        ' A normal is normalized unless all three components are zero. (0,0,0) is
                        ' never normalized, so a zero length cannot turn into NaN. (0,0,2)
                        ' becomes (0,0,1), while (1,2,3) becomes about
                        ' (0.27,0.53,0.80).
                        If (x <> 0.0) OrElse (y <> 0.0) OrElse (z <> 0.0) Then
                            v = New Vector3D(x, y, z)
                            v.Normalize()
                        Else
                            v = New Vector3D(x, y, z)
                        End If

                        DxNormals(n).x = v.X
                        DxNormals(n).y = v.Y
                        DxNormals(n).z = v.Z
                    Next
                Catch ex As Exception
                End Try
                ' Faces are reversed in the same c,b,a way as in Convert3DWarpToDXPoints.
                ' DxNormalsIndices is not touched by this method.
                CurrentFaceCount = 0
                For f As Integer = 0 To DxFaces.Length - 1
                    DxFaces(f).c = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3)
                    DxFaces(f).b = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3 + 1)
                    DxFaces(f).a = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(f * 3 + 2)
                    CurrentFaceCount += 1
                    'NOTE: adjust winx=dx directionality, so 3dwarp and paint3dwarp can share mesh/image coordinates

                Next

                'Set The uv mapping
                For uv As Integer = 0 To DxUVs.Length - 1
                    DxUVs(uv).u = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(uv).X
                    DxUVs(uv).v = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TextureCoordinates(uv).Y

                Next

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Projects each face onto the x-y plane as three PointF corners and drops z. The array is
    ''' sized 0 To DxFaces.Length, so its last slot is never assigned in the loop.
    ''' </summary>
    Private Sub CollectectTriangles()
        ReDim TriangleItems(0 To DxFaces.Length)
        For f As Integer = 0 To DxFaces.Length - 1
            Dim tri As New TriangleItem
            tri.a = New System.Drawing.PointF(DxPoints(DxFaces(f).a).x, DxPoints(DxFaces(f).a).y)
            tri.b = New System.Drawing.PointF(DxPoints(DxFaces(f).b).x, DxPoints(DxFaces(f).b).y)
            tri.c = New System.Drawing.PointF(DxPoints(DxFaces(f).c).x, DxPoints(DxFaces(f).c).y)
            TriangleItems(f) = tri
        Next
    End Sub

    Public Sub SetWPFBGColor(c As System.Drawing.Color)
        ' Alpha is forced to 255, so the canvas background is always opaque whatever alpha the
        ' given color has.
        wpfCanvas.Background = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromArgb(Byte.MaxValue, c.R, c.G, c.B))
        ' changesmade triggers a rebuild on the next frame, and exitwithsave records that there
        ' are settings to save.
        changesmade = True
        exitwithsave = True
    End Sub

    Public Sub SVertexSetColor(c As System.Drawing.Color)
        ' FromRgb drops the alpha of the given color, so each wire color is fully opaque; the next
        ' two setters do the same.
        SVertex.Color = Windows.Media.Color.FromRgb(c.R, c.G, c.B)
        changesmade = True
        exitwithsave = True
    End Sub

    Public Sub SWireSetColor(c As System.Drawing.Color)
        Swire.Color = Windows.Media.Color.FromRgb(c.R, c.G, c.B)
        changesmade = True
        exitwithsave = True
    End Sub

    Public Sub SSoftWireSetColor(c As System.Drawing.Color)
        SSoftwire.Color = Windows.Media.Color.FromRgb(c.R, c.G, c.B)
        changesmade = True
        exitwithsave = True
    End Sub

    ''' <summary>
    ''' Sets the default thickness and colors, empties every point list, and adds each wire object
    ''' to VP3dOverlay. The order of the Add calls sets their order in VP3dOverlay.Children.
    ''' </summary>
    Public Sub InitWire()
        SVertex.Thickness = 1
        SVertex.Color = Windows.Media.Color.FromRgb(255, 255, 255)
        Swire.Thickness = 1
        Swire.Color = Windows.Media.Color.FromRgb(255, 255, 255)

        SSoftWire.Thickness = 1
        SSoftWire.Color = Windows.Media.Color.FromRgb(255, 255, 0)

        FFDwire.Thickness = 1
        FFDwire.Color = Windows.Media.Color.FromRgb(255, 128, 0)

        FFDSoftwire.Thickness = 1
        FFDSoftwire.Color = Windows.Media.Color.FromRgb(255, 255, 0)

        CamWire.Thickness = 1
        CamWire.Color = Windows.Media.Color.FromRgb(65, 105, 225)

        SVertex.Points.Clear()
        Swire.Points.Clear()
        SSoftWire.Points.Clear()
        FFDWire.Points.Clear()
        FFDSoftwire.Points.Clear()
        CamWire.Points.Clear()

        ' The same Swire, FFDWire and CamWire objects are the ones that nextframe clears during
        ' export.
        VP3dOverlay.Children.Add(Swire)
        VP3dOverlay.Children.Add(SVertex)
        VP3dOverlay.Children.Add(SSoftwire)
        VP3dOverlay.Children.Add(FFDwire)
        VP3dOverlay.Children.Add(FFDSoftwire)
        VP3dOverlay.Children.Add(CamWire)
    End Sub

End Class
