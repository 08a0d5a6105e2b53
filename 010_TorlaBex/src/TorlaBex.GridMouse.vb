' Routes mouse input on the WPF grid inside this form into viewport editing: a press picks the
' tool state and records start points, a move turns pixel distances into edits, and the wheel
' steps camera depth or zoom. Press and move share state: Vp3DStartPoint and mouseStart are set on
' the press and set again on every move, so each move works on the distance since the previous
' event, and mouseIsPressed gates the move-time edits. emode, dmode, smode and the current mesh
' name choose which edit routine runs, while changesmade, exitwithsave and the dirty flags record
' that something changed. Results go into toolbox numeric controls, and UpdateSetZoomValue or
' UpdateSetXYOffset runs when isConnected is set.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    '=========== Imaging ===================

    '========= pan ============

    Private Vp3DStartPoint As System.Windows.Point

    ''' <summary>
    ''' Sets up a gesture on press. It runs marker-drag dimming, vertex gathering, marker picking by
    ''' hit test, tool selection on right press and rubberband start, in that order. It also seeds
    ''' the points that the move handler subtracts from.
    ''' </summary>
    Private Sub wpfgrid_PreviewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles wpfgrid.PreviewMouseDown
        ' Initial placement.
        Dim currentMousePos As System.Windows.Point = Mouse.GetPosition(wpfgrid)

        ' The handler is wired only to wpfgrid, so sender is the grid and this matches
        ' currentMousePos. It is kept as a separate WPF point because the move handler's gridDelta
        ' subtracts Vp3DStartPoint from a point taken the same way.
        Dim startPos As System.Windows.Point = e.GetPosition(CType(sender, IInputElement))

        Vp3DStartPoint = startPos

        '------- hide marker when dragging begins -------

        If emode = editmode.Calibrate3DMarkerDrag And e.LeftButton = MouseButtonState.Pressed Then
            'dim surrounding meshes to 10% and bright vid brush to 10%
            imgBrush.Opacity = 0.1#
            For Each itm As MeshItem In MeshCol
                itm.WireFrameBrush.Opacity = 0.1#
            Next
            VideoBrush.Opacity = 0.1#
            maskBrush.Opacity = 0.1#
            ' Dimming counts as a change, so changesmade is set even if the marker is never moved.
            changesmade = True
            doDrawMesh = False
            HideWire()
            doDrawVertexCross = False
            doDrawVertexBounds = False
        End If
        '--------------------------------------------

        If e.ChangedButton = MouseButton.Left Then
            ' This runs before the rubberband is restarted further down, so it works on whatever
            ' selection state exists at the moment of the press.
            If dmode = drawmode.mesh Or dmode = drawmode.ffd Then
                GetAllVertsInSelectionRegion(VP3d)
            End If
        End If

        If e.ChangedButton = MouseButton.Left Then
            ' Hit testing the overlay viewport at the press point gives the topmost visual there.
            ' If that visual is a marker's sphere, the marker is selected by name in the toolbox
            ' combo box. Clicks on empty space, or on anything else, leave the selection as it
            ' was.
            Dim hitTestResult3 As RayMeshGeometry3DHitTestResult
            hitTestResult3 = VisualTreeHelper.HitTest(VP3dOverlay, startPos)
            If hitTestResult3 IsNot Nothing Then
                For Each MItem As MarkerItem In MarkerCol
                    If hitTestResult3.VisualHit Is MItem.SphereVisual Then
                        toolbox.cmbMarker.SelectedItem = MItem.Name
                    End If
                Next
            End If

        End If

        ' This tests the right button's state rather than ChangedButton, so a left press while the
        ' right button is already held also enters this block. Each case sets the Forms and WPF
        ' cursors for the current emode. Most cases also check the single toolbox button that
        ' matches that mode and uncheck the other eight.
        If e.RightButton = MouseButtonState.Pressed Then

            Select Case emode
                Case editmode.rotation
                    CurrentCursor = curRotate
                    host.Cursor = CurrentCursor
                    VP3d.Cursor = WPFCurRotate
                    VP3dOverlay.Cursor = WPFCurRotate
                    ' The name tests are case-sensitive String.Contains checks. A name holding
                    ' both "Mesh" and "3d" would start both kinds of rotation.
                    If CurrentMeshName.Contains("Mesh") Then
                        If dmode = drawmode.obj Then
                            Edit_Start_Rotate_Entire_Mesh()
                        End If
                        ' Because of this If/Else, every draw mode other than ffd reaches
                        ' Edit_Start_Rotate_Mesh, obj included. So in obj mode both the whole-mesh
                        ' start and the mesh start run.
                        If dmode = drawmode.ffd Then
                            Edit_Start_Rotate_FFD()
                        Else
                            Edit_Start_Rotate_Mesh()
                        End If
                    End If

                    If CurrentMeshName.Contains("3d") And dmode = drawmode.obj Then
                        Edit_Start_Rotate_3D_Obj()
                    End If
                    If CurrentMeshName.Contains("3d") And dmode = drawmode.mesh Then
                        Edit_Start_Rotate_3D_Mesh()
                    End If

                ' Unlike the rotation case, this case and the ones after it set host.Cursor only
                ' after the Select ends.
                Case editmode.position
                    CurrentCursor = curMove
                    VP3d.Cursor = WPFCurMove
                    VP3dOverlay.Cursor = WPFCurMove
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = True
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False
                Case editmode.positionUV
                    CurrentCursor = curMove
                    VP3d.Cursor = WPFCurMove
                    VP3dOverlay.Cursor = WPFCurMove
                    toolbox.UVToolStripButton16.Checked = True
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False
                Case editmode.scale
                    CurrentCursor = curScale
                    VP3d.Cursor = WPFCurScale
                    VP3dOverlay.Cursor = WPFCurScale
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = True
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False

                Case editmode.drag
                    CurrentCursor = curDrag
                    VP3d.Cursor = WPFCurDrag
                    VP3dOverlay.Cursor = WPFCurDrag
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = True

                Case editmode.zoom
                    CurrentCursor = curZoom
                    VP3d.Cursor = WPFCurZoom
                    VP3dOverlay.Cursor = WPFCurZoom
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = True
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False

                Case editmode.mask
                    CurrentCursor = curMask
                    VP3d.Cursor = WPFCurMask
                    VP3dOverlay.Cursor = WPFCurMask
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = True
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False

                Case editmode.maskfill
                    CurrentCursor = curMaskFill
                    VP3d.Cursor = WPFCurMaskFill
                    VP3dOverlay.Cursor = WPFCurMaskFill
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = True
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False

                Case editmode.maskdelete
                    CurrentCursor = curMaskDelete
                    VP3d.Cursor = WPFCurMaskDelete
                    VP3dOverlay.Cursor = WPFCurMaskDelete
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = True
                    toolbox.PanToolStripButton8.Checked = False
            End Select
            ' Setting smode to edit here means the rubberband check below fails for this same
            ' press. It also fails for later left presses until something sets smode back to
            ' selection.
            Me.Cursor = CurrentCursor
            smode = selectmode.edit
            host.Cursor = CurrentCursor
        End If

        ' The rubberband starts only in selection mode and only for the four transform modes.
        ' Coordinates are rounded to integers for selectionArea.
        If e.ChangedButton = MouseButton.Left Then
            'Begin rubberbanding vertexes selection area
            If smode = selectmode.selection And (emode = editmode.position Or emode = editmode.rotation Or emode = editmode.scale Or emode = editmode.positionUV) Then
                selectionArea.Start(CInt(currentMousePos.X), CInt(currentMousePos.Y))
            End If
        End If
        ' The move handler reads this flag to decide whether drag edits apply.
        mouseIsPressed = True

        ' Seeding mouseStart with the rounded press point makes the first move's delta measure
        ' from where the button went down.
        mouseStart.X = CInt(currentMousePos.X)
        mouseStart.Y = CInt(currentMousePos.Y)

    End Sub


    ''' <summary>
    ''' Handles the wheel in two separate ways. Outside the mask-painting modes, with isWarp3D and
    ''' advMode set, it moves camera Z. In zoom mode with Ctrl held, it changes Zfactor. The two
    ''' blocks are independent, so both can act on one notch.
    ''' </summary>
    Private Sub wpfgrid_PreviewMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles wpfgrid.PreviewMouseWheel

        ' Mask and mask-delete modes never move the camera from the wheel. Mask fill is not
        ' excluded here.
        If emode <> editmode.mask And emode <> editmode.maskdelete Then
            If isWarp3D = True Then

                If advMode = True Then
                    ' The wire is muted and refreshed before the camera value changes.
                    MuteWire3ds = True
                    MuteWireVisual3ds = True
                    UpdateWire()
                    If FineTune = True Then
                        ' With the usual 120 per notch, one notch adds 0.01 in fine mode and 0.12
                        ' otherwise. The result is held within the NumericUpDown's
                        ' Minimum and Maximum.
                        toolbox.numCamZ.Value = Math.Max(toolbox.numCamZ.Minimum, Math.Min(toolbox.numCamZ.Maximum, toolbox.numCamZ.Value + CDec(e.Delta / 12000)))
                    Else
                        toolbox.numCamZ.Value = Math.Max(toolbox.numCamZ.Minimum, Math.Min(toolbox.numCamZ.Maximum, toolbox.numCamZ.Value + CDec(e.Delta / 1000)))
                    End If

                End If
            End If
        End If

        ' With the usual 120 per notch, one notch changes Zfactor by 0.06. A step that would leave
        ' the range 1 to 99 is dropped whole rather than clamped; for example, at 98.98 an upward
        ' notch would give 99.04, so nothing changes. changesmade and exitwithsave are still set
        ' in that case.
        If emode = editmode.zoom And ctrlIsPressed = True And FineTune = False Then
            If Zfactor + (e.Delta / 2000) >= 1 And Zfactor + (e.Delta / 2000) <= 99 Then
                Zfactor += (e.Delta / 2000)
                ' The toolbox control mirrors Zfactor, and it is pushed out only while isConnected
                ' is set. zoomdirty records the change either way.
                toolbox.numZoom.Value = CDec(Zfactor)
                If isConnected = True Then
                    UpdateSetZoomValue()
                End If
                zoomdirty = True
            End If
            changesmade = True
            exitwithsave = True

        End If
        ' Same rules as the coarse block above, with a finer divisor.
        If emode = editmode.zoom And ctrlIsPressed = True And FineTune = True Then
            ' In fine mode one notch adds 0.012.
            If Zfactor + (e.Delta / 10000) >= 1 And Zfactor + (e.Delta / 10000) <= 99 Then
                Zfactor += (e.Delta / 10000)
                toolbox.numZoom.Value = CDec(Zfactor)
                If isConnected = True Then
                    UpdateSetZoomValue()
                End If
                zoomdirty = True
            End If
            changesmade = True
            exitwithsave = True

        End If
    End Sub

    ''' <summary>
    ''' Turns pointer motion into edits. The crosshair always follows the pointer. Marker-drag
    ''' calibration takes over the event and exits early. Otherwise it stretches the rubberband,
    ''' pans the camera with the middle button, and, while mouseIsPressed is set, applies left-drag
    ''' offset or zoom or a right-drag transform by edit mode.
    ''' </summary>
    Private Sub wpfgrid_PreviewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles wpfgrid.PreviewMouseMove
        Dim currentMousePos As System.Windows.Point = Mouse.GetPosition(wpfgrid)

        ' The crosshair moves before any early exit, so it tracks the pointer in every mode.
        wpfCrossHair.Position(currentMousePos)

        '------- lets test rubberband areas ------
        If emode = editmode.Calibrate3DMarkerDrag And e.LeftButton = MouseButtonState.Pressed Then
            ' While the left button is held in marker-drag calibration, the marker's screen
            ' position follows the pointer in raw pixels. The overlay is redrawn on every move.
            ' The early exit skips camera panning, drag edits and the reset of Vp3DStartPoint, so
            ' later pans measure from the last point seen before calibration took over.
            toolbox.numMarkerScreenX.Value = CDec(currentMousePos.X)
            toolbox.numMarkerScreenY.Value = CDec(currentMousePos.Y)
            UpdateMarkerOverlayImage()
            If liveRecalibration = True Then
                Dim confirmbeforerecal As Boolean = True
                ' With live recalibration on, a recalibration runs on every mouse move, with its
                ' first argument set to True.
                ExecuteRecalibration(confirmbeforerecal, False)
            End If
            Exit Sub
        ElseIf smode = selectmode.selection And e.MiddleButton = MouseButtonState.Released Then
            ' Stretching is skipped while the middle button is held, so a middle-button pan does
            ' not also resize the selection. It runs even when no rubberband was started on the
            ' press.
            selectionArea.Stretch(CInt(currentMousePos.X), CInt(currentMousePos.Y))
        End If

        '------------------------------------
        Dim currentPosition As System.Windows.Point = e.GetPosition(CType(sender, IInputElement))
        ' Vp3DStartPoint is reset at the end of each move, so this is the distance since the
        ' previous move event, not since the press.
        Dim gridDelta As System.Windows.Point = currentPosition - Vp3DStartPoint
        Dim x, y As Double
        ' Alt plus middle drag moves only the camera position. Dragging right lowers numCamX and
        ' dragging down raises numCamY. For a 20 pixel step right, camera X drops by 2 normally or
        ' 0.04 in fine mode.
        If m_altpressed = True And e.MiddleButton = MouseButtonState.Pressed Then
            If isWarp3D Then
                If advMode = True Then
                    MuteWire3ds = True
                    MuteWireVisual3ds = True
                    UpdateWire()
                    If FineTune = True Then
                        x = gridDelta.X / 500
                        y = gridDelta.Y / 500
                        toolbox.numCamX.Value -= x
                        toolbox.numCamY.Value += y
                    Else
                        toolbox.numCamX.Value -= (gridDelta.X / 10)
                        toolbox.numCamY.Value += (gridDelta.Y / 10)
                    End If
                End If
            End If
        End If
        ' Middle drag without Alt shifts camera and look values by the same amount on both axes.
        ' For example, 150 pixels right lowers numCamX and numLookX by 1 each, or by 0.15 in fine
        ' mode. This branch sets the mute flags but does not call UpdateWire.
        If m_altpressed = False And e.MiddleButton = MouseButtonState.Pressed Then
            If isWarp3D Then
                If advMode = True Then
                    MuteWire3ds = True
                    MuteWireVisual3ds = True
                    If FineTune = True Then
                        toolbox.numCamX.Value -= (gridDelta.X / 1000)
                        toolbox.numCamY.Value += (gridDelta.Y / 1000)
                        toolbox.numLookX.Value -= (gridDelta.X / 1000)
                        toolbox.numLookY.Value += (gridDelta.Y / 1000)
                    Else
                        toolbox.numCamX.Value -= (gridDelta.X / 150)
                        toolbox.numCamY.Value += (gridDelta.Y / 150)
                        toolbox.numLookX.Value -= (gridDelta.X / 150)
                        toolbox.numLookY.Value += (gridDelta.Y / 150)
                    End If
                End If
            End If
        End If
        Vp3DStartPoint = currentPosition

        ' mouseStart holds rounded coordinates and is replaced on each move. So xOffsetMovement
        ' and yOffsetMovement are per-event pixel steps, measured from the previous rounded point.
        If mouseIsPressed = True Then
            Dim xOffsetMovement As Double = currentMousePos.X - mouseStart.X
            Dim yOffsetMovement As Double = currentMousePos.Y - mouseStart.Y
            mouseStart.X = CInt(currentMousePos.X)
            mouseStart.Y = CInt(currentMousePos.Y)

            If e.LeftButton = MouseButtonState.Pressed Then
                ' A left drag in drag mode pans the image offset at 1/2000 per pixel. Screen Y
                ' grows downward, so YOffset is decreased to make upward motion positive; 100
                ' pixels up adds 0.05. Each axis is dropped on its own if its step would leave -1
                ' to 1.
                If isMaskMode = False And emode = editmode.drag Then
                    If XOffset + (xOffsetMovement / 2000) >= -1 And XOffset + (xOffsetMovement / 2000) <= 1 Then
                        XOffset += (xOffsetMovement / 2000)
                        toolbox.numXOff.Value = CDec(XOffset)
                        If isConnected = True Then
                            UpdateSetXYOffset()
                        End If
                        offsetdirty = True
                    End If
                    If YOffset - (yOffsetMovement / 2000) >= -1 And YOffset - (yOffsetMovement / 2000) <= 1 Then
                        YOffset -= (yOffsetMovement / 2000)
                        toolbox.numYOff.Value = CDec(YOffset)
                        If isConnected = True Then
                            UpdateSetXYOffset()
                        End If
                        offsetdirty = True
                    End If

                    changesmade = True
                    exitwithsave = True
                    ' Leaving here skips the right-button edits and the doUpdateMorph check for
                    ' this event.
                    Exit Sub
                ElseIf isMaskMode = False And emode = editmode.zoom Then
                    If Zfactor - (yOffsetMovement / 2000) >= 1 And Zfactor - (yOffsetMovement / 2000) <= 99 Then
                        Zfactor -= (yOffsetMovement / 2000)
                        toolbox.numZoom.Value = CDec(Zfactor)
                        If isConnected = True Then
                            UpdateSetZoomValue()
                        End If
                        zoomdirty = True
                    End If
                End If
            End If
            ' A right drag picks the edit routine from emode, then dmode, then whether the current
            ' name contains "Mesh" or "3d". The routines receive the per-event pixel steps. The
            ' cursor cases re-apply the cursors set on press, and all cases end by marking the
            ' session as changed.
            If e.RightButton = MouseButtonState.Pressed Then
                Select Case emode
                    Case editmode.position
                        If dmode = drawmode.obj And CurrentMeshName.Contains("Mesh") Then
                            Edit_Move_Entire_Mesh(xOffsetMovement, yOffsetMovement)
                        End If
                        If dmode = drawmode.ffd And CurrentMeshName.Contains("Mesh") Then
                            Edit_Move_FFD(xOffsetMovement, yOffsetMovement)
                        End If
                        If dmode = drawmode.mesh Then
                            If CurrentMeshName.Contains("3d") Then
                                Edit_Move_3D_Mesh(xOffsetMovement, yOffsetMovement)
                            End If
                            If CurrentMeshName.Contains("Mesh") Then
                                Edit_Move_Mesh(xOffsetMovement, yOffsetMovement)
                            End If
                        End If
                        If dmode = drawmode.obj AndAlso CurrentMeshName.Contains("3d") Then
                            Edit_Move_3D_Obj(xOffsetMovement, yOffsetMovement)

                        End If
                        changesmade = True

                    Case editmode.positionUV
                        If dmode = drawmode.mesh Then
                            If CurrentMeshName.Contains("3d") Then
                                Edit_Move_UV_3D(xOffsetMovement, yOffsetMovement)
                            End If
                        End If
                        ' This Mesh branch runs whatever the draw mode is, unlike the 3d branch
                        ' above it, which needs mesh mode.
                        If CurrentMeshName.Contains("Mesh") Then
                            Edit_Move_UV_Mesh(xOffsetMovement, yOffsetMovement)
                        End If
                        changesmade = True

                    Case editmode.scale
                        CurrentCursor = curScale
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurScale
                        VP3dOverlay.Cursor = WPFCurScale
                        If CurrentMeshName.Contains("Mesh") Then

                            If dmode = drawmode.obj Then
                                Edit_Scale_Entire_Mesh(xOffsetMovement, yOffsetMovement)
                            End If
                            If dmode = drawmode.ffd Then
                                Edit_Scale_FFD(xOffsetMovement, yOffsetMovement)
                            End If
                            If dmode = drawmode.mesh Then
                                ' The current mesh is looked up by name in MeshCol, and its type
                                ' picks the scaling routine. Dome-master and sphere-map meshes
                                ' share one routine. Any other type gets no mesh-mode scaling.
                                Select Case CType(MeshCol.Item(CurrentMeshName), MeshItem).Type
                                    Case Meshtypes.CircularDomeMaster
                                        Edit_Scale_Mesh_Init(xOffsetMovement, yOffsetMovement)
                                    Case Meshtypes.CircularSphereMap
                                        Edit_Scale_Mesh_Init(xOffsetMovement, yOffsetMovement)
                                    Case Meshtypes.FFDMesh
                                        Edit_Scale_Mesh_FFDMesh(xOffsetMovement, yOffsetMovement)
                                End Select

                            End If
                        End If
                        If CurrentMeshName.Contains("3d") And dmode = drawmode.obj Then
                            Edit_Scale_3D_Obj(xOffsetMovement, yOffsetMovement)
                        End If
                        If CurrentMeshName.Contains("3d") And dmode = drawmode.mesh Then
                            Edit_Scale_3D_Mesh(xOffsetMovement, yOffsetMovement)
                        End If

                    Case editmode.rotation
                        CurrentCursor = curRotate
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurRotate
                        VP3dOverlay.Cursor = WPFCurRotate

                        If CurrentMeshName.Contains("Mesh") Then
                            If dmode = drawmode.obj Then
                                Edit_Rotate_Entire_Mesh(xOffsetMovement, yOffsetMovement)
                            End If
                            ' As on press, every draw mode other than ffd reaches
                            ' Edit_Rotate_Mesh, so obj mode runs both it and the whole-mesh
                            ' rotation.
                            If dmode = drawmode.ffd Then
                                Edit_Rotate_FFD(xOffsetMovement, yOffsetMovement)
                            Else
                                Edit_Rotate_Mesh(xOffsetMovement, yOffsetMovement)
                            End If
                        End If

                        If CurrentMeshName.Contains("3d") And dmode = drawmode.obj Then
                            Edit_Rotate_3D_Obj(xOffsetMovement, yOffsetMovement)
                        End If
                        If CurrentMeshName.Contains("3d") And dmode = drawmode.mesh Then
                            Edit_Rotate_3D_Mesh(xOffsetMovement, yOffsetMovement)
                        End If
                    Case editmode.mask
                        CurrentCursor = curMask
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurMask
                        VP3dOverlay.Cursor = WPFCurMask

                    Case editmode.zoom
                        CurrentCursor = curZoom
                        host.Cursor = CurrentCursor

                        VP3d.Cursor = WPFCurZoom
                        VP3dOverlay.Cursor = WPFCurZoom

                    Case editmode.maskdelete
                        CurrentCursor = curMaskDelete
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurMaskDelete
                        VP3dOverlay.Cursor = WPFCurMaskDelete

                    Case editmode.maskfill
                        CurrentCursor = curMaskFill
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurMaskFill
                        VP3dOverlay.Cursor = WPFCurMaskFill
                    Case editmode.drag
                        CurrentCursor = curDrag
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurDrag
                        VP3dOverlay.Cursor = WPFCurDrag
                End Select
                changesmade = True
                exitwithsave = True
            End If
        End If
        ' doUpdateMorph is a one-shot request that is turned into changesmade on the next move
        ' that gets this far. Moves that exit early leave it pending.
        If doUpdateMorph = True Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

End Class
