' Builds and maintains a WPF 3D scene hosted inside a Windows Forms form. initWPF sets up two
' viewports that share one camera, the lights, a transform chain, a textured warp model, a stack
' of label, wireframe and crosshair overlays, and the host control. It then subscribes nextframe
' to CompositionTarget.Rendering, so nextframe runs once per WPF frame. The other methods act on
' the viewports, brushes and wire bitmap that initWPF has set up: they choose which mesh models
' appear in VP3d, copy a stored camera into the toolbox controls, and replace the picture behind
' imgBrush with a generated test pattern, an image or video file, or a snapshot of the viewport.
' Most of them set changesmade, and the texture methods keep the texture's System.Drawing copy in
' CurrentTextureBitmap.
Imports System.Runtime.InteropServices
Imports Sellaza.Hardware
Imports Sellaza.Hardware.Pgr.Ptgrey
Imports Sellaza.Hardware.Pgr.Matrix
Imports Sellaza.Hardware.Pgr.Flea2
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports System.Windows.Threading
Imports Emgu.CV.UI
Imports MathLib.Tools
Imports MathLib.Math3D.Util
Imports Emgu.CV
Imports Emgu.Util
Imports Emgu.Tools
Imports Emgu.Brightness.Tools
Imports Emgu.Device
Imports Emgu.CV.Structure
Imports MediaPlayback
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Media.Animation
Imports VideoDisplay
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports MeshLib.Math3D.Mesh
Imports Elvozo.PowerToys.Primitives
Imports System.Windows.Controls.Primitives
Imports Sellaza.Interop.Wbocx
Imports BitmapProcessing
Imports Elvozo.Visuals


Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

