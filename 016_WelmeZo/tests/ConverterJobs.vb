Imports System.Reflection
Imports System.Diagnostics

''' <summary>
''' Drives the private mapping method directly through reflection, so only the fisheye-to-strip
''' geometry is checked, without the form's controls or dialogs.
''' </summary>
Public Class MappingRules

    ' Four points, one a quarter of the way round from the next, each further out: the strip runs from
    ' the zenith (row 0) down to the rim, and longitude from the top of the dome counter-clockwise.
    Private ReadOnly points() As (Lon As Double, R As Double, C As Color) = {(0, 10, Color.Red), (90, 20, Color.Lime), (180, 30, Color.Blue), (270, 40, Color.Yellow)}

    ''' <summary>
    ''' With 200 x 50, Lime (90, 20) should land at (90/360*200, 20/50*50) = (50, 20); with 360 x
    ''' 120, Yellow (270, 40) should land at (270, 40/50*120) = (270, 96).
    ''' </summary>
    <Theory>
    <InlineData(200, 50)>
    <InlineData(360, 120)>
    Public Sub FisheyePoints_LandAtTheirLongitudeAndLatitudePixel(width As Integer, height As Integer)
        Dim strip As Bitmap = Nothing
        Ui(Sub()
               Dim calc As MethodInfo = GetType(Main).GetMethod("CalcLongitutdeLattitude", BindingFlags.NonPublic Or BindingFlags.Instance)
               ' The fourth argument starts as Nothing and is not sent in: Invoke copies a ByRef
               ' argument's new value back into the array, which is why the strip is read from
               ' args(3) afterwards.
               Dim args() As Object = {width, height, Dome(100, points), Nothing, False}
               calc.Invoke(M, args)
               strip = CType(args(3), Bitmap)
           End Sub)
        ' The strip takes exactly the width and height that were passed in.
        Assert.Equal(New Size(width, height), strip.Size)
        For Each p In points
            Dim at As Point = Lands(p.Lon, p.R, 100, width, height)
            Assert.True(IsColour(strip.GetPixel(at.X, at.Y), p.C), $"{p.C.Name} at {at}: {strip.GetPixel(at.X, at.Y)}")
        Next
        ' Half-way between two points only the grey sky of the dome.
        Dim between As Point = Lands(45, 15, 100, width, height)
        Assert.True(IsColour(strip.GetPixel(between.X, between.Y), Color.FromArgb(64, 64, 64)))
    End Sub

End Class

