' Handles the main form's input side: loading a video, starting a new project, choosing the
' pointer tool, editing the selected output region from toolbar text boxes, and saving the project
' to a text file. LoadVideoFile fills shared form state (SourceImg, SourceSize, ScreenSize,
' VResolution, zoom and offsets) that setsourcesize and the repaint then read. The region editors
' look up ScreenCollection by the ComboBox1 selection plus one and write straight into that
' OutputScreen. SaveProject writes the fields in a fixed order, one per line, which LoadProject
' has to read back in the same order.
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports System.Drawing.Graphics
Imports Mitov
Imports System.Drawing.Color
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.IO
Imports Aurigma.GraphicsMill
Imports bitmapProcessing

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "INPUT AND PLAYBACK"

    ''' <summary>
    ''' Opens lfile with whichever backend VideoMode names. Flags, output mode, path and input mode
    ''' are set before the branch, so they already hold their new values even when a branch leaves
    ''' early.
    ''' </summary>
    Private Sub LoadVideoFile(ByVal lfile As String)
        VideoLoaded = False

        OutputMode = OutputModes.FromVideoSource

        VideoFilePath = lfile

        InputMode = InputModes.None

        ' VideoMode is matched case-sensitively, so any other string matches no case and does
        ' nothing past the state set above.
        Select Case VideoMode

            ' The Quicktime branch opens nothing here and only resets the view to 100% at the
            ' origin.
            Case "Quicktime"
                XOffset = 0
                YOffset = 0

                ZoomFactor = 1

                setsourcesize()

                Me.Invalidate()

            Case "Aurigma"


                ' The extension is lowercased before the Select, so ".AVI" and ".avi" both choose
                ' the DirectShow reader.
                Dim ext As String = IO.Path.GetExtension(lfile)

                'Aurigma
                Try

                    Select Case ext.ToLower
                        Case ".avi"
                            VideoReader = New Codecs.DSReader(lfile)
                        Case ".mov"
                            VideoReader = New Codecs.QTReader(lfile)
                        Case ".wmv"
                            VideoReader = New Codecs.WMReader(lfile)
                        ' An unlisted extension leaves the Sub at once, skipping the view reset
                        ' below, and VideoLoaded stays False.
                        Case Else
                            Exit Sub
                    End Select

                    Dim firstframe As New Bitmap
                    Dim framecounter As Integer = 0
                    Dim framecounter2 As Integer = 0

                    ' The loop ends after its first pass, so only the first frame is decoded, to
                    ' get the picture and its dimensions. A file with no frames leaves SourceImg
                    ' and the sizes unchanged but still sets VideoLoaded to True.
                    For Each frame As Codecs.IFrame In VideoReader

                        frame.GetBitmap(firstframe)

                        SourceImg = Nothing
                        ' The frame is copied into a new GDI+ bitmap, so SourceImg does not depend
                        ' on firstframe, which is disposed after the loop.
                        SourceImg = New System.Drawing.Bitmap(firstframe.ToGdiplusBitmap)
                        ' Source and screen sizes both take the frame size. For example, a
                        ' 1280x720 frame gives VResolution "1280x720".
                        SourceSize = New Size(SourceImg.Width, SourceImg.Height)
                        ScreenSize = New Size(SourceImg.Width, SourceImg.Height)
                        VResolution = ScreenSize.Width & "x" & ScreenSize.Height

                        ' Forcing a collection and waiting for finalizers lets the unreferenced
                        ' previous SourceImg and its native memory be freed before the repaint.
                        GC.Collect()
                        GC.WaitForPendingFinalizers()
                        Me.Invalidate()
                        Application.DoEvents()
                        framecounter += 1
                        framecounter2 += 1
                        Exit For
                    Next
                    firstframe.Dispose()


                    VideoLoaded = True
                Catch ex As Exception
                    VideoLoaded = False
                    If ShowGui Then
                        Sellaza.Tools.Ui.MsgBox.Show("Error - Could not open file.")
                    End If
                End Try
                XOffset = 0
                YOffset = 0

                ZoomFactor = 1

                setsourcesize()

                Me.Invalidate()
            Case "Mitov"

                ' The pins are disconnected and reconnected in this order: the clock drives the
                ' player's clock pin, and the player's frames go to GenericFilter1Playback.
                ' Disconnecting first stops a second load from stacking connections.
                DsVideoPlayer1.OutputPin.Disconnect()
                ClockGen1.OutputPin.Disconnect()
                ClockGen1.OutputPin.Connect(DsVideoPlayer1.ClockPin)
                DsVideoPlayer1.OutputPin.Connect(GenericFilter1Playback.InputPin)
                DsVideoPlayer1.FileName = lfile
                DsVideoPlayer1.Open()
                DsVideoPlayer1.Enabled = True

                SourceSize = New Size(DsVideoPlayer1.Width, DsVideoPlayer1.Height)
                ScreenSize = New Size(DsVideoPlayer1.Width, DsVideoPlayer1.Height)
                ' Centres the source in the form. For example, with a 1280-wide form and a
                ' 720-wide video, X is 640 - 360 = 280. The Double results are converted to
                ' Integer for the Point.
                SourceLoc = New Point((Me.Width / 2) - (SourceSize.Width / 2), (Me.Height / 2) - (SourceSize.Height / 2))
                VResolution = DsVideoPlayer1.Width & "x" & DsVideoPlayer1.Height

                SourceImg = Nothing
                SourceImg = New System.Drawing.Bitmap(DsVideoPlayer1.Width, DsVideoPlayer1.Height)

                ' For example, FramePeriod 400000 gives 400000 / 10000 = 40, and 1000 / 40 = 25
                ' fps. A period of 0 gives a Double infinity, not an exception.
                Dim thisfps As Double = 1000 / (DsVideoPlayer1.FramePeriod / 10000)

                thisfps = Math.Round(thisfps, 2)
                VFrames = DsVideoPlayer1.FramesCount
                EndImageIndex = VFrames
                VFps = thisfps
                ' The frame count is added only when the player reports a positive one, for
                ' example "1920x1080@25fps | 250 Frames". Otherwise the text ends at the rate.
                If VFrames > 0 Then
                    VResolution = VResolution & "@" & VFps & "fps | " & VFrames & " Frames"
                Else
                    VResolution = VResolution & "@" & VFps & "fps"
                End If
                ' The clock is stopped so the newly opened file waits at its start instead of
                ' playing.
                ClockGen1.Stop()
                VCodec = DsVideoPlayer1.VideoFilterName
                Panel2.Visible = True

                'place resets here
                XOffset = 0
                YOffset = 0

                ZoomFactor = 1

                setsourcesize()

                Me.Invalidate()

        End Select
    End Sub

    ''' <summary>
    ''' Starts an empty project of the size typed in the dialog. Nothing changes if the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        Dim dialog As New NewProjectDialog
        If dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ScreenSize = New Size(dialog.ScreenWidth, dialog.ScreenHeight)
            SourceSize = New Size(dialog.ScreenWidth, dialog.ScreenHeight)
            SourceImg = Nothing
            ' Zoom starts at 0.5, and the zoom box is set to "50%" below to match it.
            ZoomFactor = 0.5
            VResolution = dialog.ScreenWidth & "x" & dialog.ScreenHeight

            setsourcesize()
            Me.ToolStripComboBox1.Text = "50%"
            InputMode = InputModes.None
            ' Clears the regions and closes the player together, so no region or playing video
            ' remains from the earlier project.
            ClearOutputRegions()
            DsVideoPlayer1.Close()
            DsVideoPlayer1.FileName = ""
            Panel2.Visible = False
            Me.Invalidate()
            ' A new project counts as neither loaded nor saved until the next save or load.
            m_ProjectLoadedOrSaved = False
        End If
    End Sub
    Private Sub LoadImageSequenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadImageSequenceToolStripMenuItem.Click
        Call LoadImgSeq()
    End Sub
    Private Sub LoadStillImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadStillImageToolStripMenuItem.Click
        Call LoadImgStill()
    End Sub
    Private Sub LoadVideoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadVideoToolStripMenuItem.Click
        Call LoadVideo()
    End Sub
    Private Sub ResetAllOutputRegionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetAllOutputRegionsToolStripMenuItem.Click
        Call ClearAllOutputs()
    End Sub
    ''' <summary>
    ''' Differs from the handler below only in passing False instead of True as LoadProject's second
    ''' argument.
    ''' </summary>
    Private Sub LoadSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadSettingsToolStripMenuItem.Click
        Dim openfd As New OpenFileDialog
        openfd.Filter = "Video Splitter Project (*.vsp)|*.vsp"

        If openfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadProject(openfd.FileName.ToString, False)
        End If

    End Sub
    Private Sub LoadSettingsAndContentToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadSettingsAndContentToolStripMenuItem.Click
        Dim openfd As New OpenFileDialog
        openfd.Filter = "Video Splitter Project (*.vsp)|*.vsp"
        If openfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadProject(openfd.FileName.ToString, True)
        End If
    End Sub
    Private Sub SaveSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSettingsToolStripMenuItem.Click
        Dim safd As New SaveFileDialog
        safd.Filter = "Video Splitter Project (*.vsp)|*.vsp"
        If safd.ShowDialog = Windows.Forms.DialogResult.OK Then
            SaveProject(safd.FileName.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Resets to 100% zoom at the origin, the same reset LoadVideoFile performs, and drops any
    ''' active tool.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ZoomFactor = 1
        XOffset = 0
        YOffset = 0

        SetSourceSize()
        InputMode = InputModes.None
    End Sub

    ''' <summary>
    ''' Each tool handler sets InputMode and colours exactly one toolbar button and one menu item
    ''' RoyalBlue, resetting the rest to Control colour, so the highlighted tool matches the mode.
    ''' This one and DragToolStripMenuItem_Click set InputModes.Move. MoveToolStripMenuItem_Click
    ''' sets InputModes.Drag and highlights MoveToolStripButton2.
    ''' </summary>
    Private Sub DragToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DragToolStripButton3.Click
        InputMode = InputModes.Move
        Me.MoveToolStripButton2.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripButton3.BackColor = Drawing.Color.RoyalBlue
        Me.createOutputToolStripButton1.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        'menu outputreqion
        Me.CreateRegionToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripMenuItem.BackColor = Drawing.Color.RoyalBlue
        Me.MoveToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
    End Sub

    Private Sub MoveToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveToolStripButton2.Click
        SwitchtoMoveItem()
    End Sub

    Private Sub CustomSizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomSizeToolStripMenuItem.Click
        ' CreateSize is zeroed so the region drawn next starts with no leftover size from an
        ' earlier creation.
        CreateSize = New Size(0, 0)
        InputMode = InputModes.CreateScreen
        'create output
        Me.MoveToolStripButton2.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripButton3.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.createOutputToolStripButton1.BackColor = Drawing.Color.RoyalBlue
        'menu outputreqion
        Me.CreateRegionToolStripMenuItem.BackColor = Drawing.Color.RoyalBlue
        Me.DragToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.MoveToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
    End Sub

    Private Sub MoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveToolStripMenuItem.Click
        InputMode = InputModes.Drag
        Me.MoveToolStripButton2.BackColor = Drawing.Color.RoyalBlue
        Me.DragToolStripButton3.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.createOutputToolStripButton1.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)

        'menu
        Me.CreateRegionToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.MoveToolStripMenuItem.BackColor = Drawing.Color.RoyalBlue
    End Sub

    Private Sub DragToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DragToolStripMenuItem.Click
        InputMode = InputModes.Move
        Me.MoveToolStripButton2.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripButton3.BackColor = Drawing.Color.RoyalBlue
        Me.createOutputToolStripButton1.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        'menu outputreqion
        Me.CreateRegionToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.DragToolStripMenuItem.BackColor = Drawing.Color.RoyalBlue
        Me.MoveToolStripMenuItem.BackColor = Drawing.Color.FromKnownColor(Drawing.KnownColor.Control)
    End Sub

    Private Sub HighPerformanceModeImageSeqIOToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HighPerformanceModeImageSeqIOToolStripMenuItem.CheckedChanged
        HighPerformanceMode = Me.HighPerformanceModeImageSeqIOToolStripMenuItem.Checked
    End Sub

    Private Sub DrawImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DrawImageToolStripMenuItem.Click
        ' DoNotDrawImage always holds the opposite of the menu check, and the repaint picks it up.
        If DrawImageToolStripMenuItem.Checked = True Then
            DoNotDrawImage = False
        Else
            DoNotDrawImage = True
        End If
        Invalidate()
    End Sub


    Private Sub ShowWrapZoneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowWrapZoneToolStripMenuItem.Click
        ShowWrapZone = Me.ShowWrapZoneToolStripMenuItem.Checked
        Invalidate()
    End Sub

