' Handles the form's zoom selector and exports the configured output screens, from either an image
' sequence or a video source, into one subfolder per screen under a chosen target folder. Both
' export menu items check that screens exist, set PostProcessToMpeg (the MPEG item also collects a
' frame rate), and call ExportImageSequence. For image sequences that method asks for a folder and
' a frame range and prepares the per-screen folders. FillBatches then spreads the image paths
' round-robin over up to eight staging lists, SortBatches copies them into the work lists, and one
' or eight Batch threads are started. For video sources it prepares the folders and restarts the
' player with ExportingToImage set and ClockGen1 running, with the UI frozen and the export panel
' shown meanwhile.
#Region " Imports "

Imports Sellaza.Tools.Ui
Imports Sellaza.Interop
Imports Mitov

#End Region


Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Events and Delegates"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Also drives the menu check mark, so setting it from code, as the video export does, keeps
    ''' the menu in step. FillBatches and ExportImageSequence read it to choose between one batch
    ''' list and thread and up to eight.
    ''' </summary>
    Public Property HighPerformanceMode() As Boolean
        Get
            Return m_HighPerformanceMode
        End Get
        Set(ByVal value As Boolean)
            m_HighPerformanceMode = value
            HighPerformanceModeImageSeqIOToolStripMenuItem.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Kept between exports; in image-sequence mode it pre-fills the folder dialog, and each
    ''' screen's subfolder is built under it.
    ''' </summary>
    Public Property TargetOutputFolder() As String
        Get
            Return m_TargetOutputFolder
        End Get
        Set(ByVal value As String)
            m_TargetOutputFolder = value
        End Set
    End Property

    Public Property SourceImgSeqFolder() As String
        Get
            Return m_SourceImgSeqFolder
        End Get
        Set(ByVal value As String)
            m_SourceImgSeqFolder = value
        End Set
    End Property

#End Region

#Region " Methods "

#Region " Zooming "

    ''' <summary>
    ''' Handles a value typed into the zoom box as a plain percentage, such as "150", which gives a
    ''' Zoomfactor of 1.5 and rewrites the box as "150%". Text that is not numeric leaves the zoom
    ''' unchanged.
    ''' </summary>
    Private Sub ToolStripComboBox1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.Validated
        If IsNumeric(ToolStripComboBox1.Text) Then
            Zoomfactor = CDbl(ToolStripComboBox1.Text) / 100
            ' The pan offsets are reset so the new zoom starts from the origin, before
            ' SetSourceSize recomputes the source size and Invalidate repaints.
            Xoffset = 0
            Yoffset = 0
            SetSourceSize()
            Invalidate()
            ToolStripComboBox1.Text = Format(Zoomfactor * 100, "0") & "%"
        End If
    End Sub

    ''' <summary>
    ''' Maps the preset entries to fixed factors, and any text not matching a preset falls back to
    ''' 100%. Like the typed path, it resets the offsets and resizes before repainting.
    ''' </summary>
    Private Sub ToolStripComboBox1_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBox1.SelectedIndexChanged

        Select Case ToolStripComboBox1.Text
            Case "10%"
                Zoomfactor = 0.1
            Case "25%"
                Zoomfactor = 0.25
            Case "50%"
                Zoomfactor = 0.5
            Case "75%"
                Zoomfactor = 0.75
            Case "100%"
                Zoomfactor = 1
            Case "150%"
                Zoomfactor = 1.5
            Case "200%"
                Zoomfactor = 2
            Case "400%"
                Zoomfactor = 4
            Case "800%"
                Zoomfactor = 8
            Case Else
                Zoomfactor = 1
        End Select
        Xoffset = 0
        Yoffset = 0
        SetSourceSize()
        Invalidate()
    End Sub
#End Region

