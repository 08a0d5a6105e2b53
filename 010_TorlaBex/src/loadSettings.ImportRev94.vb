' Restores a whole projection setup from a text file with one value per line: the main warp grid
' and its offsets, display and background options, saved mesh items (grid warps and 3D geometry),
' markers, network and link settings, cameras, colours and toolbox toggles, and then an optional
' mask image stored next to the file. importRev94 reads the StreamReader strictly in order, so
' each line's meaning depends only on its position and on the counts and sizes read before it.
' Values go into the TorlaBex model, the toolbox controls and the ArtnetInput and Solvo globals.
' After the reader is closed, the toolbox is refreshed from the model. The background image and
' the mask load inside their own guards, so if either fails, everything else that was read stays
' in place.
Imports System.IO
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports Elvozo.Common.Cameras
Partial Module loadSettings

    ''' <summary>
    ''' Reads lines in exactly the order a settings file of this layout stores them. A missing or
    ''' extra line shifts every later value onto the wrong field, and the error only shows up when
    ''' some later line fails to convert. lfile is used only to find the mask image at the end.
    ''' Integer and Boolean fields take ReadLine through implicit conversion, while most fractional
    ''' values go through StringToDouble.
    ''' </summary>
    Private Sub importRev94(ByRef loadfile As StreamReader, lfile As String)
        ' Starts as False, so if the Try stops before its line is read, Art-Net is switched off
        ' during the refresh after Close.
        Dim EnableArtnet As Boolean
        'Load the New PB Axis File
        Dim DotCommaCheck As Double = loadfile.ReadLine
        ' In a culture that uses ',' for decimals, a header written as 1.23 is read as 123, so
        ' this value also tells which decimal separator the file's numbers need. Any other
        ' DotCommaCheck leaves ReplaceCommaWithDot unchanged.
        If DotCommaCheck = 123 Then ReplaceCommaWithDot = True
        If DotCommaCheck = 1.23 Then ReplaceCommaWithDot = False

        'Mesh Start
        TorlaBex.NX = loadfile.ReadLine
        ' NX and NY are the highest grid indices, not point counts. The loops below run from 0 to
        ' NX inclusive.
        TorlaBex.NY = loadfile.ReadLine
        TorlaBex.ResolutionX = loadfile.ReadLine
        TorlaBex.ResolutionY = loadfile.ReadLine
        ' These assignments are outside the Try, so a value a control rejects goes straight to the
        ' caller and nothing after this point runs.
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY


        ' Each input point takes three lines (x, y, z). For example, NX = 3 and NY = 3 give 4 × 4
        ' = 16 points and 48 lines.
        For i = 0 To TorlaBex.NX
            For j = 0 To TorlaBex.NY
                TorlaBex.InP(i, j).x = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(i, j).y = StringToDouble(loadfile.ReadLine())
                TorlaBex.InP(i, j).z = StringToDouble(loadfile.ReadLine())
            Next
        Next

        'FFD Oddition
        For i = 0 To TorlaBex.ResolutionX
            ' The offset grid is sized by ResolutionX and ResolutionY, which are independent of NX
            ' and NY. Resolution 10 × 10 means 11 × 11 = 121 points, so 363 lines.
            For j = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())
                TorlaBex.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine())
            Next
        Next

        ' Flags the model as changed as soon as the grids are loaded, before the settings block
        ' runs.
        TorlaBex.changesmade = True

        ' Every read from here to the end of the settings block shares one Try, whose Catch shows
        ' the error. The first bad line stops reading, and later settings keep their previous
        ' values. The toolbox refresh after the Close still runs on whatever was loaded. Reads
        ' above this point are outside the Try and pass their exception to the caller.
        Try

            '        Screen ID
            TorlaBex.ScreenID = loadfile.ReadLine
            TorlaBex.ShowScreenID = loadfile.ReadLine
            TorlaBex.ShowIP = loadfile.ReadLine
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine())
            TorlaBex.TextureFile = loadfile.ReadLine
            TorlaBex.INVX = loadfile.ReadLine
            TorlaBex.INVY = loadfile.ReadLine
            TorlaBex.SWAPXY = loadfile.ReadLine
            TorlaBex.DrawBackGround = loadfile.ReadLine
            TorlaBex.BGTextureFile = loadfile.ReadLine
            ' The inner Try keeps a missing or unreadable background image from aborting the load.
            ' The path is still stored, and the checkbox and show/hide below still follow
            ' DrawBackGround.
            Try


                TorlaBex.bitBackGround = New System.Drawing.Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()


            Catch ex As Exception

            End Try
            ' Applies the flag right away, so the background's visibility matches the file even if
            ' a later read fails.
            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround = True Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If

            '        XYZ-Offset Zoom Stretch
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine())
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine())
            TorlaBex.StrechedMode = loadfile.ReadLine
            TorlaBex.StrechedOrientation = loadfile.ReadLine


            ' This second pass over the OutP grid uses the same ResolutionX and ResolutionY as the
            ' offset pass above. It reads one NotInUse flag per point, so 121 lines for a 10 × 10
            ' resolution.
            For i = 0 To TorlaBex.ResolutionX
                For j = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, j).NotInUse = loadfile.ReadLine
                Next
            Next
            'Clear the existing warps
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            'Revision and Warp Index
            TorlaBex.MeshIndex = loadfile.ReadLine

            ' The upper bound is read once, before the loop starts. A count of 0 skips the loop,
            ' and each iteration begins with the same eleven header lines, whatever the item's
            ' kind.
            For k = 1 To CInt(loadfile.ReadLine)
                Dim m As New MeshItem
                m.Name = loadfile.ReadLine
                m.Type = TorlaBex.Meshtypes.FFDMesh
                m.NX = loadfile.ReadLine
                m.NY = loadfile.ReadLine
                m.ResolutionX = loadfile.ReadLine
                m.ResolutionY = loadfile.ReadLine
                m.XOffset = StringToDouble(loadfile.ReadLine())
                m.YOffset = StringToDouble(loadfile.ReadLine())
                m.ZOffset = StringToDouble(loadfile.ReadLine())
                m.Zfactor = StringToDouble(loadfile.ReadLine())
                m.Aspectfactor = StringToDouble(loadfile.ReadLine())

                ' The name decides which body follows. Names containing "Mesh" read grid data and
                ' are added to MeshCol. Names containing "3d" read geometry. Both checks are
                ' case-sensitive, and a name matching both reads both bodies in that order. A name
                ' matching neither contributes only its header.
                If m.Name.Contains("Mesh") Then
                    'IP


                    For i = 0 To m.NX
                        ' Stored input points take three lines each, the same as the main grid.
                        For j = 0 To m.NY
                            m.InP(i, j).x = StringToDouble(loadfile.ReadLine)
                            m.InP(i, j).y = StringToDouble(loadfile.ReadLine)
                            m.InP(i, j).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next

                    'OP

                    For i = 0 To m.ResolutionX
                        ' Each output point takes eight lines: a NotInUse flag, three offsets, u
                        ' and v, and two texture offsets. For example, ResolutionX = ResolutionY =
                        ' 2 gives 9 points and 72 lines.
                        For j = 0 To m.ResolutionY
                            m.OutP(i, j).NotInUse = loadfile.ReadLine
                            m.OutP(i, j).xoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).yoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).zoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).u = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).v = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).uoffset = StringToDouble(loadfile.ReadLine())
                            m.OutP(i, j).voffset = StringToDouble(loadfile.ReadLine())
                        Next
                    Next

                    ' The item is keyed by its name and registered with TorlaBex only after its
                    ' whole grid has been read. A read failure inside the grid therefore leaves
                    ' the item out entirely.
                    TorlaBex.MeshCol.Add(m, m.Name)
                    TorlaBex.InitWithCurrentWarpItem(m.Name)
                End If


                Dim mg As New System.Windows.Media.Media3D.MeshGeometry3D
                Dim mv As New System.Windows.Media.Media3D.ModelVisual3D
                If m.Name.Contains("3d") Then

                    mg.Positions.Clear()
                    mg.TriangleIndices.Clear()
                    mg.Normals.Clear()
                    mg.TextureCoordinates.Clear()

                    'read Positions
                    Dim ox As Double
                    Dim oy As Double
                    Dim oz As Double
                    Dim j As Integer
                    ' Each geometry list starts with its element count, read once as the loop
                    ' bound. A count of 0 gives 0 To -1, which adds nothing. Positions take three
                    ' lines each, so 4 positions use 1 + 12 lines.
                    For j = 0 To CInt(loadfile.ReadLine) - 1

                        ox = StringToDouble(loadfile.ReadLine)
                        oy = StringToDouble(loadfile.ReadLine)
                        oz = StringToDouble(loadfile.ReadLine)
                        mg.Positions.Add(New System.Windows.Media.Media3D.Point3D(ox, oy, oz))

                    Next

                    'read TriangleIndices
                    Dim vi As Integer

                    ' Triangle indices take one line each, read as integers into vi. They refer to
                    ' positions by order, so they must follow the position block.
                    For j = 0 To CInt(loadfile.ReadLine) - 1

                        'Read Datasets
                        vi = loadfile.ReadLine
                        mg.TriangleIndices.Add(vi)

                    Next

                    'read Normals
                    For j = 0 To CInt(loadfile.ReadLine) - 1

                        ox = StringToDouble(loadfile.ReadLine)
                        oy = StringToDouble(loadfile.ReadLine)
                        oz = StringToDouble(loadfile.ReadLine)
                        mg.Normals.Add(New System.Windows.Media.Media3D.Vector3D(ox, oy, oz))

                    Next

                    'read TextureCoordinates
                    For j = 0 To CInt(loadfile.ReadLine) - 1

                        ox = StringToDouble(loadfile.ReadLine)
                        oy = StringToDouble(loadfile.ReadLine)

                        mg.TextureCoordinates.Add(New System.Windows.Point(ox, oy))

                    Next

                    ' Every imported 3D mesh shares the single TorlaBex.mat material.
                    mv.Content = New System.Windows.Media.Media3D.GeometryModel3D(mg, TorlaBex.mat)

                    ' The geometry is handed over wrapped in the visual built just above, with the
                    ' final argument left as Nothing.
                    TorlaBex.AddMeshListItem3DS(m.Name, mv, mg, Nothing)
                End If
            Next

            ' The current mesh name comes after all items, so the update and switch calls look it
            ' up among items that are already loaded.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            'Marker
            TorlaBex.MarkerCol.Clear()
            TorlaBex.MarkerIndex = loadfile.ReadLine
            ' Each marker takes ten lines: name, x, y, z, radius, red, green, blue, and the screen
            ' x and y.
            For k = 1 To CInt(loadfile.ReadLine)
                Dim markerName As String
                Dim XX As Double
                Dim YY As Double
                Dim ZZ As Double


                Dim scrx As Double
                Dim scry As Double

                markerName = loadfile.ReadLine
                XX = StringToDouble(loadfile.ReadLine())
                YY = StringToDouble(loadfile.ReadLine())
                ZZ = StringToDouble(loadfile.ReadLine())
                Dim aMarkerItem As New MarkerItem(markerName, New System.Windows.Media.Media3D.Point3D(XX, YY, ZZ), 0, 0)
                aMarkerItem.Center = New System.Windows.Media.Media3D.Point3D(XX, YY, ZZ)
                aMarkerItem.Radius = StringToDouble(loadfile.ReadLine())
                Dim r As Integer
                Dim g As Integer
                Dim b As Integer
                r = loadfile.ReadLine
                g = loadfile.ReadLine
                b = loadfile.ReadLine

                ' Color.FromArgb throws when a component is outside 0 to 255, which ends the Try
                ' at this point.
                aMarkerItem.Colour = Color.FromArgb(r, g, b)
                scrx = StringToDouble(loadfile.ReadLine())
                scry = StringToDouble(loadfile.ReadLine())
                aMarkerItem.ScreenPoint = New System.Windows.Point(scrx, scry)


                TorlaBex.MarkerCol.Add(aMarkerItem, markerName)
            Next

            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            ' Rebuilds the marker list only once every marker has been read.
            toolbox.UpdateMarkerList()

            'PB
            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = loadfile.ReadLine
            ' Only stored here. The Art-Net switch is applied after Close, together with the other
            ' toolbox updates.
            EnableArtnet = loadfile.ReadLine


            'Artnet
            ArtnetInput.InputSubnet = loadfile.ReadLine
            ArtnetInput.InputUniverse = loadfile.ReadLine
            ArtnetInput.InputStartAddress = loadfile.ReadLine

            'PB Morph Send
            SolvoToSiteID = loadfile.ReadLine
            SolvoToDeviceID = loadfile.ReadLine
            SolvoToEnabled = loadfile.ReadLine
            SolvoToInterval = loadfile.ReadLine

            ' The camera pose goes into TorlaBex here, while roll, aspect, lens shift and near/far
            ' go straight into toolbox controls.
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine())
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine())
            Dim DivCamRoll As Double = StringToDouble(loadfile.ReadLine())
            toolbox.numCamRoll.Value = DivCamRoll

            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine())

            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine())
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine())
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine())
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine())


            ' Reads the grid colour and applies it to both the mesh and the wire drawing. GrR, GrG
            ' and GrB are reused below for later colour triples.
            Dim GrR As Integer = loadfile.ReadLine
            Dim GrG As Integer = loadfile.ReadLine
            Dim GrB As Integer = loadfile.ReadLine
            toolbox.btnGridCol.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.SetMeshColor(Color.FromArgb(GrR, GrG, GrB))
            TorlaBex.SWireSetColor(Color.FromArgb(GrR, GrG, GrB))

            ' Reads the background colour. It is stored as toolbox.transcol and on TorlaBex, but
            ' it reaches the WPF view only when no background image is drawn.
            GrR = loadfile.ReadLine
            GrG = loadfile.ReadLine
            GrB = loadfile.ReadLine
            toolbox.btnBGCol.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.BackColor = Color.FromArgb(GrR, GrG, GrB)
            toolbox.transcol = Color.FromArgb(GrR, GrG, GrB)

            If TorlaBex.DrawBackGround = False Then TorlaBex.SetWPFBGColor(Color.FromArgb(GrR, GrG, GrB))

            ' Cameras are replaced, not merged. Each one takes seventeen lines, starting with its
            ' name, which also serves as its key in CamCol.
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = loadfile.ReadLine
            For k = 1 To CInt(loadfile.ReadLine)
                Dim c As New CamItem
                c.Name = loadfile.ReadLine
                c.XPos = StringToDouble(loadfile.ReadLine)
                c.YPos = StringToDouble(loadfile.ReadLine)
                c.ZPos = StringToDouble(loadfile.ReadLine)
                c.LookAtXPos = StringToDouble(loadfile.ReadLine)
                c.LookAtYPos = StringToDouble(loadfile.ReadLine)
                c.LookAtZPos = StringToDouble(loadfile.ReadLine)

                c.LensShiftX = StringToDouble(loadfile.ReadLine)
                c.LensShiftY = StringToDouble(loadfile.ReadLine)
                c.Near = StringToDouble(loadfile.ReadLine)
                c.Far = StringToDouble(loadfile.ReadLine)
                c.FOV = StringToDouble(loadfile.ReadLine)
                c.Lens = StringToDouble(loadfile.ReadLine)
                c.Roll = StringToDouble(loadfile.ReadLine)
                c.Aspect = StringToDouble(loadfile.ReadLine)
                c.PBCamSite = loadfile.ReadLine
                c.PBCamDevice = loadfile.ReadLine

                TorlaBex.CamCol.Add(c, c.Name)
            Next

            ' As with meshes, the current camera name comes after the list, so the lookups below
            ' find it among the loaded cameras.
            TorlaBex.CurrentCamName = loadfile.ReadLine
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)


            ' A checked horizontal flip mirrors the video with ScaleX = -1. Unchecked restores 1.
            toolbox.cbxFlipH.Checked = loadfile.ReadLine
            If toolbox.cbxFlipH.Checked = True Then
                TorlaBex.VideoScaleTransform.ScaleX = -1
            Else
                TorlaBex.VideoScaleTransform.ScaleX = 1
            End If
            toolbox.cbxFlipV.Checked = loadfile.ReadLine
            If toolbox.cbxFlipV.Checked = True Then
                TorlaBex.VideoScaleTransform.ScaleY = 1
            Else
                TorlaBex.VideoScaleTransform.ScaleY = -1
            End If
            toolbox.numOpacity.Value = loadfile.ReadLine
            toolbox.cbxSoftSelection.Checked = loadfile.ReadLine
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            ' The value is converted to Decimal to match the control's Value type.
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            ' Reads the soft-selection colour, used for both soft-selected vertices and the soft
            ' wire.
            GrR = loadfile.ReadLine
            GrG = loadfile.ReadLine
            GrB = loadfile.ReadLine
            toolbox.btnSoftSelCol.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.SetVertexSoftSelectedColor(Color.FromArgb(GrR, GrG, GrB))
            TorlaBex.SSoftWireSetColor(Color.FromArgb(GrR, GrG, GrB))

            ' The crosshair's visibility follows the checkbox that was just read.
            toolbox.cbxCrossHairShow.Checked = loadfile.ReadLine
            If toolbox.cbxCrossHairShow.Checked = True Then
                TorlaBex.wpfCrossHair.Visibilty = System.Windows.Visibility.Visible
            Else
                TorlaBex.wpfCrossHair.Visibilty = System.Windows.Visibility.Hidden
            End If
            toolbox.numCrossHairSize.Value = loadfile.ReadLine

            ' Reads the crosshair colour, applied to both the button and the WPF crosshair.
            GrR = loadfile.ReadLine
            GrG = loadfile.ReadLine
            GrB = loadfile.ReadLine
            toolbox.btnCrossHairColor.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.wpfCrossHair.SetColor(Color.FromArgb(GrR, GrG, GrB))

            toolbox.cbxBackFaceSelection.Checked = loadfile.ReadLine
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked


            ' Reads the light colour, which feeds the ambient light built from these components.
            GrR = loadfile.ReadLine
            GrG = loadfile.ReadLine
            GrB = loadfile.ReadLine
            toolbox.btnLightCol.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, GrR, GrG, GrB)


            ' Each toggle from here to the vertex cross is read into its checkbox first and then
            ' applied, either by copying it to TorlaBex or by calling the matching toolbox Update
            ' method.
            toolbox.cbxBorder.Checked = loadfile.ReadLine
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

            ' Reads the vertex selection colour, applied to selected vertices and to the vertex
            ' drawing.
            GrR = loadfile.ReadLine
            GrG = loadfile.ReadLine
            GrB = loadfile.ReadLine
            toolbox.btnVertexSel.BackColor = Color.FromArgb(GrR, GrG, GrB)
            TorlaBex.SetVertexSelectedColor(Color.FromArgb(GrR, GrG, GrB))
            TorlaBex.SVertexSetColor(Color.FromArgb(GrR, GrG, GrB))

            ' Three radio button states are read in turn, and SwitchCamInputMode runs once after
            ' all three are set.
            toolbox.RBCoarseMode.Checked = loadfile.ReadLine
            toolbox.RBFineMode.Checked = loadfile.ReadLine
            toolbox.RBFinestMode.Checked = loadfile.ReadLine
            toolbox.SwitchCamInputMode()

            toolbox.cbxMarkerSnap.Checked = loadfile.ReadLine
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked

            toolbox.cbxFOVReCall.Checked = loadfile.ReadLine
            toolbox.cbxLiveReCal.Checked = loadfile.ReadLine
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked

            ' The same checkbox was set from an earlier line after the markers. This later line is
            ' the one that remains and the one UpdateShow3DMarker acts on.
            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            toolbox.UpdateShow3DMarker()
            toolbox.cbxShowMarkerIDs.Checked = loadfile.ReadLine
            TorlaBex.doDraw3DMarkerIDs = toolbox.cbxShowMarkerIDs.Checked
            toolbox.cbxMarkerOverlay.Checked = loadfile.ReadLine
            toolbox.UpdateMarkerOverlay()

            ' Camera interval, site and device are set before the enable flag, so
            ' UpdateEnablePBCam sees the loaded values.
            toolbox.numPBCamInterval.Value = loadfile.ReadLine
            toolbox.numPBCamSite.Value = loadfile.ReadLine
            toolbox.numPBCamDevice.Value = loadfile.ReadLine
            toolbox.cbxEnablePBCam.Checked = loadfile.ReadLine
            toolbox.UpdateEnablePBCam()

            ' Advanced mode is copied to TorlaBex before UpdateAdvancedMode runs.
            toolbox.AdvancedModeToolStripMenuItem.Checked = loadfile.ReadLine
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked
            toolbox.UpdateAdvancedMode()

            ' The last line of the settings block. Anything the file holds after it is not read.
            TorlaBex.MaskEnableUndoStack = loadfile.ReadLine


        Catch ex As Exception
            ' Reports the first conversion or read failure. Loading then continues with the
            ' refresh below, using whatever values were set before the failure.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try



        ' Runs after the Try whether or not it caught an error, so the reader is closed before the
        ' toolbox is refreshed from the model.
        loadfile.Close()

        ' new, update Toolbox functions here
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
        ' The Z control shows the negated offset. For example, a ZOffset of 2.5 appears as -2.5.
        toolbox.numZ.Value = -1 * TorlaBex.ZOffset
        ' Lists are rebuilt before their text is set, so the current names are already present as
        ' entries.
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        ' Art-Net is switched first and the checkbox is set afterwards, both from the flag read
        ' inside the Try.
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

        ' Resets to the default texture first, then updates from the stored TextureFile.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()
        ' Stretched mode reapplies the stored layout by name, passing False to each layout call.
        ' An orientation string that matches none of the cases leaves the layout unchanged.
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

        toolbox.RefreshMeshList()
        ' Marks the model as changed and clears exitwithsave after the load.
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
        TorlaBex.Focus()
        TorlaBex.exitwithsave = False

        'New Rev 95 Try load mask with same filename .png 

        Dim maskfile As String = lfile
        ' Drops the last three characters of the path, so "show.txt" becomes "show." and the mask
        ' looked for is "show.png".
        maskfile = maskfile.Substring(0, maskfile.Length - 3)
        ' Any failure here, such as a missing mask file, is ignored, and the loaded settings are
        ' kept.
        Try
            Dim maskImage As New System.Drawing.Bitmap(maskfile & "png")


            ' Scales the mask to the ICMask size onto a white canvas, so any area the image leaves
            ' uncovered stays white. The source bitmap is disposed once it has been drawn.
            Dim scaledMask As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g As Graphics = Graphics.FromImage(scaledMask)
            g.Clear(Color.White)
            g.DrawImage(maskImage, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            maskImage.Dispose()
            MaskCanvas.ApplyMaskToBG(scaledMask)

        Catch ex As Exception

        End Try




    End Sub

End Module
