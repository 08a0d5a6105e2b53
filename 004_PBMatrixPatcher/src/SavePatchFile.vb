' Writes the whole patch to a .pbx text file and then, unless the local IP setting is the text
' None, sends the saved file to a media server through PBAutomation calls. SavePatch decides from
' Startup.StartMode whether to ask for a path or reuse Startup.PBStartFilePath. SavePatchData
' writes, in order, a header, one record per entry of Main.DMXPatchList, view settings, broadcast
' groups, and then bracketed operational, thumbnail and circle sections. While it writes, Main is
' disabled and Main.ExportValue runs from 0 to about 100 as progress. A successful transfer
' switches StartMode to Edit, so later saves go back to the same path.
Imports System.Drawing.Drawing2D
Imports Sellaza
Module SavePatchFile

    ''' <summary>
    ''' Set at the start of every SavePatchData call, before the write is known to succeed. It is
    ''' replaced with PBStartFilePath after a Create transfer.
    ''' </summary>
    Public LastSaveFileName As String = ""

    Public Function SavePatch(Optional ByVal SaveWithNewFilename As Boolean = False) As Boolean
        Dim result As Boolean

        Dim sfile As SaveFileDialog = New SaveFileDialog()
        sfile.Filter = "PB Matrix Patch File(*.pbx)|*.pbx"
        ' A dialog is shown when creating, when there is no start mode, or for save-as. Edit
        ' without save-as overwrites PBStartFilePath without asking. Info and Copy match neither
        ' branch, so result stays False and nothing is written.
        If Startup.StartMode = Startup.StartModes.Create Or Startup.StartMode = Startup.StartModes.None Or SaveWithNewFilename Then
            If sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                result = SavePatchData(sfile.FileName, SaveWithNewFilename)
            Else
                result = False
            End If
        ElseIf Startup.StartMode = Startup.StartModes.Edit Then
            result = SavePatchData(Startup.PBStartFilePath, SaveWithNewFilename)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True on reaching the end. There is no Catch, so a write error leaves through the
    ''' Finally and skips the server transfer and the title update.
    ''' </summary>
    Public Function SavePatchData(ByVal filename As String, Optional ByVal OverwritePBfilename As Boolean = False)
        'Export Progress Stopwatch start
        Dim ts As DateTime = Now
        Main.ExportValue = 0
        Main.ExportMode = True
        Main.Enabled = False
        LastSaveFileName = filename


        ' Save-as in a server-linked mode resets StartMode to Create, so the transfer below adds
        ' the file as new content instead of reloading the old resource.
        If OverwritePBfilename = True Then
            If Startup.StartMode <> Startup.StartModes.None Then
                Startup.StartMode = Startup.StartModes.Create
            End If
        End If


        Dim FileWriter As IO.StreamWriter = Nothing
        Try
            If My.Computer.FileSystem.FileExists(filename.ToString) Then
                My.Computer.FileSystem.DeleteFile(filename.ToString)

            End If

            'Neue Datei erstellen 
            'open textwriter
            FileWriter = My.Computer.FileSystem.OpenTextFileWriter(filename, False, System.Text.Encoding.ASCII)

            'write head 
            FileWriter.Write("Revision:" & vbLf)
            FileWriter.Write(Main.Revision & vbLf)
            FileWriter.Write(Main.PatchWidth & vbLf)
            FileWriter.Write(Main.PatchHeight & vbLf)
            ' The record count lets a reader loop over the fixture records that follow. Each
            ' record's field order must match the reader.
            FileWriter.Write(Main.DMXPatchList.Count & vbLf)

            'write FixtureData
            Dim progressCounter As Integer = 1
            For Each Fixture As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
                FileWriter.Write(Fixture.Value.Manufacturer & vbLf)
                FileWriter.Write(Fixture.Value.Name & vbLf)
                FileWriter.Write(Fixture.Value.AliasName & vbLf)
                FileWriter.Write(Fixture.Value.IsDMXFixture & vbLf)
                FileWriter.Write(Fixture.Value.DmxProtocol & vbLf)
                FileWriter.Write(Fixture.Value.index & vbLf)
                FileWriter.Write(Fixture.Value.Size.Width & vbLf)
                FileWriter.Write(Fixture.Value.Size.Height & vbLf)
                FileWriter.Write(Fixture.Value.DrawingSize.Width & vbLf)
                FileWriter.Write(Fixture.Value.DrawingSize.Height & vbLf)
                FileWriter.Write(Fixture.Value.Rotation & vbLf)
                FileWriter.Write(Fixture.Value.Position.X & vbLf)
                FileWriter.Write(Fixture.Value.Position.Y & vbLf)

                FileWriter.Write(Fixture.Value.MapSize.Width & vbLf)
                FileWriter.Write(Fixture.Value.MapSize.Height & vbLf)
                FileWriter.Write(Fixture.Value.MapDrawingSize.Width & vbLf)
                FileWriter.Write(Fixture.Value.MapDrawingSize.Height & vbLf)
                FileWriter.Write(Fixture.Value.MapRotation & vbLf)
                FileWriter.Write(Fixture.Value.MapPosition.X & vbLf)
                FileWriter.Write(Fixture.Value.MapPosition.Y & vbLf)


                FileWriter.Write(Fixture.Value.StartAddress & vbLf)
                FileWriter.Write(Fixture.Value.ArtnetSubnet & vbLf)
                FileWriter.Write(Fixture.Value.ArtnetDMXUniverse & vbLf)
                FileWriter.Write(Fixture.Value.TargetIP & vbLf)
                FileWriter.Write(Fixture.Value.KiNetPhysicalPort & vbLf)
                FileWriter.Write(Fixture.Value.KiSync & vbLf)
                FileWriter.Write(Fixture.Value.ColorDepth & vbLf)
                FileWriter.Write(Fixture.Value.ChromASIC & vbLf)
                FileWriter.Write(Fixture.Value.ArtnetAdapter & vbLf)
                'Fileversion 20: Write static dmx values
                'convert value string to array
                Dim dValues() As String = Fixture.Value.StaticDMXValues.Split(Chr(10))
                Dim n As Integer = dValues.Length
                'Write element count
                FileWriter.Write(n & vbLf)
                For i As Integer = 0 To n - 1
                    FileWriter.Write(dValues(i) & vbLf)
                Next

                'Fileversion 18: Replace BitmapTreeNode with DMXChannelCount
                FileWriter.Write(Fixture.Value.DMXChannelCount & vbLf)
                FileWriter.Write(Fixture.Value.FixtureColor.R & vbLf)
                FileWriter.Write(Fixture.Value.FixtureColor.G & vbLf)
                FileWriter.Write(Fixture.Value.FixtureColor.B & vbLf)
                FileWriter.Write(Fixture.Value.GeneratePixelString & vbLf)

                ' The first pass fills 0 to 50 percent. With 4 fixtures, the second one reports
                ' Round(2/4*100*0.5) = 25.
                Main.ExportValue = Math.Round((progressCounter / Main.DMXPatchList.Count) * 100 * 0.5, 0)
                ' Repaints at most about twice a second. DoEvents lets the disabled form paint the
                ' progress while this loop holds the UI thread.
                If Now > ts.AddMilliseconds(500) Then
                    ts = Now
                    Main.Invalidate()
                    Application.DoEvents()
                End If
                progressCounter += 1
            Next

            'Save pixelgrid tab info
            FileWriter.Write(Main.numZoom.Value & vbLf)
            FileWriter.Write(Main.BGimagepath & vbLf)
            FileWriter.Write(Main.showBG & vbLf)
            FileWriter.Write(Main.showPixelGrid & vbLf)

            'Save Global Group
            FileWriter.Write(Main.KiNetBroadCastList.Count & vbLf)
            For Each Group As KeyValuePair(Of String, String) In Main.KiNetBroadCastList
                FileWriter.Write(Group.Key & vbLf)
                FileWriter.Write(Group.Value & vbLf)
            Next
            'write layout operational data
            FileWriter.Write("[BEGIN_OPERATIONAL_DATA]" & vbLf)
            ' Lines in the operational block end with CR LF and have semicolon-separated columns
            ' that match the header on 314. The rest of the file uses LF only.
            FileWriter.Write("Width;" & Main.PatchWidth & ";;;;" & vbCrLf)
            FileWriter.Write("Height;" & Main.PatchHeight & ";;;;" & vbCrLf)
            FileWriter.Write("Pixel;Colour;Subnet;ID;DMX;INV" & vbCrLf)
            'write FixtureData
            Dim fCounter As Integer = 0
            ' One list is shared by every GenerateFixtureString call, so whatever a call adds
            ' stays visible to later fixtures in the same save. A new, empty list is created for
            ' each save.
            Dim SyncAdapterCheckList As List(Of String) = New List(Of String)
            'Sichert, dass falls nur ein einziger KiNet2 in der Liste ist, immer auf Synchron exportiert wird
            'wenns mehr gibt, werden deren SyncParameter überschrieben
            Dim hasK2 As Boolean = False
            ' The search stops at the first DMX fixture on KiNetv2 that has KiSync set. The loop
            ' after it then sets KiSync on every DMX KiNetv2 fixture, which changes the fixtures
            ' in memory, not only the file.
            For Each Fixture As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
                If (Fixture.Value.IsDMXFixture = True) AndAlso (Fixture.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2) Then
                    If Fixture.Value.KiSync = True Then
                        hasK2 = True
                        Exit For
                    End If
                End If
            Next
            If hasK2 Then
                For Each Fixture As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
                    If ((Fixture.Value.IsDMXFixture = True)) AndAlso (Fixture.Value.DmxProtocol = DMXFixture.DMXProtocols.KiNetv2) Then
                        Fixture.Value.KiSync = True
                    End If
                Next
            End If

            ' Non-DMX fixtures get no operational line but still advance the progress counter.
            For Each Fixture As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
                If Fixture.Value.IsDMXFixture = True Then
                    FileWriter.Write(Fixture.Value.GenerateFixtureString(SyncAdapterCheckList) & vbCrLf)
                End If

                'Progressbar update
                Main.ExportValue = 50 + Math.Round((fCounter / Main.DMXPatchList.Count) * 100 * 0.5, 0)
                If Now > ts.AddMilliseconds(500) Then
                    ts = Now
                    Main.Invalidate()
                    Application.DoEvents()
                End If
                fCounter = fCounter + 1
            Next

            'write layout operational data end
            FileWriter.Write("[END_OPERATIONAL_DATA]" & vbLf)

            'write layout thumbnail data
            FileWriter.Write("[BEGIN_THUMBNAIL_DATA]" & vbLf)
            FileWriter.Write(Main.GenerateThumbnailString & vbLf)
            FileWriter.Write("[END_THUMBNAIL_DATA]" & vbLf)

            'write layout circle data
            FileWriter.Write("[BEGIN_CIRCLE_DATA]" & vbLf)
            FileWriter.Write(Main.GenerateCircleDataString & vbLf)
            FileWriter.Write("[END_CIRCLE_DATA]" & vbLf)

            'close filewriter
            FileWriter.Close()

            ' Reached only if every write above succeeded.
            Main.PatchSaved = True
        Finally
            ' Restoring ExportMode and Enabled here means an exception never leaves Main disabled
            ' in export mode.
            If FileWriter IsNot Nothing Then FileWriter.Close()

            'export progress  
            Main.ExportMode = False
            Main.Enabled = True
            Main.Invalidate()
            Application.DoEvents()
        End Try

        ' The transfer is skipped only when PBLocalIP is exactly the text None.
        If Startup.PBLocalIP <> "None" Then

            ' If no connection comes up, nothing is sent.
            If ConnectToMediaServer() Then


                Select Case Startup.StartMode
                    Case Startup.StartModes.Create
                        ' The file is spread by bare file name when there is no project path, and
                        ' under the project path otherwise. StartMode then becomes Edit, so the
                        ' next SavePatch writes to this path without a dialog.
                        PBAutomation.AutoAddContentFromLocalNodeToFolder(filename, Startup.PBStartProjectPath)
                        If (Startup.PBStartProjectPath = "") Then
                            PBAutomation.AutoSpreadResource(IO.Path.GetFileName(filename))
                        Else
                            PBAutomation.AutoSpreadResource(Startup.PBStartProjectPath & "\" & IO.Path.GetFileName(filename))
                        End If
                        Startup.PBStartFilePath = filename
                        LastSaveFileName = Startup.PBStartFilePath
                        Startup.StartMode = Startup.StartModes.Edit

                    Case Startup.StartModes.Edit
                        ' A normal save in Edit mode asks the server to reload the existing
                        ' resource. It uses the project path when set, and the file name
                        ' otherwise.
                        If Not OverwritePBfilename Then
                            If (Startup.PBStartProjectPath = "") Then
                                PBAutomation.AutoReloadAndSpreadResourceByPath(IO.Path.GetFileName(filename))
                            Else
                                PBAutomation.AutoReloadAndSpreadResourceByPath(Startup.PBStartProjectPath)
                            End If
                        Else
                            PBAutomation.AutoAddContentFromLocalNodeToFolder(filename, "")
                            PBAutomation.AutoSpreadResource(IO.Path.GetFileName(filename))
                            Startup.PBStartFilePath = filename
                            LastSaveFileName = Startup.PBStartFilePath
                            Startup.StartMode = Startup.StartModes.Edit
                        End If
                    Case Else

                End Select
            End If
            PBAutomation.AutoUnInitialize()
        End If

        ' Uses the file name without its extension. SetFocusToMain looks up the window by this
        ' title.
        Main.Text = "Pandoras Box Matrix Patcher - " & IO.Path.GetFileNameWithoutExtension(filename)

        Return True

    End Function

    ''' <summary>
    ''' Opens the connection to the media server and tells whether it came up. AutoUnInitialize
    ''' closes it either way.
    ''' </summary>
    Public Function ConnectToMediaServer() As Boolean
        PBAutomation.AutoInitializeTCP(Startup.PBLocalIP, Startup.PBStartDomain, True)
        Dim starttime As DateTime = Now()
        ' Polls for up to 2 seconds in 10 ms steps on the calling thread.
        While PBAutomation.AutoGetIsConnected = False
            If starttime.AddSeconds(2) < Now Then
                Exit While
            End If
            System.Threading.Thread.Sleep(10)
        End While
        ' Checks again after the loop, so a connection that comes up right at the timeout still
        ' counts.
        Return PBAutomation.AutoGetIsConnected
    End Function

End Module