''' <summary>
''' All these tests share one shown Main and one settings file in WorkDir, so each test sets the
''' controls it needs and switches Resize and High Performance back off before it ends.
''' </summary>
Public Class ConverterJobs

    ''' <summary>
    ''' The background colour that Dome fills the image with before it draws any dots.
    ''' </summary>
    Private Shared ReadOnly Grey As Color = Color.FromArgb(64, 64, 64)

    ' A GIF: its palette image is read through a 32-bit copy.
    <Fact>
    Public Sub OpenOneImage_AndConvert_WithTheSettingsTheFormOffers()
        Dim file As String = SaveDome(Path.Combine(NewFolder("open"), "dome.gif"), (90, 30, Color.Red))
        ' Queued before the click, so the file dialog that Button1 opens is given this name.
        Answer(file)
        Ui(Sub()
               M.rbSingle.Checked = True
               M.cbxResize.Checked = False
               M.Button1.PerformClick()
               ' The file info begins with the source size, and SaveDome always draws 100 x 100.
               Assert.StartsWith("100x100", M.lblFileInfo.Text)
               M.cmbFormat.Text = "BMP 24bit"
               M.btnConvert.PerformClick()
           End Sub)
        ' The result is read from the form's private field, not from a saved file.
        Dim strip As Bitmap = Field(Of Bitmap)("m_outputImg")
        Assert.Equal(New Size(200, 50), strip.Size)
        Assert.Equal(Imaging.PixelFormat.Format24bppRgb, strip.PixelFormat)
        ' (90/360*200, 30/50*50) = (50, 30).
        Dim at As Point = Lands(90, 30, 100, 200, 50)
        Assert.True(IsColour(strip.GetPixel(at.X, at.Y), Color.Red))

        ' A size preset with Resize, and a format with alpha.
        Ui(Sub()
               M.cbxResize.Checked = True
               M.cmbPreset.Text = "512x128"
               M.cmbFormat.Text = "PNG 32bit"
               M.btnConvert.PerformClick()
               ' Switched off inside the same call, so a later conversion or test does not inherit
               ' the preset size.
               M.cbxResize.Checked = False
           End Sub)
        strip = Field(Of Bitmap)("m_outputImg")
        Assert.Equal(New Size(512, 128), strip.Size)
        Assert.Equal(Imaging.PixelFormat.Format32bppArgb, strip.PixelFormat)
        ' (90/360*512, 30/50*128) rounds to (128, 77).
        at = Lands(90, 30, 100, 512, 128)
        Assert.True(IsColour(strip.GetPixel(at.X, at.Y), Color.Red))
    End Sub

    ' A width whose 24-bit rows need padding (198 * 3 = 594 bytes, held in 596): the DDS and .snp
    ' savers must hand the whole padded rows on, or the end of the last row comes back black.
    <Fact>
    Public Sub Save_WritesEachOutputFormat_AndItReadsBack()
        Dim dir As String = NewFolder("save")
        Dim file As String = SaveDome(Path.Combine(dir, "dome.png"), (180, 30, Color.Red))
        Dim formats As String() = Ui(Function() M.cmbFormat.Items.Cast(Of String).ToArray())
        ' The format list is expected to hold nine entries; the loop below saves each one.
        Assert.Equal(9, formats.Length)
        Answer(file)
        Ui(Sub()
               M.rbSingle.Checked = True
               M.Button1.PerformClick()
               M.cbxResize.Checked = True
               M.numWidth.Value = 198
               M.numHeight.Value = 50
           End Sub)
        For i As Integer = 0 To formats.Length - 1
            Dim format As String = formats(i)
            ' The file extension follows the format's name; any format not matched above is saved
            ' as .bmp.
            Dim ext As String = If(format.EndsWith(".snp"), ".snp", If(format.StartsWith("DDS"), ".dds", If(format.StartsWith("PNG"), ".png", If(format.StartsWith("JPEG"), ".jpg", ".bmp"))))
            Dim target As String = Path.Combine(dir, "out" & i & ext)
            ' Each save gets a name of its own; Answer also empties Answered, so only this round's
            ' messages are left in it.
            Answer(target)
            Dim back As Bitmap = Nothing
            Ui(Sub()
                   M.cmbFormat.Text = format
                   M.btnConvert.PerformClick()
                   M.btnSave.PerformClick()
                   Select Case ext
                       ' DDS and .snp files are read back by the program's own loaders, which fill
                       ' back by reference.
                       Case ".dds" : M.LoadDDSFile(back, target)
                       Case ".snp" : M.LoadSNPFile(back, target)
                       Case Else : back = New Bitmap(target)
                   End Select
               End Sub)
            Assert.Equal(New Size(198, 50), back.Size)
            ' (180/360*198, 30/50*50) = (99, 30).
            Dim at As Point = Lands(180, 30, 100, 198, 50)
            Assert.True(IsColour(back.GetPixel(at.X, at.Y), Color.Red), format)
            ' (197, 49) is the last pixel of the last row, where the end of a padded 198-pixel row
            ' would show.
            Assert.True(IsColour(back.GetPixel(197, 49), Grey), format & " last pixel " & back.GetPixel(197, 49).ToString())
        Next
        ' Saving where it can't be written says why.
        Answer("/proc/out.dds")
        Ui(Sub()
               M.cmbFormat.Text = "DDS (RGB)"
               M.btnSave.PerformClick()
           End Sub)
        ' The error box's text is recorded by AnswerDialogs just before it clicks OK; it must name
        ' the target.
        Assert.Contains(Answered, Function(t) t.Contains("/proc/out.dds"))
        Ui(Sub() M.cbxResize.Checked = False)
    End Sub

    <Fact>
    Public Sub Batch_ConvertsTheChosenFolderIntoTheChosenOutputFolder()
        Dim input As String = NewFolder("batch-in")
        Dim output As String = NewFolder("batch-out")
        For i As Integer = 1 To 5
            ' Dots at 30, 60, 90, 120 and 150 degrees, one in each file, so each output can be
            ' checked against its own input.
            SaveDome(Path.Combine(input, "f" & i & ".png"), (i * 30, 35, Color.Red))
        Next
        ' A file whose target can't be written (a folder holds its name) doesn't stop the batch.
        Directory.CreateDirectory(Path.Combine(output, "f5.png"))
        ' No names: any dialog that comes up, including the folder dialogs below, just gets its OK
        ' button.
        Answer()
        Ui(Sub()
               M.rbBatch.Checked = True
               M.cmbFormat.Text = "PNG 24bit"
               ' The folder dialogs open where the user was last, and the user takes that folder.
               M.lastsourceFolder = input
               M.Button2.PerformClick()
               M.lasttargetFolder = output
               M.Button3.PerformClick()
               M.cbxHighPerformance.Checked = True
           End Sub)
        Assert.Equal(input, Ui(Function() M.txtInputFolder.Text))
        Assert.Equal(output, Ui(Function() M.txtOutputFolder.Text))
        ' The label ends with the number of images found in the chosen folder.
        Assert.EndsWith("Filecount:5", Ui(Function() M.lblFileInfo.Text))
        Ui(Sub() M.btnBatch.PerformClick())
        ' The batch finishes in the background, so the test polls up to 60 seconds for the
        ' completion message box.
        Assert.True(WaitFor(Function() Answered.Contains("Batch completed!"), 60), "the batch never finished")
        Assert.Equal("Batch", Ui(Function() M.btnBatch.Text))
        Ui(Sub() M.cbxHighPerformance.Checked = False)
        ' f5 is skipped: its target is the folder made above, so only f1 to f4 have an output to
        ' check.
        For i As Integer = 1 To 4
            Using strip As New Bitmap(Path.Combine(output, "f" & i & ".png"))
                ' For i = 2, that is (60/360*200, 35/50*50) = (33, 35).
                Dim at As Point = Lands(i * 30, 35, 100, 200, 50)
                Assert.True(IsColour(strip.GetPixel(at.X, at.Y), Color.Red), "f" & i)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Batch_RightAfterStart_ConvertsTheRestoredFolder()
        Dim input As String = NewFolder("restored-in")
        Dim output As String = NewFolder("restored-out")
        SaveDome(Path.Combine(input, "a.png"), (60, 20, Color.Blue))
        Restart()
        ' Written after Restart, because closing Main saves its own settings over the file. The
        ' empty first line means no file is chosen, and the relative name resolves inside WorkDir.
        IO.File.WriteAllText("ImageConverterSettings.dat", "" & vbLf & input & vbLf & output & vbLf & "False" & vbLf & "False" & vbLf, Text.Encoding.Unicode)
        Answer()
        ' Resize on, with the size the boxes show at start.
        Dim shown As Size = Ui(Function()
                                   M.cbxResize.Checked = True
                                   M.btnBatch.PerformClick()
                                   Return New Size(CInt(M.numWidth.Value), CInt(M.numHeight.Value))
                               End Function)
        Assert.True(WaitFor(Function() Answered.Contains("Batch completed!"), 30), "the batch never finished")
        Ui(Sub() M.cbxResize.Checked = False)
        Using strip As New Bitmap(Path.Combine(output, "a.png"))
            ' With Resize on, the output takes the size the boxes showed at start.
            Assert.Equal(shown, strip.Size)
        End Using

        ' The restored folder emptied since: nothing to batch, the button stays.
        IO.File.Delete(Path.Combine(input, "a.png"))
        Restart()
        Answer()
        ' With no images to convert, the button must not change to its running text.
        Ui(Sub() M.btnBatch.PerformClick())
        Assert.Equal(input, Ui(Function() M.txtInputFolder.Text))
        Assert.Equal("Batch", Ui(Function() M.btnBatch.Text))
    End Sub

    <Fact>
    Public Sub AviExport_WritesTheConvertedSequence_InNameOrder()
        Dim input As String = NewFolder("avi-in")
        Dim avi As String = Path.Combine(WorkDir, "sequence.avi")
        For Each name In {"c", "a", "b"}
            ' The files are written out of order: a, b and c get dots at 60, 120 and 180 degrees,
            ' so frame i showing its dot at i*60 proves the frames follow name order.
            SaveDome(Path.Combine(input, name & ".png"), ((Asc(name) - Asc("a") + 1) * 60, 35, Color.Red))
        Next
        Answer()
        Ui(Sub()
               M.rbBatch.Checked = True
               M.cmbFormat.Text = "PNG 24bit"
               M.lastsourceFolder = input
               M.Button2.PerformClick()
               M.btnToAVI.PerformClick()
               Dim dialog As ExportAviDialog = WelmeZo.My.MyProject.Forms.ExportAviDialog
               ' The dialog counts the three images of the input folder.
               Assert.Equal("3", dialog.lblFrameCount.Text)
               dialog.txtFile.Text = avi
               dialog.cmbFormat.Text = "RGB24bit"
               dialog.btnStart.PerformClick()
           End Sub)
        Assert.Contains("AVI export finished!", Answered)
        Assert.Equal("AVI Export", Ui(Function() M.btnToAVI.Text))
        Dim frames As String = Path.Combine(WorkDir, "frame%d.png")
        ' ffmpeg numbers the extracted frames from 1, which is why the loop below reads frame1 to
        ' frame3.
        Process.Start(New ProcessStartInfo("ffmpeg", $"-v error -y -i ""{avi}"" ""{frames}""") With {.UseShellExecute = False}).WaitForExit()
        For i As Integer = 1 To 3
            Using frame As New Bitmap(frames.Replace("%d", i.ToString()))
                Assert.Equal(New Size(200, 50), frame.Size)
                Dim at As Point = Lands(i * 60, 35, 100, 200, 50)
                Assert.True(IsColour(frame.GetPixel(at.X, at.Y), Color.Red), "frame " & i)
            End Using
        Next
        ' No fourth frame, so the video holds exactly three frames.
        Assert.False(IO.File.Exists(frames.Replace("%d", "4")))
    End Sub

    <Fact>
    Public Sub Settings_AreSavedOnClose_AndRestoredOnTheNextStart()
        Dim input As String = NewFolder("settings-in")
        ' No dots: only a plain grey image, used here as the file to remember.
        Dim file As String = SaveDome(Path.Combine(input, "dome.png"))
        Ui(Sub()
               M.txtFile.Text = file
               M.txtInputFolder.Text = input
               M.txtOutputFolder.Text = WorkDir
               M.rbBatch.Checked = True
               M.cbxHighPerformance.Checked = True
           End Sub)
        Restart()
        ' The file ends with a line feed, so splitting it gives an empty sixth piece.
        Assert.Equal(New String() {file, input, WorkDir, "False", "True", ""}, IO.File.ReadAllText("ImageConverterSettings.dat", Text.Encoding.Unicode).Split(ChrW(10)))
        Ui(Sub()
               Assert.Equal(file, M.txtFile.Text)
               Assert.Equal(file, M.LastFileFolder)
               Assert.Equal(input, M.lastsourceFolder)
               Assert.Equal(WorkDir, M.lasttargetFolder)
               Assert.True(M.rbBatch.Checked)
               Assert.True(M.cbxHighPerformance.Checked)
               ' Reversed before the next restart, so the unchecked values are also shown to
               ' survive a save and a restore.
               M.rbSingle.Checked = True
               M.cbxHighPerformance.Checked = False
           End Sub)
        Restart()
        Ui(Sub()
               Assert.True(M.rbSingle.Checked)
               Assert.False(M.cbxHighPerformance.Checked)
           End Sub)
    End Sub

End Class
