' Implements the toolbox form's handlers for choosing the 2D edit mode, painting and exporting the
' mask, capturing the 3D viewport, resetting selections and texture settings, and starting network
' sessions. Most handlers only change shared state on TorlaBex, such as emode, cursors, dmode
' flags and changesmade, and then let TorlaBex repaint or update. The mask is read back from the
' MaskCanvas.ICMask ink canvas as WPF pixels and turned into a System.Drawing bitmap whose alpha
' comes from the canvas's blue channel. When TorlaBex.isConnected is set, mask and brush changes
' are also sent on through TorlaBex's Update methods after they are applied locally.
Imports System.Windows.Media.Imaging

Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    'changes to viewport controls checkbox registration
    Private Sub cbxShowInRenderer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxShowInRenderer.Click
        ' Copies the checkbox state and raises both the changesmade and exitwithsave flags on
        ' TorlaBex.
        TorlaBex.ShowInRenderer = cbxShowInRenderer.Checked
        TorlaBex.changesmade = True
        TorlaBex.exitwithsave = True
    End Sub

    'network related tools
    Private Sub RemoteServerToolStripMenuItem_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoteServerToolStripMenuItem.CheckStateChanged
    End Sub

    'update brush size for mask editor
    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        ' toolboxshown only becomes True in toolbox_Shown, so value changes made before the form
        ' is shown never reach the canvas. toolbox_Shown sets the flag before it sets the value to
        ' 100, so that reset does reach the brush.
        If toolboxshown Then MaskCanvas.UpdateBrush(TrackBar1.Value)
    End Sub

    'export mask function - saves only mask as PNG
    Private Sub ExportMaskToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportMaskToolStripMenuItem.Click
        'select the output file name (this will also be used for all subsequent 'automatic' outputs)
        TorlaBex.sfile.Filter = "Png Files(*.png)|*.png"
        ' The save dialog is shared through TorlaBex, so the old file name is cleared and the PNG
        ' filter is set again on every export.
        TorlaBex.sfile.FileName = ""
        If TorlaBex.sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' StoreMask returns False only when writing the PNG throws. In that case the message
            ' is shown and neither CurrentSavePath nor the automation call is touched.
            If Not StoreMask(TorlaBex.sfile.FileName.ToString()) Then
                Sellaza.Tools.Ui.MsgBox.Show("The mask could not be saved to " & TorlaBex.sfile.FileName.ToString())
                Exit Sub
            End If
            ' The path is recorded only after a successful save.
            TorlaBex.CurrentSavePath = TorlaBex.sfile.FileName.ToString()

            'send output file path to applet for automatic input to 3ds max database
            PBAutomation.AutoAddContentFromLocalNodeW(TorlaBex.sfile.FileName.ToString())
        End If

    End Sub

    'generate and save the mask; False when the file could not be written
    Function StoreMask(ByVal lfile As String) As Boolean

        'capture as RenderTargetBitmap
        Dim sourceBitmap As New RenderTargetBitmap(MaskCanvas.ICMask.Width, MaskCanvas.ICMask.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        ' The canvas is rendered at 96 dpi, so each device-independent unit of ICMask becomes one
        ' pixel in the Pbgra32 buffer.
        sourceBitmap.Render(MaskCanvas.ICMask)
        ' A VB array bound is the last index, so this buffer holds H*W*4+1 bytes, one more than
        ' CopyPixels fills.
        Dim bPixels(MaskCanvas.ICMask.Height * MaskCanvas.ICMask.Width * 4) As Byte
        ' Bytes per row for 4-byte pixels. For example, a width of 640 gives 2560.
        Dim stride As Integer = MaskCanvas.ICMask.Width * 4

        'copy to byte array
        sourceBitmap.CopyPixels(bPixels, stride, 0)
        Dim temp As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
        Dim outimg As New BitmapProcessing.FastBitmap(temp)
        Dim indx As Integer
        ' All SetPixel calls fall between LockImage and UnlockImage, and temp is only saved or
        ' drawn after UnlockImage.
        outimg.LockImage()
        For yy As Integer = 0 To sourceBitmap.Height - 1
            For xx As Integer = 0 To sourceBitmap.Width - 1
                ' Pbgra32 stores bytes in B, G, R, A order, so indx points at the blue byte of
                ' pixel (xx, yy). For example, x=2 and y=1 at width 640 gives 1*2560+8 = 2568.
                indx = yy * MaskCanvas.ICMask.Width * 4 + xx * 4
                ' Only the blue byte is read, and the output is always black with alpha = 255 -
                ' blue. A white canvas pixel (255) becomes fully transparent, a black one (0)
                ' becomes opaque, and a blue of 200 gives alpha 55.
                outimg.SetPixel(xx, yy, Color.FromArgb(255 - bPixels(indx), 0, 0, 0))
            Next xx
        Next yy
        outimg.UnlockImage()

        Dim saved As Boolean = True
        ' When the warp resolution differs from the canvas size, the mask is stretched to
        ' WarpWidth x WarpHeight before it is saved. For example, an 800x600 canvas with a
        ' 1920x1080 warp is saved at 1920x1080. Otherwise temp is saved as it is.
        If TorlaBex.WarpWidth <> MaskCanvas.ICMask.Width Or TorlaBex.WarpHeight <> MaskCanvas.ICMask.Height Then
            Dim tempbitmap As New Bitmap(TorlaBex.WarpWidth, TorlaBex.WarpHeight)
            Dim g As Graphics = Graphics.FromImage(tempbitmap)
            g.DrawImage(temp, 0, 0, TorlaBex.WarpWidth, TorlaBex.WarpHeight)
            Try
                ' A failed write is caught here and only turns saved to False, so the disposals
                ' below still run.
                tempbitmap.Save(lfile, System.Drawing.Imaging.ImageFormat.Png)
            Catch
                saved = False
            End Try
            tempbitmap.Dispose()
            g.Dispose()
        Else
            Try
                temp.Save(lfile, System.Drawing.Imaging.ImageFormat.Png)
            Catch
                saved = False
            End Try

        End If
        ' temp is disposed in both branches. tempbitmap and g exist only in the scaled branch and
        ' are disposed there.
        temp.Dispose()

        ' Forces a collection and waits for pending finalizers after the large capture buffers,
        ' before the result is returned.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return saved

    End Function

    'get Bitmap of mask from screen (not from inputs array)
    Public Function GetMaskBitmap() As Bitmap

        'capture as RenderTargetBitmap
        Dim sourceBitmap As New RenderTargetBitmap(MaskCanvas.ICMask.Width, MaskCanvas.ICMask.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        ' The capture and conversion repeat StoreMask step for step, but here the bitmap stays at
        ' canvas size, with no warp scaling and no file write.
        sourceBitmap.Render(MaskCanvas.ICMask)
        Dim bPixels(MaskCanvas.ICMask.Height * MaskCanvas.ICMask.Width * 4) As Byte
        Dim stride As Integer = MaskCanvas.ICMask.Width * 4

        'copy to byte array
        sourceBitmap.CopyPixels(bPixels, stride, 0)
        Dim temp As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
        Dim outimg As New BitmapProcessing.FastBitmap(temp)
        Dim indx As Integer
        outimg.LockImage()
        For yy As Integer = 0 To sourceBitmap.Height - 1
            For xx As Integer = 0 To sourceBitmap.Width - 1
                indx = yy * MaskCanvas.ICMask.Width * 4 + xx * 4
                outimg.SetPixel(xx, yy, Color.FromArgb(255 - bPixels(indx), 0, 0, 0))
            Next xx
        Next yy
        outimg.UnlockImage()

        ' The caller receives a new Bitmap and is responsible for disposing it.
        Return temp
    End Function

    ''' <summary>
    ''' Captures the 3D viewport at the host's size as a full-colour bitmap, unlike the mask
    ''' methods, which produce alpha-only black images.
    ''' </summary>
    Function GetWarpBitmap() As Bitmap

        'Capture WPF ViewPort 3D - this is an alternative method that seemed to work
        TorlaBex.VP3d.Width = TorlaBex.host.Width
        TorlaBex.VP3d.Height = TorlaBex.host.Height
        ' Measure and Arrange force a layout pass at host size so that Render below draws VP3d at
        ' the size just assigned, even if WPF has not yet laid it out.
        TorlaBex.VP3d.Measure(New System.Windows.Size(TorlaBex.host.Width, TorlaBex.host.Height))
        TorlaBex.VP3d.Arrange(New System.Windows.Rect(New System.Windows.Size(TorlaBex.host.Width, TorlaBex.host.Height)))

        Dim sourceBitmap As New RenderTargetBitmap(TorlaBex.host.Width, TorlaBex.host.Height, 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        sourceBitmap.Render(TorlaBex.VP3d)
        Dim bPixels(TorlaBex.host.Height * TorlaBex.host.Width * 4) As Byte
        Dim stride As Integer = TorlaBex.host.Width * 4

        'copy to byte array
        sourceBitmap.CopyPixels(bPixels, stride, 0)

        Dim temp As New Bitmap(TorlaBex.host.Width, TorlaBex.host.Height)
        Dim outimg As New BitmapProcessing.FastBitmap(temp)
        Dim indx As Integer
        outimg.LockImage()
        For yy As Integer = 0 To sourceBitmap.Height - 1
            For xx As Integer = 0 To sourceBitmap.Width - 1
                indx = yy * TorlaBex.host.Width * 4 + xx * 4
                ' Reorders the Pbgra32 bytes (B at indx, G at +1, R at +2, A at +3) into
                ' FromArgb's alpha, red, green, blue arguments.
                outimg.SetPixel(xx, yy, Color.FromArgb(bPixels(indx + 3), bPixels(indx + 2), bPixels(indx + 1), bPixels(indx)))
            Next xx
        Next yy
        outimg.UnlockImage()

        Return temp
    End Function

    'changes between 2d manipulation modes

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveToolStripButton1.MouseDown
        ' Move, UV, Rotate and Scale react on MouseDown and ignore every button but the left.
        ' Zoom, Paint, Fill, Rubber and Pan use Click instead.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Each mode handler unchecks all nine tool buttons except its own, so exactly one
            ' stays checked. A new tool button has to be added to every handler.
            UVToolStripButton16.Checked = False
            MoveToolStripButton1.Checked = True
            RotateToolStripButton2.Checked = False
            ScaleToolStripButton3.Checked = False
            ZoomToolStripButton4.Checked = False
            PaintToolStripButton5.Checked = False
            FloodFillToolStripButton6.Checked = False
            RubberToolStripButton7.Checked = False
            PanToolStripButton8.Checked = False
            ' emode selects the edit behaviour. Both the WPF viewport and its overlay get the same
            ' cursor so it does not change between the two layers.
            TorlaBex.emode = TorlaBex.editmode.position
            TorlaBex.CurrentCursor = TorlaBex.curMove
            TorlaBex.VP3d.Cursor = TorlaBex.WPFCurMove
            TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurMove
            ' Every mode handler except the UV one calls MarkerAddModeRelease.
            MarkerAddModeRelease()
        End If
    End Sub

    Private Sub ToolStripButton16_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UVToolStripButton16.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            UVToolStripButton16.Checked = True
            MoveToolStripButton1.Checked = False
            RotateToolStripButton2.Checked = False
            ScaleToolStripButton3.Checked = False
            ZoomToolStripButton4.Checked = False
            PaintToolStripButton5.Checked = False
            FloodFillToolStripButton6.Checked = False
            RubberToolStripButton7.Checked = False
            PanToolStripButton8.Checked = False

            ' UV positioning reuses the move cursors but has its own edit mode, and it leaves
            ' marker-add mode untouched.
            TorlaBex.emode = TorlaBex.editmode.positionUV
            TorlaBex.CurrentCursor = TorlaBex.curMove
            TorlaBex.VP3d.Cursor = TorlaBex.WPFCurMove
            TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurMove
        End If
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RotateToolStripButton2.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            UVToolStripButton16.Checked = False
            MoveToolStripButton1.Checked = False
            RotateToolStripButton2.Checked = True
            ScaleToolStripButton3.Checked = False
            ZoomToolStripButton4.Checked = False
            PaintToolStripButton5.Checked = False
            FloodFillToolStripButton6.Checked = False
            RubberToolStripButton7.Checked = False
            PanToolStripButton8.Checked = False
            TorlaBex.emode = TorlaBex.editmode.rotation
            TorlaBex.CurrentCursor = TorlaBex.curRotate
            TorlaBex.VP3d.Cursor = TorlaBex.WPFCurRotate
            TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurRotate
            MarkerAddModeRelease()
        End If
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScaleToolStripButton3.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            UVToolStripButton16.Checked = False
            MoveToolStripButton1.Checked = False
            RotateToolStripButton2.Checked = False
            ScaleToolStripButton3.Checked = True
            ZoomToolStripButton4.Checked = False
            PaintToolStripButton5.Checked = False
            FloodFillToolStripButton6.Checked = False
            RubberToolStripButton7.Checked = False
            PanToolStripButton8.Checked = False
            TorlaBex.emode = TorlaBex.editmode.scale
            TorlaBex.CurrentCursor = TorlaBex.curScale
            TorlaBex.VP3d.Cursor = TorlaBex.WPFCurScale
            TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurScale
            MarkerAddModeRelease()

        End If
    End Sub


    Private Sub ToolStripButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomToolStripButton4.Click
        UVToolStripButton16.Checked = False
        MoveToolStripButton1.Checked = False
        RotateToolStripButton2.Checked = False
        ScaleToolStripButton3.Checked = False
        ZoomToolStripButton4.Checked = True
        PaintToolStripButton5.Checked = False
        FloodFillToolStripButton6.Checked = False
        RubberToolStripButton7.Checked = False
        PanToolStripButton8.Checked = False
        TorlaBex.emode = TorlaBex.editmode.zoom
        TorlaBex.CurrentCursor = TorlaBex.curZoom
        TorlaBex.VP3d.Cursor = TorlaBex.WPFCurZoom
        TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurZoom
        MarkerAddModeRelease()
    End Sub

    'mask editing tools 

    Private Sub ToolStripButton5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PaintToolStripButton5.Click
        UVToolStripButton16.Checked = False
        MoveToolStripButton1.Checked = False
        RotateToolStripButton2.Checked = False
        ScaleToolStripButton3.Checked = False
        ZoomToolStripButton4.Checked = False
        PaintToolStripButton5.Checked = True
        FloodFillToolStripButton6.Checked = False
        RubberToolStripButton7.Checked = False
        PanToolStripButton8.Checked = False
        TorlaBex.emode = TorlaBex.editmode.mask
        TorlaBex.CurrentCursor = TorlaBex.curMask
        TorlaBex.VP3d.Cursor = TorlaBex.WPFCurMask
        TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurMask
        ' Paint and Rubber refresh the canvas brush; the flood-fill handler does not.
        MaskCanvas.UpdateBrushmode()
        MarkerAddModeRelease()
        ' When connected, the mode is sent as one of the literals "Mask", "Fill" or "Delete".
        If TorlaBex.isConnected Then TorlaBex.UpdateBrushMode("Mask")
    End Sub

    Private Sub ToolStripButton6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FloodFillToolStripButton6.Click
        UVToolStripButton16.Checked = False
        MoveToolStripButton1.Checked = False
        RotateToolStripButton2.Checked = False
        ScaleToolStripButton3.Checked = False
        ZoomToolStripButton4.Checked = False
        PaintToolStripButton5.Checked = False
        FloodFillToolStripButton6.Checked = True
        RubberToolStripButton7.Checked = False
        PanToolStripButton8.Checked = False
        TorlaBex.emode = TorlaBex.editmode.maskfill
        TorlaBex.CurrentCursor = TorlaBex.curMaskFill
        TorlaBex.VP3d.Cursor = TorlaBex.WPFCurMaskFill
        TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurMaskFill
        MarkerAddModeRelease()
        If TorlaBex.isConnected Then TorlaBex.UpdateBrushMode("Fill")
    End Sub

    Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RubberToolStripButton7.Click
        UVToolStripButton16.Checked = False
        MoveToolStripButton1.Checked = False
        RotateToolStripButton2.Checked = False
        ScaleToolStripButton3.Checked = False
        ZoomToolStripButton4.Checked = False
        PaintToolStripButton5.Checked = False
        FloodFillToolStripButton6.Checked = False
        RubberToolStripButton7.Checked = True
        PanToolStripButton8.Checked = False
        TorlaBex.emode = TorlaBex.editmode.maskdelete
        TorlaBex.CurrentCursor = TorlaBex.curMaskDelete
        TorlaBex.VP3d.Cursor = TorlaBex.WPFCurMaskDelete
        TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurMaskDelete
        MaskCanvas.UpdateBrushmode()
        MarkerAddModeRelease()
        If TorlaBex.isConnected Then TorlaBex.UpdateBrushMode("Delete")
    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanToolStripButton8.Click
        UVToolStripButton16.Checked = False
        MoveToolStripButton1.Checked = False
        RotateToolStripButton2.Checked = False
        ScaleToolStripButton3.Checked = False
        ZoomToolStripButton4.Checked = False
        PaintToolStripButton5.Checked = False
        FloodFillToolStripButton6.Checked = False
        RubberToolStripButton7.Checked = False
        PanToolStripButton8.Checked = True
        TorlaBex.emode = TorlaBex.editmode.drag
        TorlaBex.CurrentCursor = TorlaBex.curDrag
        TorlaBex.VP3d.Cursor = TorlaBex.WPFCurDrag
        TorlaBex.VP3dOverlay.Cursor = TorlaBex.WPFCurDrag
        MarkerAddModeRelease()
    End Sub

    'additional buttons
    Private Sub btnTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTextured.Click
        TorlaBex.UpdateToTextureMode()
    End Sub

    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        ' The two tests are independent Ifs. In ffd draw mode the input points are cleared of hard
        ' and soft selection, and when dmode is 0 the output points and 3D selections are cleared.
        If TorlaBex.dmode = TorlaBex.drawmode.ffd Then
            TorlaBex.deselectInP()
            TorlaBex.deselectSoftInP()
        End If
        If TorlaBex.dmode = 0 Then
            TorlaBex.deselectOutP()
            TorlaBex.deselectSoftOutP()
            TorlaBex.deselect3Ds()
            TorlaBex.deselectSoft3Ds()
        End If
        ' The clear is marked as a change and the view is repainted.
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
    End Sub

    Private Sub ToolStripButton10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton10.Click
        ' Only acts when dmode is 0. The bounds are inclusive, so ResolutionX = 4 visits five
        ' columns (0 to 4). Hard- and soft-selected points both have their xyz offsets zeroed.
        If TorlaBex.dmode = 0 Then
            For i As Integer = 0 To TorlaBex.ResolutionX
                For j As Integer = 0 To TorlaBex.ResolutionY
                    If TorlaBex.OutP(i, j).selected Or TorlaBex.OutP(i, j).softSelected Then
                        TorlaBex.OutP(i, j).xoffset = 0.0
                        TorlaBex.OutP(i, j).yoffset = 0.0
                        TorlaBex.OutP(i, j).zoffset = 0.0
                    End If
                Next
            Next
        End If
        ' The flags and the repaint are applied even when dmode is not 0 and nothing was reset.
        TorlaBex.changesmade = True
        TorlaBex.exitwithsave = True
        TorlaBex.Invalidate()
    End Sub

    'update variables for the toolbox
    Private Sub toolbox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim CurrentControl As Control
        ' Forces every top-level control visible each time the form is shown.
        For Each CurrentControl In Me.Controls
            CurrentControl.Visible = True
        Next
        ' Must come before TrackBar1.Value so the brush-size handler passes the reset size of 100
        ' on to the canvas.
        toolboxshown = True
        TrackBar1.Value = 100
        ' Every showing starts with an empty white mask, the same state the white-mask button
        ' produces.
        MaskCanvas.ICMask.Strokes.Clear()
        MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        tscmbCamList.Text = TorlaBex.CurrentCamName
        UpdateAdvancedMode()

        ' Hides these two controls on the General.toolbox instance rather than through Me.
        General.toolbox.ProgressBar1.Hide()
        General.toolbox.picNetStat.Hide()
    End Sub

    'set mask white (mask view mode)
    Private Sub btnWhiteMask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhiteMask.Click
        ' Strokes are cleared before the background is set, so no earlier painting shows over the
        ' new fill.
        MaskCanvas.ICMask.Strokes.Clear()
        MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        'transmit changes
        If TorlaBex.isConnected Then TorlaBex.UpdateSetMaskWhite()
    End Sub

    'set mask black (view mode)
    Private Sub btnBlackMask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaskblack.Click
        ' Same steps as the white mask but with a black background. The change is made locally
        ' first and sent only when connected.
        MaskCanvas.ICMask.Strokes.Clear()
        MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
        'transmit changes
        If TorlaBex.isConnected Then TorlaBex.UpdateSetMaskBlack()
    End Sub

    'invert current mask view mode
    Private Sub btnINvMask_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInvMask.Click
        ' The canvas inverts its own background, and the connected peer is then told to do the
        ' same.
        MaskCanvas.InvMaskBG()
        'transmit changes
        If TorlaBex.isConnected Then TorlaBex.UpdateSetMaskInv()
    End Sub

    'keep focus on toolstrip control when activating
    Private Sub ToolStrip1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip1.MouseHover
        ' A late-bound call on sender, so it relies on the sender being the hovered ToolStrip.
        sender.focus()
    End Sub

    'reset and update texture zoom,aspect and xy offset

    Private Sub btnRstZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRstZoom.Click
        ' Zoom and aspect go back to 1 before TorlaBex rebuilds the texture.
        numZoom.Value = 1.0F
        numAspect.Value = 1.0F
        TorlaBex.UpdateTexture()
    End Sub

    Private Sub btnRstOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRstOffset.Click
        ' X, Y and Z offsets go back to 0 before the texture is updated.
        numXOff.Value = 0.0F
        numYOff.Value = 0.0F
        numZ.Value = 0.0F
        TorlaBex.UpdateTexture()
    End Sub

    Private Sub SoftCircleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoftCircleToolStripMenuItem.Click
        ' Each brush item sets the dropdown icon and CurrentBrush, then calls UpdateBrushmode so
        ' the canvas uses the new shape straight away.
        ToolStripDropDownButton1.Image = My.Resources.softcircle
        MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.softcircle
        MaskCanvas.UpdateBrushmode()
    End Sub

    Private Sub SolidCircleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SolidCircleToolStripMenuItem.Click
        ToolStripDropDownButton1.Image = My.Resources.hardcircle
        MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.solidcircle
        MaskCanvas.UpdateBrushmode()
    End Sub

    Private Sub SolidSquareToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SolidSquareToolStripMenuItem.Click
        ToolStripDropDownButton1.Image = My.Resources.hardsquare
        MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.solidsquare
        MaskCanvas.UpdateBrushmode()
    End Sub

    Private Sub SoftSquareToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoftSquareToolStripMenuItem.Click
        ToolStripDropDownButton1.Image = My.Resources.softsquare
        MaskCanvas.CurrentBrush = MaskCanvas.Brushmode.softsquare
        MaskCanvas.UpdateBrushmode()
    End Sub

    'deformer actions
    'undo and Redo functions
    Private Sub ToolStripButton11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripButton11.Click
        ' Undo and redo are left entirely to TorlaBex.
        TorlaBex.Undo()
    End Sub

    Private Sub ToolStripButton12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RedoToolStripButton12.Click
        TorlaBex.Redo()
    End Sub


    'Networking functions

    'scan for clients on the network through the udp port
    Private Sub ScanNetworkToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This handler and the network ones below have no Handles clause, so they run only when
        ' attached with AddHandler or called directly.
        TorlaBex.UDPSendStatusRequest()
    End Sub

    'start a udp client session as the designated primary
    Public Sub StartPrimaryWarperToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The late-bound Text of the clicked menu item is passed on as the name for the primary
        ' session.
        Dim lname As String = sender.text
        TorlaBex.UDPStartWarperPrimary(lname)
    End Sub

    Public Sub StartSecondaryWarperToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    'socket connections between servers
    Public Sub JoinSessionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The clicked item's Text is used as the client to connect to.
        TorlaBex.ConnectToClient(sender.text)
    End Sub


End Class
