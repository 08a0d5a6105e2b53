' Reads a line-oriented settings file from an open StreamReader into the shared TorlaBex state,
' the toolbox controls and the Artnet and SolvoTo settings, strictly in the order the lines were
' written. Each value sits on its own line, so every read consumes exactly one line, and any
' added, dropped or reordered read shifts every later field. The grid, resolution and per-point
' offsets are read first without protection; the rest, including meshes, markers, cameras and
' display options, is read inside a Try so a bad value ends the load early. Afterwards the stream
' is closed, the toolbox controls are synced back from TorlaBex, and a PNG mask with the same base
' name as the file is applied if one can be opened.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Media3D

Partial Module loadSettings


    'somewhat larger than toolbox settings
    'contains information about multiple meshes

    Private Sub importRev93(ByRef loadfile As StreamReader, ByVal lfile As String)
        ' Held locally and applied to the toolbox only after the Try block, so if reading stops
        ' before its line it keeps the Boolean default False and Artnet is switched off.
        Dim enableArtnet As Boolean

        ' The first line selects the number format flag: a value equal to 123 sets
        ' ReplaceCommaWithDot, a value equal to 1.23 clears it, and any other number leaves it as
        ' it was. A non-numeric first line makes CDbl throw, and nothing in this method catches
        ' that.
        Dim readval As Double = CDbl(loadfile.ReadLine)
        If readval = (123) Then
            ReplaceCommaWithDot = True
        End If
        If readval = (1.23) Then
            ReplaceCommaWithDot = False
        End If
        ' Grid and resolution counts are read before the Try block, so a conversion error in them
        ' or in the two point loops below is not caught in this method.
        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)

        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)
        ' The resolution controls are updated immediately, before any point data is read.
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY
        ' The loops are inclusive at both ends, so the control grid has (NX+1)*(NY+1) points at
        ' three lines each; for NX=3 and NY=3 that is 16 points and 48 lines.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next
        Next
        ' Output offsets cover (ResolutionX+1)*(ResolutionY+1) points, three lines each, in the
        ' same row-major order as the NotInUse flags read later.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next

        TorlaBex.changesmade = True
        ' Any conversion or read error inside this block abandons the rest of the file with a
        ' message. Fields set so far stay set, and the control updates below still run with
        ' whatever values TorlaBex then holds.
        Try

            TorlaBex.ScreenID = CInt(loadfile.ReadLine)
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine)
            TorlaBex.ShowIP = CBool(loadfile.ReadLine)
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)

            TorlaBex.TextureFile = loadfile.ReadLine

            TorlaBex.INVX = CBool(loadfile.ReadLine)
            TorlaBex.INVY = CBool(loadfile.ReadLine)
            TorlaBex.SWAPXY = CBool(loadfile.ReadLine)

            TorlaBex.DrawBackGround = CBool(loadfile.ReadLine)

            TorlaBex.BGTextureFile = loadfile.ReadLine
            ' A background image that cannot be opened is ignored here; its path line has already
            ' been consumed, so reading continues in step.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception

            End Try

            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround = True Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If

            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

            ' Only the orientation string is stored here; it is acted on after the stream is
            ' closed, once the texture has been set up.
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            ' A second pass over the output grid in the same i,j order, one Boolean per point.
            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            'load meshes
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            ' The WPF renderer items are removed before the collection is cleared, so no mesh from
            ' the previous state survives the load.
            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine)
            ' A count of zero or less skips the loop entirely and leaves MeshCol empty.
            Dim nMesh As Integer = CInt(loadfile.ReadLine)
            For meshnr = 1 To nMesh
                Dim aMeshItem As New MeshItem
                aMeshItem.Name = loadfile.ReadLine
                ' Every loaded item is typed as an FFD mesh regardless of what its name says.
                aMeshItem.Type = TorlaBex.Meshtypes.FFDMesh
                aMeshItem.NX = CInt(loadfile.ReadLine)
                aMeshItem.NY = CInt(loadfile.ReadLine)
                aMeshItem.ResolutionX = CInt(loadfile.ReadLine)
                aMeshItem.ResolutionY = CInt(loadfile.ReadLine)

                aMeshItem.XOffset = StringToDouble(loadfile.ReadLine)
                aMeshItem.YOffset = StringToDouble(loadfile.ReadLine)
                aMeshItem.ZOffset = StringToDouble(loadfile.ReadLine)

                aMeshItem.Zfactor = StringToDouble(loadfile.ReadLine)
                aMeshItem.Aspectfactor = StringToDouble(loadfile.ReadLine)

                ' The name alone decides which data blocks follow, with case-sensitive substring
                ' tests. A name containing "Mesh" is followed by its grid data; a name containing
                ' neither "Mesh" nor "3d" has only its nine header lines after the name and is not
                ' added anywhere.
                If aMeshItem.Name.Contains("Mesh") Then  ' traditional mesh 
                    For i = 0 To aMeshItem.NX
                        For j = 0 To aMeshItem.NY
                            aMeshItem.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(i, j).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' Each output point here takes eight lines, unlike the three-line layout of
                    ' the top-level grid.
                    For i = 0 To aMeshItem.ResolutionX
                        For j = 0 To aMeshItem.ResolutionY
                            aMeshItem.OutP(i, j).NotInUse = CBool(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).u = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).v = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).uoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(i, j).voffset = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' MeshCol is keyed by name, so two meshes with the same name make Add throw,
                    ' which ends the whole load at the outer Catch.
                    TorlaBex.MeshCol.Add(aMeshItem, aMeshItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMeshItem.Name)
                End If

                Dim Dmesh As New MeshGeometry3D

                Dim Dmodel As New ModelVisual3D


                ' Tested independently of the "Mesh" check, so a name containing both strings
                ' reads the grid block and then this geometry block.
                If aMeshItem.Name.Contains("3d") Then
                    ' load 3d mesh

                    Dmesh.Positions.Clear()
                    Dmesh.TriangleIndices.Clear()

                    Dmesh.Normals.Clear()
                    Dmesh.TextureCoordinates.Clear()

                    ' Each section starts with its element count; subtracting one turns it into
                    ' the inclusive upper bound, so a count of 0 gives a loop from 0 To -1 that
                    ' reads nothing.
                    Dim count As Integer = CInt(loadfile.ReadLine) - 1
                    For n = 0 To count
                        Dim xl As Double = StringToDouble(loadfile.ReadLine)
                        Dim yl As Double = StringToDouble(loadfile.ReadLine)
                        Dim zl As Double = StringToDouble(loadfile.ReadLine)
                        Dmesh.Positions.Add(New Point3D(xl, yl, zl))
                    Next
                    count = CInt(loadfile.ReadLine) - 1
                    For n = 0 To count
                        Dim ti As Integer = CInt(loadfile.ReadLine)
                        Dmesh.TriangleIndices.Add(ti)
                    Next
                    count = CInt(loadfile.ReadLine) - 1
                    ' Normals are stored as three lines per entry, like the positions.
                    For n = 0 To count
                        Dim xl As Double = StringToDouble(loadfile.ReadLine)
                        Dim yl As Double = StringToDouble(loadfile.ReadLine)
                        Dim zl As Double = StringToDouble(loadfile.ReadLine)
                        Dmesh.Normals.Add(New Point3D(xl, yl, zl))
                    Next
                    count = CInt(loadfile.ReadLine) - 1
                    ' Texture coordinates take two lines each, u then v.
                    For n = 0 To count
                        Dim xl As Double = StringToDouble(loadfile.ReadLine)
                        Dim yl As Double = StringToDouble(loadfile.ReadLine)
                        Dmesh.TextureCoordinates.Add(New Point(xl, yl))
                    Next
                    ' Every loaded 3D mesh shares the single material TorlaBex.mat.
                    Dmodel.Content = New GeometryModel3D(Dmesh, TorlaBex.mat)
                    ' Only the 3D branch registers the geometry; the Dmesh and Dmodel built for
                    ' other items are left unused.
                    TorlaBex.AddMeshListItem3DS(aMeshItem.Name, Dmodel, Dmesh, Nothing)
                End If

            Next

            ' The selected mesh is restored by name after all meshes exist, so both calls below
            ' can find it.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'load pb markers
            TorlaBex.MarkerCol.Clear()
            TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)
            Dim numMarker As Integer = CInt(loadfile.ReadLine)
            ' Each marker takes ten lines: name, x, y, z, radius, red, green, blue, screen x and
            ' screen y. Color.FromArgb throws for a component outside 0 to 255, which ends the
            ' load.
            For i = 1 To numMarker
                Dim name As String = loadfile.ReadLine
                Dim x As Double = StringToDouble(loadfile.ReadLine)
                Dim y As Double = StringToDouble(loadfile.ReadLine)
                Dim z As Double = StringToDouble(loadfile.ReadLine)
                Dim markeritem As New MarkerItem(name, New Point3D(x, y, z), 0, 0)
                markeritem.Center = New Point3D(x, y, z)
                markeritem.Radius = StringToDouble(loadfile.ReadLine)
                Dim mred As Integer = CInt(loadfile.ReadLine)
                Dim mgreen As Integer = CInt(loadfile.ReadLine)
                Dim mblue As Integer = CInt(loadfile.ReadLine)
                markeritem.Colour = Color.FromArgb(mred, mgreen, mblue)
                Dim spx As Double = StringToDouble(loadfile.ReadLine)
                Dim spy As Double = StringToDouble(loadfile.ReadLine)
                markeritem.ScreenPoint = New Point(spx, spy)
                ' MarkerCol is keyed by marker name, so a repeated name throws at Add.
                TorlaBex.MarkerCol.Add(markeritem, name)
            Next

            'load z marker sel boolean
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)

            'marker overlay updated by toolbox
            toolbox.UpdateMarkerList()

            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = CInt(loadfile.ReadLine)

            ' The Artnet and SolvoTo fields go straight into their shared settings; the matching
            ' toolbox controls are only updated after the stream is closed.
            enableArtnet = CBool(loadfile.ReadLine)
            ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine)

            'revision 37+
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)
            Dim cam_Roll As Double = StringToDouble(loadfile.ReadLine)

            ' NumericUpDown.Value throws when the value lies outside the control's Minimum and
            ' Maximum, so an out-of-range stored value also ends the load here.
            toolbox.numCamRoll.Value = CDec(cam_Roll)

            toolbox.numCamAspect.Value = CDec(StringToDouble(loadfile.ReadLine))
            toolbox.numLensX.Value = CDec(StringToDouble(loadfile.ReadLine))
            toolbox.numLensY.Value = CDec(StringToDouble(loadfile.ReadLine))
            toolbox.numCamNear.Value = CDec(StringToDouble(loadfile.ReadLine))
            toolbox.numCamFar.Value = CDec(StringToDouble(loadfile.ReadLine))

            Dim red As Integer = CInt(loadfile.ReadLine)
            Dim green As Integer = CInt(loadfile.ReadLine)
            Dim blue As Integer = CInt(loadfile.ReadLine)

            ' One stored grid colour drives the button, the mesh colour and the selected-wire
            ' colour.
            toolbox.btnGridCol.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.SetMeshColor(Color.FromArgb(red, green, blue))
            TorlaBex.SWireSetColor(Color.FromArgb(red, green, blue))

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)

            toolbox.btnBGCol.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.BackColor = Color.FromArgb(red, green, blue)
            toolbox.transcol = Color.FromArgb(red, green, blue)
            ' The background colour reaches the WPF view only when no background image is drawn;
            ' otherwise the image stays visible and the colour is only recorded.
            If TorlaBex.DrawBackGround = False Then

                TorlaBex.SetWPFBGColor(Color.FromArgb(red, green, blue))
            End If

            'load cameras
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = CInt(loadfile.ReadLine)
            Dim CamHistCount As Integer = CInt(loadfile.ReadLine)
            ' Each camera preset takes 17 lines.
            For i = 1 To CamHistCount
                Dim aCamItem As New CamItem
                aCamItem.Name = loadfile.ReadLine
                aCamItem.XPos = StringToDouble(loadfile.ReadLine)
                aCamItem.YPos = StringToDouble(loadfile.ReadLine)
                aCamItem.ZPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtXPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtYPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LookAtZPos = StringToDouble(loadfile.ReadLine)
                aCamItem.LensShiftX = StringToDouble(loadfile.ReadLine)
                aCamItem.LensShiftY = StringToDouble(loadfile.ReadLine)
                aCamItem.Near = StringToDouble(loadfile.ReadLine)
                aCamItem.Far = StringToDouble(loadfile.ReadLine)
                aCamItem.FOV = StringToDouble(loadfile.ReadLine)
                aCamItem.Lens = StringToDouble(loadfile.ReadLine)
                aCamItem.Roll = StringToDouble(loadfile.ReadLine)
                aCamItem.Aspect = StringToDouble(loadfile.ReadLine)
                aCamItem.PBCamSite = CInt(loadfile.ReadLine)
                aCamItem.PBCamDevice = CInt(loadfile.ReadLine)
                ' CamCol is keyed by camera name, so a duplicate name throws and stops the load.
                TorlaBex.CamCol.Add(aCamItem, aCamItem.Name)
            Next
            TorlaBex.CurrentCamName = loadfile.ReadLine
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            ' The current camera is restored by name after all presets are loaded, mirroring the
            ' mesh selection above.
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)

            toolbox.cbxFlipH.Checked = CBool(loadfile.ReadLine)
            If toolbox.cbxFlipH.Checked = True Then
                ' A checked horizontal flip mirrors the video with ScaleX -1.
                TorlaBex.VideoScaleTransform.ScaleX = -1
            Else
                TorlaBex.VideoScaleTransform.ScaleX = 1
            End If
            toolbox.cbxFlipV.Checked = CBool(loadfile.ReadLine)
            If toolbox.cbxFlipV.Checked = True Then
                ' For the vertical flip the mapping runs the other way: checked gives ScaleY 1 and
                ' unchecked gives -1.
                TorlaBex.VideoScaleTransform.ScaleY = 1
            Else
                TorlaBex.VideoScaleTransform.ScaleY = -1
            End If

            ' This value and the crosshair size and PB camera numbers below go through CDec
            ' directly instead of StringToDouble, so they are parsed with the current culture's
            ' number format.
            toolbox.numOpacity.Value = CDec(loadfile.ReadLine)
            toolbox.cbxSoftSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)

            toolbox.btnSoftSelCol.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.SetVertexSoftSelectedColor(Color.FromArgb(red, green, blue))
            TorlaBex.SSoftWireSetColor(Color.FromArgb(red, green, blue))

            'set crosshair
            toolbox.cbxCrossHairShow.Checked = CBool(loadfile.ReadLine)
            If toolbox.cbxCrossHairShow.Checked = True Then
                TorlaBex.wpfCrossHair.Visibilty = Visibility.Visible  'visual overlay
            Else
                TorlaBex.wpfCrossHair.Visibilty = Visibility.Hidden  'visual overlay
            End If

            toolbox.numCrossHairSize.Value = CDec(loadfile.ReadLine)  '=size
            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            toolbox.btnCrossHairColor.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.wpfCrossHair.SetColor(Color.FromArgb(red, green, blue))

            toolbox.cbxBackFaceSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            toolbox.btnLightCol.BackColor = Color.FromArgb(red, green, blue)
            ' The ambient light is built from the same three components with its alpha byte set to
            ' 0.
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, CByte(red), CByte(green), CByte(blue))

            toolbox.cbxBorder.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateBorder()

            toolbox.cbxOrigin.Checked = CBool(loadfile.ReadLine)
            TorlaBex.ShowCenterGizmo = toolbox.cbxOrigin.Checked
            toolbox.cbxGrid.Checked = CBool(loadfile.ReadLine)
            TorlaBex.ShowGridLines = toolbox.cbxGrid.Checked
            toolbox.cbxGizmo.Checked = CBool(loadfile.ReadLine)
            TorlaBex.ShowGizmo = toolbox.cbxGizmo.Checked
            toolbox.cbxBounds.Checked = CBool(loadfile.ReadLine)
            TorlaBex.doDrawBounds = toolbox.cbxBounds.Checked

            toolbox.cbxFFD.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateFFD()

            toolbox.cbxMesh.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateMesh()

            toolbox.cbxVertex.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateVertex()

            toolbox.cbxVertexCross.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateVertexCross()

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            toolbox.btnVertexSel.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.SetVertexSelectedColor(Color.FromArgb(red, green, blue))
            TorlaBex.SVertexSetColor(Color.FromArgb(red, green, blue))

            ' All three mode buttons are set from the file before SwitchCamInputMode reads them.
            toolbox.RBCoarseMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFineMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFinestMode.Checked = CBool(loadfile.ReadLine)
            toolbox.SwitchCamInputMode()

            toolbox.cbxMarkerSnap.Checked = CBool(loadfile.ReadLine)
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked
            toolbox.cbxFOVReCall.Checked = CBool(loadfile.ReadLine)
            toolbox.cbxLiveReCal.Checked = CBool(loadfile.ReadLine)
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked
            ' This later line sets the same checkbox as the earlier marker flag and is the one
            ' that takes effect.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateShow3DMarker()
            toolbox.cbxShowMarkerIDs.Checked = CBool(loadfile.ReadLine)
            TorlaBex.doDraw3DMarkerIDs = toolbox.cbxShowMarkerIDs.Checked
            toolbox.cbxMarkerOverlay.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateMarkerOverlay()

            toolbox.numPBCamInterval.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamSite.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamDevice.Value = CDec(loadfile.ReadLine)
            toolbox.cbxEnablePBCam.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateEnablePBCam()
            toolbox.AdvancedModeToolStripMenuItem.Checked = CBool(loadfile.ReadLine)
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked
            toolbox.UpdateAdvancedMode()

            ' Runs only when every preceding line converted; any earlier failure skips this
            ' connection step.
            TorlaBex.ConnectPB()

        Catch ex As Exception
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' Reached both after a full read and after a failure caught above.
        loadfile.Close()

        'update controls
        toolbox.numID.Value = TorlaBex.ScreenID
        ' These controls are refreshed from TorlaBex even after a partial load, so they show
        ' whatever values were set before reading stopped.
        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
        toolbox.numPrecision.Value = CDec(TorlaBex.Precision)

        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.cbxSwapXY.Checked = TorlaBex.SWAPXY
        toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
        toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)
        toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
        toolbox.numYOff.Value = CDec(TorlaBex.YOffset)
        ' The Z control shows the offset with its sign inverted; a ZOffset of 5 appears as -5.
        toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = CDec(ArtnetInput.InputSubnet)
        toolbox.numArtUniverse.Value = CDec(ArtnetInput.InputUniverse)
        toolbox.numArtStart.Value = CDec(ArtnetInput.InputStartAddress)
        ' If reading stopped before the Artnet line, enableArtnet is still False and Artnet is
        ' switched off here.
        toolbox.SwitchArtnet(enableArtnet)
        toolbox.cbxEnableArtnet.Checked = enableArtnet

        toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled
        toolbox.numSite.Value = CDec(SolvoTo.SolvoToSiteID)
        toolbox.numDevice.Value = CDec(SolvoTo.SolvoToDeviceID)
        toolbox.numInterval.Value = CDec(SolvoTo.SolvoToInterval)

        toolbox.numCamX.Value = CDec(TorlaBex.CamX)
        toolbox.numCamY.Value = CDec(TorlaBex.CamY)
        toolbox.numCamZ.Value = CDec(TorlaBex.CamZ)
        toolbox.numLookX.Value = CDec(TorlaBex.CamLookX)
        toolbox.numLookY.Value = CDec(TorlaBex.CamLookY)
        toolbox.numLookZ.Value = CDec(TorlaBex.CamLookZ)
        toolbox.numCamFOV.Value = CDec(TorlaBex.CamFov)

        ' The default texture is set first so that UpdateTextureFile has an image to fall back on.
        TorlaBex.DefaultTexture() 'use inputImage in case no texture is available
        TorlaBex.UpdateTextureFile()
        ' The orientation must match one of these strings exactly, including case; any other value
        ' leaves the layout unchanged.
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

        ' Cleared once the load is done; the flag is not read anywhere in this method.
        TorlaBex.exitwithsave = False

        'load mask if available

        Dim mfile As String = lfile
        ' The last three characters of the settings path are replaced with "png", so "show.cfg"
        ' looks for "show.png". The path must be at least three characters long, because this line
        ' is outside the Try and Substring throws on a shorter string.
        mfile = mfile.Substring(0, mfile.Length - 3)

        Try
            ' If the mask file cannot be opened, the Catch below swallows the error and no mask is
            ' applied.
            Dim maskimage As New Bitmap(mfile + "png")
            'draw mask to white background with zero alpha before passing to function
            'create new mask image 
            Dim IMGMask As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            'draw to result bitmap
            Dim gr As Graphics = Graphics.FromImage(IMGMask)
            'clear
            gr.Clear(Color.White)
            ' The mask is scaled to the mask canvas size and drawn over a white fill, so
            ' transparent areas of the PNG come out white before ApplyMaskToBG receives the
            ' result.
            gr.DrawImage(maskimage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            maskimage.Dispose()
            MaskCanvas.ApplyMaskToBG(IMGMask)
        Catch ex As Exception

        End Try

    End Sub

End Module
