' Restores a saved project and loads the source image or image sequence into the Main form.
' LoadProject opens the project text file, reads a header line to pick one of the ImportRevN
' readers, and each reader consumes the remaining lines in a fixed order. That order is a screen
' count, then one block per output screen, then export-dialog settings and, in later revisions, a
' performance flag, media paths and an output mode. Every reader shares the one stream, so a field
' read out of turn shifts every value after it. When content is requested, revision 26 and later
' readers pass the saved path to LoadImgSeq, LoadImgStill or LoadVideoFile. The image loaders fill
' ImgSeqFileInfos and call LoadImgInfos, which decodes only the first recognised image to learn
' its size and counts the rest as frames.
Imports System.IO
Imports System.Text
Imports Mitov.SignalLab
Imports Mitov.TimingLab
Imports Mitov.VideoLab
Imports Sellaza.Tools.Ui
Imports BitmapProcessing
Imports System.Drawing.Drawing2D


Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Project_Saving/Loading"
    ''' <summary>
    ''' Rebuilds output screens and export settings from a project file of any handled revision;
    ''' IncludeContent reaches only the revision 26 and later readers, which alone can reload the
    ''' source media.
    ''' </summary>
    Sub LoadProject(ByVal lfile As String, Optional ByVal IncludeContent As Boolean = False)

        ' Set before the file is even opened, so the flag is true even when the load then fails.
        m_ProjectLoadedOrSaved = True


        ' These resets run outside the Try, so they take effect even when the file cannot be
        ' opened.
        InputMode = InputModes.None
        ClearOutputRegions()
        Invalidate()
        ' Any exception, including a null first line from an empty file, ends the load and says so
        ' with the GUI on. Screens and settings applied before the failure stay, and
        ' LastOpenedSavedFileName keeps its old value.
        Try


            Dim loadfile As System.IO.StreamReader
            loadfile = My.Computer.FileSystem.OpenTextFileReader(lfile, System.Text.Encoding.Unicode)
            Dim firstline As String = loadfile.ReadLine()
            ' A numeric first line is consumed here, so ImportRev0 takes the line after it as its
            ' screen count.
            If IsNumeric(firstline) Then
                'This could be a project file from ver 0.2
                ImportRev0(loadfile)
            ElseIf firstline.Contains("Rev ") Then
                ' Substring(4) assumes "Rev " starts the line, so "Rev 31" yields "31". A header
                ' without "Rev " or with a non-numeric suffix runs no reader, yet the file is
                ' still closed and recorded as the last opened one.
                Dim revision As String = firstline.Substring(4)
                If IsNumeric(revision) Then
                    ' Revisions without a reader of their own fall through: 9, 11 and anything
                    ' below 8 reach Case Else and are read with the oldest layout, while 29, for
                    ' example, goes to ImportRev28.
                    Select Case CInt(revision)
                        Case 8
                            ImportRev8(loadfile)
                        Case 10
                            ImportRev10(loadfile)
                        Case 12 To 25
                            ImportRev12(loadfile)
                        Case 26 To 27
                            ImportRev26(loadfile, IncludeContent)
                        Case 28 To 30
                            ImportRev28(loadfile, IncludeContent)
                        Case Is >= 31
                            ImportRev31(loadfile, IncludeContent)
                        Case Else
                            ImportRev0(loadfile)
                    End Select
                End If
            End If

            loadfile.Close()

            ' Reached only when nothing threw, including the case where the header matched no
            ' reader.
            LastOpenedSavedFileName = lfile
        Catch ex As Exception
            If ShowGui Then
                Sellaza.Tools.Ui.MsgBox.Show("Error - Could not load file.")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Oldest layout: a screen count, then five lines per screen (name, x, y, width, height), and
    ''' nothing after them. Example: a count of 2 consumes 10 more lines and adds screens keyed by
    ''' the current ScreenId and ScreenId + 1.
    ''' </summary>
    Sub ImportRev0(ByRef loadfile As StreamReader)
        ' The bound is count - 1, so a count of 0 runs no iterations; a non-numeric count makes
        ' CInt throw, which ends the whole load in LoadProject.
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            ' This layout stores no separate video size, so the screen size is used for it as
            ' well.
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            ' Called only after the location and both sizes are assigned, so it works from the
            ' loaded geometry.
            os.CalculateRegions()

            ' Keys come from ScreenId, which is incremented after each add, so the screens added
            ' in one load get distinct, consecutive keys.
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next
    End Sub

    ''' <summary>
    ''' Same screen blocks as the oldest layout, followed by eleven lines of MPEG export settings
    ''' that are written straight into the export dialog's controls.
    ''' </summary>
    Sub ImportRev8(ByRef loadfile As StreamReader)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()


            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        ' The seventh settings line has no control to receive it and is read only to keep
        ' alignment; without this read, motion level, motion range, scene change and bitrate would
        ' each take the line meant for the next field.
        loadfile.ReadLine()
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())
    End Sub
    ''' <summary>
    ''' Same line order as ImportRev8, including the discarded seventh settings line.
    ''' </summary>
    Sub ImportRev10(ByRef loadfile As StreamReader)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        loadfile.ReadLine()
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())
    End Sub
    ''' <summary>
    ''' Handles revisions 12 to 25: the same screen blocks, then ten settings lines with no
    ''' discarded line between B-frames and motion level.
    ''' </summary>
    Sub ImportRev12(ByRef loadfile As StreamReader)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())
    End Sub

    ''' <summary>
    ''' Revisions 26 and 27 add, after the ten settings lines, a performance flag, the image path,
    ''' the video path and the output mode name, and can reload the source media from those paths.
    ''' </summary>
    Sub ImportRev26(ByRef loadfile As StreamReader, ByVal includeContent As Boolean)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())

        ' CBool accepts "True", "False" or a number; any other text throws and ends the load, with
        ' the screens and settings above already applied.
        HighPerformanceMode = CBool(loadfile.ReadLine())

        ImageFilePath = (loadfile.ReadLine())
        VideoFilePath = (loadfile.ReadLine())
        ' Enum.Parse accepts a member name or a numeric value; an unknown name throws an
        ' ArgumentException, which LoadProject catches.
        OutputMode = DirectCast(System.Enum.Parse(GetType(OutputModes), loadfile.ReadLine()), OutputModes)

        ' The Select reads OutputMode once. Both image loaders set OutputMode to
        ' FromImageSequence, so a project saved as FromStillImage ends in that mode once its
        ' content is reloaded.
        If includeContent Then
            Select Case OutputMode
                Case OutputModes.FromImageSequence
                    LoadImgSeq(ImageFilePath)
                Case OutputModes.FromStillImage
                    LoadImgStill(ImageFilePath)
                Case OutputModes.FromVideoSource
                    LoadVideoFile(VideoFilePath)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Revisions 28 to 30: each screen block grows to eight lines, with a resize flag, resize width
    ''' and resize height after the five geometry lines.
    ''' </summary>
    Sub ImportRev28(ByRef loadfile As StreamReader, ByVal includeContent As Boolean)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim enableResize As Boolean = CBool(loadfile.ReadLine())
            Dim resizeW As String = loadfile.ReadLine()
            Dim resizeH As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.EnableResize = enableResize
            ' ReSize is assigned whatever the flag says, so the saved size is kept even while
            ' resizing is off.
            os.ReSize = New Size(CInt(resizeW), CInt(resizeH))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())

        HighPerformanceMode = CBool(loadfile.ReadLine())

        ImageFilePath = (loadfile.ReadLine())
        VideoFilePath = (loadfile.ReadLine())
        OutputMode = DirectCast(System.Enum.Parse(GetType(OutputModes), loadfile.ReadLine()), OutputModes)

        If includeContent Then
            Select Case OutputMode
                Case OutputModes.FromImageSequence
                    LoadImgSeq(ImageFilePath)
                Case OutputModes.FromStillImage
                    LoadImgStill(ImageFilePath)
                Case OutputModes.FromVideoSource
                    LoadVideoFile(VideoFilePath)
            End Select
        End If

    End Sub


    ''' <summary>
    ''' Revision 31 and later: the ImportRev28 layout plus one line, for cmbFormat, between the
    ''' export settings and the performance flag.
    ''' </summary>
    Sub ImportRev31(ByRef loadfile As StreamReader, ByVal includeContent As Boolean)
        For i As Integer = 0 To CInt(loadfile.ReadLine()) - 1
            Dim screenname As String = loadfile.ReadLine()
            Dim screenx As String = loadfile.ReadLine()
            Dim screeny As String = loadfile.ReadLine()
            Dim screenw As String = loadfile.ReadLine()
            Dim screenh As String = loadfile.ReadLine()

            Dim enableResize As Boolean = CBool(loadfile.ReadLine())
            Dim resizeW As String = loadfile.ReadLine()
            Dim resizeH As String = loadfile.ReadLine()

            Dim os As New OutputScreen(screenname)
            os.Location = New Point(CInt(screenx), CInt(screeny))
            os.Size = New Size(CInt(screenw), CInt(screenh))
            os.VideoSize = New Size(CInt(screenw), CInt(screenh))
            os.EnableResize = enableResize
            os.ReSize = New Size(CInt(resizeW), CInt(resizeH))
            os.CalculateRegions()
            ScreenCollection.Add(os, ScreenId.ToString())
            UpdateCombobox()
            Invalidate()
            ScreenId += 1
        Next

        MPEGExportDialog.cmbFrameRate.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbPreset.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbProfile.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbGOP.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbBFrames.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionLevel.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbMotionRange.Text = (loadfile.ReadLine())
        MPEGExportDialog.cbSceneChange.Text = (loadfile.ReadLine())
        MPEGExportDialog.txtBitrate.Text = (loadfile.ReadLine())

        ' Position matters here: this line follows the bitrate and comes before the performance
        ' flag in the file.
        cmbFormat.Text = (loadfile.ReadLine())

        HighPerformanceMode = CBool(loadfile.ReadLine())

        ImageFilePath = (loadfile.ReadLine())
        VideoFilePath = (loadfile.ReadLine())
        OutputMode = DirectCast(System.Enum.Parse(GetType(OutputModes), loadfile.ReadLine()), OutputModes)

        If includeContent Then
            Select Case OutputMode
                Case OutputModes.FromImageSequence
                    LoadImgSeq(ImageFilePath)
                Case OutputModes.FromStillImage
                    LoadImgStill(ImageFilePath)
                Case OutputModes.FromVideoSource
                    LoadVideoFile(VideoFilePath)
            End Select
        End If

    End Sub

#End Region

#Region "Set Source Image"
    ''' <summary>
    ''' Treats FilePath as a folder of frames unless it names an existing file, in which case the
    ''' path is handed to LoadImgStill.
    ''' </summary>
    Private Sub LoadImgSeq(ByVal FilePath As String)
        ' A still is kept as a one-frame sequence whose path names the file itself (LoadImgStill).
        If IO.File.Exists(FilePath) Then
            LoadImgStill(FilePath)
            Exit Sub
        End If
        OutputMode = OutputModes.FromImageSequence
        ImageFilePath = FilePath

        ' A non-empty folder path marks a real sequence; LoadImgStill sets this to an empty
        ' string.
        SourceImgSeqFolder = FilePath

        InputMode = InputModes.None
        Invalidate()

        ' Files in name order, as Windows lists them; the first one sets the size.
        ImgSeqFileInfos = New System.IO.DirectoryInfo(FilePath).GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase).ToArray()

        'load first file in order to obtain image size
        LoadImgInfos()

        ' Replaces the zoom of 1 that LoadImgInfos sets with the toolbar value, so "150%" becomes
        ' 150 / 100 = 1.5. Text that is not a number once "%" is removed makes CDbl throw.
        Zoomfactor = CDbl(ToolStripComboBox1.Text.Replace("%", "")) / 100


        SetSourceSize()
    End Sub

    ''' <summary>
    ''' Loads one image file as a one-frame sequence. OutputMode is still FromImageSequence, so only
    ''' the empty SourceImgSeqFolder sets it apart from a folder load.
    ''' </summary>
    Private Sub LoadImgStill(ByVal FilePath As String)
        OutputMode = OutputModes.FromImageSequence
        ImageFilePath = FilePath

        SourceImgSeqFolder = ""

        InputMode = InputModes.None
        Invalidate()

        Dim imgSeqDirInfo As New System.IO.DirectoryInfo(FilePath)
        ' ReDim replaces the array with a single element (upper bound 0), discarding any entries
        ' from an earlier sequence.
        ReDim ImgSeqFileInfos(0)
        ImgSeqFileInfos(0) = New System.IO.FileInfo(FilePath)

        'load first file in order to obtain image size
        LoadImgInfos()

        Zoomfactor = CDbl(ToolStripComboBox1.Text.Replace("%", "")) / 100


        SetSourceSize()
    End Sub

    ''' <summary>
    ''' Walks ImgSeqFileInfos and counts the files whose extension is a handled image type. Only the
    ''' first such file is decoded into SourceImg to learn the resolution, and the count becomes the
    ''' frame total, so other files in the folder add nothing to it.
    ''' </summary>
    Private Sub LoadImgInfos()
        Dim i As Integer = 0
        ' Cleared first, so SourceImg stays Nothing when no handled file exists.
        SourceImg = Nothing
        For Each imgInfo As System.IO.FileInfo In ImgSeqFileInfos
            Try
                Dim FileExt As String = System.IO.Path.GetExtension(
                    imgInfo.FullName).ToLower()
                Dim representation As String = "24bit RGB"

                ' Every branch raises i before decoding, so i is already 1 while the first image
                ' decodes; if that decode throws, one frame is still reported.
                Select Case FileExt.ToLower
                    Case ".tga"
                        i += 1
                        If i = 1 Then
                            SourceImg = TgaCodec.ConvertTga2Bmp(imgInfo.FullName, representation)
                        End If
                    Case ".psd"
                        i += 1
                        If i = 1 Then
                            Dim PSDBmp As Aurigma.GraphicsMill.Bitmap
                            PSDBmp = New Aurigma.GraphicsMill.Bitmap(imgInfo.FullName)
                            SourceImg = PSDBmp.ToGdiplusBitmap
                            PSDBmp.Dispose()
                        End If
                    Case ".j2k"
                        i += 1
                        If i = 1 Then
                            SourceImg = J2kCodec.GetJ2K(imgInfo.FullName)
                        End If
                    Case ".jp2"
                        i += 1
                        If i = 1 Then
                            SourceImg = J2kCodec.GetJ2K(imgInfo.FullName)
                        End If
                    Case ".dds"
                        i += 1
                        If i = 1 Then
                            LoadDDSFile(SourceImg, imgInfo.FullName)
                        End If
                    Case ".snp"
                        i += 1
                        If i = 1 Then
                            LoadSNPFile(SourceImg, imgInfo.FullName)
                        End If
                    Case ".bmp"
                        i += 1
                        If i = 1 Then
                        ' 32-bit bitmaps go to LoadPBbmapFile, and any other bit depth is decoded
                        ' through GDI+.
                        If CheckBMPFileFor32bit(imgInfo.FullName) Then
                            LoadPBbmapFile(SourceImg, imgInfo.FullName)
                        Else
                            ' Image.FromStream needs its stream open for the image's whole life,
                            ' so the pixels are copied into a new Bitmap before both are disposed,
                            ' which leaves the file unlocked.
                            Using fs As New FileStream(imgInfo.FullName, FileMode.Open, FileAccess.Read), img As Image = Image.FromStream(fs)
                                SourceImg = New System.Drawing.Bitmap(img)
                            End Using
                        End If
                        End If
                    Case Else
                        ' Files with other extensions are not counted, so they add no frames.
                        If FileExt.ToLower() = ".gif" Or
                                FileExt.ToLower() = ".jpg" Or
                                FileExt.ToLower() = ".jpeg" Or
                                FileExt.ToLower() = ".tif" Or
                                FileExt.ToLower() = ".tiff" Or
                                FileExt.ToLower() = ".png" Then
                            i += 1
                            If i = 1 Then
                                Using fs As New FileStream(imgInfo.FullName, FileMode.Open, FileAccess.Read), img As Image = Image.FromStream(fs)
                                    SourceImg = New System.Drawing.Bitmap(img)
                                End Using
                            End If
                        End If
                End Select

                ' True right after the first image decodes, and again for each later unhandled
                ' file until the next image raises i, so the resolution may be set more than once
                ' with the same value.
                If i = 1 Then
                    VResolution = SourceImg.Width & "x" & SourceImg.Height
                    SetSourceSize()
                    Invalidate()
                End If

            Catch ex As Exception
                ' The message chosen depends only on whether the exception text mentions CMYK.
                If ex.ToString.ToLower.Contains("cmyk") Then
                    If ShowGui Then
                        MsgBox.Show("Error - could not open CMYK file.")
                    End If
                Else
                    If ShowGui Then
                        MsgBox.Show("Error - could not open file.")
                    End If
                End If
                ' Stops the scan at the first failure, so i holds the count up to and including
                ' the file that failed.
                Exit For
            End Try
        Next
        ' Example: a folder with 120 PNG files and one text file gives VFrames "120",
        ' EndImageIndex 120 and a VResolution such as "1920x1080 | 120 Frames". When no image
        ' decodes, VResolution keeps its earlier text and gets the suffix added.
        VFrames = CStr(i)
        EndImageIndex = CInt(VFrames)
        VResolution = VResolution & " | " & VFrames & " Frames"

        ' Pan offsets and zoom go back to their defaults; LoadImgSeq and LoadImgStill then replace
        ' the zoom with the toolbar value.
        Xoffset = 0
        Yoffset = 0
        Zoomfactor = 1

        SetSourceSize()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Returns True when the bitmap's bits-per-pixel field equals 32. The low byte of that field is
    ''' at file offset 28: 14 bytes of file header plus 14 bytes into the info header.
    ''' </summary>
    Private Function CheckBMPFileFor32bit(ByVal iFilename As String) As Boolean
        Dim fsi As New FileStream(iFilename, FileMode.Open, FileAccess.Read)
        'In order to read from the binary stream, you have to define a byte array of the size you want to read (size of the BMP-format info header)
        Dim arrDib(32) As Byte
        'Read the BMPformatinfo header bytes and save them into the byte array
        fsi.Read(arrDib, 0, 32)

        ' Only the low byte is tested, which is enough because 32 fits in one byte. Bytes that a
        ' short file leaves unread stay zero, so a file under 29 bytes returns False.
        If arrDib(28) = 32 Then
            fsi.Close()
            Return True
        Else
            fsi.Close()
            Return False
        End If

    End Function
#End Region

End Class
