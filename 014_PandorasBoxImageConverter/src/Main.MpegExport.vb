' Encodes the images listed in Batchlist1 into one video file through a chain of filters. Each
' image is loaded and processed, pushed into GenericFilter1 and compressed by DsVideoCompressor1;
' the compressed blocks arrive in GenericFilter2_ProcessData, which appends them to MpegWriter.
' StartMPEGLogging sets the alpha layout flags from the chosen mode, opens the file and starts the
' source at a frame size taken from the first processed image. It then walks the list forward,
' backward or forward-then-backward. Frames are dropped by odd/even filtering or when their size
' differs from that first size, and MpegTotalFrames, guarded by m_sync, is lowered for each drop.
Imports System.IO
Imports System.IO.IsolatedStorage

Imports Microsoft.Win32

Partial Public Class Main
    Inherits Form

    ''' <summary>
    ''' Runs the whole export synchronously on the calling thread. AlphaMode picks which processed
    ''' bitmap is sent and at what size. mode is "FFW" (first to last), "RW" (last to first) or "PP"
    ''' (first to last, then last to first); any other mode sends no frames but still starts and
    ''' stops the source.
    ''' </summary>
    Sub StartMPEGLogging(ByVal outputfilename As String, ByVal framerate As Integer, ByVal AlphaMode As String, ByVal mode As String)

        'Selected Mode
        cAlphaMode = AlphaMode

        ' Only "TopBottom", "LeftRight" and their "Full" variants send m_outputAlphaCompImg.
        ' "Split" and "None" both send m_outputImg and differ only in cExportalpha. The "Full"
        ' variants set splitAlphaDoubleRes, which doubles the expected frame height for TopBottom
        ' or the expected width for LeftRight.
        Select Case AlphaMode
            Case "Split"
                cExportalpha = True
                splitAlphaTopBottom = False
                splitAlphaLeftRight = False
                splitAlphaDoubleRes = False
            Case "TopBottom"
                cExportalpha = False
                splitAlphaTopBottom = True
                splitAlphaLeftRight = False
                splitAlphaDoubleRes = False
            Case "LeftRight"
                cExportalpha = False
                splitAlphaTopBottom = False
                splitAlphaLeftRight = True
                splitAlphaDoubleRes = False
            Case "TopBottomFull"
                cExportalpha = False
                splitAlphaTopBottom = True
                splitAlphaLeftRight = False
                splitAlphaDoubleRes = True
            Case "LeftRightFull"
                cExportalpha = False
                splitAlphaTopBottom = False
                splitAlphaLeftRight = True
                splitAlphaDoubleRes = True
            Case "None"

                cExportalpha = False
                splitAlphaTopBottom = False
                splitAlphaLeftRight = False
                splitAlphaDoubleRes = False
            ' An unrecognised AlphaMode leaves all four flags at whatever values they already
            ' hold.
            Case Else

        End Select

        ' cFile keeps the name as it was passed, before any extension change made below for large
        ' frames.
        cExportMode = mode
        cFile = outputfilename
        cFramerate = framerate

        ' These fields are shared with GenericFilter2_ProcessData and with the loops below, so
        ' they are reset for each export. MpegFrameWriteCounter starts at 1 and rises once per
        ' block written.
        MpegFrameWriteCounter = 1
        MpegLastFrameWritten = False
        MPEGAbortExport = False

        FrameIndex = 0
        btnMpegExport.Text = "Stop Export"
        ExportMpegDialog.Hide()
        DisableInput("MPEG")
        exporting = True
        exporttype = "MPEG"

        MPEGOutFrameIndex = 1
        MPEGEnded = False

        ' The first list entry is loaded and processed once before the encoder starts, only to
        ' learn the output size. Batchlist1 is addressed from 1 to Count, and the FFW and PP loops
        ' load this entry again as a normal frame.
        LoadFirstImage(Batchlist1.Item(MPEGOutFrameIndex), False)

        ProcessBitmap(False)

        Dim localOutputwidth As Integer, localOutputheight As Integer

        ' These dimensions become the fixed frame size for the whole export. Every later frame
        ' must match them, or twice one of them in the Full modes, to be sent.
        localOutputwidth = m_outputImg.Width
        localOutputheight = m_outputImg.Height
        ' The test uses the single-image size, before any doubling. Example: a 2560x1440 output
        ' turns clip.mpg into clip.mxl in the same folder, while a 1920x1080 TopBottomFull export
        ' keeps its name even though its encoded frames are 1920x2160.
        If (localOutputwidth > 1920) Or (localOutputheight > 1080) Then
            'Reverting to Matrox codec (in case of very large resolutions)
            outputfilename = Path.GetDirectoryName(outputfilename) + "\" + Path.GetFileNameWithoutExtension(outputfilename) + ".mxl"

        End If

        ' The chain is rebuilt before any data flows. The compressor input is detached from its
        ' previous source and attached to GenericFilter1, and GenericFilter2 is attached to the
        ' compressor output once the file has been opened.
        DsVideoCompressor1.InputPin.Disconnect()
        DsVideoCompressor1.InputPin.Connect(GenericFilter1.OutputPin)

        Dim ex As Exception

        ' FileMode.Create replaces an existing file of the same name.
        Try
            ' If the file cannot be created, the error is shown, no frame is sent and
            ' GenericFilter2_ProcessData writes nothing.
            MpegWriter = New FileStream(outputfilename, FileMode.Create, FileAccess.Write)
        Catch ex
            ' Setting MPEGAbortExport makes whichever loop runs below stop at its first iteration,
            ' but the source is still started and stopped.
            MpegWriter = Nothing
            MPEGAbortExport = True
            MessageBox.Show(ex.Message)
        End Try


        GenericFilter2.InputPin.Connect(DsVideoCompressor1.OutputPin)


        ' The start command announces the frame size to the chain. Example: a 1280x720 output
        ' gives 1280x720 for "None" or "TopBottom", 1280x1440 for "TopBottomFull" and 2560x720 for
        ' "LeftRightFull". The mode table above never sets splitAlphaDoubleRes without one of the
        ' split flags, so one start command is always sent.
        If splitAlphaDoubleRes = False Then
            GenericFilter1.SendStartCommand(localOutputwidth, localOutputheight, framerate)
        Else
            If splitAlphaTopBottom = True Then
                GenericFilter1.SendStartCommand(localOutputwidth, 2 * localOutputheight, framerate)
            End If

            If splitAlphaLeftRight = True Then
                GenericFilter1.SendStartCommand(2 * localOutputwidth, localOutputheight, framerate)
            End If

        End If

        ' Each branch sets MpegTotalFrames to the number of frames it could send, then lowers it
        ' by one for each frame it drops. At the end it equals the frames handed to GenericFilter1
        ' plus any entries that produced no image. Example: 10 files in FFW with odd-only checked
        ' skip entries 2, 4, 6, 8 and 10, leaving 5.
        Select Case mode
            Case "FFW"
                ' m_sync is held for every change of MpegTotalFrames, so any code holding the same
                ' lock reads a consistent value.
                SyncLock m_sync
                    MpegTotalFrames = Batchlist1.Count
                End SyncLock


                For i As Integer = 1 To Batchlist1.Count

                    ' The abort flag is checked before each entry. Application.DoEvents runs at
                    ' the end of every iteration, so input handled there takes effect on the next
                    ' entry.
                    If MPEGAbortExport Then
                        MPEGEnded = True
                        Exit For
                    End If

                    'Check for oddframes only
                    If cbxOddFramesOnly.Checked AndAlso IsEven(i) Then
                        ' Parity is taken from the list position i, so odd-only keeps entries 1,
                        ' 3, 5 and so on. A skipped entry raises AviOutFrameIndex, not
                        ' MPEGOutFrameIndex, is not loaded or deleted, and leaves the progress
                        ' label unchanged.
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock

                        Continue For

                        'Check for even frames only

                    ElseIf cbxEvenFramesOnly.Checked AndAlso Not IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock
                        Continue For

                    End If

                    'Load next image out of the list
                    LoadFirstImage(Batchlist1.Item(i), False)
                    ' Released to reduce memory usage
                    GC.Collect()
                    ' After the forced collection, waiting for finalizers lets objects dropped by
                    ' the previous load finish releasing their resources before the next frame is
                    ' processed; this cost is paid once per frame.
                    GC.WaitForPendingFinalizers()

                    ProcessBitmap(False)

                    ' With no split layout the plain processed image is sent. A frame whose size
                    ' differs from the start size is dropped and counted out. A Nothing image is
                    ' neither sent nor counted out.
                    If Not splitAlphaLeftRight And Not splitAlphaTopBottom Then
                        If m_outputImg IsNot Nothing Then

                            If Not (m_outputImg.Width = localOutputwidth And m_outputImg.Height = localOutputheight) Then
                                SyncLock m_sync
                                    MpegTotalFrames -= 1
                                End SyncLock
                            Else
                                ' Vbuffer is reused for every frame: it is filled from the bitmap
                                ' and handed to GenericFilter1 straight away.
                                Vbuffer.FromBitmap(m_outputImg)
                                GenericFilter1.SendData(Vbuffer)
                            End If
                        End If

                    Else
                        ' Split layouts send the composited image. In the Full variants the
                        ' expected size is doubled along the split axis, matching the size given
                        ' to the start command.
                        If m_outputAlphaCompImg IsNot Nothing Then

                            If splitAlphaDoubleRes = False Then
                                If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                    SyncLock m_sync
                                        MpegTotalFrames -= 1
                                    End SyncLock
                                Else
                                    Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                    GenericFilter1.SendData(Vbuffer)
                                End If
                            Else
                                If splitAlphaTopBottom = True Then
                                    If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = 2 * localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If

                                If splitAlphaLeftRight = True Then
                                    If Not (m_outputAlphaCompImg.Width = 2 * localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If
                            End If
                        End If

                    End If

                    ' Source files are deleted after their frame has been handled, including one
                    ' dropped for size. When MpegLoggingWithAlpha is true, deletion happens only
                    ' if the AlphaMode argument is the string "False". Otherwise every entry that
                    ' gets this far is deleted. Delete failures are swallowed and the export
                    ' continues.
                    If cbxDeleteInputImages.Checked Then
                        If MpegLoggingWithAlpha = True Then
                            If AlphaMode = "False" Then
                                Try
                                    File.Delete(Batchlist1.Item(i))
                                Catch ex
                                End Try
                            End If
                        Else
                            Try
                                File.Delete(Batchlist1.Item(i))
                            Catch ex
                            End Try
                        End If
                    End If
                    ' The label shows MPEGOutFrameIndex, which counts only entries that reach this
                    ' point. With odd-only on 10 files it ends at 5 / 10.
                    If cbxIncludeSubFolders.Checked Then

                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count & " Folder: " & (SubFolderListIndex + 1) & " / " & SubFolderList.Length


                    Else
                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count


                    End If
                    ' Pumps the message queue so the label repaints and the form stays responsive
                    ' while the loop runs on the calling thread.
                    Application.DoEvents()

                    MPEGOutFrameIndex += 1

                Next

            ' Same per-entry steps as FFW, walking from the last entry to the first. Odd/even
            ' filtering still uses the list position, so odd-only on 10 files sends entries 9, 7,
            ' 5, 3 and 1.
            Case "RW"
                SyncLock m_sync
                    MpegTotalFrames = Batchlist1.Count
                End SyncLock

                For i As Integer = Batchlist1.Count To 1 Step -1

                    If MPEGAbortExport Then
                        MPEGEnded = True
                        Exit For
                    End If

                    'Check for odd frames only
                    If cbxOddFramesOnly.Checked AndAlso IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock

                        Continue For

                        'Check for even frames only

                    ElseIf cbxEvenFramesOnly.Checked AndAlso Not IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock
                        Continue For

                    End If

                    LoadFirstImage(Batchlist1.Item(i), False)

                    ' Released to reduce memory usage
                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                    ProcessBitmap(False)

                    If Not splitAlphaLeftRight And Not splitAlphaTopBottom Then

                        If m_outputImg IsNot Nothing Then

                            If Not (m_outputImg.Width = localOutputwidth And m_outputImg.Height = localOutputheight) Then
                                SyncLock m_sync
                                    MpegTotalFrames -= 1
                                End SyncLock
                            Else
                                Vbuffer.FromBitmap(m_outputImg)
                                GenericFilter1.SendData(Vbuffer)
                            End If
                        End If
                    Else
                        If m_outputAlphaCompImg IsNot Nothing Then

                            If splitAlphaDoubleRes = False Then
                                If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                    SyncLock m_sync
                                        MpegTotalFrames -= 1
                                    End SyncLock
                                Else
                                    Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                    GenericFilter1.SendData(Vbuffer)
                                End If
                            Else
                                If splitAlphaTopBottom = True Then
                                    If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = 2 * localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If

                                If splitAlphaLeftRight = True Then
                                    If Not (m_outputAlphaCompImg.Width = 2 * localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If

                            End If
                        End If
                    End If

                    If cbxDeleteInputImages.Checked Then
                        If MpegLoggingWithAlpha = True Then
                            If AlphaMode = "False" Then
                                Try
                                    File.Delete(Batchlist1.Item(i))
                                Catch ex
                                End Try
                            End If
                        Else
                            Try
                                File.Delete(Batchlist1.Item(i))
                            Catch ex
                            End Try
                        End If
                    End If
                    If cbxIncludeSubFolders.Checked Then

                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count & " Folder: " & (SubFolderListIndex + 1) & " / " & SubFolderList.Length


                    Else
                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count


                    End If
                    Application.DoEvents()
                    MPEGOutFrameIndex += 1
                Next
            ' Ping-pong mode runs a forward pass followed by a reverse pass, so each entry can be
            ' sent twice and the total starts at twice the count. Example: 10 files give 20; with
            ' odd-only each pass skips 5, leaving 10. Source files are deleted only in the reverse
            ' pass, so a file is removed only after both passes have used it.
            Case "PP"

                SyncLock m_sync
                    MpegTotalFrames = (2 * Batchlist1.Count)
                End SyncLock


                For i As Integer = 1 To Batchlist1.Count

                    If MPEGAbortExport Then
                        MPEGEnded = True
                        Exit For
                    End If

                    'Check for odd frames only
                    If cbxOddFramesOnly.Checked AndAlso IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock

                        Continue For

                        'Check for even frames only

                    ElseIf cbxEvenFramesOnly.Checked AndAlso Not IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock
                        Continue For

                    End If

                    LoadFirstImage(Batchlist1.Item(i), False)

                    ' Released to reduce memory usage
                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                    ProcessBitmap(False)

                    If Not splitAlphaLeftRight And Not splitAlphaTopBottom Then

                        If m_outputImg IsNot Nothing Then

                            If Not (m_outputImg.Width = localOutputwidth And m_outputImg.Height = localOutputheight) Then
                                SyncLock m_sync
                                    MpegTotalFrames -= 1
                                End SyncLock

                            Else
                                Vbuffer.FromBitmap(m_outputImg)
                                GenericFilter1.SendData(Vbuffer)
                            End If
                        End If

                    Else
                        If m_outputAlphaCompImg IsNot Nothing Then

                            If splitAlphaDoubleRes = False Then
                                If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                    SyncLock m_sync
                                        MpegTotalFrames -= 1
                                    End SyncLock
                                Else
                                    Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                    GenericFilter1.SendData(Vbuffer)
                                End If
                            Else
                                If splitAlphaTopBottom = True Then
                                    If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = 2 * localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If

                                If splitAlphaLeftRight = True Then
                                    If Not (m_outputAlphaCompImg.Width = 2 * localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock

                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' MPEGOutFrameIndex is not reset between the passes, so on 10 files the label
                    ' climbs to 20 / 10 by the end of the reverse pass.
                    If cbxIncludeSubFolders.Checked Then

                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count & " Folder: " & (SubFolderListIndex + 1) & " / " & SubFolderList.Length


                    Else
                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count


                    End If
                    Application.DoEvents()
                    MPEGOutFrameIndex += 1
                Next

                ' The reverse pass starts with the entry the forward pass ended on, so unless
                ' filtering skips it, entry Count is sent twice in a row.
                For i As Integer = Batchlist1.Count To 1 Step -1

                    ' An abort during the forward pass leaves MPEGAbortExport set, so the reverse
                    ' pass exits on its first iteration.
                    If MPEGAbortExport Then
                        MPEGEnded = True
                        Exit For
                    End If

                    'Check for odd frames only
                    If cbxOddFramesOnly.Checked AndAlso IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock

                        Continue For

                        'Check for even frames only

                    ElseIf cbxEvenFramesOnly.Checked AndAlso Not IsEven(i) Then
                        AviOutFrameIndex += 1
                        SyncLock m_sync
                            MpegTotalFrames -= 1
                        End SyncLock
                        Continue For

                    End If

                    LoadFirstImage(Batchlist1.Item(i), False)
                    ' Released to reduce memory usage
                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                    ProcessBitmap(False)

                    If Not splitAlphaLeftRight And Not splitAlphaTopBottom Then
                        If m_outputImg IsNot Nothing Then

                            If Not (m_outputImg.Width = localOutputwidth And m_outputImg.Height = localOutputheight) Then
                                SyncLock m_sync
                                    MpegTotalFrames -= 1
                                End SyncLock
                            Else
                                Vbuffer.FromBitmap(m_outputImg)
                                GenericFilter1.SendData(Vbuffer)
                            End If
                        End If

                    Else
                        If m_outputAlphaCompImg IsNot Nothing Then

                            If splitAlphaDoubleRes = False Then
                                If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                    SyncLock m_sync
                                        MpegTotalFrames -= 1
                                    End SyncLock
                                Else
                                    Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                    GenericFilter1.SendData(Vbuffer)
                                End If
                            Else
                                If splitAlphaTopBottom = True Then
                                    If Not (m_outputAlphaCompImg.Width = localOutputwidth And m_outputAlphaCompImg.Height = 2 * localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If

                                If splitAlphaLeftRight = True Then
                                    If Not (m_outputAlphaCompImg.Width = 2 * localOutputwidth And m_outputAlphaCompImg.Height = localOutputheight) Then
                                        SyncLock m_sync
                                            MpegTotalFrames -= 1
                                        End SyncLock
                                    Else
                                        Vbuffer.FromBitmap(m_outputAlphaCompImg)
                                        GenericFilter1.SendData(Vbuffer)
                                    End If
                                End If
                            End If
                        End If

                    End If

                    If cbxDeleteInputImages.Checked Then
                        If MpegLoggingWithAlpha = True Then
                            If AlphaMode = "False" Then
                                Try
                                    File.Delete(Batchlist1.Item(i))
                                Catch ex
                                End Try
                            End If
                        Else
                            Try
                                File.Delete(Batchlist1.Item(i))
                            Catch ex
                            End Try
                        End If
                    End If
                    If cbxIncludeSubFolders.Checked Then

                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count & " Folder: " & (SubFolderListIndex + 1) & " / " & SubFolderList.Length


                    Else
                        lblinfo.Text = "Processed File: " & (MPEGOutFrameIndex) & " / " & Batchlist1.Count


                    End If
                    Application.DoEvents()
                    MPEGOutFrameIndex += 1
                Next
            Case Else

        End Select

        ' The stop command is sent only after the loop has pushed its last frame. After an abort
        ' it ends the stream at the last frame sent, and Timer1 is then started with a 2000 ms
        ' interval.
        GenericFilter1.SendStopCommand()

        Timer1.Interval = 2000
        Timer1.Start()

        ' The split flags are cleared so the next call starts with them false. cAlphaMode,
        ' cExportalpha, cExportMode and MpegWriter keep the values from this export.
        exporting = False
        MPEGEnded = True
        exportAlpha = False
        splitAlphaTopBottom = False
        splitAlphaLeftRight = False
        splitAlphaDoubleRes = False

    End Sub
    ''' <summary>
    ''' Receives each compressed block from the compressor and appends its bytes to the file in
    ''' arrival order. The buffer is copied to an array before the null check, so after a failed
    ''' open each block is copied and then discarded. MpegFrameWriteCounter counts written blocks
    ''' from a start of 1, so after N blocks it holds N+1.
    ''' </summary>
    Private Sub GenericFilter2_ProcessData(ByVal Sender As Object, ByVal Args As Mitov.SignalLab.ProcessBlockNotifyArgs) Handles GenericFilter2.ProcessData


        Dim cBuffer As Byte() = Args.InBuffer.ToArray()

        If MpegWriter Is Nothing Then Exit Sub
        MpegWriter.Write(cBuffer, 0, cBuffer.Length)


        MpegFrameWriteCounter += 1
    End Sub


End Class
