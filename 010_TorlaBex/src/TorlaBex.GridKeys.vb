' Translates keyboard input on the WPF grid into editor actions. PreviewKeyDown runs up to four
' independent checks in sequence: Escape cancels an export, X/Y/Z toggle axis locks, a
' no-Shift/no-Control block handles tool, mode and nudge keys, and Shift and Control blocks handle
' modified arrows and shortcuts. Arrow directions pass through the SWAPXY, INVX and INVY flags
' before the matching Up/Down/Left/Right helper is chosen. PreviewKeyUp finishes what KeyDown
' starts: it clears the Alt and Control flags, records pending zoom and mesh undo snapshots, and
' runs the Alt+arrow actions on release.
Option Strict Off
Imports System.Windows
Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Arrow remapping flags. SWAPXY makes vertical arrows drive the horizontal helpers and the
    ''' reverse. INVX and INVY flip the direction of whichever helper is chosen, so the keys can
    ''' still match the screen when the grid is shown rotated or mirrored.
    ''' </summary>
    Public SWAPXY As Boolean
    Public INVX As Boolean
    Public INVY As Boolean

    ''' <summary>
    ''' Set in KeyDown whenever Alt is among the modifiers, and cleared in KeyUp when an Alt key is
    ''' released. While it is true, KeyUp treats arrow releases as Alt+arrow commands.
    ''' </summary>
    Dim m_altpressed As Boolean

    ''' <summary>
    ''' No branch sets e.Handled, so every key still travels on to the focused element after these
    ''' actions run. The blocks below are separate Ifs rather than ElseIfs, so one key press can
    ''' trigger more than one of them.
    ''' </summary>
    Private Sub wpfgrid_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles wpfgrid.PreviewKeyDown

        ' Escape cancels a running export with any modifiers held. It raises StopExporting, turns
        ' the toolbox controls back on and hides the progress UI. When neither Shift nor Control
        ' is held, Escape also reaches the Case further down and clears the selection there.
        If e.Key = Input.Key.Escape Then
            StopExporting = True
            toolbox.TabControl1.Enabled = True
            toolbox.MenuStrip1.Enabled = True
            toolbox.ToolStrip1.Enabled = True
            toolbox.ProgressBar1.Visible = False
            toolbox.Panel1.SendToBack()

        End If
        ' With Option Strict Off, the masked enum value converts to Boolean, so any nonzero Alt
        ' bit counts as True.
        If (Input.Keyboard.Modifiers And Input.ModifierKeys.Alt) Then
            m_altpressed = True
        End If

        ' The X and Y toggles skip only when Control is held, so Ctrl+Y does nothing here and the
        ' Control block handles it as Redo. With Shift held they still toggle.
        If ((Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = 0) Then
            If e.Key = Input.Key.X Then
                If toolbox.X_ToolStripButton.Checked = True Then
                    toolbox.X_ToolStripButton.Checked = False
                    Xpressed = False
                Else
                    toolbox.X_ToolStripButton.Checked = True
                    Xpressed = True
                End If

            End If
        End If

        If ((Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = 0) Then
            If e.Key = Input.Key.Y Then
                If toolbox.Y_ToolStripButton.Checked = True Then
                    toolbox.Y_ToolStripButton.Checked = False
                    Ypressed = False
                Else
                    toolbox.Y_ToolStripButton.Checked = True
                    Ypressed = True
                End If

            End If
        End If

        ' The Z axis lock applies only in Warp3D mode. Outside that mode the Z key has no effect
        ' here, and Ctrl+Z is handled below as Undo.
        If ((Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = 0) Then
            If e.Key = Input.Key.Z Then
                If isWarp3D = True Then
                    If toolbox.Z_ToolStripButton.Checked = True Then
                        toolbox.Z_ToolStripButton.Checked = False
                        Zpressed = False
                    Else
                        toolbox.Z_ToolStripButton.Checked = True
                        Zpressed = True
                    End If
                End If
            End If
        End If


        ' NO modifiers


        If (Not Input.Keyboard.Modifiers And Input.ModifierKeys.Shift) <> 0 AndAlso (Not Input.Keyboard.Modifiers And Input.ModifierKeys.Control) <> 0 Then
            ' Not binds more tightly than And, so each test is (Not Modifiers) And flag, which is
            ' nonzero only when that flag is absent. The block therefore runs when neither Shift
            ' nor Control is held. Alt is not tested, but with Alt down WPF reports e.Key as
            ' Key.System, so these cases do not match.
            Select Case e.Key
                ' Digit keys 1 to 8 choose the edit tool. Each case sets the WinForms cursor on
                ' the form and host, sets the matching WPF cursor on both 3D viewport layers, and
                ' checks exactly one of the nine toolbox buttons so the toolbar mirrors the
                ' keyboard choice.
                Case Input.Key.D1
                    CurrentCursor = curMove
                    Cursor = CurrentCursor
                    emode = editmode.position
                    host.Cursor = CurrentCursor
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
                Case Input.Key.D2
                    CurrentCursor = curRotate
                    Cursor = CurrentCursor
                    emode = editmode.rotation
                    host.Cursor = CurrentCursor
                    VP3d.Cursor = WPFCurRotate
                    VP3dOverlay.Cursor = WPFCurRotate
                    toolbox.UVToolStripButton16.Checked = False
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = True
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = False
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False
                Case Input.Key.D3
                    CurrentCursor = curScale
                    Cursor = CurrentCursor
                    emode = editmode.scale
                    host.Cursor = CurrentCursor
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
                ' Key 4 selects drag mode, and the toolbox button that reflects it is
                ' PanToolStripButton8.
                Case Input.Key.D4
                    CurrentCursor = curDrag
                    Cursor = CurrentCursor
                    emode = editmode.drag
                    host.Cursor = CurrentCursor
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
                Case Input.Key.D5
                    CurrentCursor = curZoom
                    Cursor = CurrentCursor
                    emode = editmode.zoom
                    host.Cursor = CurrentCursor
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
                ' Keys 6 to 8 are the mask brushes: paint, flood fill and erase. When isConnected
                ' is set, the chosen brush name is also passed to UpdateBrushMode as "Mask",
                ' "Fill" or "Delete".
                Case Input.Key.D6
                    CurrentCursor = curMask
                    Cursor = CurrentCursor
                    emode = editmode.mask
                    host.Cursor = CurrentCursor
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
                    ' Keys 6 and 8 refresh MaskCanvas with UpdateBrushmode. Key 7 only sends its
                    ' brush name.
                    MaskCanvas.UpdateBrushmode()
                    If isConnected = True Then
                        UpdateBrushMode("Mask")
                    End If
                Case Input.Key.D7
                    CurrentCursor = curMaskFill
                    Cursor = CurrentCursor
                    emode = editmode.maskfill
                    host.Cursor = CurrentCursor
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
                    If isConnected = True Then
                        UpdateBrushMode("Fill")
                    End If
                Case Input.Key.D8
                    CurrentCursor = curMaskDelete
                    Cursor = CurrentCursor
                    emode = editmode.maskdelete
                    host.Cursor = CurrentCursor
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
                    MaskCanvas.UpdateBrushmode()
                    If isConnected = True Then
                        UpdateBrushMode("Delete")
                    End If
                ' Space toggles MEELDSVIDEO between Play and Pause. MEELisPlaying records which
                ' call was made last, so the next press issues the other one.
                Case Input.Key.Space
                    If MEELisPlaying = True Then
                        MEELisPlaying = False
                        MEELDSVIDEO.Pause()
                    Else
                        MEELisPlaying = True
                        MEELDSVIDEO.Play()
                    End If
            Case Input.Key.F1
                Help.Show()
                Help.Focus()
                Case Input.Key.F3
                    ' F3 switches between the textured view and the grid view, depending on
                    ' isWireframe.
                    If isWireframe = True Then
                        ShowTexture()
                    Else
                        ShowGrid()
                    End If

                Case Input.Key.F4
                    ' F4 flips wire display, and F5 flips between mask mode and texture mode. Both
                    ' set changesmade so the new state is picked up.
                    If isShowwire = True Then
                        isShowwire = False
                        changesmade = True
                    Else
                        isShowwire = True
                        changesmade = True
                    End If
                Case Input.Key.F5
                    If isMaskMode = True Then
                        TextureMode()
                        changesmade = True
                    Else
                        MaskMode()
                        changesmade = True
                    End If


                Case Input.Key.T
                    toolbox.Show()
                    toolbox.Focus()
                ' H hides both the toolbox and RemoteList. T shows only the toolbox again.
                Case Input.Key.H

                    toolbox.Hide()
                    RemoteList.Hide()

                ' M switches to edit selection with the standard SizeAll cursor. Unlike key 1, it
                ' does not touch the WPF viewport cursors or the toolbox buttons.
                Case Input.Key.M
                    smode = selectmode.edit
                    CurrentCursor = Cursors.SizeAll
                    emode = editmode.position
                    Cursor = CurrentCursor

                ' O, F and E choose the draw mode: object, FFD or mesh. ToolStripButton13, 14 and
                ' 15 stand for FFD, mesh and object respectively, and only the matching one is
                ' left checked.
                Case Input.Key.O

                    dmode = drawmode.obj
                    toolbox.ToolStripButton13.Checked = False
                    toolbox.ToolStripButton14.Checked = False
                    toolbox.ToolStripButton15.Checked = True


                Case Input.Key.F

                    dmode = drawmode.ffd
                    toolbox.ToolStripButton13.Checked = True
                    toolbox.ToolStripButton14.Checked = False
                    toolbox.ToolStripButton15.Checked = False


                Case Input.Key.E

                    dmode = drawmode.mesh
                    toolbox.ToolStripButton13.Checked = False
                    toolbox.ToolStripButton14.Checked = True
                    toolbox.ToolStripButton15.Checked = False


                ' BypassZoomTexture is cleared after the wire/texture toggle, so a later redraw
                ' does not skip the zoomed texture.
                Case Input.Key.G
                    ToggleWireTexture()
                    BypassZoomTexture = False
                    changesmade = True

                ' R resets the offsets of every selected mesh point to zero, but only in mesh draw
                ' mode. changesmade and exitwithsave are still raised in other modes.
                Case Input.Key.R
                    If dmode = drawmode.mesh Then
                        ' Both loops include their upper bound, so the grid holds (ResolutionX+1)
                        ' x (ResolutionY+1) points. For example, a resolution of 4 x 3 scans 5 x 4
                        ' = 20 points.
                        For x = 0 To ResolutionX
                            For y = 0 To ResolutionY
                                If OutP(x, y).selected = True Then
                                    OutP(x, y).xoffset = 0
                                    OutP(x, y).yoffset = 0
                                    ' When connected, each reset point is sent on its own with its
                                    ' new zero offsets.
                                    If isConnected = True Then
                                        UpdateOutP(x, y, OutP(x, y).xoffset, OutP(x, y).yoffset)
                                    End If

                                End If
                            Next y
                        Next x

                    End If


                    changesmade = True
                    exitwithsave = True
                Case Input.Key.D
                    DeactivateSelectedMeshPoint()
                    changesmade = True
                    exitwithsave = True
                ' Outside object mode, the arrows nudge through the direction helpers. In object
                ' mode they move the camera instead, and only when Warp3D and advanced mode are
                ' both on. In every case the edit is marked as changed and needing a save on exit.
                Case Input.Key.Up
                    If dmode <> drawmode.obj Then
                        ' Up-arrow trace: with SWAPXY False and INVY False it calls UpKey. With
                        ' SWAPXY True and INVY False it calls RightKey. With SWAPXY True and INVY
                        ' True it calls LeftKey.
                        If SWAPXY = False Then
                            If INVY = False Then
                                UpKey()
                            Else
                                DownKey()
                            End If
                        Else
                            If INVY = False Then
                                RightKey()
                            Else
                                LeftKey()
                            End If
                        End If

                    End If
                    If dmode = drawmode.obj Then

                        ' Each arrow press moves the camera spin box by 0.1: Up and Down change
                        ' numCamY, while Left and Right change numCamX.
                        If isWarp3D = True And advMode = True Then
                            toolbox.numCamY.Value += 0.1
                        End If

                    End If
                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Down
                    If dmode <> drawmode.obj Then
                        If SWAPXY = False Then
                            If INVY = False Then
                                DownKey()
                            Else
                                UpKey()
                            End If
                        Else
                            If INVY = False Then
                                LeftKey()
                            Else
                                RightKey()
                            End If
                        End If

                    End If
                    If dmode = drawmode.obj Then
                        If isWarp3D = True And advMode = True Then
                            toolbox.numCamY.Value -= 0.1
                        End If

                    End If
                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Left
                    If dmode <> drawmode.obj Then
                        If SWAPXY = False Then
                            If INVX = False Then
                                LeftKey()
                            Else
                                RightKey()
                            End If
                        Else
                            ' Under SWAPXY, the horizontal arrows drive the vertical helpers and
                            ' are still flipped by INVX. For example, with INVX False, Left calls
                            ' DownKey.
                            If INVX = False Then
                                DownKey()
                            Else
                                UpKey()
                            End If
                        End If

                    End If

                    If dmode = drawmode.obj Then
                        If isWarp3D = True And advMode = True Then
                            toolbox.numCamX.Value -= 0.1
                        End If

                    End If

                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Right
                    If dmode <> drawmode.obj Then
                        If SWAPXY = False Then
                            If INVX = False Then
                                RightKey()
                            Else
                                LeftKey()
                            End If
                        Else
                            If INVX = False Then
                                UpKey()
                            Else
                                DownKey()
                            End If
                        End If

                    End If
                    If dmode = drawmode.obj Then
                        If isWarp3D = True And advMode = True Then
                            toolbox.numCamX.Value += 0.1
                        End If

                    End If
                    changesmade = True
                    exitwithsave = True
                ' The deselect applied depends on the draw mode. FFD clears input points, and mesh
                ' clears output points. A mesh whose name contains "3d", matched case-sensitively,
                ' also has its 3D selection cleared.
                Case Input.Key.Escape
                    If dmode = drawmode.ffd Then
                        deselectInP()
                    End If
                    If dmode = drawmode.mesh Then

                        deselectOutP()
                        If CurrentMeshName.Contains("3d") Then
                            deselect3Ds()
                        End If
                    End If
                    changesmade = True
                    exitwithsave = True
                ' Delete passes the current mesh name and the last mouseStart position to
                ' DeleteObj, so what gets deleted depends on where the last mouse action began
                ' rather than on a selection.
                Case Input.Key.Delete
                    toolbox.DeleteObj(CurrentMeshName, mouseStart.X, mouseStart.Y, True)


            End Select
        End If



        ' SHIFT key

        If ((Input.Keyboard.Modifiers And Input.ModifierKeys.Shift) = Input.ModifierKeys.Shift) Then
            ' Shift+arrows use the same SWAPXY, INVX and INVY mapping as plain arrows, but they
            ' call the Shift helpers. Control is not excluded here, so with both held, the Control
            ' block below also runs for the same arrow.
            Select Case e.Key
                Case Input.Key.Up
                    If SWAPXY = False Then
                        If INVY = False Then
                            ShiftUp()
                        Else
                            ShiftDown()
                        End If
                    Else
                        If INVY = False Then
                            ShiftRight()
                        Else
                            ShiftLeft()
                        End If
                    End If

                    ' The Shift arrows set only changesmade. Unlike the plain and Control arrows,
                    ' they leave exitwithsave unchanged.
                    changesmade = True
                Case Input.Key.Down
                    If SWAPXY = False Then
                        If INVY = False Then
                            ShiftDown()
                        Else
                            ShiftUp()
                        End If
                    Else
                        If INVY = False Then
                            ShiftLeft()
                        Else
                            ShiftRight()
                        End If
                    End If
                    changesmade = True
                Case Input.Key.Left
                    If SWAPXY = False Then
                        If INVX = False Then
                            ShiftLeft()
                        Else
                            ShiftRight()
                        End If
                    Else
                        If INVX = False Then
                            ShiftDown()
                        Else
                            ShiftUp()
                        End If
                    End If

                    changesmade = True
                Case Input.Key.Right
                    If SWAPXY = False Then
                        If INVX = False Then
                            ShiftRight()
                        Else
                            ShiftLeft()
                        End If
                    Else
                        If INVX = False Then
                            ShiftUp()
                        Else
                            ShiftDown()
                        End If
                    End If
                    changesmade = True
            End Select
        End If

        'IF CONTROL IS PRESSED
        If ((Input.Keyboard.Modifiers And Input.ModifierKeys.Control) = Input.ModifierKeys.Control) Then
            ' ctrlIsPressed stays True until a Control key is released in PreviewKeyUp. Any other
            ' code that reads it sees Control as held for that whole time.
            ctrlIsPressed = True
            Select Case e.Key
                Case Input.Key.U
                    toolbox.UpdatePBCam()

                Case Input.Key.Up
                    If SWAPXY = False Then
                        If INVY = False Then
                            ControlUp()
                        Else
                            ControlDown()
                        End If
                    Else
                        If INVY = False Then
                            ControlRight()
                        Else
                            ControlLeft()
                        End If
                    End If


                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Down
                    If SWAPXY = False Then
                        If INVY = False Then
                            ControlDown()
                        Else
                            ControlUp()
                        End If
                    Else
                        If INVY = False Then
                            ControlLeft()
                        Else
                            ControlRight()
                        End If
                    End If
                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Left
                    If SWAPXY = False Then
                        If INVX = False Then
                            ControlLeft()
                        Else
                            ControlRight()
                        End If
                    Else
                        If INVX = False Then
                            ControlDown()
                        Else
                            ControlUp()
                        End If
                    End If

                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Right
                    If SWAPXY = False Then
                        If INVX = False Then
                            ControlRight()
                        Else
                            ControlLeft()
                        End If
                    Else
                        If INVX = False Then
                            ControlUp()
                        Else
                            ControlDown()
                        End If
                    End If
                    changesmade = True
                    exitwithsave = True
                ' Ctrl+A selects everything the current draw mode edits. FFD selects all input
                ' points. In mesh mode, a name containing "Mesh" selects all output points and a
                ' name containing "3d" selects all 3D points, and a name containing both does
                ' both.
                Case Input.Key.A
                    If dmode = drawmode.ffd Then
                        SelectAllInP()
                    End If
                    If dmode = drawmode.mesh Then
                        If CurrentMeshName.Contains("Mesh") Then
                            SelectAllOutP()
                        End If

                        If CurrentMeshName.Contains("3d") Then
                            SelectAll3Ds()
                        End If

                    End If
                    changesmade = True
                    exitwithsave = True
                ' Ctrl+Z and Ctrl+Y map to Undo and Redo. The snapshots they work from are stored
                ' on key release in PreviewKeyUp.
                Case Input.Key.Z

                    Undo()
                Case Input.Key.Y

                    Redo()
                Case Input.Key.S

                    toolbox.Save()
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Runs on every key release. It ends the Alt and Control states, commits pending undo
    ''' snapshots, and performs Alt+arrow actions once per release, so auto-repeat cannot trigger
    ''' them more than once.
    ''' </summary>
    Private Sub wpfgrid_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles wpfgrid.PreviewKeyUp
        ' While Alt is involved, WPF reports the key as Key.System with the real key in SystemKey.
        ' That is why LeftAlt is checked in both properties.
        If e.Key = Input.Key.LeftAlt Or e.SystemKey = Input.Key.LeftAlt Or e.Key = Input.Key.RightAlt Then
            m_altpressed = False
        End If
        ' Releasing Control commits one zoom undo entry with the current Zfactor, but only if
        ' zoomdirty was set while Control was held. The flag is then cleared so the same zoom is
        ' not stored twice.
        If e.Key = Input.Key.LeftCtrl Or e.Key = Input.Key.RightCtrl Then
            ctrlIsPressed = False
            If zoomdirty = True Then
                UndoStoreZoom(CurrentMeshName, Zfactor)
                zoomdirty = False
            End If
        End If
        ' Whatever set meshdirty since the last release is captured in one UndoStoreMesh call on
        ' the next key release of any kind. Clearing the flag keeps later releases from storing
        ' the same state again.
        If meshdirty = True Then
            UndoStoreMesh(CurrentMeshName)
            meshdirty = False
        End If

        ' The Alt flag was cleared above if this release is the Alt key itself, so only arrows
        ' released while Alt is still down reach the Select below.
        If m_altpressed = True Then
            ' The arrow is read from SystemKey because e.Key is Key.System while Alt is held. INVX
            ' and INVY are not consulted, since both directions on an axis call the same helper.
            Select Case e.SystemKey
                Case Input.Key.Down
                    ' Up and Down both run AltVert, and Left and Right both run AltHor. SWAPXY
                    ' swaps which helper each pair uses.
                    If SWAPXY = False Then
                        AltVert()
                    Else
                        AltHor()
                    End If

                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Up
                    If SWAPXY = False Then
                        AltVert()
                    Else
                        AltHor()
                    End If

                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Left
                    If SWAPXY = False Then
                        AltHor()
                    Else
                        AltVert()
                    End If
                    changesmade = True
                    exitwithsave = True
                Case Input.Key.Right
                    If SWAPXY = False Then
                        AltHor()
                    Else
                        AltVert()
                    End If
                    changesmade = True
                    exitwithsave = True

            End Select

        End If
    End Sub

End Class
