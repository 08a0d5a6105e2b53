Imports System.Diagnostics
Imports System.Reflection
Imports System.Threading
Imports PandorasBoxSplitter

' Every test works on the program's one Main form (its default instance, which the dialogs read) and
' on files in one temporary folder: no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The splitter's jobs, run through Main as the program runs them. Main's handlers and most of its
''' state are private, so they are reached by name. The canvas is a 64x48 image sequence whose pixel
''' (x, y) of frame f is (4x, 5y, 40f), so every output pixel tells where it was cut from.
''' </summary>
Public Class SplitterJobs
    Implements IDisposable

    Private ReadOnly app As Main
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own GUID-named
    ''' folder.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "splitter-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly seq As String = Path.Combine(dir, "seq")
    Private ReadOnly out As String = Path.Combine(dir, "out")

    Public Sub New()
        Directory.CreateDirectory(seq)
        Directory.CreateDirectory(out)
        ' Three frames (f = 0, 1, 2) are written, which gives blues 0, 40 and 80.
        For f As Integer = 0 To 2
            Using frame As Bitmap = Picture(f)
                frame.Save(Path.Combine(seq, "frame_" & f & ".png"), Imaging.ImageFormat.Png)
            End Using
        Next
        ' The test reuses the default Main instance, because the dialogs read it.
        app = PandorasBoxSplitter.My.MyProject.Forms.Main
        ' ShowGui is turned off so that failures during the test raise no message windows.
        app.ShowGui = False
        ' Reading Handle forces the window handle to be created, which the program's Invoke and
        ' timer paths need even though the form is never shown.
        Assert.NotEqual(IntPtr.Zero, app.Handle)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Setting a My.Forms default instance to Nothing disposes it, so the next test starts from
        ' a fresh Main.
        PandorasBoxSplitter.My.MyProject.Forms.Main = Nothing
        Directory.Delete(dir, True)
    End Sub

