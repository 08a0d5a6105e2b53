''' <summary>
''' Writes one fixture definition to a line-feed separated ASCII text file and stores four PNG
''' preview images beside it. SaveFixture names the file after the fixture in the application's
''' data\matrixtypes folder, while SaveFixtureToFile takes the path from a save dialog. Both pass to
''' SaveDataToFilename. That method first resets the fixture's display state and writes the images,
''' then writes the text fields in a fixed order that a reader must follow field for field.
''' </summary>
Module SaveFixtureToDisc
    Public Sub SaveFixture(ByVal Fixture As DMXFixture)
        ' Fixture.Name becomes part of the path unchanged.
        Dim sFile As String = Application.StartupPath & "\data\matrixtypes\" & Fixture.Name & ".mfx"
        SaveDataToFilename(Fixture, sFile)
    End Sub

    Public Sub SaveFixtureToFile(ByVal Fixture As DMXFixture)
        Dim sfile As SaveFileDialog = New SaveFileDialog()
        sfile.Filter = "PB Matrix Fixture File(*.mfx)|*.mfx"
        ' If the dialog is cancelled, nothing is written.
        If sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveDataToFilename(Fixture, sfile.FileName)
        End If
    End Sub

    Private Sub SaveDataToFilename(ByVal Fixture As DMXFixture, ByVal sFile As String)
        'Reload the fixture data to make sure the data has not been rotated, hidden etc (original state)
        Fixture.ShowDMXOrder = False
        Fixture.Refresh(False, 1, True)

        'make thumbnail image of fixture and save
        Dim fixturePng As String = IO.Path.GetFullPath(sFile)
        ' Drops the last four characters, which removes ".mfx". For example, "lamp.mfx" gives the
        ' image names "lamp_px.png", "lamp_pxSel.png" and so on.
        fixturePng = fixturePng.Substring(0, fixturePng.Length - 4)
        Fixture.PixelImageOnly.Save(fixturePng & "_px.png")
        Fixture.PixelImageSelectedOnly.Save(fixturePng & "_pxSel.png")
        Fixture.MapImageOnly.Save(fixturePng & "_map.png")
        Fixture.MapImageSelectedOnly.Save(fixturePng & "_mapSel.png")

        ' The file is deleted before opening, so the append-mode writer starts on an empty file.
        If My.Computer.FileSystem.FileExists(sFile) Then
            My.Computer.FileSystem.DeleteFile(sFile)
        End If

        'open textwriter
        Dim FileWriter As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sFile, True, System.Text.Encoding.ASCII)
        'write head 

        FileWriter.Write(Fixture.Name & vbLf)
        FileWriter.Write(Fixture.Size.Width & vbLf)
        FileWriter.Write(Fixture.Size.Height & vbLf)

        If Fixture.IsDMXFixture Then
            FileWriter.Write(Fixture.DMXChannelCount & vbLf)
        Else
            ' -1 fills the channel-count slot for a non-DMX fixture. The IsDMXFixture flag itself
            ' is written further down.
            FileWriter.Write(-1 & vbLf)
        End If
        FileWriter.Write(Fixture.FixtureColor.R & vbLf)
        FileWriter.Write(Fixture.FixtureColor.G & vbLf)
        FileWriter.Write(Fixture.FixtureColor.B & vbLf)
        ' No line feed is appended after the pixel string, so Manufacturer follows it directly in
        ' the file.
        FileWriter.Write(Fixture.GeneratePixelString)


        FileWriter.Write(Fixture.Manufacturer & vbLf)
        FileWriter.Write(Fixture.AliasName & vbLf)
        FileWriter.Write(Fixture.Rotation & vbLf)
        FileWriter.Write(Fixture.InitDrawingSizeWidth & vbLf)
        FileWriter.Write(Fixture.InitDrawingSizeHeight & vbLf)
        FileWriter.Write(Fixture.IsDMXFixture & vbLf)
        FileWriter.Write(Fixture.DmxProtocol & vbLf)
        FileWriter.Write(Fixture.KiNetPhysicalPort & vbLf)
        FileWriter.Write(Fixture.ColorDepth & vbLf)
        FileWriter.Write(Fixture.ChromASIC & vbLf)

        'Fileversion 20: Write static dmx values
        'convert value string to array
        Dim dValues() As String = Fixture.StaticDMXValues.Split(Chr(10))
        ' The count is written before the values so a reader knows how many lines follow. For
        ' example, "12" & Chr(10) & "0" gives 2, then "12" and "0".
        Dim n As Integer = dValues.Length
        'Write element count
        FileWriter.Write(n & vbLf)
        For i As Integer = 0 To n - 1
            FileWriter.Write(dValues(i) & vbLf)
        Next

        FileWriter.Close()
    End Sub
End Module
