''' <summary>
''' Builds DMXFixture objects from .mfx text files and registers them in Main.DMXFixturelist, keyed
''' by name. LoadFixtures loads every .mfx that GetFiles lists from the data\matrixtypes folder
''' under the startup path into the shared Filenames array, while LoadFromFile loads a single file
''' chosen in a dialog. LoadFile reads a fixed line layout: a header, six lines per pixel, then
''' optional metadata that falls back to defaults when it cannot be read. A fixture's name must
''' resolve to a file directly inside the library folder. The fixture is written back through
''' SaveFixtureToDisc when any of its four bitmaps is missing or when it came from the dialog.
''' </summary>
Module LoadFixtureFromDisc
    ''' <summary>
    ''' GetFiles fills Filenames and LoadFixtures reads it; after GetFiles runs, the array holds at
    ''' least one element.
    ''' </summary>
    Dim Filenames() As String
    'Load Fixture from File
    Public Sub LoadFromFile()
        Dim myFileOpenDialog As New OpenFileDialog()
        myFileOpenDialog.Filter = "PB Matrix Fixture File(*.mfx)|*.mfx"
        If myFileOpenDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' True makes LoadFile rewrite the fixture into the library even when its bitmaps
                ' already exist; if an exception is thrown, the list refresh below is skipped.
                LoadFile(myFileOpenDialog.FileName, True)

                Main.FixtureListChanged()
                WindowFixtureEditor.FixtureListChanged()
            Catch ex As Exception
            End Try
        End If
    End Sub

    'Load List of Fixtures
    Public Sub LoadFixtures()
        GetFiles()

        ' Each file is loaded on its own, so one unreadable file does not stop the rest; when no
        ' .mfx file exists, Filenames holds a single empty string whose load fails and is ignored.
        For Each file In Filenames
            Try
                LoadFile(file, False)
            Catch ex As Exception
            End Try
        Next

        'Update Lists
        Main.FixtureListChanged()
        WindowFixtureEditor.FixtureListChanged()
    End Sub

    'Load a file
    Private Sub LoadFile(filename As String, SavetoFixtureLibrary As Boolean)
        Dim ReadStr = System.IO.File.ReadAllLines(filename)

        Dim newFixture As New DMXFixture
        newFixture.Name = ReadStr(0)

        Dim fSizex As Integer = ReadStr(1)
        Dim fSizey As Integer = ReadStr(2)

        newFixture.Size = New Size(fSizex, fSizey)
        newFixture.MapSize = New Size(fSizex, fSizey)
        newFixture.DMXChannelCount = ReadStr(3)

        Dim fColorR As Integer = ReadStr(4)
        Dim fColorG As Integer = ReadStr(5)
        Dim fColorB As Integer = ReadStr(6)

        newFixture.FixtureColor = System.Drawing.Color.FromArgb(fColorR, fColorG, fColorB)

        Dim i As Integer = 0 'Counter for modules
        Dim x As Integer = 0 'Positionx
        Dim y As Integer = 0 'Positiony

        Dim PixelCount As Integer

        If newFixture.DMXChannelCount < 0 Then 'Check if Fixture is a Video Module (DMXChannelCount <0 = Videomode)
            newFixture.InitializePixelList(newFixture.Size, 1, 3, 0, False)
        Else
            newFixture.InitializePixelList(newFixture.Size)

            For Each px In newFixture.PixelList 'Read Pixellines
                Integer.TryParse(ReadStr(i * 6 + 7), x)
                Integer.TryParse(ReadStr(i * 6 + 1 + 7), y)
                px.Position = New Point(x, y)
                px.ID = ReadStr(i * 6 + 2 + 7)
                px.isUsed = ReadStr(i * 6 + 3 + 7)
                px.ColorMode = ReadStr(i * 6 + 4 + 7)
                px.ChannelCount = ReadStr(i * 6 + 5 + 7)
                i += 1
            Next
        End If

        PixelCount = fSizex * fSizey
        If newFixture.DMXChannelCount = -1 Then PixelCount = 1

        ' A file that ends at the pixel block reaches this Catch and gets the default manufacturer
        ' and alias.
        Try
            newFixture.Manufacturer = ReadStr(PixelCount * 6 + 7) 'Read Manufacturer Metadata
            newFixture.AliasName = ReadStr(PixelCount * 6 + 8) 'Read Alias Metadata
        Catch ex As Exception 'Use default values
            newFixture.Manufacturer = "Other"
            newFixture.AliasName = "None"
        End Try

        ' After the alias the lines are: rotation, drawing width, drawing height, IsDMXFixture,
        ' protocol, KiNet port, colour depth, ChromASIC, a count of static DMX lines, and then
        ' that many lines joined with line feeds.
        Try
            newFixture.Rotation = ReadStr(PixelCount * 6 + 9) '(DoubleRadian)
            newFixture.InitDrawingSizeWidth = ReadStr(PixelCount * 6 + 10)
            newFixture.InitDrawingSizeHeight = ReadStr(PixelCount * 6 + 11)
            newFixture.IsDMXFixture = ReadStr(PixelCount * 6 + 12)

            ' A stored drawing size of 0 falls back to five times the pixel grid size for DMX
            ' fixtures and to the grid size itself for other fixtures.
            If newFixture.IsDMXFixture = True Then 'Set Defaultsize for fixtures
                If newFixture.InitDrawingSizeWidth = 0 Then newFixture.InitDrawingSizeWidth = newFixture.Size.Width * 5
                If newFixture.InitDrawingSizeHeight = 0 Then newFixture.InitDrawingSizeHeight = newFixture.Size.Height * 5
            Else
                If newFixture.InitDrawingSizeWidth = 0 Then newFixture.InitDrawingSizeWidth = newFixture.Size.Width
                If newFixture.InitDrawingSizeHeight = 0 Then newFixture.InitDrawingSizeHeight = newFixture.Size.Height
            End If

            newFixture.DmxProtocol = CInt(ReadStr(PixelCount * 6 + 13))
            newFixture.KiNetPhysicalPort = ReadStr(PixelCount * 6 + 14)
            newFixture.ColorDepth = ReadStr(PixelCount * 6 + 15)
            newFixture.ChromASIC = ReadStr(PixelCount * 6 + 16)
            newFixture.StaticDMXValues = ""

            For iter = 0 To CInt(ReadStr(PixelCount * 6 + 17)) - 1 'Read Static DMX Values
                If iter > 0 Then newFixture.StaticDMXValues += vbLf
                newFixture.StaticDMXValues += ReadStr(PixelCount * 6 + 18 + iter)
            Next

        Catch ex As Exception 'Catch Errors in Metadata and set default values
            'Case: DrawingSizeWidth or DrawingSizeHeight were not interpreted correctly while Loading/Saving data -> Default values were used
            newFixture.Rotation = 0.0
            ' A failure anywhere in the block above replaces the fields reset here, even if they
            ' were already read, but IsDMXFixture and DmxProtocol keep whatever value was read
            ' before the failure.
            newFixture.InitDrawingSizeWidth = newFixture.Size.Width * 5
            newFixture.InitDrawingSizeHeight = newFixture.Size.Height * 5
            newFixture.KiNetPhysicalPort = ""
            newFixture.ColorDepth = "8"
            newFixture.ChromASIC = False
            newFixture.StaticDMXValues = ""
        End Try

        If newFixture.Manufacturer = "" Then newFixture.Manufacturer = "Other"

        ' Built with the platform's separator, so the folder comparison below holds on every system.
        Dim path As String = IO.Path.Combine(Application.StartupPath, "data", "matrixtypes") & IO.Path.DirectorySeparatorChar

        ' Full paths are compared so that a name whose bitmaps would land outside the library
        ' folder, for example one containing "..\", throws and the fixture is not added.
        Dim libraryFolder As String = IO.Path.GetFullPath(path).TrimEnd(IO.Path.DirectorySeparatorChar)
        Dim fixtureFolder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(path & newFixture.Name & "_px.png")).TrimEnd(IO.Path.DirectorySeparatorChar)
        If Not String.Equals(libraryFolder, fixtureFolder, StringComparison.OrdinalIgnoreCase) Then
            Throw New IO.IOException("Invalid fixture name: " & newFixture.Name)
        End If

        ' Removing the existing entry first means a later file with the same name replaces the
        ' earlier fixture.
        If Main.DMXFixturelist.Contains(newFixture.Name) Then Main.DMXFixturelist.Remove(newFixture.Name) 'If Fixture is already in fixturelist: Delete entry

        If IO.File.Exists(path & newFixture.Name & "_px.png") = False Or IO.File.Exists(path & newFixture.Name & "_pxSel.png") = False Or IO.File.Exists(path & newFixture.Name & "_map.png") = False Or IO.File.Exists(path & newFixture.Name & "_mapSel.png") = False Or SavetoFixtureLibrary = True Then 'Rewrite Fixture Bitmaps to Harddisk
            SaveFixtureToDisc.SaveFixture(newFixture)
        End If

        Main.DMXFixturelist.Add(newFixture, newFixture.Name) 'Add Fixture to Fixturelist
    End Sub

    'Get Files from Fixture library
    Private Sub GetFiles() 'Read All Files in \data\matrixtypes and Add them to Filename List
        ' This path is built with backslashes, unlike the Path.Combine path in LoadFile.
        Dim path As String = (Application.StartupPath & "\data\matrixtypes\")

        If My.Computer.FileSystem.DirectoryExists(path) = False Then
            My.Computer.FileSystem.CreateDirectory(path)
        End If

        Dim MyDir As New System.IO.DirectoryInfo(path)
        Dim cnt = 0
        ReDim Filenames(0)
        Filenames(0) = ""
        Try
            ' Contains matches ".mfx" anywhere in the full path, not only as the extension, and
            ' ReDim Preserve grows the array by one element per match.
            For Each myfile As System.IO.FileInfo In MyDir.GetFiles()
                If myfile.FullName.Contains(".mfx") Then
                    ReDim Preserve Filenames(cnt)
                    Filenames(cnt) = myfile.FullName
                    cnt += 1
                End If
            Next
        Catch ex As Exception
            ' A failure while listing leaves only the empty-string entry, so LoadFixtures then
            ' adds no fixtures.
            ReDim Filenames(0)
            Filenames(0) = ""
        End Try
    End Sub
End Module
