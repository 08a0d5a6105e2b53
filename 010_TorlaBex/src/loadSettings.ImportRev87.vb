' Reads one settings file into the warp editor's state, then updates the toolbox controls to
' match. Each value sits on its own line with no tags, so every read depends on all the reads
' before it. The control-point grid, output grid and most of the header are read first, outside
' any error handling. Everything from the screen ID onward is inside one Try: background,
' per-point flags, meshes with optional 3D geometry, markers, Artnet and SolvoTo settings, camera,
' colours and saved cameras. The toolbox sync, stretched-mode layout and a PNG mask beside the
' file are applied afterwards, even if that block stopped early.
Imports System.Drawing.Imaging
Imports System.Math
Imports MathLib.CPointD
Imports System.IO
Imports System.Windows.Media.Media3D
Imports Media3D = System.Windows.Media.Media3D

Partial Module loadSettings

    ''' <summary>
    ''' Closes loadfile itself, so the caller must not read from it afterwards. lfile is only used
    ''' to build the path of the mask image next to the settings file.
    ''' </summary>
    Private Sub importRev87(ByRef loadfile As System.IO.StreamReader, ByVal lfile As String)
        Dim EnableArtnet As Boolean
        Dim dbl As Double

        ' The first line is a probe for the decimal separator. CDbl parses with the current
        ' culture, so text that reads back as 123 means the file's separator was taken as a group
        ' separator, and 1.23 means it parsed as a decimal point. Any other value leaves
        ' ReplaceCommaWithDot unchanged.
        dbl = CDbl(loadfile.ReadLine())
        If dbl = 123 Then ReplaceCommaWithDot = True
        If dbl = 1.23 Then ReplaceCommaWithDot = False

        ' These four counts set the bounds of the grid loops below. The loops use inclusive upper
        ' bounds, so each axis has one more point than its count.
        TorlaBex.NX = CInt(loadfile.ReadLine())
        TorlaBex.NY = CInt(loadfile.ReadLine())
        TorlaBex.ResolutionX = CInt(loadfile.ReadLine())
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine())
        General.toolbox.numResX.Value = TorlaBex.ResolutionX
        General.toolbox.numResY.Value = TorlaBex.ResolutionY

        ' The control grid is stored row by row with x, y, z on three lines per point. For
        ' example, NX = 3 and NY = 2 gives 4 × 3 = 12 points, which is 36 lines.
        For dummy1 = 0 To TorlaBex.NX

            For dummy2 = 0 To TorlaBex.NY
                TorlaBex.InP(dummy1, dummy2).x = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(dummy1, dummy2).y = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(dummy1, dummy2).z = StringToDouble(loadfile.ReadLine())
            Next dummy2
        Next dummy1

        ' The output grid stores three offsets per point here. Its NotInUse flags come later in a
        ' separate pass over the same (ResolutionX+1) × (ResolutionY+1) order.
        For dummy1 = 0 To TorlaBex.ResolutionX
            For dummy2 = 0 To TorlaBex.ResolutionY

                TorlaBex.OutP(dummy1, dummy2).xoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(dummy1, dummy2).yoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(dummy1, dummy2).zoffset = StringToDouble(loadfile.ReadLine())

            Next dummy2
        Next dummy1
        TorlaBex.changesmade = True

        ' From here on, a malformed or truncated line jumps to the catch. The rest of this block
        ' is then skipped, but the toolbox sync after it still runs with whatever was loaded.
        Try
            TorlaBex.ScreenID = CInt(loadfile.ReadLine())
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine())
            TorlaBex.ShowIP = CBool(loadfile.ReadLine())
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = CBool(loadfile.ReadLine())
            TorlaBex.INVY = CBool(loadfile.ReadLine())
            TorlaBex.SWAPXY = CBool(loadfile.ReadLine())
            TorlaBex.DrawBackGround = CBool(loadfile.ReadLine())
            TorlaBex.BGTextureFile = loadfile.ReadLine()
            ' A missing or unreadable background image is ignored. The background settings are
            ' still applied, and bitBackGround keeps its previous bitmap.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception

            End Try

            General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround

            If TorlaBex.DrawBackGround Then TorlaBex.ShowBG() Else TorlaBex.HideBG()


            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine())
            ' Stored as text here and only acted on after the file is closed, by the Select Case
            ' near the end.
            TorlaBex.StrechedOrientation = loadfile.ReadLine()

            ' Second pass over the output grid, with one Boolean line per point, in the same row
            ' order as the offsets above.
            For dummy2 = 0 To TorlaBex.ResolutionX
                For dummy3 = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(dummy2, dummy3).NotInUse = CBool(loadfile.ReadLine())
                Next dummy3
            Next dummy2

            ' Clears both the renderer and the collection first, so the meshes in the file replace
            ' any current ones instead of being added to them.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine())
            Dim MeshItems As Integer = CInt(loadfile.ReadLine())
            ' Every mesh record starts with a 10-line header. Further sections depend on the name:
            ' "Mesh" adds the grids, "3d" adds WPF geometry, and both are read in that order if
            ' both match. Contains is case-sensitive. A name with neither substring uses only its
            ' header lines and the item is discarded.
            For dummy2 = 1 To MeshItems

                Dim m As New MeshItem

                m.Name = loadfile.ReadLine()
                ' The type is set to FFDMesh for every record, whatever kind of mesh the name
                ' suggests.
                m.Type = TorlaBex.Meshtypes.FFDMesh
                m.NX = CInt(loadfile.ReadLine())
                m.NY = CInt(loadfile.ReadLine())
                m.ResolutionX = CInt(loadfile.ReadLine())
                m.ResolutionY = CInt(loadfile.ReadLine())
                m.XOffset = StringToDouble(loadfile.ReadLine())
                m.YOffset = StringToDouble(loadfile.ReadLine())
                m.ZOffset = StringToDouble(loadfile.ReadLine())
                m.Zfactor = StringToDouble(loadfile.ReadLine())
                m.Aspectfactor = StringToDouble(loadfile.ReadLine())

                If m.Name.Contains("Mesh") Then

                    For dummy3 = 0 To m.NX
                        For dummy4 = 0 To m.NY
                            m.InP(dummy3, dummy4).x = StringToDouble(loadfile.ReadLine())
                            m.InP(dummy3, dummy4).y = StringToDouble(loadfile.ReadLine())
                            m.InP(dummy3, dummy4).z = StringToDouble(loadfile.ReadLine())
                        Next dummy4
                    Next dummy3

                    ' Output points here use eight lines each, in the order NotInUse, three
                    ' offsets, u, v, uoffset, voffset. That differs from the top-level grid, which
                    ' stores only three offsets per point.
                    For dummy3 = 0 To m.ResolutionX
                        For dummy4 = 0 To m.ResolutionY
                            m.OutP(dummy3, dummy4).NotInUse = CBool(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).xoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).yoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).zoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).u = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).v = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).uoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(dummy3, dummy4).voffset = StringToDouble(loadfile.ReadLine())
                        Next dummy4
                    Next dummy3

                    ' Only "Mesh" items enter MeshCol. "3d" items are handed to AddMeshListItem3DS
                    ' instead.
                    TorlaBex.MeshCol.Add(m, m.Name)
                    TorlaBex.InitWithCurrentWarpItem(m.Name)  'Kopieren von allen InP, OutP in das momentane Warpobjekt!

                End If

                Dim vismeshgeom As New Media3D.MeshGeometry3D
                Dim vismeshitem As New Media3D.ModelVisual3D

                If m.Name.Contains("3d") Then
                    vismeshgeom.Positions.Clear()
                    vismeshgeom.TriangleIndices.Clear()
                    vismeshgeom.Normals.Clear()
                    vismeshgeom.TextureCoordinates.Clear()

                    Dim x, y, z As Double

                    Dim _3Dindex As Integer
                    Dim _3Dv3 As Integer
                    Dim _3Dt As Integer
                    Dim _3Dvn As Integer
                    Dim _3Dvt As Integer
                    Dim _3Dface As Integer

                    ' Each geometry list is stored as a count followed by its entries. Subtracting
                    ' 1 fits the inclusive loop: a count of 4 loops 0 to 3, and a count of 0 gives
                    ' −1, which skips the loop.
                    _3Dv3 = CInt(loadfile.ReadLine()) - 1

                    For _3Dface = 0 To _3Dv3
                        x = StringToDouble(loadfile.ReadLine())
                        y = StringToDouble(loadfile.ReadLine())
                        z = StringToDouble(loadfile.ReadLine())

                        vismeshgeom.Positions.Add(New Media3D.Point3D(x, y, z))
                    Next _3Dface

                    _3Dt = CInt(loadfile.ReadLine()) - 1

                    ' Indices are one per line and refer to entries of Positions, so they must be
                    ' read after the positions.
                    For _3Dface = 0 To _3Dt
                        _3Dindex = CInt(loadfile.ReadLine())
                        vismeshgeom.TriangleIndices.Add(_3Dindex)
                    Next _3Dface

                    _3Dvn = CInt(loadfile.ReadLine()) - 1

                    For _3Dface = 0 To _3Dvn
                        x = StringToDouble(loadfile.ReadLine())
                        y = StringToDouble(loadfile.ReadLine())
                        z = StringToDouble(loadfile.ReadLine())
                        vismeshgeom.Normals.Add(New Point3D(x, y, z))
                    Next _3Dface

                    ' Texture coordinates take two lines each, compared with three for positions
                    ' and normals.
                    _3Dvt = CInt(loadfile.ReadLine()) - 1

                    For _3Dface = 0 To _3Dvt
                        x = StringToDouble(loadfile.ReadLine())
                        y = StringToDouble(loadfile.ReadLine())
                        vismeshgeom.TextureCoordinates.Add(New System.Windows.Point(x, y))
                    Next _3Dface

                    ' Every imported 3D mesh shares the same TorlaBex.mat material object.
                    vismeshitem.Content = New Media3D.GeometryModel3D(vismeshgeom, TorlaBex.mat)

                    TorlaBex.AddMeshListItem3DS(m.Name, vismeshitem, vismeshgeom, Nothing)

                End If

            Next dummy2

            ' The selected mesh name follows the whole mesh list. It is applied through
            ' UpdateCurrentWarpItem and then SwitchToSelectedObj.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()

            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.MarkerCol.Clear()
            TorlaBex.MarkerIndex = CInt(loadfile.ReadLine())
            Dim MarkerItems As Integer = CInt(loadfile.ReadLine())

            ' Each marker record is 9 lines: name, x, y, z, radius, red, green, blue.
            ' Color.FromArgb throws for components outside 0–255, which ends the Try block.
            For dummy2 = 1 To MarkerItems
                Dim mn As String = loadfile.ReadLine()
                Dim mpx As Double = StringToDouble(loadfile.ReadLine())
                Dim mpy As Double = StringToDouble(loadfile.ReadLine())
                Dim mpz As Double = StringToDouble(loadfile.ReadLine())
                ' The two trailing constructor arguments are zero, and Radius is set from the file
                ' immediately after.
                Dim mMarker As New MarkerItem(mn, New Point3D(mpx, mpy, mpz), 0R, 0R)
                mMarker.Radius = StringToDouble(loadfile.ReadLine())
                Dim mR As Integer = CInt(loadfile.ReadLine())
                Dim mG As Integer = CInt(loadfile.ReadLine())
                Dim mB As Integer = CInt(loadfile.ReadLine())
                mMarker.Colour = Color.FromArgb(mR, mG, mB)
                TorlaBex.MarkerCol.Add(mMarker, mn)
            Next dummy2

            General.toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine())
            General.toolbox.UpdateMarkerList()

            '''''''''''''''''''''''''''''''''''''''''''''PreviewBack - Kompatibilitaet''''''''''''''''''''''''''''''''''

            TorlaBex.PBIP = loadfile.ReadLine()
            ' EnableArtnet is kept in a local and applied only after the Try. If reading stops
            ' before this line, it stays False and Artnet is switched off.
            TorlaBex.PBDomain = CInt(loadfile.ReadLine())
            EnableArtnet = CBool(loadfile.ReadLine())

            CreateArtnetInput.ArtnetInput.InputSubnet = CInt(loadfile.ReadLine())
            CreateArtnetInput.ArtnetInput.InputUniverse = CInt(loadfile.ReadLine())
            CreateArtnetInput.ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine())

            ' Four SolvoTo values follow in fixed order: site, device, enabled flag, interval.
            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine())
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine())
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine())
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine())

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine())

            ' Roll, aspect, lens shift, near and far go straight to toolbox controls. The
            ' position, look-at point and FOV are kept on TorlaBex and copied to the controls
            ' after the Try.
            Dim CamRoll As Double = StringToDouble(loadfile.ReadLine())
            General.toolbox.numCamRoll.Value = CDec(CamRoll)

            General.toolbox.numCamAspect.Value = CDec(StringToDouble(loadfile.ReadLine()))

            General.toolbox.numLensX.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numLensY.Value = CDec(StringToDouble(loadfile.ReadLine()))

            General.toolbox.numCamNear.Value = CDec(StringToDouble(loadfile.ReadLine()))
            General.toolbox.numCamFar.Value = CDec(StringToDouble(loadfile.ReadLine()))


            Dim r, g, b As Integer
            r = CInt(loadfile.ReadLine())
            g = CInt(loadfile.ReadLine())
            b = CInt(loadfile.ReadLine())

            ' One RGB triple sets the grid colour on the button, the mesh and the wireframe.
            General.toolbox.btnGridCol.BackColor = Color.FromArgb(r, g, b)
            TorlaBex.SetMeshColor(Color.FromArgb(r, g, b))
            TorlaBex.SWireSetColor(Color.FromArgb(r, g, b)) 'wird überfahren von 3DS Gitter

            Dim rbg, gbg, bbg As Integer
            rbg = CInt(loadfile.ReadLine())
            gbg = CInt(loadfile.ReadLine())
            bbg = CInt(loadfile.ReadLine())

            General.toolbox.btnBGCol.BackColor = Color.FromArgb(rbg, gbg, bbg)
            TorlaBex.BackColor = Color.FromArgb(rbg, gbg, bbg)
            General.toolbox.transcol = Color.FromArgb(rbg, gbg, bbg)
            ' The WPF background colour is only set when no background image is drawn, so the
            ' image is not covered by a solid colour.
            If Not TorlaBex.DrawBackGround Then TorlaBex.SetWPFBGColor(Color.FromArgb(rbg, gbg, bbg))

            ' Each saved camera is 17 lines long, ending with two integers for PBCamSite and
            ' PBCamDevice. Cameras are keyed by name in CamCol.
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = CInt(loadfile.ReadLine())
            Dim CamItems As Integer = CInt(loadfile.ReadLine())

            For dummy2 = 1 To CamItems
                Dim cam As New CamItem
                cam.Name = loadfile.ReadLine()
                cam.XPos = StringToDouble(loadfile.ReadLine())
                cam.YPos = StringToDouble(loadfile.ReadLine())
                cam.ZPos = StringToDouble(loadfile.ReadLine())
                cam.LookAtXPos = StringToDouble(loadfile.ReadLine())
                cam.LookAtYPos = StringToDouble(loadfile.ReadLine())
                cam.LookAtZPos = StringToDouble(loadfile.ReadLine())
                cam.LensShiftX = StringToDouble(loadfile.ReadLine())
                cam.LensShiftY = StringToDouble(loadfile.ReadLine())
                cam.Near = StringToDouble(loadfile.ReadLine())
                cam.Far = StringToDouble(loadfile.ReadLine())
                cam.FOV = StringToDouble(loadfile.ReadLine())
                cam.Lens = StringToDouble(loadfile.ReadLine())
                cam.Roll = StringToDouble(loadfile.ReadLine())
                cam.Aspect = StringToDouble(loadfile.ReadLine())
                cam.PBCamSite = CInt(loadfile.ReadLine())
                cam.PBCamDevice = CInt(loadfile.ReadLine())

                TorlaBex.CamCol.Add(cam, cam.Name)
            Next dummy2

            ' As with meshes, the current camera name follows the list and is applied through
            ' UpdateCurrentCamItem and then SwitchToSelectedCam.
            TorlaBex.CurrentCamName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)

        Catch ex As Exception
            ' Shows the exception message. Values read before the failure stay in place.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        loadfile.Close()

        ' This sync runs after the stream is closed, whether or not the Try completed. Fields the
        ' file never reached keep their earlier values.
        General.toolbox.numID.Value = TorlaBex.ScreenID
        General.toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        General.toolbox.cbxIP.Checked = TorlaBex.ShowIP
        General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        General.toolbox.numPrecision.Value = CDec(TorlaBex.Precision)
        General.toolbox.cbxInvX.Checked = TorlaBex.INVX
        General.toolbox.cbxInvY.Checked = TorlaBex.INVY
        General.toolbox.cbxSwapXY.Checked = TorlaBex.SWAPXY
        General.toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
        General.toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)
        General.toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
        General.toolbox.numYOff.Value = CDec(TorlaBex.YOffset)
        ' The Z control shows the negated offset. For example, a ZOffset of 2.5 displays as −2.5.
        General.toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)
        General.toolbox.RefreshMeshItemList()
        General.toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        General.toolbox.RefreshCamItemList()
        General.toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        General.toolbox.numArtSubnet.Value = CreateArtnetInput.ArtnetInput.InputSubnet
        General.toolbox.numArtUniverse.Value = CreateArtnetInput.ArtnetInput.InputUniverse
        General.toolbox.numArtStart.Value = CreateArtnetInput.ArtnetInput.InputStartAddress
        General.toolbox.SwitchArtnet(EnableArtnet)
        General.toolbox.cbxEnableArtnet.Checked = EnableArtnet

        General.toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        General.toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        General.toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        General.toolbox.numInterval.Value = SolvoTo.SolvoToInterval

        General.toolbox.numCamX.Value = CDec(TorlaBex.CamX)
        General.toolbox.numCamY.Value = CDec(TorlaBex.CamY)
        General.toolbox.numCamZ.Value = CDec(TorlaBex.CamZ)
        General.toolbox.numLookX.Value = CDec(TorlaBex.CamLookX)
        General.toolbox.numLookY.Value = CDec(TorlaBex.CamLookY)
        General.toolbox.numLookZ.Value = CDec(TorlaBex.CamLookZ)
        General.toolbox.numCamFOV.Value = CDec(TorlaBex.CamFov)

        ' The texture is reset to the default before UpdateTextureFile applies TextureFile.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()

        ' Re-applies the saved stretched layout, passing False to each call. Orientation strings
        ' not listed here leave the layout as it is.
        If TorlaBex.StrechedMode Then
            Select Case TorlaBex.StrechedOrientation
                Case "Left" : TorlaBex.MeToLeft(False)
                Case "Right" : TorlaBex.MeToRight(False)
                Case "Q1" : TorlaBex.MeToQ1(False)
                Case "Q2" : TorlaBex.MeToQ2(False)
                Case "Q3" : TorlaBex.MeToQ3(False)
                Case "Q4" : TorlaBex.MeToQ4(False)
                Case "T1" : TorlaBex.MeToTripple1(False)
                Case "T2" : TorlaBex.MeToTripple2(False)
                Case "T3" : TorlaBex.MeToTripple3(False)
            End Select
        End If

        General.toolbox.RefreshMeshList()

        ' changesmade is set again after the layout calls and the UI refresh. Invalidate then
        ' redraws the loaded state.
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
        TorlaBex.Focus()

        ' exitwithsave is cleared after every load, including one that stopped early.
        TorlaBex.exitwithsave = False

        ' Drops the last three characters and appends "png". For example, "show.txt" becomes
        ' "show." and then "show.png", so the mask sits next to a settings file with a
        ' three-letter extension.
        Dim maskfile As String = lfile
        maskfile = maskfile.Substring(0, maskfile.Length - 3)

        Try
            Dim maskImage = New Bitmap(maskfile & "png")
            ' The mask is redrawn at the size of MaskCanvas.ICMask over a white background, so
            ' transparent pixels become white. Any failure, such as a missing PNG, is ignored and
            ' no mask is applied.
            Dim scaledMask = New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim msk As Graphics = Graphics.FromImage(scaledMask)
            msk.Clear(Color.White)
            msk.DrawImage(maskImage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            maskImage.Dispose()
            MaskCanvas.ApplyMaskToBG(scaledMask)
        Catch ex As Exception

        End Try

    End Sub

End Module
