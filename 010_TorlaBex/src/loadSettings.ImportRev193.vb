' Restores a whole workspace from a line-based settings text file, reading each value from its own
' line strictly in order, so every read depends on all earlier reads using exactly the expected
' number of lines. The main warp grid is rebuilt first. A single Try block then loads display
' flags, mesh items with optional 3D geometry, markers, network and camera settings, colours and
' toolbox options, and pushes each value into TorlaBex, the toolbox controls, ArtnetInput or
' SolvoTo. After the reader is closed, the restored TorlaBex values are copied back into the
' toolbox, a stretched display layout may be reapplied, and a mask image stored beside the
' settings file is loaded.
Imports System.IO
Imports Media3D = System.Windows.Media.Media3D

Partial Module loadSettings


    ''' <summary>
    ''' loadfile must be positioned at the first line of the settings data. lfile is used only to
    ''' find the mask image. When withShowInRenderer is False, the mesh records are expected to have
    ''' no ShowInRenderer line. ignoreDisplayMode suppresses the stretched layout step near the end.
    ''' </summary>
    Private Sub importRev193(ByRef loadfile As StreamReader, ByVal lfile As String, ignoreDisplayMode As Boolean, Optional withShowInRenderer As Boolean = True)
        ' ia to id hold the custom display rectangle read from the file. They are used only after
        ' the reader is closed, in the "Custom" stretched orientation.
        Dim ia, ib, ic, id As Integer
        ' Kept local until the Try block ends, and then applied through toolbox.SwitchArtnet, so a
        ' read failure leaves it False.
        Dim EnableArtnet As Boolean

        'delete all points
        toolbox.DeleteAllMarkers()

        ' The first line is a marker number. CDbl parses it with the current culture, so the same
        ' text can come out as 123 or as 1.23 depending on how its separator is read. Any other
        ' result leaves ReplaceCommaWithDot unchanged.
        Dim DotCommaCheck As Double = CDbl(loadfile.ReadLine)
        If DotCommaCheck = 123 Then ReplaceCommaWithDot = True
        If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

        ' The grid sizes read here fix how many lines the next two loops consume. Reads before the
        ' Try block are not guarded, so a bad value here propagates to the caller.
        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY

        ' Both bounds are inclusive, so the loop reads (NX+1)*(NY+1) control points of three lines
        ' each. For example, NX=3 and NY=3 gives 16 points and 48 lines.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next j
        Next i

        ' Each output vertex takes six lines: three initial coordinates, then three offsets.
        ' ResolutionX=10 and ResolutionY=10 gives 121 vertices and 726 lines.
        For i = 0 To TorlaBex.ResolutionX
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).InitX = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).InitY = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).InitZ = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
            Next j
        Next i

        ' Flags the workspace as modified, so the grid just loaded is treated as changed state.
        TorlaBex.changesmade = True


        ' From here on, any parse or conversion failure jumps to the Catch block. Values read
        ' before the failure stay applied, and the rest keep their previous state.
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
            ' A missing or unreadable background image is ignored. The New Bitmap call throws
            ' before the assignment, so the previous bitBackGround stays in place.
            Try
                TorlaBex.bitBackGround = New Drawing.Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception
            End Try


            ' Runs whether or not the image loaded. The checkbox and the ShowBG/HideBG choice
            ' follow the flag read from the file.
            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If (TorlaBex.DrawBackGround) Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If


            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            ' These four integers are only stored here. At the end they become the position (ia,
            ' ib) and size (ic, id) passed to MeToCustomResolution.
            ia = CInt(loadfile.ReadLine)
            ib = CInt(loadfile.ReadLine)
            ic = CInt(loadfile.ReadLine)
            id = CInt(loadfile.ReadLine)

            ' Reads one NotInUse flag per vertex of the main output grid, using the same inclusive
            ' bounds as the earlier OutP loop.
            For j = 0 To TorlaBex.ResolutionX
                For k = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(j, k).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            ' Runs while MeshCol still holds the previous items, before the collection is emptied
            ' and refilled from the file.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()

            ' Consumes a line that is not interpreted, keeping the following reads aligned.
            loadfile.ReadLine()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine())
            ' Number of mesh records that follow. A value of 0 skips the loop entirely.
            Dim MeshColZahl As Integer = CInt(loadfile.ReadLine())
            For m = 1 To MeshColZahl
                Dim item As New MeshItem        'Create a new MeshItem
                Dim meshtypeString As String = loadfile.ReadLine
                item.Name = loadfile.ReadLine

                ' Maps the stored type text to the enum. An unrecognised text leaves item.Type at
                ' its default.
                Select Case meshtypeString
                    Case "FFDMesh"
                        item.Type = TorlaBex.Meshtypes.FFDMesh
                    Case "_3ds"
                        item.Type = TorlaBex.Meshtypes._3ds
                    Case "CircularSphereMap"
                        item.Type = TorlaBex.Meshtypes.CircularSphereMap
                    Case "CircularDomeMaster"
                        item.Type = TorlaBex.Meshtypes.CircularDomeMaster
                    Case "TriangleMesh"
                        item.Type = TorlaBex.Meshtypes.TriangleMesh
                End Select

                item.NX = CInt(loadfile.ReadLine())     'And set all properties
                item.NY = CInt(loadfile.ReadLine())
                item.ResolutionX = CInt(loadfile.ReadLine())
                item.ResolutionY = CInt(loadfile.ReadLine())
                item.XOffset = StringToDouble(loadfile.ReadLine())
                item.YOffset = StringToDouble(loadfile.ReadLine())
                item.ZOffset = StringToDouble(loadfile.ReadLine())
                item.Zfactor = StringToDouble(loadfile.ReadLine())
                item.Aspectfactor = StringToDouble(loadfile.ReadLine())
                ' When withShowInRenderer is False, no line is consumed and the item keeps its
                ' default ShowInRenderer value.
                If withShowInRenderer Then item.ShowInRenderer = CBool(loadfile.ReadLine())
                ' Set for every record, so after the loop TorlaBex.ShowInRenderer holds the value
                ' of the last mesh item.
                TorlaBex.ShowInRenderer = item.ShowInRenderer
                ' The name decides which data blocks follow. A name containing "Mesh" has grid
                ' data, and only such items are added to MeshCol here. Contains is case-sensitive.
                If item.Name.Contains("Mesh") Then
                    For j = 0 To item.NX
                        For k = 0 To item.NY
                            item.InP(j, k).x = StringToDouble(loadfile.ReadLine())
                            item.InP(j, k).y = StringToDouble(loadfile.ReadLine())
                            item.InP(j, k).z = StringToDouble(loadfile.ReadLine())
                        Next
                    Next

                    ' Each vertex of a mesh item takes eleven lines, in this exact order. NotInUse
                    ' sits between the initial coordinates and the offsets, unlike in the main
                    ' grid.
                    For j = 0 To item.ResolutionX
                        For k = 0 To item.ResolutionY
                            item.OutP(j, k).InitX = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).InitY = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).InitZ = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).NotInUse = CBool(loadfile.ReadLine())
                            item.OutP(j, k).xoffset = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).yoffset = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).zoffset = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).u = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).v = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).uoffset = StringToDouble(loadfile.ReadLine())
                            item.OutP(j, k).voffset = StringToDouble(loadfile.ReadLine())
                        Next
                    Next
                    ' The item name is the collection key. InitWithCurrentWarpItem is then called
                    ' with that key, so it runs only after the item is in MeshCol.
                    TorlaBex.MeshCol.Add(item, item.Name)
                    TorlaBex.InitWithCurrentWarpItem(item.Name)  ' "Init" with current settings.
                End If


                ' Created for every record but filled and registered only for names containing
                ' "3d". A name containing both "Mesh" and "3d" reads the grid block first, then
                ' the geometry block.
                Dim meshGeometry3D As New Media3D.MeshGeometry3D
                Dim mv3D As New Media3D.ModelVisual3D
                If item.Name.Contains("3d") Then

                    ' Clears the four geometry lists before they are filled.
                    meshGeometry3D.Positions.Clear()
                    meshGeometry3D.TriangleIndices.Clear()
                    meshGeometry3D.Normals.Clear()
                    meshGeometry3D.TextureCoordinates.Clear()

                    'Positions
                    For n = 0 To CInt(loadfile.ReadLine()) - 1
                        Dim x As Double = StringToDouble(loadfile.ReadLine())
                        Dim y As Double = StringToDouble(loadfile.ReadLine())
                        Dim z As Double = StringToDouble(loadfile.ReadLine())

                        meshGeometry3D.Positions.Add(New Media3D.Point3D(x, y, z))
                    Next
                    'TriangleIndices
                    For n = 0 To CInt(loadfile.ReadLine()) - 1
                        ' Every index is read from its own line. For example, a count of 6
                        ' describes two triangles.
                        Dim index As Int32 = CInt(loadfile.ReadLine())
                        meshGeometry3D.TriangleIndices.Add(index)
                    Next
                    'Normals
                    For n = 0 To CInt(loadfile.ReadLine()) - 1
                        Dim x As Double = StringToDouble(loadfile.ReadLine())
                        Dim y As Double = StringToDouble(loadfile.ReadLine())
                        Dim z As Double = StringToDouble(loadfile.ReadLine())

                        ' Each normal is read as a Point3D and converted explicitly to a Vector3D
                        ' with the same components.
                        meshGeometry3D.Normals.Add(CType(New Media3D.Point3D(x, y, z), Media3D.Vector3D))
                    Next
                    'TextureCoordinates
                    For n = 0 To CInt(loadfile.ReadLine()) - 1
                        ' Texture coordinates take two lines each, u then v.
                        Dim x As Double = StringToDouble(loadfile.ReadLine())
                        Dim y As Double = StringToDouble(loadfile.ReadLine())

                        meshGeometry3D.TextureCoordinates.Add(New Windows.Point(x, y))
                    Next

                    ' All loaded 3D models share the material TorlaBex.mat.
                    mv3D.Content = New Media3D.GeometryModel3D(meshGeometry3D, TorlaBex.mat)
                    ' Registers the 3D item by name with its visual and geometry. The fourth
                    ' argument is passed as Nothing.
                    TorlaBex.AddMeshListItem3DS(item.Name, mv3D, meshGeometry3D, Nothing)

                End If
            Next
            ' The selected mesh name follows the mesh records. The line after it is consumed
            ' unused. The name is then applied first through UpdateCurrentWarpItem and then
            ' through SwitchToSelectedObj.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'LoadMarker
            TorlaBex.MarkerCol.Clear()
            'index
            loadfile.ReadLine()
            ' Marker index, then a count of marker records.
            TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)
            Dim MarkerColZahl As Integer = CInt(loadfile.ReadLine())
            ' Each marker record is ten lines: name, x, y, z, radius, red, green, blue, screen x
            ' and screen y.
            For board = 1 To MarkerColZahl
                Dim name As String = loadfile.ReadLine
                Dim x, y, z As Double

                x = StringToDouble(loadfile.ReadLine())
                y = StringToDouble(loadfile.ReadLine())
                z = StringToDouble(loadfile.ReadLine())
                ' The constructor already receives the centre, and Center is also assigned from
                ' the same x, y and z.
                Dim aMarkerItem As New MarkerItem(name, New Media3D.Point3D(x, y, z), 0, 0)

                aMarkerItem.Center = New Media3D.Point3D(x, y, z)
                aMarkerItem.Radius = StringToDouble(loadfile.ReadLine())
                Dim cr, cg, cb As Integer
                cr = CInt(loadfile.ReadLine())
                cg = CInt(loadfile.ReadLine())
                cb = CInt(loadfile.ReadLine())
                ' Drawing.Color.FromArgb throws for a component outside 0 to 255, which ends
                ' loading through the Catch block.
                aMarkerItem.Colour = Drawing.Color.FromArgb(cr, cg, cb)

                Dim posx, posy As Double
                posx = StringToDouble(loadfile.ReadLine())
                posy = StringToDouble(loadfile.ReadLine())
                aMarkerItem.ScreenPoint = New Windows.Point(posx, posy)

                ' The marker name is also its key in MarkerCol.
                TorlaBex.MarkerCol.Add(aMarkerItem, name)
            Next
            ' This checkbox is set again from a later line near the end of the block, followed by
            ' UpdateShow3DMarker.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            'Markereditor
            loadfile.ReadLine()
            ' Runs after MarkerCol has been rebuilt and the marker-editor line has been consumed,
            ' so the list reflects the loaded markers.
            toolbox.UpdateMarkerList()

            ' Connection details are stored here, but the toolbox controls for Artnet and SolvoTo
            ' are updated only after the reader is closed.
            TorlaBex.PBIP = loadfile.ReadLine

            TorlaBex.PBDomain = CInt(loadfile.ReadLine)
            EnableArtnet = CBool(loadfile.ReadLine)
            ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)

            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine)


            'cam settings
            loadfile.ReadLine()

            ' Current camera position, look-at point and field of view. These are copied into the
            ' toolbox camera fields after the Try block.
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)

            Dim roll As Double = StringToDouble(loadfile.ReadLine)
            ' The roll value only goes to the toolbox control and is not stored on TorlaBex here.
            toolbox.numCamRoll.Value = roll

            ' These camera values go only to toolbox controls, not to TorlaBex fields.
            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)


            ' Consumes a line that is not interpreted before the grid colour.
            loadfile.ReadLine()

            Dim r, g, b As Integer
            r = CInt(loadfile.ReadLine)
            g = CInt(loadfile.ReadLine)
            b = CInt(loadfile.ReadLine)
            ' One grid colour feeds three places: the toolbox button, the mesh colour and the wire
            ' colour.
            toolbox.btnGridCol.BackColor = Drawing.Color.FromArgb(r, g, b)
            TorlaBex.SetMeshColor(Drawing.Color.FromArgb(r, g, b))
            TorlaBex.SWireSetColor(Drawing.Color.FromArgb(r, g, b))

            Dim br, bg, bb As Integer
            br = CInt(loadfile.ReadLine)
            bg = CInt(loadfile.ReadLine)
            bb = CInt(loadfile.ReadLine)
            toolbox.btnBGCol.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            TorlaBex.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            toolbox.transcol = Drawing.Color.FromArgb(br, bg, bb)
            ' The WPF background takes the plain colour only when no background image is drawn.
            If Not TorlaBex.DrawBackGround Then TorlaBex.SetWPFBGColor(Drawing.Color.FromArgb(br, bg, bb))

            'CamItems

            TorlaBex.CamCol.Clear()

            ' Unlike the mesh and marker sections, no uninterpreted line comes before the camera
            ' index here.
            TorlaBex.CamIndex = CInt(loadfile.ReadLine())

            Dim camColZahl As Integer = CInt(loadfile.ReadLine())

            ' Each camera record is nineteen lines: name, position, look-at, lens shift, near,
            ' far, FOV, lens, roll, aspect and four PB site and device numbers.
            For cam = 1 To camColZahl
                Dim item As New CamItem
                item.Name = loadfile.ReadLine
                item.XPos = StringToDouble(loadfile.ReadLine())
                item.YPos = StringToDouble(loadfile.ReadLine())
                item.ZPos = StringToDouble(loadfile.ReadLine())
                item.LookAtXPos = StringToDouble(loadfile.ReadLine())
                item.LookAtYPos = StringToDouble(loadfile.ReadLine())
                item.LookAtZPos = StringToDouble(loadfile.ReadLine())
                item.LensShiftX = StringToDouble(loadfile.ReadLine())
                item.LensShiftY = StringToDouble(loadfile.ReadLine())
                item.Near = StringToDouble(loadfile.ReadLine())
                item.Far = StringToDouble(loadfile.ReadLine())
                item.FOV = StringToDouble(loadfile.ReadLine())
                item.Lens = StringToDouble(loadfile.ReadLine())
                item.Roll = StringToDouble(loadfile.ReadLine())
                item.Aspect = StringToDouble(loadfile.ReadLine())
                item.PBCamSite = CInt(loadfile.ReadLine())
                item.PBCamDevice = CInt(loadfile.ReadLine())
                item.PBLightSite = CInt(loadfile.ReadLine())
                item.PBLightDevice = CInt(loadfile.ReadLine())

                TorlaBex.CamCol.Add(item, item.Name)

            Next

            ' The selected camera name is applied through UpdateCurrentCamItem and then
            ' SwitchToSelectedCam, after CamCol has been filled.
            TorlaBex.CurrentCamName = loadfile.ReadLine()
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)

            toolbox.cbxFlipH.Checked = CBool(loadfile.ReadLine)
            ' The sign of ScaleX comes from the checkbox state just restored.
            If toolbox.cbxFlipH.Checked Then
                TorlaBex.VideoScaleTransform.ScaleX = -1
            Else
                TorlaBex.VideoScaleTransform.ScaleX = +1
            End If

            toolbox.cbxFlipV.Checked = CBool(loadfile.ReadLine)
            ' The sign of ScaleY comes from the checkbox state just restored.
            If toolbox.cbxFlipV.Checked Then
                TorlaBex.VideoScaleTransform.ScaleY = +1
            Else
                TorlaBex.VideoScaleTransform.ScaleY = -1
            End If

            toolbox.numOpacity.Value = CDec(loadfile.ReadLine)

            toolbox.cbxSoftSelection.Checked = CBool(loadfile.ReadLine)
            ' The engine flag is copied from the checkbox, so both always match after loading.
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            ' br, bg and bb are reused for each of the later colour triples.
            br = CInt(loadfile.ReadLine)
            bg = CInt(loadfile.ReadLine)
            bb = CInt(loadfile.ReadLine)
            toolbox.btnSoftSelCol.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            TorlaBex.SetVertexSoftSelectedColor(Drawing.Color.FromArgb(br, bg, bb))
            TorlaBex.SSoftWireSetColor(Drawing.Color.FromArgb(br, bg, bb))

            toolbox.cbxCrossHairShow.Checked = CBool(loadfile.ReadLine)
            ' Visibility is set to Visible or Hidden, never Collapsed.
            If toolbox.cbxCrossHairShow.Checked Then
                TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Visible
            Else
                TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Hidden
            End If
            toolbox.numCrossHairSize.Value = CDec(loadfile.ReadLine)

            br = CInt(loadfile.ReadLine)
            bg = CInt(loadfile.ReadLine)
            bb = CInt(loadfile.ReadLine)
            toolbox.btnCrossHairColor.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            TorlaBex.wpfCrossHair.SetColor(Drawing.Color.FromArgb(br, bg, bb))

            toolbox.cbxBackFaceSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked

            br = CInt(loadfile.ReadLine)
            bg = CInt(loadfile.ReadLine)
            bb = CInt(loadfile.ReadLine)
            toolbox.btnLightCol.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            ' CByte throws for a component outside 0 to 255. The WPF colour is built with an alpha
            ' of 0 from the same components shown on the button.
            TorlaBex.WpfAmbiLight.Color = Windows.Media.Color.FromArgb(0, CByte(br), CByte(bg), CByte(bb))


            ' Each display checkbox is restored and then applied, either by an Update call on the
            ' toolbox or by copying it into the matching TorlaBex flag.
            toolbox.cbxBorder.Checked = CBool(loadfile.ReadLine())
            toolbox.UpdateBorder()
            toolbox.cbxOrigin.Checked = CBool(loadfile.ReadLine())
            TorlaBex.ShowCenterGizmo = toolbox.cbxOrigin.Checked
            toolbox.cbxGrid.Checked = CBool(loadfile.ReadLine())
            TorlaBex.ShowGridLines = toolbox.cbxGrid.Checked
            toolbox.cbxGizmo.Checked = CBool(loadfile.ReadLine())
            TorlaBex.ShowGizmo = toolbox.cbxGizmo.Checked
            toolbox.cbxBounds.Checked = CBool(loadfile.ReadLine())
            TorlaBex.doDrawBounds = toolbox.cbxBounds.Checked
            toolbox.cbxFFD.Checked = CBool(loadfile.ReadLine())
            toolbox.UpdateFFD()
            toolbox.cbxMesh.Checked = CBool(loadfile.ReadLine())
            toolbox.UpdateMesh()
            toolbox.cbxVertex.Checked = CBool(loadfile.ReadLine())
            toolbox.UpdateVertex()
            toolbox.cbxVertexCross.Checked = CBool(loadfile.ReadLine())
            toolbox.UpdateVertexCross()

            br = CInt(loadfile.ReadLine)
            bg = CInt(loadfile.ReadLine)
            bb = CInt(loadfile.ReadLine)
            toolbox.btnVertexSel.BackColor = Drawing.Color.FromArgb(br, bg, bb)
            TorlaBex.SetVertexSelectedColor(Drawing.Color.FromArgb(br, bg, bb))
            TorlaBex.SVertexSetColor(Drawing.Color.FromArgb(br, bg, bb))

            ' All three radio states are restored before SwitchCamInputMode applies the mode.
            toolbox.RBCoarseMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFineMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFinestMode.Checked = CBool(loadfile.ReadLine)
            toolbox.SwitchCamInputMode()

            toolbox.cbxMarkerSnap.Checked = CBool(loadfile.ReadLine)
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked

            toolbox.cbxFOVReCall.Checked = CBool(loadfile.ReadLine)
            toolbox.cbxLiveReCal.Checked = CBool(loadfile.ReadLine)
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked

            ' This second assignment is followed by UpdateShow3DMarker, which applies it.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateShow3DMarker()

            toolbox.cbxShowMarkerIDs.Checked = CBool(loadfile.ReadLine)
            TorlaBex.doDraw3DMarkerIDs = toolbox.cbxShowMarkerIDs.Checked

            toolbox.cbxMarkerOverlay.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateMarkerOverlay()

            ' Five PB camera and light numbers are read straight into toolbox controls, then the
            ' enable flag is applied through UpdateEnablePBCam.
            toolbox.numPBCamInterval.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamSite.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamDevice.Value = CDec(loadfile.ReadLine)
            toolbox.numPBLightSite.Value = CDec(loadfile.ReadLine)
            toolbox.numPBLightDevice.Value = CDec(loadfile.ReadLine)

            toolbox.cbxEnablePBCam.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateEnablePBCam()

            ' The menu check state drives TorlaBex.advMode and is then applied by
            ' UpdateAdvancedMode.
            toolbox.AdvancedModeToolStripMenuItem.Checked = CBool(loadfile.ReadLine)
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked
            toolbox.UpdateAdvancedMode()

            TorlaBex.MaskEnableUndoStack = CBool(loadfile.ReadLine)
            TorlaBex.PositIterations = CInt(loadfile.ReadLine)
            ' The tolerance is read as a Double and narrowed to Single.
            TorlaBex.PositEPS = CSng(StringToDouble(loadfile.ReadLine))

            TorlaBex.CalibrationMode = loadfile.ReadLine
            ' Known calibration codes map to combo box texts. An unknown code leaves the combo
            ' text unchanged.
            Select Case TorlaBex.CalibrationMode
                Case "2d" : toolbox.cmbCalMode.Text = "2D"
                Case "3d" : toolbox.cmbCalMode.Text = "3D Pose"
                Case "3dPL" : toolbox.cmbCalMode.Text = "3D Lens Camera"
                Case "3dPLO" : toolbox.cmbCalMode.Text = "3D Lens Mesh"
                Case "3dPLL" : toolbox.cmbCalMode.Text = "3D Lens Mesh Only"
            End Select

            ' Connects only after all PB, camera and calibration settings have been read.
            TorlaBex.ConnectPB()


        Catch ex As Exception
            ' Reports the failure and stops reading. Everything below still runs, so the toolbox
            ' is synced with whatever state was reached.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' Runs whether or not the Try block completed. From here on, only values already stored
        ' are used.
        loadfile.Close()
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
        ' The Z field shows the negated offset. For example, a ZOffset of 2.5 appears as -2.5.
        toolbox.numZ.Value = -1.0 * TorlaBex.ZOffset


        ' Each list is refreshed before the combo text is set to the selected name, so that name
        ' is among the entries.
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        ' Artnet is switched using the flag read from the file, and only then is the checkbox
        ' updated.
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

        ' Maps the calibration code again after the Try block, using whatever CalibrationMode
        ' holds at this point.
        Select Case TorlaBex.CalibrationMode
            Case "2d" : toolbox.cmbCalMode.Text = "2D"
            Case "3d" : toolbox.cmbCalMode.Text = "3D Pose"
            Case "3dPL" : toolbox.cmbCalMode.Text = "3D Lens Camera"
            Case "3dPLO" : toolbox.cmbCalMode.Text = "3D Lens Mesh"
            Case "3dPLL" : toolbox.cmbCalMode.Text = "3D Lens Mesh Only"
        End Select

        ' Resets to the default texture before reloading the texture file.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()

        'Backwards compatibility
        If Not ignoreDisplayMode AndAlso TorlaBex.StrechedMode Then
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
                Case "Custom"
                    TorlaBex.MeToCustomResolution(False, New Drawing.Point(ia, ib), New Drawing.Size(ic, id), False)
            End Select
        End If


        ' Final refresh. The state is marked changed, the view is redrawn and focused, and
        ' exitwithsave is reset.
        toolbox.RefreshMeshList()
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
        TorlaBex.Focus()
        TorlaBex.exitwithsave = False

        Dim maskfile As String = lfile
        ' Derives the mask path by replacing the last three characters with "png". For example,
        ' "show.abc" becomes "show.png". This assumes a three-character extension.
        maskfile = maskfile.Substring(0, maskfile.Length - 3)
        Try
            Dim tmpBmp As New Drawing.Bitmap(maskfile & "png")
            ' The mask image is drawn scaled onto a white canvas the size of MaskCanvas.ICMask, so
            ' areas it leaves uncovered stay white. A missing mask file skips this silently.
            Dim MaskBmp As New Drawing.Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(MaskBmp)
            g.Clear(Drawing.Color.White)
            g.DrawImage(tmpBmp, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            tmpBmp.Dispose()
            MaskCanvas.ApplyMaskToBG(MaskBmp)
        Catch ex As Exception

        End Try

        ' Reloads the texture only when a texture path was read into TextureFile.
        If Not TorlaBex.TextureFile = "" Then TorlaBex.UpdateTextureFile()



    End Sub


End Module
