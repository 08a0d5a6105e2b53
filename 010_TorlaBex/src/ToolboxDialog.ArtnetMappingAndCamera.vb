' Event handlers for the toolbox form that copy control values into the Art-Net input, the
' TorlaBex view's camera, light, background, mapping and soft-selection state, and the saved
' application settings. Most handlers read one control, write the matching TorlaBex field, and
' then call UpdateCam or Invalidate so the view picks up the change; handlers that alter the
' project also set changesmade. The camera-position and look-at handlers also recompute the
' directional light so that it points from the camera toward the look-at point. Mapping and import
' actions that cannot be undone first ask for confirmation. UpdateAdvancedMode decides which
' menus, tabs and controls are visible from the isWarp3D and advMode flags.
Imports System
Imports System.Windows
Imports System.Windows.Threading
Imports System.Drawing
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports Sellaza.Tools.Ui

Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form


    Private Sub numMotionPrediction_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMotionPrediction.ValueChanged
        ' The control's Decimal value is stored directly as the prediction factor, with no scaling
        ' or range check beyond the control's own limits.
        NatNetPredictionFactor = numMotionPrediction.Value
    End Sub


    ''' <summary>
    ''' Art-Net subnet, universe and start address each take effect the moment their control
    ''' changes, written straight into the shared ArtnetInput instance.
    ''' </summary>
    Private Sub numArtSubnet_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numArtSubnet.ValueChanged

        'Artnet
        CreateArtnetInput.ArtnetInput.InputSubnet = numArtSubnet.Value

    End Sub

    Private Sub numArtUniverse_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numArtUniverse.ValueChanged

        'Artnet
        CreateArtnetInput.ArtnetInput.InputUniverse = numArtUniverse.Value

    End Sub

    Private Sub numArtStart_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numArtStart.ValueChanged

        'Artnet
        CreateArtnetInput.ArtnetInput.InputStartAddress = numArtStart.Value

    End Sub

    ''' <summary>
    ''' Uses Click rather than CheckedChanged, so setting cbxEnableArtnet.Checked from code does not
    ''' switch Art-Net on or off.
    ''' </summary>
    Private Sub cbxEnableArtnet_Click(sender As System.Object, e As System.EventArgs) Handles cbxEnableArtnet.Click
        'Artnet


        SwitchArtnet(cbxEnableArtnet.Checked)

    End Sub

    ''' <summary>
    ''' Public entry point, so other code can turn Art-Net input on or off without going through the
    ''' checkbox; it simply forwards the flag to EnableArtNet.
    ''' </summary>
    Public Sub SwitchArtnet(state As Boolean)


        CreateArtnetInput.ArtnetInput.EnableArtNet(state)

    End Sub

    Private Sub LoadLastSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LoadLastSettingsToolStripMenuItem.Click

        ' Only records the user's choice in My.Settings; nothing is loaded here.
        My.Settings.LoadLastSetting = LoadLastSettingsToolStripMenuItem.Checked

    End Sub

    Private Sub ConvertxFileToIndexObjectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ConvertxFileToIndexObjectToolStripMenuItem.Click

        mergeDxFiles.convertDxToIndexFile()


    End Sub

    Private Sub ConvertxFileToMorphTargetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ConvertxFileToMorphTargetToolStripMenuItem.Click

        mergeDxFiles.convertDxToMorphTargetFile()

    End Sub

    Private Sub cbxMarkerOverlay_Click(sender As System.Object, e As System.EventArgs) Handles cbxMarkerOverlay.Click

        UpdateMarkerOverlay()

    End Sub
    ''' <summary>
    ''' Public so the overlay can be brought in line with the checkbox from outside this handler;
    ''' checked shows the marker overlay, unchecked hides it.
    ''' </summary>
    Public Sub UpdateMarkerOverlay()


        If cbxMarkerOverlay.Checked Then
            TorlaBex.ShowMarkerOverlay()
        Else
            TorlaBex.HideMarkerOverlay()
        End If

    End Sub

    Private Sub cbxBG_Click(sender As System.Object, e As System.EventArgs) Handles cbxBG.Click


        ' The flag is stored and a repaint requested before the WPF background is shown or hidden.
        TorlaBex.DrawBackGround = cbxBG.Checked


        TorlaBex.Invalidate()

        If cbxBG.Checked Then

            TorlaBex.ShowBG()
        Else
            TorlaBex.HideBG()
            ' When the background image is turned off, the WPF background falls back to the colour
            ' currently shown on btnBGCol.
            TorlaBex.SetWPFBGColor(btnBGCol.BackColor)
        End If


    End Sub
    Private Sub btnLoadBG_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadBG.Click


        ' Reuses the shared TorlaBex.lfile dialog, so every property the import code also sets
        ' (Multiselect, FileName, Filter) is reset here first.
        TorlaBex.lfile.Multiselect = False
        TorlaBex.lfile.FileName = ""
        TorlaBex.lfile.Filter = "All Files(*.*)|*.*"
        If (TorlaBex.lfile.ShowDialog = Windows.Forms.DialogResult.OK) Then
            ' Any failure in this block is shown in a message box, and the steps already run stay
            ' applied. BGTextureFile is set only once the bitmap is read.
            Try


                ' System.Drawing.Bitmap throws if the file is missing or not a readable image,
                ' which sends control straight to the Catch below.
                TorlaBex.bitBackGround = New System.Drawing.Bitmap(TorlaBex.lfile.FileName)

                TorlaBex.BGTextureFile = TorlaBex.lfile.FileName

                TorlaBex.UpdateBGTextureFile()

                TorlaBex.Invalidate()
                ' HideBG followed by ShowBG runs both calls after the new texture file has been
                ' applied.
                TorlaBex.HideBG()
                TorlaBex.ShowBG()
                TorlaBex.changesmade = True
                ' Setting Checked from code does not raise cbxBG_Click, so that handler's
                ' show/hide logic is not run again here.
                cbxBG.Checked = True

            Catch ex As Exception
                MsgBox.Show("Could not open file!", "", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End Try


        End If

    End Sub

#Region "Mapping Menu"

    ''' <summary>
    ''' Each mapping command below asks for confirmation first; Cancel leaves both the mesh and the
    ''' zoom, aspect and offset controls untouched.
    ''' </summary>
    Private Sub ApplyPlanarMappingToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplyPlanarMappingToolStripMenuItem.Click

        If MsgBox.Show("This action can not be undone!", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
            ' Zoom, aspect and X/Y offsets are put back to neutral values (1, 1, 0, 0) before the
            ' new mapping is applied.
            numZoom.Value = 1
            numAspect.Value = 1
            numXOff.Value = 0
            numYOff.Value = 0
            ' The False argument is passed unchanged to planarMap; planarMapToBounds below is
            ' called with the same flag.
            TorlaBex.planarMap(False)
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If

    End Sub

    Private Sub PlanarMapToBoundsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PlanarMapToBoundsToolStripMenuItem.Click

        If MsgBox.Show("This action can not be undone!", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
            numZoom.Value = 1
            numAspect.Value = 1
            numXOff.Value = 0
            numYOff.Value = 0
            TorlaBex.planarMapToBounds(False)
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If

    End Sub

    Private Sub ApplyCylindricalMapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplyCylindricalMapToolStripMenuItem.Click

        If MsgBox.Show("This action can not be undone!", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
            numZoom.Value = 1
            numAspect.Value = 1
            numXOff.Value = 0
            numYOff.Value = 0
            TorlaBex.cylindricalMap()
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If

    End Sub

    Private Sub ApplySphericalMapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplySphericalMapToolStripMenuItem.Click

        If MsgBox.Show("This action can not be undone!", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
            numZoom.Value = 1
            numAspect.Value = 1
            numXOff.Value = 0
            numYOff.Value = 0
            TorlaBex.sphericalMap()
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If

    End Sub
    ''' <summary>
    ''' Unlike the other mapping commands, the 1:1 planar map leaves the zoom, aspect and offset
    ''' controls at their current values.
    ''' </summary>
    Private Sub Apply11MapToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles Apply11MapToolStripMenuItem.Click

        If MsgBox.Show("This action can not be undone!", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then

            TorlaBex.planarMap1to1()
            TorlaBex.Invalidate()
            TorlaBex.changesmade = True
        End If

    End Sub
    Private Sub PlanarMappingModeToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PlanarMappingModeToolStripMenuItem.Click

        ' Follows the menu item's checked state; this marks the project as changed but asks for no
        ' confirmation.
        TorlaBex.PlanarMode = PlanarMappingModeToolStripMenuItem.Checked
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub
#End Region

#Region "File Menu"

#End Region


#Region "Camera Control"
    Private Sub numCamRoll_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamRoll.ValueChanged

        TorlaBex.Cam_Roll = numCamRoll.Value
        ' Roll is the only camera value here that changes neither the light direction nor the
        ' FOV/lens pairing.
        TorlaBex.UpdateCam()
    End Sub

    Private Sub numCamX_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamX.ValueChanged
        ' Each of the six position and look-at handlers stores its own axis, then rebuilds the
        ' whole light direction from all six controls, so the light stays correct whichever
        ' control changed.
        TorlaBex.CamX = numCamX.Value

        'Light 
        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        ' The camera Z control is negated when forming the light origin, but the look-at Z is used
        ' as entered; with camera (0,0,-25) and look (0,0,0) the origin becomes (0,0,25) and the
        ' direction (0,0,-25).
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        ' The direction is the unnormalised difference look minus camera, so its length equals the
        ' camera-to-target distance.
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)


        TorlaBex.UpdateCam()
    End Sub

    Private Sub numCamY_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamY.ValueChanged
        TorlaBex.CamY = numCamY.Value

        'Light 
        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)


        TorlaBex.UpdateCam()
    End Sub

    Private Sub numCamZ_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamZ.ValueChanged
        TorlaBex.CamZ = numCamZ.Value

        'Light

        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)


        TorlaBex.UpdateCam()
    End Sub

    ''' <summary>
    ''' Changes that arrive before toolboxshown is True are ignored, so values loaded into the
    ''' control during setup do not reach TorlaBex.
    ''' </summary>
    Private Sub numCamFOV_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamFOV.ValueChanged

        If toolboxshown = True Then
            TorlaBex.CamFov = numCamFOV.Value


            ' Only lens values below 180 are copied into numLens; otherwise numLens keeps its
            ' previous value while the FOV still changes.
            If FOVToLens(numCamFOV.Value) < 180 Then

                ' Setting numLens raises numLens_ValueChanged, which writes LensToFOV of it back
                ' into numCamFOV. WinForms raises ValueChanged only when the value actually
                ' differs, so this echo stops once the round trip gives back the same number.
                numLens.Value = FOVToLens(numCamFOV.Value)

            End If

            TorlaBex.UpdateCam()

            'Update FOV and ReCall
            If cbxCalibrationMode.Checked = True Then
                ' Recalibration on an FOV change runs only when both calibration mode and FOV
                ' recall are checked.
                If cbxFOVReCall.Checked = True Then
                    TorlaBex.ExecuteRecalibration(True, False)
                End If
            End If


        End If

    End Sub

    Private Sub numLens_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLens.ValueChanged

        If toolboxshown = True Then
            ' The lens is not stored on TorlaBex directly; converting it to an FOV and setting
            ' numCamFOV lets the FOV handler do the storing and recalibration.
            numCamFOV.Value = LensToFOV(numLens.Value)

            TorlaBex.UpdateCam()
        End If

    End Sub

    Private Sub numLookX_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLookX.ValueChanged
        TorlaBex.CamLookX = numLookX.Value

        'Light 
        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)

        TorlaBex.UpdateCam()
    End Sub

    Private Sub numLookY_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLookY.ValueChanged
        TorlaBex.CamLookY = numLookY.Value

        'Light 
        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)

        TorlaBex.UpdateCam()
    End Sub

    Private Sub numLookZ_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLookZ.ValueChanged
        TorlaBex.CamLookZ = numLookZ.Value

        'Light 
        Dim upos As Media3D.Point3D = New Media3D.Point3D(CDbl(numCamX.Value), CDbl(numCamY.Value), CDbl(-numCamZ.Value))
        Dim lpos As Media3D.Point3D = New Media3D.Point3D(CDbl(numLookX.Value), CDbl(numLookY.Value), CDbl(numLookZ.Value))
        TorlaBex.WpfDirLight.Direction = New Media3D.Vector3D(lpos.X - upos.X, lpos.Y - upos.Y, lpos.Z - upos.Z)

        TorlaBex.UpdateCam()
    End Sub

    Private Sub btnCamDefault_Click(sender As System.Object, e As System.EventArgs) Handles btnCamDefault.Click


        CamResetToDefault()


    End Sub
    ''' <summary>
    ''' Each assignment raises that control's ValueChanged handler, so the camera and light are
    ''' updated step by step rather than once. While the values are being reset, the light direction
    ''' is built from a mix of new and old control values until the last look-at value is set.
    ''' NumericUpDown throws if a value lies outside the control's Minimum or Maximum, so the
    ''' designer ranges must include these defaults.
    ''' </summary>
    Public Sub CamResetToDefault()

        numCamRoll.Value = 0
        ' The default field of view is applied before the position, so the FOV handler, and any
        ' recalibration it triggers, runs with the old camera position.
        numCamFOV.Value = 35.489D
        numCamZ.Value = -25
        numCamX.Value = 0
        numCamY.Value = 0
        numLookX.Value = 0
        numLookY.Value = 0
        numLookZ.Value = 0
        numCamNear.Value = 5
        numCamFar.Value = 50000
        numCamAspect.Value = 1
        numLensX.Value = 0
        numLensY.Value = 0

    End Sub
#End Region

#Region "Soft Selection"

    ''' <summary>
    ''' As with the other checkboxes in this file, the Click event is used, so changing Checked from
    ''' code does not update TorlaBex.
    ''' </summary>
    Private Sub cbxSoftSelection_Click(sender As System.Object, e As System.EventArgs) Handles cbxSoftSelection.Click

        UpdateSoftSelection()

    End Sub
    ''' <summary>
    ''' Copies the checkbox state to TorlaBex and marks the project as changed, even if the state
    ''' did not change.
    ''' </summary>
    Private Sub UpdateSoftSelection()
        TorlaBex.UseSoftSelection = cbxSoftSelection.Checked

        TorlaBex.changesmade = True


    End Sub


    Private Sub numSoftSelectionRange_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numSoftSelectionRange.ValueChanged

        ' The range is stored whether or not the form is visible.
        TorlaBex.SoftSelectionRange = numSoftSelectionRange.Value

        If Not Visible Then Exit Sub

    End Sub

#End Region


#Region "Import 3DS"

    Private Sub Import3dsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles Import3dsToolStripMenuItem.Click

        'Import 3DS file into the current scene. Each objects in the 3DS file is suposed to be loaded as a seperate mesh or object.

        If TorlaBex.MeshCol.Count >= 0 Then
            ' Yes keeps the current scene and adds the import to it; No clears the scene first;
            ' Cancel aborts before the file dialog opens.
            Dim Warning As DialogResult = MsgBox.Show("Do you want to merge imported 3D file with the current scene?" + vbNewLine + "This action can not be undone!", "Import 3D File", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

            If Warning = Windows.Forms.DialogResult.Cancel Then Exit Sub

            If Warning = Windows.Forms.DialogResult.No Then

                ' The scene is cleared before the file dialog is shown, so choosing No and then
                ' cancelling the dialog still leaves an empty project.
                ResetToNewProject()
                tscmbMeshlist.Items.Clear()
                tscmbMeshlist.Text = ""
                tscmbCamList.Items.Clear()

                ' Meshes are removed from the WPF renderer while MeshCol still holds them; after
                ' that the mesh collection and selected regions are cleared.
                TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
                TorlaBex.MeshCol.Clear()
                TorlaBex.SelectedRegionList.Clear()

                TorlaBex.CurrentMeshName = ""
                TorlaBex.MeshIndex = 0

                ' The cleared name and index 0 are passed on so the view's selection matches the
                ' now-empty scene.
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            End If
        End If

        TorlaBex.lfile.Multiselect = False
        TorlaBex.lfile.FileName = ""
        ' The first filter entry lists .3ds, .fbx and .x only; .obj files appear only under their
        ' own entry, yet they are handled below.
        TorlaBex.lfile.Filter = "3D Files(*.3ds;*.fbx;*.x)|*.3ds;*.fbx;*.x|3D Studio Files(*.3ds)|*.3ds|FBX Files(*.fbx)|*.fbx|OBJ Files(*.obj)|*.obj|DirectX Files(*.x)|*.x"
        If (TorlaBex.lfile.ShowDialog() = Windows.Forms.DialogResult.OK) Then

            ' The save path is taken from the imported file and recorded for the current mesh
            ' before any loader runs.
            TorlaBex.CurrentSavePath = TorlaBex.lfile.FileName.ToString

            'update CurrentSavePath variable for the current mesh
            TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)


            ' The extension is compared in lower case, so ".3DS" and ".3ds" take the same branch.
            ' The three extension checks are separate Ifs, but a file can match only one of them.
            If IO.Path.GetExtension(TorlaBex.lfile.FileName.ToString).ToLower = ".3ds" Then


                Dim loadindividualparts As DialogResult = MsgBox.Show("Do you want load 3ds scene in parts?" + vbNewLine + "If yes the each object will be loaded separately", "Import 3Ds File", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

                Select Case loadindividualparts
                    Case Windows.Forms.DialogResult.Yes

                        ' Yes and No differ only in the fourth argument (True for one mesh per
                        ' object, False for a single combined load); scale is fixed at 1.0.
                        TorlaBex.Load3ds(TorlaBex.lfile.FileName.ToString, 1.0, True, True, True)

                    Case Windows.Forms.DialogResult.No

                        TorlaBex.Load3ds(TorlaBex.lfile.FileName.ToString, 1.0, True, False, True)

                    Case Else
                        ' Cancel returns after CurrentSavePath and the mesh records have already
                        ' been updated, and leaves the draw mode unchanged.
                        Exit Sub
                End Select



            End If

            If IO.Path.GetExtension(TorlaBex.lfile.FileName.ToString).ToLower = ".x" Then
                ' .x files load without asking about parts.
                TorlaBex.LoadXfile(TorlaBex.lfile.FileName.ToString)

            End If


            'FBX
            If IO.Path.GetExtension(TorlaBex.lfile.FileName.ToString).ToLower = ".fbx" Or IO.Path.GetExtension(TorlaBex.lfile.FileName.ToString).ToLower = ".obj" Then

                Dim loadindividualparts As DialogResult = MsgBox.Show("Do you want load scene in parts?" + vbNewLine + "If yes the each object will be loaded separately", "FBX SDK Importer", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

                Select Case loadindividualparts
                    Case Windows.Forms.DialogResult.Yes

                        ImportFBXSDK.ImportFromFBXSDK(TorlaBex.lfile.FileName.ToString, 1.0, True, True, True, True)

                    Case Windows.Forms.DialogResult.No

                        ImportFBXSDK.ImportFromFBXSDK(TorlaBex.lfile.FileName.ToString, 1.0, True, False, True, True)

                    Case Else
                        Exit Sub
                End Select


            End If

            'Puts and displays current screen being worked on to 3D view
            ToolStripButton14.Checked = True
            ' Toolbar buttons 13, 14 and 15 act as one choice: 14 is checked, the others cleared,
            ' and the view switches to mesh draw mode.
            ToolStripButton13.Checked = False
            ToolStripButton15.Checked = False
            TorlaBex.dmode = TorlaBex.drawmode.mesh
            TorlaBex.Invalidate()

        End If

    End Sub

#End Region
    Private Sub AdvancedModeToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AdvancedModeToolStripMenuItem.Click
        ' The flag is saved to My.Settings at the moment it is toggled, before the UI is updated.
        TorlaBex.advMode = AdvancedModeToolStripMenuItem.Checked
        My.Settings.AdvancedMode = TorlaBex.advMode

        UpdateAdvancedMode()
    End Sub

    ''' <summary>
    ''' The first block keys only on isWarp3D and controls menu items; the second keys on advMode
    ''' and controls tabs and view options.
    ''' </summary>
    Public Sub UpdateAdvancedMode()


        If TorlaBex.isWarp3D Then
            ToolStripSeparator28.Visible = True
            Import3dsToolStripMenuItem.Visible = True
            ToolStripSeparator14.Visible = True
            AdvancedModeToolStripMenuItem.Visible = True

            'Calibration Test
            MappingToolStripMenuItem.Visible = True
            ToolStripSeparator32.Visible = True
            MarkersToolStripMenuItem.Visible = True

            ConvertxFileToIndexObjectToolStripMenuItem.Visible = True
            ConvertxFileToMorphTargetToolStripMenuItem.Visible = True
            ToolStripSeparator41.Visible = True
            ConvertObjectSequenceToMorphTargetToolStripMenuItem.Visible = True
            ToolStripSeparator25.Visible = True
            BatchConvertObjectToxFileToolStripMenuItem.Visible = True
            ToolStripSeparator42.Visible = True
            MeasureProjectorLocationToolStripMenuItem.Visible = True
            ToolStripSeparator44.Visible = True

        Else
            'Calibration Test
            MappingToolStripMenuItem.Visible = False
            ToolStripSeparator32.Visible = False
            MarkersToolStripMenuItem.Visible = False
            ToolStripSeparator28.Visible = False
            Import3dsToolStripMenuItem.Visible = False
            ToolStripSeparator14.Visible = False
            AdvancedModeToolStripMenuItem.Visible = False


            ConvertxFileToIndexObjectToolStripMenuItem.Visible = False
            ConvertxFileToMorphTargetToolStripMenuItem.Visible = False
            ToolStripSeparator41.Visible = False
            ConvertObjectSequenceToMorphTargetToolStripMenuItem.Visible = False
            ToolStripSeparator25.Visible = False
            BatchConvertObjectToxFileToolStripMenuItem.Visible = False
            ToolStripSeparator42.Visible = False
            MeasureProjectorLocationToolStripMenuItem.Visible = False
            ToolStripSeparator44.Visible = False

        End If


        ' These video-input, flip and soft-selection controls are shown whatever the mode is.
        btnVideoInput.Show()
        cmbVideoInput.Show()
        cbxFlipH.Show()
        cbxFlipV.Show()

        cbxSoftSelection.Show()
        numSoftSelectionRange.Show()


        If TorlaBex.advMode = True Then

            AdvancedModeToolStripMenuItem.Checked = True


            If TorlaBex.isWarp3D = True Then

                ToolStripSeparator24.Visible = True
                ExportMorphIndexToolStripMenuItem.Visible = True
                ExportMorphTargetToolStripMenuItem.Visible = True
                ' The Contains checks stop a tab page from being added twice when this method is
                ' called repeatedly, since TabPages.Add would otherwise append a duplicate.
                If TabControl1.TabPages.Contains(TabPage1) = False Then
                    TabControl1.TabPages.Add(TabPage1)
                End If
                If TabControl1.TabPages.Contains(TabPage6) = False Then
                    TabControl1.TabPages.Add(TabPage6)
                End If
                If TabControl1.TabPages.Contains(TabPage7) = False Then
                    TabControl1.TabPages.Add(TabPage7)
                End If
                If TabControl1.TabPages.Contains(TabPage8) = False Then
                    TabControl1.TabPages.Add(TabPage8)
                End If
                AddCamToolStripMenuItem.Visible = True
                DeleteCamToolStripMenuItem.Visible = True
                tscmbCamList.Visible = True

                cbxOrigin.Visible = True
                cbxGrid.Visible = True
                cbxGizmo.Visible = True
                cbxGrid.BringToFront()
                cbxBackFaceSelection.Visible = True
                lblSpecularCol.Visible = True
                btnLightCol.Visible = True
            End If


            ExportMeshUVOffsetToolStripMenuItem.Visible = True
            ExportMeshToolStripMenuItem.Visible = True
            UVToolStripButton16.Visible = True

        Else

            ' The off branch hides only the items it lists; the export menu items,
            ' ExportMeshToolStripMenuItem and the camera list shown in the on branch keep their
            ' current visibility.
            AdvancedModeToolStripMenuItem.Checked = False


            ' TabPage8 and TabPage1 are removed in every case, while TabPage6 and TabPage7 are
            ' removed only for Warp3D, matching the cases in which they are added above.
            TabControl1.TabPages.Remove(TabPage8)
            TabControl1.TabPages.Remove(TabPage1)
            If TorlaBex.isWarp3D = True Then
                TabControl1.TabPages.Remove(TabPage6)
                TabControl1.TabPages.Remove(TabPage7)
            End If

            cbxOrigin.Visible = False
            cbxGrid.Visible = False
            cbxGizmo.Visible = False
            cbxBackFaceSelection.Visible = False
            lblSpecularCol.Visible = False
            btnLightCol.Visible = False

            UVToolStripButton16.Visible = False

        End If


        ' Every call marks the project as changed, including calls made only to refresh the UI.
        TorlaBex.changesmade = True

    End Sub

#Region "Scale/Rotate/Move Tool"


    ''' <summary>
    ''' The axis buttons interact depending on the active tool and on whether the selected item's
    ''' name contains "Mesh".
    ''' </summary>
    Private Sub Z_ToolStripButton18_Click(sender As System.Object, e As System.EventArgs) Handles Z_ToolStripButton.Click


        TorlaBex.Zpressed = Z_ToolStripButton.Checked
        ' In move mode with a mesh selected, Z becomes an exclusive axis: choosing it clears X and
        ' Y.
        If MoveToolStripButton1.Checked Then
            If tscmbMeshlist.Text.Contains("Mesh") Then
                X_ToolStripButton.Checked = False
                TorlaBex.Xpressed = False
                Y_ToolStripButton.Checked = False
                TorlaBex.Ypressed = False
            End If
        End If

        ' In rotate mode X and Y are always cleared; with a mesh selected Z is also forced on, so
        ' clicking Z cannot leave it unchecked.
        If RotateToolStripButton2.Checked Then
            X_ToolStripButton.Checked = False
            TorlaBex.Xpressed = False
            Y_ToolStripButton.Checked = False
            TorlaBex.Ypressed = False
            If tscmbMeshlist.Text.Contains("Mesh") Then
                X_ToolStripButton.Checked = False
                TorlaBex.Xpressed = False
                Y_ToolStripButton.Checked = False
                TorlaBex.Ypressed = False
                Z_ToolStripButton.Checked = True
                TorlaBex.Zpressed = True
            End If
        End If

        If ScaleToolStripButton3.Checked Then

            ' In scale mode with a mesh selected, Z is unchecked right after the click, so it
            ' cannot be turned on for meshes.
            If tscmbMeshlist.Text.Contains("Mesh") Then
                Z_ToolStripButton.Checked = False
                TorlaBex.Zpressed = False
            End If

        End If


    End Sub
#End Region


End Class
