' Renders pixel coordinates into a PNG UV map on a white, fully opaque background. Each pixel
' written at a patch or target position carries a source map coordinate spread across its four
' ARGB channels. ExportToMap takes these coordinates from the fixtures in Main.DMXPatchList.
' LoadCSVRemapFile fills a size and two point arrays from a CSV file, and ConvertCSVToMap renders
' those arrays the same way. Both renderers disable Main, report progress through Main.ExportValue
' with DoEvents repaints, abandon the export if a target lies outside the bitmap, and after a
' successful save pass the file to HandMapToMediaServer.
Imports System.IO
Imports BitmapProcessing

Module ExportUVMapBitmap

    'Export all fixtures to an UVMap (*.png file)
    Public Sub ExportToMap(exportvideo As Boolean, exportlights As Boolean)
        Dim savefile As New SaveFileDialog() 'Query Outputfile
        savefile.Filter = "Map File(*.png)|*.png"
        If savefile.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' ExportMode and the disabled Main stay set for the whole render and are restored at
            ' the end of this branch, after either the save or the error message.
            Main.ExportValue = 0.0F
            Main.ExportMode = True
            Main.Enabled = False

            ' The old file is removed before anything is drawn, so an export stopped by an
            ' out-of-patch fixture leaves no file at the chosen path.
            If My.Computer.FileSystem.FileExists(savefile.FileName.ToString) Then
                My.Computer.FileSystem.DeleteFile(savefile.FileName.ToString)
            End If

            ' The bitmap has the patch dimensions, so each in-range patch coordinate maps to
            ' exactly one pixel; all FastBitmap writes happen between LockImage and UnlockImage.
            Dim bmp As New Bitmap(Main.PatchWidth, Main.PatchHeight) 'Create Bitmap
            Dim pic As FastBitmap = New FastBitmap(bmp)
            pic.LockImage()

            Dim b As Double 'Variables for Rounding and Offset Calculation
            Dim g As Double
            Dim r As Double
            Dim a As Double
            Dim Offset_B As Double
            Dim Offset_G As Double

            Dim mapX As Integer 'Variables for Positioning
            Dim mapY As Integer
            Dim patchX As Integer
            Dim patchY As Integer

            ' Offset_G is a remainder of division by 255 and so lies in 0..254, which makes
            ' unwritten background pixels the only ones with alpha 255.
            For My_y As Integer = 0 To bmp.Height - 1 'Set background to 255,255,255,255 (The alpha channel is used to store parts of the data)
                For My_x As Integer = 0 To bmp.Width - 1
                    pic.SetPixel(My_x, My_y, System.Drawing.Color.FromArgb(255, 255, 255, 255))
                Next
            Next

            Dim OutsidePatch As Boolean = False 'Check if fixture is outside of patch
            Dim iteration As Integer = 1 'Iteration for Loadingbar

            Dim ExportFixture As Boolean = False

            For Each fix As KeyValuePair(Of Integer, DMXFixture) In Main.DMXPatchList
                ExportFixture = False
                If exportvideo AndAlso fix.Value.IsDMXFixture = False Then ExportFixture = True
                If exportlights AndAlso fix.Value.IsDMXFixture = True Then ExportFixture = True

                If ExportFixture = True Then
                    ' Both location lists are recomputed first, because the loop below reads
                    ' indexes 0 to Width*Height-1 from each of them.
                    fix.Value.CalculateDMXPixelLocationsInPatch(True) 'Calculate Pixel Locations in Patch

                    fix.Value.CalculateDMXPixelLocationsInMap() 'Calculate Pixel Locations in Map

                    For px = 0 To (fix.Value.Size.Width * fix.Value.Size.Height) - 1 'Render Fixture to Bitmap
                        mapX = fix.Value.MapLocations(px).X
                        mapY = fix.Value.MapLocations(px).Y
                        patchX = fix.Value.PatchLocations(px).X
                        patchY = fix.Value.PatchLocations(px).Y

                        'Calculate colors
                        r = mapX
                        a = mapY
                        ' X is split into a base-255 quotient and remainder, and Y likewise; for
                        ' map (600, 300) this gives b=2, Offset_B=90, g=1, Offset_G=45, so X is
                        ' recovered as 2*255+90.
                        b = Math.Floor(r / 255)
                        Offset_B = r - (b * 255)
                        g = Math.Floor(a / 255)
                        Offset_G = a - (g * 255)

                        ' A quotient exceeds 255 only from coordinate 65280 (256*255) upward, and
                        ' it is capped so that FromArgb receives a byte value.
                        If b > 255 Then b = 255
                        If Offset_B > 255 Then Offset_B = 255
                        If g > 255 Then g = 255
                        If Offset_G > 255 Then Offset_G = 255

                        ' A negative coordinate gives a negative quotient, which is raised to 0
                        ' here; for example mapX = -10 gives b = -1 and Offset_B = 245, then b
                        ' becomes 0.
                        If b < 0 Then b = 0
                        If Offset_B < 0 Then Offset_B = 0
                        If g < 0 Then g = 0
                        If Offset_G < 0 Then Offset_G = 0

                        'Draw to bmp
                        If patchX < 0 Or patchY < 0 Or patchX > Main.PatchWidth - 1 Or patchY > Main.PatchHeight - 1 Then
                            ' The first pixel outside the patch ends this fixture's loop and,
                            ' through the check after the progress update, the whole fixture loop,
                            ' so nothing is saved.
                            OutsidePatch = True
                        Else
                            ' FromArgb takes alpha, red, green, blue in that order, so alpha gets
                            ' the Y remainder, red the X quotient, green the X remainder and blue
                            ' the Y quotient.
                            pic.SetPixel(patchX, patchY, System.Drawing.Color.FromArgb(Offset_G, b, Offset_B, g))
                        End If

                        If OutsidePatch = True Then Exit For
                    Next

                    ' Progress reaches 50 at most, because it divides the number of fixtures
                    ' exported so far by the full patch list count; with 4 fixtures all exported,
                    ' the second one gives round(2/4*100*0.5) = 25.
                    Main.ExportValue = Math.Round((iteration / Main.DMXPatchList.Count) * 100 * 0.5, 0)
                    Main.Invalidate()
                    ' DoEvents lets the invalidated Main repaint its progress while the form stays
                    ' disabled for input.
                    Application.DoEvents()
                    iteration += 1

                    If OutsidePatch = True Then Exit For
                End If
            Next

            pic.UnlockImage()

            ' OutsidePatch is True only if some pixel was rejected, and in that case the partly
            ' drawn bitmap is discarded.
            If OutsidePatch = False Then 'Save Bitmap if all fixture are inside of the patch (else display error message)
                bmp.Save(savefile.FileName)
                HandMapToMediaServer(savefile.FileName)
            Else
                Sellaza.Tools.Ui.MsgBox.Show("Export not possible, one or more fixtures are outside of the patch." & vbCrLf & "Please check that all fixtures are inside the patch region.", "Export Map Error", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

            End If
            bmp.Dispose()
            bmp = Nothing

            Main.ExportMode = False
            Main.Enabled = True
            Main.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Hands the saved map to the media server the way SavePatchData hands the patch: only when
    ''' started from it (create or edit), over a connection opened for the handoff and closed after.
    ''' Only the bare file name is passed on for spreading; the full path is used to add the content.
    ''' </summary>
    Private Sub HandMapToMediaServer(ByVal filename As String)
        ' The method returns without any handoff when the local IP is "None" or when the start
        ' mode is neither Create nor Edit.
        If Startup.PBLocalIP = "None" Or (Startup.StartMode <> Startup.StartModes.Create And Startup.StartMode <> Startup.StartModes.Edit) Then Exit Sub
        ' AutoUnInitialize below runs whether or not the connection succeeded, so every call that
        ' passes the first check ends by uninitializing.
        If SavePatchFile.ConnectToMediaServer() Then
            PBAutomation.AutoAddContentFromLocalNodeToFolder(filename)
            PBAutomation.AutoSpreadResource(System.IO.Path.GetFileName(filename))
        End If
        PBAutomation.AutoUnInitialize()
    End Sub

    'Load CSV Pixel Remap
    Public Sub LoadCSVRemapFile(ByRef iSize As Size, ByRef iSourcePixel() As Point, ByRef iTargetPixel() As Point)
        ' Results come back only through the ByRef arguments, so cancelling the dialog leaves all
        ' three unchanged.
        Dim myFileOpenDialog As New OpenFileDialog()
        myFileOpenDialog.Filter = "ReMap CSV(*.csv)|*.csv"
        If myFileOpenDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                Dim CSVRemapFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(myFileOpenDialog.FileName)
                Dim sourcePixels As New List(Of Point)
                Dim targetPixels As New List(Of Point)

                ' The text is split on carriage returns only, so in a CRLF file each line after
                ' the first starts with a line feed.
                Dim Lines As String() = CSVRemapFile.ReadToEnd.Split(ControlChars.Cr)

                Dim parts As String() = Nothing

                If Lines.Length > 2 Then
                    If Lines(0).Contains(";") Then
                        parts = Lines(0).Split(";"c)
                        iSize = New Point(CInt(parts(1)), CInt(parts(2)))
                    End If

                    If Lines(0).Contains(",") Then
                        parts = Lines(0).Split(","c)
                        iSize = New Point(CInt(parts(1)), CInt(parts(2)))
                    End If

                    ' Each data row reads targetX, targetY, sourceX, sourceY separated by ';' or
                    ' ','; for example "10;4;300;2" places source (300, 2) at target (10, 4), and
                    ' rows with neither separator, such as a trailing empty one, are skipped.
                    For i As Integer = 2 To Lines.Length - 1
                        If Lines(i).Contains(";") Then
                            parts = Lines(i).Split(";"c)
                            Dim targetPoint As New Point(CInt(parts(0)), CInt(parts(1)))
                            Dim sourcePoint As New Point(CInt(parts(2)), CInt(parts(3)))
                            targetPixels.Add(targetPoint)
                            sourcePixels.Add(sourcePoint)
                        End If
                        If Lines(i).Contains(",") Then
                            parts = Lines(i).Split(","c)
                            Dim targetPoint As New Point(CInt(parts(0)), CInt(parts(1)))
                            Dim sourcePoint As New Point(CInt(parts(2)), CInt(parts(3)))
                            targetPixels.Add(targetPoint)
                            sourcePixels.Add(sourcePoint)
                        End If
                    Next

                    ' The arrays are assigned only after every row has parsed; a bad number or a
                    ' short row jumps to the empty Catch and leaves them unchanged, although iSize
                    ' may already hold the header size.
                    iSourcePixel = sourcePixels.ToArray
                    iTargetPixel = targetPixels.ToArray
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    'Convert CSV Pixel Remap file to UVMap
    Public Sub ConvertCSVToMap(OutputSize As Size, ByRef SourcePixel() As Point, ByRef TargetPixel() As Point)
        Dim savefile As New SaveFileDialog() 'Query Outputfile
        savefile.Filter = "Map File(*.png)|*.png"
        If savefile.ShowDialog = Windows.Forms.DialogResult.OK Then
            Main.ExportValue = 0.0F
            Main.ExportMode = True
            Main.Enabled = False

            ' As in ExportToMap, an existing file is deleted before rendering starts.
            If My.Computer.FileSystem.FileExists(savefile.FileName.ToString) Then
                My.Computer.FileSystem.DeleteFile(savefile.FileName.ToString)
            End If

            ' Any exception during rendering is swallowed, and the reset of ExportMode and Enabled
            ' after the Try still runs.
            Try
                Dim bmp As New Bitmap(OutputSize.Width, OutputSize.Height) 'Create Bitmap
                Dim pic As FastBitmap = New FastBitmap(bmp)
                pic.LockImage()

                Dim b As Double 'Variables for Rounding and Offset Calculation
                Dim g As Double
                Dim r As Double
                Dim a As Double
                Dim Offset_B As Double
                Dim Offset_G As Double

                Dim mapX As Integer 'Variables for Positioning
                Dim mapY As Integer
                Dim patchX As Integer
                Dim patchY As Integer

                For My_y As Integer = 0 To bmp.Height - 1 'Set background to 255,255,255,255 (The alpha channel is used to store parts of the data)
                    For My_x As Integer = 0 To bmp.Width - 1
                        pic.SetPixel(My_x, My_y, System.Drawing.Color.FromArgb(255, 255, 255, 255))
                    Next
                Next

                ' Here a point counts as outside when its target lies beyond OutputSize.
                Dim OutsidePatch As Boolean = False 'Check if fixture is outside of patch

                Dim lastProgressUpdate = Now

                ' Entries at the same index pair up: SourcePixel gives the encoded map coordinate
                ' and TargetPixel the drawn position, so TargetPixel needs at least as many
                ' entries as SourcePixel.
                For i = 0 To SourcePixel.Length - 1
                    mapX = SourcePixel(i).X
                    mapY = SourcePixel(i).Y
                    patchX = TargetPixel(i).X
                    patchY = TargetPixel(i).Y

                    'Calculate colors
                    r = mapX
                    a = mapY
                    ' This uses the same base-255 split and clamping as ExportToMap.
                    b = Math.Floor(r / 255)
                    Offset_B = r - (b * 255)
                    g = Math.Floor(a / 255)
                    Offset_G = a - (g * 255)


                    If b > 255 Then b = 255
                    If Offset_B > 255 Then Offset_B = 255
                    If g > 255 Then g = 255
                    If Offset_G > 255 Then Offset_G = 255

                    If b < 0 Then b = 0
                    If Offset_B < 0 Then Offset_B = 0
                    If g < 0 Then g = 0
                    If Offset_G < 0 Then Offset_G = 0

                    'Draw to bmp
                    If patchX < 0 Or patchY < 0 Or patchX > OutputSize.Width - 1 Or patchY > OutputSize.Height - 1 Then
                        OutsidePatch = True
                    Else
                        pic.SetPixel(patchX, patchY, System.Drawing.Color.FromArgb(Offset_G, b, Offset_B, g))
                    End If

                    If OutsidePatch = True Then Exit For

                    ' Progress is pushed at most about every 100 ms, which keeps repaints out of
                    ' most loop steps; on this scale the value runs toward 100 rather than 50.
                    If Now > lastProgressUpdate.AddMilliseconds(100) Then
                        lastProgressUpdate = Now
                        Main.ExportValue = Math.Round((i / SourcePixel.Length) * 100, 0)
                        Main.Invalidate()
                        Application.DoEvents()
                    End If
                Next

                pic.UnlockImage()

                If OutsidePatch = False Then 'Save Bitmap if all fixture are inside of the patch (else display error message)
                    bmp.Save(savefile.FileName)
                    HandMapToMediaServer(savefile.FileName)
                Else
                    Sellaza.Tools.Ui.MsgBox.Show("Export not possible, one or more fixtures are outside of the patch." & vbCrLf & "Please check that all fixtures are inside the patch region.", "Export Map Error", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

                End If
                bmp.Dispose()
                bmp = Nothing
            Catch ex As Exception

            End Try

            Main.ExportMode = False
            Main.Enabled = True
            Main.Invalidate()
        End If

    End Sub

End Module
