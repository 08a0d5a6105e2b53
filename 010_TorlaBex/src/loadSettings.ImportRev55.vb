' Reads a settings file laid out one value per line into TorlaBex's warp grids, mesh collection,
' camera and network settings, then copies those values into the toolbox controls. The order of
' the ReadLine calls is the file format, so a read added, dropped or moved here shifts every value
' after it. The core grids are read outside any error handling, and the later sections sit in a
' Try that reports an incomplete read but still lets the toolbox sync with whatever was loaded.
' Afterwards it reapplies the stretched layout, applies a PNG stored beside the settings file as a
' background mask, and sets the thread to the invariant culture.
Imports MathLib
Imports Elvozo
Imports Elvozo.Controls
Imports Elvozo.Common
Imports Elvozo.Common.Cameras
Imports Elvozo.Common.Models
Imports Elvozo.Common.EventManager3D
Imports Elvozo.Visuals
Imports System.Drawing.Imaging
Imports System.Windows.Media.Media3D

Partial Module loadSettings
    ''' <summary>
    ''' The caller must position loadfile at the decimal test line. This routine closes the reader,
    ''' so the caller cannot read from it afterwards.
    ''' </summary>
    Private Sub importRev55(ByRef loadfile As System.IO.StreamReader, lfile As String)
        Dim file As String
        Dim EnableArtnet As Boolean
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.CurrentUICulture

        ' The test line is converted with the current culture. A result of 123 means the file's
        ' decimal mark was read as a group separator, and 1.23 means it was read as a decimal
        ' point. Any other value leaves ReplaceCommaWithDot as it was.
        Dim wert As Double 'Teste Dezimal-Trennzeichen
        wert = loadfile.ReadLine()
        If wert = 123 Then
            ReplaceCommaWithDot = True
        End If
        If wert = 1.23 Then
            ReplaceCommaWithDot = False
        End If

        TorlaBex.NX = loadfile.ReadLine()
        TorlaBex.NY = loadfile.ReadLine()
        TorlaBex.ResolutionX = loadfile.ReadLine()
        TorlaBex.ResolutionY = loadfile.ReadLine()
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY
        ' Both bounds are inclusive, so the grid holds (NX+1)*(NY+1) points at two lines each. For
        ' example, NX=3 and NY=2 give 12 points and 24 lines.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine())
            Next
        Next
        ' The output grid is also inclusive on both axes and stores only the x and y offsets here.
        ' The NotInUse flags for the same points come in a separate pass further down.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())
            Next
        Next
        TorlaBex.changesmade = True
        ' Everything from here on is optional tail data. A failure shows the message, skips the
        ' rest of the section, and still falls through to the toolbox sync below, which then uses
        ' values from before the load for any field that was not reached.
        Try
            TorlaBex.ScreenID = loadfile.ReadLine()
            TorlaBex.ShowScreenID = loadfile.ReadLine()
            TorlaBex.ShowIP = loadfile.ReadLine()
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = loadfile.ReadLine()
            TorlaBex.INVY = loadfile.ReadLine()
            TorlaBex.DrawBackGround = loadfile.ReadLine()
            TorlaBex.BGTextureFile = loadfile.ReadLine()
            ' A missing or unreadable background image only skips the bitmap, its update and the
            ' show/hide step. The reads that follow still run.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
                TorlaBex.changesmade = True

                If TorlaBex.DrawBackGround Then
                    TorlaBex.ShowBG()
                Else
                    TorlaBex.HideBG()
                End If
            Catch ex As Exception

            End Try
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.StrechedMode = loadfile.ReadLine()
            TorlaBex.StrechedOrientation = loadfile.ReadLine()
            ' This is a second pass over the same inclusive output grid. The NotInUse flags must
            ' follow the camera-offset block in exactly this order.
            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = loadfile.ReadLine()
                Next
            Next
            ' Existing renderer items and the collection are cleared before loading, so the file
            ' replaces the mesh list instead of adding to it.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = loadfile.ReadLine()
            ' The loop bound is read from the file once, before the first pass. A count of 0 skips
            ' straight to the current-mesh name. Each record starts with the same eleven header
            ' lines.
            For i As Integer = 1 To loadfile.ReadLine()
                Dim aMesh As New MeshItem
                aMesh.Name = loadfile.ReadLine()
                aMesh.Type = TorlaBex.Meshtypes.FFDMesh
                aMesh.NX = loadfile.ReadLine()
                aMesh.NY = loadfile.ReadLine()
                aMesh.ResolutionX = loadfile.ReadLine()
                aMesh.ResolutionY = loadfile.ReadLine()
                aMesh.XOffset = StringToDouble(loadfile.ReadLine())
                aMesh.YOffset = StringToDouble(loadfile.ReadLine())
                aMesh.ZOffset = StringToDouble(loadfile.ReadLine())
                aMesh.Zfactor = StringToDouble(loadfile.ReadLine())
                aMesh.Aspectfactor = StringToDouble(loadfile.ReadLine())

                ' The body layout depends on the name. Names containing "Mesh" carry a grid, and
                ' names containing "3d" carry geometry. A name containing both is read through
                ' both blocks in that order, and a name matching neither carries only the header.
                If aMesh.Name.Contains("Mesh") Then
                    For j = 0 To aMesh.NX
                        For k = 0 To aMesh.NY
                            aMesh.InP(j, k).x = StringToDouble(loadfile.ReadLine())
                            aMesh.InP(j, k).y = StringToDouble(loadfile.ReadLine())
                        Next
                    Next
                    ' Each output point takes seven lines, in the order NotInUse, xoffset,
                    ' yoffset, u, v, uoffset, voffset. For example, ResolutionX=1 and
                    ' ResolutionY=1 give 4 points and 28 lines.
                    For j = 0 To aMesh.ResolutionX
                        For k = 0 To aMesh.ResolutionY
                            aMesh.OutP(j, k).NotInUse = loadfile.ReadLine()
                            aMesh.OutP(j, k).xoffset = StringToDouble(loadfile.ReadLine())
                            aMesh.OutP(j, k).yoffset = StringToDouble(loadfile.ReadLine())
                            aMesh.OutP(j, k).u = StringToDouble(loadfile.ReadLine())
                            aMesh.OutP(j, k).v = StringToDouble(loadfile.ReadLine())
                            aMesh.OutP(j, k).uoffset = StringToDouble(loadfile.ReadLine())
                            aMesh.OutP(j, k).voffset = StringToDouble(loadfile.ReadLine())
                        Next
                    Next
                    ' The name is used as the collection key, so two records with the same name
                    ' will make this Add throw, which ends the load through the outer Catch.
                    TorlaBex.MeshCol.Add(aMesh, aMesh.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMesh.Name)
                End If

                If aMesh.Name.Contains("3d") Then

                    Dim mymesh3D As New MeshGeometry3D()
                    Dim model3D As New ModelVisual3D()
                    mymesh3D.Positions.Clear()
                    mymesh3D.TriangleIndices.Clear()
                    mymesh3D.Normals.Clear()
                    mymesh3D.TextureCoordinates.Clear()
                    Dim xcor, ycor, zcor As Double
                    Dim anint As Integer
                    ' Each of the four geometry arrays is prefixed by its own element count. A
                    ' count of 0 gives an empty loop because the bound becomes -1. Positions and
                    ' normals take three lines per item, texture coordinates take two, and
                    ' triangle indices take one.
                    For n As Integer = 0 To CInt(loadfile.ReadLine()) - 1
                        xcor = StringToDouble(loadfile.ReadLine())
                        ycor = StringToDouble(loadfile.ReadLine())
                        zcor = StringToDouble(loadfile.ReadLine())
                        mymesh3D.Positions.Add(New Point3D(xcor, ycor, zcor))
                    Next
                    For n As Integer = 0 To CInt(loadfile.ReadLine()) - 1
                        anint = loadfile.ReadLine()
                        mymesh3D.TriangleIndices.Add(anint)
                    Next
                    For n As Integer = 0 To CInt(loadfile.ReadLine()) - 1
                        xcor = StringToDouble(loadfile.ReadLine())
                        ycor = StringToDouble(loadfile.ReadLine())
                        zcor = StringToDouble(loadfile.ReadLine())
                        mymesh3D.Normals.Add(New Point3D(xcor, ycor, zcor))
                    Next
                    For n As Integer = 0 To CInt(loadfile.ReadLine()) - 1
                        xcor = StringToDouble(loadfile.ReadLine())
                        ycor = StringToDouble(loadfile.ReadLine())
                        mymesh3D.TextureCoordinates.Add(New System.Windows.Point(xcor, ycor))
                    Next
                    ' Every loaded 3D mesh shares TorlaBex.mat as its material.
                    model3D.Content = New GeometryModel3D(mymesh3D, TorlaBex.mat)

                    TorlaBex.AddMeshListItem3DS(aMesh.Name, model3D, mymesh3D, Nothing)
                End If
            Next
            ' The selected mesh name is read after all records, so the update and switch calls can
            ' resolve it against the rebuilt collection.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            ' PB IP Settings
            TorlaBex.PBIP = loadfile.ReadLine()
            TorlaBex.PBDomain = loadfile.ReadLine()
            ' Artnet
            EnableArtnet = loadfile.ReadLine()
            ' Artnet Settings
            ArtnetInput.InputSubnet = loadfile.ReadLine()
            ArtnetInput.InputUniverse = loadfile.ReadLine()
            ArtnetInput.InputStartAddress = loadfile.ReadLine()

            'PB Morph Settings
            SolvoTo.SolvoToSiteID = loadfile.ReadLine()
            SolvoTo.SolvoToDeviceID = loadfile.ReadLine()
            SolvoTo.SolvoToEnabled = loadfile.ReadLine()
            SolvoTo.SolvoToInterval = loadfile.ReadLine()
            'PB Cam Settings
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine())


        Catch ex As Exception
            ' Only the tail section reports errors here. A failure in the core grid reads above
            ' propagates to the caller, and the reader is then never closed.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try
        loadfile.Close()
        ' The toolbox is synced from the TorlaBex and module values after closing, including after
        ' a partial read.
        toolbox.numID.Value = TorlaBex.ScreenID
        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        toolbox.numPrecision.Value = TorlaBex.Precision
        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.numZoom.Value = TorlaBex.Zfactor
        toolbox.numAspect.Value = TorlaBex.Aspectfactor
        toolbox.numXOff.Value = TorlaBex.XOffset
        toolbox.numYOff.Value = TorlaBex.YOffset
        ' The Z control shows the negated offset, so a stored ZOffset of -5 appears as 5.
        toolbox.numZ.Value = -1 * TorlaBex.ZOffset
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        ' EnableArtnet holds the Art-Net enabled flag read from the file.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet
        toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        toolbox.numInterval.Value = SolvoTo.SolvoToInterval

        toolbox.numCamX.Value = TorlaBex.CamX
        toolbox.numCamY.Value = TorlaBex.CamY
        toolbox.numCamZ.Value = TorlaBex.CamZ
        toolbox.numLookX.Value = TorlaBex.CamLookX
        toolbox.numLookY.Value = TorlaBex.CamLookY
        toolbox.numLookZ.Value = TorlaBex.CamLookZ
        toolbox.numCamFOV.Value = TorlaBex.CamFov

        TorlaBex.UpdateTextureFile()
        ' The stored orientation code picks the layout to reapply. An unrecognised code matches no
        ' Case and leaves the layout unchanged.
        If TorlaBex.StrechedMode Then
            Select Case TorlaBex.StrechedOrientation
                Case "Left"
                    TorlaBex.MeToLeft(False)
                Case "Right"
                    TorlaBex.MeToRight(False)
                Case "Q1"
                    TorlaBex.MeToQ1(False)
                Case "Q2"
                    TorlaBex.MeToQ2(False)
                Case "Q3"
                    TorlaBex.MeToQ3(False)
                Case "Q4"
                    TorlaBex.MeToQ4(False)
                Case "T1"
                    TorlaBex.MeToTripple1(False)
                Case "T2"
                    TorlaBex.MeToTripple2(False)
                Case "T3"
                    TorlaBex.MeToTripple3(False)
            End Select
        End If
        toolbox.RefreshMeshList()
        TorlaBex.changesmade = True

        TorlaBex.Invalidate()
        TorlaBex.Focus()
        TorlaBex.exitwithsave = False

        ' The companion mask path is built by replacing the last three characters of the settings
        ' path with "png". For example, "show.set" becomes "show.png", which assumes a
        ' three-letter extension.
        file = lfile
        file = file.Substring(0, file.Length - 3)
        Try
            Dim bit As Bitmap
            Dim savebit As Bitmap
            Dim newgraph As Graphics
            bit = New Bitmap(file + "png")
            '== Alpha Kanal von Maske
            savebit = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            newgraph = Graphics.FromImage(savebit)
            newgraph.Clear(Color.White)
            newgraph.DrawImage(bit, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            ' The source bitmap is disposed here and only the scaled copy is passed on. If the PNG
            ' is missing or fails to load, this whole step is skipped silently.
            bit.Dispose()
            MaskCanvas.ApplyMaskToBG(savebit)
        Catch ex As Exception

        End Try
        ' The thread is left on the invariant culture rather than the culture it had on entry, so
        ' later culture-dependent conversions on this thread see invariant formatting.
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture
        System.Threading.Thread.CurrentThread.CurrentUICulture = System.Globalization.CultureInfo.InvariantCulture
    End Sub
End Module
