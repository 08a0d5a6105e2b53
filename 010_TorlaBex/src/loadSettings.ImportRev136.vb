' Restores a whole editor session from a text settings stream that holds one value per line. Each
' value goes straight into TorlaBex fields, toolbox controls or module-level settings. Values are
' read strictly in file order, so every ReadLine must match the order in which the file was
' written: first the main input and output grids, then, inside one Try, the display options, the
' mesh, marker and camera collections and the toolbox switches. If a read or conversion fails, the
' rest of the Try is skipped, a message is shown and what was already loaded is kept. After the
' stream is closed, the loaded values are copied into the toolbox and the texture, stretched
' layout and an optional mask image are applied.
Imports System.IO
Imports System.Windows.Forms
Partial Module loadSettings
    ''' <summary>
    ''' The stream is closed inside this method, so the caller must not read from it afterwards.
    ''' lfile is the settings path, used at the end to find the mask image.
    ''' </summary>
    Private Sub importRev136(ByRef loadfile As StreamReader, lfile As String)
        Dim EnableArtnet As Boolean
        ' Markers are cleared before anything is read, so a file that fails later never leaves old
        ' markers mixed with new ones.
        toolbox.DeleteAllMarkers()
        ' The first line is a decimal-mark probe. With implicit conversion under the current
        ' culture, a stored "1.23" becomes 123 where the dot is a group separator, and 1.23 where
        ' the dot is the decimal mark. Any other result leaves ReplaceCommaWithDot as it was.
        Dim DotCommaCheck As Double = loadfile.ReadLine()
        ' This runs before the first StringToDouble call, so every later numeric read sees the
        ' flag chosen from the probe.
        If DotCommaCheck = 123 Then ReplaceCommaWithDot = True
        If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

        ' The grid sizes are read before the loops that use them as upper bounds. These lines are
        ' converted implicitly rather than through StringToDouble.
        TorlaBex.NX = loadfile.ReadLine
        TorlaBex.NY = loadfile.ReadLine
        TorlaBex.ResolutionX = loadfile.ReadLine
        TorlaBex.ResolutionY = loadfile.ReadLine
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY

        ' The bounds are inclusive, so the grid has (NX+1)*(NY+1) control points of three lines
        ' each. For example, NX=3 and NY=2 give 12 points and 36 lines.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next
        Next

        ' Each output point takes six lines: initial position followed by offset. NotInUse is not
        ' here; it is read in a separate full pass further down.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).InitX = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).InitY = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).InitZ = StringToDouble(loadfile.ReadLine)

                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next
        ' Set before the Try, so the session counts as changed even if the optional part of the
        ' file is missing or fails.
        TorlaBex.changesmade = True
        ' Everything from here to the end of the Try can stop at the first bad or missing line.
        ' The fields that follow then keep the values they already had.
        Try
            TorlaBex.ScreenID = loadfile.ReadLine
            TorlaBex.ShowScreenID = loadfile.ReadLine
            TorlaBex.ShowIP = loadfile.ReadLine
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)
            TorlaBex.TextureFile = loadfile.ReadLine()
            TorlaBex.INVX = loadfile.ReadLine()
            TorlaBex.INVY = loadfile.ReadLine
            TorlaBex.SWAPXY = loadfile.ReadLine

            TorlaBex.DrawBackGround = loadfile.ReadLine
            TorlaBex.BGTextureFile = loadfile.ReadLine()
            ' A background image that cannot be opened is ignored. bitBackGround keeps its
            ' previous bitmap and reading carries on with the next line.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception
            End Try

            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            ' Shows or hides the background according to the flag just read, whether or not the
            ' bitmap loaded.
            If TorlaBex.DrawBackGround = True Then TorlaBex.ShowBG() Else TorlaBex.HideBG()
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.StrechedMode = loadfile.ReadLine
            TorlaBex.StrechedOrientation = loadfile.ReadLine
            ' A second pass over the same inclusive output grid, one line per point, in the same
            ' i-then-j order as the first pass.
            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = loadfile.ReadLine
                Next
            Next

            ' Existing meshes are removed from both the renderer and MeshCol before the new ones
            ' are read, so the collection holds only this file's meshes.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            ' Section label line; it is read only to advance the stream.
            Dim meshlabel As String = loadfile.ReadLine()
            TorlaBex.MeshIndex = loadfile.ReadLine()
            Dim numMesh As Integer = loadfile.ReadLine()
            For g = 1 To numMesh
                Dim aMesh As New MeshItem
                Dim meshtypeString As String = loadfile.ReadLine()
                aMesh.Name = loadfile.ReadLine
                ' An unrecognised type string leaves aMesh.Type at its default value, and reading
                ' continues.
                Select Case meshtypeString
                    Case "FFDMesh"
                        aMesh.Type = TorlaBex.Meshtypes.FFDMesh
                    Case "_3ds"
                        aMesh.Type = TorlaBex.Meshtypes._3ds
                    Case "CircularSphereMap"
                        aMesh.Type = TorlaBex.Meshtypes.CircularSphereMap
                    Case "CircularDomeMaster"
                        aMesh.Type = TorlaBex.Meshtypes.CircularDomeMaster
                    Case "TriangleMesh"
                        aMesh.Type = TorlaBex.Meshtypes.TriangleMesh
                End Select
                aMesh.NX = loadfile.ReadLine
                aMesh.NY = loadfile.ReadLine
                aMesh.ResolutionX = loadfile.ReadLine()
                aMesh.ResolutionY = loadfile.ReadLine()
                aMesh.XOffset = StringToDouble(loadfile.ReadLine)
                aMesh.YOffset = StringToDouble(loadfile.ReadLine)
                aMesh.ZOffset = StringToDouble(loadfile.ReadLine)
                aMesh.Zfactor = StringToDouble(loadfile.ReadLine)
                aMesh.Aspectfactor = StringToDouble(loadfile.ReadLine)
                ' The mesh name decides which data blocks follow it in the file. A name containing
                ' "Mesh" has grid data, a name containing "3d" has geometry data, a name with both
                ' has both blocks in that order, and a name with neither has no further lines.
                If aMesh.Name.Contains("Mesh") Then

                    For i = 0 To aMesh.NX
                        For j = 0 To aMesh.NY
                            aMesh.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                            aMesh.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                            aMesh.InP(i, j).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' Unlike the main grid, each mesh output point is one 12-line record with
                    ' NotInUse interleaved. ResolutionX=1 and ResolutionY=1 give 4 points and 48
                    ' lines.
                    For i = 0 To aMesh.ResolutionX
                        For j = 0 To aMesh.ResolutionY
                            aMesh.OutP(i, j).InitX = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).InitY = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).InitZ = StringToDouble(loadfile.ReadLine)

                            aMesh.OutP(i, j).NotInUse = loadfile.ReadLine
                            aMesh.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).u = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).v = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).uoffset = StringToDouble(loadfile.ReadLine)
                            aMesh.OutP(i, j).voffset = StringToDouble(loadfile.ReadLine)

                        Next
                    Next
                    ' The mesh is added and initialised only in the "Mesh" branch. Meshes loaded
                    ' only through the "3d" branch are registered through AddMeshListItem3DS.
                    TorlaBex.MeshCol.Add(aMesh, aMesh.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMesh.Name)
                End If

                Dim aMesh3d As New System.Windows.Media.Media3D.MeshGeometry3D(), Model3 As New System.Windows.Media.Media3D.ModelVisual3D
                If aMesh.Name.Contains("3d") Then
                    aMesh3d.Positions.Clear()
                    aMesh3d.TriangleIndices.Clear()
                    aMesh3d.Normals.Clear()
                    aMesh3d.TextureCoordinates.Clear()
                    Dim count As Integer
                    Dim x, y, z As Double
                    ' Each of the four blocks starts with its own count line. A count of 0 runs
                    ' the loop from 0 to -1, which reads nothing. Positions and normals take three
                    ' lines per entry, triangle indices one, texture coordinates two.
                    For i = 0 To CInt(loadfile.ReadLine()) - 1

                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        z = StringToDouble(loadfile.ReadLine)
                        aMesh3d.Positions.Add(New System.Windows.Media.Media3D.Point3D(x, y, z))
                    Next
                    For i = 0 To CInt(loadfile.ReadLine()) - 1

                        count = loadfile.ReadLine
                        aMesh3d.TriangleIndices.Add(count)
                    Next
                    For i = 0 To CInt(loadfile.ReadLine()) - 1
                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        z = StringToDouble(loadfile.ReadLine)
                        aMesh3d.Normals.Add(New System.Windows.Media.Media3D.Point3D(x, y, z))
                    Next
                    For i = 0 To CInt(loadfile.ReadLine()) - 1

                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        aMesh3d.TextureCoordinates.Add(New System.Windows.Point(x, y))
                    Next

                    ' The shared material TorlaBex.mat is applied to every loaded 3D mesh.
                    Model3.Content = New System.Windows.Media.Media3D.GeometryModel3D(aMesh3d, TorlaBex.mat)
                    TorlaBex.AddMeshListItem3DS(aMesh.Name, Model3, aMesh3d, Nothing)
                End If
            Next

            ' The current mesh is selected only after the loop, so its name can be looked up among
            ' the meshes just loaded. switchTo is read only to advance the stream.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()
            Dim switchTo As String = loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.MarkerCol.Clear()
            ' marklabel is a section label; only MarkerIndex and the count are used.
            Dim marklabel As String = loadfile.ReadLine()
            TorlaBex.MarkerIndex = loadfile.ReadLine()
            Dim nummarker As Integer = loadfile.ReadLine
            ' Each marker record takes ten lines: name, three centre coordinates, radius, three
            ' colour channels and two screen coordinates.
            For g = 1 To nummarker
                Dim aMarker As MarkerItem
                Dim name As String = loadfile.ReadLine()
                Dim x, y, z As Double
                x = StringToDouble(loadfile.ReadLine)
                y = StringToDouble(loadfile.ReadLine)
                z = StringToDouble(loadfile.ReadLine)
                aMarker = New MarkerItem(name, New System.Windows.Media.Media3D.Point3D(x, y, z), 0, 0)
                aMarker.Center = New System.Windows.Media.Media3D.Point3D(x, y, z)
                aMarker.Radius = StringToDouble(loadfile.ReadLine)
                Dim r, gc, b As Integer
                r = loadfile.ReadLine
                gc = loadfile.ReadLine
                b = loadfile.ReadLine
                ' Color.FromArgb throws if a channel is outside 0 to 255, which ends the Try here.
                ' The same holds for every colour triple below.
                aMarker.Colour = Drawing.Color.FromArgb(r, gc, b)
                Dim xpos, ypos As Double
                xpos = StringToDouble(loadfile.ReadLine)
                ypos = StringToDouble(loadfile.ReadLine)
                aMarker.ScreenPoint = New System.Windows.Point(xpos, ypos)
                TorlaBex.MarkerCol.Add(aMarker, name)
            Next

            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            Dim showmarker As String = loadfile.ReadLine()
            ' Rebuilds the marker list after MarkerCol has been filled.
            toolbox.UpdateMarkerList()
            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = loadfile.ReadLine
            ' EnableArtnet is applied only after the Try block. If reading stops before this line,
            ' it stays False and Art-Net input is switched off.
            EnableArtnet = loadfile.ReadLine
            ArtnetInput.InputSubnet = loadfile.ReadLine
            ArtnetInput.InputUniverse = loadfile.ReadLine
            ArtnetInput.InputStartAddress = loadfile.ReadLine
            SolvoToSiteID = loadfile.ReadLine
            SolvoToDeviceID = loadfile.ReadLine
            SolvoToEnabled = loadfile.ReadLine
            SolvoToInterval = loadfile.ReadLine
            Dim Camlabel As String = loadfile.ReadLine()
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)
            ' Camera roll goes straight into the toolbox control, with no TorlaBex field in
            ' between.
            Dim tmpang As Double = StringToDouble(loadfile.ReadLine)

            ' Assigning to NumericUpDown.Value throws when the value is outside the control's
            ' Minimum and Maximum, so an out-of-range stored value also ends the Try. This applies
            ' to every numeric control set here.
            toolbox.numCamRoll.Value = tmpang

            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)
            ' Cvalue is a label line that is only skipped.
            Dim Cvalue As String = loadfile.ReadLine()
            Dim r2, g2, b2 As Integer
            r2 = loadfile.ReadLine
            g2 = loadfile.ReadLine
            b2 = loadfile.ReadLine
            ' One grid colour feeds the toolbox button, the mesh colour and the wire colour.
            toolbox.btnGridCol.BackColor = Drawing.Color.FromArgb(r2, g2, b2)
            TorlaBex.SetMeshColor(Drawing.Color.FromArgb(r2, g2, b2))
            TorlaBex.SWireSetColor(Drawing.Color.FromArgb(r2, g2, b2))
            Dim r1, g1, b1 As Integer
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            toolbox.btnBGCol.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            TorlaBex.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            toolbox.transcol = Drawing.Color.FromArgb(r1, g1, b1)

            ' The WPF background colour is set only when no background image is drawn; otherwise
            ' the image set earlier stays visible.
            If TorlaBex.DrawBackGround = False Then TorlaBex.SetWPFBGColor(Drawing.Color.FromArgb(r1, g1, b1))
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = loadfile.ReadLine()
            Dim numCams As Integer = loadfile.ReadLine
            ' Each camera record takes eighteen lines: name, thirteen numbers, then four values
            ' for site and device.
            For g = 1 To numCams
                Dim aCam As New CamItem
                aCam.Name = loadfile.ReadLine

                aCam.XPos = StringToDouble(loadfile.ReadLine)
                aCam.YPos = StringToDouble(loadfile.ReadLine)
                aCam.ZPos = StringToDouble(loadfile.ReadLine)
                aCam.LookAtXPos = StringToDouble(loadfile.ReadLine)
                aCam.LookAtYPos = StringToDouble(loadfile.ReadLine)
                aCam.LookAtZPos = StringToDouble(loadfile.ReadLine)
                aCam.LensShiftX = StringToDouble(loadfile.ReadLine)
                aCam.LensShiftY = StringToDouble(loadfile.ReadLine)
                aCam.Near = StringToDouble(loadfile.ReadLine)
                aCam.Far = StringToDouble(loadfile.ReadLine)
                aCam.FOV = StringToDouble(loadfile.ReadLine)
                aCam.Lens = StringToDouble(loadfile.ReadLine)
                aCam.Roll = StringToDouble(loadfile.ReadLine)
                aCam.Aspect = StringToDouble(loadfile.ReadLine)
                aCam.PBCamSite = loadfile.ReadLine
                aCam.PBCamDevice = loadfile.ReadLine
                aCam.PBLightSite = loadfile.ReadLine
                aCam.PBLightDevice = loadfile.ReadLine

                TorlaBex.CamCol.Add(aCam, aCam.Name)
            Next
            ' The current camera is chosen after all cameras are in CamCol, so the name can be
            ' found there.
            TorlaBex.CurrentCamName = loadfile.ReadLine
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)
            toolbox.cbxFlipH.Checked = loadfile.ReadLine
            ' A checked horizontal flip mirrors the video by setting ScaleX to -1.
            If toolbox.cbxFlipH.Checked Then TorlaBex.VideoScaleTransform.ScaleX = -1 Else TorlaBex.VideoScaleTransform.ScaleX = 1
            toolbox.cbxFlipV.Checked = loadfile.ReadLine
            If toolbox.cbxFlipV.Checked Then TorlaBex.VideoScaleTransform.ScaleY = 1 Else TorlaBex.VideoScaleTransform.ScaleY = -1
            toolbox.numOpacity.Value = loadfile.ReadLine
            toolbox.cbxSoftSelection.Checked = loadfile.ReadLine
            ' Several options below follow one pattern: the checkbox is set from the file, then
            ' the matching TorlaBex field is copied from the checkbox, so the two always agree.
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            toolbox.btnSoftSelCol.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            TorlaBex.SetVertexSoftSelectedColor(Drawing.Color.FromArgb(r1, g1, b1))
            TorlaBex.SSoftWireSetColor(Drawing.Color.FromArgb(r1, g1, b1))
            toolbox.cbxCrossHairShow.Checked = loadfile.ReadLine
            If toolbox.cbxCrossHairShow.Checked Then TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Visible Else TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Hidden
            toolbox.numCrossHairSize.Value = loadfile.ReadLine
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            toolbox.btnCrossHairColor.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            TorlaBex.wpfCrossHair.SetColor(Drawing.Color.FromArgb(r1, g1, b1))
            toolbox.cbxBackFaceSelection.Checked = loadfile.ReadLine
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            toolbox.btnLightCol.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, r1, g1, b1)
            toolbox.cbxBorder.Checked = loadfile.ReadLine
            ' Each Update call comes right after its checkbox is set, so it runs with the value
            ' just loaded.
            toolbox.UpdateBorder()
            toolbox.cbxOrigin.Checked = loadfile.ReadLine
            TorlaBex.ShowCenterGizmo = toolbox.cbxOrigin.Checked
            toolbox.cbxGrid.Checked = loadfile.ReadLine
            TorlaBex.ShowGridLines = toolbox.cbxGrid.Checked
            toolbox.cbxGizmo.Checked = loadfile.ReadLine

            TorlaBex.ShowGizmo = toolbox.cbxGizmo.Checked
            toolbox.cbxBounds.Checked = loadfile.ReadLine

            TorlaBex.doDrawBounds = toolbox.cbxBounds.Checked
            toolbox.cbxFFD.Checked = loadfile.ReadLine
            toolbox.UpdateFFD()

            toolbox.cbxMesh.Checked = loadfile.ReadLine
            toolbox.UpdateMesh()

            toolbox.cbxVertex.Checked = loadfile.ReadLine
            toolbox.UpdateVertex()

            toolbox.cbxVertexCross.Checked = loadfile.ReadLine
            toolbox.UpdateVertexCross()
            r1 = loadfile.ReadLine
            g1 = loadfile.ReadLine
            b1 = loadfile.ReadLine
            toolbox.btnVertexSel.BackColor = Drawing.Color.FromArgb(r1, g1, b1)
            TorlaBex.SetVertexSelectedColor(Drawing.Color.FromArgb(r1, g1, b1))
            TorlaBex.SVertexSetColor(Drawing.Color.FromArgb(r1, g1, b1))
            ' All three radio states are read, then SwitchCamInputMode is called once, after all
            ' of them are set.
            toolbox.RBCoarseMode.Checked = loadfile.ReadLine
            toolbox.RBFineMode.Checked = loadfile.ReadLine
            toolbox.RBFinestMode.Checked = loadfile.ReadLine
            toolbox.SwitchCamInputMode()


            toolbox.cbxMarkerSnap.Checked = loadfile.ReadLine
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked
            toolbox.cbxFOVReCall.Checked = loadfile.ReadLine
            toolbox.cbxLiveReCal.Checked = loadfile.ReadLine
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked
            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            toolbox.UpdateShow3DMarker()
            toolbox.cbxShowMarkerIDs.Checked = loadfile.ReadLine
            TorlaBex.doDraw3DMarkerIDs = toolbox.cbxShowMarkerIDs.Checked

            toolbox.cbxMarkerOverlay.Checked = loadfile.ReadLine
            toolbox.UpdateMarkerOverlay()
            toolbox.numPBCamInterval.Value = loadfile.ReadLine
            toolbox.numPBCamSite.Value = loadfile.ReadLine
            toolbox.numPBCamDevice.Value = loadfile.ReadLine
            toolbox.numPBLightSite.Value = loadfile.ReadLine
            toolbox.numPBLightDevice.Value = loadfile.ReadLine
            toolbox.cbxEnablePBCam.Checked = loadfile.ReadLine
            toolbox.UpdateEnablePBCam()
            ' Advanced mode is stored in the menu item's check state and copied to
            ' TorlaBex.advMode before UpdateAdvancedMode runs.
            toolbox.AdvancedModeToolStripMenuItem.Checked = loadfile.ReadLine
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked
            toolbox.UpdateAdvancedMode()
            TorlaBex.MaskEnableUndoStack = loadfile.ReadLine

            TorlaBex.PositIterations = loadfile.ReadLine()
            TorlaBex.PositEPS = StringToDouble(loadfile.ReadLine)
            ' CalibrationMode is the last value in the file. Its text is turned into a toolbox
            ' label after the Try.
            TorlaBex.CalibrationMode = loadfile.ReadLine

        Catch ex As Exception
            ' Only the message is shown; the method then carries on and still closes the stream
            ' and syncs the toolbox.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        loadfile.Close()

        ' From here on, the toolbox is filled from fields. These lines run even after a failed
        ' read, so the controls show loaded values where reading got that far and earlier values
        ' after that point.
        toolbox.numID.Value = TorlaBex.ScreenID
        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        toolbox.numPrecision.Value = TorlaBex.Precision
        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.cbxSwapXY.Checked = TorlaBex.SWAPXY

        toolbox.numZoom.Value = TorlaBex.Zfactor
        toolbox.numAspect.Value = TorlaBex.Aspectfactor
        toolbox.numXOff.Value = TorlaBex.XOffset
        toolbox.numYOff.Value = TorlaBex.YOffset
        ' The Z control shows the offset negated. A stored ZOffset of 2.5 appears as -2.5.
        toolbox.numZ.Value = -1.0 * TorlaBex.ZOffset

        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress

        ' Art-Net is switched using EnableArtnet before the checkbox is set to the same value.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet

        toolbox.cbxPBLink.Checked = SolvoToEnabled
        toolbox.numSite.Value = SolvoToSiteID
        toolbox.numDevice.Value = SolvoToDeviceID
        toolbox.numInterval.Value = SolvoToInterval

        toolbox.numCamX.Value = TorlaBex.CamX
        toolbox.numCamY.Value = TorlaBex.CamY
        toolbox.numCamZ.Value = TorlaBex.CamZ
        toolbox.numLookX.Value = TorlaBex.CamLookX
        toolbox.numLookY.Value = TorlaBex.CamLookY
        toolbox.numLookZ.Value = TorlaBex.CamLookZ
        toolbox.numCamFOV.Value = TorlaBex.CamFov


        ' Maps the stored mode code to the text shown in the combo box. An unknown code leaves the
        ' combo text unchanged.
        Select Case TorlaBex.CalibrationMode
            Case "2d"
                toolbox.cmbCalMode.Text = "2D"
            Case "3d"
                toolbox.cmbCalMode.Text = "3D Pose"
            Case "3dPL"
                toolbox.cmbCalMode.Text = "3D Lens Camera"
            Case "3dPLO"
                toolbox.cmbCalMode.Text = "3D Lens Mesh"
            Case "3dPLL"
                toolbox.cmbCalMode.Text = "3D Lens Mesh Only"
        End Select


        ' The default texture is set first, then UpdateTextureFile runs with the TextureFile value
        ' read earlier.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()

        ' The stretched layout is applied only when StrechedMode is set. An unmatched orientation
        ' string applies nothing. Every layout call gets False.
        If TorlaBex.StrechedMode = True Then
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
        ' changesmade is True while exitwithsave is False after a load.
        TorlaBex.exitwithsave = False

        Dim mfile As String = lfile
        ' The mask path is lfile without its last three characters plus "png". For example,
        ' "setup.xyz" becomes "setup.png". This is outside the Try, so lfile must be at least
        ' three characters long.
        mfile = mfile.Substring(0, mfile.Length - 3)
        Try
            ' A missing or unreadable mask image is caught below and leaves the current mask as it
            ' was.
            Using maskBitmap As New Bitmap(mfile & "png")
                Dim bm As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                Using g As Graphics = Graphics.FromImage(bm)
                    ' The white fill covers the whole canvas, so any area the scaled image leaves
                    ' uncovered stays white.
                    g.Clear(System.Drawing.Color.White)
                    ' The mask is stretched to the full ICMask size whatever the image's own size
                    ' is.
                    g.DrawImage(maskBitmap, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                End Using
                MaskCanvas.ApplyMaskToBG(bm)
            End Using
        Catch ex As Exception

        End Try
    End Sub

End Module
