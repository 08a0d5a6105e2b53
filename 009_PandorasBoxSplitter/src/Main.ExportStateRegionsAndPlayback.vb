Imports Sellaza.Tools.Ui

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Export state"
    ''' <summary>
    ''' While an export runs the canvas is neither painted nor edited (Paint and the mouse handlers
    ''' test UIFrozen) and the menus and tools are locked; the export panel with its Cancel button
    ''' stays usable.
    ''' </summary>
    Private Sub FreezeUI()
        UIFrozen = True
        MenuStrip1.Enabled = False
        ToolStrip1.Enabled = False
    End Sub

    Private Sub UnFreezeUI()
        UIFrozen = False
        MenuStrip1.Enabled = True
        ToolStrip1.Enabled = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' Sets every cancel flag the exports read: the image sequence batches (t_stopBatch), the AVI
    ''' export (CancelExport) and the MPEG export (MPEGAbortExport). An export from a video ends
    ''' with the player, whose Stopped handler closes the files. The batches stop after their
    ''' current image and never reach the count that ends the export in UpdateGui, so the window is
    ''' given back here.
    ''' </summary>
    Private Sub btnCancelExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelExport.Click
        SyncLock m_sync
            t_stopBatch = True
        End SyncLock
        SyncLock Me
            CancelExport = True
        End SyncLock
        MPEGAbortExport = True
        If ExportingToImage Or ExportingToVideo Then
            DsVideoPlayer1.Stop()
        ElseIf Not exporting Then
            UnFreezeUI()
            PanelExport.Visible = False
        End If
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' The exporters, some on worker threads, read the format from this copy.
        SyncLock m_sync
            t_cmbFormatText = cmbFormat.Text
        End SyncLock
    End Sub

    Private Sub cmbFormat_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmbFormat.KeyDown
        ' The format is chosen from the list; typed text would name none of the formats.
        e.SuppressKeyPress = True
    End Sub
#End Region

#Region "Regions"
    ''' <summary>
    ''' Mono lays a tool strip text box out at the width of its text (none when empty), not at its
    ''' Size, so the region fields get the designer's widths as their least width.
    ''' </summary>
    Private Sub Main_LoadRegionFields(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ToolStripTextBoxName.TextBox.MinimumSize = New Size(100, 0)
        For Each box As ToolStripTextBox In New ToolStripTextBox() {ToolStripTextBoxXpos, ToolStripTextBoxYpos, ToolStripTextBoxWidth, ToolStripTextBoxHeight, RszWidthToolStripTextBox, RszHeightToolStripTextBox}
            box.TextBox.MinimumSize = New Size(35, 0)
        Next
    End Sub

    Private Sub SwitchtoMoveItem()
        MoveToolStripMenuItem_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Removes every output region and empties the region fields. ScreenId runs on, so new regions
    ''' keep unique keys and names.
    ''' </summary>
    Private Sub ClearOutputRegions()
        ScreenCollection.Clear()
        UpdateCombobox()
        ComboBox1.Text = ""
        ToolStripTextBoxName.Text = ""
        ToolStripTextBoxXpos.Text = ""
        ToolStripTextBoxYpos.Text = ""
        ToolStripTextBoxWidth.Text = ""
        ToolStripTextBoxHeight.Text = ""
        ResizeToolStripButton.Checked = False
        RszWidthToolStripTextBox.Text = ""
        RszHeightToolStripTextBox.Text = ""
    End Sub

    Private Sub ClearAllOutputs()
        ClearOutputRegions()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Renames the selected region to the text of the name box. A region's name is its folder and
    ''' file name in every export, so an empty name, a character that no file name may hold, or the
    ''' name of another region is refused and the old name comes back.
    ''' </summary>
    Private Sub CheckName()
        If ComboBox1.SelectedIndex < 0 Or ComboBox1.SelectedIndex >= ScreenCollection.Count Then Exit Sub
        Dim screen As OutputScreen = CType(ScreenCollection(ComboBox1.SelectedIndex + 1), OutputScreen)
        Dim newName As String = ToolStripTextBoxName.Text.Trim()
        If newName = screen.Name Then Exit Sub

        Dim valid As Boolean = newName <> "" And newName.IndexOfAny("\/:*?""<>|".ToCharArray()) < 0
        For Each o As OutputScreen In ScreenCollection
            If o IsNot screen And o.Name = newName Then valid = False
        Next
        If Not valid Then
            If ShowGui Then MsgBox.Show("The name """ & newName & """ is empty, already used or not allowed in a file name.", "Output Name", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            ToolStripTextBoxName.Text = screen.Name
            Exit Sub
        End If

        screen.Name = newName
        ComboBox1.Items(ComboBox1.SelectedIndex) = newName
        Invalidate()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Combo entry i is collection item i + 1; that region becomes the selected one.
        Dim index As Integer = 0
        For Each o As OutputScreen In ScreenCollection
            o.Selected = (index = ComboBox1.SelectedIndex)
            index += 1
        Next
        UpdateTextboxes()
        Invalidate()
    End Sub

    Private Sub ComboBox1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ComboBox1.KeyDown
        ' Regions are picked from the list and renamed in the name box.
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' The hidden box takes the focus on every canvas click (so the region fields are validated),
    ''' and with it the canvas's keys: Delete removes the selected region; nothing is typed into it.
    ''' </summary>
    Private Sub TextBoxDummy_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBoxDummy.KeyDown
        e.SuppressKeyPress = True
        If e.KeyCode = Keys.Delete Then
            ToolStripButton1_Click_1(sender, e)
        End If
    End Sub
#End Region

#Region "Sources and playback"
    Sub LoadVideo()
        Dim OFD As New OpenFileDialog
        OFD.Title = "Load Video"
        OFD.Filter = "Video Files|*.avi;*.mov;*.wmv;*.mpg;*.mpeg;*.mp4|All Files (*.*)|*.*"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadVideoFile(OFD.FileName)
        End If
    End Sub

    Sub LoadImgStill()
        Dim OFD As New OpenFileDialog
        OFD.Title = "Load Still Image"
        OFD.Filter = "Image Files|*.bmp;*.png;*.jpg;*.jpeg;*.gif;*.tif;*.tiff;*.tga;*.psd;*.dds;*.snp;*.j2k;*.jp2|All Files (*.*)|*.*"
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            LoadImgStill(OFD.FileName)
        End If
    End Sub

    Private Sub btnPlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlay.Click
        ' The clock on the player's clock pin sends it one frame a tick.
        If PausePlayback Then
            DsVideoPlayer1.Resume()
        Else
            DsVideoPlayer1.Start()
        End If
        PausePlayback = False
        ClockGen1.Start()
    End Sub

    Private Sub btnPause_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPause.Click
        DsVideoPlayer1.Pause()
        ClockGen1.Stop()
        PausePlayback = True
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnStop.Click
        DsVideoPlayer1.Stop()
    End Sub

    ''' <summary>
    ''' Each decoded frame becomes the canvas image; during an export from the video it is cut into
    ''' the regions' image sequences or AVI files.
    ''' </summary>
    Private Sub GenericFilter1Playback_ProcessData(ByVal Sender As Object, ByVal Args As Mitov.VideoLab.ProcessVideoNotifyArgs) Handles GenericFilter1Playback.ProcessData
        SourceImg = Args.InBuffer.ToBitmap()
        If ExportingToImage Then
            ProcessBitmapBatchFromVideoToImageSeq()
            ImageCounter += 1
            lblExpFrame.Text = "Processed " & ImageCounter & " of " & VFrames
        ElseIf ExportingToVideo Then
            ProcessBitmapBatchFromVideoToVideo()
            lblExpFrame.Text = "Processed " & m_fileIndex & " of " & VFrames
            m_fileIndex += 1
        Else
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The end of the video, or Stop: ends an export from the video (closing the AVI files, or
    ''' going on to the MPEG files as after an image sequence export) and gives the window back.
    ''' </summary>
    Private Sub DsVideoPlayer1_Stopped(ByVal sender As Object, ByVal e As EventArgs) Handles DsVideoPlayer1.Stopped
        ClockGen1.Stop()
        PausePlayback = False
        If ExportingToVideo Then
            ExportingToVideo = False
            For Each OutScr As OutputScreen In ScreenCollection
                OutScr.GenFilter.SendStopCommand()
                OutScr.DsVlogger.Close()
            Next
            If ShowGui Then MsgBox.Show("Video export completed!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            UnFreezeUI()
            PanelExport.Visible = False
        ElseIf ExportingToImage Then
            ExportingToImage = False
            If PostProcessToMpeg And Not CancelExport Then
                currentBatchToMpegIndex = 1
                Label1.Text = CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name & " to MPEG"
                FillMpegBatch(TargetOutputFolder & "\" & CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name)
                StartMPEGLogging(TargetOutputFolder & "\" & CType(ScreenCollection(currentBatchToMpegIndex), OutputScreen).Name & ".mpg", MPEGFrameRate)
            Else
                If ShowGui Then MsgBox.Show("Image Sequence export completed!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                UnFreezeUI()
                PanelExport.Visible = False
            End If
        End If
    End Sub
#End Region

End Class
