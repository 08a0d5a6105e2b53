' Drives batch image conversion from the main form. StartBatch checks the output folder, resets
' timing and counters, sets the shared run mode and starts either one worker per batch list or a
' single Batch1 worker. Each worker checks the mode under m_sync before every file, converts the
' file with ProcessBitmapBatch and reports through Invoke to UpdateGui. UpdateGui updates progress
' and the time estimate and, once the expected workers report THREAD DONE, re-enables the form.
' Pause, Resume and Stop only change t_stopBatch, and the workers act on it at their next file;
' control handlers copy settings into t_ fields under the same lock so workers never read
' controls.
Imports System.IO.Compression
Imports Sellaza.Tools.Ui
Imports System.Threading
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Imports System.Text


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on the UI thread through Invoke from the worker threads. msg(0) is the number of files
    ''' to add, msg(1) the last frame's time in milliseconds, msg(2) the file text or "THREAD
    ''' DONE", and msg(3) the batch count the worker was started under.
    ''' </summary>
    Public Sub UpdateGui(ByVal msg() As String)

        ' A worker of a batch that was stopped and followed by a new one counts nothing in the new one.
        If CInt(msg(3)) <> t_batchStarts Then Exit Sub

        ' Each report carries its own file count in msg(0), which the workers set to 1; the final
        ' THREAD DONE report adds nothing to the count.
        If msg(2) <> "THREAD DONE" Then m_fileIndex += CInt(msg(0))

        BatchTs = Now - BatchStartTime

        ' BatchPausedTime holds the running seconds banked at each pause, and BatchTs is the time
        ' since the last start or resume, so their sum is running time without pauses. Example: 40
        ' s before a pause plus 10 s after resuming, over 25 files, gives 2 s per file. The check
        ' keeps a zero count from dividing.
        If m_fileIndex > 0 Then BatchAVGFrameTime = (BatchTs.TotalSeconds + BatchPausedTime) / m_fileIndex
        ' With 100 files and 25 done at 2 s each, 75 remain and the estimate is 150 s.
        m_TimeLeftSec = (m_fileCount - m_fileIndex) * BatchAVGFrameTime


        ' msg(1) is text that VB converts for the division, so "1250" becomes 1.25 s; skipped
        ' files report 0.
        m_currentFrameTime = msg(1) / 1000 ' convert ms to s
        ' m_FirstBatchFrame is cleared in StartBatch, so m_avgframetime takes the first reported
        ' frame time once per batch.
        If m_FirstBatchFrame = False Then ' Takes out the initial w8 for the first frame
            m_avgframetime = m_currentFrameTime

            m_FirstBatchFrame = True
        End If


        ' Splits the estimate into hours, minutes and seconds: 150 s gives 0 h, Floor(2.5) = 2 min
        ' and 150 Mod 60 = 30 s, shown as 00:02:30.
        m_H = Math.Floor(m_TimeLeftSec / 3600)

        m_M = (Math.Floor((m_TimeLeftSec / 60)) Mod 60)
        ' Mod on a Double keeps any fraction; the "00" format rounds it when shown.
        m_S = (m_TimeLeftSec Mod 60)
        m_Timestr = m_H.ToString("00") & ":" & m_M.ToString("00") & ":" & m_S.ToString("00")

        lblProcessed.Text = "Processed " & m_fileIndex & " of " & m_fileCount & " | Last Frame:" & m_currentFrameTime.ToString("0.00") & "s | Est. Time:" & m_Timestr


        If rtxtBatch.Visible = True Then
            ' The log is emptied once it reaches 17 lines, so it shows only recent files.
            If rtxtBatch.Lines.Count >= 17 Then rtxtBatch.Text = ""
            ' msg(2) carries the worker's suffix, such as " - File Processed", so the shown name
            ' includes it; a THREAD DONE report is logged as that text.
            m_filename = Path.GetFileName(msg(2))

            ' Names over 50 characters keep their first 50 and gain "...".
            If m_filename.Length > 50 Then
                rtxtBatch.AppendText(m_filename.Substring(0, 50) & "..." & vbCrLf)
            Else
                rtxtBatch.AppendText(m_filename & vbCrLf)
            End If
        End If


        If msg(2) = "THREAD DONE" Then

            ' Counts the finished workers of the current batch.
            AllUpdatedCounter += 1


        End If



        Dim done As Boolean = False
        ' In high-performance mode the batch ends when all BatchCount workers have finished;
        ' otherwise the single Batch1 worker's finish ends it.
        If AllUpdatedCounter = BatchCount And cbxHighPerformance.Checked Then
            done = True
        End If
        If AllUpdatedCounter = 1 And Not cbxHighPerformance.Checked Then
            done = True
        End If
        If done Then
            btnBatch.Visible = True
            Batchstate = "R"

            ' With close-after-batch checked, the form closes instead of showing the completion
            ' message.
            If cbxCloseAfterBatch.Checked Then
                Me.Close()
            Else
                ' Stop clears isBatching, so this message appears only when the batch was not
                ' stopped.
                If isBatching Then MsgBox.Show("Batch conversion completed!")
            End If
            rtxtBatch.Visible = False
            isBatching = False
            PanelInput.Invalidate()
            PanelOutput.Invalidate()
            ' Undoes the disabling that StartBatch applied to every top-level control.
            For Each ctrl As Control In Me.Controls
                ctrl.Enabled = True
            Next
        End If


    End Sub


    Private Sub btnBatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBatch.Click
        StartBatch()
    End Sub

    ''' <summary>
    ''' Validates the output folder, resets the per-batch state that UpdateGui relies on, then
    ''' starts the workers and locks the form until UpdateGui or Stop re-enables it. An empty folder
    ''' text shows a message and starts nothing; declining to create a missing folder also returns
    ''' without changes.
    ''' </summary>
    Private Sub StartBatch()
        If txtOutputFolder.Text = "" Then
            MsgBox.Show("Please specify an output folder.")


        Else
            If Not Directory.Exists(txtOutputFolder.Text) Then

                If MsgBox.Show(txtOutputFolder.Text & " is not an existing folder!" & vbCrLf & "Do you wish to create it?", "Folder does not exist!", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Directory.CreateDirectory(txtOutputFolder.Text)
                Else
                    Exit Sub
                End If

            End If
            ' Resets the timing base, the pause bank and the finished-worker count that UpdateGui
            ' reads; without this, the last batch's figures would carry into the new estimate.
            m_FirstBatchFrame = False
            BatchStartTime = Now
            BatchPausedTime = 0
            AllUpdatedCounter = 0
            SyncLock m_sync
                ' Workers read the output path under the same lock.
                t_targetpath = txtOutputFolder.Text
            End SyncLock
            m_fileIndex = 0
            isBatching = True
            ' Repaints the preview panels now that isBatching is set.
            PanelInput.Invalidate()
            PanelOutput.Invalidate()
            m_inputImg = Nothing 'Dispose values to inputimg does not get disposed by garbage collection while being used elsewhere causing a crash when refresh is started
            m_outputImg = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' Must be set to Run before any thread starts. A Pause or Stop left over from the last
            ' batch would otherwise make new workers wait or exit at their first file. The new count
            ' keeps the workers of a stopped batch, still in a file, from running on with Run.
            SyncLock m_sync
                t_stopBatch = BatchModes.Run
                t_batchStarts += 1
            End SyncLock
            rtxtBatch.Text = ""
            rtxtBatch.Visible = True
            rtxtBatch.Enabled = False


            If cbxHighPerformance.Checked Then

                ' With FixedList set, high-performance mode starts no workers here.
                If Not FixedList Then


                    ' Starts one worker per batch list. Start(x) passes x as the index BatchAny
                    ' uses to pick BatchItems(x).Batchlist, so BatchCount must not exceed the
                    ' number of BatchItems entries.
                    For x As Integer = 0 To BatchCount - 1



                        Dim batchThread As New Thread(AddressOf BatchAny, x)

                        batchThread.Start(x)


                    Next

                End If

            Else
                FrameIndex = 0

                ' Batch1 starts only when Batchlist1 has files.
                If (Batchlist1.Count <> 0) Then
                    t_batch1 = New Thread(AddressOf Batch1)
                    t_batch1.Start()
                End If

            End If

            Batchstate = "R"
            btnPauseResume.Image = My.Resources.pause


            btnBatch.Visible = False


            ' Disables every top-level control, then re-enables only the pause, stop and batch
            ' buttons and the progress label so the running batch can still be controlled.
            For Each ctrl As Control In Me.Controls
                ctrl.Enabled = False
            Next

            btnPauseResume.Enabled = True
            btnStop.Enabled = True
            btnBatch.Enabled = True
            lblProcessed.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Toggles on Batchstate. Pausing banks the running seconds since the last start or resume into
    ''' BatchPausedTime. Resuming resets BatchStartTime, so the paused span is never counted in
    ''' UpdateGui's average. Workers see the new mode at their next file check.
    ''' </summary>
    Private Sub btnPauseResume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseResume.Click

        If Batchstate = "R" Then
            BatchTs = Now - BatchStartTime
            BatchPausedTime += BatchTs.TotalSeconds

            SyncLock m_sync
                t_stopBatch = BatchModes.Pause
            End SyncLock

            Batchstate = "P"
            btnPauseResume.Image = My.Resources.play
        Else
            BatchStartTime = Now
            SyncLock m_sync
                t_stopBatch = BatchModes.Run
            End SyncLock
            Batchstate = "R"
            btnPauseResume.Image = My.Resources.pause
        End If

    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click

        ' Workers finish the file in hand; at their next check they leave by Exit Sub, which sends
        ' no THREAD DONE report.
        SyncLock m_sync
            t_stopBatch = BatchModes.Stop
        End SyncLock

        ' The form is restored at once rather than after the workers end; isBatching False also
        ' stops UpdateGui from showing the completion message.
        btnBatch.Visible = True
        isBatching = False
        PanelInput.Invalidate()
        PanelOutput.Invalidate()

        For Each ctrl As Control In Me.Controls
            ctrl.Enabled = True
        Next

    End Sub


    ''' <summary>
    ''' Worker for one high-performance batch list, chosen by index. For each file it checks the run
    ''' mode, converts the file and reports to UpdateGui. It sends THREAD DONE after the list ends
    ''' or after a report fails.
    ''' </summary>
    Private Sub BatchAny(index As Integer)
        Dim values(0) As Object
        Dim update_msg(3) As String
        ' Every report counts one file; the same array is reused, and only slots 1 and 2 change
        ' from file to file.
        update_msg(0) = 1
        ' Snapshot of the batch count this worker belongs to; UpdateGui and the check below
        ' compare it with the current count.
        update_msg(3) = t_batchStarts

        Dim updateGuicall As New DoGuiUpdates(AddressOf UpdateGui)


        Dim frameStopwatch As New Stopwatch
        Dim sourceFolder As String = ""


        Console.WriteLine(index)

        For Each file As String In BatchItems(index).Batchlist


' Pause and Stop are checked before each file. GoTo and Exit Sub leave the SyncLock, which
' releases m_sync. During a pause the 10 ms wait gives m_sync up (Monitor.Wait), so UI handlers
' that take it, Resume among them, get it at once.
checkpause:
            SyncLock m_sync
                Dim OutputFormatCopy = t_cmbFormatText
                Dim cbxResize = t_cbxResizeChecked
                Dim numWidth = t_numWidthValue
                Dim numHeight = t_numHeightValue

                ' sourceFolder is refreshed from lastsourceFolder under the lock before each file
                ' and passed to ProcessBitmapBatch.
                sourceFolder = lastsourceFolder

                ' A newer batch has started since this one was stopped: this worker leaves.
                If CInt(update_msg(3)) <> t_batchStarts Then Exit Sub

                ' Run falls through to the conversion.
                Select Case t_stopBatch

                    Case BatchModes.Run

                    Case BatchModes.Pause
                        System.Threading.Monitor.Wait(m_sync, 10) 'not Sleep: the lock is free while it waits

                        ' Jumps back to re-read the mode and the batch count, so a Stop or a newer
                        ' batch also ends the pause.
                        GoTo checkpause


                    Case BatchModes.Stop

                        Exit Sub

                End Select

            End SyncLock

            ' Timing covers only ProcessBitmapBatch, not the pause wait.
            frameStopwatch.Start()

            ' A False return reports the file as skipped with a 0 ms time; both outcomes advance
            ' the processed count in UpdateGui.
            If ProcessBitmapBatch(file, sourceFolder) Then 'Files converted


                update_msg(1) = frameStopwatch.ElapsedMilliseconds


                update_msg(2) = file & " - File Processed"

                ' Invoke takes an argument array, so the string array is wrapped as its single
                ' element for UpdateGui.
                values(0) = update_msg

                frameStopwatch.Stop()
                ' Reset sets the stopwatch back to zero for the next file.
                frameStopwatch.Reset()

                Try
                    ' Invoke blocks this worker until UpdateGui has run on the UI thread. If it
                    ' throws, as when the form is gone, the loop ends and the THREAD DONE attempt
                    ' below still runs.
                    Me.Invoke(updateGuicall, values)
                Catch ex As Exception

                    Exit For
                End Try


            Else

                update_msg(1) = 0

                frameStopwatch.Stop()
                frameStopwatch.Reset()

                update_msg(2) = file & " - File Skipped"

                values(0) = update_msg

                frameStopwatch.Stop()
                frameStopwatch.Reset()

                Try
                    Me.Invoke(updateGuicall, values)
                Catch ex As Exception
                    Exit For

                End Try

            End If


        Next

        ' Sent after the list ends or a report fails; UpdateGui counts it toward the
        ' finished-worker total.
        update_msg(2) = "THREAD DONE"
        values(0) = update_msg

        Try
            ' A failure here is swallowed, so the worker ends without an exception.
            Me.Invoke(updateGuicall, values)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Worker for normal mode over Batchlist1, with the same checks, timing and reporting as
    ''' BatchAny; a failed conversion is logged as File Error instead of File Skipped.
    ''' </summary>
    Private Sub Batch1()
        Dim values(0) As Object
        Dim update_msg(3) As String
        update_msg(0) = 1
        update_msg(3) = t_batchStarts

        Dim updateGuicall As New DoGuiUpdates(AddressOf UpdateGui)


        Dim frameStopwatch As New Stopwatch
        Dim sourceFolder As String = ""


        For Each file As String In Batchlist1


' Same pause and stop check as in BatchAny; the wait releases m_sync so the UI handlers can take
' the lock.
checkpause:
            SyncLock m_sync
                Dim OutputFormatCopy = t_cmbFormatText
                Dim cbxResize = t_cbxResizeChecked
                Dim numWidth = t_numWidthValue
                Dim numHeight = t_numHeightValue

                sourceFolder = lastsourceFolder

                ' A newer batch has started since this one was stopped: this worker leaves.
                If CInt(update_msg(3)) <> t_batchStarts Then Exit Sub

                Select Case t_stopBatch

                    Case BatchModes.Run

                    Case BatchModes.Pause
                        System.Threading.Monitor.Wait(m_sync, 10) 'not Sleep: the lock is free while it waits

                        GoTo checkpause


                    Case BatchModes.Stop

                        Exit Sub

                End Select

            End SyncLock

            frameStopwatch.Start()

            If ProcessBitmapBatch(file, sourceFolder) Then 'Files converted


                update_msg(1) = frameStopwatch.ElapsedMilliseconds


                update_msg(2) = file & " - File Processed"

                values(0) = update_msg

                frameStopwatch.Stop()
                frameStopwatch.Reset()

                Try
                    Me.Invoke(updateGuicall, values)
                Catch ex As Exception

                    Exit For
                End Try


            Else

                update_msg(1) = 0

                frameStopwatch.Stop()
                frameStopwatch.Reset()

                update_msg(2) = file & " - File Error"

                values(0) = update_msg

                frameStopwatch.Stop()
                frameStopwatch.Reset()

                Try
                    Me.Invoke(updateGuicall, values)
                Catch ex As Exception
                    Exit For

                End Try

            End If


        Next

        ' In normal mode, this THREAD DONE alone ends the batch in UpdateGui.
        update_msg(2) = "THREAD DONE"
        values(0) = update_msg

        Try
            Me.Invoke(updateGuicall, values)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Batch2()

    End Sub

    Private Sub Batch3()

    End Sub

    Private Sub Batch4()

    End Sub

    Private Sub Batch5()

    End Sub

    Private Sub Batch6()

    End Sub

    Private Sub Batch7()

    End Sub

    Private Sub Batch8()

    End Sub

    ''' <summary>
    ''' Copies the control's value to a shared field under m_sync, so workers read settings without
    ''' touching controls from their own threads.
    ''' </summary>
    Private Sub cmbScaling_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbScaling.SelectedIndexChanged
        SyncLock m_sync
            t_cmbScalingText = cmbScaling.Text
        End SyncLock
    End Sub

    Private Sub cmbsmoothing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbsmoothing.SelectedIndexChanged
        SyncLock m_sync
            t_cmbSmoothingText = cmbsmoothing.Text
        End SyncLock
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' DDS output keeps sizes on multiples of 4 by truncating: width 1023 gives
        ' Truncate(255.75) = 255, then 1020.
        If cmbFormat.Text.Contains("DDS") Then
            cbxFit.Enabled = True
            cbxMatch.Enabled = True
            Dim tempNumW As Double
            Dim tempNumH As Double

            tempNumW = Math.Truncate(numWidth.Value / 4)
            ' Setting a value outside the control's range throws; the catch leaves the old value
            ' in place.
            Try
                numWidth.Value = tempNumW * 4
            Catch ex As Exception
            End Try

            tempNumH = Math.Truncate(numHeight.Value / 4)
            Try
                numHeight.Value = tempNumH * 4
            Catch ex As Exception
            End Try
            ' Stepping by 4 keeps a rounded size on a multiple of 4.
            numWidth.Increment = 4
            numHeight.Increment = 4


        Else

            cbxFit.Enabled = True
            cbxMatch.Enabled = True
            numWidth.Increment = 1
            numHeight.Increment = 1

        End If
        'check format for width and height increment/decrement 4 for dds


        SyncLock m_sync
            ' Workers read the output format from this field.
            t_cmbFormatText = cmbFormat.Text
        End SyncLock
    End Sub


    Private Sub cbxBG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxBG.CheckedChanged
        SyncLock m_sync
            t_cbxBGChecked = cbxBG.Checked
        End SyncLock
    End Sub

    Private Sub cbxFit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxFit.CheckedChanged
        SyncLock m_sync
            t_cbxFitChecked = cbxFit.Checked
        End SyncLock
        ' Fit and Match exclude each other; unchecking the other box raises that box's own
        ' handler, which updates its shared field.
        If Me.cbxFit.Checked = True Then
            Me.cbxMatch.Checked = False
        End If
    End Sub

    Private Sub cbxMatch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxMatch.CheckedChanged
        SyncLock m_sync
            t_cbxMatchChecked = cbxMatch.Checked
        End SyncLock
        If Me.cbxMatch.Checked = True Then
            Me.cbxFit.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' Settings are loaded first, then either the single image or the input folder is refreshed
    ''' according to the radio choice; meloaded is set only afterwards.
    ''' </summary>
    Private Sub Main_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        LoadSettings()



        If MpegEncoderAvailable = False Then MsgBox.Show("Mpeg Encoder Not Present!")


        If rbSingle.Checked Then RefreshInputImage()
        If rbBatch.Checked Then RefreshInputFolder()
        meloaded = True


        SyncLock m_sync
            ' Seeds the shared format field from the control once settings have loaded.
            t_cmbFormatText = cmbFormat.Text
        End SyncLock

        ' The STARTBATCHWITHLASTSETTINGS argument starts a batch at once with the loaded settings.
        If My.Application.CommandLineArgs.Contains("STARTBATCHWITHLASTSETTINGS") Then StartBatch()

    End Sub

    Private Sub cbxResize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxResize.CheckedChanged
        ' The size and preset controls are usable only while resizing is on.
        If cbxResize.Checked Then
            numWidth.Enabled = True
            numHeight.Enabled = True
            cmbPreset.Enabled = True
        Else
            numWidth.Enabled = False
            numHeight.Enabled = False
            cmbPreset.Enabled = False

        End If
        SyncLock m_sync
            t_cbxResizeChecked = cbxResize.Checked
        End SyncLock
    End Sub


    ''' <summary>
    ''' The button text selects the action: "AVI Export" fills the file lists and opens the dialog,
    ''' while "Stop Export" sets AbortExport and restores the text.
    ''' </summary>
    Private Sub btnToAVI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToAVI.Click
        If btnToAVI.Text = "AVI Export" Then

            ' Export runs with high-performance mode off.
            cbxHighPerformance.Checked = False


            If cbxIncludeSubFolders.Checked = False Then
                ' Only the chosen folder is scanned when subfolders are not included.
                FillBatches(txtInputFolder.Text, True)
            Else
                SubFolderFilesInRoot = False

                ' If the root gives no files, the first subfolder is loaded instead.
                ' SubFolderListIndex 0 marks that subfolder as loaded; -1 means the root was
                ' loaded and all subfolders are still ahead. With no subfolders, nothing is
                ' loaded.
                If FillBatches(txtInputFolder.Text, True) = False Then
                    If Directory.GetDirectories(txtInputFolder.Text).Length > 0 Then FillBatches(Directory.GetDirectories(txtInputFolder.Text)(0), True)
                    SubFolderListIndex = 0
                Else
                    SubFolderFilesInRoot = True
                    SubFolderListIndex = -1
                End If

                ' SubFolderList holds the direct subfolders of the input folder.
                FillSubfolders(txtInputFolder.Text)
            End If

            ' Nothing opens when no files were found.
            If m_fileCount > 0 Then


                ' Values without a case, and 0, fall back to 25. Unlike the MPEG list, 417084 has
                ' no case here, so it also gives 25.
                Select Case cFramerate

                    Case Is = 0
                        ExportAviDialog.cmbFrameRate.Text = "25"
                    Case Is = 416666
                        ExportAviDialog.cmbFrameRate.Text = "24"
                    Case Is = 400000
                        ExportAviDialog.cmbFrameRate.Text = "25"
                    Case Is = 344827
                        ExportAviDialog.cmbFrameRate.Text = "29"
                    Case Is = 333667
                        ExportAviDialog.cmbFrameRate.Text = "29.97"
                    Case Is = 333333
                        ExportAviDialog.cmbFrameRate.Text = "30"
                    Case Is = 200000
                        ExportAviDialog.cmbFrameRate.Text = "50"
                    Case Is = 166833
                        ExportAviDialog.cmbFrameRate.Text = "59.94"
                    Case Is = 166666
                        ExportAviDialog.cmbFrameRate.Text = "60"
                    Case Is = 100000
                        ExportAviDialog.cmbFrameRate.Text = "100"
                    Case Is = 83333
                        ExportAviDialog.cmbFrameRate.Text = "120"
                    Case Else
                        ExportAviDialog.cmbFrameRate.Text = "25"

                End Select

                ExportAviDialog.lblFrameCount.Text = m_fileCount

                ExportAviDialog.TopMost = True

                ' Centres the dialog over the form: a form at X 100 that is 800 wide, with a
                ' 400-wide dialog, gives X = 100 + 400 - 200 = 300.
                ExportAviDialog.Location = New Point(Me.Location.X + ((Me.Width) / 2) - ((ExportAviDialog.Width) / 2), Me.Location.Y + ((Me.Size.Height) / 2) - ((ExportAviDialog.Height) / 2))
                ExportAviDialog.Show()
            End If

        ElseIf btnToAVI.Text = "Stop Export" Then
            ' The button and the info label return to their idle state.
            AbortExport = True
            btnToAVI.Text = "AVI Export"
            lblinfo.Text = ""
        End If

    End Sub

    Private Sub FillSubfolders(path As String)
        ' Directory.GetDirectories lists only direct subfolders, not deeper levels.
        SubFolderList = Directory.GetDirectories(path)
    End Sub


    ''' <summary>
    ''' Follows the same flow as the AVI export, but with the MPEG dialog and the MPEGAbortExport
    ''' flag.
    ''' </summary>
    Private Sub btnMpegExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMpegExport.Click

        If btnMpegExport.Text = "MPEG Export" Then


            cbxHighPerformance.Checked = False


            If cbxIncludeSubFolders.Checked = False Then
                ' Unlike the AVI path, FillBatches gets False here.
                FillBatches(txtInputFolder.Text, False)
            Else
                SubFolderFilesInRoot = False

                If FillBatches(txtInputFolder.Text, True) = False Then
                    If Directory.GetDirectories(txtInputFolder.Text).Length > 0 Then FillBatches(Directory.GetDirectories(txtInputFolder.Text)(0), True)
                    SubFolderListIndex = 0
                Else
                    SubFolderFilesInRoot = True
                    SubFolderListIndex = -1
                End If

                FillSubfolders(txtInputFolder.Text)
            End If


            If m_fileCount > 0 Then


                ' This list includes 417084 for 23.976; other unlisted values and 0 give 25.
                Select Case cFramerate

                    Case Is = 0
                        ExportMpegDialog.cmbFrameRate.Text = "25"
                    Case Is = 417084
                        ExportMpegDialog.cmbFrameRate.Text = "23.976"
                    Case Is = 416666
                        ExportMpegDialog.cmbFrameRate.Text = "24"
                    Case Is = 400000
                        ExportMpegDialog.cmbFrameRate.Text = "25"
                    Case Is = 344827
                        ExportMpegDialog.cmbFrameRate.Text = "29"
                    Case Is = 333667
                        ExportMpegDialog.cmbFrameRate.Text = "29.97"
                    Case Is = 333333
                        ExportMpegDialog.cmbFrameRate.Text = "30"
                    Case Is = 200000
                        ExportMpegDialog.cmbFrameRate.Text = "50"
                    Case Is = 166833
                        ExportMpegDialog.cmbFrameRate.Text = "59.94"
                    Case Is = 166666
                        ExportMpegDialog.cmbFrameRate.Text = "60"
                    Case Is = 100000
                        ExportMpegDialog.cmbFrameRate.Text = "100"
                    Case Is = 83333
                        ExportMpegDialog.cmbFrameRate.Text = "120"
                    Case Else
                        ExportMpegDialog.cmbFrameRate.Text = "25"

                End Select

                ' The frame count goes to a dialog property rather than to a label as in the AVI
                ' path.
                ExportMpegDialog.TotalFrameCount = m_fileCount

                ExportMpegDialog.TopMost = True

                ExportMpegDialog.Location = New Point(Me.Location.X + ((Me.Width) / 2) - ((ExportMpegDialog.Width) / 2), Me.Location.Y + ((Me.Size.Height) / 2) - ((ExportMpegDialog.Height) / 2))
                ExportMpegDialog.Show()
            End If

        ElseIf btnMpegExport.Text = "Stop Export" Then

            ' Sets MPEGAbortExport and returns the button and label to idle.
            MPEGAbortExport = True
            btnMpegExport.Text = "MPEG Export"
            lblinfo.Text = ""

        End If

    End Sub

End Class
