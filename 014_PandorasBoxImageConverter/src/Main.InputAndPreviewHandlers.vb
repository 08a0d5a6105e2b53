' Drives the form's MPEG export sequence and its input handling: the text boxes, check boxes and
' menu items here record paths and options and trigger rescans or previews. Timer1 marks the end
' of each export. Its tick closes the writer, then either starts an alpha pass for the same file,
' chains on to the next subfolder, or shows the finish message and re-enables the form. The
' chained exports share cFile, cFramerate, cExportMode and the SubFolderList/SubFolderListIndex
' pair across ticks. Batch mode can launch extra copies of the executable that reuse the settings
' saved just before.
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Sellaza.Tools.Ui
Imports Sellaza.Tools
Imports System.Runtime.InteropServices


Partial Public Class Main
    Inherits System.Windows.Forms.Form


#Region "vars"

#End Region

    ''' <summary>
    ''' Stopping the timer first makes each finished export handled by exactly one tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        MPEGEnded = True
        exporting = False

        If MpegWriter IsNot Nothing Then MpegWriter.Close()
        ' A pending alpha pass writes to a sibling file, e.g. "C:\out\clip.mpg" becomes
        ' "C:\out\clip_alpha.mpg". Clearing cExportalpha lets the next tick take the normal finish
        ' path.
        If cExportalpha Then
            exportAlpha = True
            cExportalpha = False
            cFile = Path.GetDirectoryName(cFile) + "\" + Path.GetFileNameWithoutExtension(cFile) + "_alpha.mpg"
            StartMPEGLogging(cFile, cFramerate, False, cExportMode)
        Else
            ' Subfolder chaining happens only when the export was not aborted and subfolders are
            ' included. Once the index runs past the list, control falls through to the finish
            ' message.
            If Not MPEGAbortExport Then
                If cbxIncludeSubFolders.Checked Then
                    SubFolderListIndex += 1
                    If SubFolderListIndex < SubFolderList.Length Then
                        FillBatches(SubFolderList(SubFolderListIndex), True)
                        Dim pathParts As String() = SubFolderList(SubFolderListIndex).Split(Path.DirectorySeparatorChar, "\"c)
                        ' Drops the last four characters of the start name and appends the last
                        ' folder segment. For example, "D:\out\show.mpg" with subfolder
                        ' "D:\in\scene2" gives "D:\out\show_scene2.mpg".
                        cFile = If(SubFolderStartFileName.Length >= 4, SubFolderStartFileName.Substring(0, SubFolderStartFileName.Length - 4), SubFolderStartFileName) + "_" + pathParts(pathParts.Length - 1) + ".mpg"
                        ' Appends an underscore before the extension until the name is free:
                        ' show_scene2_.mpg, then show_scene2__.mpg.
                        While System.IO.File.Exists(cFile)
                            cFile = cFile.Substring(0, cFile.Length - 4) + "_.mpg"
                        End While
                        exportAlpha = False
                        StartMPEGLogging(cFile, cFramerate, SubFolderAlphaMode, cExportMode)
                        ' Returning here skips the finish message and input re-enabling, since
                        ' another export has just started.
                        Exit Sub
                    End If
                End If
            End If
            Sellaza.Tools.Ui.MsgBox.Show("MPEG export finished!")
            btnMpegExport.Text = "MPEG Export"
            lblinfo.Text = ""
            EnableInput("MPEG")

            ' Forces a full collection and waits for finalizers after the export has fully ended.
            GC.Collect()
            GC.WaitForPendingFinalizers()

        End If

    End Sub

    'This disables all the Input Objects on The Form based on the selected Conversion Mode
    Public Sub DisableInput(ByVal type As String)
        ' Only top-level controls in Me.Controls are visited; the named ones keep their state. The
        ' AVI and MPEG lists differ only in which export button is left alone. Any other type
        ' string changes nothing.
        If type = "AVI" Then
            For Each C As Control In Me.Controls
                Select Case C.Name
                    Case "GenericFilter1", "GenericFilter2", "GenericFilterAVI", "DsVideoLogger1", "DsVideoCompressor1", "ChangeFormat1", "Logger1", "btnToAVI", "Label8", "Timer1", "Timer2"
                    Case Else
                        C.Enabled = False
                End Select
            Next
        End If


        If type = "MPEG" Then
            For Each C As Control In Me.Controls
                Select Case C.Name
                    Case "GenericFilter1", "GenericFilter2", "GenericFilterAVI", "DsVideoLogger1", "DsVideoCompressor1", "ChangeFormat1", "Logger1", "btnMpegExport", "Label8", "Timer1", "Timer2"
                    Case Else
                        C.Enabled = False
                End Select
            Next
        End If
    End Sub
    'This enables all the Input Objects on The Form based on the selected Conversion Mode
    Public Sub EnableInput(ByVal type As String)
        ' Mirrors DisableInput with the same exclusion lists, so a matching Disable/Enable pair
        ' restores the same set of controls.
        If type = "AVI" Then
            For Each C As Control In Me.Controls
                Select Case C.Name
                    Case "GenericFilter1", "GenericFilter2", "GenericFilterAVI", "DsVideoLogger1", "DsVideoCompressor1", "ChangeFormat1", "Logger1", "btnToAVI", "Label8", "Timer1", "Timer2"
                    Case Else
                        C.Enabled = True
                End Select
            Next
        End If


        If type = "MPEG" Then
            For Each C As Control In Me.Controls
                Select Case C.Name
                    Case "GenericFilter1", "GenericFilter2", "GenericFilterAVI", "DsVideoLogger1", "DsVideoCompressor1", "ChangeFormat1", "Logger1", "btnMpegExport", "Label8", "Timer1", "Timer2"
                    Case Else
                        C.Enabled = True
                End Select
            Next
        End If
    End Sub

    'This determines whether the inputnumber is even
    Public Function IsEven(ByVal Number As Integer) As Boolean
        ' VB's Mod keeps the sign, so -3 Mod 2 is -1, not 0. Negative odd numbers still return
        ' False.
        If Number Mod 2 = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub txtInputFolder_TextChanged(sender As Object, e As System.EventArgs) Handles txtInputFolder.TextChanged

    End Sub

    ''' <summary>
    ''' Enter and leaving the box both record lastsourceFolder before rescanning, so the remembered
    ''' folder always matches the last scan.
    ''' </summary>
    Private Sub txtInputFolder_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtInputFolder.KeyUp
        If e.KeyCode = Keys.Enter Then
            lastsourceFolder = txtInputFolder.Text
            RefreshInputFolder()
        End If
    End Sub

    Private Sub txtInputFolder_Leave(sender As Object, e As System.EventArgs) Handles txtInputFolder.Leave
        lastsourceFolder = txtInputFolder.Text
        RefreshInputFolder()
    End Sub

    ''' <summary>
    ''' The output folder is recorded on every keystroke, with no rescan.
    ''' </summary>
    Private Sub txtOutputFolder_TextChanged(sender As Object, e As System.EventArgs) Handles txtOutputFolder.TextChanged
        lasttargetFolder = txtOutputFolder.Text
    End Sub

    ''' <summary>
    ''' Toggling subfolder inclusion changes which files are found, so the folder is rescanned.
    ''' </summary>
    Private Sub cbxIncludeSubFolders_Click(sender As Object, e As System.EventArgs) Handles cbxIncludeSubFolders.Click
        RefreshInputFolder()
    End Sub

    Private Sub txtFile_TextChanged(sender As Object, e As System.EventArgs) Handles txtFile.TextChanged

    End Sub

    ''' <summary>
    ''' Only Enter reloads the image; typing alone just edits the path.
    ''' </summary>
    Private Sub txtFile_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtFile.KeyUp
        If e.KeyCode = Keys.Enter Then
            lastfilefolder = txtFile.Text
            RefreshInputImage()
        End If
    End Sub
    ''' <summary>
    ''' The panel is sized to the image so it shows at 1:1. The reused dialog shrinks only if it is
    ''' larger than the image in either dimension, and is shown non-modally. Nothing happens without
    ''' an input image.
    ''' </summary>
    Private Sub Preview11ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles Preview11ToolStripMenuItem.Click
        If Me.m_inputImg Is Nothing Then
        Else
            _previewDialog.Text = "Original 1:1 Preview"
            _previewDialog.Panel1.BackgroundImage = m_inputImg
            _previewDialog.Panel1.Size = m_inputImg.Size
            If _previewDialog.Size.Width > m_inputImg.Size.Width Or _previewDialog.Size.Height > m_inputImg.Size.Height Then
                _previewDialog.Size = m_inputImg.Size
            End If
            _previewDialog.Show()
        End If
    End Sub
    ''' <summary>
    ''' Same 1:1 logic as the input preview, applied to the output image and its own dialog.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        If m_outputImg Is Nothing Then
        Else
            dlgout.Text = "Output 1:1 Preview"
            dlgout.Panel1.BackgroundImage = m_outputImg
            dlgout.Panel1.Size = m_outputImg.Size
            If dlgout.Size.Width > m_outputImg.Size.Width Or dlgout.Size.Height > m_outputImg.Size.Height Then
                dlgout.Size = m_outputImg.Size
            End If
            dlgout.Show()
        End If
    End Sub

    ''' <summary>
    ''' Changing the thread count sets BatchCount and rescans, so the input files are split again.
    ''' </summary>
    Private Sub NumThreads_ValueChanged(sender As Object, e As System.EventArgs) Handles NumThreads.ValueChanged
        BatchCount = CInt(NumThreads.Value)
        RefreshInputFolder()
    End Sub

    Private Sub cbxOverwriteFilesOnBatch_Click(sender As Object, e As System.EventArgs) Handles cbxOverwriteFilesOnBatch.Click
        ' The flag is written under m_sync so code taking the same lock sees a consistent value.
        SyncLock m_sync
            t_OverwriteFilesOnBatch = Me.cbxOverwriteFilesOnBatch.Checked
        End SyncLock
    End Sub

    Private Sub btnUltraBatch_Click(sender As Object, e As System.EventArgs) Handles btnUltraBatch.Click
        ' Settings are saved first so the launched instances, started with
        ' STARTBATCHWITHLASTSETTINGS, can pick them up.
        LoadSaveSettings.SaveSettings()
        Dim dlg As New BatchConfigDialog
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' The loop runs numCount - 1 times; with this instance's own StartBatch that makes
            ' numCount batches in total. For example, numCount 4 gives cInstanceCount 2, so 3
            ' launches plus this one. A count of 1 gives -1, so nothing is launched.
            Dim cInstanceCount As Integer = CInt(dlg.numCount.Value - 2)
            For C As Integer = 0 To cInstanceCount
                Dim instance As New Process
                instance.StartInfo.FileName = Path.Combine(System.Windows.Forms.Application.StartupPath, "PandorasBoxImageConverter.exe")
                instance.StartInfo.Arguments = "STARTBATCHWITHLASTSETTINGS"
                instance.Start()
            Next
            StartBatch()
        End If
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block runs the base Dispose even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