#Region "WPF Init"
    ''' <summary>
    ''' Adds each element to wpfgrid once, so a second call would try to re-parent elements that
    ''' already have a parent. The Rendering subscription at the end would also be added a second
    ''' time, making nextframe run twice per frame.
    ''' </summary>
    Sub initWPF()
        ' Low-quality bitmap scaling is set on both viewports, so texture sampling favours speed
        ' over smoothness.
        RenderOptions.SetBitmapScalingMode(VP3d, BitmapScalingMode.LowQuality)
        RenderOptions.SetEdgeMode(VP3d, EdgeMode.Unspecified)
        RenderOptions.SetCachingHint(VP3d, CachingHint.Unspecified)

        RenderOptions.SetBitmapScalingMode(VP3dOverlay, BitmapScalingMode.LowQuality)
        RenderOptions.SetEdgeMode(VP3dOverlay, EdgeMode.Unspecified)
        RenderOptions.SetCachingHint(VP3dOverlay, CachingHint.Unspecified)

        ' The camera size is taken from the warp output size before UpdateCam runs. The
        ' MatrixCamera is then built from whatever m_ViewMatrix and m_ProjectionMatrix hold after
        ' UpdateCam.
        CamWidth = WarpWidth
        CamHeight = WarpHeight
        UpdateCam()
        WpfCam = New MatrixCamera(m_ViewMatrix, m_ProjectionMatrix)

        ' Both viewports use the same camera instance, so wires drawn in VP3dOverlay project
        ' exactly like the model in VP3d underneath.
        VP3d.Camera = WpfCam
        VP3dOverlay.Camera = WpfCam


        'Lights ---------------------------------------------------------------------------
        ' Create a Directional Light
        ' Creates a white directional light aimed at the origin.
        Dim DirLight1 As New ModelVisual3D
        ' Each viewport needs its own ModelVisual3D wrapper, because a Visual3D can have only one
        ' parent. The light objects themselves are shared, so a change to WpfDirLight or
        ' WpfAmbiLight lights both viewports.
        Dim DirLight2 As New ModelVisual3D
        WpfDirLight.Color = Color.FromArgb(0, 255, 255, 255)
        ' The direction (0,0,-1) points the light down the negative Z axis.
        WpfDirLight.Direction = New Vector3D(0, 0, -1)
        DirLight1.Content = WpfDirLight 'Black- make invis or no light 
        DirLight2.Content = WpfDirLight
        ' Create an Ambient Light
        Dim AmbiLight1 As New ModelVisual3D
        Dim AmbiLight2 As New ModelVisual3D
        WpfAmbiLight.Color = Color.FromArgb(0, 128, 128, 255)
        AmbiLight1.Content = WpfAmbiLight
        AmbiLight2.Content = WpfAmbiLight

        'VPs---------------------------------------------------------------------------
        VP3d.ClipToBounds = False
        VP3d.IsHitTestVisible = True
        VP3d.SetValue(RenderOptions.EdgeModeProperty, EdgeMode.Aliased)
        ' The lights are added before any model, so they are the first children of each viewport.
        VP3d.Children.Add(DirLight1)    'Add lights  to viewport
        VP3d.Children.Add(AmbiLight1)

        VP3dOverlay.ClipToBounds = False
        VP3dOverlay.IsHitTestVisible = True
        VP3dOverlay.SetValue(RenderOptions.EdgeModeProperty, EdgeMode.Aliased)
        VP3dOverlay.Children.Add(DirLight2)    'Add lights  to viewport
        VP3dOverlay.Children.Add(AmbiLight2)


        'Scaling & Translate & Rotate ---------------------------------------------------------------------------
        TransformGroup.Children.Add(New RotateTransform3D(RotationX))
        ' A Transform3DGroup applies its children in order: rotate X, Y, Z, then translate along
        ' Z, then scale. Because the scale comes last it also scales the translation. For example,
        ' a Z offset of 2 with a scale of 3 places the model 6 units along Z.
        TransformGroup.Children.Add(New RotateTransform3D(RotationY))
        TransformGroup.Children.Add(New RotateTransform3D(RotationZ))
        TransformGroup.Children.Add(TranslateZ)
        TransformGroup.Children.Add(XYZScale)
        ResultModel3DGroup.Transform = TransformGroup

        'Capture Plane ---------------------------------------------------------------------------
        Dim Point0 As New Point3D(-0.5, -0.3, 0)
        Dim Point1 As New Point3D(0.5, -0.3, 0)
        Dim Point2 As New Point3D(0.5, 0.3, 0)
        Dim Point3 As New Point3D(-0.5, 0.3, 0)
        Dim TexCoord0 As New System.Windows.Point(0, 1)
        Dim TexCoord1 As New System.Windows.Point(1, 1)
        Dim TexCoord2 As New System.Windows.Point(1, 0)
        Dim TexCoord3 As New System.Windows.Point(0, 0)
        Dim rsc As System.Drawing.Bitmap = My.Resources.Grid

        imgBrush.ViewportUnits = System.Windows.Media.BrushMappingMode.Absolute
        imgBrush.TileMode = TileMode.Tile
        ' GetHbitmap creates a GDI handle, and CreateBitmapSourceFromHBitmap copies its pixels.
        ' That allows DeleteObject to free the handle at once; without it, each conversion would
        ' leak one GDI object.
        Dim gridMap As IntPtr = rsc.GetHbitmap
        imgBrush.ImageSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(gridMap, IntPtr.Zero, System.Windows.Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
        DeleteObject(gridMap)
        VideoBrush.SetValue(RenderOptions.CachingHintProperty, CachingHint.Cache)
        VideoBrush.ViewportUnits = System.Windows.Media.BrushMappingMode.Absolute
        VideoBrush.TileMode = TileMode.Tile


        ' The grid image is the material's first picture. Because mat holds imgBrush itself, later
        ' changes to imgBrush.ImageSource reach the model without reassigning mat.Brush.
        mat.Brush = imgBrush

        ' The warp geometry is placed in ResultModel3DGroup so TransformGroup moves it, and Model
        ' is the visual that SwitchToSelectedObj later removes and re-adds.
        geometryModel3D = Init3DWarp(mat)
        ResultModel3DGroup.Children.Add(geometryModel3D)
        Model.Content = ResultModel3DGroup

        VP3d.Children.Add(Model)

        'Backgrounds---------------------------------------------------------------------------
        wpfgrid.Background = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
        wpfCanvas.Background = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
        wpfCanvas.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        wpfCanvas.VerticalAlignment = Windows.VerticalAlignment.Stretch
        ' A fully transparent overlay that ignores hit testing lets mouse input pass through to
        ' the viewports below.
        wpfOverlay.Background = New SolidColorBrush(Color.FromArgb(0, 0, 0, 0))
        wpfOverlay.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        wpfOverlay.VerticalAlignment = Windows.VerticalAlignment.Stretch
        wpfOverlay.IsHitTestVisible = False

        ' In a Grid, later children draw on top. The stacking order is therefore the black canvas,
        ' VP3d, VP3dOverlay, the border, the labels, wpfOverlay and the wire overlay, followed by
        ' whatever LoadVisuals attaches to wpfgrid.
        wpfgrid.Children.Add(wpfCanvas)
        wpfgrid.Children.Add(VP3d)
        wpfgrid.Children.Add(VP3dOverlay)

        VPBorder.BorderThickness = New Thickness(1)
        VPBorder.BorderBrush = BorderPenWPF
        wpfgrid.Children.Add(VPBorder)


        'Labels---------------------------------------------------------------------------

        wpfIPlabelShadow.FontFamily = New FontFamily("Arial Unicode MS")
        ' The shadow label is offset 2 px right and 2 px down from wpfIPlabel (margins 42/23
        ' against 40/25). It is added before the white label, so its black copy shows as a drop
        ' shadow.
        wpfIPlabelShadow.Margin = New Thickness(42, 0, 0, 23)
        wpfIPlabelShadow.VerticalAlignment = Windows.VerticalAlignment.Bottom
        wpfIPlabelShadow.FontSize = 44
        wpfIPlabelShadow.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))

        wpfIPlabel.FontFamily = New FontFamily("Arial Unicode MS")
        wpfIPlabel.Margin = New Thickness(40, 0, 0, 25)
        wpfIPlabel.VerticalAlignment = Windows.VerticalAlignment.Bottom
        wpfIPlabel.FontSize = 44
        wpfIPlabel.Foreground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))

        wpfScreenIDlabelShadow.FontFamily = New FontFamily("Arial Unicode MS")
        ' The screen ID shadow is shifted in the same way through its margin, giving the large
        ' white ID a black outline on one side.
        wpfScreenIDlabelShadow.Margin = New Thickness(2, 0, 0, -2)
        wpfScreenIDlabelShadow.VerticalAlignment = Windows.VerticalAlignment.Center
        wpfScreenIDlabelShadow.HorizontalAlignment = Windows.HorizontalAlignment.Center
        wpfScreenIDlabelShadow.FontSize = 320
        wpfScreenIDlabelShadow.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))

        wpfScreenIDlabel.FontFamily = New FontFamily("Arial Unicode MS")
        wpfScreenIDlabel.Margin = New Thickness(0, 0, 0, 0)
        wpfScreenIDlabel.VerticalAlignment = Windows.VerticalAlignment.Center
        wpfScreenIDlabel.HorizontalAlignment = Windows.HorizontalAlignment.Center
        wpfScreenIDlabel.FontSize = 320
        wpfScreenIDlabel.Foreground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))

        wpfMarkerLabel.FontFamily = New FontFamily("Arial Unicode MS")
        wpfMarkerLabel.Margin = New Thickness(0, 0, 0, 0)
        wpfMarkerLabel.VerticalAlignment = Windows.VerticalAlignment.Top
        wpfMarkerLabel.HorizontalAlignment = Windows.HorizontalAlignment.Center
        wpfMarkerLabel.FontSize = 40
        wpfMarkerLabel.Foreground = New SolidColorBrush(Color.FromArgb(255, 196, 196, 196))

        wpfgrid.Children.Add(wpfIPlabelShadow)
        wpfgrid.Children.Add(wpfIPlabel)
        wpfgrid.Children.Add(wpfScreenIDlabelShadow)
        wpfgrid.Children.Add(wpfScreenIDlabel)
        wpfgrid.Children.Add(wpfMarkerLabel)
        wpfgrid.Children.Add(wpfOverlay)

        'WireFrame---------------------------------------------------------------------------
        wpfWireOverlay.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        wpfWireOverlay.VerticalAlignment = Windows.VerticalAlignment.Stretch
        wpfWireOverlay.IsHitTestVisible = False

        ' The buffer is one byte per Bgra32 channel, and ReDim takes the upper bound. A 1920x1080
        ' warp gives 1920*1080*4 = 8,294,400 elements, indexed 0 to 8,294,399.
        ReDim WirePixels(WarpWidth * WarpHeight * 4 - 1)
        ' The bitmap's size and pixel format match WirePixels, so a full-frame copy of the buffer
        ' fits the bitmap exactly.
        wbitWire = New System.Windows.Media.Imaging.WriteableBitmap(WarpWidth, WarpHeight, 96, 96, PixelFormats.Bgra32, Nothing)
        WpfWireBrush.ImageSource = wbitWire
        wpfWireOverlay.Background = WpfWireBrush
        wpfgrid.Children.Add(wpfWireOverlay)

        'CrossHair--------------------------------------------------------------------------------------
        wpfCrossHair.LoadVisuals(wpfgrid)
        wpfCrossHair.Visibilty = Visibility.Hidden
        ' A MediaElement obeys Play, Pause and Stop from code only when LoadedBehavior is Manual,
        ' so the Stop and Pause calls later in this file take effect.
        MEELDSVIDEO.LoadedBehavior = System.Windows.Controls.MediaState.Manual

        Init3DHelper()
        InitWire()
        'Host---------------------------------------------------------------------------
        host.BackColorTransparent = False
        host.BackColor = System.Drawing.Color.FromArgb(255, 0, 0, 0)
        host.BackgroundImageLayout = Windows.Forms.ImageLayout.None
        host.Enabled = True
        ' wpfgrid becomes the host's child and fills a control of exactly warp size at the form's
        ' top-left corner.
        host.Child = wpfgrid
        host.Size = New System.Drawing.Size(WarpWidth, WarpHeight)
        host.Location = New System.Drawing.Point(0, 0)
        Me.Controls.Add(host)

        ' The grid is made focusable and focused so it receives keyboard input, and
        ' WpfGrid_LostFocus is notified whenever it loses focus.
        wpfgrid.Focusable = True
        wpfgrid.Focus()
        AddHandler wpfgrid.LostFocus, AddressOf WpfGrid_LostFocus


        'MainTimer Handler
        AddHandler CompositionTarget.Rendering, AddressOf Me.nextframe
    End Sub

    ''' <summary>
    ''' Reallocates both the pixel buffer and the WriteableBitmap at the current WarpWidth and
    ''' WarpHeight, then points the brush at the new bitmap so the overlay stretches it. Call it
    ''' after the warp size changes, or the buffer and bitmap keep their old size.
    ''' </summary>
    Sub ResetWireBit()
        ReDim WirePixels(WarpWidth * WarpHeight * 4 - 1)
        wbitWire = New System.Windows.Media.Imaging.WriteableBitmap(WarpWidth, WarpHeight, 96, 96, PixelFormats.Bgra32, Nothing)
        WpfWireBrush.ImageSource = wbitWire
    End Sub

