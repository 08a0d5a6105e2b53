' Reads a settings file in which every value sits on its own line with no label, and applies it to
' the shared view object, the toolbox controls and module-level settings. The control-point grid
' and output offsets come first and are read outside any error handling. A single Try then reads
' display options, mesh records (warp grids and/or 3D geometry), markers, network and device
' settings, camera defaults and bookmarks, colours, toolbox toggles and calibration parameters,
' and stops at the first failure with one message, keeping whatever was already applied. After the
' stream is closed, the loaded fields are mirrored into the toolbox, and the texture, stretched
' layout and a PNG mask stored beside the settings file are applied. Because nothing in the file
' is labelled, every read must stay in exactly the order the file was written.
Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Math
Imports System.Windows



Partial Module loadSettings


    ''' <summary>
    ''' The caller passes an open reader and the full file path; the reader is closed inside this
    ''' method, and the path is used only to find the companion mask image at the end.
    ''' </summary>
    Private Sub importRev131(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim ArtnetOn As Boolean
        toolbox.DeleteAllMarkers()
        Dim ReplaceCommaWithDotCheck As Double
        ' The line goes through Visual Basic's implicit string-to-Double conversion, so a
        ' non-numeric first line throws here, before the Try, and reaches the caller.
        ReplaceCommaWithDotCheck = loadfile.ReadLine
        ' Only the exact values 123 and 1.23 change the flag; any other number leaves
        ' ReplaceCommaWithDot as it was before loading.
        If ReplaceCommaWithDotCheck = 123 Then ReplaceCommaWithDot = True
        If ReplaceCommaWithDotCheck = 1.23 Then ReplaceCommaWithDot = False


        'first the Half Points
        TorlaBex.NX = loadfile.ReadLine
        TorlaBex.NY = loadfile.ReadLine

        TorlaBex.ResolutionX = loadfile.ReadLine
        TorlaBex.ResolutionY = loadfile.ReadLine

        ' The resolution controls are set from the file before the grid loops run, so they show
        ' the new size even if a later read fails.
        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY

        ' Each input point takes three lines (x, y, z); with NX = 3 and NY = 2 the loops read 4 ×
        ' 3 points, which is 12 points and 36 lines, column by column.
        For ix = 0 To TorlaBex.NX
            For iy = 0 To TorlaBex.NY
                TorlaBex.InP(ix, iy).x = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(ix, iy).y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(ix, iy).z = StringToDouble(loadfile.ReadLine)
            Next
        Next
        ' The output grid stores three offsets per point here, and its NotInUse flags come later
        ' in a separate pass over the same index range.
        For ix = 0 To TorlaBex.ResolutionX
            For iy = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(ix, iy).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(ix, iy).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(ix, iy).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next
        ' Marks the state as modified straight after the grids are loaded, and it is set again
        ' near the end.
        TorlaBex.changesmade = True


        ' From here on, any bad line (a failed conversion, a missing file, a rejected value) jumps
        ' to the single Catch, and all later fields keep their values from before the load.
        Try
            TorlaBex.ScreenID = loadfile.ReadLine
            TorlaBex.ShowScreenID = loadfile.ReadLine
            TorlaBex.ShowIP = loadfile.ReadLine
            TorlaBex.Precision = StringToDouble(loadfile.ReadLine)
            TorlaBex.TextureFile = loadfile.ReadLine
            TorlaBex.INVX = loadfile.ReadLine
            TorlaBex.INVY = loadfile.ReadLine
            TorlaBex.SWAPXY = loadfile.ReadLine
            TorlaBex.DrawBackGround = loadfile.ReadLine
            TorlaBex.BGTextureFile = loadfile.ReadLine
            ' A missing or unreadable background image is ignored here, so the show/hide step
            ' below still runs with the flag from the file.
            Try
                TorlaBex.bitBackGround = New System.Drawing.Bitmap(TorlaBex.BGTextureFile)
                TorlaBex.UpdateBGTextureFile()
                TorlaBex.Invalidate()
            Catch ex As Exception

            End Try
            toolbox.cbxBG.Checked = TorlaBex.DrawBackGround
            If TorlaBex.DrawBackGround Then
                TorlaBex.ShowBG()
            Else
                TorlaBex.HideBG()
            End If
            TorlaBex.Zfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.Aspectfactor = StringToDouble(loadfile.ReadLine)
            TorlaBex.XOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.YOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.ZOffset = StringToDouble(loadfile.ReadLine)
            TorlaBex.StrechedMode = loadfile.ReadLine()
            TorlaBex.StrechedOrientation = loadfile.ReadLine()
            ' A second full pass over the output grid, one Boolean line per point, in the same
            ' column-major order as the offsets above.
            For i = 0 To TorlaBex.ResolutionX
                For ii = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(i, ii).NotInUse = loadfile.ReadLine
                Next
            Next
            ' Both the renderer and the mesh collection are emptied before any record is read, so
            ' a failure part-way through leaves only the meshes read so far.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            Dim StoredMeshVersion = loadfile.ReadLine
            TorlaBex.MeshIndex = loadfile.ReadLine
            ' A count of zero makes the loop below run no times, and the file moves straight on to
            ' the current mesh name.
            Dim numberOfMeshes As Integer = loadfile.ReadLine
            For c = 1 To numberOfMeshes
                Dim mi = New MeshItem()

                mi.Name = loadfile.ReadLine
                ' Every record gets the same type here, including records that go on to read 3D
                ' geometry.
                mi.Type = TorlaBex.Meshtypes.FFDMesh
                mi.NX = loadfile.ReadLine
                mi.NY = loadfile.ReadLine
                mi.ResolutionX = loadfile.ReadLine
                mi.ResolutionY = loadfile.ReadLine
                mi.XOffset = StringToDouble(loadfile.ReadLine)
                mi.YOffset = StringToDouble(loadfile.ReadLine)
                mi.ZOffset = StringToDouble(loadfile.ReadLine)
                mi.Zfactor = StringToDouble(loadfile.ReadLine)
                mi.Aspectfactor = StringToDouble(loadfile.ReadLine)
                ' The name decides which data follow: names containing "Mesh" carry a warp grid,
                ' names containing "3d" carry geometry, a name with both reads both sections in
                ' that order, and a name with neither has only the eleven header lines. The match
                ' is case-sensitive.
                If mi.Name.Contains("Mesh") Then
                    For i = 0 To mi.NX
                        For ii = 0 To mi.NY
                            mi.InP(i, ii).x = StringToDouble(loadfile.ReadLine)
                            mi.InP(i, ii).y = StringToDouble(loadfile.ReadLine)
                            mi.InP(i, ii).z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' Each output point in a mesh record is eight lines; a record with ResolutionX
                    ' = 1 and ResolutionY = 1 has 2 × 2 points and so 32 lines here.
                    For i = 0 To mi.ResolutionX
                        For ii = 0 To mi.ResolutionY
                            mi.OutP(i, ii).NotInUse = loadfile.ReadLine    'NotInUse
                            mi.OutP(i, ii).xoffset = StringToDouble(loadfile.ReadLine)    'xoffset
                            mi.OutP(i, ii).yoffset = StringToDouble(loadfile.ReadLine)    'yoffset
                            mi.OutP(i, ii).zoffset = StringToDouble(loadfile.ReadLine)    'zoffset
                            mi.OutP(i, ii).u = StringToDouble(loadfile.ReadLine)
                            mi.OutP(i, ii).v = StringToDouble(loadfile.ReadLine)
                            mi.OutP(i, ii).uoffset = StringToDouble(loadfile.ReadLine)    'uoffset
                            mi.OutP(i, ii).voffset = StringToDouble(loadfile.ReadLine)  'voffset
                        Next
                    Next
                    ' The mesh is keyed by its name and then set up through the same name, so this
                    ' call depends on the Add just before it.
                    TorlaBex.MeshCol.Add(mi, mi.Name)
                    TorlaBex.InitWithCurrentWarpItem(mi.Name)
                End If
                '3ds stuff
                Dim MS3DModel As New MeshGeometry3D
                Dim MS3DModelVisual3D As New ModelVisual3D
                If mi.Name.Contains("3d") Then
                    MS3DModel.Positions.Clear()
                    MS3DModel.TriangleIndices.Clear()
                    MS3DModel.Normals.Clear()
                    MS3DModel.TextureCoordinates.Clear()

                    ' The For bound is evaluated once, so the count line is read once before the
                    ' entries; a count of 0 gives a range of 0 to -1 and reads no entries.
                    For v = 0 To CInt(loadfile.ReadLine) - 1

                        Dim x As Double = StringToDouble(loadfile.ReadLine)
                        Dim y As Double = StringToDouble(loadfile.ReadLine)
                        Dim z As Double = StringToDouble(loadfile.ReadLine)

                        MS3DModel.Positions.Add(New Point3D(x, y, z))



                    Next
                    ' Triangle indices are one integer line each and point into the Positions list
                    ' read just above.
                    For i = 0 To CInt(loadfile.ReadLine) - 1
                        Dim v1 As Integer = loadfile.ReadLine
                        MS3DModel.TriangleIndices.Add(v1)
                    Next
                    For v = 0 To CInt(loadfile.ReadLine) - 1
                        Dim x As Double = StringToDouble(loadfile.ReadLine)
                        Dim y As Double = StringToDouble(loadfile.ReadLine)
                        Dim z As Double = StringToDouble(loadfile.ReadLine)

                        MS3DModel.Normals.Add(New Point3D(x, y, z))


                    Next
                    ' Texture coordinates are two lines each (u, v), unlike the three-line
                    ' positions and normals.
                    For v = 0 To CInt(loadfile.ReadLine) - 1
                        Dim x As Double = StringToDouble(loadfile.ReadLine)
                        Dim y As Double = StringToDouble(loadfile.ReadLine)


                        MS3DModel.TextureCoordinates.Add(New System.Windows.Point(x, y))


                    Next
                    ' The new model uses the shared material on the view object, so it is drawn
                    ' with the same material as the other meshes.
                    MS3DModelVisual3D.Content = New GeometryModel3D(MS3DModel, TorlaBex.mat)
                    TorlaBex.AddMeshListItem3DS(mi.Name, MS3DModelVisual3D, MS3DModel, Nothing)

                End If
                '3ds end
            Next 'number of selected meshes

            ' The current mesh name is read after all records so that the update and switch below
            ' can find it among the loaded meshes.
            TorlaBex.CurrentMeshName = loadfile.ReadLine
            Dim loadedMeshitem = loadfile.ReadLine

            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
            TorlaBex.MarkerCol.Clear()
            Dim StoredMarkervalue = loadfile.ReadLine

            TorlaBex.MarkerIndex = loadfile.ReadLine
            Dim numberOfMarker As Integer = loadfile.ReadLine
            ' Each marker takes eleven lines: name, three coordinates, radius, three colour
            ' channels and two screen coordinates.
            For e As Integer = 1 To numberOfMarker
                Dim markerName = loadfile.ReadLine
                Dim x3D = StringToDouble(loadfile.ReadLine)
                Dim y3D = StringToDouble(loadfile.ReadLine)
                Dim Z3D = StringToDouble(loadfile.ReadLine)
                Dim m As New MarkerItem(markerName, New Point3D(x3D, y3D, Z3D), 0, 0)
                m.Center = New Point3D(x3D, y3D, Z3D)
                m.Radius = StringToDouble(loadfile.ReadLine)
                Dim markerR, markerG, markerB As Integer
                markerR = loadfile.ReadLine
                markerG = loadfile.ReadLine
                markerB = loadfile.ReadLine
                ' System.Drawing.Color.FromArgb with three values gives an opaque colour and
                ' throws for any channel outside 0–255, which ends the load at the Catch.
                m.Colour = System.Drawing.Color.FromArgb(markerR, markerG, markerB)
                Dim xp = StringToDouble(loadfile.ReadLine)
                Dim yp = StringToDouble(loadfile.ReadLine)
                m.ScreenPoint = New Windows.Point(xp, yp)

                TorlaBex.MarkerCol.Add(m, markerName)
            Next 'number of selected Markers

            ' The marker list is refreshed only after the collection has been rebuilt, so it shows
            ' the markers just loaded.
            toolbox.cbxShow3DMarker.Checked = loadfile.ReadLine
            Dim StoredShowMarkervalue = loadfile.ReadLine
            toolbox.UpdateMarkerList()


            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = loadfile.ReadLine
            ' Kept in a local so it can be applied after the stream is closed; if reading stops
            ' before this line it stays False.
            ArtnetOn = loadfile.ReadLine()

            ArtnetInput.InputSubnet = loadfile.ReadLine()
            ArtnetInput.InputUniverse = loadfile.ReadLine()
            ArtnetInput.InputStartAddress = loadfile.ReadLine()

            ' Stored in module-level fields and copied into the toolbox controls only after the
            ' Try.
            SolvoToSiteID = loadfile.ReadLine()
            SolvoToDeviceID = loadfile.ReadLine()
            SolvoToEnabled = loadfile.ReadLine()
            SolvoToInterval = loadfile.ReadLine()
            Dim StoredCameraBookmarks = loadfile.ReadLine
            ' Camera position, look-at point and FOV go into fields here and are pushed to the
            ' toolbox after the file is closed, while roll, aspect, lens shift and clip planes go
            ' straight to the controls below.
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)

            Dim tempCamRoll = StringToDouble(loadfile.ReadLine)
            toolbox.numCamRoll.Value = tempCamRoll
            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)

            Dim CamColorSettings = loadfile.ReadLine
            ' One RGB triple colours the grid button, the mesh and the selection wireframe, so all
            ' three always match after a load.
            Dim rr As Integer = loadfile.ReadLine
            Dim gg As Integer = loadfile.ReadLine
            Dim bb As Integer = loadfile.ReadLine
            toolbox.btnGridCol.BackColor = System.Drawing.Color.FromArgb(rr, gg, bb)

            TorlaBex.SetMeshColor(System.Drawing.Color.FromArgb(rr, gg, bb))
            TorlaBex.SWireSetColor(System.Drawing.Color.FromArgb(rr, gg, bb))
            Dim BGr As Integer = loadfile.ReadLine
            Dim BGg As Integer = loadfile.ReadLine
            Dim BGb As Integer = loadfile.ReadLine
            toolbox.btnBGCol.BackColor = System.Drawing.Color.FromArgb(BGr, BGg, BGb)

            ' The same background colour sets the form, the toolbox and, only when no background
            ' image is drawn, the 3D view.
            TorlaBex.BackColor = System.Drawing.Color.FromArgb(BGr, BGg, BGb)
            toolbox.transcol = System.Drawing.Color.FromArgb(BGr, BGg, BGb)
            If TorlaBex.DrawBackGround = False Then TorlaBex.SetWPFBGColor(System.Drawing.Color.FromArgb(BGr, BGg, BGb))


            ' Each camera bookmark is eighteen lines in this order; the collection is cleared
            ' first, so a failure keeps only the bookmarks read so far.
            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = loadfile.ReadLine
            Dim numberOfCams As Integer = loadfile.ReadLine
            For d = 1 To numberOfCams
                Dim aCamItem = New CamItem()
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
                aCamItem.PBCamSite = loadfile.ReadLine
                aCamItem.PBCamDevice = loadfile.ReadLine
                aCamItem.PBLightSite = loadfile.ReadLine
                aCamItem.PBLightDevice = loadfile.ReadLine

                TorlaBex.CamCol.Add(aCamItem, aCamItem.Name)
            Next 'number of selected Cams
            TorlaBex.CurrentCamName = loadfile.ReadLine
            ' Like the mesh, the current camera is resolved by name among the bookmarks just
            ' loaded.
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)
            ' The checkbox is set from the line's text through implicit conversion, so
            ' "True"/"False" or a number is expected, and anything else throws.
            toolbox.cbxFlipH.Checked = loadfile.ReadLine
            ' The horizontal flag mirrors the video by a scale of -1 or 1 on X.
            If toolbox.cbxFlipH.Checked Then
                TorlaBex.VideoScaleTransform.ScaleX = -1
            Else
                TorlaBex.VideoScaleTransform.ScaleX = 1
            End If
            ' For Y the mapping runs the other way: checked gives a scale of 1 and unchecked gives
            ' -1.
            toolbox.cbxFlipV.Checked = loadfile.ReadLine
            If toolbox.cbxFlipV.Checked Then
                TorlaBex.VideoScaleTransform.ScaleY = 1
            Else
                TorlaBex.VideoScaleTransform.ScaleY = -1
            End If
            toolbox.numOpacity.Value = loadfile.ReadLine

            toolbox.cbxSoftSelection.Checked = loadfile.ReadLine
            ' The view's flag is copied from the checkbox rather than from the line, so both hold
            ' the same value.
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            ' The range goes through StringToDouble and then CDec because the control takes a
            ' Decimal value.
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            Dim softsel_rr As Integer = loadfile.ReadLine
            Dim softsel_gg As Integer = loadfile.ReadLine
            Dim softsel_bb As Integer = loadfile.ReadLine
            toolbox.btnSoftSelCol.BackColor = System.Drawing.Color.FromArgb(softsel_rr, softsel_gg, softsel_bb)
            TorlaBex.SetVertexSoftSelectedColor(System.Drawing.Color.FromArgb(softsel_rr, softsel_gg, softsel_bb))

            TorlaBex.SSoftWireSetColor(System.Drawing.Color.FromArgb(softsel_rr, softsel_gg, softsel_bb))

            ' The crosshair is shown or hidden straight away from the checkbox; its size and
            ' colour follow on the next four lines.
            toolbox.cbxCrossHairShow.Checked = loadfile.ReadLine
            If toolbox.cbxCrossHairShow.Checked Then
                TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Visible
            Else
                TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Hidden
            End If
            toolbox.numCrossHairSize.Value = loadfile.ReadLine
            Dim cross_rr As Integer = loadfile.ReadLine
            Dim cross_gg As Integer = loadfile.ReadLine
            Dim cross_bb As Integer = loadfile.ReadLine
            toolbox.btnCrossHairColor.BackColor = System.Drawing.Color.FromArgb(cross_rr, cross_gg, cross_bb)
            TorlaBex.wpfCrossHair.SetColor(System.Drawing.Color.FromArgb(cross_rr, cross_gg, cross_bb))

            toolbox.cbxBackFaceSelection.Checked = loadfile.ReadLine
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked

            Dim Amb_rr As Integer = loadfile.ReadLine
            Dim Amb_gg As Integer = loadfile.ReadLine
            Dim Amb_bb As Integer = loadfile.ReadLine
            toolbox.btnLightCol.BackColor = System.Drawing.Color.FromArgb(Amb_rr, Amb_gg, Amb_bb)
            ' CByte throws an overflow exception for values above 255, which ends the load at the
            ' Catch.
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, CByte(Amb_rr), CByte(Amb_gg), CByte(Amb_bb))

            ' Each of the following toggles reads one line into its checkbox and then either
            ' copies it to a view flag or calls the toolbox update that applies it.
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

            Dim vsel_rr As Integer = loadfile.ReadLine
            Dim vsel_gg As Integer = loadfile.ReadLine
            Dim vsel_bb As Integer = loadfile.ReadLine
            toolbox.btnVertexSel.BackColor = System.Drawing.Color.FromArgb(vsel_rr, vsel_gg, vsel_bb)
            TorlaBex.SetVertexSelectedColor(System.Drawing.Color.FromArgb(vsel_rr, vsel_gg, vsel_bb))
            TorlaBex.SVertexSetColor(System.Drawing.Color.FromArgb(vsel_rr, vsel_gg, vsel_bb))

            ' Three radio lines are read in a row, and only then does SwitchCamInputMode run, so
            ' it sees all three new states.
            toolbox.RBCoarseMode.Checked = loadfile.ReadLine
            toolbox.RBFineMode.Checked = loadfile.ReadLine
            toolbox.RBFinestMode.Checked = loadfile.ReadLine
            toolbox.SwitchCamInputMode()

            toolbox.cbxMarkerSnap.Checked = loadfile.ReadLine
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked

            toolbox.cbxFOVReCall.Checked = loadfile.ReadLine
            toolbox.cbxLiveReCal.Checked = loadfile.ReadLine
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked
            ' This checkbox was already set from an earlier line; this later line and the update
            ' call after it decide the final state.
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
            toolbox.AdvancedModeToolStripMenuItem.Checked = loadfile.ReadLine
            TorlaBex.advMode = toolbox.AdvancedModeToolStripMenuItem.Checked
            toolbox.UpdateAdvancedMode()
            ' The last values are the undo-mask flag, iteration count, tolerance and
            ' calibration-mode code; the code is turned into combo text after the file is closed.
            TorlaBex.MaskEnableUndoStack = loadfile.ReadLine
            TorlaBex.PositIterations = loadfile.ReadLine
            TorlaBex.PositEPS = StringToDouble(loadfile.ReadLine)

            TorlaBex.CalibrationMode = loadfile.ReadLine

        Catch ex As Exception
            ' One message covers every failure in the Try; the load then carries on with whatever
            ' was read.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try
        ' Closing after the Try means a load that failed part-way still releases the file before
        ' the controls are updated.
        loadfile.Close()

        ' This mirroring runs whether or not the Try finished, so controls show the loaded values
        ' or the values from before the load for fields never reached.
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
        ' The Z control shows the offset with its sign flipped: a stored ZOffset of 2.5 appears as
        ' -2.5.
        toolbox.numZ.Value = -1 * TorlaBex.ZOffset
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName
        toolbox.numArtSubnet.Value = ArtnetInput.InputSubnet
        toolbox.numArtUniverse.Value = ArtnetInput.InputUniverse
        toolbox.numArtStart.Value = ArtnetInput.InputStartAddress
        ' Art-Net is switched using the value from the file before its checkbox is set.
        toolbox.SwitchArtnet(ArtnetOn)
        toolbox.cbxEnableArtnet.Checked = ArtnetOn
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
        ' An unrecognised code leaves the combo text as it was.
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

        ' The default texture is applied first and then the file named in TextureFile, in that
        ' order.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()

        ' The layout is applied only in stretched mode; an orientation string that matches none of
        ' the cases changes nothing.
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

        toolbox.RefreshMeshList() 'update the listbox with the file names
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()
        TorlaBex.Focus()
        ' Marks the freshly loaded state as not needing a save on exit, while changesmade stays
        ' True.
        TorlaBex.exitwithsave = False

        Dim bgmaskname = lfile
        ' The last three characters of the path are cut and "png" is appended, so "rig.cfg"
        ' becomes "rig.png"; this requires a path of at least three characters, because it runs
        ' outside the Try.
        bgmaskname = bgmaskname.Substring(0, bgmaskname.Length - 3)
        Try
            Dim bgmask As System.Drawing.Bitmap = New System.Drawing.Bitmap(bgmaskname & "png")
            ' The mask is drawn onto a new bitmap the size of the mask canvas, so an image of any
            ' size is stretched to fit.
            Dim bgmaskbmp As New System.Drawing.Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            Dim g As System.Drawing.Graphics
            g = System.Drawing.Graphics.FromImage(bgmaskbmp)
            ' A white fill first means any part the image leaves transparent comes out white.
            g.Clear(System.Drawing.Color.White)
            g.DrawImage(bgmask, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
            g.Dispose()
            bgmask.Dispose()
            ' If no PNG exists beside the settings file, the Catch below skips this step and the
            ' current mask stays unchanged.
            MaskCanvas.ApplyMaskToBG(bgmaskbmp)
        Catch ex As Exception

        End Try

    End Sub


End Module
