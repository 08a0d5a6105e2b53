' Menu, button and checkbox handlers of the toolbox form that pass user actions on to TorlaBex and
' keep the form's controls in step with its marker, camera and mesh collections. Camera changes go
' through RefreshCamItemList, SwithToCam and UndoStoreCamSelection. The shared flags
' m_CamListIsRefreshing and MuteUpdateCamIndexChangedUndo stop the list's SelectedIndexChanged
' handler, or only its undo record, while the list is rebuilt or set from code. Deleting a camera
' or mesh removes it from its collection, rebuilds the list, then selects the first remaining
' entry or clears the current name and index. It then purges undo entries that name the deleted
' object. Display toggles copy a checkbox's state into a TorlaBex flag and mark the scene as
' changed.
Imports BitmapProcessing
Imports Sellaza.Tools.Ui
Imports TorlaBex.General
Imports System.Windows.Media.Media3D
Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds four markers at (-2,2,2), (2,2,2), (2,-2,2) and (2,2,-2), each coordinate being 2.0
    ''' times ±1. Three of them share z = 2 and the fourth has z = -2, so the set is not co-planar
    ''' and meets the four-marker minimum that CalibrateMarkers checks.
    ''' </summary>
    Private Sub CreateTestMarker1x1x1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateTestMarker1x1x1ToolStripMenuItem.Click

        Dim tempSnap As Boolean

        ' Keeps the user's snap setting so it can be put back at the end, whatever it was.
        tempSnap = TorlaBex.MarkerSnapOnCreation

        ' Snapping is off while the test markers are created, so AddMarker gets the fixed
        ' coordinates with creation snapping disabled.
        TorlaBex.MarkerSnapOnCreation = False

        TorlaBex.AddMarker(New Point3D(2.0 * -1, 2.0 * 1, 2.0 * 1), 0, 0)
        TorlaBex.AddMarker(New Point3D(2.0 * 1, 2.0 * 1, 2.0 * 1), 0, 0)
        TorlaBex.AddMarker(New Point3D(2.0 * 1, 2.0 * -1, 2.0 * 1), 0, 0)
        TorlaBex.AddMarker(New Point3D(2.0 * 1, 2.0 * 1, 2.0 * -1), 0, 0)

        ' The checkbox and the draw flag are both set so that the UI and the renderer agree that
        ' 3D markers are visible.
        cbxShow3DMarker.Checked = True

        TorlaBex.doDraw3DMarker = True

        TorlaBex.Invalidate()

        TorlaBex.changesmade = True

        TorlaBex.MarkerSnapOnCreation = tempSnap

    End Sub

    ''' <summary>
    ''' Fewer than four markers shows the error and returns to the previous mode through
    ''' SwitchToLastMode. Four or more, once confirmed, clears the stored screen points and enters
    ''' calibrate-points mode. On Cancel nothing changes and the current mode stays.
    ''' </summary>
    Public Sub CalibrateMarkers()

        If TorlaBex.MarkerCol.Count < 4 Then

            MsgBox.Show("A minimum of 4 non co-planar markers are required for camera calibration." & vbCrLf & _
                        "Please add more markers to ensure that a minimum of 4 non co-planar markers" & vbCrLf & _
                        "are available for processing.", "Minimum Point Count Error", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            TorlaBex.SwitchToLastMode()
        Else
            If MsgBox.Show("Do you really want to calibrate the camera?" & vbCrLf & "This action can not be undone!", "Start Marker Calibration", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.OK Then

                ' Screen points are cleared before the overlay is rebuilt, so the refreshed
                ' overlay no longer shows points from an earlier calibration.
                TorlaBex.ScreenPointCol.Clear()

                TorlaBex.UpdateMarkerOverlayImage()

                TorlaBex.SwitchToCalibratePointsMode()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes every marker by name, then from the 3D viewport, then clears the overlay. Finally it
    ''' resets the marker editor to its starting state: no name, yellow colour, index 1, position
    ''' (0,0,0) and radius 0.1.
    ''' </summary>
    Public Sub DeleteAllMarkers()

        For Each markeritem As MarkerItem In TorlaBex.MarkerCol
            TorlaBex.DeleteMarker(markeritem.Name)
        Next

        TorlaBex.DeleteAllMarkersFromVP3D()

        ' Remove old Marker overlay image
        TorlaBex.ScreenPointCol.Clear()
        TorlaBex.UpdateMarkerOverlayImage()

        ' Update current Marker selection
        cmbMarker.Text = ""
        btnMarkerCol.BackColor = Color.FromArgb(255, 255, 0)
        ' Resetting MarkerIndex to 1 restarts marker numbering once the collection is empty.
        TorlaBex.MarkerIndex = 1
        numMarkerX.Value = 0
        numMarkerY.Value = 0
        numMarkerZ.Value = 0
        numMarkerRadius.Value = 0.1D

    End Sub

    ''' <summary>
    ''' The menu item and btnDeleteAllMarkers both go through DeleteAllMarkersDialog, so every
    ''' user-driven bulk delete asks for confirmation first. DeleteAllMarkers itself does not ask.
    ''' </summary>
    Private Sub DeleteAllMarkersToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteAllMarkersToolStripMenuItem.Click

        DeleteAllMarkersDialog()

    End Sub

    Public Sub DeleteAllMarkersDialog()

        If MsgBox.Show("Do you really want to delete the all markers?" & vbCrLf & "This action can not be undone!", "Delete All Markers", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.OK Then

            DeleteAllMarkers()

        End If

    End Sub

    ''' <summary>
    ''' Only a right-button release opens the relative rotation editor, modal and centred on
    ''' toolbox. The other transform buttons below follow the same pattern with their own editors.
    ''' </summary>
    Private Sub ToolStripButton2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RotateToolStripButton2.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Right Then
            RelativeRotationEditor.StartPosition = FormStartPosition.CenterParent
            RelativeRotationEditor.ShowDialog(toolbox)
        End If

    End Sub

    Private Sub ToolStripButton3_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ScaleToolStripButton3.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Right Then
            RelativeScaleEditor.StartPosition = FormStartPosition.CenterParent
            RelativeScaleEditor.ShowDialog(toolbox)
        End If

    End Sub

    Private Sub ToolStripButton1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MoveToolStripButton1.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Right Then
            RelativePositionEditor.StartPosition = FormStartPosition.CenterParent
            RelativePositionEditor.ShowDialog(toolbox)
        End If

    End Sub

    Private Sub ExportUVTemplateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportUVTemplateToolStripMenuItem.Click

        ' ExportSelected is set before ShowDialog so the dialog knows whether to export the
        ' selected item (True here) or all items (False in the handler below).
        ExportUVTemplate.ExportSelected = True

        ExportUVTemplate.ShowDialog(toolbox)

    End Sub

    Private Sub ExportUVTemplateAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportUVTemplateAllToolStripMenuItem.Click

        ExportUVTemplate.ExportSelected = False

        ExportUVTemplate.ShowDialog(toolbox)

    End Sub

    Public Sub MeshDeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeshDeleteToolStripMenuItem.Click

        DeleteObj(tscmbMeshlist.Text)

    End Sub

    ''' <summary>
    ''' When asktodelete is False no dialog is shown and result keeps its default DialogResult.None.
    ''' The Or asktodelete = False test is what lets the delete go ahead in that case. The object's
    ''' kind is chosen by substring. A name containing "Mesh" removes TorlaBex.Model from the
    ''' viewport. A name containing "3d" removes that item's own Out3dsModel3d. A name containing
    ''' both takes both paths.
    ''' </summary>
    Public Sub DeleteObj(ByVal name As String, Optional ByVal X As Integer = -1, Optional ByVal Y As Integer = -1, Optional ByVal asktodelete As Boolean = True)

        Dim result As DialogResult

        If asktodelete Then
            ' Both branches show the same confirmation, so X and Y do not change what the user
            ' sees.
            If X = -1 And Y = -1 Then
                result = MsgBox.Show("Do you really want to delete the current mesh?" & vbCrLf & "This action can not be undone!", "Delete Mesh", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            Else
                result = MsgBox.Show("Do you really want to delete the current mesh?" & vbCrLf & "This action can not be undone!", "Delete Mesh", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If

        If result = Windows.Forms.DialogResult.OK Or asktodelete = False Then

            ' Collection and list updates run only when MeshCol is non-empty. The undo purge
            ' further down still runs even when it is empty.
            If TorlaBex.MeshCol.Count > 0 Then


                If name.Contains("Mesh") Then
                    If TorlaBex.VP3d.Children.Contains(TorlaBex.Model) Then
                        TorlaBex.VP3d.Children.Remove(TorlaBex.Model)
                    End If

                    If TorlaBex.MeshCol.Contains(name) Then
                        TorlaBex.MeshCol.Remove(name)
                    End If

                End If

                If name.Contains("3d") Then
                    If TorlaBex.MeshCol.Contains(name) Then

                        TorlaBex.VP3d.Children.Remove(DirectCast(TorlaBex.MeshCol(name), MeshItem).Out3dsModel3d)
                        TorlaBex.MeshCol.Remove(name)

                    End If
                End If

                RefreshMeshItemList()

                ' Selecting index 0 makes the first remaining mesh current. An empty list instead
                ' clears CurrentMeshName and resets MeshIndex to 0.
                If tscmbMeshlist.Items.Count > 0 Then
                    tscmbMeshlist.SelectedIndex = 0

                Else
                    tscmbMeshlist.Text = ""
                    TorlaBex.CurrentMeshName = ""
                    TorlaBex.MeshIndex = 0
                End If

                TorlaBex.changesmade = True

            End If

            If TorlaBex.UndoRedoBuffer.Count > 0 Then
                ' The undo buffer is walked from its last index down to 1, matching 1-based
                ' Collection indexing. Removing entry 5 before entry 3 means the lower indices
                ' still point at the same items. Any entry whose current, next or last object
                ' matches the deleted name is dropped, and UndoRedoBufferIndex is then moved to
                ' the new end of the buffer.
                For index = TorlaBex.UndoRedoBuffer.Count To 1 Step -1
                    If DirectCast(TorlaBex.UndoRedoBuffer(index), TorlaBex.undoItem).CurrentObjName = name Or DirectCast(TorlaBex.UndoRedoBuffer(index), TorlaBex.undoItem).NextObj = name Or DirectCast(TorlaBex.UndoRedoBuffer(index), TorlaBex.undoItem).LastObj = name Then
                        TorlaBex.UndoRedoBuffer.Remove(index)
                        TorlaBex.UndoRedoBufferIndex = TorlaBex.UndoRedoBuffer.Count

                    End If
                Next

            End If


        End If

    End Sub

    ''' <summary>
    ''' Both flags stay set for the whole rebuild, so selection changes caused by clearing and
    ''' refilling the combo box neither switch cameras nor record undo. The items follow the
    ''' enumeration order of CamCol.
    ''' </summary>
    Public Sub RefreshCamItemList()

        m_CamListIsRefreshing = True

        MuteUpdateCamIndexChangedUndo = True

        tscmbCamList.Items.Clear()
        For Each mcameraItem As CamItem In TorlaBex.CamCol
            tscmbCamList.Items.Add(mcameraItem.Name)
        Next

        MuteUpdateCamIndexChangedUndo = False

        m_CamListIsRefreshing = False

    End Sub

    Private Sub tscmbCamList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tscmbCamList.SelectedIndexChanged

        ' Guards against re-entry while RefreshCamItemList is repopulating the list.
        If m_CamListIsRefreshing Then
            Exit Sub
        End If

        Dim lastCamName As String
        Dim nextCamName As String

        ' The outgoing camera's name is read before SwithToCam changes CurrentCamName. The undo
        ' record needs both names.
        lastCamName = TorlaBex.CurrentCamName
        nextCamName = tscmbCamList.Text

        SwithToCam(nextCamName)

        ' Undo is recorded only for names that exist in CamCol and only when not muted.
        ' AddCamFromGUI and AddCamFromValues mute this path while they set the text, then record
        ' one undo entry themselves with True as the third argument.
        If TorlaBex.CamCol.Contains(nextCamName) = True Then
            If MuteUpdateCamIndexChangedUndo = False Then
                TorlaBex.UndoStoreCamSelection(lastCamName, nextCamName, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' An unknown name does nothing. For a known name, UpdateCurrentCamItem runs first with the
    ''' still-current name, so the outgoing camera's state is handled before CurrentCamName moves.
    ''' Swapping these steps would apply that call to the new camera instead.
    ''' </summary>
    Public Sub SwithToCam(ByVal CamName As String)

        If TorlaBex.CamCol.Contains(CamName) = True Then

            TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)

            TorlaBex.CurrentCamName = CamName

            TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)

            tscmbCamList.Text = TorlaBex.CurrentCamName

        End If

    End Sub

    Private Sub DeleteCamToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCamToolStripMenuItem.Click

        DeleteCam(tscmbCamList.Text, True)

    End Sub

    Public Sub DeleteCam(ByVal camName As String, Optional ByVal askToconfirm As Boolean = True)
        Dim result As DialogResult

        ' "Global Camera" can never be deleted, with or without confirmation.
        If camName <> "Global Camera" Then
            If askToconfirm = True Then
                result = MsgBox.Show("Do you really want to delete the current cam?" & vbCrLf & "This action can not be undone!", "Delete Camera", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If

            ' As in DeleteObj, result stays None when no confirmation is asked, and askToconfirm =
            ' False alone allows the delete.
            If result = Windows.Forms.DialogResult.OK Or askToconfirm = False Then
                If TorlaBex.CamCol.Contains(camName) = True Then

                    TorlaBex.CamCol.Remove(camName)
                    RefreshCamItemList()

                    If tscmbCamList.Items.Count > 0 Then
                        ' Setting SelectedIndex after the rebuild can raise SelectedIndexChanged.
                        ' With neither flag set, that handler switches to the first camera and
                        ' records an undo entry.
                        tscmbCamList.SelectedIndex = 0
                    Else
                        tscmbCamList.Text = ""
                        TorlaBex.CurrentCamName = ""
                        TorlaBex.CamIndex = 0
                    End If
                End If

                If TorlaBex.UndoRedoBuffer.Count > 0 Then
                    ' Same reverse walk as in DeleteObj. Entries whose LastCam or NextCam is the
                    ' deleted camera are removed so undo cannot switch to a camera that no longer
                    ' exists.
                    For index = TorlaBex.UndoRedoBuffer.Count To 1 Step -1
                        If DirectCast(TorlaBex.UndoRedoBuffer(index), TorlaBex.undoItem).LastCam = camName Or DirectCast(TorlaBex.UndoRedoBuffer(index), TorlaBex.undoItem).NextCam = camName Then
                            TorlaBex.UndoRedoBuffer.Remove(index)
                            TorlaBex.UndoRedoBufferIndex = TorlaBex.UndoRedoBuffer.Count
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    Private Sub AddCamToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddCamToolStripMenuItem.Click

        AddCamFromGUI()

    End Sub

    ''' <summary>
    ''' New cameras are named from the incremented CamIndex, so CamIndex 2 gives "Camera3". The
    ''' defaults passed in, in AddCamFromValues' parameter order, are position (0,0,-25), look-at
    ''' (0,0,0), lens (0,0), near 5, far 50000, FOV 35.489, roll 0 and aspect 1.
    ''' </summary>
    Public Sub AddCamFromGUI()
        'get cam settings
        TorlaBex.UpdateCurrentCamItem(TorlaBex.CurrentCamName)

        Dim lastCamName As String
        lastCamName = TorlaBex.CurrentCamName

        TorlaBex.CamIndex += 1
        TorlaBex.CurrentCamName = "Camera" & CStr(TorlaBex.CamIndex)
        TorlaBex.AddCamListItem(TorlaBex.CurrentCamName, 0, 0, -25.0, 0, 0, 0, 0, 0, 5.0, 50000.0, 35.489, 0, 1)

        RefreshCamItemList()

        ' The text is set while muted so the selection handler switches cameras without its own
        ' undo entry. The single entry recorded afterwards covers the whole add.
        MuteUpdateCamIndexChangedUndo = True

        tscmbCamList.Text = TorlaBex.CurrentCamName

        MuteUpdateCamIndexChangedUndo = False

        TorlaBex.UndoStoreCamSelection(lastCamName, tscmbCamList.Text, True)
    End Sub

    ''' <summary>
    ''' Works like AddCamFromGUI but takes every camera value as a parameter. It calls SwithToCam
    ''' directly, which applies UpdateCurrentCamItem to the outgoing camera as part of the switch.
    ''' </summary>
    Public Sub AddCamFromValues(Optional ByVal xpos As Double = 0, Optional ByVal ypos As Double = 0, Optional ByVal zpos As Double = -25.0, Optional ByVal lookxpos As Double = 0, Optional ByVal lookypos As Double = 0, Optional ByVal lookzpos As Double = 0, Optional ByVal lensX As Double = 0, Optional ByVal lensY As Double = 0, Optional ByVal Near As Double = 5.0, Optional ByVal Far As Double = 50000.0, Optional ByVal FOV As Double = 35.489, Optional ByVal Roll As Double = 0, Optional ByVal Aspect As Double = 1)

        Dim lastCamName As String

        lastCamName = TorlaBex.CurrentCamName
        TorlaBex.CamIndex += 1
        Dim camname As String
        camname = "Camera" & CStr(TorlaBex.CamIndex)
        TorlaBex.AddCamListItem(camname, xpos, ypos, zpos, lookxpos, lookypos, lookzpos, lensX, lensY, Near, Far, FOV, Roll, Aspect)

        RefreshCamItemList()

        MuteUpdateCamIndexChangedUndo = True
        SwithToCam(camname)
        tscmbCamList.Text = TorlaBex.CurrentCamName

        MuteUpdateCamIndexChangedUndo = False
        TorlaBex.UndoStoreCamSelection(lastCamName, tscmbCamList.Text, True)
    End Sub

    Private Sub numOpacity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numOpacity.ValueChanged
        UpdateTextureOpacity()


    End Sub

    ''' <summary>
    ''' numOpacity runs on a 0–255 scale and each brush opacity on 0–1. For example, 128 gives 128 /
    ''' 255 ≈ 0.502. The same value goes to the image brush, every mesh's wireframe brush, the video
    ''' brush and the mask brush, so they always share one opacity.
    ''' </summary>
    Public Sub UpdateTextureOpacity()

        TorlaBex.imgBrush.Opacity = Convert.ToDouble(numOpacity.Value / 255)

        For Each mmesh As MeshItem In TorlaBex.MeshCol
            mmesh.WireFrameBrush.Opacity = Convert.ToDouble(numOpacity.Value / 255)

        Next

        TorlaBex.VideoBrush.Opacity = Convert.ToDouble(numOpacity.Value / 255)
        TorlaBex.maskBrush.Opacity = Convert.ToDouble(numOpacity.Value / 255)
        TorlaBex.changesmade = True

    End Sub

    Private Sub DuplicateMeshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DuplicateMeshToolStripMenuItem.Click


        ' For a name containing "Mesh", the mesh list item and warp item are updated from the
        ' current state and the object is re-selected before cloning, so CloneCurrentMesh works
        ' from up-to-date data.
        If TorlaBex.CurrentMeshName.Contains("Mesh") Then

            TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)

            TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

            TorlaBex.CurrentMeshName = TorlaBex.CurrentMeshName

            TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

            TorlaBex.CloneCurrentMesh(TorlaBex.CurrentMeshName)

        End If
        ' Names containing "3d" are cloned through CloneCurrent3ds. The check reads
        ' CurrentMeshName again after the first branch has run.
        If TorlaBex.CurrentMeshName.Contains("3d") Then
            TorlaBex.CloneCurrent3ds(TorlaBex.CurrentMeshName)

        End If

        ' Opacity is re-applied after cloning so the new object's wireframe brush matches the
        ' numOpacity value.
        UpdateTextureOpacity()

    End Sub

    Private Sub OverlayObjectsDuringCalibrationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OverlayObjectsDuringCalibrationToolStripMenuItem.Click
        ' Checking the item also shows the marker overlay and ticks cbxMarkerOverlay. Unchecking
        ' only clears the flag and leaves the overlay as it is.
        TorlaBex.MarkerCalibrationOverlay3DScene = OverlayObjectsDuringCalibrationToolStripMenuItem.Checked

        If OverlayObjectsDuringCalibrationToolStripMenuItem.Checked = True Then
            TorlaBex.ShowMarkerOverlay()
            cbxMarkerOverlay.Checked = True
        End If
    End Sub

    Private Sub cbxBounds_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxBounds.Click

        Update3DBounds()

    End Sub

    Private Sub Update3DBounds()

        ' The flag follows the checkbox directly. Invalidate triggers a redraw so the bounds
        ' appear or vanish at once.
        TorlaBex.doDrawBounds = cbxBounds.Checked
        TorlaBex.changesmade = True
        TorlaBex.Invalidate()

    End Sub

    Private Sub cbxVertex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxVertex.Click

        UpdateVertex()

    End Sub

    ''' <summary>
    ''' In both branches doDrawVertexBounds ends up equal to the checkbox state, changesmade is set
    ''' and the view is redrawn.
    ''' </summary>
    Public Sub UpdateVertex()

        If cbxVertex.Checked = True Then
            TorlaBex.doDrawVertexBounds = True
            TorlaBex.changesmade = True
            TorlaBex.Invalidate()
        Else
            TorlaBex.doDrawVertexBounds = False
            TorlaBex.changesmade = True
            TorlaBex.Invalidate()
        End If

    End Sub

    Private Sub cbxVertexCross_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxVertexCross.Click

        UpdateVertexCross()

    End Sub

    ''' <summary>
    ''' Same pattern as UpdateVertex, applied to the vertex-cross flag.
    ''' </summary>
    Public Sub UpdateVertexCross()

        If cbxVertexCross.Checked = True Then
            TorlaBex.doDrawVertexCross = True
            TorlaBex.changesmade = True
            TorlaBex.Invalidate()
        Else
            TorlaBex.doDrawVertexCross = False
            TorlaBex.changesmade = True
            TorlaBex.Invalidate()
        End If

    End Sub

    Private Sub cbxBackFaceSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxBackFaceSelection.Click

        UpdateBackFace()

    End Sub

    ''' <summary>
    ''' Changes only how selection treats back faces. It neither sets changesmade nor redraws.
    ''' </summary>
    Private Sub UpdateBackFace()
        TorlaBex.BackfaceSelection = cbxBackFaceSelection.Checked

    End Sub

    Private Sub cbxOrigin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxOrigin.Click

        UpdateOrigin()

    End Sub

    ''' <summary>
    ''' Sets changesmade but does not call Invalidate, unlike the bounds and vertex toggles.
    ''' UpdateGrid and UpdateGizmo below do the same.
    ''' </summary>
    Private Sub UpdateOrigin()

        TorlaBex.ShowCenterGizmo = cbxOrigin.Checked
        TorlaBex.changesmade = True

    End Sub

    Private Sub cbxGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxGrid.Click

        UpdateGrid()

    End Sub

    Private Sub UpdateGrid()

        TorlaBex.ShowGridLines = cbxGrid.Checked
        TorlaBex.changesmade = True

    End Sub

    Private Sub cbxGizmo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxGizmo.Click

        UpdateGizmo()

    End Sub

    Private Sub UpdateGizmo()

        TorlaBex.ShowGizmo = cbxGizmo.Checked
        TorlaBex.changesmade = True

    End Sub

    Private Sub btnCalibrateMarker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalibrateMarker.Click

        ' Runs the recalibration, then puts the calibration controls in the same state as
        ' unchecking cbxCalibrationMode: FOV and live recalibration disabled, blend enabled, drag
        ' mode exited.
        TorlaBex.ExecuteRecalibration(True, False)

        cbxCalibrationMode.Checked = False
        cbxFOVReCall.Enabled = False
        cbxLiveReCal.Enabled = False
        numCalibrationBlend.Enabled = True

        ExitCalibrateDragMode(True)

    End Sub

    Private Sub btnDeleteAllMarkers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAllMarkers.Click

        DeleteAllMarkersDialog()

    End Sub

    Private Sub btnMarkerSnapToVertex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMarkerSnapToVertex.Click

        TorlaBex.SnapToNextVertex()

    End Sub

    Private Sub btnSnapToSelectedVertex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSnapToSelectedVertex.Click

        TorlaBex.SnapToSelectedVertex()

    End Sub

    Private Sub btnVertexSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVertexSel.Click

        ' The colour dialog opens 100 pixels right of and below the form's corner. Cancel leaves
        ' the colours and the button unchanged. OK passes the colour to both TorlaBex setters and
        ' shows it on the button.
        ColorDialog1.Location = New Drawing.Point(Me.Location.X + 100, Me.Location.Y + 100)
        If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            TorlaBex.SetVertexSelectedColor(ColorDialog1.Color)
            TorlaBex.SVertexSetColor(ColorDialog1.Color)

            btnVertexSel.BackColor = ColorDialog1.Color

        End If
    End Sub

    Private Sub btnSoftSelCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSoftSelCol.Click

        ColorDialog1.Location = New Drawing.Point(Me.Location.X + 100, Me.Location.Y + 100)
        If (ColorDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            TorlaBex.SetVertexSoftSelectedColor(ColorDialog1.Color)
            TorlaBex.SSoftWireSetColor(ColorDialog1.Color)

            btnSoftSelCol.BackColor = ColorDialog1.Color

        End If

    End Sub

    Private Sub RBCoarseMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBCoarseMode.Click

        SwitchCamInputMode()

    End Sub

    Private Sub RBFineMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBFineMode.Click

        SwitchCamInputMode()

    End Sub

    Private Sub RBFinestMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBFinestMode.Click

        SwitchCamInputMode()

    End Sub
    ''' <summary>
    ''' Sets the spin step for the nine camera controls (position, look-at, lens and FOV) to 0.1,
    ''' 0.01 or 0.001. If none of the three radio buttons is checked, the current increments stay.
    ''' </summary>
    Public Sub SwitchCamInputMode()

        If RBCoarseMode.Checked = True Then

            numCamX.Increment = 0.1D
            numCamY.Increment = 0.1D
            numCamZ.Increment = 0.1D

            numLookX.Increment = 0.1D
            numLookY.Increment = 0.1D
            numLookZ.Increment = 0.1D

            numLensX.Increment = 0.1D
            numLensY.Increment = 0.1D

            numCamFOV.Increment = 0.1D

        End If

        If RBFineMode.Checked = True Then
            numCamX.Increment = 0.01D
            numCamY.Increment = 0.01D
            numCamZ.Increment = 0.01D

            numLookX.Increment = 0.01D
            numLookY.Increment = 0.01D
            numLookZ.Increment = 0.01D

            numLensX.Increment = 0.01D
            numLensY.Increment = 0.01D

            numCamFOV.Increment = 0.01D

        End If

        If RBFinestMode.Checked = True Then
            numCamX.Increment = 0.001D
            numCamY.Increment = 0.001D
            numCamZ.Increment = 0.001D

            numLookX.Increment = 0.001D
            numLookY.Increment = 0.001D
            numLookZ.Increment = 0.001D

            numLensX.Increment = 0.001D
            numLensY.Increment = 0.001D

            numCamFOV.Increment = 0.001D

        End If

    End Sub


    Private Sub cbxMarkerSnap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxMarkerSnap.Click

        ' Only affects markers created after this point. The test-marker handler overrides it
        ' temporarily.
        TorlaBex.MarkerSnapOnCreation = cbxMarkerSnap.Checked

    End Sub

    Private Sub cbxCalibrationMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCalibrationMode.Click

        ' cmbCalMode is enabled on every click, whether calibration mode is turned on or off.
        cmbCalMode.Enabled = True

        ' Any marker-add mode is released before the calibration drag mode is entered or left.
        MarkerAddModeRelease()
        If cbxCalibrationMode.Checked = True Then
            EnterCalibrateDragMode()

            ' Entering calibration turns FOV recalibration on and unlocks the live option, while
            ' the blend value is locked. Leaving reverses this and also unticks the marker overlay
            ' checkbox.
            cbxFOVReCall.Checked = True
            cbxFOVReCall.Enabled = True
            cbxLiveReCal.Enabled = True
            numCalibrationBlend.Enabled = False

        Else
            ExitCalibrateDragMode(True)

            cbxMarkerOverlay.Checked = False

            cbxFOVReCall.Checked = False
            cbxFOVReCall.Enabled = False
            cbxLiveReCal.Enabled = False
            numCalibrationBlend.Enabled = True
        End If


    End Sub

    Private Sub cbxLiveReCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxLiveReCal.Click

        ' The flag simply follows the checkbox.
        TorlaBex.liveRecalibration = cbxLiveReCal.Checked

    End Sub

    ''' <summary>
    ''' The overlay checkbox is ticked and the overlay shown before the switch, so the markers are
    ''' visible as soon as drag mode starts.
    ''' </summary>
    Private Sub EnterCalibrateDragMode()
        cbxMarkerOverlay.Checked = True
        TorlaBex.ShowMarkerOverlay()

        TorlaBex.SwitchToCalibratePointsDragMode()

    End Sub


End Class