#Region "Helpers"
    Private Shared Function Picture(f As Integer) As Bitmap
        ' 24bpp gives no alpha, so every channel is exactly the value that Expected returns.
        Dim b As New Bitmap(64, 48, Imaging.PixelFormat.Format24bppRgb)
        For y As Integer = 0 To 47
            For x As Integer = 0 To 63
                b.SetPixel(x, y, Expected(x, y, f))
            Next
        Next
        Return b
    End Function

    Private Shared Function Expected(x As Integer, y As Integer, f As Integer) As Color
        ' The double Mod wraps negative and oversized coordinates onto the canvas: x = -16 gives
        ' ((-16 Mod 64) + 64) Mod 64 = 48, and x = 70 gives 6. Channels reach at most 252 (R) and
        ' 235 (G); B = 40f exceeds 255 from f = 7 on, which makes FromArgb throw, so frames stop
        ' at 6.
        x = ((x Mod 64) + 64) Mod 64
        y = ((y Mod 48) + 48) Mod 48
        Return Color.FromArgb(4 * x, 5 * y, 40 * f)
    End Function

    ''' <summary>Every 3rd pixel of the crop at (x0, y0) of frame f, within tol per channel.</summary>
    Private Shared Sub AssertCrop(b As Bitmap, x0 As Integer, y0 As Integer, f As Integer, Optional tol As Integer = 0)
        ' Sampling every third pixel keeps the checks quick yet still covers both sides of any
        ' wrap seam.
        For y As Integer = 0 To b.Height - 1 Step 3
            For x As Integer = 0 To b.Width - 1 Step 3
                ' Lossy formats smear the hard edge where the canvas wraps; those pixels are left out.
                If tol > 0 AndAlso ({62, 63, 0, 1}.Contains(((x0 + x) Mod 64 + 64) Mod 64) Or {46, 47, 0, 1}.Contains(((y0 + y) Mod 48 + 48) Mod 48)) Then Continue For
                Dim want As Color = Expected(x0 + x, y0 + y, f), got As Color = b.GetPixel(x, y)
                ' CInt turns the Byte differences into Integers, so a pixel darker or brighter
                ' than expected yields a plain signed difference.
                Assert.True(Math.Abs(CInt(want.R) - got.R) <= tol AndAlso Math.Abs(CInt(want.G) - got.G) <= tol AndAlso Math.Abs(CInt(want.B) - got.B) <= tol,
                            $"pixel ({x},{y}) of the crop at ({x0},{y0}): {got} for {want}")
            Next
        Next
    End Sub

    Private Function Member(name As String) As MemberInfo
        ' The first member with that name is used; an unknown name fails with an index error
        ' rather than returning Nothing.
        Return GetType(Main).GetMember(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)(0)
    End Function

    Private Function [Get](name As String) As Object
        Dim m As MemberInfo = Member(name)
        ' Fields and properties are both readable; any other member kind fails the DirectCast.
        Return If(TypeOf m Is FieldInfo, DirectCast(m, FieldInfo).GetValue(app), DirectCast(m, PropertyInfo).GetValue(app))
    End Function

    Private Sub [Set](name As String, value As Object)
        ' Only fields can be written this way.
        DirectCast(Member(name), FieldInfo).SetValue(app, value)
    End Sub

    Private Function Run(name As String, ParamArray args() As Object) As Object
        ' The method is chosen by name and argument count, so two overloads with the same count
        ' would pick whichever reflection lists first.
        Dim m As MethodInfo = GetType(Main).GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).
            First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Return m.Invoke(app, args)
    End Function

    Private Sub Click(handler As String)
        ' The sender passed to the handler is app itself, as it would be for the form's own
        ' controls.
        Run(handler, app, EventArgs.Empty)
    End Sub

    Private Sub Mouse(what As String, x As Integer, y As Integer, Optional button As MouseButtons = MouseButtons.Left)
        ' The call goes straight to Main's protected OnMouseDown/OnMouseMove/OnMouseUp, with a
        ' click count of 1, in form client coordinates.
        Run("On" & what, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    Private Shared Sub Pump(until As Func(Of Boolean), Optional seconds As Integer = 60)
        Dim clock As Stopwatch = Stopwatch.StartNew()
        ' DoEvents keeps the message loop running, so timers and posted work on the window thread
        ' make progress while the test waits; the wait fails after the given seconds.
        Do Until until()
            Assert.True(clock.Elapsed.TotalSeconds < seconds, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Answers the next dialog of type T that the program shows.</summary>
    Private Shared Sub Answer(Of T As Form)(reply As Action(Of T))
        ' A WinForms timer ticks on the UI thread even while a modal dialog runs its own loop, so
        ' this routine must be called before the click that opens the dialog blocks.
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If dialog Is Nothing Then Return
                                   ' The timer is disposed before reply runs, so each call answers
                                   ' exactly one dialog.
                                   timer.Dispose()
                                   reply(dialog)
                               End Sub
        timer.Start()
    End Sub

    Private Function Screens() As List(Of OutputScreen)
        ' This is a snapshot list, so later changes to ScreenCollection do not show in it.
        Return app.ScreenCollection.Cast(Of OutputScreen)().ToList()
    End Function

    Private Function AddScreen(name As String, x As Integer, y As Integer, w As Integer, h As Integer) As OutputScreen
        Dim s As New OutputScreen(name) With {.Location = New Point(x, y), .Size = New Size(w, h)}
        ' Regions are keyed by name in the collection, so a second region with the same name would
        ' be refused.
        app.ScreenCollection.Add(s, name)
        Return s
    End Function

    ''' <summary>An image sequence export to out, waited for until the window is given back.</summary>
    Private Sub Export(format As String)
        app.cmbFormat.Text = format
        Run("ExportImageSequence", out)
        ' The export runs on in the background, so the test waits until the program unfreezes the
        ' UI.
        Pump(Function() Not CBool([Get]("UIFrozen")))
    End Sub

    ''' <summary>A 3-frame video of the sequence. The player hands its frames to the thread that starts it,
    ''' through that thread's context: the window's, as in the program.</summary>
    Private Function Video() As String
        ' The window-thread context has to be installed on the test thread before the player is
        ' started on it.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim file As String = Path.Combine(dir, "video.avi")
        ' FFV1 with bgr0 is lossless, so the decoded frames equal the PNGs pixel for pixel and
        ' crops can be checked with tol = 0.
        Using ffmpeg As Process = Process.Start(New ProcessStartInfo("ffmpeg", $"-v error -framerate 25 -i ""{seq}/frame_%d.png"" -c:v ffv1 -pix_fmt bgr0 ""{file}""") With {.UseShellExecute = False})
            ffmpeg.WaitForExit()
        End Using
        Return file
    End Function

    Private Shared Function Probe(file As String) As String
        Dim info As New ProcessStartInfo("ffprobe", $"-v error -count_frames -show_entries stream=codec_name,pix_fmt,width,height,r_frame_rate,nb_read_frames -of csv=p=0 ""{file}""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using ffprobe As Process = Process.Start(info)
            ' Only the first CSV line (the first stream) is kept, with its trailing comma removed;
            ' for example, "mpeg2video,32,16,yuv420p,30/1,7".
            Return ffprobe.StandardOutput.ReadToEnd().Split(ChrW(10))(0).Trim().TrimEnd(","c)
        End Using
    End Function

    ''' <summary>The blue of each frame of a video, the frame scaled to one pixel.</summary>
    Private Shared Function Blues(file As String) As Byte()
        Dim info As New ProcessStartInfo("ffmpeg", $"-v error -i ""{file}"" -vf scale=1:1 -f rawvideo -pix_fmt rgb24 -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using ffmpeg As Process = Process.Start(info), data As New MemoryStream()
            ffmpeg.StandardOutput.BaseStream.CopyTo(data)
            ' rgb24 gives 3 bytes per 1x1 frame, and index Mod 3 = 2 keeps the blue of each; since
            ' blue is uniform across a frame, frame f gives about 40f.
            Return data.ToArray().Where(Function(b, i) i Mod 3 = 2).ToArray()
        End Using
    End Function
#End Region

    <Fact>
    Public Sub NewProject_SetsTheCanvasAndClearsTheRegions()
        ' A region added first lets the test check that a new project drops it.
        AddScreen("A", 0, 0, 16, 8)
        ' The answer is queued before the click, because the click blocks on the modal dialog.
        Answer(Of NewProjectDialog)(Sub(d)
                                        d.numW.Value = 640
                                        d.numH.Value = 480
                                        d.btnStart.PerformClick()
                                    End Sub)
        Click("NewToolStripMenuItem_Click")
        Assert.Equal(New Size(640, 480), app.ScreenSize)
        Assert.Empty(Screens())
        Assert.Equal(0.5, app.Zoomfactor)
    End Sub

    <Fact>
    Public Sub LoadImageSequence_CountsEveryFrameBmpsToo()
        ' LoadImgSeq counts the three PNGs the constructor wrote.
        Run("LoadImgSeq", seq)
        Assert.Equal("3", app.VFrames)
        Assert.Equal(New Size(64, 48), DirectCast([Get]("SourceImg"), Bitmap).Size)
        Dim bmps As String = Path.Combine(dir, "bmps")
        Directory.CreateDirectory(bmps)
        ' Four BMP frames show that BMPs are counted like PNGs, and the count is reported as text.
        For f As Integer = 0 To 3
            Picture(f).Save(Path.Combine(bmps, f & ".bmp"), Imaging.ImageFormat.Bmp)
        Next
        Run("LoadImgSeq", bmps)
        Assert.Equal("4", app.VFrames)
        Assert.Equal("64x48 | 4 Frames", app.VResolution)
    End Sub

    <Fact>
    Public Sub LoadStill_ExportsAsOneFrameAndComesBackWithItsProject()
        Dim still As String = Path.Combine(seq, "frame_2.png")
        Run("LoadImgStill", still)
        Assert.Equal("1", app.VFrames)
        ' A 16x16 region at (56, 40) runs past both edges of the 64x48 canvas and wraps to columns
        ' 56..63 and 0..7 and rows 40..47 and 0..7.
        AddScreen("S", 56, 40, 16, 16)
        Export("PNG 24bit")
        ' The output file takes its frame number from the still's name, frame_2, and its content
        ' matches frame 2 (blue 80).
        AssertCrop(New Bitmap(Path.Combine(out, "S", "Output_frame_2.png")), 56, 40, 2)
        app.SaveProject(Path.Combine(dir, "still.vsp"))
        ' Loading the sequence first changes VFrames, so the asserts below prove that the project
        ' restored the still.
        Run("LoadImgSeq", seq)
        app.LoadProject(Path.Combine(dir, "still.vsp"), True)
        Assert.Equal("1", app.VFrames)
        Assert.Equal(still, app.ImageFilePath)
    End Sub

    <Fact>
    Public Sub LoadVideo_ReadsSizeRateAndFrames()
        Run("LoadVideoFile", Video())
        ' The file is 64x48, was written at 25 fps and has 3 frames.
        Assert.Equal("64x48@25fps | 3 Frames", app.VResolution)
    End Sub

    <Fact>
    Public Sub PlayPauseStop_DriveThePlayer()
        Run("LoadVideoFile", Video())
        Click("btnPlay_Click")
        ' R = 4x gives 40 at (10, 10) in every frame, so this waits until the first decoded frame
        ' has reached SourceImg.
        Pump(Function() DirectCast([Get]("SourceImg"), Bitmap).GetPixel(10, 10).R = 40)
        Click("btnPause_Click")
        Assert.True(CBool([Get]("PausePlayback")))
        Assert.False(app.ClockGen1.Enabled)
        Click("btnPlay_Click")
        ' After resuming, the wait is for blue 80, i.e. frame 2 at pixel (10, 10).
        Pump(Function() DirectCast([Get]("SourceImg"), Bitmap).GetPixel(10, 10).B = 80)
        Click("btnStop_Click")
        Assert.False(app.ClockGen1.Enabled)
        Assert.False(CBool([Get]("PausePlayback")))
    End Sub

    <Fact>
    Public Sub CreateRegion_ByDragSnapsTo16By8_ByPresetAtTheClick()
        Run("LoadImgSeq", seq)
        ' At 100% zoom, screen offsets from SourceLoc equal canvas pixels, which makes the
        ' expected positions easy to trace.
        app.ToolStripComboBox1.Text = "100%"
        Click("ToolStripComboBox1_Changed")
        Dim origin As Point = DirectCast([Get]("SourceLoc"), Point)
        Click("CustomSizeToolStripMenuItem_Click")
        Mouse("MouseDown", origin.X + 4, origin.Y + 2)
        Mouse("MouseMove", origin.X + 60, origin.Y + 40)
        Mouse("MouseUp", origin.X + 60, origin.Y + 40)
        Click("X64ToolStripMenuItem_Click")
        Mouse("MouseDown", origin.X + 10, origin.Y + 20)
        Mouse("MouseUp", origin.X + 10, origin.Y + 20)
        Dim r As List(Of OutputScreen) = Screens()
        Assert.Equal(New Point(4, 2), r(0).Location)
        ' The drag from (4, 2) to (60, 40) keeps its start point, and its size is only required to
        ' be a positive multiple of 16x8.
        Assert.True(r(0).Size.Width > 0 And r(0).Size.Width Mod 16 = 0 And r(0).Size.Height > 0 And r(0).Size.Height Mod 8 = 0, r(0).Size.ToString())
        ' The preset places a 128x64 region with its corner at the clicked canvas point (10, 20).
        Assert.Equal(New Rectangle(10, 20, 128, 64), New Rectangle(r(1).Location, r(1).Size))
        ' After the second region is added, its generated name is the one shown in the list.
        Assert.Equal("Output1", app.ComboBox1.Text)
    End Sub

    <Fact>
    Public Sub MoveRegion_PanAndZoom()
        Run("LoadImgSeq", seq)
        app.ToolStripComboBox1.Text = "100%"
        Click("ToolStripComboBox1_Changed")
        Dim s As OutputScreen = AddScreen("A", 8, 8, 16, 16)
        Run("UpdateCombobox")
        Dim origin As Point = DirectCast([Get]("SourceLoc"), Point)
        Click("MoveToolStripButton2_Click")
        Mouse("MouseDown", origin.X + 10, origin.Y + 10)
        Mouse("MouseMove", origin.X + 30, origin.Y + 15)
        Mouse("MouseUp", origin.X + 30, origin.Y + 15)
        ' The drag moves by (20, 5), so the region at (8, 8) ends at (28, 13), and the X box
        ' follows.
        Assert.Equal(New Point(28, 13), s.Location)
        Assert.Equal("28", app.ToolStripTextBoxXpos.Text)
        Click("DragToolStripButton3_Click")
        Mouse("MouseDown", 100, 100)
        Mouse("MouseMove", 140, 90)
        Mouse("MouseUp", 140, 90)
        ' The pan drag from (100, 100) to (140, 90) shifts the view by (+40, -10).
        Assert.Equal(40, app.Xoffset)
        Assert.Equal(-10, app.Yoffset)
        app.ToolStripComboBox1.Text = "200%"
        Click("ToolStripComboBox1_Changed")
        Assert.Equal(2.0, app.Zoomfactor)
        ' A zoom change resets the pan.
        Assert.Equal(0, app.Xoffset)
    End Sub

    <Fact>
    Public Sub EditRegion_NamePositionSize_RefusesNamesNoFileCanHold()
        Dim a As OutputScreen = AddScreen("A", 0, 0, 16, 8), b As OutputScreen = AddScreen("B", 0, 0, 16, 8)
        Run("UpdateCombobox")
        app.ComboBox1.SelectedIndex = 0
        Dim enter As New KeyEventArgs(Keys.Enter)
        ' Each tuple holds the box, the handler name part and the text entered; Enter commits it.
        For Each edit In {(app.ToolStripTextBoxName, "Name", "Left"), (app.ToolStripTextBoxXpos, "Xpos", "-30"), (app.ToolStripTextBoxYpos, "Ypos", "12"),
                          (app.ToolStripTextBoxWidth, "Width", "70"), (app.ToolStripTextBoxHeight, "Height", "45")}
            edit.Item1.Text = edit.Item3
            Run("ToolStripTextBox" & edit.Item2 & "_KeyDown", app, enter)
        Next
        ' The width of 70 and height of 45 are stored as 64 and 40, the multiples of 16 and 8
        ' below them; the negative x is kept.
        Assert.Equal(New Rectangle(-30, 12, 64, 40), New Rectangle(a.Location, a.Size))
        Assert.Equal("Left", a.Name)
        Assert.Equal("Left", app.ComboBox1.Items(0))
        ' A name with a slash, the name of the other region, or blanks only is refused, and the
        ' box reverts to the current name.
        For Each refused In {"bad/name", "B", "   "}
            app.ToolStripTextBoxName.Text = refused
            Run("ToolStripTextBoxName_KeyDown", app, enter)
            Assert.Equal("Left", a.Name)
            Assert.Equal("Left", app.ToolStripTextBoxName.Text)
        Next
        ' Selecting in the list marks that region alone as selected and loads its name into the
        ' box.
        app.ComboBox1.SelectedIndex = 1
        Assert.True(b.Selected)
        Assert.False(a.Selected)
        Assert.Equal("B", app.ToolStripTextBoxName.Text)
        ' With no region picked in the list the fields change none, by Enter or by leaving the box.
        app.ComboBox1.SelectedIndex = -1
        Dim resized() As Size = {a.ReSize, b.ReSize}
        ' Every position, size and resize box is tried both by Enter and by Validated, with no
        ' region selected.
        For Each edit In {(app.ToolStripTextBoxXpos, "ToolStripTextBoxXpos"), (app.ToolStripTextBoxYpos, "ToolStripTextBoxYpos"), (app.ToolStripTextBoxWidth, "ToolStripTextBoxWidth"),
                          (app.ToolStripTextBoxHeight, "ToolStripTextBoxHeight"), (app.RszWidthToolStripTextBox, "RszToolStripTextBoxWidth"), (app.RszHeightToolStripTextBox, "RszToolStripTextBoxHeight")}
            edit.Item1.Text = "96"
            Run(edit.Item2 & "_KeyDown", app, enter)
            Run(edit.Item2 & "_Validated", app, EventArgs.Empty)
        Next
        Assert.Equal(New Rectangle(-30, 12, 64, 40), New Rectangle(a.Location, a.Size))
        Assert.Equal(New Rectangle(0, 0, 16, 8), New Rectangle(b.Location, b.Size))
        Assert.Equal(resized, {a.ReSize, b.ReSize})
    End Sub

    <Fact>
    Public Sub AlignLayouts_PlaceTheRegions()
        ' The align layouts below are traced against a 640x480 canvas.
        app.ScreenSize = New Size(640, 480)
        Answer(Of AlignOutputsDialog)(Sub(d)
                                          d.numW.Value = 160
                                          d.numH.Value = 120
                                          d.numCount.Value = 3
                                          d.btnStart.PerformClick()
                                      End Sub)
        Click("AlignOutputsToolStripMenuItem_Click")
        ' Three 160-wide regions spread across 640 with equal gaps of 80: x 0, 240, 480.
        Assert.Equal({0, 240, 480}, Screens().Select(Function(s) s.Location.X).ToArray())
        Click("ClearAllOutputsToolStripMenuItem_Click")
        Answer(Of AlignOutputsPanoramaDialog)(Sub(d)
                                                  d.numCount.Value = 4
                                                  d.numOverlap.Value = 20
                                                  d.btnStart.PerformClick()
                                              End Sub)
        Click("AlignPanorama360OutputToolStripMenuItem_Click")
        ' Four panorama slices 160 apart; each is 640 / 4 + 20 overlap = 180 wide and 480 high.
        Assert.Equal({0, 160, 320, 480}, Screens().Select(Function(s) s.Location.X).ToArray())
        Assert.Equal(New Size(180, 480), Screens()(3).Size)
        Click("ClearAllOutputsToolStripMenuItem_Click")
        Answer(Of AlignOutputsOverlapDialog)(Sub(d)
                                                 d.numW.Value = 200
                                                 d.numCount.Value = 3
                                                 d.btnStart.PerformClick()
                                             End Sub)
        Click("AlignOutputsWithOverlapToolStripMenuItem_Click")
        Assert.Equal({0, 150, 300}, Screens().Select(Function(s) s.Location.X).ToArray())
        Click("ClearAllOutputsToolStripMenuItem_Click")
        Answer(Of AlignOutputDialog)(Sub(d)
                                         d.numCountX.Value = 2
                                         d.numCountY.Value = 2
                                         d.btnStart.PerformClick()
                                     End Sub)
        Click("AlignOutputsCountToFitScreenToolStripMenuItem_Click")
        ' Two by two regions fill the canvas in 320x240 cells, listed row by row.
        Assert.Equal({New Point(0, 0), New Point(320, 0), New Point(0, 240), New Point(320, 240)}, Screens().Select(Function(s) s.Location).ToArray())
    End Sub

    <Fact>
    Public Sub ClearRegions_ByMenuAndByTheCanvasDeleteKey()
        AddScreen("A", 0, 0, 16, 8)
        AddScreen("B", 0, 0, 16, 8)
        Run("UpdateCombobox")
        ' The Delete key on the canvas box removes a single region, here B.
        Run("TextBoxDummy_KeyDown", app.TextBoxDummy, New KeyEventArgs(Keys.Delete))
        Assert.Equal({"A"}, Screens().Select(Function(s) s.Name).ToArray())
        Click("ResetAllOutputRegionsToolStripMenuItem_Click")
        Assert.Empty(Screens())
        ' The menu reset empties both the collection and the list.
        Assert.Equal(0, app.ComboBox1.Items.Count)
    End Sub

    ''' <summary>Regions past the right and bottom edges, before the top-left corner and a whole canvas to the left wrap around.</summary>
    <Theory>
    <InlineData("BMP 24bit", ".bmp", False)>
    <InlineData("BMP 32bit", ".bmp", True)>
    <InlineData("PNG 24bit", ".png", False)>
    <InlineData("PNG 32bit", ".png", True)>
    <InlineData("JPEG(HQ)", ".jpg", False)>
    <InlineData("DDS (RGB)", ".dds", True)>
    <InlineData("DDS (RGBA)", ".dds", False)>
    <InlineData("DDS (RGB).snp", ".snp", False)>
    <InlineData("DDS (RGBA).snp", ".snp", True)>
    <InlineData("BMP 24bit.snp", ".snp", False)>
    <InlineData("BMP 32bit.snp", ".snp", True)>
    Public Sub ExportImageSequence_EveryFormat_CutsWrappedRegions(format As String, ext As String, threads As Boolean)
        Run("LoadImgSeq", seq)
        ' The threads flag runs each format once in HighPerformanceMode and once without it.
        app.HighPerformanceMode = threads
        ' Edge runs past the right and bottom edges, Corner starts before (0, 0), and Left lies a
        ' whole canvas to the left, so it wraps back onto x 0..15.
        AddScreen("Edge", 40, 32, 48, 32)
        AddScreen("Corner", -16, -8, 32, 16)
        AddScreen("Left", -64, 8, 16, 8)
        Export(format)
        For Each s As OutputScreen In Screens()
            For f As Integer = 0 To 2
                Dim output As String = Path.Combine(out, s.Name, "Output_frame_" & f & ext)
                Dim picture As Bitmap = Nothing
                Select Case format
                    Case "BMP 24bit", "PNG 24bit", "PNG 32bit", "JPEG(HQ)"
                        picture = New Bitmap(output)
                    Case "BMP 32bit"
                        app.LoadPBbmapFile(picture, output)
                    Case "DDS (RGB)", "DDS (RGBA)"
                        app.LoadDDSFile(picture, output)
                    Case "DDS (RGB).snp", "DDS (RGBA).snp"
                        app.LoadSNPFile(picture, output)
                    Case Else
                        Dim data As Byte() = File.ReadAllBytes(output)
                        Dim type As Byte, w, h, size As Integer
                        PBA.AutoSnpAnalyzeSnappedData(data(0), data.Length, type, w, h, size)
                        ' For .snp made from BMP only the header is checked: type 6 for 32-bit, 3
                        ' for 24-bit, and the region's width and height.
                        Assert.Equal({If(format.Contains("32"), 6, 3), s.Size.Width, s.Size.Height}, {CInt(type), w, h})
                        Continue For
                End Select
                Assert.Equal(s.Size, picture.Size)
                ' Tolerance is 0 for PNG and BMP, 12 for JPEG and 24 for the DDS-based formats.
                AssertCrop(picture, s.Location.X, s.Location.Y, f, If(ext = ".jpg", 12, If(ext = ".png" Or ext = ".bmp", 0, 24)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub ExportImageSequence_TakesTheChosenRangeInNameOrder()
        ' Frames 3 to 9 are copies of frame 0, giving ten frames whose single-digit names sort the
        ' same by name as by number.
        For f As Integer = 3 To 9
            File.Copy(Path.Combine(seq, "frame_0.png"), Path.Combine(seq, "frame_" & f & ".png"))
        Next
        Run("LoadImgSeq", seq)
        AddScreen("A", 0, 0, 64, 48)
        app.StartImageIndex = 4
        app.EndImageIndex = 6
        Export("PNG 24bit")
        ' Indexes 4 to 6 give exactly those three outputs.
        Assert.Equal({"Output_frame_4.png", "Output_frame_5.png", "Output_frame_6.png"},
                     Directory.GetFiles(Path.Combine(out, "A")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        ' A folder without images has nothing to export, and the window comes back.
        Dim empty As String = Path.Combine(dir, "empty")
        Directory.CreateDirectory(empty)
        Run("LoadImgSeq", empty)
        app.StartImageIndex = 0
        Export("PNG 24bit")
        ' With an empty folder the export panel ends hidden again.
        Assert.False(app.PanelExport.Visible)
    End Sub

    <Fact>
    Public Sub CancelExport_StopsTheBatchesAndGivesTheWindowBack()
        ' 58 extra copies make the batch long enough that the cancel lands while it is still
        ' running.
        For f As Integer = 3 To 60
            File.Copy(Path.Combine(seq, "frame_0.png"), Path.Combine(seq, "frame_" & f & ".png"))
        Next
        Run("LoadImgSeq", seq)
        AddScreen("A", 0, 0, 64, 48)
        app.cmbFormat.Text = "PNG 24bit"
        Run("ExportImageSequence", out)
        Click("btnCancelExport_Click")
        Assert.False(CBool([Get]("UIFrozen")))
        Assert.False(app.PanelExport.Visible)
        ' The wait gives any work still running a chance to write more files; at most 10 may
        ' appear.
        Thread.Sleep(1000)
        Assert.InRange(Directory.GetFiles(Path.Combine(out, "A")).Length, 0, 10)
    End Sub

    <Fact>
    Public Sub ExportImageSequencePlusMpeg_WritesOneMpegPerRegionAtTheChosenRate()
        ' Frames 3 to 6 bring the sequence to seven frames, with blues 0 to 240.
        For f As Integer = 3 To 6
            Using frame As Bitmap = Picture(f)
                frame.Save(Path.Combine(seq, "frame_" & f & ".png"), Imaging.ImageFormat.Png)
            End Using
        Next
        AddScreen("A", 8, 8, 32, 16)
        AddScreen("B", 40, 32, 48, 32)
        ' The dialog is answered before the menu click that shows it modally.
        Answer(Of MpegExportDialog)(Sub(d)
                                        d.cmbFrameRate.Text = "30"
                                        d.btnStart.PerformClick()
                                    End Sub)
        Click("ExportImageSequenceToMpegToolStripMenuItem_Click")
        ' The chosen rate of 30 is stored as the frame duration 333333.
        Assert.Equal(333333.0F, CSng([Get]("MPEGFrameRate")))
        Run("LoadImgSeq", seq)
        Export("PNG 24bit")
        ' The MPEG files are written after the images, so the wait is for the last region's file
        ' and the hidden panel.
        Pump(Function() File.Exists(Path.Combine(out, "B.mpg")) AndAlso Not app.PanelExport.Visible)
        Assert.Equal("mpeg2video,32,16,yuv420p,30/1,7", Probe(Path.Combine(out, "A.mpg")))
        ' Each region gets its own MPEG-2 file at 30/1 with all seven frames.
        Assert.Equal("mpeg2video,48,32,yuv420p,30/1,7", Probe(Path.Combine(out, "B.mpg")))
        ' The frames in name order: frame f is blue 40 f.
        Assert.Equal(Enumerable.Range(0, 7), Blues(Path.Combine(out, "A.mpg")).Select(Function(b) CInt(Math.Round(b / 40))))
        ' A region whose video can't be written (a folder holds its name) ends the MPEG step there.
        File.Delete(Path.Combine(out, "A.mpg"))
        File.Delete(Path.Combine(out, "B.mpg"))
        ' A folder named A.mpg stops A's video, and the missing B.mpg shows that the step ended
        ' there.
        Directory.CreateDirectory(Path.Combine(out, "A.mpg"))
        Export("PNG 24bit")
        Pump(Function() Not app.PanelExport.Visible)
        Assert.False(File.Exists(Path.Combine(out, "B.mpg")))
    End Sub

    <Theory>
    <InlineData("RGBA32bit", "bgra", "PNG 24bit")>
    <InlineData("RGB24bit", "bgr24", "BMP 32bit.snp")>
    <InlineData("RGB555", "rgb555le", "DDS (RGB).snp")>
    <InlineData("RGB565", "rgb565le", "PNG 24bit")>
    <InlineData("YUY2", "yuyv422", "PNG 24bit")>
    <InlineData("UYVY", "uyvy422", "PNG 24bit")>
    <InlineData("IYUV", "yuv420p", "PNG 24bit")>
    Public Sub ExportAvi_EachPixelFormat(format As String, pixels As String, colorDepth As String)
        Run("LoadImgSeq", seq)
        AddScreen("A", 40, 32, 48, 32)
        app.cmbFormat.Text = colorDepth
        Run("FillBatches", seq)
        ' Batches are filled and sorted directly before StartLogging, as the export does before
        ' it.
        Run("SortBatches")
        [Set]("m_TrargetOutputFolderVideo", out)
        ' 400000 × 100 ns per frame is 25 fps, which Probe reports as 25/1.
        app.StartLogging(400000, format)
        Assert.Equal($"rawvideo,48,32,{pixels},25/1,3", Probe(Path.Combine(out, "A.avi")))
    End Sub

    <Fact>
    Public Sub ExportFromVideo_ToImagesAndToAvi()
        Run("LoadVideoFile", Video())
        AddScreen("A", 40, 32, 48, 32)
        Export("PNG 24bit")
        For f As Integer = 0 To 2
            ' Frames taken from video are named by a zero-padded index, not by source file names.
            AssertCrop(New Bitmap(Path.Combine(out, "A", "00000" & f & ".png")), 40, 32, f)
        Next
        ' A frame that can't be saved (its region's folder is gone) is given back unlocked.
        Directory.Delete(Path.Combine(out, "A"), True)
        ' With the region's folder gone, the batch reports failure.
        Assert.False(CBool(Run("ProcessBitmapBatchFromVideoToImageSeq")))
        Dim frame As Bitmap = DirectCast([Get]("SourceImg"), Bitmap)
        ' LockBits throws if the bitmap is still locked, so this succeeding shows the failed batch
        ' released it.
        frame.UnlockBits(frame.LockBits(New Rectangle(0, 0, 1, 1), Imaging.ImageLockMode.ReadOnly, frame.PixelFormat))
        [Set]("m_TrargetOutputFolderVideo", out)
        app.StartLoggingFromVideo(400000, "RGB24bit")
        ' This export runs in the background, so the test waits on the ExportingToVideo flag.
        Pump(Function() Not CBool([Get]("ExportingToVideo")))
        Assert.Equal("rawvideo,48,32,bgr24,25/1,3", Probe(Path.Combine(out, "A.avi")))
    End Sub

    ''' <summary>The command-line batch that Multi-Batch starts: settings file, last project, .tmp claims.</summary>
    <Fact>
    Public Sub BatchStart_ExportsTheLastProjectFromTheSettingsFile()
        ' The settings file is read from and written to the working directory, so the test
        ' switches to the program folder and restores the old one in Finally.
        Dim home As String = Path.GetDirectoryName(GetType(Main).Assembly.Location), cwd As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = home
        AddScreen("A", 40, 32, 48, 32)
        app.cmbFormat.Text = "PNG 24bit"
        app.SaveProject(Path.Combine(dir, "batch.vsp"))
        app.SourceImgSeqFolder = seq
        app.TargetOutputFolder = out
        app.SaveSettings()
        ' A .tmp file for frame 1 claims that frame, so the batch must skip it.
        File.WriteAllText(Path.Combine(out, "frame_1.tmp"), "claimed by another instance")
        Try
            ' The argument makes the program run the batch for the last saved project and then
            ' exit; each run gets 120 s.
            Dim info As New ProcessStartInfo("mono", """" & Path.Combine(home, "PandorasBoxSplitter.exe") & """ STARTBATCH_WITH_LASTPROJECT_AND_CONTENT") With {.UseShellExecute = False, .WorkingDirectory = home}
            Using batch As Process = Process.Start(info)
                Assert.True(batch.WaitForExit(120000))
            End Using
            ' Without its last project the batch has nothing to export and ends all the same.
            File.Move(Path.Combine(dir, "batch.vsp"), Path.Combine(dir, "moved.vsp"))
            Using batch As Process = Process.Start(info)
                Assert.True(batch.WaitForExit(120000))
            End Using
        Finally
            File.Delete(Path.Combine(home, "SplitterSettings.dat"))
            Environment.CurrentDirectory = cwd
        End Try
        ' Only frames 0 and 2 are written, and the batch leaves its own frame_0.tmp behind.
        Assert.Equal({"Output_frame_0.png", "Output_frame_2.png"}, Directory.GetFiles(Path.Combine(out, "A")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray())
        Assert.True(File.Exists(Path.Combine(out, "frame_0.tmp")))
        app.LoadSettings()
        Assert.Equal(Path.Combine(dir, "batch.vsp"), app.LastOpenedSavedFileName)
    End Sub

    ''' <summary>Every stored revision still loads; saving writes Rev 41, which loads back whole.</summary>
    <Fact>
    Public Sub ProjectFiles_LoadEveryRevisionAndSaveRev41()
        ' A region is five lines: name, x, y, width, height.
        Dim region As String = "R" & vbLf & "-8" & vbLf & "16" & vbLf & "32" & vbLf & "24" & vbLf
        ' These are the ten MPEG settings in dialog order, ending with the bitrate 9000.
        Dim mpeg As String = String.Join(vbLf, {"30", "DVD", "Main", "High", "12", "1", "Low", "16", "Off", "9000"}) & vbLf
        Dim files As New Dictionary(Of String, String) From {
            {"0", "2" & vbLf & "1" & vbLf & region},
            {"Rev 8", "Rev 8" & vbLf & "1" & vbLf & region & mpeg.Replace("1" & vbLf & "Low", "1" & vbLf & "x" & vbLf & "Low")},
            {"Rev 12", "Rev 12" & vbLf & "1" & vbLf & region & mpeg},
            {"Rev 26", "Rev 26" & vbLf & "1" & vbLf & region & mpeg & "True" & vbLf & seq & vbLf & vbLf & "FromImageSequence" & vbLf},
            {"Rev 28", "Rev 28" & vbLf & "1" & vbLf & region & "True" & vbLf & "32" & vbLf & "16" & vbLf & mpeg & "False" & vbLf & seq & vbLf & vbLf & "FromImageSequence" & vbLf}}
        For Each rev In files
            Dim file As String = Path.Combine(dir, "p.vsp")
            ' Project files are UTF-16, which Encoding.Unicode writes.
            IO.File.WriteAllText(file, rev.Value, Text.Encoding.Unicode)
            app.LoadProject(file, True)
            Dim r As OutputScreen = Assert.Single(Screens())
            Assert.Equal(New Rectangle(-8, 16, 32, 24), New Rectangle(r.Location, r.Size))
            If rev.Key <> "0" Then Assert.Equal("9000", PandorasBoxSplitter.My.MyProject.Forms.MpegExportDialog.txtBitrate.Text)
            If rev.Key.StartsWith("Rev 2") Then Assert.Equal("3", app.VFrames)
            If rev.Key = "Rev 28" Then Assert.Equal(New Size(32, 16), r.ReSize)
        Next
        ' A save that can't be written (here onto a folder) says so.
        Dim told As Boolean = False
        Answer(Of Form)(Sub(d)
                            told = True
                            d.Close()
                        End Sub)
        ' With ShowGui on, the failure is shown in a window, which Answer(Of Form) closes and
        ' records.
        app.ShowGui = True
        app.SaveProject(dir)
        app.ShowGui = False
        Assert.True(told)
        app.cmbFormat.Text = "DDS (RGBA)"
        app.SaveProject(Path.Combine(dir, "saved.vsp"))
        ' A save always writes the Rev 41 header, whatever the file was loaded from.
        Assert.Equal("Rev 41", File.ReadAllLines(Path.Combine(dir, "saved.vsp"), Text.Encoding.Unicode)(0))
        app.cmbFormat.Text = "PNG 24bit"
        app.LoadProject(Path.Combine(dir, "saved.vsp"), True)
        ' The format was changed after saving, so this check shows that loading restored it.
        Assert.Equal("DDS (RGBA)", app.cmbFormat.Text)
        Assert.True(Screens()(0).EnableResize)
        Assert.Equal(Main.OutputModes.FromImageSequence, app.OutputMode)
        Assert.Equal("3", app.VFrames)
        ' A load that can't be read (here a folder) says so too.
        told = False
        Answer(Of Form)(Sub(d)
                            told = True
                            d.Close()
                        End Sub)
        app.ShowGui = True
        app.LoadProject(dir)
        app.ShowGui = False
        Assert.True(told)
    End Sub

End Class
