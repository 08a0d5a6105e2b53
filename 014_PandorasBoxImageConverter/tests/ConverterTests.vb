''' <summary>
''' The converter's jobs, run from its main form as a user runs them (buttons, the settings file, the
''' dialogs), and the rules they rest on.
''' </summary>
Public Class ConverterTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
    End Sub

    Private Shared Function Preview(ByVal title As String) As ImagePreviewDialog
        Return Application.OpenForms.OfType(Of ImagePreviewDialog)().Single(Function(f) f.Text = title)
    End Function

    Private Shared Sub Open(ByVal m As Main, ByVal file As String)
        m.txtFile.Text = file
        m.btnFileRefresh.PerformClick()
    End Sub

    ' Open (and reload) one image of each kind of reader: its info line, and its picture 1:1.
    <Theory>
    <InlineData(".png", "24bit RGB")>
    <InlineData(".bmp32", "24bit RGB")>
    <InlineData(".tga", "32bit RGBA")>
    <InlineData(".psd", "24bit RGB")>
    <InlineData(".dpx", "24bit RGB")>
    <InlineData(".dds", "")>
    <InlineData(".yds", "")>
    <InlineData(".snp", "24bit RGB")>
    Public Sub OpensAnImageAndShowsItsInfoAndPicture(ByVal kind As String, ByVal depth As String)
        Dim m As Main = Start()
        Dim dir As String = Folder()
        Dim png As String = Path.Combine(dir, "source.png")
        Dim source As Bitmap = Picture(png, 33, 21)
        Dim file As String = Path.Combine(dir, "image" & kind.Replace("32", ""))
        Select Case kind
            Case ".bmp32" : ImageCodec.SaveAsPB_BMP32_RGBA(source, file)
            Case ".dds" : ImageCodec.SaveAsDDS_RGBA(source, file)
            Case ".yds" : ImageCodec.SaveAsYCoCgDDS_RGBA(source, file)
            Case ".snp" : SnappyCodec.SaveAsDDS_RGBA_SNP(source, file)
            Case ".png" : IO.File.Copy(png, file)
            Case ".tga"
                Dim tga As New List(Of Byte) From {0, 0, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0, 33, 0, 21, 0, 32, &H28}
                For y As Integer = 0 To 20
                    For x As Integer = 0 To 32
                        Dim c As Color = source.GetPixel(x, y)
                        tga.AddRange({c.B, c.G, c.R, c.A})
                    Next
                Next
                IO.File.WriteAllBytes(file, tga.ToArray())
            Case Else
                Using image As New ImageMagick.MagickImage(png)
                    image.Write(file)
                End Using
        End Select

        Open(m, file)

        Assert.Equal("33x21 " & depth & " Aspect: " & Format(33 / 21, "0.000"), m.lblFileInfo.Text)
        m.Preview11ToolStripMenuItem.PerformClick()
        Dim shown As Bitmap = CType(Preview("Original 1:1 Preview").Panel1.BackgroundImage, Bitmap)
        Assert.Equal(source.Size, shown.Size)
        Dim expected As Color = source.GetPixel(24, 15), seen As Color = shown.GetPixel(24, 15)
        Assert.InRange(CInt(seen.R), expected.R - 32, expected.R + 32)
        Assert.InRange(CInt(seen.B), expected.B - 32, expected.B + 32)
    End Sub

    ' Convert for preview: stretch, fit (letterboxed in the background colour) and match; the 1:1 view of
    ' the output shows it, and comes back after it was closed. Saving it where it can't be written says why.
    <Theory>
    <InlineData(False, False, 40, 40)>
    <InlineData(True, False, 40, 40)>
    <InlineData(False, True, 40, 20)>
    Public Sub ConvertResizesByTheChosenMode(ByVal fit As Boolean, ByVal match As Boolean, ByVal w As Integer, ByVal h As Integer)
        Dim m As Main = Start()
        Dim file As String = Path.Combine(Folder(), "wide.png")
        Picture(file, 64, 32)
        Open(m, file)
        m.cmbFormat.SelectedItem = "PNG 32bit"
        m.cbxResize.Checked = True
        m.numWidth.Value = 40
        m.numHeight.Value = 40
        m.cbxFit.Checked = fit
        m.cbxMatch.Checked = match
        m.cbxBG.Checked = True
        m.btnBG.BackColor = Color.Yellow

        m.btnConvert.PerformClick()
        m.ToolStripMenuItem1.PerformClick()

        Dim dialog As ImagePreviewDialog = Preview("Output 1:1 Preview")
        Dim output As Bitmap = CType(dialog.Panel1.BackgroundImage, Bitmap)
        Assert.Equal(New Size(w, h), output.Size)
        Assert.Equal(fit, output.GetPixel(20, 0).ToArgb() = Color.Yellow.ToArgb())
        dialog.Close()
        m.ToolStripMenuItem1.PerformClick()
        Assert.True(dialog.Visible)

        m.cmbFormat.SelectedItem = "DDS (RGB)"
        DialogAnswer = "/proc/output"
        m.btnSave.PerformClick()
        Assert.Contains(Messages, Function(t) t.Contains("/proc/output.dds"))
    End Sub

    ' Batch, one thread: each output format is written, and read back (the media server's formats and
    ' DPX by the program itself); a file whose target can't be written (a folder holds its name) counts
    ' as failed.
    <Theory>
    <InlineData("BMP 24bit", ".bmp")>
    <InlineData("BMP 32bit", ".bmp")>
    <InlineData("PNG 24bit", ".png")>
    <InlineData("PNG 32bit", ".png")>
    <InlineData("JPEG(HQ)", ".jpg")>
    <InlineData("TIFF 24bit", ".tif")>
    <InlineData("TIFF 32bit", ".tif")>
    <InlineData("TIFF(LZW)", ".tif")>
    <InlineData("DDS (RGB)", ".dds")>
    <InlineData("DDS (RGBA)", ".dds")>
    <InlineData("DDS (YCoCg)", ".yds")>
    <InlineData("DDS (RGB).snp", ".snp")>
    <InlineData("DDS (RGBA).snp", ".snp")>
    <InlineData("BMP (RGB).snp", ".snp")>
    <InlineData("BMP (RGBA).snp", ".snp")>
    <InlineData("DPX 8bit (RGB)", ".dpx")>
    <InlineData("DPX 8bit (RGBA)", ".dpx")>
    <InlineData("DPX 10bit (RGB)", ".dpx")>
    <InlineData("DPX 10bit (RGBA)", ".dpx")>
    <InlineData("DPX 12bit (RGB)", ".dpx")>
    <InlineData("DPX 12bit (RGBA)", ".dpx")>
    Public Sub BatchWritesEachOutputFormat(ByVal format As String, ByVal extension As String)
        Dim input As String = Folder(), output As String = Folder()
        Picture(Path.Combine(input, "a.png"), 30, 20, alpha:=True)
        Picture(Path.Combine(input, "b.png"), 30, 20)
        Directory.CreateDirectory(Path.Combine(output, "b" & extension))
        Dim m As Main = Start(Settings(input, output, format, overwrite:=True))

        m.btnBatch.PerformClick()
        Wait("Batch conversion completed!")

        Assert.Contains("a.png - File Processed", m.rtxtBatch.Text)
        Assert.Contains("b.png - File Error", m.rtxtBatch.Text)
        Dim file As String = Path.Combine(output, "a" & extension)
        Dim alpha As Boolean = format.Contains("32bit") Or format.Contains("RGBA")
        If format = "BMP 32bit" Or extension = ".dds" Or extension = ".yds" Or extension = ".snp" Or extension = ".dpx" Then
            m.rbSingle.Checked = True
            Open(m, file)
            Assert.StartsWith("30x20 ", m.lblFileInfo.Text)
        Else
            Using image As Image = Image.FromFile(file)
                Assert.Equal(New Size(30, 20), image.Size)
                Assert.Equal(alpha, Image.IsAlphaPixelFormat(image.PixelFormat))
            End Using
        End If
        If extension = ".dpx" Then
            ' Reopened with its alpha: the right half is half transparent.
            m.Preview11ToolStripMenuItem.PerformClick()
            Assert.InRange(CInt(CType(Preview("Original 1:1 Preview").Panel1.BackgroundImage, Bitmap).GetPixel(25, 10).A), If(alpha, 126, 255), If(alpha, 130, 255))
            Using image As New ImageMagick.MagickImage(file)
                Assert.Equal(CInt(format.Substring(4, format.IndexOf("bit") - 4)), CInt(image.Depth))
                Assert.Equal(alpha, image.HasAlpha)
            End Using
        End If
    End Sub

    ' Batch, one thread, with sub folders: existing targets are kept unless Overwrite is on; files that
    ' are no image are counted and fail; other files are left out.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub BatchSkipsOrOverwritesExistingTargets(ByVal overwrite As Boolean)
        Dim input As String = Folder("sub"), output As String = Folder()
        Picture(Path.Combine(input, "a.png"), 40, 30)
        Picture(Path.Combine(input, "b.bmp"), 33, 21)
        Picture(Path.Combine(input, "sub", "c.png"), 20, 10, alpha:=True)
        File.WriteAllText(Path.Combine(input, "notimage.png"), "no picture")
        File.WriteAllText(Path.Combine(input, "readme.txt"), "no picture")
        Picture(Path.Combine(output, "a.png"), 1, 1)
        Dim m As Main = Start(Settings(input, output, "PNG 32bit", subFolders:=True, overwrite:=overwrite))

        m.btnBatch.PerformClick()
        Wait("Batch conversion completed!")

        Assert.StartsWith("Processed 4 of 4", m.lblProcessed.Text)
        Assert.Equal(If(overwrite, 40, 1), WidthOf(Path.Combine(output, "a.png")))
        Assert.Equal(33, WidthOf(Path.Combine(output, "b.png")))
        Assert.Equal(20, WidthOf(Path.Combine(output, "sub", "c.png")))
        Assert.False(File.Exists(Path.Combine(output, "readme.png")))
    End Sub

    ' Batch, several threads: it finishes also when threads get no file (always so for one file).
    <Fact>
    Public Sub MultiThreadedBatchFinishesWithMoreThreadsThanFiles()
        Dim input As String = Folder(), output As String = Folder()
        Picture(Path.Combine(input, "only.png"), 16, 16)
        Dim m As Main = Start(Settings(input, output, "BMP 24bit", threads:=5))

        m.btnBatch.PerformClick()
        Wait("Batch conversion completed!", 30)

        Assert.True(File.Exists(Path.Combine(output, "only.bmp")))
    End Sub

    ' The thread split: the files are dealt round robin over the threads.
    <Fact>
    Public Sub FilesAreDealtRoundRobinOverTheThreads()
        Dim input As String = Folder()
        For i As Integer = 1 To 5
            Picture(Path.Combine(input, "f" & i & ".png"), 4, 4)
        Next
        Dim m As Main = Start(Settings(input, Folder(), "PNG 24bit", threads:=3))

        Dim items As BatchItem() = CType(GetType(Main).GetField("BatchItems", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(m), BatchItem())
        Assert.Equal(3, m.BatchCount)
        Assert.Equal({2, 2, 1, 0}, items.Take(4).Select(Function(b) b.Batchlist.Count).ToArray())
    End Sub

    ' Pause holds the batch, resume answers at once and goes on, stop ends it and gives the form back; in
    ' one thread and in several. A new batch started at once after a stop runs alone: the stopped workers,
    ' still in a file, leave, and the new batch counts each file once and finishes when its own workers do.
    <Theory>
    <InlineData(0)>
    <InlineData(3)>
    Public Sub PauseHoldsTheBatchAndStopEndsIt(ByVal threads As Integer)
        Dim input As String = Folder(), output As String = Folder()
        For i As Integer = 10 To 39
            Picture(Path.Combine(input, "f" & i & ".png"), 600, 400)
        Next
        Dim m As Main = Start(Settings(input, output, "DPX 10bit (RGBA)", threads:=threads, overwrite:=True))
        Dim written As Func(Of Integer) = Function() Directory.GetFiles(output).Length

        m.btnBatch.PerformClick()
        m.btnPauseResume.PerformClick()
        Idle(1500)
        Assert.InRange(written(), 0, Math.Max(threads, 1))

        ' Resume answers at once (the paused workers leave the lock free), five times over; a quarter second
        ' leaves room for a busy machine (57 ms was seen in CI).
        Dim slowest As Double = 0
        For i As Integer = 1 To 5
            Dim clicked As DateTime = Now
            m.btnPauseResume.PerformClick()
            slowest = Math.Max(slowest, (Now - clicked).TotalMilliseconds)
            m.btnPauseResume.PerformClick()
            Idle(1000)
        Next
        m.btnPauseResume.PerformClick()
        Assert.InRange(slowest, 0, 250)
        Pump(Function() written() >= 4)
        m.btnStop.PerformClick()
        Idle(1000)
        Dim stopped As Integer = written()
        Idle(1500)
        Assert.Equal(stopped, written())
        Assert.InRange(stopped, 4, 29)
        Assert.True(m.btnBatch.Visible)
        Assert.DoesNotContain("Batch conversion completed!", Messages)

        ' Stop and, at once, a new batch while the workers run (in PNG, quicker than DPX).
        m.cmbFormat.SelectedItem = "PNG 24bit"
        m.btnBatch.PerformClick()
        Pump(Function() m.rtxtBatch.Text <> "")
        m.btnStop.PerformClick()
        m.btnBatch.PerformClick()
        Wait("Batch conversion completed!")
        Idle(1500)
        Assert.StartsWith("Processed 30 of 30 ", m.lblProcessed.Text)
        Assert.Single(Messages, "Batch conversion completed!")
    End Sub

    ' Multi-instance batch: another instance of the program, started on the saved settings as Multi-Batch
    ' starts it, shares the files with this one: each takes the files the other has not claimed.
    <Fact>
    Public Sub AnotherInstanceStartedOnTheSettingsSharesTheBatch()
        Dim input As String = Folder(), output As String = Folder()
        For i As Integer = 10 To 21
            Picture(Path.Combine(input, "f" & i & ".png"), 1600, 1200)
        Next
        Dim m As Main = Start(Settings(input, output, "PNG 24bit"))

        Using other As Process = Process.Start(Path.GetFullPath("PandorasBoxImageConverter.exe"), "STARTBATCHWITHLASTSETTINGS")
            Pump(Function() Directory.GetFiles(output).Length > 0, 120)
            m.btnBatch.PerformClick()
            Wait("Batch conversion completed!", 120)
            Pump(Function() Directory.GetFiles(output).All(Function(f) WidthOf(f) = 1600), 120)
            other.Kill()
        End Using

        Assert.Contains(" - File Error", m.rtxtBatch.Text)
        Assert.Contains(" - File Processed", m.rtxtBatch.Text)
        Assert.Equal(12, Directory.GetFiles(output).Length)
    End Sub

    ' AVI export of a sequence: as sent (RGBA) and changed (YUY2), every or only odd frames.
    <Theory>
    <InlineData("RGBA32bit", False, "40,30,bgra,6")>
    <InlineData("YUY2(4:2:2)", True, "40,30,yuyv422,3")>
    Public Sub AviExportWritesTheSequence(ByVal format As String, ByVal oddOnly As Boolean, ByVal probed As String)
        Dim input As String = Folder()
        For i As Integer = 1 To 6
            Picture(Path.Combine(input, "s" & i & ".png"), 40, 30, shade:=i * 40)
        Next
        Dim file As String = Path.Combine(Folder(), "clip.avi")
        Dim m As Main = Start(Settings(input, Folder(), "PNG 32bit", oddOnly:=oddOnly))

        m.btnToAVI.PerformClick()
        Dim dialog As ExportAviDialog = Global.PandorasBoxImageConverter.My.MyProject.Forms.ExportAviDialog
        dialog.txtFile.Text = file
        dialog.cmbFormat.Text = format
        dialog.btnStart.PerformClick()
        Wait("AVI export finished!")

        Assert.Equal(probed, Probe(file))
        Assert.True(FirstFrameBrightness(file) < 86) ' the first picture (least green) comes first
    End Sub

    ' AVI export with sub folders: one file for each, named after it.
    <Fact>
    Public Sub AviExportWritesOneFilePerSubFolder()
        Dim input As String = Folder("A", "B")
        For i As Integer = 1 To 4
            Picture(Path.Combine(input, "A", "a" & i & ".png"), 40, 30)
        Next
        For i As Integer = 1 To 3
            Picture(Path.Combine(input, "B", "b" & i & ".png"), 40, 30)
        Next
        Dim output As String = Folder()
        Dim m As Main = Start(Settings(input, Folder(), "PNG 24bit", subFolders:=True))

        m.btnToAVI.PerformClick()
        Dim dialog As ExportAviDialog = Global.PandorasBoxImageConverter.My.MyProject.Forms.ExportAviDialog
        dialog.txtFile.Text = Path.Combine(output, "clip.avi")
        dialog.cmbFormat.Text = "RGB24bit"
        dialog.btnStart.PerformClick()
        Wait("AVI export finished!")

        Assert.Equal("40,30,bgr24,4", Probe(Path.Combine(output, "clip_A.avi")))
        Assert.Equal("40,30,bgr24,3", Probe(Path.Combine(output, "clip_B.avi")))
        ' An input folder with no pictures and no sub folders raises nothing.
        m.txtInputFolder.Text = Folder()
        m.btnToAVI.PerformClick()
    End Sub

    ' MPEG export: forward, reverse and ping-pong, and the alpha modes that add a file or a half.
    <Theory>
    <InlineData("FFW", "None", "40,30,yuv420p,6", "")>
    <InlineData("RW", "None", "40,30,yuv420p,6", "")>
    <InlineData("PP", "None", "40,30,yuv420p,12", "")>
    <InlineData("FFW", "Split", "40,30,yuv420p,6", "40,30,yuv420p,6")>
    <InlineData("FFW", "TopBottomFull", "40,60,yuv420p,6", "")>
    Public Sub MpegExportWritesTheSequence(ByVal mode As String, ByVal alphaMode As String, ByVal probed As String, ByVal alphaProbed As String)
        Dim input As String = Folder()
        For i As Integer = 1 To 6
            Picture(Path.Combine(input, "s" & i & ".png"), 40, 30, alpha:=True, shade:=(i - 1) * 40)
        Next
        Dim output As String = Folder()
        Dim m As Main = Start(Settings(input, Folder(), "PNG 32bit"))

        m.btnMpegExport.PerformClick()
        Dim dialog As ExportMpegDialog = Global.PandorasBoxImageConverter.My.MyProject.Forms.ExportMpegDialog
        dialog.txtFile.Text = Path.Combine(output, "clip.mpg")
        dialog.cmbMode.SelectedItem = mode
        dialog.cmbAlphaMode.SelectedItem = alphaMode
        dialog.btnStart.PerformClick()
        Wait("MPEG export finished!")

        Assert.Equal(probed, Probe(Path.Combine(output, "clip.mpg")))
        Assert.Equal(alphaProbed <> "", File.Exists(Path.Combine(output, "clip_alpha.mpg")))
        If alphaProbed <> "" Then Assert.Equal(alphaProbed, Probe(Path.Combine(output, "clip_alpha.mpg")))
        ' The first frame is the first picture (dark) unless the sequence runs in reverse (bright).
        If alphaMode = "None" Then Assert.Equal(mode = "RW", FirstFrameBrightness(Path.Combine(output, "clip.mpg")) > 110)
    End Sub

    ' The settings: written on close (UTF-16, one value a line, 24 lines ending in LF) and read on start.
    <Fact>
    Public Sub SettingsAreSavedOnCloseAndRestoredOnStart()
        Dim m As Main = Start()
        m.rbBatch.Checked = True
        m.txtInputFolder.Text = "/tmp/in"
        m.txtOutputFolder.Text = "/tmp/out"
        m.cbxIncludeSubFolders.Checked = True
        m.cbxHighPerformance.Checked = True
        m.NumThreads.Value = 4
        m.cbxOverwriteFilesOnBatch.Checked = True
        m.cmbFormat.SelectedItem = "DDS (RGB)"
        m.cbxBG.Checked = True
        m.btnBG.BackColor = Color.FromArgb(10, 20, 30)
        m.cbxResize.Checked = True
        m.cbxMatch.Checked = True
        m.numWidth.Value = 640
        m.numHeight.Value = 480
        m.cmbScaling.Text = "Bicubic"
        m.Close()
        Pump(Function() m.IsDisposed)

        Dim bytes As Byte() = File.ReadAllBytes(SettingsFile)
        Assert.Equal({&HFF, &HFE}, bytes.Take(2).Select(Function(b) CInt(b)).ToArray())
        Dim lines As String() = Text.Encoding.Unicode.GetString(bytes, 2, bytes.Length - 2).Split(CChar(vbLf))
        Assert.Equal(25, lines.Length)
        Assert.Equal("", lines(24))
        Assert.DoesNotContain(vbCr, lines(0))

        m = Start(keep:=True)
        Assert.True(m.rbBatch.Checked)
        Assert.Equal("/tmp/in", m.txtInputFolder.Text)
        Assert.Equal("/tmp/out", m.lasttargetFolder)
        Assert.True(m.cbxIncludeSubFolders.Checked And m.cbxHighPerformance.Checked And m.cbxOverwriteFilesOnBatch.Checked)
        Assert.Equal(4, m.BatchCount)
        Assert.Equal("DDS (RGB)", m.t_cmbFormatText)
        Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), m.t_btnBGBackColor.ToArgb())
        Assert.True(m.t_cbxMatchChecked And m.t_cbxResizeChecked And m.t_cbxBGChecked)
        Assert.Equal({640, 480}, {m.t_numWidthValue, m.t_numHeightValue})
        Assert.Equal("Bicubic", m.t_cmbScalingText)
    End Sub

    ' DDS sizes: choosing a DDS format, and changing the size while one is chosen, rounds down to a
    ' multiple of four; other formats take any size.
    <Fact>
    Public Sub DdsFormatsRoundTheSizeDownToMultiplesOfFour()
        Dim m As Main = Start()
        m.cbxResize.Checked = True
        m.numWidth.Value = 1023
        m.numHeight.Value = 601

        m.cmbFormat.SelectedItem = "DDS (RGBA)"
        Assert.Equal({1020D, 600D}, {m.numWidth.Value, m.numHeight.Value})
        m.numWidth.Value = 1402
        Assert.Equal(1400D, m.numWidth.Value)

        m.cmbFormat.SelectedItem = "PNG 32bit"
        m.numWidth.Value = 1402
        Assert.Equal(1402D, m.numWidth.Value)
    End Sub

End Class
