' Hosts a WPF ink canvas inside a Windows Forms control so a grayscale mask can be painted over
' the warp area, with a brush-shaped cursor drawn on a second canvas above it. UpdateBrush and
' UpdateBrushmode set the brush size and shape in shared fields (MaskSize, MaskBrush,
' MaskStechFactor), which MoveCursor and GetMaskSize then read; while TorlaBex reports a
' connection, the same settings are also sent to it. Ink strokes build up on ICMask and are then
' baked into its background. CopyMaskToBG, InvMaskBG and FillBlack each render the canvas, rebuild
' MaskBGbitmap from the pixels, set it as the background, clear the strokes and store an undo
' copy. MaskCanvas_Load builds the hosting tree and sizes ICMask to the control, and
' InitCanvasBrush resizes it to the warp dimensions and adds the cursor layer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms.Integration
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.Windows.Media.Imaging
Imports System.Windows.Ink
Imports System.Drawing.Imaging
Public Class MaskCanvas
    ''' <summary>
    ''' Chooses which cursor shape ShowCursor reveals and which image UpdateBrushmode loads.
    ''' </summary>
    Public CurrentBrush As Brushmode
    ''' <summary>
    ''' Brush image last loaded by UpdateBrushmode and returned by GetMaskImage; edit modes other
    ''' than mask and maskdelete leave it unchanged.
    ''' </summary>
    Public MaskBrush As BitmapSource
    Public MaskBrushOpacity As BitmapImage

    ''' <summary>
    ''' Soft and solid variants share a cursor shape; they differ only in the image file loaded and
    ''' the name sent to TorlaBex.
    ''' </summary>
    Enum Brushmode
        solidsquare
        softsquare
        solidcircle
        softcircle
    End Enum

    Public WithEvents canvashost As New Forms.Integration.ElementHost
    Public WithEvents canvasgrid As New System.Windows.Controls.Grid
    ''' <summary>
    ''' Overlay canvas for the cursor shapes; it is added to canvasgrid after ICMask, so it renders
    ''' on top of the mask.
    ''' </summary>
    Public WithEvents ICCur As System.Windows.Controls.Canvas = New System.Windows.Controls.Canvas
    ''' <summary>
    ''' Only one of the two shapes is made visible, chosen by CurrentBrush, but MoveCursor positions
    ''' both together.
    ''' </summary>
    Dim CurCircular As Ellipse = New Ellipse
    Dim CurSquare As Rectangle = New Rectangle
    ''' <summary>
    ''' Ink surface: the user paints strokes on it, and its background holds the baked mask image.
    ''' </summary>
    Public WithEvents ICMask As CustomCanvas = New CustomCanvas


    Public Mask As Bitmap
    Public MaskPrevPoint As Point
    ''' <summary>
    ''' Horizontal stretch applied only to brush width, both for the cursor and in GetMaskSize;
    ''' heights are never scaled by it.
    ''' </summary>
    Private MaskStechFactor As Double = 1.0R
    ''' <summary>
    ''' Last size passed to UpdateBrush(Double), kept so ReInitCanvasBrush can recompute the cursor
    ''' with a new stretch factor.
    ''' </summary>
    Private m_BrushSize As Double = 100.0R
    ''' <summary>
    ''' Brush footprint in ICMask units, before stretch and cursor scaling are applied.
    ''' </summary>
    Public MaskSize As Size = New Size(6, 6)
    ''' <summary>
    ''' The cursor is drawn at this fraction of the brush size; for example, a 50-unit brush shows a
    ''' 25-unit cursor.
    ''' </summary>
    Private MaskCurSizeFactor As Double = 0.5

    ''' <summary>
    ''' Changing the factor alone would leave the cursor at its old width, so the stored brush size
    ''' is passed through UpdateBrush again.
    ''' </summary>
    Sub ReInitCanvasBrush(factor As Double)
        MaskStechFactor = factor
        UpdateBrush(m_BrushSize)
    End Sub

    Sub InitCanvasBrush()
        ' The edit mode is switched to mask only for the UpdateBrushmode call, so that it loads
        ' the black soft-circle image, and is then set to position mode.
        CurrentBrush = Brushmode.softcircle
        TorlaBex.emode = TorlaBex.editmode.mask
        UpdateBrushmode()
        TorlaBex.emode = TorlaBex.editmode.position
        CurrentBrush = Brushmode.softcircle


        ' White background bitmap at warp size, matching the ICMask dimensions set just below.
        MaskBGbitmap = New Bitmap(TorlaBex.WarpWidth, TorlaBex.WarpHeight)
        Using g As Graphics = Graphics.FromImage(MaskBGbitmap)
            g.Clear(System.Drawing.Color.White)
        End Using
        ICMask.Width = TorlaBex.WarpWidth
        ICMask.Height = TorlaBex.WarpHeight
        canvasgrid.Children.Add(ICMask)
        ICCur.Width = TorlaBex.WarpWidth
        ICCur.Height = TorlaBex.WarpHeight
        ICCur.Margin = New Thickness(0, 0, 0, 0)

        ' One half-transparent gray brush (alpha 128 of 255) fills both cursor shapes.
        Dim maskbrushcur As New SolidColorBrush
        maskbrushcur.Color = Windows.Media.Color.FromArgb(128, 128, 128, 128)
        CurCircular.Fill = maskbrushcur
        CurCircular.StrokeThickness = 1
        CurCircular.Stroke = Brushes.Gray
        CurSquare.Fill = maskbrushcur
        CurSquare.StrokeThickness = 1
        CurSquare.Stroke = Brushes.Gray


        CurCircular.Width = MaskSize.Width
        CurCircular.Height = MaskSize.Height

        CurSquare.Width = MaskSize.Width
        CurSquare.Height = MaskSize.Height


        ' With left/top alignment and zero margin, the shapes sit at the canvas origin; MoveCursor
        ' later places them by writing the left and top margins.
        CurCircular.Margin = New Thickness(0, 0, 0, 0)
        CurSquare.Margin = New Thickness(0, 0, 0, 0)
        CurCircular.HorizontalAlignment = HorizontalAlignment.Left
        CurCircular.VerticalAlignment = VerticalAlignment.Top
        CurSquare.HorizontalAlignment = HorizontalAlignment.Left
        CurSquare.VerticalAlignment = VerticalAlignment.Top
        ICCur.Children.Add(CurCircular)
        ICCur.Children.Add(CurSquare)
        canvasgrid.Children.Add(ICCur)
        ' Everything starts hidden; ShowCursor reveals the layer and the one matching shape.
        CurCircular.Visibility = Windows.Visibility.Hidden
        CurSquare.Visibility = Windows.Visibility.Hidden
        ICCur.Visibility = Windows.Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Makes the overlay and the shape for CurrentBrush visible without moving it; the other
    ''' shape's visibility is left as it was.
    ''' </summary>
    Sub ShowCursor()
        ICCur.Visibility = Windows.Visibility.Visible
        Select Case CurrentBrush
            Case Brushmode.softcircle
                CurCircular.Visibility = Windows.Visibility.Visible
            Case Brushmode.softsquare
                CurSquare.Visibility = Windows.Visibility.Visible
            Case Brushmode.solidcircle
                CurCircular.Visibility = Windows.Visibility.Visible
            Case Brushmode.solidsquare
                CurSquare.Visibility = Windows.Visibility.Visible
        End Select
    End Sub
    ''' <summary>
    ''' Like ShowCursor, but also centres the shape on pt through MoveCursor.
    ''' </summary>
    Sub ShowCursor(pt As Point)
        ICCur.Visibility = Windows.Visibility.Visible
        Select Case CurrentBrush
            Case Brushmode.softcircle
                CurCircular.Visibility = Windows.Visibility.Visible
            Case Brushmode.softsquare
                CurSquare.Visibility = Windows.Visibility.Visible
            Case Brushmode.solidcircle
                CurCircular.Visibility = Windows.Visibility.Visible
            Case Brushmode.solidsquare
                CurSquare.Visibility = Windows.Visibility.Visible
        End Select
        MoveCursor(pt)
    End Sub
    ''' <summary>
    ''' Centres the cursor on pt and clamps it inside the warp area. tf is a horizontal multiplier
    ''' taken from the stretched orientation name: 2 for Left and Right, 3 for T1 to T3, 4 for Q1 to
    ''' Q4, and 1 otherwise.
    ''' </summary>
    Sub MoveCursor(pt As Point)
        Dim tf As Integer = 1
        Select Case TorlaBex.StrechedOrientation
            Case "Left"
                tf = 2
            Case "Right"
                tf = 2
            Case "T1"
                tf = 3
            Case "T2"
                tf = 3
            Case "T3"
                tf = 3
            Case "Q1"
                tf = 4
            Case "Q2"
                tf = 4
            Case "Q3"
                tf = 4
            Case "Q4"
                tf = 4
            Case Else
                tf = 1
        End Select

        ' In stretched mode, pt.X is multiplied by tf, the right clamp uses WarpWidth*tf, and the
        ' cursor width includes MaskStechFactor. Example: tf 2, MaskSize.Width 50 and factors 0.5
        ' and 1 with pt.X 100 give xx = 200 - 12.5 = 187.5.
        If TorlaBex.StrechedMode Then

            Dim xx As Double = pt.X * tf - (MaskSize.Width * MaskCurSizeFactor * MaskStechFactor / 2)
            Dim yy As Double = pt.Y - (MaskSize.Height * MaskCurSizeFactor / 2)
            ' The clamps keep the whole cursor inside the area: the left and top edges stop at 0,
            ' and the far edges stop at the area's edge.
            If xx < 0 Then xx = 0
            If xx > ((TorlaBex.WarpWidth * tf)) - (MaskSize.Width * MaskCurSizeFactor * MaskStechFactor) Then xx = ((TorlaBex.WarpWidth * tf)) - (MaskSize.Width * MaskCurSizeFactor * MaskStechFactor)
            If yy < 0 Then yy = 0
            If yy > TorlaBex.WarpHeight - (MaskSize.Height * MaskCurSizeFactor) Then yy = TorlaBex.WarpHeight - (MaskSize.Height * MaskCurSizeFactor)
            CurCircular.Margin = New Thickness(xx, yy, 0, 0)
            CurSquare.Margin = New Thickness(xx, yy, 0, 0)
            Return
        End If

        ' Unstretched case, with no tf and no MaskStechFactor. Example: MaskSize 50x50 and pt
        ' (10,100) give xxx = 10 - 12.5 = -2.5, which is clamped to 0, and yyy = 87.5.
        Dim xxx As Double = pt.X - (MaskSize.Width * MaskCurSizeFactor / 2)
        Dim yyy As Double = pt.Y - (MaskSize.Height * MaskCurSizeFactor / 2)
        If xxx < 0 Then xxx = 0
        If xxx > TorlaBex.WarpWidth - (MaskSize.Width * MaskCurSizeFactor) Then xxx = TorlaBex.WarpWidth - (MaskSize.Width * MaskCurSizeFactor)
        If yyy < 0 Then yyy = 0
        If yyy > TorlaBex.WarpHeight - (MaskSize.Height * MaskCurSizeFactor) Then yyy = TorlaBex.WarpHeight - (MaskSize.Height * MaskCurSizeFactor)
        CurCircular.Margin = New Thickness(xxx, yyy, 0, 0)
        CurSquare.Margin = New Thickness(xxx, yyy, 0, 0)
    End Sub
    Sub HideCursor()
        ICCur.Visibility = Windows.Visibility.Hidden
        CurCircular.Visibility = Windows.Visibility.Hidden
        CurSquare.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' initCanvas runs first because it creates the host and sizes ICMask from the control, and
    ''' UpdateBrush later reads ICMask's size.
    ''' </summary>
    Private Sub MaskCanvas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        initCanvas()
        Mask = New Bitmap(Me.Width, Me.Height)
    End Sub
    ''' <summary>
    ''' Picks the brush image from the edit mode and CurrentBrush. In maskdelete mode it loads the
    ''' *_w.png files and reports "Delete"; in mask mode it loads the *_b.png files and reports
    ''' "Mask". In any other mode it does nothing beyond the forced collection. Files are resolved
    ''' under data/warper in the application startup folder.
    ''' </summary>
    Public Sub UpdateBrushmode()
        ' Forces a full collection and waits for finalizers before new images are created; each
        ' image-heavy method below opens with the same pair.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        Dim src As BitmapSource
        If TorlaBex.emode = TorlaBex.editmode.maskdelete Then
            Select Case CurrentBrush
                Case Brushmode.softcircle
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/soft_circle_w.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    ' Brush type names are sent only while TorlaBex reports a connection.
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SoftCircle")
                Case Brushmode.softsquare
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/soft_square_w.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SoftSquare")
                Case Brushmode.solidcircle
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/solid_circle_w.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SolidCircle")
                Case Brushmode.solidsquare
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/solid_square_w.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SolidSquare")
            End Select
            If TorlaBex.isConnected Then TorlaBex.UpdateBrushMode("Delete")
        End If

        If TorlaBex.emode = TorlaBex.editmode.mask Then
            Select Case CurrentBrush
                Case Brushmode.softcircle
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/soft_circle_b.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SoftCircle")
                Case Brushmode.softsquare
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/soft_square_b.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SoftSquare")
                Case Brushmode.solidcircle
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/solid_circle_b.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SolidCircle")
                Case Brushmode.solidsquare
                    Dim bi As New BitmapImage()
                    bi.BeginInit()
                    bi.UriSource = New Uri(System.Windows.Forms.Application.StartupPath + "/data/warper/solid_square_b.png", UriKind.RelativeOrAbsolute)
                    bi.EndInit()
                    src = bi
                    MaskBrush = src
                    If TorlaBex.isConnected Then TorlaBex.UpdateBrushtype("SolidSquare")
            End Select
            If TorlaBex.isConnected Then TorlaBex.UpdateBrushMode("Mask")
        End If
    End Sub


    ''' <summary>
    ''' Sizes the brush. A size outside (0, canvas size) is ignored and the previous MaskSize is
    ''' kept; when connected, a size outside (0, connected resolution) is ignored too. m_BrushSize
    ''' is stored before these checks, so it can hold a rejected value.
    ''' </summary>
    Sub UpdateBrush(bsize As Double)

        m_BrushSize = bsize

        If TorlaBex.isConnected Then

            If bsize > 0 And bsize < TorlaBex.ConnectedResolution.Width And bsize > 0 And bsize < TorlaBex.ConnectedResolution.Height And bsize > 0 And bsize < ICMask.Width And bsize > 0 And bsize < ICMask.Height Then

                ' When connected, bsize is in device pixels and is mapped into canvas units.
                ' Example: a 1920x1080 resolution, a 960x540 canvas and bsize 100 give tfx =
                ' 960*100/1920 = 50. The canvas height at the device aspect ratio is 540, so tfy =
                ' 540/540*50 = 50.
                Dim tfx As Double = (ICMask.Width * bsize) / TorlaBex.ConnectedResolution.Width
                Dim tmpwmaskheightratio As Double = (TorlaBex.ConnectedResolution.Height / TorlaBex.ConnectedResolution.Width) * ICMask.Width
                ' tfy scales with how far the canvas height differs from the height the device
                ' aspect ratio implies; a 1080-high canvas in the example above would give tfy =
                ' 100.
                Dim tfy As Double = ((ICMask.Height / tmpwmaskheightratio) * tfx)

                ' MaskSize.Width does not include MaskStechFactor here. The cursor sizes below
                ' multiply by it, and by MaskCurSizeFactor.
                MaskSize = New Size(tfx, tfy)
                CurCircular.Width = MaskSize.Width * MaskStechFactor * MaskCurSizeFactor
                CurCircular.Height = MaskSize.Height * MaskCurSizeFactor
                CurSquare.Width = MaskSize.Width * MaskStechFactor * MaskCurSizeFactor
                CurSquare.Height = MaskSize.Height * MaskCurSizeFactor
            End If

        Else
            ' When not connected, bsize is used directly in canvas units as a square.
            If bsize > 0 And bsize < ICMask.Width And bsize > 0 And bsize < ICMask.Height Then
                MaskSize = New Size(bsize, bsize)
                CurCircular.Width = MaskSize.Width * MaskStechFactor * MaskCurSizeFactor
                CurCircular.Height = MaskSize.Height * MaskCurSizeFactor
                CurSquare.Width = MaskSize.Width * MaskStechFactor * MaskCurSizeFactor
                CurSquare.Height = MaskSize.Height * MaskCurSizeFactor
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds a soft round brush image in code. A radial gradient from black at the centre to white
    ''' at the rim is rendered off-screen, and each pixel's alpha is set to 255 minus its gray
    ''' value, so the centre is opaque and the rim transparent. Pixels are black when bwcolor is
    ''' True and white otherwise. The result goes to MaskSrc, and MaskSize is set to a bSize square.
    ''' </summary>
    Sub UpdateBrush(bSize As Integer, bwcolor As Boolean)

        MaskSize.Width = bSize
        MaskSize.Height = bSize
        Dim r As New Rectangle
        r.BeginInit()
        r.Width = bSize
        r.Height = bSize

        Dim rg As New RadialGradientBrush
        rg.GradientOrigin = New System.Windows.Point(0.5, 0.5)

        Dim c As Integer = 0


        ' Gradient offsets are fractions of the radius. Gray rises steeply and reaches 254 at half
        ' the radius, so alpha falls from 255 at the centre to 1 at 0.5 and is 0 from 0.6 out to
        ' the rim.
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(0, 0, 0), 0.0))
        c = 175
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.1))
        c = 229
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.2))
        c = 247
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.3))
        c = 253
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.4))
        c = 254
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.5))
        c = 255
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.6))
        c = 255
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.7))
        c = 255
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.8))
        c = 255
        rg.GradientStops.Add(New GradientStop(Color.FromRgb(c, c, c), 0.9))
        rg.GradientStops.Add(New GradientStop(Colors.White, 1.0))
        r.Fill = rg

        r.EndInit()
        ' The rectangle is never placed in a visual tree, so this explicit layout pass gives it a
        ' rendered size before RenderTargetBitmap draws it.
        r.Measure(New Size(bSize, bSize))
        r.Arrange(New Rect(0, 0, bSize, bSize))
        r.UpdateLayout()


        ' Rendering at 96 DPI makes one device-independent unit equal one pixel, so the bSize-wide
        ' shape fills the bitmap exactly.
        Dim bmp As New Windows.Media.Imaging.RenderTargetBitmap(bSize, bSize, 96, 96, Windows.Media.PixelFormats.Pbgra32)

        bmp.Render(r)

        Dim rawImage(CInt(bSize * bSize * 4)) As Byte
        Dim bpp As Integer = 4
        Dim stride As Integer = bSize * bpp
        bmp.CopyPixels(rawImage, stride, 0)

        Dim bl As New Bitmap(bSize, bSize, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
        Dim blimage As New BitmapProcessing.FastBitmap(bl)

        blimage.LockImage()
        Dim pos As Integer
        For y As Integer = 0 To bmp.Height - 1
            For x As Integer = 0 To bmp.Width - 1

                ' Pbgra32 stores bytes in blue, green, red, alpha order, so pos+1 is green; since
                ' the gradient is gray, any colour byte would give the same value.
                pos = y * (bSize * 4) + (x * 4)
                If bwcolor Then
                    blimage.SetPixel(x, y, System.Drawing.Color.FromArgb(255 - rawImage(pos + 1), 0, 0, 0))
                Else
                    blimage.SetPixel(x, y, System.Drawing.Color.FromArgb(255 - rawImage(pos + 1), 255, 255, 255))
                End If


            Next
        Next
        blimage.UnlockImage()


        Dim hBmp As IntPtr
        ' GetHbitmap fills transparent areas with the given colour, chosen to match the brush
        ' colour; the GDI handle it returns is released right after conversion.
        If bwcolor Then hBmp = bl.GetHbitmap(System.Drawing.Color.White) Else hBmp = bl.GetHbitmap(System.Drawing.Color.Black)
        Dim sizeOptions As Int32Rect = New System.Windows.Int32Rect(0, 0, bSize, bSize)
        MaskSrc = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp, IntPtr.Zero, sizeOptions, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        TorlaBex.DeleteObject(hBmp)
    End Sub


    Dim MaskSrc As BitmapSource
    Public Function GetMaskImage() As BitmapSource
        Return MaskBrush
    End Function
    ''' <summary>
    ''' Returns the brush footprint with the stretch applied to width only: MaskSize 50x50 with
    ''' factor 2 gives 100x50.
    ''' </summary>
    Public Function GetMaskSize() As Size
        Return New Size(MaskSize.Width * MaskStechFactor, MaskSize.Height)
    End Function

    ''' <summary>
    ''' Sizes ICMask to the control, puts it in ink mode with 50x50 strokes on a white background,
    ''' and hosts the WPF grid in an ElementHost that fills the control.
    ''' </summary>
    Private Sub initCanvas()
        ICMask.Margin = New Thickness(0, 0, 0, 0)
        ICMask.Height = Me.Height
        ICMask.Width = Me.Width
        ICMask.EditingMode = InkCanvasEditingMode.Ink
        Dim dr As New DrawingAttributes

        dr.Height = 50
        dr.Width = 50
        ICMask.DefaultDrawingAttributes = dr
        ICMask.Strokes.Clear()
        ICMask.Background = New SolidColorBrush(Windows.Media.Colors.White)
        canvasgrid.Children.Add(ICMask)
        canvashost.BackColorTransparent = False

        canvashost.BackColor = System.Drawing.Color.FromArgb(255, 0, 0, 0)
        canvashost.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        canvashost.Enabled = True
        canvashost.Child = canvasgrid

        canvashost.Size = New System.Drawing.Size(Me.Width, Me.Height)
        canvashost.Location = New System.Drawing.Point(0, 0)

        Me.Controls.Add(canvashost)
    End Sub


    ''' <summary>
    ''' GDI copy of the current baked mask; each bake method rebuilds it and hands it to TorlaBex
    ''' for undo.
    ''' </summary>
    Dim MaskBGbitmap As Bitmap
    Dim MaskBGproc As BitmapProcessing.FastBitmap
    ''' <summary>
    ''' Shows a supplied bitmap as the mask background, using only its top-left region at ICMask's
    ''' size, and discards pending strokes. MaskBGbitmap is not updated here, and no undo entry is
    ''' stored.
    ''' </summary>
    Public Sub ApplyMaskToBG(sourceimg As Bitmap)

        GC.Collect()
        GC.WaitForPendingFinalizers()


        Dim sourceHBit As IntPtr = sourceimg.GetHbitmap()
        Dim sourceTsize As Int32Rect = New System.Windows.Int32Rect(0, 0, ICMask.Width, ICMask.Height)
        Dim sourceSrc As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(sourceHBit, IntPtr.Zero, sourceTsize, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        ICMask.Background = New ImageBrush(sourceSrc)


        TorlaBex.DeleteObject(sourceHBit)

        ICMask.Strokes.Clear()
    End Sub
    ''' <summary>
    ''' Bakes the current ink strokes into the background. The canvas is rendered before
    ''' Strokes.Clear; in the other order the strokes would be lost instead of merged.
    ''' </summary>
    Public Sub CopyMaskToBG()

        GC.Collect()
        GC.WaitForPendingFinalizers()


        Dim rdr1 As New Windows.Media.Imaging.RenderTargetBitmap(ICMask.Width, ICMask.Height, 96, 96, Windows.Media.PixelFormats.Pbgra32)

        rdr1.Render(ICMask)

        ' Each row is width*4 bytes, so pixel (x, y) starts at byte y*width*4 + x*4; on a 960-wide
        ' canvas, pixel (2, 1) starts at byte 3848.
        Dim rawImage(ICMask.Height * ICMask.Width * 4) As Byte
        Dim bpp As Integer = 4
        Dim stride As Integer = ICMask.Width * bpp
        rdr1.CopyPixels(rawImage, stride, 0)
        MaskBGbitmap = New Bitmap(CInt(ICMask.Width), CInt(ICMask.Height))
        Dim MaskBGproc As New BitmapProcessing.FastBitmap(MaskBGbitmap)
        Dim pos As Integer

        MaskBGproc.LockImage()
        For y As Integer = 0 To rdr1.Height - 1
            For x As Integer = 0 To rdr1.Width - 1

                pos = y * (ICMask.Width * 4) + (x * 4)


                ' Each pixel is written fully opaque, so the rendered alpha is dropped.
                MaskBGproc.SetPixel(x, y, System.Drawing.Color.FromArgb(255, rawImage(pos), rawImage(pos + 1), rawImage(pos + 2)))

            Next
        Next
        MaskBGproc.UnlockImage()


        Dim hBmp1 As IntPtr = MaskBGbitmap.GetHbitmap()
        Dim sizeOptions1 As Int32Rect = New System.Windows.Int32Rect(0, 0, ICMask.Width, ICMask.Height)
        ' The rebuilt bitmap is converted back to a WPF image and set as the background, so the
        ' screen and MaskBGbitmap hold the same pixels before the strokes are cleared.
        Dim tmpMaskbrush As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp1, IntPtr.Zero, sizeOptions1, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        ICMask.Background = New ImageBrush(tmpMaskbrush)
        TorlaBex.DeleteObject(hBmp1)
        ICMask.Strokes.Clear()
        ' The undo store receives the new bitmap under the current mesh name.
        TorlaBex.UndoStoreMask(TorlaBex.CurrentMeshName, MaskBGbitmap)

    End Sub
    ''' <summary>
    ''' Does the same bake as CopyMaskToBG but replaces each colour byte with 255 minus its value,
    ''' so white 255 becomes 0 and mid gray 128 becomes 127. Pending strokes are inverted along with
    ''' the background.
    ''' </summary>
    Public Sub InvMaskBG()

        GC.Collect()
        GC.WaitForPendingFinalizers()


        Dim rdr1 As New Windows.Media.Imaging.RenderTargetBitmap(ICMask.Width, ICMask.Height, 96, 96, Windows.Media.PixelFormats.Pbgra32)

        rdr1.Render(ICMask)

        Dim rawImage(ICMask.Height * ICMask.Width * 4) As Byte
        Dim bpp As Integer = 4
        Dim stride As Integer = ICMask.Width * bpp
        rdr1.CopyPixels(rawImage, stride, 0)
        MaskBGbitmap = New Bitmap(CInt(ICMask.Width), CInt(ICMask.Height))
        Dim MaskBGproc As New BitmapProcessing.FastBitmap(MaskBGbitmap)
        Dim pos As Integer

        MaskBGproc.LockImage()
        For y As Integer = 0 To rdr1.Height - 1
            For x As Integer = 0 To rdr1.Width - 1

                pos = y * (ICMask.Width * 4) + (x * 4)


                MaskBGproc.SetPixel(x, y, System.Drawing.Color.FromArgb(255, (255 - rawImage(pos)), (255 - rawImage(pos + 1)), (255 - rawImage(pos + 2))))

            Next
        Next
        MaskBGproc.UnlockImage()


        Dim hBmp1 As IntPtr = MaskBGbitmap.GetHbitmap()
        Dim sizeOptions1 As Int32Rect = New System.Windows.Int32Rect(0, 0, ICMask.Width, ICMask.Height)
        Dim tmpMaskbrush As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp1, IntPtr.Zero, sizeOptions1, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        ICMask.Background = New ImageBrush(tmpMaskbrush)
        TorlaBex.DeleteObject(hBmp1)
        ICMask.Strokes.Clear()
        TorlaBex.UndoStoreMask(TorlaBex.CurrentMeshName, MaskBGbitmap)

    End Sub
    ''' <summary>
    ''' First bakes strokes the same way CopyMaskToBG does, so the fill can see them. It then
    ''' flood-fills MaskBGbitmap with black from ipoint and shows the result. Only the filled state
    ''' goes to the undo store, not the intermediate bake.
    ''' </summary>
    Public Sub FillBlack(ipoint As Point)
        GC.Collect()
        GC.WaitForPendingFinalizers()


        Dim rdr1 As New Windows.Media.Imaging.RenderTargetBitmap(ICMask.Width, ICMask.Height, 96, 96, Windows.Media.PixelFormats.Pbgra32)

        rdr1.Render(ICMask)

        Dim rawImage(ICMask.Height * ICMask.Width * 4) As Byte
        Dim bpp As Integer = 4
        Dim stride As Integer = ICMask.Width * bpp
        rdr1.CopyPixels(rawImage, stride, 0)
        MaskBGbitmap = New Bitmap(CInt(ICMask.Width), CInt(ICMask.Height))
        Dim MaskBGproc As New BitmapProcessing.FastBitmap(MaskBGbitmap)
        Dim pos As Integer

        MaskBGproc.LockImage()
        For y As Integer = 0 To rdr1.Height - 1
            For x As Integer = 0 To rdr1.Width - 1

                pos = y * (ICMask.Width * 4) + (x * 4)


                MaskBGproc.SetPixel(x, y, System.Drawing.Color.FromArgb(255, rawImage(pos), rawImage(pos + 1), rawImage(pos + 2)))

            Next
        Next
        MaskBGproc.UnlockImage()


        Dim hBmp1 As IntPtr = MaskBGbitmap.GetHbitmap()
        Dim sizeOptions1 As Int32Rect = New System.Windows.Int32Rect(0, 0, ICMask.Width, ICMask.Height)
        Dim tmpMaskbrush As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp1, IntPtr.Zero, sizeOptions1, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
        ICMask.Background = New ImageBrush(tmpMaskbrush)
        TorlaBex.DeleteObject(hBmp1)
        ICMask.Strokes.Clear()

        GC.Collect()
        GC.WaitForPendingFinalizers()


        If MaskBGbitmap IsNot Nothing Then

            ' CInt rounds the WPF point coordinates to the nearest integer pixel.
            Flood.UnsafeFloodFill(MaskBGbitmap, CInt(ipoint.X), CInt(ipoint.Y), System.Drawing.Color.Black)

            Dim hBmp2 As IntPtr = MaskBGbitmap.GetHbitmap()
            Dim sizeOptions2 As Int32Rect = New System.Windows.Int32Rect(0, 0, ICMask.Width, ICMask.Height)
            Dim src16 As BitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBmp2, IntPtr.Zero, sizeOptions2, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
            ICMask.Background = New ImageBrush(src16)
            TorlaBex.DeleteObject(hBmp2)

            TorlaBex.UndoStoreMask(TorlaBex.CurrentMeshName, MaskBGbitmap)
        End If

    End Sub

End Class
