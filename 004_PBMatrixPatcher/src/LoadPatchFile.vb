Imports System.IO

''' <summary>
''' The reader of SavePatchFile: it takes a .pbx file line by line in the order SavePatchData
''' writes it and makes it the current patch of Main.
''' </summary>
Module LoadPatchFile

    ''' <summary>
    ''' Starts an empty patch of the start size, with no fixtures, selection or background image.
    ''' </summary>
    Public Sub CreateNewPatch()
        Main.selectionCollection.Clear()
        Main.NewPatch(1024, 768)
        Main.lblPatchWidth.Text = Main.PatchWidth & "x" & Main.PatchHeight
        Main.DMXPatchListindex = 1
        Main.BGimagepath = ""
        Main.BGimage = Nothing
        Main.cbxBG.Checked = False
    End Sub

    Public Sub LoadPatch()
        Dim ofile As New OpenFileDialog()
        ofile.Filter = "PB Matrix Patch File(*.pbx)|*.pbx"
        If ofile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                LoadPatchByFileName(ofile.FileName)
            Catch ex As Exception
                Sellaza.Tools.Ui.MsgBox.Show("The patch file could not be read." & vbCrLf & ex.Message, "Load Patch", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The whole file is read before Main is touched, so a file that does not read leaves the
    ''' current patch as it was.
    ''' </summary>
    Public Sub LoadPatchByFileName(ByVal filename As String)
        ' ReadAllLines takes LF and CR LF alike; the pixel lines end with CR LF, the rest with LF.
        Dim lines As New Queue(Of String)(File.ReadAllLines(filename))

        'read head
        If lines.Dequeue() <> "Revision:" Then Throw New InvalidDataException(filename & " is not a patch file.")
        lines.Dequeue() 'Revision
        Dim width As Integer = CInt(lines.Dequeue())
        Dim height As Integer = CInt(lines.Dequeue())
        Dim count As Integer = CInt(lines.Dequeue())

        'read FixtureData
        Dim fixtures As New List(Of DMXFixture)
        For f As Integer = 1 To count
            Dim fixture As New DMXFixture
            fixture.Manufacturer = lines.Dequeue()
            fixture.Name = lines.Dequeue()
            fixture.AliasName = lines.Dequeue()
            fixture.IsDMXFixture = CBool(lines.Dequeue())
            fixture.DmxProtocol = CInt(lines.Dequeue())
            fixture.index = lines.Dequeue()
            ' The Size setters also reset the drawing sizes, so those are set after them.
            fixture.Size = New Size(CInt(lines.Dequeue()), CInt(lines.Dequeue()))
            fixture.DrawingSize = New SizeF(CSng(lines.Dequeue()), CSng(lines.Dequeue()))
            fixture.Rotation = CDbl(lines.Dequeue())
            fixture.Position = New PointF(CSng(lines.Dequeue()), CSng(lines.Dequeue()))

            fixture.MapSize = New Size(CInt(lines.Dequeue()), CInt(lines.Dequeue()))
            fixture.MapDrawingSize = New SizeF(CSng(lines.Dequeue()), CSng(lines.Dequeue()))
            fixture.MapRotation = CDbl(lines.Dequeue())
            fixture.MapPosition = New PointF(CSng(lines.Dequeue()), CSng(lines.Dequeue()))

            fixture.StartAddress = CInt(lines.Dequeue())
            fixture.ArtnetSubnet = CInt(lines.Dequeue())
            fixture.ArtnetDMXUniverse = CInt(lines.Dequeue())
            fixture.TargetIP = lines.Dequeue()
            fixture.KiNetPhysicalPort = lines.Dequeue()
            fixture.KiSync = CBool(lines.Dequeue())
            fixture.ColorDepth = lines.Dequeue()
            fixture.ChromASIC = CBool(lines.Dequeue())
            fixture.ArtnetAdapter = lines.Dequeue()
            'Fileversion 20: static dmx values, element count then one line each
            Dim dValues(CInt(lines.Dequeue()) - 1) As String
            For i As Integer = 0 To dValues.Length - 1
                dValues(i) = lines.Dequeue()
            Next
            fixture.StaticDMXValues = String.Join(vbLf, dValues)

            fixture.DMXChannelCount = CInt(lines.Dequeue())
            fixture.FixtureColor = Color.FromArgb(CInt(lines.Dequeue()), CInt(lines.Dequeue()), CInt(lines.Dequeue()))

            ' Six lines per pixel (X, Y, ID, isUsed, ColorMode, ChannelCount) up to an empty line.
            ' A flat fixture carries one fixed record and keeps no pixels.
            If fixture.IsDMXFixture Then fixture.InitializePixelList(fixture.Size)
            Do While lines.Peek() <> ""
                If fixture.IsDMXFixture Then
                    Dim pix As DMXPixel = fixture.GetPixelInfo(lines.Dequeue() & "," & lines.Dequeue())
                    pix.ID = CInt(lines.Dequeue())
                    pix.isUsed = CBool(lines.Dequeue())
                    pix.ColorMode = CInt(lines.Dequeue())
                    pix.ChannelCount = CInt(lines.Dequeue())
                Else
                    For i As Integer = 1 To 6
                        lines.Dequeue()
                    Next
                End If
            Loop
            lines.Dequeue()

            ' Paste resets a copy to this size.
            fixture.InitDrawingSizeWidth = CInt(fixture.DrawingSize.Width)
            fixture.InitDrawingSizeHeight = CInt(fixture.DrawingSize.Height)
            fixtures.Add(fixture)
        Next

        'read pixelgrid tab info
        Dim zoom As Decimal = CDec(lines.Dequeue())
        Dim bgPath As String = lines.Dequeue()
        Dim showBG As Boolean = CBool(lines.Dequeue())
        Dim showGrid As Boolean = CBool(lines.Dequeue())

        'read Global Group
        Dim kinetList As New Dictionary(Of String, String)
        For i As Integer = 1 To CInt(lines.Dequeue())
            Dim adapter As String = lines.Dequeue()
            kinetList(adapter) = lines.Dequeue()
        Next

        ' Operational, thumbnail and circle data follow. They are made from the fixtures on every
        ' save, so nothing is taken from them.
        If lines.Dequeue() <> "[BEGIN_OPERATIONAL_DATA]" Then Throw New InvalidDataException(filename & " does not read as a patch file.")

        Main.selectionCollection.Clear()
        Main.NewPatch(width, height)
        Main.lblPatchWidth.Text = width & "x" & height
        Main.DMXPatchListindex = 1
        For Each fixture As DMXFixture In fixtures
            LoadFixtureImages(fixture)
            Main.DMXPatchList.Add(CInt(fixture.index), fixture)
            ' New fixtures get keys above every loaded one.
            If CInt(fixture.index) >= Main.DMXPatchListindex Then Main.DMXPatchListindex = CInt(fixture.index) + 1
        Next

        Main.numZoom.Value = zoom
        Main.BGimagepath = bgPath
        Main.BGimage = Nothing
        If bgPath <> "" AndAlso File.Exists(bgPath) Then Main.BGimage = ReadImage(bgPath)
        ' The check boxes' handlers set showBG and showPixelGrid only when the state changes.
        Main.cbxBG.Checked = showBG
        Main.showBG = showBG
        Main.cbxShowGrid.Checked = showGrid
        Main.showPixelGrid = showGrid

        Main.KiNetBroadCastList.Clear()
        For Each Group As KeyValuePair(Of String, String) In kinetList
            Main.KiNetBroadCastList.Add(Group.Key, Group.Value)
        Next

        ' Undo entries hold fixture keys of the patch before.
        Main.InitUndoStack()
        SavePatchFile.LastSaveFileName = filename
        Main.Text = "Pandoras Box Matrix Patcher - " & IO.Path.GetFileNameWithoutExtension(filename)
    End Sub

    ''' <summary>
    ''' Fills Main's image lists for the fixture's type: from the library like adding a fixture
    ''' does, or, for a type the library lacks, drawn from the fixture the way the library draws
    ''' it. The drawing resets the drawing size, so it is done on a copy.
    ''' </summary>
    Private Sub LoadFixtureImages(ByVal fixture As DMXFixture)
        If Main.FixturePixelImageList.ContainsKey(fixture.Name) Then Exit Sub
        Dim basePath As String = Application.StartupPath & "\data\matrixtypes\" & fixture.Name
        If File.Exists(basePath & "_px.png") AndAlso File.Exists(basePath & "_pxSel.png") AndAlso File.Exists(basePath & "_map.png") AndAlso File.Exists(basePath & "_mapSel.png") Then
            Main.FixturePixelImageList.Add(fixture.Name, ReadImage(basePath & "_px.png"))
            Main.FixturePixelSelectedImageList.Add(fixture.Name, ReadImage(basePath & "_pxSel.png"))
            Main.FixtureMapImageList.Add(ReadImage(basePath & "_map.png"), fixture.Name)
            Main.FixtureMapSelectedImageList.Add(ReadImage(basePath & "_mapSel.png"), fixture.Name)
        Else
            Dim copy As DMXFixture = CType(fixture.Clone(), DMXFixture)
            copy.Refresh(True, 7, True)
            Main.FixturePixelImageList.Add(fixture.Name, copy.PixelImageOnly)
            Main.FixturePixelSelectedImageList.Add(fixture.Name, copy.PixelImageSelectedOnly)
            Main.FixtureMapImageList.Add(copy.MapImageOnly, fixture.Name)
            Main.FixtureMapSelectedImageList.Add(copy.MapImageSelectedOnly, fixture.Name)
        End If
    End Sub

    Friend Function ReadImage(ByVal path As String) As Bitmap
        Dim fs As New FileStream(path, FileMode.Open, FileAccess.Read)
        Dim img As Bitmap
        Using loadedImage As Image = Image.FromStream(fs)
            img = New Bitmap(loadedImage)
        End Using
        fs.Close()
        Return img
    End Function

End Module
