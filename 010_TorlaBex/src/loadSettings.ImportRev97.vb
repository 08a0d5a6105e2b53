' Restores a whole workspace from a line-oriented settings file, where each value sits on its own
' line and is read strictly in order, so the reader and the writer must agree line for line. The
' primary warp grid is read first. A single error handler then covers display options, meshes with
' optional 3D geometry, markers, network and camera settings and toolbox toggles, many of which
' are applied to the TorlaBex view and toolbox controls as they are read. After the stream closes,
' TorlaBex fields are copied back into the toolbox, the texture and stretched layout are
' reapplied, and a mask image stored beside the file is loaded if present.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Math
Imports TorlaBex.General
Imports System.Windows
Imports System.Windows.Media.Media3D

Partial Module loadSettings

    ''' <summary>
    ''' Reads loadfile from its current position to the end of this layout and closes it; lfile is
    ''' used only to locate the mask image. Markers, meshes and cameras are cleared before their
    ''' sections are read, so loaded items replace the existing ones rather than merging with them.
    ''' </summary>
    Private Sub importRev97(ByRef loadfile As StreamReader, ByVal lfile As String)
        Dim EnableArtnet As Boolean
        Dim tmpDbl As Double
        Dim CamRoll As Double
        ' Reused for every RGB triple below (grid, background, soft selection, crosshair, light,
        ' vertex selection); each triple is three consecutive integer lines.
        Dim tmpR As Integer
        Dim tmpG As Integer
        Dim tmpB As Integer

        ' Runs before any read, so it happens even when the file later proves unreadable.
        toolbox.DeleteAllMarkers()

        ' The first line is a sentinel parsed with the current culture: a result of 123 sets
        ' ReplaceCommaWithDot, 1.23 clears it, and any other value leaves the flag as it was. It
        ' must be read before the first StringToDouble call.
        tmpDbl = CDbl(loadfile.ReadLine)
        If tmpDbl = 123 Then ReplaceCommaWithDot = True
        If tmpDbl = 1.23 Then ReplaceCommaWithDot = False

        ' NX and NY are the highest grid indices, not counts; the loops below run from 0 to them
        ' inclusive.
        TorlaBex.NX = CInt(loadfile.ReadLine)
        TorlaBex.NY = CInt(loadfile.ReadLine)

        TorlaBex.ResolutionX = CInt(loadfile.ReadLine)
        TorlaBex.ResolutionY = CInt(loadfile.ReadLine)

        toolbox.numResX.Value = TorlaBex.ResolutionX
        toolbox.numResY.Value = TorlaBex.ResolutionY


        ' Reads (NX+1)*(NY+1) points of three lines each, with x in the outer loop. For NX=3 and
        ' NY=2 that is 12 points and 36 lines. InP is not resized here, so it must already cover
        ' these indices. These reads sit outside the Try, so a bad number leaves the method before
        ' the stream is closed.
        For x As Integer = 0 To TorlaBex.NX
            For y As Integer = 0 To TorlaBex.NY
                TorlaBex.InP(x, y).X = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(x, y).Y = StringToDouble(loadfile.ReadLine)
                TorlaBex.InP(x, y).Z = StringToDouble(loadfile.ReadLine)
            Next
        Next

        ' Uses the same pattern for output offsets, (ResolutionX+1)*(ResolutionY+1) triples. The
        ' NotInUse flags for these points come later in the file.
        For x As Integer = 0 To TorlaBex.ResolutionX
            For y As Integer = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(x, y).xoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(x, y).yoffset = StringToDouble(loadfile.ReadLine)
                TorlaBex.OutP(x, y).zoffset = StringToDouble(loadfile.ReadLine)
            Next
        Next

        TorlaBex.changesmade = True
        ' Everything from here to the end of the block is read under one Try. The first exception
        ' skips all remaining reads and is shown. Values already applied are kept, and loading
        ' continues with the stream close and the toolbox sync below.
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
            ' A missing or unreadable background image is ignored. The checkbox and the show/hide
            ' call below still follow DrawBackGround.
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
            TorlaBex.StrechedMode = CBool(loadfile.ReadLine)
            ' Kept as text. It is matched against fixed names only after the stream closes, and
            ' only when StrechedMode is True.
            TorlaBex.StrechedOrientation = loadfile.ReadLine

            For x As Integer = 0 To TorlaBex.ResolutionX
                For y As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(x, y).NotInUse = CBool(loadfile.ReadLine)
                Next
            Next

            ' The renderer and MeshCol are emptied first, so an error partway through leaves only
            ' the meshes read up to that point.
            TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
            TorlaBex.MeshCol.Clear()
            TorlaBex.MeshIndex = CInt(loadfile.ReadLine)

            ' The count line is read once, when the loop bounds are evaluated; a count of 0 reads
            ' no blocks. Each block is a name plus ten header lines. The rest of its layout
            ' depends on substrings of that name.
            For n As Integer = 1 To CInt(loadfile.ReadLine) ' create mesh collection

                Dim aMeshItem As New MeshItem
                aMeshItem.Name = loadfile.ReadLine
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

                ' Contains is case-sensitive. Only names containing "Mesh" carry the grid section,
                ' which is 3 lines per InP point and 8 lines per OutP point. A name containing
                ' neither "Mesh" nor "3d" consumes only its header.
                If aMeshItem.Name.Contains("Mesh") Then
                    For x As Integer = 0 To aMeshItem.NX
                        For y As Integer = 0 To aMeshItem.NY
                            ' These values are parsed with StringToDouble, so they follow the
                            ' separator flag set from the first line.
                            aMeshItem.InP(x, y).X = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(x, y).Y = StringToDouble(loadfile.ReadLine)
                            aMeshItem.InP(x, y).Z = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    For x As Integer = 0 To aMeshItem.ResolutionX
                        For y As Integer = 0 To aMeshItem.ResolutionY
                            aMeshItem.OutP(x, y).NotInUse = CBool(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).xoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).yoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).zoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).u = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).v = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).uoffset = StringToDouble(loadfile.ReadLine)
                            aMeshItem.OutP(x, y).voffset = StringToDouble(loadfile.ReadLine)
                        Next
                    Next
                    ' MeshCol is keyed by name. A repeated name makes Collection.Add throw, which
                    ' ends the whole remaining section.
                    TorlaBex.MeshCol.Add(aMeshItem, aMeshItem.Name)
                    TorlaBex.InitWithCurrentWarpItem(aMeshItem.Name)
                End If

                Dim myMeshGeometry3D As New MeshGeometry3D
                Dim myModelVisual3D As New ModelVisual3D

                ' This test is independent of the grid test, so a name containing both substrings
                ' reads the grid section first and then this geometry. The geometry is handed to
                ' the renderer through AddMeshListItem3DS, not to MeshCol.
                If aMeshItem.Name.Contains("3d") Then ' both mesh and 3D Mesh Item share the same NAme 
                    myMeshGeometry3D.Positions.Clear()
                    myMeshGeometry3D.TriangleIndices.Clear()
                    myMeshGeometry3D.Normals.Clear()
                    myMeshGeometry3D.TextureCoordinates.Clear()
                    Dim aPosition As Integer
                    Dim aIndex As Integer
                    Dim x, y, z As Double
                    Dim aPoint3D As Point3D

                    ' Four count-prefixed lists follow: positions (3 lines each), triangle indices
                    ' (1), normals (3) and texture coordinates (2). For counts 4, 6, 4 and 4, that
                    ' is 4 count lines plus 12+6+12+8 data lines, 42 lines in all.
                    For aPosition = 0 To CInt(loadfile.ReadLine) - 1
                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        z = StringToDouble(loadfile.ReadLine)
                        aPoint3D = New Point3D(x, y, z)
                        myMeshGeometry3D.Positions.Add(aPoint3D)
                    Next
                    For aPosition = 0 To CInt(loadfile.ReadLine) - 1
                        aIndex = CInt(loadfile.ReadLine)
                        myMeshGeometry3D.TriangleIndices.Add(aIndex)
                    Next
                    For aPosition = 0 To CInt(loadfile.ReadLine) - 1
                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        z = StringToDouble(loadfile.ReadLine)
                        myMeshGeometry3D.Normals.Add(New Point3D(x, y, z))
                    Next
                    For aPosition = 0 To CInt(loadfile.ReadLine) - 1
                        x = StringToDouble(loadfile.ReadLine)
                        y = StringToDouble(loadfile.ReadLine)
                        myMeshGeometry3D.TextureCoordinates.Add(New System.Windows.Point(x, y))
                    Next

                    ' Every loaded 3D mesh shares the material TorlaBex.mat.
                    myModelVisual3D.Content = New GeometryModel3D(myMeshGeometry3D, TorlaBex.mat)

                    TorlaBex.AddMeshListItem3DS(aMeshItem.Name, myModelVisual3D, myMeshGeometry3D, Nothing)
                End If


            Next n

            ' The selection is applied only after every mesh exists, so the update and switch
            ' calls can find it by name.
            TorlaBex.CurrentMeshName = loadfile.ReadLine

            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.MarkerCol.Clear()
            TorlaBex.MarkerIndex = CInt(loadfile.ReadLine)
            ' Each marker block is ten lines: name, X, Y, Z, radius, red, green, blue, screen X
            ' and screen Y. Markers are keyed by name, so a duplicate name throws just as a
            ' duplicate mesh name does.
            For n As Integer = 1 To CInt(loadfile.ReadLine)
                Dim markerName As String
                Dim X As Double
                Dim Y As Double
                Dim Z As Double
                Dim r As Integer
                Dim g As Integer
                Dim b As Integer
                markerName = loadfile.ReadLine
                X = StringToDouble(loadfile.ReadLine)
                Y = StringToDouble(loadfile.ReadLine)
                Z = StringToDouble(loadfile.ReadLine)
                Dim aMarkerItem As New MarkerItem(markerName, New Point3D(X, Y, Z), 0, 0)
                aMarkerItem.Center = New Point3D(X, Y, Z)
                aMarkerItem.Radius = StringToDouble(loadfile.ReadLine)
                r = CInt(loadfile.ReadLine)
                g = CInt(loadfile.ReadLine)
                b = CInt(loadfile.ReadLine)
                ' Color.FromArgb throws for any component outside 0–255, which also ends the
                ' section.
                aMarkerItem.Colour = System.Drawing.Color.FromArgb(r, g, b)
                Dim myScreenX As Double = StringToDouble(loadfile.ReadLine)
                Dim myScreenY As Double = StringToDouble(loadfile.ReadLine)
                aMarkerItem.ScreenPoint = New System.Windows.Point(myScreenX, myScreenY)
                TorlaBex.MarkerCol.Add(aMarkerItem, markerName)
            Next

            ' This is the first of two lines for this checkbox. The later line is the value that
            ' stays, and only that one is followed by UpdateShow3DMarker.
            toolbox.cbxShow3DMarker.Checked = CBool(loadfile.ReadLine)
            toolbox.UpdateMarkerList()

            TorlaBex.PBIP = loadfile.ReadLine
            TorlaBex.PBDomain = CInt(loadfile.ReadLine)
            ' EnableArtnet holds the Art-Net switch and is applied only after the file is closed. If
            ' the block aborts before this line, it stays False and Art-Net is switched off.
            EnableArtnet = CBool(loadfile.ReadLine)


            ArtnetInput.InputSubnet = CInt(loadfile.ReadLine)
            ArtnetInput.InputUniverse = CInt(loadfile.ReadLine)
            ArtnetInput.InputStartAddress = CInt(loadfile.ReadLine)

            SolvoToSiteID = CInt(loadfile.ReadLine)
            SolvoToDeviceID = CInt(loadfile.ReadLine)
            SolvoToEnabled = CBool(loadfile.ReadLine)
            SolvoToInterval = CInt(loadfile.ReadLine)


            ' Position, target and FOV go to TorlaBex fields and reach the toolbox after the
            ' stream closes. Roll, aspect, lens shift and clip planes go straight to controls.
            TorlaBex.CamX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamLookX = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookY = StringToDouble(loadfile.ReadLine)
            TorlaBex.CamLookZ = StringToDouble(loadfile.ReadLine)

            TorlaBex.CamFov = StringToDouble(loadfile.ReadLine)
            ' The value read into CamRoll is the camera roll.
            CamRoll = StringToDouble(loadfile.ReadLine)
            toolbox.numCamRoll.Value = CamRoll
            toolbox.numCamAspect.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensX.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numLensY.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamNear.Value = StringToDouble(loadfile.ReadLine)
            toolbox.numCamFar.Value = StringToDouble(loadfile.ReadLine)

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            ' The grid colour is applied to three targets: the swatch, the mesh and the wire
            ' overlay.
            toolbox.btnGridCol.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.SetMeshColor(Color.FromArgb(tmpR, tmpG, tmpB))
            TorlaBex.SWireSetColor(Color.FromArgb(tmpR, tmpG, tmpB))

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            toolbox.btnBGCol.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            toolbox.transcol = Color.FromArgb(tmpR, tmpG, tmpB)
            ' The plain WPF background colour is set only when no background image is drawn, so it
            ' does not cover an image background.
            If TorlaBex.DrawBackGround = False Then
                TorlaBex.SetWPFBGColor(Color.FromArgb(tmpR, tmpG, tmpB))
            End If

            TorlaBex.CamCol.Clear()
            TorlaBex.CamIndex = CInt(loadfile.ReadLine)
            ' Each camera block is sixteen lines with the name first, and CamCol is keyed by that
            ' name. The selected camera name follows the list and is applied once all cameras
            ' exist.
            For n As Integer = 1 To CInt(loadfile.ReadLine)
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
                TorlaBex.CamCol.Add(aCamItem, aCamItem.Name)
            Next
            TorlaBex.CurrentCamName = loadfile.ReadLine
            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)
            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)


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

            ' Opacity, crosshair size and the camera-link numbers use CDec on the raw text, so
            ' they are parsed with the current culture instead of through StringToDouble.
            toolbox.numOpacity.Value = CDec(loadfile.ReadLine)

            toolbox.cbxSoftSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.UseSoftSelection = toolbox.cbxSoftSelection.Checked
            toolbox.numSoftSelectionRange.Value = CDec(StringToDouble(loadfile.ReadLine))

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            toolbox.btnSoftSelCol.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.SetVertexSoftSelectedColor(Color.FromArgb(tmpR, tmpG, tmpB))
            TorlaBex.SSoftWireSetColor(Color.FromArgb(tmpR, tmpG, tmpB))

            toolbox.cbxCrossHairShow.Checked = CBool(loadfile.ReadLine)
            If toolbox.cbxCrossHairShow.Checked = True Then
                TorlaBex.wpfCrossHair.Visibilty = Visibility.Visible
            Else
                TorlaBex.wpfCrossHair.Visibilty = Visibility.Hidden
            End If

            toolbox.numCrossHairSize.Value = CDec(loadfile.ReadLine)

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            toolbox.btnCrossHairColor.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.wpfCrossHair.SetColor(Color.FromArgb(tmpR, tmpG, tmpB))

            toolbox.cbxBackFaceSelection.Checked = CBool(loadfile.ReadLine)
            TorlaBex.BackfaceSelection = toolbox.cbxBackFaceSelection.Checked

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            toolbox.btnLightCol.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.WpfAmbiLight.Color = System.Windows.Media.Color.FromArgb(0, CByte(tmpR), CByte(tmpG), CByte(tmpB))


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

            tmpR = CInt(loadfile.ReadLine)
            tmpG = CInt(loadfile.ReadLine)
            tmpB = CInt(loadfile.ReadLine)
            toolbox.btnVertexSel.BackColor = Color.FromArgb(tmpR, tmpG, tmpB)
            TorlaBex.SetVertexSelectedColor(Color.FromArgb(tmpR, tmpG, tmpB))
            TorlaBex.SVertexSetColor(Color.FromArgb(tmpR, tmpG, tmpB))

            ' Three consecutive flags, one for each input-mode radio button. SwitchCamInputMode
            ' runs only after all three are set.
            toolbox.RBCoarseMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFineMode.Checked = CBool(loadfile.ReadLine)
            toolbox.RBFinestMode.Checked = CBool(loadfile.ReadLine)
            toolbox.SwitchCamInputMode()


            toolbox.cbxMarkerSnap.Checked = CBool(loadfile.ReadLine)
            TorlaBex.MarkerSnapOnCreation = toolbox.cbxMarkerSnap.Checked

            toolbox.cbxFOVReCall.Checked = CBool(loadfile.ReadLine)
            toolbox.cbxLiveReCal.Checked = CBool(loadfile.ReadLine)
            TorlaBex.liveRecalibration = toolbox.cbxLiveReCal.Checked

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

            TorlaBex.MaskEnableUndoStack = CBool(loadfile.ReadLine)

            TorlaBex.PositIterations = CInt(loadfile.ReadLine)
            TorlaBex.PositEPS = CSng(StringToDouble(loadfile.ReadLine))

        Catch ex As Exception
            ' Shows the message and falls through. Every value assigned before the failing line
            ' stays in effect.
            Sellaza.Tools.Ui.MsgBox.Show("The settings file could not be read completely." & vbCrLf & ex.Message, "File Open Error")
        End Try

        ' Reached whether or not the Try failed, because the Catch does not leave the method.
        loadfile.Close()

        ' Every TorlaBex value is pushed into its control here, including values an aborted read
        ' left unchanged.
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
        ' The Z control shows the negated offset, so a ZOffset of 5 is displayed as -5.
        toolbox.numZ.Value = -1 * TorlaBex.ZOffset
        toolbox.RefreshMeshItemList()
        toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
        toolbox.RefreshCamItemList()
        toolbox.tscmbCamList.Text = TorlaBex.CurrentCamName

        toolbox.numArtSubnet.Value = CInt(ArtnetInput.InputSubnet)
        toolbox.numArtUniverse.Value = CInt(ArtnetInput.InputUniverse)
        toolbox.numArtStart.Value = CInt(ArtnetInput.InputStartAddress)

        ' Art-Net is switched using the file's value, or False if that line was never reached, and
        ' this happens before the checkbox is updated.
        toolbox.SwitchArtnet(EnableArtnet)
        toolbox.cbxEnableArtnet.Checked = EnableArtnet
        toolbox.cbxPBLink.Checked = SolvoToEnabled


        toolbox.numSite.Value = CInt(SolvoToSiteID)
        toolbox.numDevice.Value = SolvoToDeviceID
        toolbox.numInterval.Value = SolvoToInterval

        toolbox.numCamX.Value = TorlaBex.CamX
        toolbox.numCamY.Value = TorlaBex.CamY
        toolbox.numCamZ.Value = TorlaBex.CamZ

        toolbox.numLookX.Value = TorlaBex.CamLookX
        toolbox.numLookY.Value = TorlaBex.CamLookY
        toolbox.numLookZ.Value = TorlaBex.CamLookZ

        toolbox.numCamFOV.Value = TorlaBex.CamFov

        ' Resets to the default texture and then reloads TextureFile, which was read earlier.
        TorlaBex.DefaultTexture()
        TorlaBex.UpdateTextureFile()

        ' Only the listed orientation names trigger a layout call, and the match is
        ' case-sensitive. Any other text leaves the layout as it is. Each call is passed False.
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
        TorlaBex.exitwithsave = False

        Dim mFile As String = lfile
        ' Drops the last three characters and appends "png". A path ending in "show.txt" therefore
        ' becomes "show.png", so the mask must sit beside the settings file.
        mFile = mFile.Substring(0, mFile.Length - 3)

        Try

            ' The image is stretched onto a white bitmap the size of ICMask. Using disposes the
            ' source image, while MaskBit is passed on to ApplyMaskToBG. Any failure, such as a
            ' missing file, is ignored silently.
            Using mBit As New Bitmap(mFile & "png")
                Dim MaskBit As New Bitmap(CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                Using g As Graphics = Graphics.FromImage(MaskBit)
                    g.Clear(Color.White)
                    g.DrawImage(mBit, 0, 0, CInt(MaskCanvas.ICMask.Width), CInt(MaskCanvas.ICMask.Height))
                End Using
                MaskCanvas.ApplyMaskToBG(MaskBit)
            End Using

        Catch ex As Exception
        End Try
    End Sub


End Module
