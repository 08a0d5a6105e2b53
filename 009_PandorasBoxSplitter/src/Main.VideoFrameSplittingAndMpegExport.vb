' Cuts one large source frame into per-screen image files and turns each screen's image sequence
' into an encoded video file, one screen after another. ProcessBitmapBatchFromVideoToImageSeq
' copies each OutputScreen's rectangle out of SourceImg, wrapping at the source edges, optionally
' rescales it and writes it in the selected format under a folder named after the screen.
' StartMPEGLogging decodes every file listed in BatchToMpeg and pushes it through GenericFilter1,
' DsVideoCompressor1 and GenericFilter2, whose ProcessData handler appends the encoded bytes to
' MpegWriter. Timer1_Tick closes that file two seconds later and, unless aborted, starts the next
' screen's export. The m_sync lock guards the settings read by the splitter, and the discbusy flag
' spaces out its disk writes.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Aurigma
Imports System.Drawing.Imaging.ImageFormat
Imports System.Drawing.Bitmap
Imports System.Security.Permissions

Imports Mitov.VideoLab
Imports Mitov.AudioLab
Imports Mitov.SignalLab
Imports Mitov.TimingLab

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one image per output screen for the current SourceImg, named by ImageCounter, and
    ''' returns True only when every screen was saved. It returns False early when the source is too
    ''' large on an XP system or when any save throws.
    ''' </summary>
    Public Function ProcessBitmapBatchFromVideoToImageSeq() As Boolean
        ' The chain of tests pads the counter to six digits: each smaller range overwrites the
        ' result of the previous test, so 42 ends as "000042" and 12345 as "012345". Values from
        ' 100000 up are used unpadded, so 1234567 gives a seven-digit name.
        If ImageCounter >= 100000 Then
            ImageCounterString = ImageCounter
        End If
        If ImageCounter < 100000 Then
            ImageCounterString = "0" & ImageCounter
        End If
        If ImageCounter < 10000 Then
            ImageCounterString = "00" & ImageCounter
        End If
        If ImageCounter < 1000 Then
            ImageCounterString = "000" & ImageCounter
        End If
        If ImageCounter < 1000 Then
            ImageCounterString = "000" & ImageCounter
        End If
        If ImageCounter < 100 Then
            ImageCounterString = "0000" & ImageCounter
        End If
        If ImageCounter < 10 Then
            ImageCounterString = "00000" & ImageCounter
        End If

        Dim t_video_format As String
        Dim OSisXP As Boolean
        ' Format and OS flag are copied once under the lock, so every screen in this pass uses the
        ' same settings even if they change while the loop runs.
        SyncLock m_sync
            t_video_format = t_cmbFormatText
            OSisXP = t_OSisXP
        End SyncLock

        ' Forcing a collection before allocating a full-size FastBitmap and one bitmap per screen
        ' frees memory held by earlier, undisposed frames.
        GC.Collect()
        GC.WaitForPendingFinalizers()


        ' Both dimensions must exceed 8192 for this branch. The source is then dropped and
        ' discbusy released, so later calls are not left waiting on it.
        If OSisXP = True And SourceImg.Width > 8192 And SourceImg.Height > 8192 Then
            SourceImg = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            discbusy = False
            Return False
        End If
        Dim MonitorWidth As Integer = SourceImg.Width
        Dim MonitorHeight As Integer = SourceImg.Height


        ' The source stays locked for the whole screen loop and is unlocked only after the loop or
        ' in the Catch block, so each exit path must unlock it.
        Dim origin_fastbmp As New BitmapProcessing.FastBitmap(SourceImg)
        origin_fastbmp.LockImage()
        Dim targetfolder As String
        SyncLock m_sync
            targetfolder = TargetOutputFolder
        End SyncLock


        For Each screen As OutputScreen In ScreenCollection

            Dim export_bmp As Bitmap
            export_bmp = Nothing
            ' Pixel depth follows the output format: 32-bit ARGB for the 32-bit and RGBA formats,
            ' 24-bit RGB for all others, so the alpha channel is kept only where the file format
            ' stores it.
            Select Case t_video_format
                Case "BMP 24bit"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "BMP 32bit"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Case "PNG 32bit"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Case "PNG 24bit"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "JPEG(HQ)"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "DDS (RGB)"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "DDS (RGBA)"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Case "DDS (RGB).snp"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "DDS (RGBA).snp"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Case "BMP 24bit.snp"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                Case "BMP 32bit.snp"
                    export_bmp = New Bitmap(screen.Size.Width, screen.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            End Select
            Dim export_fastbmp As New BitmapProcessing.FastBitmap(export_bmp)
            export_fastbmp.LockImage()
            Dim monX As Integer = 0
            Dim monY As Integer = 0
            Dim TargetX As Integer = 0
            Dim targetY As Integer = 0
            Dim targetwidth As Integer = 0
            Dim targetheight As Integer = 0

            'calculate input screen-Boundaries from in- and output screen-properties
            TargetX = screen.Location.X
            targetwidth = screen.Size.Width
            targetY = screen.Location.Y
            targetheight = screen.Size.Height


            'now render bitmaps
            For Tx As Integer = 0 To targetwidth - 1
                ' Pixels are copied one at a time, column by column, so the cost grows with the
                ' screen's width times its height.
                For Ty As Integer = 0 To targetheight - 1
                    'calculate exact source-pixel-position in each color
                    monX = TargetX + Tx
                    ' Coordinates wrap around the source so screens may extend past any edge. With
                    ' MonitorWidth 1920, monX 2000 becomes 80. monX -10 gives -10 Mod 1920 = -10
                    ' (VB keeps the dividend's sign), then (1920 - 10) Mod 1920 = 1910. Zero is
                    ' left as is.
                    If monX > 0 Then monX = monX Mod MonitorWidth
                    If monX < 0 Then monX = (MonitorWidth + (monX Mod MonitorWidth)) Mod MonitorWidth
                    monY = targetY + Ty
                    If monY > 0 Then monY = monY Mod MonitorHeight
                    If monY < 0 Then monY = (MonitorHeight + (monY Mod MonitorHeight)) Mod MonitorHeight
                    export_fastbmp.SetPixel(Tx, Ty, origin_fastbmp.GetPixel(monX, monY))
                Next
            Next
            export_fastbmp.UnlockImage()
            ' Spins until no other save holds the flag, then claims it, so only one file write
            ' from this method runs while the flag is set. It is cleared again after the save or
            ' in the Catch block.
            While discbusy = True
            End While
            discbusy = True
            Dim resized_bmp As Bitmap
            resized_bmp = Nothing
            ' When resizing is on, the cut-out is scaled to ReSize with Graphics.DrawImage into a
            ' new bitmap of the same pixel depth. Otherwise the save uses export_bmp itself.
            If screen.EnableResize = True Then
                Select Case t_video_format
                    Case "BMP 24bit"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "BMP 32bit"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 32bit"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 24bit"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "JPEG(HQ)"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGB)"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA)"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "DDS (RGB).snp"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA).snp"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "BMP 24bit.snp"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "BMP 32bit.snp"
                        resized_bmp = New Bitmap(screen.ReSize.Width, screen.ReSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                End Select
                Dim graph As Graphics = Graphics.FromImage(resized_bmp)
                graph.DrawImage(export_bmp, 0, 0, resized_bmp.Width, resized_bmp.Height)
                graph.Dispose()
            Else
                resized_bmp = export_bmp
            End If
            'and save them...
            Try
                ' The path is TargetOutputFolder / screen name / padded counter plus extension.
                ' The per-screen folder is not created here, so it must already exist for the save
                ' to succeed.
                Select Case t_video_format
                    Case "BMP 24bit"
                        resized_bmp.Save(targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".bmp", ImageFormat.Bmp)
                    Case "BMP 32bit"
                        SaveAsPB_BMP32_RGBA(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".bmp")
                    Case "PNG 32bit"
                        resized_bmp.Save(targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".png", ImageFormat.Png)
                    Case "PNG 24bit"
                        resized_bmp.Save(targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".png", ImageFormat.Png)
                    Case "JPEG(HQ)"
                        SaveAsJpeg(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".jpg", 100)
                    Case "DDS (RGB)"
                        SaveAsDDS_RGB(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".dds")
                    Case "DDS (RGBA)"
                        SaveAsDDS_RGBA(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".dds")
                    Case "DDS (RGB).snp"
                        SaveAsDDS_RGB_SNP(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".snp")
                    Case "DDS (RGBA).snp"
                        SaveAsDDS_RGBA_SNP(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".snp")
                    Case "BMP 24bit.snp"
                        SaveAsBMP_RGB_SNP(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".snp")
                    Case "BMP 32bit.snp"
                        SaveAsBMP_RGBA_SNP(resized_bmp, targetfolder & "/" & screen.Name & "/" & ImageCounterString & ".snp")
                End Select


            Catch ex As Exception
                ' Clearing the flag here keeps a failed save from blocking every later save in the
                ' spin loop above.
                discbusy = False
                ' The source is unlocked and this screen's bitmaps let go, as after a save that
                ' works.
                origin_fastbmp.UnlockImage()
                export_bmp.Dispose()
                resized_bmp.Dispose()
                Return False
            End Try
            discbusy = False

            ' Each screen's bitmaps are disposed before the next screen is cut, so at most one
            ' screen's bitmaps are held at a time besides the source.
            If Not export_bmp Is Nothing Then
                export_bmp.Dispose()
            End If
            export_bmp = Nothing
            If Not resized_bmp Is Nothing Then
                resized_bmp.Dispose()
            End If
            resized_bmp = Nothing

        Next

        ' Reached only when every screen was saved without an exception.
        origin_fastbmp.UnlockImage()

        discbusy = False
        Return True
    End Function
    ''' <summary>
    ''' Saves through the JPEG codec with an explicit quality parameter. The caller passes 100, the
    ''' top of the 0–100 quality range.
    ''' </summary>
    Private Sub SaveAsJpeg(ByRef bitImage As Bitmap, ByVal FileName As String, ByVal Quality As Long)
        Dim bmpEncoder As ImageCodecInfo
        bmpEncoder = GetEncoder(ImageFormat.Jpeg)
        Dim myEncoder As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
        Dim myEncoderParameters As New EncoderParameters(1)
        myEncoderParameters.Param(0) = New EncoderParameter(myEncoder, Quality)
        bitImage.Save(FileName, bmpEncoder, myEncoderParameters)
    End Sub

    ''' <summary>
    ''' Returns the first installed codec whose FormatID matches the format's Guid, or Nothing when
    ''' none matches.
    ''' </summary>
    Private Function GetEncoder(ByVal format As ImageFormat) As ImageCodecInfo

        Dim codecs As ImageCodecInfo() = ImageCodecInfo.GetImageDecoders()

        Dim codec As ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next codec
        Return Nothing

    End Function

    ''' <summary>
    ''' Encodes the files listed in BatchToMpeg, in order, into one video file. The frame size comes
    ''' from the first file, and the file is finished later by Timer1_Tick.
    ''' </summary>
    Public Sub StartMPEGLogging(ByVal outputfilename As String, ByVal framerate As Integer)
        MPEGAbortExport = False
        MpegExportDialog.Hide()
        exporting = True
        exporttype = "MPEG"
        MPEGOutFrameIndex = 1
        MPEGEnded = False

        Dim NewVideoGrabberImg As Bitmap
        ' BatchToMpeg is read 1-based, so Item(1) is the first frame. Its size fixes the canvas
        ' size and the size sent to the encoder for the whole run.
        NewVideoGrabberImg = New Bitmap(CStr(BatchToMpeg.Item(1)))
        Dim frameWidth As Integer = NewVideoGrabberImg.Width
        Dim frameHeight As Integer = NewVideoGrabberImg.Height

        ' Frames wider than 1920 or taller than 1080 are written with an .mxl extension instead of
        ' the given one. For example, 3840x1080 becomes name.mxl.
        If frameWidth > 1920 Or frameHeight > 1080 Then
            outputfilename = Path.GetDirectoryName(outputfilename) & "\" & Path.GetFileNameWithoutExtension(outputfilename) & ".mxl"
        End If

        ' Rewires the graph so frames flow GenericFilter1 → DsVideoCompressor1 → GenericFilter2,
        ' and the output of GenericFilter2 reaches MpegWriter through its ProcessData handler.
        DsVideoCompressor1.InputPin.Disconnect()
        DsVideoCompressor1.InputPin.Connect(GenericFilter1.OutputPin)
        Try
            MpegWriter = New FileStream(outputfilename, FileMode.Create, FileAccess.Write)
        Catch Ex As Exception
            ' The file can't be made: say so and end the export as an abort does, with no frame sent.
            MPEGAbortExport = True
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("Error - Could not save file.")
            End If
        End Try
        GenericFilter2.InputPin.Connect(DsVideoCompressor1.OutputPin)

        ' Width, height and frame rate are sent once before any data, so each frame sent below
        ' must match this size.
        GenericFilter1.SendStartCommand(CUInt(frameWidth), CUInt(frameHeight), CUInt(framerate))

        For Each LCurrentFrame As String In BatchToMpeg

            ' An abort stops only the feeding of frames. The stop command, timer and cleanup below
            ' still run.
            If MPEGAbortExport = True Then
                MPEGEnded = True
                Exit For
            End If

            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' A fresh 32-bit canvas of the first frame's size is made for every frame. Each file
            ' is drawn unscaled at the origin, so a larger file is cropped and a smaller one
            ' leaves the rest of the canvas as created.
            NewVideoGrabberImg = New Bitmap(NewVideoGrabberImg.Width, NewVideoGrabberImg.Height, Imaging.PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(NewVideoGrabberImg)

            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality


            Dim VideoGrabberImg As Bitmap = Nothing

            ' The decoder is chosen by lower-cased extension. Files with other extensions,
            ' including unknown ones, fall through to GDI+ loading.
            Select Case Path.GetExtension(LCurrentFrame).ToLower
                Case ".tga"
                    Dim infoStr As String = ""
                    VideoGrabberImg = New Bitmap(TgaCodec.ConvertTga2Bmp(LCurrentFrame, infoStr))
                Case ".psd"
                    Dim mybitmap As New Aurigma.GraphicsMill.Bitmap
                    mybitmap.Load(LCurrentFrame)
                    VideoGrabberImg = New Bitmap(mybitmap.ToGdiplusBitmap)
                Case ".jp2"
                    VideoGrabberImg = J2kCodec.GetJ2K(LCurrentFrame)
                Case ".j2k"
                    VideoGrabberImg = J2kCodec.GetJ2K(LCurrentFrame)
                Case ".dds"
                    LoadDDSFile(VideoGrabberImg, LCurrentFrame)
                Case ".snp"
                    LoadSNPFile(VideoGrabberImg, LCurrentFrame)
                Case Else
                    If Path.GetExtension(LCurrentFrame).ToLower = ".bmp" Or Path.GetExtension(LCurrentFrame).ToLower = ".gif" Or Path.GetExtension(LCurrentFrame).ToLower = ".jpg" Or Path.GetExtension(LCurrentFrame).ToLower = ".jpeg" Or Path.GetExtension(LCurrentFrame).ToLower = ".tif" Or Path.GetExtension(LCurrentFrame).ToLower = ".tiff" Or Path.GetExtension(LCurrentFrame).ToLower = ".png" Then
                        ' These formats are read through a stream that is closed right after
                        ' copying, so the source file is not kept open while the export runs.
                        Dim fsimage As New FileStream(LCurrentFrame, FileMode.Open, FileAccess.Read)
                        VideoGrabberImg = New Bitmap(Image.FromStream(fsimage))
                        fsimage.Close()
                    Else
                        VideoGrabberImg = New Bitmap(LCurrentFrame)
                    End If
            End Select


            g.DrawImage(VideoGrabberImg, 0, 0, VideoGrabberImg.Width, VideoGrabberImg.Height)
            If Not NewVideoGrabberImg Is Nothing Then
                ' The canvas always keeps the first frame's size, so this check passes for every
                ' frame and each one reaches the encoder.
                If NewVideoGrabberImg.Width = frameWidth And NewVideoGrabberImg.Height = frameHeight Then

                    ABuffer.FromBitmap(NewVideoGrabberImg)
                    GenericFilter1.SendData(ABuffer)
                End If

            End If
            lblExpFrame.Text = MPEGOutFrameIndex & " / " & BatchToMpeg.Count
            ' Lets the form repaint the progress label and handle input between frames, which is
            ' the point where MPEGAbortExport can be set.
            Application.DoEvents()
            MPEGOutFrameIndex += 1
        Next
        GenericFilter1.SendStopCommand()

        ' MpegWriter is closed only when this timer fires, two seconds after the stop command, so
        ' encoded blocks that GenericFilter2 passes on after the stop can still be written.
        Timer1.Interval = 2000
        Timer1.Start()

        exporting = False
        MPEGEnded = True


    End Sub

    Private Sub GenericFilter2_ProcessData(ByVal Sender As Object, ByVal Args As Mitov.SignalLab.ProcessBlockNotifyArgs) Handles GenericFilter2.ProcessData
        ' Encoded blocks are appended in the order the filter delivers them. The writer must have
        ' been opened by StartMPEGLogging before data flows.
        Dim encodedBytes As Byte() = Args.InBuffer.ToArray
        MpegWriter.Write(encodedBytes, 0, encodedBytes.Length)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Stopping first makes the timer fire once per export, even though a chained export below
        ' starts it again.
        Timer1.Stop()
        MPEGEnded = True
        exporting = False
        If Not MpegWriter Is Nothing Then
            MpegWriter.Close()
        End If

        ' After an abort the chain ends here. The same finish message is shown and the UI is
        ' restored without moving on to further screens.
        If MPEGAbortExport Then
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("MPEG export finished!")
            End If
            UnFreezeUI()
            Me.Invalidate()
            PanelExport.Visible = False
            Return
        End If

        ' ScreenCollection is read 1-based, like BatchToMpeg. Incrementing and comparing with
        ' Count chains one export per screen until the last screen is done.
        currentBatchToMpegIndex += 1
        If ScreenCollection.Count >= currentBatchToMpegIndex Then
            Try

                ' Each chained export rebuilds the frame list from the screen's own folder and
                ' writes name.mpg next to it. That name may still become .mxl for large frames.
                Label1.Text = CType(ScreenCollection.Item(currentBatchToMpegIndex), OutputScreen).Name & " to MPEG"
                FillMpegBatch(TargetOutputFolder & "\" & CType(ScreenCollection.Item(currentBatchToMpegIndex), OutputScreen).Name)
                StartMPEGLogging(TargetOutputFolder & "\" & CType(ScreenCollection.Item(currentBatchToMpegIndex), OutputScreen).Name & ".mpg", MPEGFrameRate)

            Catch ex As Exception
                If ShowGui Then
                    Sellaza.Tools.Ui.MsgBox.Show("MPEG export finished!")
                End If
                UnFreezeUI()
                Me.Invalidate()
                PanelExport.Visible = False

            End Try
        Else
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("MPEG export finished!")
            End If
            UnFreezeUI()
            Me.Invalidate()
            PanelExport.Visible = False

        End If


    End Sub

    Private Sub Main_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Alt+M switches the form to move mode through SwitchtoMoveItem. Other keys are ignored
        ' here.
        If e.Alt = True Then
            If e.KeyCode = Keys.M Then
                SwitchtoMoveItem()
            End If
        End If
    End Sub

End Class
