' Cuts one large source picture into the rectangles of every OutputScreen and passes each piece to
' that screen's filter for video output. The picture comes either from an image file
' (ProcessBitmapBatchToVideo) or from the current video frame held in SourceImg
' (ProcessBitmapBatchFromVideoToVideo). Both read their settings from fields under SyncLock Me.
' They wrap pixel coordinates around the source edges and use the discbusy flag through ClaimDisc,
' so only one caller at a time fills a shared buffer. StartLoggingFromVideo must run first,
' because it gives each screen its AVI file and export settings and then starts the clock and the
' video player.
Imports System.IO
Imports Mitov.VideoLab
Imports BitmapProcessing

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Delegate Sub DoGuiUpdates(ByVal msg As Integer())

    Enum InputModes
        None
        CreateScreen
        Move
        Drag
    End Enum

    Enum OutputModes
        None
        FromStillImage
        FromImageSequence
        FromVideoSource
    End Enum

    Public Structure Regions
        Dim Rectangle As Rectangle
        Dim InUse As Boolean
    End Structure


    ''' <summary>
    ''' Spins until discbusy is free, then sets it; it is tested and set under the lock, which is
    ''' released on each turn, so the thread holding discbusy can clear it.
    ''' </summary>
    Private Sub ClaimDisc()
        Do
            SyncLock Me
                If discbusy = False Then
                    discbusy = True
                    Exit Do
                End If
            End SyncLock
        Loop
    End Sub

    ''' <summary>
    ''' Decodes the file named by filename, copies each screen's rectangle out of it and sends the
    ''' result on. It returns False on a null name, an unknown extension, any decode exception or an
    ''' image too large for XP, and True once every screen has been sent its frame.
    ''' </summary>
    Public Function ProcessBitmapBatchToVideo(ByVal filename As String) As Boolean
        Dim formatText As String
        Dim _OSisXP As Boolean
        ' Copies the format choice and the OS flag into locals under the form lock, so the values
        ' stay the same for the whole batch even if another thread changes the fields.
        SyncLock Me
            formatText = t_cmbFormatText
            _OSisXP = t_OSisXP
        End SyncLock

        If filename Is Nothing Then Return False
        ' Forces a full collection and waits for finalizers, so memory held by earlier large
        ' bitmaps is released before the next decode allocates more.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Dim Bmp As System.Drawing.Bitmap = Nothing

        Try
            Dim tgaInfo As String = ""
            ' The extension is lower-cased, so ".PNG" and ".png" match the same case. Any
            ' extension not listed returns False without touching the file.
            Select Case Path.GetExtension(filename).ToLower()
                Case ".tga"
                    Bmp = New Bitmap(TgaCodec.ConvertTga2Bmp(filename, tgaInfo)) 'TGA via Paint.Net + DirectX9+Winform
                Case ".psd"
                    Dim t_gmBMP As New Aurigma.GraphicsMill.Bitmap() 'PSD only with GraphicsMill (Aurigma) [Commercial]
                    t_gmBMP.Load(filename)
                    Bmp = New Bitmap(t_gmBMP.ToGdiplusBitmap())
                Case ".jp2"
                    Bmp = J2kCodec.GetJ2K(filename) 'Custom Codec
                Case ".j2k"
                    Bmp = J2kCodec.GetJ2K(filename) 'Custom Codec

                Case ".dds"
                    LoadDDSFile(Bmp, filename) 'Custom Codec

                Case ".snp"
                    LoadSNPFile(Bmp, filename)  'Custom Codec

                Case ".bmp", ".gif", ".jpg", ".jpeg", ".tif", ".tiff", ".png" 'these .Net Framework can handle on its own.

                    ' The image is decoded from a stream and then copied into a new Bitmap. GDI+
                    ' needs the stream to stay open for the life of an image made by FromStream,
                    ' and the copy lets both Using blocks close the file.
                    Using t_fileStream As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                        Using t_image As System.Drawing.Image = System.Drawing.Image.FromStream(t_fileStream)
                            Bmp = New Bitmap(t_image)
                        End Using
                    End Using
                Case Else
                    Return False
            End Select
        Catch exc As Exception
            Return False 'if loading gives error file is not valid

        End Try


        ' On XP the image is rejected only when both sides exceed 8192. A 10000x5000 image still
        ' passes this test.
        If _OSisXP And Bmp.Width > 8192 And Bmp.Height > 8192 Then
            Bmp = Nothing
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Return False
        Else

            Dim t_width As Integer = Bmp.Width
            Dim t_height As Integer = Bmp.Height


            ' The source is locked once and stays locked while every screen reads from it. It is
            ' unlocked after the loop.
            Dim bmpSourceData As New FastBitmap(Bmp)
            bmpSourceData.LockImage()


            Dim t_outputfolder As String
            SyncLock Me
                t_outputfolder = TargetOutputFolder
            End SyncLock


            For Each scrnobj As OutputScreen In ScreenCollection
                Dim targetBitmap As System.Drawing.Bitmap = Nothing

                ' The pixel format follows the output format text. The "32bit" and "RGBA" entries
                ' get Format32bppArgb, and every other listed entry gets Format24bppRgb. Each
                ' target is exactly the size of its screen.
                Select Case formatText
                    Case "BMP 24bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "BMP 32bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 32bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 24bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "JPEG(HQ)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGB)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "DDS (RGB).snp", "BMP 24bit.snp"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA).snp", "BMP 32bit.snp"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                End Select

                Dim bmpTargetData As New FastBitmap(targetBitmap)
                bmpTargetData.LockImage()
                '-------------------------------------------------locking done calculating start


                Dim t_offsetX As Integer = 0
                Dim t_offsetY As Integer = 0

                Dim X As Integer = 0
                Dim Y As Integer = 0

                ' The screen's location is its top-left corner in source pixels and may be
                ' negative or lie past the source edges.
                X = scrnobj.Location.X
                Dim R_width As Integer = scrnobj.Size.Width
                Y = scrnobj.Location.Y
                Dim R_height As Integer = scrnobj.Size.Height
                For w = 0 To (R_width - 1)
                    For h = 0 To (R_height - 1)

                        ' Coordinates wrap around the source, so a screen that runs past an edge
                        ' continues from the opposite side. VB's Mod keeps the sign of the
                        ' dividend. With t_width = 10, a value of 13 gives 3. A value of -3 gives
                        ' -3 Mod 10 = -3, then (10 - 3) Mod 10 = 7. A value of -10 gives 0. Zero
                        ' is left as it is.
                        t_offsetX = X + w
                        If t_offsetX > 0 Then t_offsetX = (t_offsetX Mod t_width)
                        If t_offsetX < 0 Then t_offsetX = (t_width + (t_offsetX Mod t_width)) Mod t_width

                        ' Rows wrap the same way, using t_height. For example, with t_height =
                        ' 100, a value of -1 becomes 99.
                        t_offsetY = Y + h
                        If t_offsetY > 0 Then t_offsetY = (t_offsetY Mod t_height)
                        If t_offsetY < 0 Then t_offsetY = (t_height + (t_offsetY Mod t_height)) Mod t_height

                        ' Reads one source pixel per target pixel with no scaling, column by
                        ' column.
                        bmpTargetData.SetPixel(w, h, bmpSourceData.GetPixel(t_offsetX, t_offsetY))
                    Next
                Next


                '-------------------------------------------------calculations done- start unlocking
                bmpTargetData.UnlockImage()


                ' Only one caller at a time fills a buffer and hands it to a writer.
                ClaimDisc()

                ' AVIBuffer is a single shared object. It is filled and sent only while discbusy
                ' is held, and discbusy is cleared under the lock right after SendData returns,
                ' which lets the next waiter in ClaimDisc proceed.
                AVIBuffer.FromBitmap(targetBitmap)
                scrnobj.GenFilter.SendData(AVIBuffer)
                SyncLock Me
                    discbusy = False
                End SyncLock
            Next
            '-------------------------------------------------finished copying
            bmpSourceData.UnlockImage()
            Return True
        End If
    End Function
    ''' <summary>
    ''' Gives every screen an AVI file named after the screen inside m_TrargetOutputFolderVideo,
    ''' sets up its export at the screen's size with the given frame rate and format, resets the
    ''' frame counters, and then restarts the video player.
    ''' </summary>
    Public Sub StartLoggingFromVideo(ByVal framerate As Int32, ByVal format As String)

        ' With no screens, nothing is set up and the player is not started.
        If ScreenCollection.Count < 1 Then Exit Sub
        For Each scrns As OutputScreen In ScreenCollection
            scrns.DsVlogger.FileName = m_TrargetOutputFolderVideo + "/" + scrns.Name + ".avi"

            scrns.InitExport(scrns.Size.Width, scrns.Size.Height, framerate, format)
        Next
        ' Both counters are reset before playback begins, so frame numbering restarts for each
        ' export run.
        curindex = 0
        m_fileIndex = 1

        DsVideoPlayer1.Resume()
        DsVideoPlayer1.Stop()
        ' ExportingToVideo is set before the player is opened and started, so the flag is already
        ' true when the first frame arrives.
        ExportingToVideo = True


        DsVideoPlayer1.Open()

        ' The clock generator is started before the player.
        ClockGen1.Start()
        DsVideoPlayer1.Start()
    End Sub
    ''' <summary>
    ''' Does the same per-screen cut as ProcessBitmapBatchToVideo, but takes its source from the
    ''' SourceImg field instead of a file. It returns False when SourceImg is Nothing or too large
    ''' for XP.
    ''' </summary>
    Public Function ProcessBitmapBatchFromVideoToVideo() As Boolean
        Dim formatText As String
        Dim _OSisXP As Boolean

        SyncLock Me
            formatText = t_cmbFormatText
            _OSisXP = t_OSisXP
        End SyncLock

        If SourceImg Is Nothing Then

            Return False
        End If
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        ' Besides returning False, this sets the shared SourceImg field to Nothing. Every later
        ' call then returns False at the Nothing check until a new frame is stored.
        If _OSisXP And SourceImg.Width > 8192 And SourceImg.Height > 8192 Then
            SourceImg = Nothing
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Return False
        Else


            Dim t_width As Integer = SourceImg.Width
            Dim t_height As Integer = SourceImg.Height


            ' SourceImg itself is locked, not a copy of it. It stays locked for the whole loop
            ' over screens.
            Dim bmpSourceData As New FastBitmap(SourceImg)
            bmpSourceData.LockImage()

            Dim t_outputfolder As String
            SyncLock Me
                t_outputfolder = TargetOutputFolder
            End SyncLock


            For Each scrnobj As OutputScreen In ScreenCollection
                Dim targetBitmap As System.Drawing.Bitmap = Nothing

                Select Case formatText
                    Case "BMP 24bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "BMP 32bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 32bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "PNG 24bit"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "JPEG(HQ)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGB)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA)"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Case "DDS (RGB).snp", "BMP 24bit.snp"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                    Case "DDS (RGBA).snp", "BMP 32bit.snp"
                        targetBitmap = New System.Drawing.Bitmap(scrnobj.Size.Width, scrnobj.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                End Select

                Dim bmpTargetData As New FastBitmap(targetBitmap)
                bmpTargetData.LockImage()
                '-------------------------------------------------locking done calculating start


                Dim t_offsetX As Integer = 0
                Dim t_offsetY As Integer = 0

                Dim X As Integer = 0
                Dim Y As Integer = 0

                X = scrnobj.Location.X
                Dim R_width As Integer = scrnobj.Size.Width
                Y = scrnobj.Location.Y
                Dim R_height As Integer = scrnobj.Size.Height
                ' Uses the same wrap-around indexing as the file-based method. For example, with a
                ' width of 10, a column of -3 reads source column 7.
                For w = 0 To (R_width - 1)
                    For h = 0 To (R_height - 1)

                        t_offsetX = X + w
                        If t_offsetX > 0 Then t_offsetX = (t_offsetX Mod t_width)
                        If t_offsetX < 0 Then t_offsetX = (t_width + (t_offsetX Mod t_width)) Mod t_width

                        t_offsetY = Y + h
                        If t_offsetY > 0 Then t_offsetY = (t_offsetY Mod t_height)
                        If t_offsetY < 0 Then t_offsetY = (t_height + (t_offsetY Mod t_height)) Mod t_height

                        bmpTargetData.SetPixel(w, h, bmpSourceData.GetPixel(t_offsetX, t_offsetY))
                    Next
                Next

                bmpTargetData.UnlockImage()


                ' This path fills AVI2Buffer instead of AVIBuffer. It still claims the same
                ' discbusy flag, so the two buffers are never being filled at the same time.
                ClaimDisc()
                AVI2Buffer.FromBitmap(targetBitmap)
                scrnobj.GenFilter.SendData(AVI2Buffer)
                SyncLock Me
                    discbusy = False
                End SyncLock

            Next
            ' The source is unlocked only after every screen has been processed, and then the
            ' method reports success.
            bmpSourceData.UnlockImage()
            Return True
        End If

    End Function

End Class
