' Connects the toolbox controls to the TorlaBex view: axis locking for move and rotate, marker
' add/delete/edit, camera and lens values, and planar mapping applied to every mesh. The same
' camera fields also drive a camera device and a light device through PBAutomation, each addressed
' by its own site and device numbers. Marker editing relies on shared state: m_SwitchMarker blocks
' write-back while a marker's values are loaded into the controls, and TempMarkerX/Y/Z hold the
' coordinates currently edited, with Z shown negated. The apply-to-all actions switch TorlaBex to
' each mesh in turn and then switch back to the mesh that was selected before.
Imports System.Windows.Media.Media3D
Imports SysCon = System.Convert
Imports Sellaza.Tools

Partial Public Class ToolboxDialog
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Copies the Y button state into TorlaBex.Ypressed, then adjusts the other axes. In move mode
	''' with a "Mesh" item selected, Z is cleared, so the move stays in the X/Y plane. In rotate
	''' mode only one axis may be active, so X and Z are cleared first.
	''' </summary>
	Private Sub Y_ToolStripButton17_Click(sender As System.Object, e As System.EventArgs) Handles Y_ToolStripButton.Click
		TorlaBex.Ypressed = Y_ToolStripButton.Checked
		If MoveToolStripButton1.Checked = True Then
			If tscmbMeshlist.Text.Contains("Mesh") Then
				Z_ToolStripButton.Checked = False
				TorlaBex.Zpressed = False
			End If
		End If
		If RotateToolStripButton2.Checked = True Then
			X_ToolStripButton.Checked = False
			TorlaBex.Xpressed = False
			Z_ToolStripButton.Checked = False
			TorlaBex.Zpressed = False
			' For an item whose name contains "Mesh", rotation is forced onto Z. A Y click
			' therefore ends with only Z checked and Zpressed set.
			If tscmbMeshlist.Text.Contains("Mesh") Then
				'set Ypressed or Zpressed true, depending on rotate type
				X_ToolStripButton.Checked = False
				TorlaBex.Ypressed = False
				Y_ToolStripButton.Checked = False
				TorlaBex.Ypressed = False
				Z_ToolStripButton.Checked = True
				TorlaBex.Zpressed = True
			End If
		End If
	End Sub

	''' <summary>
	''' Same as the Y handler with the axes swapped. In rotate mode on a "Mesh" item, the X click
	''' also ends with only Z active.
	''' </summary>
	Private Sub X_ToolStripButton16_Click(sender As System.Object, e As System.EventArgs) Handles X_ToolStripButton.Click
		TorlaBex.Xpressed = X_ToolStripButton.Checked
		If MoveToolStripButton1.Checked = True Then
			If tscmbMeshlist.Text.Contains("Mesh") Then
				Z_ToolStripButton.Checked = False
				TorlaBex.Zpressed = False
			End If
		End If
		If RotateToolStripButton2.Checked = True Then
			Y_ToolStripButton.Checked = False
			TorlaBex.Ypressed = False
			Z_ToolStripButton.Checked = False
			TorlaBex.Zpressed = False

			If tscmbMeshlist.Text.Contains("Mesh") Then
				X_ToolStripButton.Checked = False
				TorlaBex.Xpressed = False
				Y_ToolStripButton.Checked = False
				TorlaBex.Ypressed = False
				Z_ToolStripButton.Checked = True
				TorlaBex.Zpressed = True
			End If
		End If
	End Sub

	''' <summary>
	''' After the output switch, the dialog is placed 100 px right of TorlaBex's left edge at y =
	''' 100, and the mesh combo is reloaded.
	''' </summary>
	Private Sub MoveToLeftOutputToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveToLeftOutputToolStripMenuItem.Click
		TorlaBex.MeToLeftOutput()
		Me.Location = New System.Drawing.Point(TorlaBex.Location.X + 100, 100)
		RefreshMeshList()

	End Sub

	Private Sub MoveToRightOutputToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MoveToRightOutputToolStripMenuItem.Click
		TorlaBex.MeToRightOutput()
		Me.Location = New System.Drawing.Point(TorlaBex.Location.X + 100, 100)
		RefreshMeshList()
	End Sub

	''' <summary>
	''' Convert.ToInt32 on the Decimal rounds to the nearest integer, with ties going to even, so
	''' 2.5 becomes 2 and 3.5 becomes 4.
	''' </summary>
	Private Sub numInterval_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numInterval.ValueChanged
		SolvoTo.SolvoToInterval = SysCon.ToInt32(numInterval.Value)
	End Sub

	''' <summary>
	''' Calibration options are switched off and disabled before any marker work, so adding a marker
	''' never runs while FOV or live recalibration is active.
	''' </summary>
	Private Sub btnAddMarker_Click(sender As System.Object, e As System.EventArgs) Handles btnAddMarker.Click
		ExitCalibrateDragMode(False)
		cbxFOVReCall.Checked = False
		cbxCalibrationMode.Checked = False
		cbxFOVReCall.Enabled = False
		cbxLiveReCal.Enabled = False
		' The button toggles. The second click ends add mode and returns TorlaBex to its previous
		' mode.
		If Not AddMarkerMode Then
			AddMarkerMode = True
			tAddMarkerHighlight.Start()
			TorlaBex.SwitchToAddMarkerCursor()
		Else
			AddMarkerMode = False
			MarkerAddModeRelease()
			TorlaBex.SwitchToLastMode()
		End If
	End Sub

	''' <summary>
	''' Resets add mode without changing TorlaBex's mode. The colour is restored explicitly because
	''' the timer may have stopped while the text was yellow.
	''' </summary>
	Sub MarkerAddModeRelease()
		AddMarkerMode = False
		tAddMarkerHighlight.Stop()
		btnAddMarker.ForeColor = Color.FromKnownColor(System.Drawing.KnownColor.ControlText)
	End Sub


	''' <summary>
	''' Each tick swaps between yellow and the system text colour, so the button blinks at the
	''' timer's interval while add mode is on.
	''' </summary>
	Private Sub tAddMarkerHighlight_Tick(sender As System.Object, e As System.EventArgs) Handles tAddMarkerHighlight.Tick
		If btnAddMarker.ForeColor = Color.Yellow Then
			btnAddMarker.ForeColor = Color.FromKnownColor(System.Drawing.KnownColor.ControlText)
		Else
			btnAddMarker.ForeColor = Color.Yellow
		End If
	End Sub

	Private Sub cbxShow3DMarker_Click(sender As System.Object, e As System.EventArgs) Handles cbxShow3DMarker.Click
		UpdateShow3DMarker()
	End Sub
	''' <summary>
	''' Keeps the dependent options in line with the 3D-marker switch. When markers are hidden, the
	''' ID and overlay boxes are unchecked and disabled, and ID drawing is turned off in TorlaBex.
	''' When markers are shown again, the boxes are only re-enabled and stay unchecked. Each change
	''' invalidates the view and flags unsaved changes.
	''' </summary>
	Public Sub UpdateShow3DMarker()
		TorlaBex.doDraw3DMarker = cbxShow3DMarker.Checked
		TorlaBex.Invalidate()
		TorlaBex.changesmade = True
		If cbxShow3DMarker.Checked = False Then
			cbxShowMarkerIDs.Enabled = False
			cbxShowMarkerIDs.Checked = False
			cbxMarkerOverlay.Enabled = False
			cbxMarkerOverlay.Checked = False
			TorlaBex.doDraw3DMarkerIDs = cbxShowMarkerIDs.Checked
			TorlaBex.Invalidate()
			TorlaBex.changesmade = True
		Else
			cbxShowMarkerIDs.Enabled = True
			cbxMarkerOverlay.Enabled = True
		End If
	End Sub

	Private Sub cbxShowMarkerIDs_Click(sender As System.Object, e As System.EventArgs) Handles cbxShowMarkerIDs.Click
		TorlaBex.doDraw3DMarkerIDs = cbxShowMarkerIDs.Checked
		TorlaBex.Invalidate()
		TorlaBex.changesmade = True
	End Sub

	''' <summary>
	''' Rebuilds the combo from TorlaBex.MarkerCol in the collection's order. The items are cleared
	''' first so names are not listed twice. The combo's text is left as it was.
	''' </summary>
	Public Sub UpdateMarkerList()
		cmbMarker.Items.Clear()
		For Each item As MarkerItem In TorlaBex.MarkerCol
			cmbMarker.Items.Add(item.Name)
		Next
	End Sub

	Private Sub btnDeleteMarker_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteMarker.Click
		ExitCalibrateDragMode(True)
		cbxFOVReCall.Checked = False
		cbxCalibrationMode.Checked = False
		cbxFOVReCall.Enabled = False
		cbxLiveReCal.Enabled = False
		' Only OK deletes. The marker removed is the one named by the combo text.
		If Ui.MsgBox.Show("Do you really want to delete the current marker?" + vbCrLf + _
					"This action can not be undone!", "Delete Marker", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
			TorlaBex.DeleteMarker(cmbMarker.Text)
			' After deletion the combo shows its first entry, or empty text when it has no items.
			If cmbMarker.Items.Count > 0 Then
				cmbMarker.Text = cmbMarker.Items(0)
			Else
				cmbMarker.Text = ""
			End If
		End If
	End Sub

	Private Sub btnPBCamUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnPBCamUpdate.Click
		UpdatePBCam()
	End Sub
	''' <summary>
	''' Sends 13 camera values, one call per parameter, to the device chosen by numPBCamSite and
	''' numPBCamDevice. The Decimal control values are converted to Double. numLensX is sent as
	''' shown, whereas numLensX_ValueChanged stores its negation in Cam_Xoffset.
	''' </summary>
	Public Sub UpdatePBCam()
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Viewpoint X Pos", SysCon.ToDouble(numCamX.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Viewpoint Y Pos", SysCon.ToDouble(numCamY.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Viewpoint Z Pos", SysCon.ToDouble(numCamZ.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "FOV", SysCon.ToDouble(numCamFOV.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Z Roll", SysCon.ToDouble(numCamRoll.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Target X Pos", SysCon.ToDouble(numLookX.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Target Y Pos", SysCon.ToDouble(numLookY.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Target Z Pos", SysCon.ToDouble(numLookZ.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Aspect", SysCon.ToDouble(numCamAspect.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Near Plane", SysCon.ToDouble(numCamNear.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Far Plane", SysCon.ToDouble(numCamFar.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "X Offset", SysCon.ToDouble(numLensX.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBCamSite.Value), SysCon.ToInt32(numPBCamDevice.Value), "Y Offset", SysCon.ToDouble(numLensY.Value))
	End Sub

	Private Sub btnPBLightUpdate_Click(sender As System.Object, e As System.EventArgs) Handles btnPBLightUpdate.Click
		UpdatePBLight()
	End Sub
	''' <summary>
	''' Reuses the camera controls to place a light on the device chosen by the light site and
	''' device numbers. Camera position becomes the light position, FOV becomes the light angle, and
	''' the look-at point becomes the light target. Eleven values are sent; the lens X/Y offsets are
	''' not.
	''' </summary>
	Public Sub UpdatePBLight()
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Source X Pos", SysCon.ToDouble(numCamX.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Source Y Pos", SysCon.ToDouble(numCamY.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Source Z Pos", SysCon.ToDouble(numCamZ.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Angle", SysCon.ToDouble(numCamFOV.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Z Roll", SysCon.ToDouble(numCamRoll.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Target X Pos", SysCon.ToDouble(numLookX.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Target Y Pos", SysCon.ToDouble(numLookY.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Target Z Pos", SysCon.ToDouble(numLookZ.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Light Aspect", SysCon.ToDouble(numCamAspect.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Near Plane", SysCon.ToDouble(numCamNear.Value))
		PBAutomation.AutoSetParamDouble(SysCon.ToInt32(numPBLightSite.Value), SysCon.ToInt32(numPBLightDevice.Value), "Far Plane", SysCon.ToDouble(numCamFar.Value))
	End Sub

	''' <summary>
	''' Converts a lens ratio to a full field of view in degrees: 2·atan(0.5/ratio). A ratio of 0.5
	''' gives 2·atan(1) = 90°, and a ratio of 1 gives about 53.13°. A ratio of 0 makes 0.5/0 =
	''' +Infinity, which yields 180°.
	''' </summary>
	Public Function LensToFOV(ratio As Double) As Double
		Return 2.0 * Math.Atan(0.5 / ratio) * (180.0 / Math.PI)
	End Function

	''' <summary>
	''' Inverse of LensToFOV: 0.5 / tan(angle/2) with the angle in degrees. 90° gives 0.5 / tan(45°)
	''' = 0.5. An angle of 0 divides by zero and returns +Infinity.
	''' </summary>
	Public Function FOVToLens(Angle As Double) As Double
		Return 0.5 / Math.Tan((Angle * Math.PI / 180.0) / 2)
	End Function

	''' <summary>
	''' Confirmed batch action: remembers the selected mesh, applies the 1:1 planar map to every
	''' mesh in the combo, then re-selects the remembered mesh.
	''' </summary>
	Private Sub Apply11ToAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles Apply11ToAllToolStripMenuItem.Click
		If Ui.MsgBox.Show("This action can not be undone!", "Warning", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
			Dim tmptext As String = tscmbMeshlist.Text
			For Each mesh As String In tscmbMeshlist.Items
				TorlaBex.SwitchObj(mesh)
				TorlaBex.planarMap1to1()
				TorlaBex.Invalidate()
				TorlaBex.changesmade = True
			Next
			TorlaBex.SwitchObj(tmptext)
		End If
	End Sub

	Private Sub ApplyPlanarMapToAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplyPlanarMapToAllToolStripMenuItem.Click
		If Ui.MsgBox.Show("This action can not be undone!", "Warning", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
			PlanarMapToAll()
		End If
	End Sub

	''' <summary>
	''' Each mesh is made current with SwitchObj before mapping, because planarMap works on the
	''' current object. Zoom 1, aspect 1 and zero offsets are set after each switch, so every mesh
	''' is mapped with the controls at these values.
	''' </summary>
	Private Sub PlanarMapToAll()
		Dim tmptext As String = tscmbMeshlist.Text
		For Each mesh As String In tscmbMeshlist.Items
			TorlaBex.SwitchObj(mesh)
			numZoom.Value = 1
			numAspect.Value = 1
			numXOff.Value = 0
			numYOff.Value = 0
			TorlaBex.planarMap(False)
			TorlaBex.Invalidate()
			TorlaBex.changesmade = True
		Next
		' Restores the selection that was current before the loop, so the user returns to the mesh
		' they were working on.
		TorlaBex.SwitchObj(tmptext)
	End Sub
	''' <summary>
	''' Same loop as PlanarMapToAll, but it calls planarMapToBounds and asks for confirmation before
	''' starting.
	''' </summary>
	Private Sub ApplyPlanarMapToBoundsToAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplyPlanarMapToBoundsToAllToolStripMenuItem.Click
		If Ui.MsgBox.Show("This action can not be undone!", "Warning", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
			Dim tmptext As String = tscmbMeshlist.Text
			For Each mesh As String In tscmbMeshlist.Items
				TorlaBex.SwitchObj(mesh)
				numZoom.Value = 1
				numAspect.Value = 1
				numXOff.Value = 0
				numYOff.Value = 0
				TorlaBex.planarMapToBounds(False)
				TorlaBex.Invalidate()
				TorlaBex.changesmade = True
			Next
			TorlaBex.SwitchObj(tmptext)
		End If
	End Sub

	''' <summary>
	''' The calculator's result is used only when the dialog returns OK. Writing it to numCamFOV
	''' raises that control's ValueChanged. A result outside the control's Minimum/Maximum makes
	''' NumericUpDown throw.
	''' </summary>
	Private Sub btnCalc_Click(sender As System.Object, e As System.EventArgs) Handles btnCalc.Click
		Dim fovCalculator = New FOV_Calculator
		Dim r As Windows.Forms.DialogResult = fovCalculator.ShowDialog(General.toolbox)
		If r = Windows.Forms.DialogResult.OK Then
			numCamFOV.Value = fovCalculator.resultvalue
		End If
	End Sub

	''' <summary>
	''' Each camera setting is written to TorlaBex and followed by UpdateCam, so the view reflects
	''' the new value right away.
	''' </summary>
	Private Sub numCamNear_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamNear.ValueChanged
		TorlaBex.Cam_NearPlane = SysCon.ToDouble(numCamNear.Value)
		TorlaBex.UpdateCam()
	End Sub

	Private Sub numCamFar_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamFar.ValueChanged
		TorlaBex.Cam_FarPlane = SysCon.ToDouble(numCamFar.Value)
		TorlaBex.UpdateCam()
	End Sub

	Private Sub numCamAspect_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numCamAspect.ValueChanged
		TorlaBex.Cam_AspectMod = SysCon.ToDouble(numCamAspect.Value)
		TorlaBex.UpdateCam()
	End Sub

	''' <summary>
	''' The X lens offset is stored with its sign flipped: numLensX = 0.1 gives Cam_Xoffset = -0.1.
	''' Y is stored unchanged. When calibration mode and FOV recalibration are both checked,
	''' recalibration runs again after every change.
	''' </summary>
	Private Sub numLensX_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLensX.ValueChanged
		TorlaBex.Cam_Xoffset = SysCon.ToDouble(-numLensX.Value)
		TorlaBex.UpdateCam()
		If cbxCalibrationMode.Checked = True Then
			If cbxFOVReCall.Checked = True Then
				TorlaBex.ExecuteRecalibration(True, False)
			End If
		End If
	End Sub

	Private Sub numLensY_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numLensY.ValueChanged
		TorlaBex.Cam_Yoffset = SysCon.ToDouble(numLensY.Value)
		TorlaBex.UpdateCam()
		If cbxCalibrationMode.Checked = True Then
			If cbxFOVReCall.Checked = True Then
				TorlaBex.ExecuteRecalibration(True, False)
			End If
		End If
	End Sub

	''' <summary>
	''' Copies the fine-mode checkbox straight into TorlaBex.FineTune.
	''' </summary>
	Private Sub cbxMouseFineMode_Click(sender As System.Object, e As System.EventArgs) Handles cbxMouseFineMode.Click
		TorlaBex.FineTune = cbxMouseFineMode.Checked
	End Sub

	''' <summary>
	''' m_SwitchMarker is held true while the selected marker's values fill the controls, so the
	''' ValueChanged handlers below do not write them back. The stored Center.Z is negated for
	''' display: Center.Z = -5 shows as 5.
	''' </summary>
	Private Sub cmbMarker_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbMarker.SelectedIndexChanged
		m_SwitchMarker = True
		If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
			btnMarkerCol.BackColor = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Colour
			numMarkerRadius.Value = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Radius
			TempMarkerX = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center.X
			TempMarkerY = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center.Y
			TempMarkerZ = -CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center.Z
			' NumericUpDown throws when a value lies outside its range. Inside each Try, the first
			' failing assignment skips the rest of that block, and the exception is discarded.
			Try
				numMarkerX.Value = TempMarkerX
				numMarkerY.Value = TempMarkerY
				numMarkerZ.Value = TempMarkerZ
			Catch ex As Exception
			End Try
			Try
				numMarkerScreenX.Value = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint.X
				numMarkerScreenY.Value = CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint.Y
			Catch ex As Exception
			End Try
		End If
		m_SwitchMarker = False
	End Sub

	''' <summary>
	''' Does nothing while a marker is being loaded. The picked colour is always shown on the
	''' button, but it is written to a marker only if the combo names an existing one.
	''' </summary>
	Private Sub btnMarkerCol_Click(sender As System.Object, e As System.EventArgs) Handles btnMarkerCol.Click
		If Not m_SwitchMarker Then
			ColorDialog1.Location = New System.Drawing.Point(Me.Location.X + 100, Me.Location.Y + 100)
			If ColorDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
				btnMarkerCol.BackColor = ColorDialog1.Color
				If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
					CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Colour = ColorDialog1.Color
				End If
				TorlaBex.Invalidate()
			End If
		End If
	End Sub

	''' <summary>
	''' Rebuilds Center from all three Temp values, negating Z back. For example, X 2, Y 3 and shown
	''' Z 5 give Center (2, 3, -5). InitialScreenPoint is then re-projected from that point. This
	''' depends on TempMarkerY/Z already holding the selected marker's values.
	''' </summary>
	Private Sub numMarkerX_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerX.ValueChanged
		If Not m_SwitchMarker Then
			TempMarkerX = SysCon.ToDouble(numMarkerX.Value)
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center = New System.Windows.Media.Media3D.Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ)
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).InitialScreenPoint = TorlaBex.CalcScreenPositionOf3DPoint(New Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ))
			End If
		End If
	End Sub

	''' <summary>
	''' Same as the X handler, for the Y coordinate.
	''' </summary>
	Private Sub numMarkerY_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerY.ValueChanged
		If Not m_SwitchMarker Then
			TempMarkerY = SysCon.ToDouble(numMarkerY.Value)
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center = New System.Windows.Media.Media3D.Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ)
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).InitialScreenPoint = TorlaBex.CalcScreenPositionOf3DPoint(New Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ))
			End If
		End If
	End Sub

	''' <summary>
	''' Same as the X handler. Here the shown Z is stored before being negated back into Center.
	''' </summary>
	Private Sub numMarkerZ_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerZ.ValueChanged
		If Not m_SwitchMarker Then
			TempMarkerZ = SysCon.ToDouble(numMarkerZ.Value)
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center = New System.Windows.Media.Media3D.Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ)
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).InitialScreenPoint = TorlaBex.CalcScreenPositionOf3DPoint(New Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ))
			End If
		End If
	End Sub

	''' <summary>
	''' Updates the radius, re-reads Y from its control and rewrites Center. InitialScreenPoint is
	''' not re-projected here.
	''' </summary>
	Private Sub numMarkerRadius_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerRadius.ValueChanged
		If Not m_SwitchMarker Then
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Radius = SysCon.ToDouble(numMarkerRadius.Value)
				TempMarkerY = SysCon.ToDouble(numMarkerY.Value)
				If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
					CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).Center = New System.Windows.Media.Media3D.Point3D(TempMarkerX, TempMarkerY, -TempMarkerZ)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Replaces only X of the marker's ScreenPoint and keeps its Y. The overlay image is redrawn
	''' when the overlay is on. Live recalibration runs when calibration mode and live recalibration
	''' are both checked, even if no marker matched the combo text.
	''' </summary>
	Private Sub numMarkerScreenX_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerScreenX.ValueChanged
		If Not m_SwitchMarker Then
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint = New System.Windows.Point(SysCon.ToDouble(numMarkerScreenX.Value), CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint.Y)
				If cbxMarkerOverlay.Checked Then
					TorlaBex.UpdateMarkerOverlayImage()
				End If
			End If
			If cbxCalibrationMode.Checked = True And cbxLiveReCal.Checked = True Then
				TorlaBex.ExecuteRecalibration(True, False)
			End If
		End If
	End Sub

	''' <summary>
	''' Mirror of the screen-X handler: replaces only Y of ScreenPoint and keeps its X.
	''' </summary>
	Private Sub numMarkerScreenY_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numMarkerScreenY.ValueChanged
		If Not m_SwitchMarker Then
			If TorlaBex.MarkerCol.Contains(cmbMarker.Text) Then
				CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint = New System.Windows.Point(CType(TorlaBex.MarkerCol(cmbMarker.Text), MarkerItem).ScreenPoint.X, SysCon.ToDouble(numMarkerScreenY.Value))
				If cbxMarkerOverlay.Checked Then
					TorlaBex.UpdateMarkerOverlayImage()
				End If
			End If
			If cbxCalibrationMode.Checked = True And cbxLiveReCal.Checked = True Then
				TorlaBex.ExecuteRecalibration(True, False)
			End If
		End If
	End Sub

End Class