#End Region

#Region "Save/Load"
    ''' <summary>
    ''' Holds the last file path a save succeeded on. SaveProject sets it after the writer closes.
    ''' </summary>
    Public Property LastOpenedSavedFileName() As String
        Get
            Return m_LastOpenedSavedFileName
        End Get
        Set(ByVal value As String)
            m_LastOpenedSavedFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the project to sfile as UTF-16 text, replacing any file already there. Every value
    ''' ends with a single LF. Booleans are written as True or False through string concatenation.
    ''' </summary>
    Public Sub SaveProject(ByVal sfile As String)
        Try
            ' Append is False, so an existing file of the same name is overwritten, not extended.
            Dim projectWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sfile, False, System.Text.Encoding.Unicode)


            ' The revision string comes first, then the region count, so a reader knows how many
            ' eight-line region blocks follow.
            projectWriter.Write(RevisionString & vbLf)


            'save output regions
            projectWriter.Write(ScreenCollection.Count & vbLf)
            ' Each region takes eight lines: name, X, Y, width, height, resize flag, resize width,
            ' resize height. For example, two regions give 1 + 1 + 16 + 10 + 5 = 33 lines in the
            ' whole file.
            For Each s As OutputScreen In ScreenCollection
                projectWriter.Write(s.Name & vbLf)
                projectWriter.Write(s.Location.X & vbLf)
                projectWriter.Write(s.Location.Y & vbLf)
                projectWriter.Write(s.Size.Width & vbLf)
                projectWriter.Write(s.Size.Height & vbLf)
                projectWriter.Write(s.EnableResize & vbLf)
                projectWriter.Write(s.ReSize.Width & vbLf)
                projectWriter.Write(s.ReSize.Height & vbLf)
            Next

            'save settings from other dialogs
            projectWriter.Write(MpegExportDialog.cmbFrameRate.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbPreset.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbProfile.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbLevel.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbGOP.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbBFrames.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbMotionLevel.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbMotionRange.Text & vbLf)
            projectWriter.Write(MpegExportDialog.cbSceneChange.Text & vbLf)
            projectWriter.Write(MpegExportDialog.txtBitrate.Text & vbLf)

            projectWriter.Write(cmbFormat.Text & vbLf)
            projectWriter.Write(HighPerformanceMode & vbLf)

            projectWriter.Write(ImageFilePath & vbLf)
            projectWriter.Write(VideoFilePath & vbLf)
            ' The output mode is written by its enum name, not by its number.
            projectWriter.Write(OutputMode.ToString & vbLf)
            projectWriter.Close()
            ' This and the flag are set only when every write succeeds. A failed save leaves
            ' both unchanged and says so, with the GUI on.
            LastOpenedSavedFileName = sfile
            m_ProjectLoadedOrSaved = True
        Catch ex As Exception
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("Error - Could not save file.")
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the region selected in ComboBox1. ScreenCollection is indexed from 1, so the combo's
    ''' zero-based index gets +1.
    ''' </summary>
    Private Sub ToolStripButton1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If Me.ComboBox1.SelectedIndex >= 0 Then
            ' The count check keeps Remove from running past the end when the combo holds more
            ' entries than the collection.
            If ScreenCollection.Count >= Me.ComboBox1.SelectedIndex + 1 Then
                ScreenCollection.Remove(Me.ComboBox1.SelectedIndex + 1)
                Invalidate()
            End If
            ' The edit fields are emptied and the combo rebuilt, so no field still shows the
            ' deleted region.
            ComboBox1.Text = ""
            Me.ToolStripTextBoxName.Text = ""
            Me.ToolStripTextBoxXpos.Text = ""
            Me.ToolStripTextBoxYpos.Text = ""
            Me.ToolStripTextBoxWidth.Text = ""
            Me.ToolStripTextBoxHeight.Text = ""
            Me.ResizeToolStripButton.Checked = False
            Me.RszWidthToolStripTextBox.Text = ""
            Me.RszHeightToolStripTextBox.Text = ""
            UpdateCombobox()
        End If

    End Sub

    ''' <summary>
    ''' The name is checked only while the combo has entries. CheckName does the work.
    ''' </summary>
    Private Sub ToolStripTextBoxName_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBoxName.Validated
        If Me.ComboBox1.Items.Count > 0 Then
            Call CheckName()
        End If
    End Sub

    Private Sub ToolStripTextBoxName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBoxName.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' SuppressKeyPress keeps Enter from reaching the text box. Enter applies the value
            ' right away, the same way leaving the box does.
            e.SuppressKeyPress = True
            If Me.ComboBox1.Items.Count > 0 Then
                Call CheckName()
            End If
        End If
    End Sub

    Private Sub ToolStripTextBoxXpos_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBoxXpos.Validated
        ' The value is applied only when the text passes IsNumeric and a region is selected. CInt
        ' rounds fractions, so "12.5" becomes 12.
        If (IsNumeric(Me.ToolStripTextBoxXpos.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                ' Location is a Point structure, so a whole new Point is assigned, keeping Y and
                ' replacing X.
                .Location = New Point(CInt(Me.ToolStripTextBoxXpos.Text), .Location.Y)
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub ToolStripTextBoxXpos_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBoxXpos.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.ToolStripTextBoxXpos.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .Location = New Point(CInt(Me.ToolStripTextBoxXpos.Text), .Location.Y)
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    Private Sub ToolStripTextBoxYpos_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBoxYpos.Validated
        If (IsNumeric(Me.ToolStripTextBoxYpos.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                ' A new Point keeps X and replaces Y. Same rules as the X box.
                .Location = New Point(.Location.X, CInt(Me.ToolStripTextBoxYpos.Text))
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub ToolStripTextBoxYpos_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBoxYpos.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.ToolStripTextBoxYpos.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .Location = New Point(.Location.X, CInt(Me.ToolStripTextBoxYpos.Text))
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unless overrideMpegSize is set, the resize width is rounded down to a multiple of 16 and
    ''' written back so the box shows it. For example, 1000 / 16 = 62.5, floor 62, giving 992.
    ''' Anything from 0 to 15 becomes 0, and -5 becomes -16.
    ''' </summary>
    Private Sub RszToolStripTextBoxWidth_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RszWidthToolStripTextBox.Validated
        If (IsNumeric(Me.RszWidthToolStripTextBox.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            If overrideMpegSize = False Then
                Dim devider As Integer = Math.Floor(CDbl(RszWidthToolStripTextBox.Text) / 16)
                Me.RszWidthToolStripTextBox.Text = 16 * devider
            End If

            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                .ReSize = New Size(CInt(Me.RszWidthToolStripTextBox.Text), .ReSize.Height)
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub RszToolStripTextBoxWidth_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RszWidthToolStripTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.RszWidthToolStripTextBox.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                ' Same 16-multiple rounding as the Validated handler, applied when Enter is
                ' pressed.
                If overrideMpegSize = False Then
                    Dim devider As Integer = Math.Floor(CDbl(RszWidthToolStripTextBox.Text) / 16)
                    Me.RszWidthToolStripTextBox.Text = 16 * devider

                End If

                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .ReSize = New Size(CInt(Me.RszWidthToolStripTextBox.Text), .ReSize.Height)
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    Private Sub RszToolStripTextBoxHeight_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RszHeightToolStripTextBox.Validated
        If (IsNumeric(Me.RszHeightToolStripTextBox.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            ' The resize height is rounded down to a multiple of 16 as well. For example, 1080 /
            ' 16 = 67.5, floor 67, giving 1072.
            If overrideMpegSize = False Then
                Dim devider As Integer = Math.Floor(CDbl(RszHeightToolStripTextBox.Text) / 16)
                Me.RszHeightToolStripTextBox.Text = 16 * devider
            End If

            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                .ReSize = New Size(.ReSize.Width, CInt(Me.RszHeightToolStripTextBox.Text))
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub RszToolStripTextBoxHeight_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RszHeightToolStripTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.RszHeightToolStripTextBox.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                If overrideMpegSize = False Then
                    Dim devider As Integer = Math.Floor(CDbl(RszHeightToolStripTextBox.Text) / 16)
                    Me.RszHeightToolStripTextBox.Text = 16 * devider
                End If

                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .ReSize = New Size(.ReSize.Width, CInt(Me.RszHeightToolStripTextBox.Text))
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' The region width is rounded down to a multiple of 16 unless overrideMpegSize is set. For
    ''' example, 1920 stays 1920 and 1930 becomes 1920.
    ''' </summary>
    Private Sub ToolStripTextBoxWidth_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBoxWidth.Validated
        If (IsNumeric(Me.ToolStripTextBoxWidth.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            If overrideMpegSize = False Then
                Dim devider As Integer = Math.Floor(CDbl(ToolStripTextBoxWidth.Text) / 16)
                Me.ToolStripTextBoxWidth.Text = 16 * devider
            End If

            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                .Size = New Size(CInt(Me.ToolStripTextBoxWidth.Text), .Size.Height)
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub ToolStripTextBoxWidth_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBoxWidth.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.ToolStripTextBoxWidth.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                If overrideMpegSize = False Then
                    Dim devider As Integer = Math.Floor(CDbl(ToolStripTextBoxWidth.Text) / 16)
                    Me.ToolStripTextBoxWidth.Text = 16 * devider
                End If

                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .Size = New Size(CInt(Me.ToolStripTextBoxWidth.Text), .Size.Height)
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    Private Sub ToolStripTextBoxHeight_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripTextBoxHeight.Validated
        If (IsNumeric(Me.ToolStripTextBoxHeight.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
            ' Region height uses multiples of 8, not 16. For example, 1085 / 8 = 135.6, floor 135,
            ' giving 1080, and 1080 stays unchanged.
            If overrideMpegSize = False Then
                Dim devider As Integer = Math.Floor(CDbl(ToolStripTextBoxHeight.Text) / 8)
                Me.ToolStripTextBoxHeight.Text = 8 * devider
            End If

            With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                .Size = New Size(.Size.Width, CInt(Me.ToolStripTextBoxHeight.Text))
                Me.Invalidate()
            End With
        End If
    End Sub

    Private Sub ToolStripTextBoxHeight_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripTextBoxHeight.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If (IsNumeric(Me.ToolStripTextBoxHeight.Text) And Me.ComboBox1.SelectedIndex >= 0) Then
                If overrideMpegSize = False Then
                    Dim devider As Integer = Math.Floor(CDbl(ToolStripTextBoxHeight.Text) / 8)
                    ' Same 8-multiple rounding as the Validated handler, applied when Enter is
                    ' pressed.
                    Me.ToolStripTextBoxHeight.Text = 8 * devider
                End If

                With CType(ScreenCollection(Me.ComboBox1.SelectedIndex + 1), OutputScreen)
                    .Size = New Size(.Size.Width, CInt(Me.ToolStripTextBoxHeight.Text))
                    Me.Invalidate()
                End With
            End If
        End If
    End Sub

    Private Sub ToolStripComboBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripComboBox1.KeyDown
        ' Keypad plus and minus are swallowed so they are never typed into the zoom box.
        If e.KeyCode = Keys.Add Then
            e.SuppressKeyPress = True

        End If

        If e.KeyCode = Keys.Subtract Then
            e.SuppressKeyPress = True
        End If

        If e.KeyCode = Keys.Enter Then

            ' Numeric text is read as a percentage. For example, "75" gives ZoomFactor 0.75, the
            ' pan resets to the origin, and the box is rewritten as "75%". Text that IsNumeric
            ' rejects leaves the zoom unchanged.
            If IsNumeric(Me.ToolStripComboBox1.Text) = True Then
                Me.ZoomFactor = CDbl(Me.ToolStripComboBox1.Text) / 100
                XOffset = 0
                YOffset = 0
                SetSourceSize()
                Invalidate()
                Me.ToolStripComboBox1.Text = Format(ZoomFactor * 100, "0") & "%"
            End If
        End If

    End Sub


#End Region


End Class
