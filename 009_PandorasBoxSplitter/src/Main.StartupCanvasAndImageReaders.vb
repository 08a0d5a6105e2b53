' Builds the main editing canvas and handles startup, mouse editing of output screens, and
' decoding of several image file types into 32-bit bitmaps. Load prepares cursors, detects the OS
' and hides the window when any command-line argument is given. Shown then sizes the canvas, loads
' settings and can run an unattended export. Paint, the mouse handlers and SetSourceSize share
' SourceLoc, SourceSize, Zoomfactor and the offsets, which map source pixels to form pixels as
' SourceLoc + Zoomfactor * position. The three loaders fill a caller's Bitmap ByRef from raw pixel
' buffers using LockBits and Marshal.Copy.
Imports System.IO.Path
Imports System.IO
Imports Mitov
Imports Mitov.VideoLab
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports BitmapProcessing.PerlinNoise

Imports Aurigma.GraphicsMill.Codecs

Imports PandorasBoxSplitter.clsImageSequence
Imports PandorasBoxSplitter.HelpFunction
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization.Formatters.Binary
Imports Sellaza.Tools.Ui


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dskin.Apply(0, "PB_Dark")


        Dim vOSName As String = My.Computer.Info.OSFullName.ToString
        Dim vOSVersion As Version = New Version(My.Computer.Info.OSVersion)
        ' Both flags are set only when the full OS name contains the XP text; otherwise they keep
        ' their prior values.
        If My.Computer.Info.OSFullName.ToString.Contains("Windows XP") Then

            isXP = True

            ' The second flag is written inside SyncLock Me, so any reader that locks on the same
            ' form sees the write in order.
            SyncLock Me
                t_OSisXP = True
            End SyncLock

        End If

        Dim pHandle As IntPtr

        ' Each cursor is built from an icon handle taken from the bitmap resource.
        pHandle = My.Resources.move.GetHicon
        curMove = New Cursor(pHandle)

        pHandle = My.Resources.hand.GetHicon

        curDrag = New Cursor(pHandle)

        DoubleBuffered = True

        ' Any argument at all hides the GUI and collapses the form to 0x0. Main_Shown decides
        ' later whether that argument actually starts a batch.
        If My.Application.CommandLineArgs.Count > 0 Then
            ShowGui = False
            Size = New Size(0, 0)
        End If

        ' If reading the first compressor fails, the exception is swallowed and the flag keeps its
        ' prior value. Main_Shown then disables MPEG export.
        Try
            MpegEncoderAvailable = DsVideoCompressor1.Compressions(0).HasDialog
        Catch ex As Exception

        End Try

        RevToolStripMenuItem.Text = RevisionString

        ' A failure to unlock the codec is swallowed so startup continues.
        Try
            Dim s As String = "YOUR_J2K_CODEC_LICENSE_KEY"
            J2kCodec.Unlock(s)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' The warning box appears only in GUI mode, so a batch run is never blocked by a dialog.
        If Not MpegEncoderAvailable Then
            If ShowGui Then
                MsgBox.Show("MPEG Encoder missing!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If

            ExportImageSequenceToMpegToolStripMenuItem.Enabled = False
        End If

        If ShowGui Then
            Visible = True
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Minimized
            Visible = False
        End If


        ' MeLoaded must be set before SetSourceSize, whose Invalidate triggers Main_Paint; Paint
        ' draws nothing while this flag is False.
        MeLoaded = True

        ' The resolution label is taken from ScreenSize as it stands before SetSourceSize, which
        ' may replace ScreenSize with the loaded image's size.
        VResolution = ScreenSize.Width & "x" & ScreenSize.Height

        SetSourceSize()

        LoadSettings()

        If My.Application.CommandLineArgs.Count > 0 Then

            ' Only this exact argument starts a batch. Without the last project file, the batch
            ' closes without exporting.
            If My.Application.CommandLineArgs.Contains("STARTBATCH_WITH_LASTPROJECT_AND_CONTENT") Then

                ' LoadProject runs before LoadImgSeq, so the folder passed to LoadImgSeq is the
                ' value that stands after the project is loaded.
                If File.Exists(LastOpenedSavedFileName) Then
                    LoadProject(LastOpenedSavedFileName, False)
                    LoadImgSeq(SourceImgSeqFolder)
                Else
                    Me.Close()
                    Exit Sub
                End If

                ' Only the image-sequence mode exports in batch. The video and still-image modes
                ' fall through and leave the form open.
                Select Case OutputMode

                    Case OutputModes.FromVideoSource, OutputModes.FromStillImage

                    Case OutputModes.FromImageSequence

                        ' A missing target folder closes the form without exporting. Otherwise the
                        ' flags are set before ExportImageSequence so the export runs in batch
                        ' mode and closes afterwards.
                        If Directory.Exists(TargetOutputFolder) Then
                            InMultiBatchMode = True
                            CloseAfterImageSeqExport = True
                            ExportImageSequence(TargetOutputFolder)
                        Else
                            Me.Close()
                            Exit Sub
                        End If

                End Select


            End If

        End If

    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' The form is minimized and hidden, but the close is not cancelled, so closing continues.
        Me.WindowState = FormWindowState.Minimized
        Me.Hide()


    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Recomputes the zoomed size and the centred top-left of the source area, then repaints. A
    ''' loaded image defines the size; without one, ScreenSize is used. Example: a 1920x1080 image
    ''' at Zoomfactor 0.5 on a 1200x800 form with zero offsets gives SourceSize 960x540 and
    ''' SourceLoc (120,130). Fractional results are rounded when converted to Integer.
    ''' </summary>
    Sub SetSourceSize()
        If Not SourceImg Is Nothing Then

            ' With an image loaded, ScreenSize is overwritten with the image's own size, so later
            ' calls without an image reuse it.
            ScreenSize = New Size(SourceImg.Width, SourceImg.Height)

            SourceSize = New Size(SourceImg.Width * Zoomfactor, SourceImg.Height * Zoomfactor)
            SourceLoc = New Point(Me.Width / 2 - SourceSize.Width / 2 + Xoffset, Me.Height / 2 - SourceSize.Height / 2 + Yoffset)


            Me.Invalidate()

            Exit Sub
        End If

        SourceSize = New Size(ScreenSize.Width * Zoomfactor, ScreenSize.Height * Zoomfactor)
        SourceLoc = New Point(Me.Width / 2 - SourceSize.Width / 2 + Xoffset, Me.Height / 2 - SourceSize.Height / 2 + Yoffset)

        Me.Invalidate()


    End Sub

    Private Sub Form1_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        If Me.Visible Then

            ' Re-centres on resize without adding Xoffset/Yoffset. The three buttons stay 48 px
            ' apart around the horizontal centre.
            SourceLoc = New Point(Me.Width / 2 - SourceSize.Width / 2, Me.Height / 2 - SourceSize.Height / 2)


            Me.Invalidate()

            btnPause.Location = New Point(Me.Width / 2 - 21, btnPause.Location.Y)
            btnPlay.Location = New Point(Me.Width / 2 - 21 - 48, btnPlay.Location.Y)
            btnStop.Location = New Point(Me.Width / 2 - 21 + 48, btnStop.Location.Y)


        End If

    End Sub

    Private Sub Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Nothing is drawn while the UI is frozen or before Main_Shown has set MeLoaded.
        If Not UIFrozen And MeLoaded Then

            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

            Dim f As New Font("Microsoft Sans Serif", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            Dim textSize As SizeF

            textSize = e.Graphics.MeasureString(VResolution, f)

            Dim sb_DarkGray128 As SolidBrush = New SolidBrush(Color.FromArgb(128, 32, 32, 32))


            ' A translucent dark wash covers the whole form before anything else is drawn.
            e.Graphics.FillRectangle(sb_DarkGray128, 0, 0, Me.Width, Me.Height)

            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor

            ' draw preview of repeated images
            If ShowWrapZone Then


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X - SourceSize.Width, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X - SourceSize.Width, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X + SourceSize.Width, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X + SourceSize.Width, SourceLoc.Y - SourceSize.Height, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X - SourceSize.Width, SourceLoc.Y, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X - SourceSize.Width, SourceLoc.Y, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X + SourceSize.Width, SourceLoc.Y, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X + SourceSize.Width, SourceLoc.Y, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X - SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X - SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)


                If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                    e.Graphics.DrawImage(SourceImg, SourceLoc.X + SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)
                End If
                e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(127, 65, 105, 225)), SourceLoc.X + SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceSize.Width, SourceSize.Height)

            End If
            ' end repeat preview


            ' draw image
            If Not SourceImg Is Nothing AndAlso Not DoNotDrawImage Then
                ' The main image is drawn after the neighbours, so it stays untinted.
                e.Graphics.DrawImage(SourceImg, SourceLoc.X, SourceLoc.Y, SourceSize.Width, SourceSize.Height)
            End If


            e.Graphics.DrawRectangle(Pens.LimeGreen, SourceLoc.X, SourceLoc.Y, SourceSize.Width, SourceSize.Height)


            textSize = e.Graphics.MeasureString(VResolution, f)

            ' The resolution label sits just above the top-left corner of the source area, on a
            ' black box sized to the measured text.
            e.Graphics.FillRectangle(Brushes.Black, SourceLoc.X + 1, SourceLoc.Y - (1 + textSize.Height), textSize.Width, textSize.Height)
            e.Graphics.DrawString(VResolution, f, Brushes.White, SourceLoc.X + 1, SourceLoc.Y - (1 + textSize.Height))


            ' These eight lines extend each edge of the source rectangle by one full width or
            ' height outward, outlining the tiling grid even when the wrap zone is off.
            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X, SourceLoc.Y, SourceLoc.X - SourceSize.Width, SourceLoc.Y)
            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X + SourceSize.Width, SourceLoc.Y, SourceLoc.X + 2 * SourceSize.Width, SourceLoc.Y)

            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X, SourceLoc.Y + SourceSize.Height, SourceLoc.X - SourceSize.Width, SourceLoc.Y + SourceSize.Height)
            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X + SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceLoc.X + 2 * SourceSize.Width, SourceLoc.Y + SourceSize.Height)

            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X, SourceLoc.Y, SourceLoc.X, SourceLoc.Y - SourceSize.Height)
            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X, SourceLoc.Y + SourceSize.Height, SourceLoc.X, SourceLoc.Y + 2 * SourceSize.Height)

            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X + SourceSize.Width, SourceLoc.Y, SourceLoc.X + SourceSize.Width, SourceLoc.Y - SourceSize.Height)
            e.Graphics.DrawLine(Pens.LimeGreen, SourceLoc.X + SourceSize.Width, SourceLoc.Y + SourceSize.Height, SourceLoc.X + SourceSize.Width, SourceLoc.Y + 2 * SourceSize.Height)


            ' Each output screen is mapped from source pixels to form pixels: SourceLoc +
            ' Zoomfactor * Location, with the size scaled by Zoomfactor. The label shows the
            ' unscaled size.
            For Each o As OutputScreen In ScreenCollection


                Dim scrWidth As Integer = o.Size.Width * Zoomfactor
                Dim scrHeight As Integer = o.Size.Height * Zoomfactor

                Dim x As Integer = SourceLoc.X + Zoomfactor * o.Location.X
                Dim y As Integer = SourceLoc.Y + Zoomfactor * o.Location.Y

                If o.Selected Then
                    e.Graphics.DrawRectangle(Pens.LimeGreen, x, y, scrWidth, scrHeight)
                Else
                    e.Graphics.DrawRectangle(Pens.OrangeRed, x, y, scrWidth, scrHeight)
                End If

                Dim sizeText As String = o.Size.Width & "x" & o.Size.Height

                textSize = e.Graphics.MeasureString(sizeText, f)

                e.Graphics.FillRectangle(Brushes.Black, x + 1, y + 1, textSize.Width, textSize.Height)
                e.Graphics.DrawString(sizeText, f, Brushes.White, x + 1, y + 1)
            Next

        End If
    End Sub

    Private Sub Me_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If Not UIFrozen Then

            ' Focus is moved to the dummy text box first, so it leaves whichever control held it.
            TextBoxDummy.Select()
            TextBoxDummy.Focus()

            ' A right click only opens the context menu at the click point and skips all mode
            ' handling.
            If e.Button = Windows.Forms.MouseButtons.Right Then

                ContextMenuStrip1.Show(DirectCast(sender, Control), New Point(e.X, e.Y))

                Exit Sub

            End If


            If InputMode = InputModes.CreateScreen Then

                ' Starts a rubber-band selection at the click point. The size label appears only
                ' when no fixed CreateSize is set, because a fixed size ignores the dragged
                ' extent.
                selectionArea.Start(e.X, e.Y)

                lblRegionSize.Text = "0x0"
                lblRegionSize.Location = New Point(e.X, e.Y)

                If CreateSize.Width = 0 And CreateSize.Height = 0 Then
                    lblRegionSize.Visible = True
                End If

            End If


            If InputMode = InputModes.Move Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' Records the drag start and the current offsets; MouseMove adds the mouse
                    ' delta to these saved offsets.
                    mouseinuse = True
                    mousestart = New Point(e.X, e.Y)
                    tempoffsetx = Xoffset
                    tempoffsety = Yoffset
                End If
            End If


            If InputMode = InputModes.Drag Then
                mouseinuse = True

                ' Everything is deselected first, so clicking empty canvas leaves no screen
                ' selected.
                For Each o As OutputScreen In ScreenCollection
                    o.Selected = False

                Next


                For Each o As OutputScreen In ScreenCollection

                    ' Hit test in form pixels with inclusive edges. Exit For stops at the first
                    ' match in collection order, so of overlapping screens the earliest one wins.
                    If e.X >= SourceLoc.X + Zoomfactor * o.Location.X And e.X <= SourceLoc.X + Zoomfactor * o.Location.X + o.Size.Width * Zoomfactor Then

                        If e.Y >= SourceLoc.Y + Zoomfactor * o.Location.Y And e.Y <= SourceLoc.Y + Zoomfactor * o.Location.Y + o.Size.Height * Zoomfactor Then


                            o.Selected = True

                            ' tempoffset becomes the grab point in source pixels relative to the
                            ' screen's top-left. Example: Zoomfactor 0.5, SourceLoc.X 100,
                            ' Location.X 200 and a click at X 250 give (250-100)/0.5-200 = 100.
                            tempoffsetx = (e.X - SourceLoc.X) / Zoomfactor
                            tempoffsety = (e.Y - SourceLoc.Y) / Zoomfactor
                            tempoffsetx = tempoffsetx - o.Location.X
                            tempoffsety = tempoffsety - o.Location.Y

                            ' Loads the hit screen's properties into the combo box and toolbar
                            ' fields.
                            ComboBox1.SelectedItem = o.Name
                            ToolStripTextBoxName.Text = o.Name
                            ToolStripTextBoxXpos.Text = o.Location.X
                            ToolStripTextBoxYpos.Text = o.Location.Y
                            ToolStripTextBoxWidth.Text = o.Size.Width
                            ToolStripTextBoxHeight.Text = o.Size.Height
                            ResizeToolStripButton.Checked = o.EnableResize
                            RszWidthToolStripTextBox.Text = o.ReSize.Width
                            RszHeightToolStripTextBox.Text = o.ReSize.Height
                            Exit For
                        Else

                            o.Selected = False

                        End If
                    Else
                        o.Selected = False
                    End If


                Next


                Invalidate()
            End If

        End If


    End Sub

    Private Sub Me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove


        If Not UIFrozen Then

            If InputMode = InputModes.CreateScreen Then

                ' Unless overridden, the rubber band snaps to multiples of 16 horizontally and 8
                ' vertically. For example, mouse (37,21) becomes (32,16).
                If overrideMpegSize = False Then


                    selectionArea.Stretch(Math.Floor(e.X / 16) * 16, Math.Floor(e.Y / 8) * 8)


                    ' The label converts the form-pixel width back to source pixels and snaps
                    ' again. At Zoomfactor 2, a 100 px band gives Floor(100/2/16)*16 = 48.
                    lblRegionSize.Text = Math.Floor(selectionArea.Rectangle.Width / Zoomfactor / 16) * 16 & "x" _
                                & Math.Floor(selectionArea.Rectangle.Height / Zoomfactor / 8) * 8


                Else

                    selectionArea.Stretch(e.X, e.Y)

                    lblRegionSize.Text = selectionArea.Rectangle.Width / Zoomfactor & "x" & selectionArea.Rectangle.Height / Zoomfactor


                End If

                lblRegionSize.Refresh()

            End If


            If InputMode = InputModes.Move Then

                If mouseinuse Then

                    ' The offset is the saved offset plus the distance the mouse has moved since
                    ' the press. SetSourceSize then re-centres with the new offset and repaints.
                    Xoffset = tempoffsetx + (e.X - mousestart.X)
                    Yoffset = tempoffsety + (e.Y - mousestart.Y)

                    SetSourceSize()

                End If

            End If


            If InputMode = InputModes.Drag Then
                If mouseinuse Then

                    For Each o As OutputScreen In ScreenCollection
                        If o.Selected Then

                            ' Subtracting the grab offset keeps the point under the cursor fixed.
                            ' Continuing the MouseDown example, moving to X 300 gives
                            ' (300-100)/0.5-100 = 300.
                            Dim newLocationX As Integer = (e.X - SourceLoc.X) / Zoomfactor - tempoffsetx
                            Dim newLocationY As Integer = (e.Y - SourceLoc.Y) / Zoomfactor - tempoffsety

                            ' The old form position is captured before Location changes, so the
                            ' area it leaves can be repainted.
                            Dim xold As Integer = SourceLoc.X + Zoomfactor * o.Location.X
                            Dim yold As Integer = SourceLoc.Y + Zoomfactor * o.Location.Y

                            o.Location = New Point(newLocationX, newLocationY)
                            ComboBox1.Text = o.Name
                            UpdateTextboxes()

                            Dim scrWidth As Integer = o.Size.Width * Zoomfactor
                            Dim scrHeight As Integer = o.Size.Height * Zoomfactor

                            Dim xn As Integer = SourceLoc.X + Zoomfactor * o.Location.X
                            Dim yn As Integer = SourceLoc.Y + Zoomfactor * o.Location.Y

                            ' The old area is invalidated with a 10 px margin so its outline and
                            ' size label are erased. Only the new area is repainted, not the whole
                            ' form.
                            Invalidate(New Rectangle(xold - 10, yold - 10, scrWidth + 20, scrHeight + 20))
                            Invalidate(New Rectangle(xn, yn, scrWidth, scrHeight))


                            ' Only the first selected screen is moved.
                            Exit For
                        End If


                    Next


                End If
            End If


        End If


    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        If Not UIFrozen Then

            If e.Button = Windows.Forms.MouseButtons.Right Then Exit Sub

            Dim out As OutputScreen

            If InputMode = InputModes.CreateScreen Then

                ' Builds a screen from the finished selection. Its location is the selection's
                ' top-left converted to source pixels.
                selectionArea.Finish()

                lblRegionSize.Visible = False

                out = New OutputScreen(ScreenId)

                out.Location = New Point((selectionArea.Rectangle.Location.X - SourceLoc.X) / Zoomfactor, (selectionArea.Rectangle.Location.Y - SourceLoc.Y) / Zoomfactor)

                ' With no fixed CreateSize, the size comes from the dragged band, snapped to 16x8
                ' unless overridden. A band that ends up zero in either dimension is discarded.
                If CreateSize.Width = 0 And CreateSize.Height = 0 Then

                    If overrideMpegSize = False Then

                        out.Size = New Size(Math.Floor(selectionArea.Rectangle.Width / Zoomfactor / 16) * 16, _
                                Math.Floor(selectionArea.Rectangle.Height / Zoomfactor / 8) * 8)
                    Else
                        out.Size = New Size(selectionArea.Rectangle.Width / Zoomfactor, _
                                        selectionArea.Rectangle.Height / Zoomfactor)
                    End If

                    If out.Size.Width > 0 And out.Size.Height > 0 Then
                        out.CalculateRegions()
                        ' Screens are keyed by ScreenId as text. The id is incremented only after
                        ' a successful add, so the next screen gets a new key.
                        ScreenCollection.Add(out, ScreenId.ToString)
                        UpdateCombobox()
                        Invalidate()
                        ScreenId += 1
                    End If
                Else
                    ' A fixed CreateSize replaces the dragged extent, so even a plain click
                    ' creates a screen of that size.
                    out.Size = New Size(CreateSize.Width, CreateSize.Height)
                    out.CalculateRegions()
                    ScreenCollection.Add(out, ScreenId.ToString)
                    UpdateCombobox()
                    Invalidate()
                    ScreenId += 1
                End If
            End If

            ' Ending the press stops MouseMove from applying further offset or drag changes.
            If InputMode = InputModes.Move Then
                mouseinuse = False
            End If


            If InputMode = InputModes.Drag Then
                mouseinuse = False
                Invalidate()
            End If

        End If


    End Sub

    ''' <summary>
    ''' ScreenCollection is indexed from 1 while the combo box is indexed from 0, hence the +1. The
    ''' fields are filled only when something is selected and that index exists in the collection.
    ''' </summary>
    Public Sub UpdateTextboxes()
        If Not ComboBox1.SelectedIndex < 0 Then
            If ScreenCollection.Count >= ComboBox1.SelectedIndex + 1 Then
                ToolStripTextBoxName.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).Name
                ToolStripTextBoxXpos.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).Location.X
                ToolStripTextBoxYpos.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).Location.Y
                ToolStripTextBoxWidth.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).Size.Width
                ToolStripTextBoxHeight.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).Size.Height
                ResizeToolStripButton.Checked = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).EnableResize
                RszWidthToolStripTextBox.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).ReSize.Width
                RszHeightToolStripTextBox.Text = DirectCast(ScreenCollection.Item(ComboBox1.SelectedIndex + 1), OutputScreen).ReSize.Height
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the list from the collection and selects the last entry, which is the screen just
    ''' added. An empty collection gives index -1, so UpdateTextboxes does nothing.
    ''' </summary>
    Private Sub UpdateCombobox()
        ComboBox1.Items.Clear()

        For Each screen As OutputScreen In ScreenCollection
            ComboBox1.Items.Add(screen.Name)
        Next

        ComboBox1.SelectedIndex = ComboBox1.Items.Count - 1
        UpdateTextboxes()
    End Sub


    ''' <summary>
    ''' Asks for a folder and hands it to the path overload. Cancelling the dialog does nothing.
    ''' </summary>
    Sub LoadImgSeq()
        Dim FBD As New FolderBrowserDialog

        FBD.ShowNewFolderButton = False
        FBD.Description = "Load Image Sequence"

        If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then

            LoadImgSeq(FBD.SelectedPath)

        End If
    End Sub


    ' snp to bitmap
    Public Sub LoadSNPFile(ByRef ibmp As Bitmap, ByVal FileName As String)
        ' The whole file is read. An empty file makes srcData(0) throw, because the calls below
        ' receive the buffer through its first element.
        Dim srcData As Byte() = File.ReadAllBytes(FileName)
        Dim destData As Byte()
        Dim imgWidth As Integer
        Dim imgHeight As Integer
        Dim type As Byte

        Dim destSize As Integer

        ' The analysis call reports the payload type, the image dimensions and the unpacked size,
        ' which sizes destData.
        PBA.AutoSnpAnalyzeSnappedData(srcData(0), srcData.Length, type, imgWidth, imgHeight, destSize)
        ReDim destData(destSize - 1)
        ' Only types 1 and 4 are unpacked and decoded. For any other type, ibmp is left as the
        ' caller passed it.
        If type = 1 Or type = 4 Then
            'Extract DDS
            PBA.AutoSnpUnsnap(srcData(0), srcData.Length, destData(0), destSize)
            'Process DDS
            Dim requiredSize = PBA.AutoDdsGetUncompressedDataSize(destData(0), destData.Length, imgWidth, imgHeight, True)
            ' Sizes the pixel buffer to the count reported by the size query before decompressing
            ' into it.
            Dim bmp As Byte() = New Byte(requiredSize - 1) {}
            PBA.AutoDdsUncompress(destData(0), destData.Length, bmp(0), requiredSize, True)

            ' A 32bpp bitmap has a stride of exactly 4 * width, so the decoded rows can be copied
            ' as one block of 4 * width * height bytes. The buffer must hold at least that many
            ' bytes.
            ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
            Dim rect As New Rectangle(0, 0, imgWidth, imgHeight)
            Dim bmpData As BitmapData = ibmp.LockBits(rect, ImageLockMode.ReadWrite, ibmp.PixelFormat)
            Dim pNative = bmpData.Scan0
            Dim imagesize = 4 * imgWidth * imgHeight
            Marshal.Copy(bmp, 0, pNative, imagesize)
            ' UnlockBits commits the copied bytes into the bitmap.
            ibmp.UnlockBits(bmpData)
        End If
    End Sub


    ' dds to bitmap
    Public Sub LoadDDSFile(ByRef ibmp As Bitmap, ByVal FileName As String)
        ' Same decode-and-copy path as the unpacked branch of LoadSNPFile, but the file bytes are
        ' used directly as the compressed input.
        Dim srcData As Byte() = File.ReadAllBytes(FileName)

        Dim imgWidth As Integer
        Dim imgHeight As Integer

        'Process DDS
        Dim requiredSize = PBA.AutoDdsGetUncompressedDataSize(srcData(0), srcData.Length, imgWidth, imgHeight, True)
        Dim bmp As Byte() = New Byte(requiredSize - 1) {}
        PBA.AutoDdsUncompress(srcData(0), srcData.Length, bmp(0), requiredSize, True)

        ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
        Dim rect As New Rectangle(0, 0, imgWidth, imgHeight)
        Dim bmpData As BitmapData = ibmp.LockBits(rect, ImageLockMode.ReadWrite, ibmp.PixelFormat)
        Dim pNative = bmpData.Scan0
        Dim imagesize = 4 * imgWidth * imgHeight
        Marshal.Copy(bmp, 0, pNative, imagesize)
        ibmp.UnlockBits(bmpData)

    End Sub

    ' bmap to bitmap
    Public Sub LoadPBbmapFile(ByRef ibmp As Bitmap, ByVal FileName As String)

        Dim bmp As Byte() = File.ReadAllBytes(FileName)
        Dim imgWidth As Integer
        Dim imgHeight As Integer

        ' This call only supplies the width and height. The pixels are not decompressed but copied
        ' straight from the file.
        PBA.AutoDdsGetUncompressedDataSizeFromPbBmap(bmp(0), bmp.Length, imgWidth, imgHeight, True)

        ibmp = New Bitmap(imgWidth, imgHeight, PixelFormat.Format32bppArgb)
        Dim rect As New Rectangle(0, 0, imgWidth, imgHeight)
        Dim bmpData As BitmapData = ibmp.LockBits(rect, ImageLockMode.ReadWrite, ibmp.PixelFormat)
        Dim pNative = bmpData.Scan0
        Dim imagesize = 4 * imgWidth * imgHeight
        ' Copying starts at byte 54 of the file, so the first 54 bytes are skipped.
        Marshal.Copy(bmp, 54, pNative, imagesize)
        ibmp.UnlockBits(bmpData)

        ' The vertical flip reverses the row order, so the first row copied from the file ends up
        ' at the bottom of the image.
        ibmp.RotateFlip(RotateFlipType.RotateNoneFlipY)

    End Sub


End Class
