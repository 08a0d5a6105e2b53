' Runs one batch across several copies of the application. The dialog saves the settings, starts
' the requested number of processes of the same executable with a batch argument, and polls them
' on a timer until all have exited. It then removes leftover .tmp files from the output folder.
' The start button's caption is the only running flag, so the click, cancel, close and tick
' handlers all branch on that text or reset it. The form fields read from shared settings on Main
' and write straight back to them.
Imports Sellaza.Tools.Ui

Public Class MultiBatchInstanceDialog
    ''' <summary>
    ''' Holds the processes launched by the current batch. It is emptied whenever a batch starts or
    ''' stops, so it only ever holds one batch's instances.
    ''' </summary>
    Dim processList As New List(Of Process)

    Private Sub MultiBatchInstanceStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        numInstances.Value = Main.MultiBatchInstanceCount
        cbxOverwriteFilesOnBatch.Checked = Main.OverwriteFilesOnBatch
        txtOutput.Text = Main.TargetOutputFolder
        txtSource.Text = Main.SourceImgSeqFolder
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        ' The caption is switched right after starting or stopping because no other state records
        ' whether a batch is running.
        If btnStart.Text = "Start Batch" Then
            StartBatch()
            btnStart.Text = "Stop Batch"
        ElseIf btnStart.Text = "Stop Batch" Then
            StopBatch()
            btnStart.Text = "Start Batch"
        End If
    End Sub

    Private Sub StartBatch()
        'Save the project, then start the requested number of instances
        Main.SaveSettings()
        ' Processes left from an earlier run are killed and released first. Each call has its own
        ' Try, so a process that already exited or fails to dispose does not stop the rest.
        If processList.Count > 0 Then
            For Each P In processList
                Try
                    P.Kill()
                Catch ex As Exception
                End Try
                Try
                    P.Dispose()
                Catch ex As Exception
                End Try
            Next
            processList.Clear()
        End If
        ' When the output folder is missing, no instance is started but the timer still runs. Its
        ' first tick then finds no live process and reports the batch done.
        If IO.Directory.Exists(txtOutput.Text) = True Then
            ' The spinner value is a Decimal, so it is converted first; a value of 3 starts three
            ' instances.
            For i = 1 To Convert.ToInt32(numInstances.Value)
                Dim newProcess As New Process
                newProcess.StartInfo.FileName = IO.Path.Combine(Application.StartupPath, "PandorasBoxSplitter.exe")
                newProcess.StartInfo.Arguments = "STARTBATCH_WITH_LASTPROJECT_AND_CONTENT"
                newProcess.Start()
                processList.Add(newProcess)
            Next
        End If
        tCheckProcesses.Start()
    End Sub

    Private Sub StopBatch()
        tCheckProcesses.Stop()
        For Each P In processList
            ' Only processes still alive are killed; errors while disposing them are ignored.
            If P.HasExited = False Then
                P.Kill()
            End If
            Try
                P.Dispose()
            Catch ex As Exception
            End Try
        Next
        processList.Clear()
        ' Removes .tmp files that the killed instances may have left behind.
        DeleteTMPFiles()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If btnStart.Text = "Stop Batch" Then
            ' Asks before aborting a running batch. Choosing No returns early, so the dialog stays
            ' open and the batch keeps running.
            Dim rslt As DialogResult = MsgBox.Show("Do you really want to abort the current batch?", "Abort Batching", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If rslt = Windows.Forms.DialogResult.Yes Then
                Try
                    StopBatch()
                Catch ex As Exception
                End Try
            Else
                Exit Sub
            End If
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cbxOverwriteFilesOnBatch_CheckedChanged(sender As Object, e As EventArgs) Handles cbxOverwriteFilesOnBatch.CheckedChanged
        Main.OverwriteFilesOnBatch = cbxOverwriteFilesOnBatch.Checked
    End Sub

    Private Sub numinstances_ValueChanged(sender As Object, e As EventArgs) Handles numInstances.ValueChanged
        Main.MultiBatchInstanceCount = Convert.ToInt32(numInstances.Value)
    End Sub

    Private Sub btnOutputFolder_Click(sender As Object, e As EventArgs) Handles btnOutputFolder.Click
        Dim fb As New FolderBrowserDialog
        ' Assigning the stored path is wrapped in Try so that a path the browser rejects leaves it
        ' at its default folder.
        Try
            fb.SelectedPath = Main.TargetOutputFolder
        Catch ex As Exception
        End Try
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            Main.TargetOutputFolder = fb.SelectedPath
            txtOutput.Text = Main.TargetOutputFolder
        End If
    End Sub

    Private Sub btnSourceFolder_Click(sender As Object, e As EventArgs) Handles btnSourceFolder.Click
        Dim fb As New FolderBrowserDialog
        Try
            fb.SelectedPath = Main.SourceImgSeqFolder
        Catch ex As Exception
        End Try
        If fb.ShowDialog = Windows.Forms.DialogResult.OK Then
            Main.SourceImgSeqFolder = fb.SelectedPath
            txtSource.Text = Main.SourceImgSeqFolder
        End If
    End Sub

    Private Sub tCheckProcesses_Tick(sender As Object, e As EventArgs) Handles tCheckProcesses.Tick
        ' The timer is paused during the check and restarted only while some process is still
        ' alive. Ticks therefore never overlap, and polling ends once every instance has exited.
        tCheckProcesses.Stop()
        Dim isRunning As Boolean = False
        For Each P In processList
            If P.HasExited = False Then
                isRunning = True
                Exit For
            End If
        Next
        If isRunning = False Then
            DeleteTMPFiles()
            MsgBox.Show("Batch is Done!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            btnStart.Text = "Start Batch"
        Else
            tCheckProcesses.Start()
        End If
    End Sub

    ''' <summary>
    ''' Collects every file directly in the output folder whose extension is ".tmp", then deletes
    ''' them. A failed delete, such as on a locked file, is skipped so the other files are still
    ''' removed.
    ''' </summary>
    Private Sub DeleteTMPFiles()
        If Not IO.Directory.Exists(Main.TargetOutputFolder) Then
            Exit Sub
        End If
        Dim deleteList As New List(Of String)
        Dim dir As New IO.DirectoryInfo(Main.TargetOutputFolder)
        For Each F In dir.GetFiles()
            If F.Extension = ".tmp" Then
                deleteList.Add(F.FullName)
            End If
        Next
        For Each FS In deleteList
            Try
                IO.File.Delete(FS)
            Catch ex As Exception
            End Try
        Next
        deleteList.Clear()
    End Sub

    Private Sub MultiBatchInstanceStart_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If btnStart.Text = "Stop Batch" Then
            ' Closing the form by any route while a batch runs asks the same question as Cancel.
            ' Answering No sets e.Cancel, which keeps the form open.
            Dim rslt As DialogResult = MsgBox.Show("Do you really want to abort the current batch?", "Abort Batching", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If rslt = Windows.Forms.DialogResult.Yes Then
                Try
                    StopBatch()
                Catch ex As Exception
                End Try
            Else
                e.Cancel = True
            End If
        End If
    End Sub
End Class