#Region "Export Image Seq..."
    Private Sub ExportImageSequenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportImageSequenceToolStripMenuItem.Click
        ' With no output screens nothing is exported; the notice appears only when ShowGui is set,
        ' so a run without a GUI returns silently.
        If ScreenCollection.Count = 0 Then
            If ShowGui Then MsgBox.Show("Please setup output regions first.", "Export Not Possible", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            ' PostProcessToMpeg tells the later stages whether to go on to MPEG; this item exports
            ' plain images only.
            PostProcessToMpeg = False
            Label1.Text = "Exporting Image Sequence..."
            ExportImageSequence()
        End If
    End Sub

    Private Sub ExportImageSequenceToMpegToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportImageSequenceToMpegToolStripMenuItem.Click
        If ScreenCollection.Count = 0 Then
            If ShowGui Then MsgBox.Show("Please setup output regions first.", "Export Not Possible", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Else
            PostProcessToMpeg = True
            ' The dialog gets the source frame count before it is shown, and a cancel aborts
            ' before any state is touched except the flag set above.
            MpegExportDialog.TotalFrameCount = CInt(VFrames)
            If MpegExportDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            MPEGFrameRate = MpegExportDialog.Framerate
            Label1.Text = "Exporting Image Sequence..."
            ExportImageSequence()
        End If
    End Sub

    ''' <summary>
    ''' An empty folderName means interactive use with a folder dialog; a non-empty one must name an
    ''' existing directory, or the method returns without a message. The two OutputMode branches
    ''' share folder setup but differ in how the frames are produced.
    ''' </summary>
    Private Sub ExportImageSequence(Optional ByVal folderName As String = "")
        Dim overwrite As Boolean
        If OutputMode = OutputModes.FromImageSequence Then
            If folderName = "" Then
                Dim fdialog As New FolderBrowserDialog
                ' Setting SelectedPath can fail on an unusable remembered folder; the error is
                ' swallowed so the dialog still opens with its default path.
                Try
                    fdialog.SelectedPath = Me.TargetOutputFolder
                Catch ex As Exception

                End Try
                If fdialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.TargetOutputFolder = fdialog.SelectedPath
                Else
                    Exit Sub
                End If
            Else
                If IO.Directory.Exists(folderName) Then
                    Me.TargetOutputFolder = folderName
                Else
                    Exit Sub
                End If
            End If

            Dim ImgSeqExpDialog As New ImgSeqRangeDialog
            Try
                ' The range bounds are zero-based frame indices, so 120 frames give a maximum of
                ' 119; with no frames the maximum stays 0.
                Dim Maximum As Integer = 0

                If VFrames > 0 Then
                    Maximum = VFrames - 1
                End If

                ImgSeqExpDialog.numStart.Maximum = Maximum
                ImgSeqExpDialog.numEnd.Maximum = Maximum
                ' A StartImageIndex above the new maximum makes the numeric control throw, which
                ' lands in the catch below and ends the export with the "no frames" message.
                ImgSeqExpDialog.numStart.Value = Me.StartImageIndex
                ImgSeqExpDialog.numEnd.Value = Maximum

            Catch ex As Exception
                If ShowGui Then MsgBox.Show("No Image Sequence Frames available.", "Export Image Sequence Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End Try


            ImgSeqExpDialog.StartPosition = Windows.Forms.FormStartPosition.CenterParent

            ' Without a GUI the dialog is skipped, and the StartImageIndex and EndImageIndex
            ' already on the form are used as they stand.
            If ShowGui Then
                If ImgSeqExpDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                Me.StartImageIndex = Convert.ToInt32(ImgSeqExpDialog.numStart.Value)
                Me.EndImageIndex = Convert.ToInt32(ImgSeqExpDialog.numEnd.Value)
            End If

            FreezeUI()
            Me.PanelExport.Visible = True
            ' Cleared before any work starts so that an earlier cancel does not carry into this
            ' export.
            Me.CancelExport = False

            Dim screencount As Integer = 0

            If Me.ScreenCollection.Count >= 1 Then
                For Each screen As OutputScreen In Me.ScreenCollection
                    ' Each screen writes into its own subfolder named after the screen.
                    Dim screenFolder As New IO.DirectoryInfo(TargetOutputFolder + "/" + screen.Name + "/")

                    If screenFolder.Exists = True Then
                        ' The prompt can only appear for the first screen in the collection
                        ' (screencount 0), and only with a GUI. Yes deletes and recreates the
                        ' folder being checked, No keeps its files for updating, and Cancel undoes
                        ' the freeze and leaves.
                        If overwrite = False And screencount = 0 Then
                            If ShowGui Then
                                Select Case MsgBox.Show("Delete & Overwrite existing folder?" + vbNewLine + "Click YES to confirm or NO to update the existing files!", "Folder Exists", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                    Case Windows.Forms.DialogResult.Yes
                                        overwrite = True
                                        screenFolder.Delete(True)
                                        screenFolder.Create()
                                    Case Windows.Forms.DialogResult.No

                                    Case Windows.Forms.DialogResult.Cancel
                                        UnFreezeUI()
                                        Me.Invalidate()
                                        Me.PanelExport.Visible = False
                                        Exit Sub

                                End Select
                            End If

                        End If
                    Else
                        ' Creation errors for a missing folder are swallowed, so the export goes
                        ' on and any failure only shows later, when images are written.
                        Try
                            screenFolder.Create()
                        Catch ex As Exception

                        End Try

                    End If
                    screencount += 1
                Next

            End If

            ' With no path, or no image in it, no batch runs to give the window back, so it is
            ' given back here; a batch run closes, as after its last image.
            If Not Me.ImageFilePath Is Nothing AndAlso FillBatches(Me.ImageFilePath) Then

                ' FillBatches has filled only the staging lists; SortBatches must copy them into
                ' the work lists before any thread reads them.
                SortBatches()
                ' The shared file index is reset before the threads start.
                Me.m_fileIndex = 0
                ' The stop flag is cleared under the m_sync lock before any worker is created, so
                ' the workers begin with it cleared.
                SyncLock Me.m_sync
                    t_stopBatch = False
                End SyncLock


                ' High-performance mode starts all eight workers whatever the processor count;
                ' lists above that count are left empty by FillBatches. Otherwise FillBatches has
                ' put every path in list 1, so only Batch1 is started.
                If Me.HighPerformanceMode Then
                    t_batch1 = New Threading.Thread(AddressOf Me.Batch1)
                    t_batch1.Start()
                    t_batch2 = New Threading.Thread(AddressOf Me.Batch2)
                    t_batch2.Start()
                    t_batch3 = New Threading.Thread(AddressOf Me.Batch3)
                    t_batch3.Start()
                    t_batch4 = New Threading.Thread(AddressOf Me.Batch4)
                    t_batch4.Start()
                    t_batch5 = New Threading.Thread(AddressOf Me.Batch5)
                    t_batch5.Start()
                    t_batch6 = New Threading.Thread(AddressOf Me.Batch6)
                    t_batch6.Start()
                    t_batch7 = New Threading.Thread(AddressOf Me.Batch7)
                    t_batch7.Start()
                    t_batch8 = New Threading.Thread(AddressOf Me.Batch8)
                    t_batch8.Start()
                Else
                    t_batch1 = New Threading.Thread(AddressOf Me.Batch1)
                    t_batch1.Start()
                End If
            Else
                UnFreezeUI()
                Me.PanelExport.Visible = False
                If CloseAfterImageSeqExport Then Me.Close()
            End If
        End If

        ' Video export has no range dialog and no overwrite prompt: each screen folder is deleted
        ' and recreated unconditionally.
        If OutputMode = OutputModes.FromVideoSource Then
            If folderName = "" Then
                ' Unlike the image-sequence branch, this dialog is not pre-filled with the
                ' remembered target folder.
                Dim fdialog As New FolderBrowserDialog
                If fdialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.TargetOutputFolder = fdialog.SelectedPath
                Else
                    Exit Sub
                End If
            Else
                If IO.Directory.Exists(folderName) Then
                    Me.TargetOutputFolder = folderName
                Else
                    Exit Sub
                End If
            End If

            FreezeUI()
            Me.PanelExport.Visible = True
            Me.CancelExport = False
            ' Turning high-performance mode off through the property also unchecks its menu item.
            Me.HighPerformanceMode = False
            If Me.ScreenCollection.Count >= 1 Then
                For Each screen As OutputScreen In Me.ScreenCollection
                    Dim screenFolder As New IO.DirectoryInfo(TargetOutputFolder + "/" + screen.Name + "/")
                    If screenFolder.Exists = True Then
                        screenFolder.Delete(True)
                        screenFolder.Create()
                    Else
                        screenFolder.Create()
                    End If
                Next
            End If
            ' The image counter restarts at zero, and ExportingToImage is set before the player is
            ' reopened and started, so it is already set when playback begins with ClockGen1
            ' running.
            Me.ImageCounter = 0
            Me.DsVideoPlayer1.Resume()
            Me.DsVideoPlayer1.Stop()
            Me.ExportingToImage = True
            Me.DsVideoPlayer1.Open()
            ClockGen1.Start()
            Me.DsVideoPlayer1.Start()

        End If


    End Sub

    ''' <summary>
    ''' Copies each staging list S1 to S8 into the matching work list 1 to 8, in the staging list's
    ''' enumeration order, with the path as both key and value. Because FillBatches cleared both
    ''' sets of lists and the staging keys are unique paths, the Add calls meet no duplicate key.
    ''' </summary>
    Private Sub SortBatches()


        If Me.BatchlistS1.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS1.GetEnumerator

            While Enu.MoveNext
                ' The entry is held as Object, so Value is resolved late-bound at run time.
                Dim entry As Object = Enu.Current
                Me.Batchlist1.Add(entry.Value, entry.Value)
            End While

        End If

        If Me.BatchlistS2.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS2.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist2.Add(entry.value, entry.value)
            End While

        End If

        If Me.BatchlistS3.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS3.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist3.Add(entry.value, entry.value)
            End While
        End If

        If Me.BatchlistS4.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS4.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist4.Add(entry.value, entry.value)
            End While
        End If

        If Me.BatchlistS5.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS5.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist5.Add(entry.value, entry.value)
            End While
        End If

        If Me.BatchlistS6.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS6.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist6.Add(entry.value, entry.value)
            End While
        End If

        If Me.BatchlistS7.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS7.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist7.Add(entry.value, entry.value)
            End While
        End If

        If Me.BatchlistS8.Count > 0 Then
            Dim Enu As IDictionaryEnumerator = Me.BatchlistS8.GetEnumerator

            While Enu.MoveNext
                Dim entry As Object = Enu.Current
                Me.Batchlist8.Add(entry.value, entry.value)
            End While
        End If
    End Sub
    ''' <summary>
    ''' Builds the staging lists from a single image file or from a folder of images and returns
    ''' True when at least one image was queued. It stores the count in m_fileCount only on success.
    ''' </summary>
    Private Function FillBatches(ByVal fpath As String) As Boolean
        ' Both sets of lists are emptied first so paths from an earlier export never mix into this
        ' one.
        Me.Batchlist1.Clear()
        Me.Batchlist2.Clear()
        Me.Batchlist3.Clear()
        Me.Batchlist4.Clear()
        Me.Batchlist5.Clear()
        Me.Batchlist6.Clear()
        Me.Batchlist7.Clear()
        Me.Batchlist8.Clear()
        Me.BatchlistS1.Clear()
        Me.BatchlistS2.Clear()
        Me.BatchlistS3.Clear()
        Me.BatchlistS4.Clear()
        Me.BatchlistS5.Clear()
        Me.BatchlistS6.Clear()
        Me.BatchlistS7.Clear()
        Me.BatchlistS8.Clear()

        Dim BatchCounter As Integer = 1
        Dim BatchDim As Integer = 1


        ' BatchDim is how many lists are used; a count from LogicalProcessorCount above 8 is
        ' capped to 8 by the wrap test below.
        If Me.HighPerformanceMode = True Then
            BatchDim = Me.LogicalProcessorCount
        End If

        Dim fileCount As Integer = 0
        Dim toIncrement As Boolean = False

        ' A path that is neither a folder nor a file queues nothing.
        If Not IO.Directory.Exists(fpath) Then
            If Not IO.File.Exists(fpath) Then
                Return False
            Else
                Select Case IO.Path.GetExtension(fpath).ToLower()
                    'Becareful the period'.' to use in .jpg or .bmp etc.. and
                    Case ".bmp" : toIncrement = True
                    Case ".png" : toIncrement = True
                    Case ".jpeg" : toIncrement = True
                    Case ".jpg" : toIncrement = True
                    Case ".j2k" : toIncrement = True
                    Case ".jp2" : toIncrement = True
                    Case ".tiff" : toIncrement = True
                    Case ".tif" : toIncrement = True
                    Case ".tga" : toIncrement = True
                    Case ".gif" : toIncrement = True
                    Case ".dds" : toIncrement = True
                    Case ".snp" : toIncrement = True
                End Select

                ' A single file bypasses the frame range and goes into list 1 as the only image,
                ' provided its extension is known and its name does not start with a dot.
                If toIncrement AndAlso Not IO.Path.GetFileName(fpath).StartsWith(".") Then
                    Me.BatchlistS1.Add(fpath, fpath)
                    fileCount += 1
                    Me.m_fileCount = fileCount
                    Return True
                End If

                Return False
            End If

        Else
            Dim dirinfo As New IO.DirectoryInfo(fpath)
            Dim counter As Integer = 0

            ' The counter advances for every file in this name order, including non-images, so the
            ' start and end indices are inclusive positions in the full listing. With Start 2 and
            ' End 4, only the third to fifth files are examined.
            For Each fi As IO.FileInfo In dirinfo.GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase) 'in name order, as Windows lists them

                If counter < Me.StartImageIndex Then
                    counter += 1
                    Continue For
                ElseIf counter > Me.EndImageIndex Then
                    counter += 1
                    Continue For
                Else
                    counter += 1
                End If

                Select Case fi.Extension.ToLower()
                    Case ".bmp" : toIncrement = True
                    Case ".png" : toIncrement = True
                    Case ".jpeg" : toIncrement = True
                    Case ".jpg" : toIncrement = True
                    Case ".j2k" : toIncrement = True
                    Case ".jp2" : toIncrement = True
                    Case ".tiff" : toIncrement = True
                    Case ".tif" : toIncrement = True
                    Case ".tga" : toIncrement = True
                    Case ".gif" : toIncrement = True
                    Case ".dds" : toIncrement = True
                    Case ".snp" : toIncrement = True
                End Select

                ' The match flag is cleared after use so the next file must match its own
                ' extension; dot-named files are counted for position but never queued.
                If toIncrement Then
                    toIncrement = False
                    If Not IO.Path.GetFileName(fi.FullName).StartsWith(".") Then
                        fileCount += 1

                        Select Case BatchCounter
                            Case 1
                                Me.BatchlistS1.Add(fi.FullName, fi.FullName)
                            Case 2
                                Me.BatchlistS2.Add(fi.FullName, fi.FullName)
                            Case 3
                                Me.BatchlistS3.Add(fi.FullName, fi.FullName)
                            Case 4
                                Me.BatchlistS4.Add(fi.FullName, fi.FullName)
                            Case 5
                                Me.BatchlistS5.Add(fi.FullName, fi.FullName)
                            Case 6
                                Me.BatchlistS6.Add(fi.FullName, fi.FullName)
                            Case 7
                                Me.BatchlistS7.Add(fi.FullName, fi.FullName)
                            Case 8
                                Me.BatchlistS8.Add(fi.FullName, fi.FullName)
                        End Select
                        ' Paths are dealt round-robin over lists 1 to BatchDim. With BatchDim 4
                        ' and ten images, the lists get 3, 3, 2 and 2. A BatchDim below 2 keeps
                        ' everything in list 1.
                        If BatchCounter + 1 > BatchDim Or BatchCounter + 1 > 8 Then
                            BatchCounter = 1
                        Else
                            BatchCounter += 1
                        End If

                    End If
                End If
            Next

            ' A folder with no queued images returns False and leaves m_fileCount as it was.
            If fileCount = 0 Then
                Return False
            Else
                Me.m_fileCount = fileCount
                Return True
            End If

        End If
    End Function
#End Region

#End Region

End Class
