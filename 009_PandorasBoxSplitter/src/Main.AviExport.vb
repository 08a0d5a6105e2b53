' Exports each output screen as an AVI video. The menu handler asks for a target folder, then acts
' according to the output mode. In the image-sequence mode it rebuilds and sorts the image
' batches, shows a frame-rate and format dialog centred over the form, and calls StartLogging.
' StartLogging points each screen's logger at its own AVI file and initialises it. It then passes
' every batch entry through ProcessBitmapBatchToVideo, checking the CancelExport flag under a lock
' before each frame, and finally stops and closes every logger.
Imports Mitov.VideoLab

Imports Mitov.VideoLab.FrameMovePixelsBy
Imports Mitov.VideoLab.FrameMovePixelsTo
Imports Mitov.VideoLab.FrameMovePixels
Imports Mitov.VideoLab.FrameFill

Imports Mitov.AudioLab
Imports Mitov.AudioLab.GainControl
Imports Mitov.AudioLab.GainControlDB
Imports Mitov.AudioLab.NoiseGate
Imports Mitov.AudioLab.VolumeDetector
Imports Mitov.AudioLab.Equalizer
Imports Mitov.AudioLab.NoiseSuppressorDS

Imports Mitov.AudioLab.PeakDetector
Imports Mitov.AudioLab.PeakDetectorDB

Imports Mitov.TimingLab.AudioPool
Imports Mitov.TimingLab.FrameClock
Imports Mitov.TimingLab.IntervalDecimatorOut


Imports Mitov.SignalLab.SineWaveGen
Imports Mitov.SignalLab.MultiEnvelopeGen
Imports Mitov.SignalLab.Subtract
Imports Mitov.SignalLab.SampleAndHold
Imports Mitov.SignalLab.Limiter
Imports Mitov.SignalLab.Pulse
Imports Mitov.TimingLab.TimerTrigger

Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging

Imports System.Threading
Imports System.Threading.Thread

Imports System.Windows.Forms

Imports Aurigma.GraphicsMill
Imports Aurigma.GraphicsMill.Transforms
Imports Aurigma.GraphicsMill.Codecs

Partial Public Class Main
    Inherits System.Windows.Forms.Form




    Private Sub ExportVideoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportVideoToolStripMenuItem.Click
        If OutputMode = OutputModes.FromImageSequence Then
            Label1.Text = "Exporting AVI Video..."
            Dim Dialog As New FolderBrowserDialog
            Try
                ' Any exception from setting the remembered folder is swallowed, so the dialog
                ' still opens at its default location.
                Dialog.SelectedPath = m_TrargetOutputFolderVideo
            Catch ex As Exception

            End Try


            If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                m_TrargetOutputFolderVideo = Dialog.SelectedPath

                HighPerformanceMode = False
                ' The batches are rebuilt and sorted before m_fileCount is used, so the count and
                ' the frame order match the current image path.
                FillBatches(ImageFilePath)
                SortBatches()
                m_fileIndex = 0
                ' When no images are found, no dialog is shown and nothing is exported.
                If m_fileCount > 0 Then
                    AviExportDialog.cmbFrameRate.Text = "25"
                    AviExportDialog.lblFrameCount.Text = CStr(m_fileCount)
                    AviExportDialog.TopMost = True
                    ' Centres the dialog over the form. For example, a form at X=100 with width
                    ' 800 and a dialog of width 300 gives 100 + 400 - 150 = 350.
                    AviExportDialog.Location = New System.Drawing.Point(CInt(Me.Location.X + Me.Width / 2 - AviExportDialog.Width / 2), CInt(Me.Location.Y + Me.Size.Height / 2 - AviExportDialog.Height / 2))
                    If AviExportDialog.ShowDialog = Windows.Forms.DialogResult.OK Then


                        FreezeUI()
                        PanelExport.Visible = True
                        CancelExport = False

                        ' StartLogging reads CancelExport under the same lock between frames, so
                        ' clearing it here discards any earlier cancel request.
                        SyncLock (Me)
                            CancelExport = False
                        End SyncLock
                        ' Runs the whole export on the UI thread and returns only when every frame
                        ' is written or the export is cancelled.
                        StartLogging(AviExportDialog.Framerate, AviExportDialog.Format)
                        UnFreezeUI()
                        PanelExport.Visible = False

                    End If
                End If
            Else
                ' Cancelling the folder dialog returns at once, so the video-source branch below
                ' is skipped as well.
                Exit Sub
            End If
        End If

        ' This path skips batch collection, so the frame count shown is whatever m_fileCount
        ' already holds.
        If OutputMode = OutputModes.FromVideoSource Then
            Dim Dialog As New FolderBrowserDialog
            If Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                m_TrargetOutputFolderVideo = Dialog.SelectedPath
                HighPerformanceMode = False


                m_fileIndex = 0
                AviExportDialog.cmbFrameRate.Text = "25"

                AviExportDialog.lblFrameCount.Text = CStr(m_fileCount)
                AviExportDialog.TopMost = True
                AviExportDialog.Location = New System.Drawing.Point(CInt(Me.Location.X + Me.Width / 2 - AviExportDialog.Width / 2), CInt(Me.Location.Y + Me.Size.Height / 2 - AviExportDialog.Height / 2))
                If AviExportDialog.ShowDialog = Windows.Forms.DialogResult.OK Then


                    FreezeUI()
                    PanelExport.Visible = True
                    CancelExport = False

                    SyncLock (Me)
                        CancelExport = False
                    End SyncLock
                    StartLoggingFromVideo(AviExportDialog.Framerate, AviExportDialog.Format)

                End If
            End If

        End If

    End Sub

    Public Sub StartLogging(ByVal framerate As Integer, ByVal format As String)

        ' With no output screens, nothing runs, not even the completion message.
        If ScreenCollection.Count >= 1 Then

            For Each OutScr As OutputScreen In ScreenCollection
                ' The file name comes from the screen's name, so each screen writes a separate
                ' file in the chosen folder.
                OutScr.DsVlogger.FileName = m_TrargetOutputFolderVideo & "/" & OutScr.Name & ".avi"

                Dim Siz As System.Drawing.Size = OutScr.Size

                OutScr.InitExport(Siz.Width, Siz.Height, framerate, format)
            Next

            ' The counter starts at 1 so the label reads "Processed 1 of N" after the first frame.
            m_fileIndex = 1
            For Each imageFile As String In Batchlist1

                SyncLock (Me)
                    If CancelExport = True Then
                        ' The jump still reaches the stop-and-close loop, so loggers are closed on
                        ' cancel too.
                        GoTo ExportEnd
                    End If
                End SyncLock

                ProcessBitmapBatchToVideo(imageFile)

                ' DoEvents lets a cancel click and the label redraw be handled between frames
                ' while this loop runs.
                Application.DoEvents()
                lblExpFrame.Text = "Processed " & m_fileIndex & " of " & m_fileCount
                m_fileIndex += 1

            Next
ExportEnd:

            ' Runs for both finished and cancelled exports, sending each screen's filter a stop
            ' command before closing its logger.
            For Each OutScr As OutputScreen In ScreenCollection
                OutScr.GenFilter.SendStopCommand()
                OutScr.DsVlogger.Close()
            Next


            ' The completion message appears only when ShowGui is set.
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("Video export completed!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
            Invalidate()
        End If
    End Sub

End Class
