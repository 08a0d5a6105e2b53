' Loads one settings file, laid out as one value per line, into the TorlaBex view, the toolbox
' controls and the Artnet and SolvoTo settings. The order of the ReadLine calls is the file
' format: adding, removing or moving one read shifts every later value. The warp grids are read
' first, outside any error handling. Global options, meshes, markers, cameras and view options
' follow inside a Try that stops at the first bad line. Controls are then refreshed from the
' stored fields, stretched mode is reapplied, and an optional PNG mask next to the file is scaled
' and applied.
Option Strict Off
Option Explicit On

Imports System.IO
Imports MathLibX
Imports Media3D = System.Windows.Media.Media3D

Partial Module loadSettings

    ''' <summary>
    ''' Reads every value in sequence from loadfile and closes it once the main block is done, so
    ''' the caller must not read from it afterwards. lfile is used only to build the path of the
    ''' optional mask image at the end.
    ''' </summary>
    Private Sub importRev111(ByRef loadfile As StreamReader, ByVal lfile As String)

        ' Stays False unless its line is reached; it is applied to the Artnet controls only after
        ' the main Try.
        Dim EnableArtnet As Boolean
        ' Existing markers are removed before anything is read, so they are gone even if a later
        ' read fails.
        General.toolbox.DeleteAllMarkers()

        ' The first line is a marker parsed with CDbl under the current culture. A result of 123
        ' sets ReplaceCommaWithDot to True and 1.23 sets it to False. Any other value leaves the
        ' flag as it was. A non-numeric line throws here, outside the Try, so the exception
        ' reaches the caller. The flag is set before the first StringToDouble call below.
        Dim token As Double = CDbl(loadfile.ReadLine)

        If token = 123.0 Then
            ReplaceCommaWithDot = True
        End If

        If token = 1.23 Then
            ReplaceCommaWithDot = False
        End If


        ' NX and NY bound the input grid and ResolutionX and ResolutionY bound the output grid.
        ' All loops below run inclusively from 0, so each grid has one more point per axis than
        ' its stored value.
        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)

        ' Assigning a NumericUpDown value outside the control's Minimum to Maximum range throws,
        ' and this happens before the Try, so the exception propagates.
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY


        'Read INP Data
        For i = 0 To TorlaBex.NX
            ' Each input point takes three lines (x, y, z). For example, NX = 3 and NY = 2 give 4
            ' × 3 = 12 points, which is 36 lines.
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine)
            Next j

        Next i


        'Read OUTP Data
        For i = 0 To TorlaBex.ResolutionX
            ' Only the three offsets per output cell are read here. The NotInUse flags for the
            ' same cells come much later, in their own block, in the same i-then-j order.
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine)
            Next j
        Next i

        ' From here on, a parse failure is caught and shown as a message instead of aborting the
        ' load.
        TorlaBex.changesmade = True

        ' If any line from here on fails to parse, reading stops with a message. Fields already read
        ' keep their new values, the rest keep their old ones, and the control refresh after the
        ' Try still runs. A failure in the grid reads above this Try propagates to the caller
        ' instead.
        Try

            'Read Global Output Settings
            TorlaBex.ScreenID = CInt(loadfile.ReadLine)
            ' CBool accepts "True"/"False" or a numeric string, so the flags must have been
            ' written in one of those forms.
            TorlaBex.ShowScreenID = CBool(loadfile.ReadLine)
            TorlaBex.ShowIP = CBool(loadfile.ReadLine)
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)

            'Read MainPic File
            TorlaBex.TextureFile = loadfile.ReadLine()

            'ReadTextureParams
            TorlaBex.INVX = CBool(loadfile.ReadLine)
            ' These three texture flags are shown in the invert and swap checkboxes only after the
            ' Try.
            TorlaBex.INVY = CBool(loadfile.ReadLine)
            TorlaBex.SWAPXY = CBool(loadfile.ReadLine)


            ' DrawBackGround is read before the background picture path, and it also decides later
            ' whether the background colour goes to the WPF layer.
            TorlaBex.DrawBackGround = CBool(loadfile.ReadLine)

            'Read BGPic
            TorlaBex.BGTextureFile = loadfile.ReadLine

            ' If the background file is missing or unreadable, the Bitmap constructor throws
            ' before the assignment. bitBackGround keeps its old image and reading continues with
            ' the next line.
            Try
                TorlaBex.bitBackGround = New Bitmap(TorlaBex.BGTextureFile)

                TorlaBex.UpdateBGTextureFile()


                TorlaBex.Invalidate()

            Catch ex As Exception

            End Try

            ' The checkbox is set here and again after the Try. ShowBG or HideBG is then chosen
            ' from the value in the file, whether or not the picture loaded.
            General.toolbox.cbxBG.Checked = TorlaBex.DrawBackGround

            If (TorlaBex.DrawBackGround = True) Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If

            'Read Presets
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            ' Zfactor and Aspectfactor feed the zoom and aspect controls after the Try.
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)

            'Read stretched mode

            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            ' ZOffset is shown negated in numZ after the Try. For example, a ZOffset of 2.5
            ' appears as −2.5.
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)

            ' The orientation string is only used after the Try, and only when StrechedMode is
            ' True, to select one of the MeTo* layouts.
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            'ReadNotInUseFlags

            For i = 0 To TorlaBex.ResolutionX
                ' One Boolean line per output cell, covering (ResolutionX+1) × (ResolutionY+1)
                ' lines.
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            ' The renderer and the mesh collection are emptied before the mesh records are read. A
            ' failure partway through leaves only the meshes read up to that point.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()



            ' This line's content is ignored. It only keeps the following reads aligned with the
            ' file layout.
            loadfile.ReadLine()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine)

            Dim nMesh As Integer
            nMesh = CInt(loadfile.ReadLine)


            ' Every mesh record starts with the same nine lines: name, NX, NY, ResolutionX,
            ' ResolutionY, three offsets, Zfactor and Aspectfactor. Whether more lines follow
            ' depends on the name.
            For k = 1 To nMesh

                Dim aMeshItem As MeshItem = New MeshItem


                aMeshItem.Name = loadfile.ReadLine()
                ' Every loaded item gets the FFDMesh type, whatever its name.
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

                ' A case-sensitive substring test on the name decides whether grid data follows.
                ' Each input point takes 3 lines and each output cell takes 8. For example, NX =
                ' NY = 1 and ResolutionX = ResolutionY = 2 give 4 × 3 + 9 × 8 = 84 lines.
                If aMeshItem.Name.Contains("Mesh") Then

                    'ReadINPData
                    For i = 0 To aMeshItem.NX
                        For j = 0 To aMeshItem.NY
                            aMeshItem.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(i, j).z = StringToDouble(loadfile.ReadLine)
                        Next j

                    Next i


                    'ReadOutputData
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

                        Next j
                    Next i

                    ' Only records with "Mesh" in the name enter MeshCol, keyed by name. A second
                    ' record with the same name makes Collection.Add throw, which ends reading
                    ' through the Catch.
                    TorlaBex.MeshCol.Add(aMeshItem, aMeshItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMeshItem.Name)


                End If

                Dim mesh3dnew As New Media3D.MeshGeometry3D
                Dim modelVisual3D As New Media3D.ModelVisual3D

                ' A name containing "3d" is followed by a geometry block. A name containing both
                ' "Mesh" and "3d" reads the grid block first, then this one. A name containing
                ' neither reads only the nine header lines.
                If aMeshItem.Name.Contains("3d") Then

                    'Positions
                    mesh3dnew.Positions.Clear()
                    mesh3dnew.TriangleIndices.Clear()
                    mesh3dnew.Normals.Clear()
                    mesh3dnew.TextureCoordinates.Clear()

                    ' Each section stores its element count, and subtracting one turns it into the
                    ' inclusive loop bound. For example, a count of 4 gives i = 0 to 3, which
                    ' reads 12 coordinate lines. A count of 0 gives −1, so the loop body is
                    ' skipped.
                    Dim nPoselements = CInt(loadfile.ReadLine) - 1

                    For i = 0 To nPoselements
                        Dim X = StringToDouble(loadfile.ReadLine())
                        Dim Y = StringToDouble(loadfile.ReadLine())
                        Dim Z = StringToDouble(loadfile.ReadLine())

                        mesh3dnew.Positions.Add(New Media3D.Point3D(X, Y, Z))
                    Next

                    ' Triangle indices are one integer per line and refer to positions in the list
                    ' read above.
                    Dim ntriindizes = CInt(loadfile.ReadLine) - 1

                    For i = 0 To ntriindizes
                        Dim Triindex As Integer = CInt(loadfile.ReadLine)
                        mesh3dnew.TriangleIndices.Add(Triindex)
                    Next

                    Dim nnormals = CInt(loadfile.ReadLine) - 1

                    For i = 0 To nnormals
                        Dim X = StringToDouble(loadfile.ReadLine())
                        Dim Y = StringToDouble(loadfile.ReadLine())
                        Dim Z = StringToDouble(loadfile.ReadLine())

                        mesh3dnew.Normals.Add(New Media3D.Point3D(X, Y, Z))
                    Next


                    ' Texture coordinates take two lines each (u, v).
                    Dim ntextures = CInt(loadfile.ReadLine) - 1

                    For i = 0 To ntextures
                        Dim u = StringToDouble(loadfile.ReadLine())
                        Dim v = StringToDouble(loadfile.ReadLine())

                        mesh3dnew.TextureCoordinates.Add(New System.Windows.Point(u, v))
                    Next

                    ' Every 3D mesh shares the single material held in TorlaBex.mat.
                    modelVisual3D.Content = New Media3D.GeometryModel3D(mesh3dnew, TorlaBex.mat)

                    Dim tempcol As System.Windows.Media.Int32Collection = Nothing
                    TorlaBex.AddMeshListItem3DS(aMeshItem.Name, modelVisual3D, mesh3dnew, tempcol)

                End If

            Next

            ' The name selected at save time is read, then a separator line is skipped, before the
            ' item is made current and selected.
            TorlaBex.CurrentMeshName = loadfile.ReadLine()

            loadfile.ReadLine()
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'Read Marker Data

            TorlaBex.MarkerCol.Clear()

            ' Markers were cleared above, and this separator line is skipped before the marker
            ' index and count.
            loadfile.ReadLine()

            TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)

            Dim nMarker As Integer
            nMarker = CInt(loadfile.ReadLine)


            ' Each marker takes ten lines: key, three centre coordinates, radius, red, green and
            ' blue, and two screen coordinates.
            For k = 1 To nMarker

                Dim key As String
                Dim c1, c2, c3 As Double


                key = loadfile.ReadLine
                c1 = StringToDouble(loadfile.ReadLine)
                c2 = StringToDouble(loadfile.ReadLine)
                c3 = StringToDouble(loadfile.ReadLine)

                Dim aMarkerItem As MarkerItem = New MarkerItem(key, New Media3D.Point3D(c1, c2, c3), 0, 0)
                aMarkerItem.Center = New Media3D.Point3D(c1, c2, c3)
                aMarkerItem.Radius = StringToDouble(loadfile.ReadLine)

                Dim r, g, b As Integer
                Dim ss1, ss2 As Double

                r = CInt(loadfile.ReadLine)
                g = CInt(loadfile.ReadLine)
                b = CInt(loadfile.ReadLine)
                ' Color.FromArgb throws for any component outside 0 to 255, which ends reading
                ' through the Catch.
                aMarkerItem.Colour = Color.FromArgb(r, g, b)

                ss1 = StringToDouble(loadfile.ReadLine)
                ss2 = StringToDouble(loadfile.ReadLine)
                aMarkerItem.ScreenPoint = New System.Windows.Point(ss1, ss2)
                TorlaBex.MarkerCol.Add(aMarkerItem, key)

            Next

            ' This checkbox is read again further down. The later line wins, and this one mainly
            ' keeps the reads aligned.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            loadfile.ReadLine()

            toolbox.UpdateMarkerList()


            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = CInt(loadfile.ReadLine)


            ' EnableArtnet is only applied after the Try. If reading stops before this line, it
            ' stays False.
            EnableArtnet = CBool(loadfile.ReadLine)

            ' These values are stored immediately but shown in the Artnet controls only after the
            ' Try.
            CreateArtnetInput.ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            CreateArtnetInput.ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)

            SolvoTo.SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoTo.SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoTo.SolvoToInterval = CInt(loadfile.ReadLine)


            ' A separator line that precedes the camera block.
            loadfile.ReadLine()

            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)

            Dim camroll, camaspect, Camlensx, CamLensy, cameanear, camfar As Double

            ' Roll, aspect, lens shift, near and far go straight into the toolbox controls. CDec
            ' and out-of-range control values throw, which ends reading here.
            camroll = StringToDouble(loadfile.ReadLine)

            toolbox.numCamRoll.Value = CDec(camroll)

            camaspect = StringToDouble(loadfile.ReadLine)
            toolbox.numCamAspect.Value = CDec(camaspect)

            Camlensx = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = CDec(Camlensx)

            CamLensy = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = CDec(CamLensy)

            cameanear = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = CDec(cameanear)

            camfar = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = CDec(camfar)

            loadfile.ReadLine()
            Dim red, green, blue As Integer
            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            ' The grid colour is applied to the button, the mesh and the wireframe, so all three
            ' show the same colour.
            toolbox.btnGridCol.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.SetMeshColor(Color.FromArgb(red, green, blue))
            TorlaBex.SWireSetColor(Color.FromArgb(red, green, blue))


            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            toolbox.btnBGCol.BackColor = Color.FromArgb(red, green, blue)
            TorlaBex.BackColor = Color.FromArgb(red, green, blue)
            toolbox.transcol = Color.FromArgb(red, green, blue)

            ' The background colour reaches the WPF layer only when no background picture is
            ' drawn, using the DrawBackGround value read earlier.
            If TorlaBex.DrawBackGround = False Then
                TorlaBex.SetWPFBGColor(Color.FromArgb(red, green, blue))
            End If


            ' Each camera record takes 17 lines: name, fourteen doubles and two integers. Cameras
            ' are keyed by name, so a duplicate name throws on Add.
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = CInt(loadfile.ReadLine)

            Dim numcam As Integer = CInt(loadfile.ReadLine)

            For i = 1 To numcam
                Dim tempcam As CamItem = New CamItem


                tempcam.Name = loadfile.ReadLine()


                tempcam.XPos = StringToDouble(loadfile.ReadLine)
                tempcam.YPos = StringToDouble(loadfile.ReadLine)
                tempcam.ZPos = StringToDouble(loadfile.ReadLine)

                tempcam.LookAtXPos = StringToDouble(loadfile.ReadLine)
                tempcam.LookAtYPos = StringToDouble(loadfile.ReadLine)
                tempcam.LookAtZPos = StringToDouble(loadfile.ReadLine)
                tempcam.LensShiftX = StringToDouble(loadfile.ReadLine)
                tempcam.LensShiftY = StringToDouble(loadfile.ReadLine)
                tempcam.Near = StringToDouble(loadfile.ReadLine)
                tempcam.Far = StringToDouble(loadfile.ReadLine)
                tempcam.FOV = StringToDouble(loadfile.ReadLine)
                tempcam.Lens = StringToDouble(loadfile.ReadLine)
                tempcam.Roll = StringToDouble(loadfile.ReadLine)
                tempcam.Aspect = StringToDouble(loadfile.ReadLine)

                tempcam.PBCamSite = CInt(loadfile.ReadLine)
                tempcam.PBCamDevice = CInt(loadfile.ReadLine)

                TorlaBex.CamCol.Add(tempcam, tempcam.Name)
            Next

            ' The current camera is made current and selected only after all camera records have
            ' been added, so the name must match one of them.
            TorlaBex.CurrentCamName = loadfile.ReadLine

            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)

            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)

            ' When Flip H is checked, ScaleX is −1, which mirrors the video horizontally;
            ' otherwise it is 1.
            toolbox.cbxFlipH.Checked = CBool(loadfile.ReadLine)

            If toolbox.cbxFlipH.Checked = True Then

                TorlaBex.VideoScaleTransform.ScaleX = -1

            Else

                TorlaBex.VideoScaleTransform.ScaleX = 1

            End If


            toolbox.cbxFlipV.Checked = CBool(loadfile.ReadLine)

            If toolbox.cbxFlipV.Checked = True Then

                TorlaBex.VideoScaleTransform.ScaleY = 1

            Else

                TorlaBex.VideoScaleTransform.ScaleY = -1

            End If

            ' Opacity is converted with CDec directly rather than StringToDouble, so this line
            ' must parse under the current culture.
            toolbox.numOpacity.Value = CDec(loadfile.ReadLine)

            toolbox.cbxSoftSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked

            ' The soft-selection colour is applied to the button, the soft-selected vertices and
            ' the soft wireframe.
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            red = CInt(loadfile.ReadLine)
            green = CInt(loadfile.ReadLine)
            blue = CInt(loadfile.ReadLine)
            toolbox.btnSoftSelCol.BackColor = Color.FromArgb(red, green, blue)

            TorlaBex.SetVertexSoftSelectedColor(Color.FromArgb(red, green, blue))
            TorlaBex.SSoftWireSetColor(Color.FromArgb(red, green, blue))


            ' Crosshair visibility follows the checkbox value just read.
            toolbox.cbxCrossHairShow.Checked = CBool(loadfile.ReadLine)

            If toolbox.cbxCrossHairShow.Checked = True Then

                TorlaBex.wpfCrossHair.Visibilty = System.Windows.Visibility.Visible

            Else

                TorlaBex.wpfCrossHair.Visibilty = System.Windows.Visibility.Hidden

            End If

            toolbox.numCrossHairSize.Value = CDec(loadfile.ReadLine)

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
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, CByte(red), CByte(green), CByte(blue))

            ' UpdateBorder runs after the checkbox is set, so it reads the new value. The same
            ' order is used for FFD, mesh, vertex and cross updates below.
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

            ' All three mode radio buttons are set before SwitchCamInputMode runs, so it sees the
            ' final combination.
            toolbox.RBCoarseMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFineMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFinestMode.Checked = CBool(loadfile.ReadLine)
            toolbox.SwitchCamInputMode()

            toolbox.cbxMarkerSnap.Checked = CBool(loadfile.ReadLine)

            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked

            toolbox.cbxFOVReCall.Checked = CBool(loadfile.ReadLine)
            toolbox.cbxLiveReCal.Checked = CBool(loadfile.ReadLine)

            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked

            ' This is the value that remains for the 3D marker checkbox, and UpdateShow3DMarker
            ' applies it.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)

            toolbox.UpdateShow3DMarker()

            toolbox.cbxShowMarkerIDs.Checked = CBool(loadfile.ReadLine)
            TorlaBex.doDraw3DMarkerIDs = toolbox.cbxShowMarkerIDs.Checked
            toolbox.cbxMarkerOverlay.Checked = CBool(loadfile.ReadLine)

            toolbox.UpdateMarkerOverlay()

            ' These camera link values are set before UpdateEnablePBCam runs.
            toolbox.numPBCamInterval.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamSite.Value = CDec(loadfile.ReadLine)
            toolbox.numPBCamDevice.Value = CDec(loadfile.ReadLine)

            toolbox.cbxEnablePBCam.Checked = CBool(loadfile.ReadLine)

            toolbox.UpdateEnablePBCam()

            ' The advanced-mode menu check is copied into advMode before UpdateAdvancedMode
            ' applies it.
            toolbox.AdvancedModeToolStripMenuItem.Checked = CBool(loadfile.ReadLine())
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked

            toolbox.UpdateAdvancedMode()


            TorlaBex.MaskEnableUndoStack = CBool(loadfile.ReadLine())

            TorlaBex.PositIterations = CInt(loadfile.ReadLine())

            TorlaBex.PositEPS = StringToDouble(loadfile.ReadLine())

            ' The last value read from the file. It is mapped to the calibration mode combo after
            ' the Try.
            TorlaBex.CalibrationMode = loadfile.ReadLine()


        Catch ex As Exception
            ' The message is shown once and the method carries on. The stream is closed and the
            ' controls are refreshed either way.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        loadfile.Close()

        ' Controls are filled from the TorlaBex fields, which may hold previous values if the Try
        ' stopped early.
        toolbox.numID.Value = TorlaBex.ScreenID


        toolbox.cbxScreenID.Checked = TorlaBex.ShowScreenID
        toolbox.cbxIP.Checked = TorlaBex.ShowIP
        toolbox.cbxBG.Checked = TorlaBex.DrawBackGround


        ' This block shows the stored fields in the toolbox controls. If the Try stopped early,
        ' fields not yet reached keep their previous values.
        toolbox.numPrecision.Value = CDec(TorlaBex.Precision)

        toolbox.cbxInvX.Checked = TorlaBex.INVX
        toolbox.cbxInvY.Checked = TorlaBex.INVY
        toolbox.cbxSwapXY.Checked = TorlaBex.SWAPXY

        toolbox.numZoom.Value = CDec(TorlaBex.Zfactor)
        toolbox.numAspect.Value = CDec(TorlaBex.Aspectfactor)

        toolbox.numXOff.Value = CDec(TorlaBex.XOffset)
        toolbox.numYOff.Value = CDec(TorlaBex.YOffset)
        toolbox.numZ.Value = CDec(-1 * TorlaBex.ZOffset)

        ' The mesh and camera lists are rebuilt before their combo texts are set to the current
        ' names.
        toolbox.RefreshMeshItemList()

        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName

        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = CDec(CreateArtnetInput.ArtnetInput.InputSubnet)
        toolbox.numArtUniverse.Value = CDec(CreateArtnetInput.ArtnetInput.InputUniverse)
        toolbox.numArtStart.Value = CDec(CreateArtnetInput.ArtnetInput.InputStartAddress)

        ' Artnet input is switched on or off before its checkbox is set.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet
        toolbox.cbxPBLink.Checked = SolvoTo.SolvoToEnabled

        toolbox.numSite.Value = SolvoTo.SolvoToSiteID
        toolbox.numDevice.Value = SolvoTo.SolvoToDeviceID
        toolbox.numInterval.Value = SolvoTo.SolvoToInterval


        toolbox.numCamX.Value = CDec(TorlaBex.CamX)
        toolbox.numCamY.Value = CDec(TorlaBex.CamY)
        toolbox.numCamZ.Value = CDec(TorlaBex.CamZ)

        toolbox.numLookX.Value = CDec(TorlaBex.CamLookX)
        toolbox.numLookY.Value = CDec(TorlaBex.CamLookY)
        toolbox.numLookZ.Value = CDec(TorlaBex.CamLookZ)

        toolbox.numCamFOV.Value = CDec(TorlaBex.CamFov)

        ' Mode codes map to display texts in the combo. An unknown code leaves the combo text
        ' unchanged.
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

        ' DefaultTexture runs before UpdateTextureFile.
        TorlaBex.DefaultTexture() 'Noetig da die Texture Koordinaten geladen werden
        TorlaBex.UpdateTextureFile()


        ' Passing False to each MeTo* call is the same for all nine orientations. An orientation
        ' string that matches no case leaves the layout untouched.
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

        toolbox.RefreshMeshList() ' Noetig da sonst Warp Punkte bei entsprechenden Darstellungs Boolen nicht erscheinen

        ' The file counts as changed even right after loading, and exitwithsave is cleared.
        TorlaBex.changesmade = True

        TorlaBex.Invalidate()

        TorlaBex.Focus()
        TorlaBex.exitwithsave = False


        'Workarround for older reversions where not Mask was save in file but with the name of mainpic.png


        Dim lfile_loc As String = lfile

        ' The last three characters of the path are dropped and "png" is appended. For example,
        ' "stage.cfg" becomes "stage." and then "stage.png".
        lfile_loc = lfile_loc.Substring(0, lfile_loc.Length - 3)


        Try


            ' If no such image exists or it cannot be read, the exception is swallowed and the
            ' current mask stays as it is.
            Dim mask As New Bitmap(lfile_loc + "png")

            ' The mask is redrawn at ICMask's size onto a white background. Transparent parts
            ' become white, and an image of any size is stretched to fit.
            Dim scaledMask As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))

            Dim g As Graphics = Graphics.FromImage(scaledMask)
            g.Clear(System.Drawing.Color.White)
            g.DrawImage(mask, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            ' The source bitmap is disposed once it has been drawn. Only the scaled copy is passed
            ' to ApplyMaskToBG.
            mask.Dispose()

            MaskCanvas.ApplyMaskToBG(scaledMask)
        Catch ex As Exception

        End Try


    End Sub


End Module
