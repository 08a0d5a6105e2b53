Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Each test runs its body through Ui, on the one thread that owns Main, and most start from
''' NewPatchOf, which leaves a fresh patch at zoom 10. At that zoom one patch cell is 10 pixels, so
''' a mouse point (x, y) falls in cell (x \ 10, y \ 10); the coordinates in the mouse tests are
''' chosen with that in mind. Fixtures come from MakeFixture, where each pixel takes three channels,
''' and dialogs are answered by Answer until EndAnswers stops its timer.
''' </summary>
Public Class PatcherJobs

    ''' <summary>
    ''' A round trip through the .pbx format. It sets every fixture field that has no default, plus
    ''' the broadcast list, a background image and the zoom, then checks each after loading. A
    ''' second save of the loaded patch must match the first.
    ''' </summary>
    <Fact>
    Public Sub SavedPatchLoadsBackAsItWasSaved()
        Ui(Sub()
               ' The patch is 40 x 20, so the 4 x 2 Bar at (3, 2) and the 8 x 8 Tile at (20, 5)
               ' both lie inside it.
               NewPatchOf(40, 20)
               Dim bar = Place(MakeFixture("Bar", 4, 2, True), 3, 2)
               bar.Rotation = 90
               bar.MapPosition = New PointF(10.5F, 4)
               bar.DrawingSize = New SizeF(8, 4)
               bar.StartAddress = 100
               bar.ArtnetSubnet = 1
               bar.ArtnetDMXUniverse = 3
               bar.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
               bar.KiSync = True
               bar.ArtnetAdapter = "eth9"
               bar.StaticDMXValues = "0,255" & vbLf & "5,128"
               bar.SetPixelInfo("2,1", 0, 0, 0)
               Place(MakeFixture("Tile", 8, 8, False), 20, 5)
               M.KiNetBroadCastList.Clear()
               M.KiNetBroadCastList.Add("eth9", "10.0.0.255")
               Dim bg = TempFile(".png")
               ' A real 4 x 4 PNG, so that loading can rebuild BGimage from BGimagepath.
               Using b As New Bitmap(4, 4)
                   b.Save(bg, Imaging.ImageFormat.Png)
               End Using
               M.BGimagepath = bg
               M.cbxBG.Checked = True
               M.numZoom.Value = 3

               Dim first = TempFile(".pbx")
               SavePatchFile.SavePatchData(first)
               ' The patch is cleared first, so everything checked afterwards must come from the
               ' file and not from objects left in memory.
               LoadPatchFile.CreateNewPatch()
               Assert.Empty(M.DMXPatchList)
               LoadPatchFile.LoadPatchByFileName(first)

               Assert.Equal({40, 20, 2}, {M.PatchWidth, M.PatchHeight, M.DMXPatchList.Count})
               ' Patch keys are the DMXPatchListindex values handed out by Place, so the Bar is
               ' key 1 and the Tile is key 2.
               Dim b2 = M.DMXPatchList(1)
               Assert.Equal({"Test", "Bar", "1"}, {b2.Manufacturer, b2.Name, b2.index})
               Assert.Equal(New PointF(3, 2), b2.Position)
               Assert.Equal(New PointF(10.5F, 4), b2.MapPosition)
               Assert.Equal(New SizeF(8, 4), b2.DrawingSize)
               Assert.Equal(90.0, b2.Rotation)
               Assert.Equal({100, 1, 3}, {b2.StartAddress, b2.ArtnetSubnet, b2.ArtnetDMXUniverse})
               Assert.Equal(DMXFixture.DMXProtocols.KiNetv2, b2.DmxProtocol)
               Assert.True(b2.KiSync)
               Assert.Equal("0,255" & vbLf & "5,128", b2.StaticDMXValues)
               Assert.False(b2.isActive("2,1"))
               ' IDs start at 1 and step by 3, so the third pixel of the top row, (3,1), gets 1 +
               ' 2 * 3 = 7. Switching (2,1) off did not renumber it.
               Assert.Equal(7, b2.GetIDfromPixelInfo("3,1"))
               Assert.False(M.DMXPatchList(2).IsDMXFixture)
               ' Two fixtures were placed, so the next free key is 3, and loading must restore the
               ' counter as well as the list.
               Assert.Equal(3, M.DMXPatchListindex)
               Assert.Equal("10.0.0.255", M.KiNetBroadCastList("eth9"))
               Assert.Equal(3D, M.numZoom.Value)
               Assert.NotNull(M.BGimage)
               Assert.True(M.FixturePixelImageList.ContainsKey("Bar"))
               ' Loading a file makes it the target of the next plain Save.
               Assert.Equal(first, SavePatchFile.LastSaveFileName)

               ' Written again, the loaded patch gives the same file up to the thumbnail.
               Dim second = TempFile(".pbx")
               SavePatchFile.SavePatchData(second)
               ' The text before the thumbnail marker is compared; the thumbnail that follows is
               ' left out of the match.
               Dim upToThumbnail = Function(f As String) IO.File.ReadAllText(f).Split({"[BEGIN_THUMBNAIL_DATA]"}, StringSplitOptions.None)(0)
               ' If both saves give the same text, no saved field was lost or changed on load.
               Assert.Equal(upToThumbnail(first), upToThumbnail(second))
           End Sub)
    End Sub

    ''' <summary>
    ''' A file that starts out like a patch but breaks early must fail to load and leave the current
    ''' patch as it was.
    ''' </summary>
    <Fact>
    Public Sub LoadRefusesAFileThatIsNoPatchAndKeepsThePatch()
        Ui(Sub()
               NewPatchOf(40, 20)
               Place(MakeFixture("Bar", 4, 2, True), 3, 2)
               Dim bad = TempFile(".pbx")
               ' The header is followed by a line "x" where a number would be read, so parsing
               ' throws partway through the file.
               IO.File.WriteAllText(bad, "Revision:" & vbLf & "93" & vbLf & "10" & vbLf & "10" & vbLf & "1" & vbLf & "x" & vbLf)
               Assert.ThrowsAny(Of Exception)(Sub() LoadPatchFile.LoadPatchByFileName(bad))
               ' The Bar placed before the load is still the only fixture, and the width is still
               ' 40, so nothing was cleared before the bad data was found.
               Assert.Equal(1, M.DMXPatchList.Count)
               Assert.Equal(40, M.PatchWidth)
           End Sub)
    End Sub

    ''' <summary>
    ''' The CSV export writes PixelPatch.csv next to the program. Each patch cell has R, G, B and W
    ''' rows, and the file ends with a blank line.
    ''' </summary>
    <Fact>
    Public Sub ExportMatrixWritesTheCsvPatch()
        Ui(Sub()
               NewPatchOf(10, 5)
               ' With a 10-wide patch and 1-based pixel numbers, the Bar's cells (3,2) and (4,2)
               ' are pixels 2 * 10 + 3 + 1 = 24 and 25.
               Dim bar = Place(MakeFixture("Bar", 2, 1, True), 3, 2)
               bar.StartAddress = 10
               bar.ArtnetDMXUniverse = 1
               ' With StartAddress 10 and universe 1, the static offset 0 comes out in the Fi: row
               ' as channel 10 at level 200. The pixel rows then run 10 to 15, three per pixel,
               ' and each W row is written as zeros.
               bar.StaticDMXValues = "0,200"
               ExportCsvPatch.ExportToCSV()
               Dim text = Lines(Path.Combine(Application.StartupPath, "PixelPatch.csv"))
               Assert.Equal({"Width;10;;;;", "Height;5;;;;", "Pixel;Colour;Subnet;ID;DMX;INV", "DP:Art-Net", "IP:2.255.255.255", "Fi:1;0;10;200",
                             "24;R;0;1;10;0", "24;G;0;1;11;0", "24;B;0;1;12;0", "24;W;0;0;0;0",
                             "25;R;0;1;13;0", "25;G;0;1;14;0", "25;B;0;1;15;0", "25;W;0;0;0;0", ""}, text)
           End Sub)
    End Sub

    ''' <summary>
    ''' Sync is switched on for the KiNet V2 fixtures in the selection only. The hub list shared
    ''' across GenerateFixtureString calls makes sure only one fixture per adapter writes the frame.
    ''' </summary>
    <Fact>
    Public Sub KiNetSyncWritesOneHubPerAdapter()
        Ui(Sub()
               NewPatchOf(10, 5)
               M.KiNetBroadCastList.Clear()
               ' The adapter maps to a broadcast address here, and that address must appear in the
               ' fixture string of the first synced fixture.
               M.KiNetBroadCastList.Add("eth9", "10.0.0.255")
               Dim a = Place(MakeFixture("Bar", 1, 1, True), 0, 0)
               Dim b = Place(MakeFixture("Bar", 1, 1, True), 2, 0)
               Dim c = Place(MakeFixture("Bar", 1, 1, True), 4, 0)
               For Each f In {a, b, c}
                   f.ArtnetAdapter = "eth9"
               Next
               a.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
               b.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2
               SelectOnly(a, b, c)
               M.EnableKiNetSyncForSelectionToolStripMenuItem.PerformClick()
               ' c keeps its default protocol, so the menu item leaves its sync off even though c
               ' is selected.
               Assert.Equal({True, True, False}, {a.KiSync, b.KiSync, c.KiSync})
               Dim hubs As New List(Of String)
               ' Both calls get the same hubs list: a's call adds eth9 to it, so b's call finds
               ' the adapter already taken.
               Dim first = a.GenerateFixtureString(hubs)
               Dim second = b.GenerateFixtureString(hubs)
               Assert.Contains("IP:10.0.0.255" & vbLf & "KiNetFrame:1", first)
               Assert.DoesNotContain("KiNetFrame", second)
               ' This is the line b writes in place of the frame once its adapter is already in
               ' the list.
               Assert.Contains("HWPort:-1", second)
           End Sub)
    End Sub

    ''' <summary>
    ''' The UV map export draws one image pixel per patch cell. Each cell a fixture covers holds a
    ''' code for the map cell it points to, and every other pixel stays white.
    ''' </summary>
    <Fact>
    Public Sub ExportMapCodesMapCellsAtPatchCells()
        Ui(Sub()
               NewPatchOf(10, 5)
               Dim bar = Place(MakeFixture("Bar", 2, 1, True), 3, 2)
               ' The map position differs from the patch position (3, 2), so the codes must be
               ' read from MapPosition while the pixels land at Position.
               bar.MapPosition = New PointF(300, 2)
               Dim png = TempFile(".png")
               Answer(png)
               ExportUVMapBitmap.ExportToMap(True, True)
               EndAnswers()
               Using map As New Bitmap(png)
                   ' Cell (3,2) holds the code for map cell (300, 2), and the next cell (4,2)
                   ' holds the code for (301, 2).
                   Assert.Equal(Color.FromArgb(2, 1, 45, 0).ToArgb(), map.GetPixel(3, 2).ToArgb())
                   Assert.Equal(Color.FromArgb(2, 1, 46, 0).ToArgb(), map.GetPixel(4, 2).ToArgb())
                   ' The Bar covers only x = 3 and 4, so cell (5,2) stays white.
                   Assert.Equal(Color.White.ToArgb(), map.GetPixel(5, 2).ToArgb())
               End Using
               ' Video tiles only: the DMX fixture is left out.
               Dim tiles = TempFile(".png")
               Answer(tiles)
               ' The second argument is False, so DMX fixtures are left out and the Bar's cells
               ' stay white.
               ExportUVMapBitmap.ExportToMap(True, False)
               EndAnswers()
               Using map As New Bitmap(tiles)
                   Assert.Equal(Color.White.ToArgb(), map.GetPixel(3, 2).ToArgb())
               End Using
               ' A fixture reaching past the patch: a message, and no file.
               bar.Position = New PointF(9, 2)
               Dim none = TempFile(".png")
               Answer(none)
               ExportUVMapBitmap.ExportToMap(True, True)
               EndAnswers()
               ' The export stops after the error, so no PNG is written.
               Assert.False(IO.File.Exists(none))
               ' Answered starts with the save dialog's caption, so the error box is the second
               ' dialog answered. M.Enabled being True shows the window was not left disabled
               ' after the error.
               Assert.Equal({"Export Map Error"}, Answered.Skip(1))
               Assert.True(M.Enabled)
           End Sub)

        ' From the menu: started plainly, the map goes nowhere; started by the media server
        ' (create), it is handed over as a saved patch is.
        Ui(Sub()
               NewPatchOf(10, 5)
               Place(MakeFixture("Bar", 2, 1, True), 3, 2)
           End Sub)
        ' The Bar is placed in a separate Ui call, so HandsTheMapOverOnlyIn can run its own two
        ' exports, each in its own Ui call.
        HandsTheMapOverOnlyIn(Startup.StartModes.Create, Sub(file)
                                                             Answer(file)
                                                             M.ExportMapToolStripMenuItem.PerformClick()
                                                             EndAnswers()
                                                         End Sub)
    End Sub

    ''' <summary>
    ''' A remap CSV holds a "Size;w;h" line, a header and then one "PatchX;PatchY;MapX;MapY" row per
    ''' cell. Each row becomes the code of its map cell at its patch cell in a PNG of the CSV's
    ''' size.
    ''' </summary>
    <Fact>
    Public Sub ConvertCsvToMapCodesEachRow()
        Ui(Sub()
               NewPatchOf(10, 5)
               Dim size As Size
               ' LoadCSVRemapFile fills these by reference, and ConvertCSVToMap then reads them
               ' back.
               Dim source As Point() = Nothing, target As Point() = Nothing
               ' Converts a remap CSV of these lines, each in a file of its own, and gives the PNG
               ' path it was saved to.
               Dim Convert = Function(lines As String) As String
                                 Dim csv = TempFile(".csv"), png = TempFile(".png")
                                 IO.File.WriteAllText(csv, lines)
                                 ' Two answers are queued: the open dialog takes the CSV and the
                                 ' save dialog takes the PNG, in that order.
                                 Answer(csv, png)
                                 ExportUVMapBitmap.LoadCSVRemapFile(size, source, target)
                                 ExportUVMapBitmap.ConvertCSVToMap(size, source, target)
                                 EndAnswers()
                                 Return png
                             End Function
               ' The row "0;0;300;2" gives the same code for map cell (300, 2) that the fixture
               ' export produced, so both paths share one encoding.
               Dim coded = Convert("Size;10;5" & vbCrLf & "PatchX;PatchY;MapX;MapY" & vbCrLf & "0;0;300;2" & vbCrLf & "9;4;1;0" & vbCrLf)
               Assert.Equal(New Size(10, 5), size)
               Using map As New Bitmap(coded)
                   Assert.Equal(Color.FromArgb(2, 1, 45, 0).ToArgb(), map.GetPixel(0, 0).ToArgb())
                   Assert.Equal(Color.FromArgb(0, 0, 1, 0).ToArgb(), map.GetPixel(9, 4).ToArgb())
               End Using

               ' A remap of another size than the patch is bounded by its own size: a wider one
               ' codes a row past the patch, a narrower one refuses a row past itself.
               Using map As New Bitmap(Convert("Size;20;8" & vbCrLf & "PatchX;PatchY;MapX;MapY" & vbCrLf & "15;6;1;0" & vbCrLf))
                   ' The image takes the CSV's 20 x 8, not the patch's 10 x 5, which is why row
                   ' (15,6) can be coded at all.
                   Assert.Equal(New Size(20, 8), map.Size)
                   Assert.Equal(Color.FromArgb(0, 0, 1, 0).ToArgb(), map.GetPixel(15, 6).ToArgb())
               End Using
               ' Column 5 lies past the 4-wide remap, so the conversion refuses the row and writes
               ' no file.
               Dim narrow = Convert("Size;4;3" & vbCrLf & "PatchX;PatchY;MapX;MapY" & vbCrLf & "5;0;1;0" & vbCrLf)
               Assert.False(IO.File.Exists(narrow))
               ' Two file dialogs are answered before the error box, so the error is the third
               ' caption.
               Assert.Equal({"Export Map Error"}, Answered.Skip(2))
               Assert.True(M.Enabled)
           End Sub)

        ' From the menu: started plainly, the map goes nowhere; started by the media server
        ' (edit), it is handed over as a saved patch is.
        Dim remap = TempFile(".csv")
        ' The CSV is written outside Ui because the job inside HandsTheMapOverOnlyIn only has to
        ' name it in the open dialog.
        IO.File.WriteAllText(remap, "Size;10;5" & vbCrLf & "PatchX;PatchY;MapX;MapY" & vbCrLf & "0;0;300;2" & vbCrLf)
        Ui(Sub() NewPatchOf(10, 5))
        HandsTheMapOverOnlyIn(Startup.StartModes.Edit, Sub(file)
                                                           Answer(remap, file)
                                                           M.ConvertCSVToReMapFXToolStripMenuItem.PerformClick()
                                                           EndAnswers()
                                                       End Sub)
    End Sub

    ''' <summary>
    ''' The patch and the map are each saved as an image of the patch size. The fixture is drawn at
    ''' its patch cell in one image and at its map cell in the other.
    ''' </summary>
    <Fact>
    Public Sub SavePatchAndMapAsImages()
        Ui(Sub()
               NewPatchOf(60, 30)
               Dim bar = Place(MakeFixture("Bar", 4, 2, True), 3, 2)
               bar.MapPosition = New PointF(30, 15)
               bar.DrawingSize = New SizeF(20, 10)
               bar.MapDrawingSize = New SizeF(20, 10)
               ' The save methods draw from these image lists, not from the fixture itself, so the
               ' Bar's images are put in by hand here.
               M.FixturePixelImageList.Add("Bar", bar.PixelImageOnly)
               M.FixturePixelSelectedImageList.Add("Bar", bar.PixelImageSelectedOnly)
               M.FixtureMapSelectedImageList.Add(bar.MapImageSelectedOnly, "Bar")
               Dim patch = TempFile(".png"), map = TempFile(".png")
               Answer(patch)
               M.SavePatchAsImage()
               Answer(map)
               M.SaveMapAsImage()
               EndAnswers()
               ' The first pixel of the fixture, drawn at its patch cell in one and its map cell in
               ' the other.
               Using p As New Bitmap(patch), m2 As New Bitmap(map)
                   ' The image is 60 x 30, the same as the patch, so one image pixel per cell
                   ' regardless of the zoom on screen.
                   Assert.Equal(New Size(60, 30), p.Size)
                   ' (5,4) lies inside the Bar's 20 x 10 drawing at patch cell (3, 2), and (32,17)
                   ' inside its drawing at map cell (30, 15). Each image has the fixture at one
                   ' place and black at the other.
                   Assert.NotEqual(Color.Black.ToArgb(), p.GetPixel(5, 4).ToArgb())
                   Assert.Equal(Color.Black.ToArgb(), p.GetPixel(32, 17).ToArgb())
                   Assert.NotEqual(Color.Black.ToArgb(), m2.GetPixel(32, 17).ToArgb())
                   Assert.Equal(Color.Black.ToArgb(), m2.GetPixel(5, 4).ToArgb())
               End Using
               ' Saving the images leaves the view's zoom at 10, as NewPatchOf set it.
               Assert.Equal(10D, M.numZoom.Value)
           End Sub)
    End Sub

    ''' <summary>
    ''' Runs the map job (which saves the map it is given), started plainly and then in mode: the
    ''' first map is only written, the second is handed to the stand-in media server.
    ''' </summary>
    Private Sub HandsTheMapOverOnlyIn(mode As Startup.StartModes, job As Action(Of String))
        ' Filled from the listener's reader thread, so it is only read under SyncLock.
        Dim received As New List(Of String)
        Dim server = MediaServer(received)
        Dim plain = TempFile(".png"), sent = TempFile(".png")
        Try
            Ui(Sub()
                   ' With an address set, the program may contact the media server; the first job
                   ' still runs in the mode left by the last reset, None.
                   Startup.PBLocalIP = "127.0.0.1"
                   job(plain)
                   ' The mode changes between the two jobs, so only the second export should reach
                   ' the server.
                   Startup.StartMode = mode
                   job(sent)
               End Sub)
            ' This gives the reader thread time to take in the lines the program sent before the
            ' listener is stopped.
            Threading.Thread.Sleep(500)
        Finally
            ' Resetting the address and mode in Finally keeps a failed test from leaving the
            ' program talking to a server for the tests that follow.
            Ui(Sub()
                   Startup.PBLocalIP = "None"
                   Startup.StartMode = Startup.StartModes.None
               End Sub)
            server.Stop()
        End Try
        Assert.True(IO.File.Exists(plain))
        SyncLock received
            ' The four commands of a single handover, all for the second file, show that the plain
            ' run sent nothing and that the program connects, adds, spreads and disconnects.
            Assert.Equal({"AutoInitializeTCP ""127.0.0.1"" -1 True", "AutoAddContentFromLocalNodeToFolder """ & sent & """",
                          "AutoSpreadResource """ & Path.GetFileName(sent) & """", "AutoUnInitialize"}, received)
        End SyncLock
    End Sub

    ''' <summary>
    ''' A save started in Create mode hands the patch to the server under the project's folder and
    ''' switches to Edit. A second save in Edit asks the server to reload the patch.
    ''' </summary>
    <Fact>
    Public Sub SaveSendsThePatchToTheMediaServer()
        Dim received As New List(Of String)
        Dim server = MediaServer(received)
        Dim file = TempFile(".pbx")
        Try
            Ui(Sub()
                   NewPatchOf(10, 5)
                   Place(MakeFixture("Bar", 2, 1, True), 3, 2)
                   Startup.PBLocalIP = "127.0.0.1"
                   Startup.StartMode = Startup.StartModes.Create
                   Startup.PBStartProjectPath = "Patches"
                   SavePatchFile.SavePatchData(file)
                   ' After the first save the mode is Edit, so the next save takes the Edit path.
                   Assert.Equal(Startup.StartModes.Edit, Startup.StartMode)
                   SavePatchFile.SavePatchData(file)
               End Sub)
            Threading.Thread.Sleep(500)
        Finally
            Ui(Sub()
                   Startup.PBLocalIP = "None"
                   Startup.StartMode = Startup.StartModes.None
                   Startup.PBStartProjectPath = ""
               End Sub)
            server.Stop()
        End Try
        Dim name = Path.GetFileName(file)
        SyncLock received
            ' Both saves use the same file, so the file name is checked with Contains rather than
            ' by an exact line match.
            Assert.Contains(received, Function(l) l.StartsWith("AutoAddContentFromLocalNodeToFolder") AndAlso l.Contains(name) AndAlso l.Contains("Patches"))
            Assert.Contains(received, Function(l) l.StartsWith("AutoSpreadResource") AndAlso l.Contains("Patches\" & name))
            Assert.Contains(received, Function(l) l.StartsWith("AutoReloadAndSpreadResourceByPath") AndAlso l.Contains("Patches"))
        End SyncLock
    End Sub

    ''' <summary>
    ''' A fixture goes into the library and is read back from it. It is then exported to an .mfx
    ''' file, deleted from the library, and restored by importing that file.
    ''' </summary>
    <Fact>
    Public Sub FixtureLibrarySavesLoadsExportsImportsAndDeletes()
        Ui(Sub()
               Dim f = MakeFixture("LibBar", 3, 1, True)
               f.StaticDMXValues = "0,255" & vbLf & "5,128"
               f.SetPixelInfo("2,1", 0, 0, 0)
               SaveFixtureToDisc.SaveFixture(f)
               M.DMXFixturelist.Clear()
               ' The list was cleared just before, so the fixture found here can only have come
               ' from the library folder.
               LoadFixtureFromDisc.LoadFixtures()
               Dim loaded = CType(M.DMXFixturelist("LibBar"), DMXFixture)
               Assert.Equal("0,255" & vbLf & "5,128", loaded.StaticDMXValues)
               Assert.False(loaded.isActive("2,1"))
               ' The 3 x 1 fixture keeps ID 1 + 2 * 3 = 7 on its third pixel, and pixel (2,1)
               ' still loads back as off.
               Assert.Equal(7, loaded.GetIDfromPixelInfo("3,1"))
               ' The library tree groups fixtures under a node per manufacturer, so the fixture
               ' shows up under "Test".
               Assert.Contains(M.trvFixtures.Nodes("Test").Nodes.Cast(Of TreeNode), Function(n) n.Name = "LibBar")

               Dim exported = TempFile(".mfx")
               Answer(exported)
               SaveFixtureToDisc.SaveFixtureToFile(loaded)
               EndAnswers()
               ' Deleting removes the library file; the in-memory list entry is removed by hand on
               ' the next line.
               DeleteFixtureFromDisc.DeleteFixture("LibBar")
               Assert.False(IO.File.Exists(Path.Combine(Library, "LibBar.mfx")))
               M.DMXFixturelist.Remove("LibBar")

               Answer(exported)
               LoadFixtureFromDisc.LoadFromFile()
               EndAnswers()
               ' Importing from the exported file copies the fixture back into the library folder
               ' as well as into the list.
               Assert.True(IO.File.Exists(Path.Combine(Library, "LibBar.mfx")))
               Assert.Equal("0,255" & vbLf & "5,128", CType(M.DMXFixturelist("LibBar"), DMXFixture).StaticDMXValues)
           End Sub)
    End Sub

    ''' <summary>
    ''' The editor shows LF-separated values with CR LF in its text box and gives LF back.
    ''' </summary>
    <Fact>
    Public Sub StaticValuesEditorGivesLinesSeparatedByLf()
        Ui(Sub()
               Dim dlg As New WindowStaticDMXValuesEditor("0,255" & vbLf & "5,128")
               Assert.Equal("0,255" & vbCrLf & "5,128", dlg.txtValues.Text)
               dlg.txtValues.Text = "1,10" & vbCrLf & "2,20"
               Assert.Equal("1,10" & vbLf & "2,20", dlg.StaticDMXValues)
           End Sub)
    End Sub

    ''' <summary>
    ''' The fixture editor paints pixel IDs by mouse, turns and mirrors the fixture, and saves it to
    ''' the library. A fixture made through the New Fixture dialog keeps its protocol in the .mfx,
    ''' while its sync is set on the patch.
    ''' </summary>
    <Fact>
    Public Sub FixtureEditorPaintsIdsAndSavesToTheLibrary()
        Ui(Sub()
               Dim ed = PB_Matrix_Patcher.My.MyProject.Forms.WindowFixtureEditor
               ed.Show()
               ' This sets up a 2 x 1 DMX fixture whose IDs start at 1 and step by 3.
               ed.NewFixture(True, "Test", "Painted", 2, 1, 1, 3, 0, "Art-Net", "8", False)
               ed.btnReset.PerformClick()
               ed.cbxAutoIncr.Checked = True
               ' Cell (2,1) first, then (1,1): IDs run in the order painted.
               For Each cellX In {2, 1}
                   ' Cells are 20 pixels wide, so x = cellX * 20 - 10 is the centre of cell 1 or
                   ' 2. The screen cursor is put on the same point that the raised events carry.
                   Cursor.Position = ed.pbGrid.PointToScreen(New Point(cellX * 20 - 10, 10))
                   Mouse(ed.pbGrid, "Move", cellX * 20 - 10, 10, MouseButtons.None)
                   Mouse(ed.pbGrid, "Down", cellX * 20 - 10, 10)
               Next
               ed.btnSave.PerformClick()
               ' A 2 x 1 fixture turns into 1 x 2; a video tile mirrors.
               ed.btn90CW.PerformClick()
               ' A quarter turn swaps width and height, so 2 x 1 becomes 1 x 2.
               Assert.Equal({1, 2}, {ed.FixtureWidth, ed.FixtureHeight})
               ed.NewFixture(False, "Test", "Tile", 2, 1, 1, 3, 0, "Art-Net", "8", False)
               ed.btnMirrHor.PerformClick()

               ' New Fixture dialog: KiNet V2 with Sync.
               ed.btnNew.PerformClick()
               Dim dlg = PB_Matrix_Patcher.My.MyProject.Forms.WindowNewFixture
               dlg.txtVendor.Text = "Test"
               dlg.txtName.Text = "Synced"
               dlg.cmbDmxProtocol.SelectedItem = "KiNet V2"
               dlg.cbxSync.Checked = True
               dlg.btnOK.PerformClick()
               ed.btnSave.PerformClick()
               ed.Close()
               Dim saved = CType(M.DMXFixturelist("Painted"), DMXFixture)
               ' With auto increment, the first cell painted, (2,1), gets ID 1 and the second,
               ' (1,1), gets 1 + 3 = 4.
               Assert.Equal(4, saved.GetIDfromPixelInfo("1,1"))
               Assert.Equal(1, saved.GetIDfromPixelInfo("2,1"))
               Assert.True(IO.File.Exists(Path.Combine(Library, "Painted.mfx")))

               ' The .mfx keeps the protocol (after 2 x 1 pixels of 6 lines and 13 more), not the sync.
               Assert.Equal(CStr(DMXFixture.DMXProtocols.KiNetv2), Lines(Path.Combine(Library, "Synced.mfx"))(2 * 1 * 6 + 13))
               ' Placed on the patch, it shows KiNet V2 with sync, and the saved patch keeps both.
               NewPatchOf(40, 20)
               ' AddWithMouse clicks at (45, 45), which is cell (4, 4) at zoom 10. Once placed,
               ' the fixture's protocol and sync show in Main's controls.
               AddWithMouse("Synced", "1", "0")
               Assert.Equal("KiNet V2", M.cmbDMXProtocol.Text)
               Assert.True(M.cbxKiSync.Checked)
               Dim pbx = TempFile(".pbx")
               SavePatchFile.SavePatchData(pbx)
               LoadPatchFile.CreateNewPatch()
               LoadPatchFile.LoadPatchByFileName(pbx)
               ' Single fails unless the reload gave back exactly the one fixture placed.
               Dim placed = M.DMXPatchList.Values.Single()
               Assert.Equal(DMXFixture.DMXProtocols.KiNetv2, placed.DmxProtocol)
               Assert.True(placed.KiSync)
           End Sub)
    End Sub

    ''' <summary>Adds the library fixture with the mouse at (45, 45) of the patch, subnet 0.</summary>
    Private Sub AddWithMouse(name As String, startAddress As String, universe As String)
        ' This chooses the library fixture that the next add-mode click places.
        M.CreateFixtureName = name
        M.InputMode = Main.Inputmodes.addItem
        M.txtStartAddress.Text = startAddress
        M.txtSubnet.Text = "0"
        M.txtUniverse.Text = universe
        ' The fixture is added by the down-up pair on Panel1, using the values typed in the boxes
        ' just before.
        Mouse(M.Panel1, "Down", 45, 45)
        Mouse(M.Panel1, "Up", 45, 45)
    End Sub

    ''' <summary>
    ''' In add mode a click places the fixture. In move mode a drag on the map panel moves only its
    ''' map position, and in the single Map view a selection band picks fixtures by their map place.
    ''' </summary>
    <Fact>
    Public Sub MouseAddsThenMovesAFixtureOnTheMap()
        Ui(Sub()
               NewPatchOf(40, 20)
               M.DMXFixturelist.Clear()
               M.DMXFixturelist.Add(MakeFixture("Bar", 4, 2, True), "Bar")
               AddWithMouse("Bar", "10", "2")
               Dim added = M.DMXPatchList.Values.Single()
               ' The click at (45, 45) divides by the cell size of 10 to give cell (4, 4).
               Assert.Equal(New PointF(4, 4), added.Position)
               Assert.Equal({10, 2}, {added.StartAddress, added.ArtnetDMXUniverse})

               ' Move mode on the map (Panel1): the drag moves the map position by whole cells.
               M.InputMode = Main.Inputmodes.moveItem
               ' The Move before the Down lets the handler find the fixture under the point first,
               ' the way a real pointer would arrive there.
               Mouse(M.Panel1, "Move", 55, 55, MouseButtons.None)
               Mouse(M.Panel1, "Down", 55, 55)
               Mouse(M.Panel1, "Move", 85, 75)
               Mouse(M.Panel1, "Up", 85, 75)
               ' The drag of (30, 20) pixels is 3 and 2 cells, so the map position goes from (4,
               ' 4) to (7, 6). The patch position stays at (4, 4).
               Assert.Equal(New PointF(7, 6), added.MapPosition)
               Assert.Equal(New PointF(4, 4), added.Position)
               Assert.Equal("X: 9", M.XStripStatusLabel.Text)

               ' Select mode in the single Map view (Panel1 hidden): a band over the empty map a
               ' panel offset right of the fixture selects nothing, a band over it selects it.
               M.cmbView.SelectedIndex = 2
               M.InputMode = Main.Inputmodes.selectItem
               SelectOnly()
               ' The band's points are given in Main's coordinates. Shifting them by Panel1's left
               ' edge moves the band off the fixture, which shows the map is read from the form's
               ' own origin here.
               Dim offset = M.Panel1.Location.X
               Mouse(M, "Down", 60 + offset, 55)
               Mouse(M, "Move", 120 + offset, 85)
               Mouse(M, "Up", 120 + offset, 85)
               Assert.False(added.Selected)
               Assert.Equal(0, M.selectionCollection.Count)
               ' In pixels, map cell (7, 6) of the 4 x 2 fixture spans x 70 to 110 and y 60 to 80,
               ' so the band from (60, 55) to (120, 85) takes it in.
               Mouse(M, "Down", 60, 55)
               Mouse(M, "Move", 120, 85)
               Mouse(M, "Up", 120, 85)
               Assert.True(added.Selected)
           End Sub)
    End Sub

    ''' <summary>
    ''' Quick Patch gives each clicked fixture the next address, starting from QP_DMXAddress and
    ''' QP_DMXUniverse. A fixture that would pass channel 512 moves to address 1 of the next
    ''' universe.
    ''' </summary>
    <Fact>
    Public Sub QuickPatchAssignsRunningAddresses()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim a = Place(MakeFixture("Bar", 4, 2, True), 2, 2)
               Dim b = Place(MakeFixture("Bar", 4, 2, True), 10, 2)
               M.QP_DMXAddress = 500
               M.QP_DMXUniverse = 4
               ' Answer with no names still clicks OK on the Quick Patch dialog, and its caption
               ' is recorded.
               Answer()
               M.QuickPatchToolStripMenuItem.PerformClick()
               EndAnswers()
               Assert.Equal({"Quick Patch"}, Answered)
               Assert.Equal(Main.Inputmodes.quickpatch, M.InputMode)
               M.cmbView.Text = "Map"
               ' In the Map view (40, 30) falls on a's cells (2..5, 2..3), and (120, 30) on b's
               ' cells (10..13, 2..3).
               Mouse(M, "Down", 40, 30)
               Mouse(M, "Up", 40, 30)
               Mouse(M, "Down", 120, 30)
               Mouse(M, "Up", 120, 30)
               ' 500 + 24 channels passes 512, so the second fixture starts the next universe.
               Assert.Equal({500, 4}, {a.StartAddress, a.ArtnetDMXUniverse})
               ' The 24 channels from 500 run to 523, past 512, so b gets address 1 of universe 5.
               Assert.Equal({1, 5}, {b.StartAddress, b.ArtnetDMXUniverse})

               ' In the Map view a fixture is hit at its map place, not at its patch place; on the
               ' map panel of Patch|Map likewise.
               Dim c = Place(MakeFixture("Bar", 4, 2, True), 20, 10)
               c.MapPosition = New PointF(30, 2)
               Dim before = {c.StartAddress, c.ArtnetDMXUniverse}
               ' (210, 105) is c's patch cell (21, 10). The Map view hits by map place, so nothing
               ' changes.
               Mouse(M, "Down", 210, 105)
               Mouse(M, "Up", 210, 105)
               Assert.Equal(before, {c.StartAddress, c.ArtnetDMXUniverse})
               ' (310, 25) is cell (31, 2) inside c's map place, so c takes the next address: 1 +
               ' 24 = 25 in universe 5.
               Mouse(M, "Down", 310, 25)
               Mouse(M, "Up", 310, 25)
               Assert.Equal({25, 5}, {c.StartAddress, c.ArtnetDMXUniverse})
               M.cmbView.SelectedIndex = 1
               c.MapPosition = New PointF(2, 12)
               ' On Panel1 of Patch|Map, (25, 125) is cell (2, 12), c's new map place, so c gets
               ' 25 + 24 = 49.
               Mouse(M.Panel1, "Down", 25, 125)
               Mouse(M.Panel1, "Up", 25, 125)
               Assert.Equal({49, 5}, {c.StartAddress, c.ArtnetDMXUniverse})
           End Sub)
    End Sub

    ''' <summary>
    ''' The array dialog places a 2 x 2 grid of the chosen fixture and auto-patches it from address
    ''' 1.
    ''' </summary>
    <Fact>
    Public Sub AddArrayPlacesAGridWithAutoPatch()
        Ui(Sub()
               NewPatchOf(40, 20)
               M.DMXFixturelist.Clear()
               M.DMXFixturelist.Add(MakeFixture("Bar", 4, 2, True), "Bar")
               M.CreateFixtureName = "Bar"
               Dim dlg As New WindowNewFixtureArray
               dlg.Show()
               dlg.rb2D.Checked = True
               dlg.numCt2Dx.Value = 2
               dlg.numCt2Dy.Value = 2
               dlg.numSize.Value = 100
               dlg.cbxAutoPatch.Checked = True
               dlg.txtStartAddress.Text = "1"
               dlg.txtUniverse.Text = "0"
               dlg.btnOK.PerformClick()
               Dim placed = M.DMXPatchList.Values.ToList()
               Assert.Equal(4, placed.Count)
               ' Each Bar takes 24 channels, so the addresses run 1, 25, 49, 73 in the order the
               ' grid is placed.
               Assert.Equal({1, 25, 49, 73}, placed.Select(Function(p) p.StartAddress))
               ' The next fixture in the row sits exactly one fixture width (4 cells) to the
               ' right.
               Assert.Equal(placed(0).Position.X + 4, placed(1).Position.X)
           End Sub)
    End Sub

    ''' <summary>
    ''' Ctrl+Z and Ctrl+Y step between the two stored states. After a Delete, the Right arrow
    ''' selects the fixture that is left.
    ''' </summary>
    <Fact>
    Public Sub UndoAndRedoByKeys()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim a = Place(MakeFixture("Bar", 4, 2, True), 2, 2)
               SelectOnly(a)
               ' The state is stored both before and after the move, so undo has a state to go
               ' back to.
               M.StoreToUndoStack()
               a.Position = New PointF(9, 9)
               M.StoreToUndoStack()
               Key(Keys.Control Or Keys.Z)
               Assert.Equal(New PointF(2, 2), a.Position)
               Key(Keys.Control Or Keys.Y)
               Assert.Equal(New PointF(9, 9), a.Position)
               ' With a deleted, the arrow key steps to the fixture that is left.
               Dim b = Place(MakeFixture("Bar", 4, 2, True), 20, 2)
               ' The delete and arrow keys are sent with txtdummy holding focus.
               M.txtdummy.Focus()
               Key(Keys.Delete)
               Key(Keys.Right)
               Assert.True(b.Selected)
           End Sub)
    End Sub

    ''' <summary>
    ''' Pasting keeps the copied fixtures' offsets from the target point, hands out new keys, and
    ''' with auto-patch moves the start address boxes on.
    ''' </summary>
    <Fact>
    Public Sub CopyPasteKeepsOffsetsAndTakesNewKeys()
        Ui(Sub()
               NewPatchOf(40, 20)
               M.DMXFixturelist.Clear()
               M.DMXFixturelist.Add(MakeFixture("Bar", 4, 2, True), "Bar")
               M.CreateFixtureName = "Bar"
               Dim a = Place(MakeFixture("Bar", 4, 2, True), 3, 4)
               Dim b = Place(MakeFixture("Bar", 4, 2, True), 5, 4)
               SelectOnly(a, b)
               M.CopySelection()
               M.CopyTargetLocation = New Point(10, 10)
               ' Auto-patch from 465: the next 24 channels fit at 489 (to 512), the ones after in universe 1.
               M.txtStartAddress.Text = "465"
               M.txtSubnet.Text = "0"
               M.txtUniverse.Text = "0"
               M.cbxAutoPatch.Checked = True
               ' a gets 465 and b gets 489, which ends at 512. The next 24 channels would pass
               ' 512, so the boxes are left at address 1, universe 1.
               M.PasteSelection()
               M.cbxAutoPatch.Checked = False
               Assert.Equal({"1", "1"}, {M.txtStartAddress.Text, M.txtUniverse.Text})
               Assert.Equal(4, M.DMXPatchList.Count)
               ' The pasted fixtures take keys 3 and 4, and the 2-cell gap between a and b is kept
               ' at the target (10, 10).
               Assert.Equal(New PointF(10, 10), M.DMXPatchList(3).Position)
               Assert.Equal(New PointF(12, 10), M.DMXPatchList(4).Position)
               Assert.Equal(5, M.DMXPatchListindex)
           End Sub)
    End Sub

    ''' <summary>
    ''' Apply refuses out-of-range values with one message for each, leaving those fields as they
    ''' were, but still applies the position.
    ''' </summary>
    <Fact>
    Public Sub ApplyChecksArtNetRangesAndTheUniverseEnd()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim a = Place(MakeFixture("Bar", 4, 2, True), 2, 2)
               SelectOnly(a)
               M.txtLocX.Text = "6"
               M.txtStartAddress.Text = "490"
               M.txtSubnet.Text = "16"
               M.txtUniverse.Text = "20"
               Answer()
               M.btnApplyPatch.PerformClick()
               EndAnswers()
               ' 490 + 24 channels passes 512; subnet and universe lie outside 0 to 15.
               Assert.Equal(3, Answered.Count)
               Assert.Equal({0, 0, 0}, {a.StartAddress, a.ArtnetSubnet, a.ArtnetDMXUniverse})
               Assert.Equal(6.0F, a.Position.X)
               M.txtStartAddress.Text = "489"
               M.txtSubnet.Text = "15"
               M.txtUniverse.Text = "15"
               M.btnApplyPatch.PerformClick()
               ' From 489 the 24 channels end exactly at 512, and 15 is the highest subnet and
               ' universe allowed.
               Assert.Equal({489, 15, 15}, {a.StartAddress, a.ArtnetSubnet, a.ArtnetDMXUniverse})
           End Sub)
    End Sub

    <Fact>
    Public Sub AlignHideAndUnhide()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim a = Place(MakeFixture("Bar", 4, 2, True), 2, 2)
               Dim b = Place(MakeFixture("Bar", 4, 2, True), 9, 7)
               SelectOnly(a, b)
               ' The left edge becomes the leftmost selected X, which is a's 2.
               M.AlignLeftToolStripMenuItem.PerformClick()
               Assert.Equal({2.0F, 2.0F}, {a.Position.X, b.Position.X})
               M.HideSelectionToolStripMenuItem.PerformClick()
               Assert.True(a.Hidden AndAlso b.Hidden)
               M.UnHideAllToolStripMenuItem.PerformClick()
               Assert.False(a.Hidden OrElse b.Hidden)
           End Sub)
    End Sub

    <Fact>
    Public Sub ResizeDialogResizesThePatch()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim dlg = PB_Matrix_Patcher.My.MyProject.Forms.WindowResizePatch
               dlg.Show()
               dlg.numWidth.Value = 64
               dlg.numHeight.Value = 32
               dlg.btnOK.PerformClick()
               Assert.Equal({64, 32}, {M.PatchWidth, M.PatchHeight})
               Assert.Equal("64x32", M.lblPatchWidth.Text)
           End Sub)
    End Sub

    <Fact>
    Public Sub ViewsShowTheMapPanelOnlyInPatchAndMap()
        Ui(Sub()
               M.cmbView.SelectedIndex = 1
               Assert.True(M.Panel1.Visible)
               M.cmbView.SelectedIndex = 2
               Assert.False(M.Panel1.Visible)
               M.cmbView.SelectedIndex = 0
           End Sub)
    End Sub

    <Fact>
    Public Sub BackgroundImageLoadsFromTheMenu()
        Ui(Sub()
               NewPatchOf(40, 20)
               Dim bg = TempFile(".png")
               Using b As New Bitmap(8, 4)
                   b.Save(bg, Imaging.ImageFormat.Png)
               End Using
               ' The open dialog is answered with an 8 x 4 PNG. Its size, path and the showBG flag
               ' show that the image was read.
               Answer(bg)
               M.LoadBackgroundImageToolStripMenuItem.PerformClick()
               EndAnswers()
               Assert.Equal(bg, M.BGimagepath)
               Assert.Equal(New Size(8, 4), M.BGimage.Size)
               Assert.True(M.showBG)
           End Sub)
    End Sub
End Class