#End Region

#Region "WPF Functions"

#End Region

#Region "3D Functions"
    ''' <summary>
    ''' Removes the Model of every item whose Name equals name, including duplicates. Out3dsModel3d
    ''' is left in place, and the Contains check skips items that are not currently shown.
    ''' </summary>
    Sub RemoveMeshItemFromWPFRenderer(ByVal name As String)
        For Each item As MeshItem In MeshCol
            If item.Name = name Then
                If VP3d.Children.Contains(item.Model) = True Then VP3d.Children.Remove(item.Model)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes both models of every MeshCol item out of VP3d, whatever the name. The shared capture
    ''' Model and the lights stay.
    ''' </summary>
    Sub RemoveAllMeshItemsFromWPFRenderer()
        For Each item As MeshItem In MeshCol
            If VP3d.Children.Contains(item.Model) = True Then VP3d.Children.Remove(item.Model)
            If VP3d.Children.Contains(item.Out3dsModel3d) = True Then VP3d.Children.Remove(item.Out3dsModel3d)
        Next
    End Sub

    ''' <summary>
    ''' Setting True hides every "Mesh" item's Model and every "3d" item's Out3dsModel3d.
    ''' </summary>
    Public Property skipModel() As Boolean
        Get
            Return m_Skipmodel
        End Get
        Set(ByVal Value As Boolean)
            ' m_Skipmodel is stored before SwitchToSelectedObj is called, because that method
            ' exits at once while skipModel is True. Storing it afterwards would leave the meshes
            ' hidden after switching back to False.
            m_Skipmodel = Value
            If Value = True Then
                For Each item As MeshItem In MeshCol
                    If item.Name.Contains("Mesh") Then
                        If VP3d.Children.Contains(item.Model) = True Then VP3d.Children.Remove(item.Model)
                    End If
                    If item.Name.Contains("3d") Then
                        If VP3d.Children.Contains(item.Out3dsModel3d) = True Then VP3d.Children.Remove(item.Out3dsModel3d)
                    End If
                Next
            Else
                SwitchToSelectedObj(CurrentMeshName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' For "Mesh" items, the selected item's own model is swapped out and the shared Model goes in
    ''' its place. Other "Mesh" items stay visible unless ShowInRenderer is False.
    ''' </summary>
    Sub SwitchToSelectedObj(ByVal name As String)
        If skipModel = True Then Exit Sub ' Don´t add normal mesh if it´s loaded in BG in FFD Mode

        'Kill wire
        If VP3d.Children.Contains(Model) Then VP3d.Children.Remove(Model)
        VP3dOverlay.Children.Remove(Swire)
        VP3dOverlay.Children.Remove(FFDwire)

        Dim addModel As Boolean = False
        For Each item As MeshItem In MeshCol
            If item.Name.Contains("Mesh") Then
                If VP3d.Children.Contains(item.Model) = False Then VP3d.Children.Add(item.Model)
                If item.Name = name Then
                    If VP3d.Children.Contains(item.Model) = True Then
                        VP3d.Children.Remove(item.Model)
                        addModel = True
                    End If
                ElseIf item.ShowInRenderer = False Then
                    If VP3d.Children.Contains(item.Model) = True Then
                        VP3d.Children.Remove(item.Model)
                    End If
                End If

            End If
            ' This check runs after the "Mesh" check, so a name containing both strings ends with
            ' addModel cleared.
            If item.Name.Contains("3d") Then
                ' A "3d" item is first ensured in the viewport, then removed again only if it is
                ' not the selected one and ShowInRenderer is False. The selected item stays, and
                ' clearing addModel keeps the shared Model out.
                If VP3d.Children.Contains(item.Out3dsModel3d) = False Then VP3d.Children.Add(item.Out3dsModel3d)
                If Not item.Name = name Then
                    If item.ShowInRenderer = False Then
                        If VP3d.Children.Contains(item.Out3dsModel3d) = True Then
                            VP3d.Children.Remove(item.Out3dsModel3d)
                        End If
                    End If
                End If
                If item.Name = name Then
                    addModel = False
                End If
            End If
        Next
        ' Worked case: with name "MeshA", the loop removes MeshA's own model and sets addModel, so
        ' the shared Model is shown instead. With name "Car3d", addModel stays False and only
        ' Car3d's Out3dsModel3d represents it.
        If addModel = True Then VP3d.Children.Add(Model)
        'Add wire
        VP3dOverlay.Children.Add(Swire)
        VP3dOverlay.Children.Add(FFDwire)

        ' The lookup uses the key CurrentMeshName. If MeshCol has no such key, mat keeps its
        ' current brush.
        If MeshCol.Contains(CurrentMeshName) Then mat.Brush = CType(MeshCol(CurrentMeshName), MeshItem).WireFrameBrush
        changesmade = True

    End Sub

    ''' <summary>
    ''' Copies the 18 stored parameters of the CamCol entry keyed by name into the toolbox controls,
    ''' one field per control, and marks changes. An unknown name changes nothing, and changesmade
    ''' is not set in that case.
    ''' </summary>
    Sub SwitchToSelectedCam(ByVal name As String)
        If CamCol.Contains(name) Then
            toolbox.numCamX.Value = CType(CamCol(name), CamItem).XPos
            toolbox.numCamY.Value = CType(CamCol(name), CamItem).YPos
            toolbox.numCamZ.Value = CType(CamCol(name), CamItem).ZPos
            toolbox.numLookX.Value = CType(CamCol(name), CamItem).LookAtXPos
            toolbox.numLookY.Value = CType(CamCol(name), CamItem).LookAtYPos
            toolbox.numLookZ.Value = CType(CamCol(name), CamItem).LookAtZPos
            toolbox.numLensX.Value = CType(CamCol(name), CamItem).LensShiftX
            toolbox.numLensY.Value = CType(CamCol(name), CamItem).LensShiftY
            toolbox.numCamNear.Value = CType(CamCol(name), CamItem).Near
            toolbox.numCamFar.Value = CType(CamCol(name), CamItem).Far
            toolbox.numCamFOV.Value = CType(CamCol(name), CamItem).FOV
            toolbox.numLens.Value = CType(CamCol(name), CamItem).Lens
            toolbox.numCamRoll.Value = CType(CamCol(name), CamItem).Roll
            toolbox.numCamAspect.Value = CType(CamCol(name), CamItem).Aspect
            toolbox.numPBCamSite.Value = CType(CamCol(name), CamItem).PBCamSite
            toolbox.numPBCamDevice.Value = CType(CamCol(name), CamItem).PBCamDevice
            toolbox.numPBLightSite.Value = CType(CamCol(name), CamItem).PBLightSite
            toolbox.numPBLightDevice.Value = CType(CamCol(name), CamItem).PBLightDevice
            changesmade = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds a generated test pattern at warp size and makes it the image texture. Any file
    ''' playback from cplayer and the MediaElement is stopped first.
    ''' </summary>
    Sub DefaultTexture()
        UseImageBrush = True
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If cplayer IsNot Nothing Then
            cplayer.StopStream()
            cplayer.Dispose()
        End If
        ' The MediaElement is stopped and detached only when it is currently a child of wpfgrid.
        If wpfgrid.Children.Contains(MEELDSVIDEO) Then
            MEELDSVIDEO.Stop()
            wpfgrid.Children.Remove(MEELDSVIDEO)
        End If

        Dim bmp As New System.Drawing.Bitmap(WarpWidth, WarpHeight)
        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
        g.Clear(System.Drawing.Color.FromArgb(48, 88, 118))

        ' The large circle uses the shorter side as its diameter and is centred on the longer one.
        ' For 1920x1080 it starts at x = 960 - 540 = 420 with diameter 1080.
        If WarpWidth > WarpHeight Then _
           g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth / 2 - WarpHeight / 2), CSng(0), CSng(WarpHeight), CSng(WarpHeight))
        If WarpWidth <= WarpHeight Then _
           g.DrawEllipse(System.Drawing.Pens.White, CSng(0), CSng(WarpHeight / 2 - WarpWidth / 2), CSng(WarpWidth), CSng(WarpWidth))
        ' Small circles have diameter WarpWidth/8, which is 240 for a width of 1920. This one sits
        ' top-centre at x = 960 - 120 = 840, y = 0, and the next is centred vertically at y = 1080
        ' - 540 - 120 = 420.
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth / 2 - WarpWidth / 16), CSng(0), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth / 2 - WarpWidth / 16), CSng(WarpHeight - WarpHeight / 2 - WarpWidth / 16), CSng(WarpWidth / 8), CSng(WarpWidth / 8))

        ' The last three place small circles at bottom-centre (y = 1080 - 240 = 840) and at the
        ' left and right edges of the middle row.
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth / 2 - WarpWidth / 16), CSng(WarpHeight - WarpWidth / 8), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(0), CSng(WarpHeight - WarpHeight / 2 - WarpWidth / 16), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth - WarpWidth / 8), CSng(WarpHeight - WarpHeight / 2 - WarpWidth / 16), CSng(WarpWidth / 8), CSng(WarpWidth / 8))


        g.DrawRectangle(System.Drawing.Pens.White, 0, 0, WarpWidth, WarpHeight)
        g.DrawLine(System.Drawing.Pens.White, 0, 0, WarpWidth, WarpHeight)
        g.DrawLine(System.Drawing.Pens.White, 0, WarpHeight, WarpWidth, 0)

        ' The corner circles use CInt(WarpWidth/8) for their offsets, so at 1920 wide the
        ' right-hand pair starts at x = 1920 - 240 = 1680.
        g.DrawEllipse(System.Drawing.Pens.White, CSng(0), CSng(0), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth - CInt(WarpWidth / 8)), CSng(0), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(0), CSng(WarpHeight - CInt(WarpWidth / 8)), CSng(WarpWidth / 8), CSng(WarpWidth / 8))
        g.DrawEllipse(System.Drawing.Pens.White, CSng(WarpWidth - CInt(WarpWidth / 8)), CSng(WarpHeight - CInt(WarpWidth / 8)), CSng(WarpWidth / 8), CSng(WarpWidth / 8))

        ' Each resource image's left edge is placed 256 px left of the horizontal centre. The
        ' first is centred vertically on the upper quarter line and the second on the lower
        ' quarter line.
        g.DrawImage(My.Resources.sellaza, CInt(WarpWidth / 2 - 256), CInt(WarpHeight / 4 - My.Resources.sellaza.Height / 2), My.Resources.sellaza.Width, My.Resources.sellaza.Height)
        g.DrawImage(My.Resources.PB, CInt(WarpWidth / 2 - 256), CInt(WarpHeight - WarpHeight / 4 - My.Resources.PB.Height / 2), My.Resources.PB.Width, My.Resources.PB.Height)


        Dim info As String = WarpWidth & " x " & WarpHeight & " Pixels"
        Dim font As New System.Drawing.Font("Arial Unicode MS", 32)
        Dim infoSi As SizeF = g.MeasureString(info, font)
        ' The size caption is centred horizontally from its measured width, and its top sits at
        ' WarpHeight/16, which is 67.5 for a height of 1080.
        g.DrawString(info, font, System.Drawing.Brushes.White, WarpWidth / 2 - infoSi.Width / 2, WarpHeight / 16)
        font.Dispose()
        g.Dispose()

        ' The previous bitmap is disposed and bmp is kept as CurrentTextureBitmap, which is why
        ' bmp is not disposed here.
        If CurrentTextureBitmap IsNot Nothing Then CurrentTextureBitmap.Dispose()
        CurrentTextureBitmap = bmp
        ' The same GetHbitmap, copy and DeleteObject sequence as in initWPF is used, so no GDI
        ' handle outlives the call.
        Dim map As IntPtr = bmp.GetHbitmap()
        imgBrush.ImageSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(map, IntPtr.Zero, _
         System.Windows.Int32Rect.Empty, _
         System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        DeleteObject(map)


        UpdateImageBrush()
    End Sub
    ''' <summary>
    ''' set rendering to texmode only, awareness of fbo and no fbo
    ''' </summary>
    ''' <remarks></remarks>
    Sub UpdateToTextureMode()
        ' UpdateTextureMode runs only while isConnected is True. When disconnected, only the local
        ' rendering state changes.
        DrawTextureOnly()
        BypassZoomTexture = False
        changesmade = True
        ShowTexture()
        If isConnected = True Then UpdateTextureMode()
    End Sub

    Sub UpdateTextureFile()
        ' Any cplayer stream is stopped and disposed before a new file is examined, even if the
        ' file turns out to be neither an image nor a video.
        If cplayer IsNot Nothing Then
            cplayer.StopStream()
            cplayer.Dispose()
        End If
        ' Any exception from pausing the MediaElement is discarded, so the file is still loaded.
        Try
            MEELisPlaying = False

            MEELDSVIDEO.Pause()
        Catch ex As Exception

        End Try
        ' These are case-insensitive substring matches anywhere in the path, so ".tif" does not
        ' match ".tiff".
        If TextureFile.ToLowerInvariant().Contains(".bmp") Or _
           TextureFile.ToLowerInvariant().Contains(".jpg") Or _
           TextureFile.ToLowerInvariant().Contains(".png") Or _
           TextureFile.ToLowerInvariant().Contains(".tiff") Then

            Try
                ' A path that does not exist is skipped silently. Only an exception while decoding
                ' shows the message box.
                If File.Exists(TextureFile) = True Then
                    ' The WPF brush loads the file through a Uri, and a separate System.Drawing
                    ' copy is kept in CurrentTextureBitmap.
                    imgBrush.ImageSource = New BitmapImage(New System.Uri(TextureFile))
                    CurrentTextureBitmap = New System.Drawing.Bitmap(TextureFile)
                    UpdateImageBrush()
                End If
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show("Could not open file!", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            End Try
        End If

        ' Video extensions are acted on only when WindowsVersion is Win7; on other versions a
        ' video path does nothing here. Because both tests are substring checks, a path such as
        ' "clip.avi.png" passes both and is handled twice on Win7.
        If WindowsVersion = WinVersions.Win7 AndAlso _
            (TextureFile.ToLowerInvariant().Contains(".m2v") Or _
           TextureFile.ToLowerInvariant().Contains(".mpg") Or _
           TextureFile.ToLowerInvariant().Contains(".mpv") Or _
           TextureFile.ToLowerInvariant().Contains(".avi") Or _
           TextureFile.ToLowerInvariant().Contains(".wmv")) Then

            Try
                If File.Exists(TextureFile) = True Then
                    UpdateVideoBrush(TextureFile)
                End If
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show("Could not open file!", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' After StoreVP3DtoBMP(bmpVP3d), that bitmap is turned into a BitmapSource sized to its own
    ''' width and height and becomes the image texture.
    ''' </summary>
    Sub UpdateTextureFromViewport()
        StoreVP3DtoBMP(bmpVP3d)
        Dim map As IntPtr = bmpVP3d.GetHbitmap()
        Dim bmp As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(map, IntPtr.Zero, _
         System.Windows.Int32Rect.Empty, _
         System.Windows.Media.Imaging.BitmapSizeOptions.FromWidthAndHeight(bmpVP3d.Width, bmpVP3d.Height))

        ' Fill stretches the snapshot over the whole brush area whatever its aspect ratio.
        imgBrush.Stretch = Windows.Media.Stretch.Fill
        imgBrush.ImageSource = bmp
        ' New Bitmap(image) makes a separate copy, so later writes into bmpVP3d do not change
        ' CurrentTextureBitmap.
        CurrentTextureBitmap = New System.Drawing.Bitmap(bmpVP3d)
        UpdateImageBrush()
        ' The GDI handle is freed only after UpdateImageBrush has run. This is fine because the
        ' BitmapSource already holds its own copy of the pixels.
        DeleteObject(map)

    End Sub

    Sub UpdateMarkerOverlayImage()
    End Sub
End Class
