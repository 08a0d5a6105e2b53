''' <summary>
''' A dialog that builds a new warp grid, either as one screen or as a preset layout of two, three
''' or four side-by-side meshes. The caller sets Type, and for single screens DialogAddItem, before
''' showing the form. The grid-count spinners keep nxValue and nyValue current, and the mode check
''' boxes stay mutually exclusive through their Click handlers. OK runs Apply, which reads those
''' fields and controls, calls UpdateGrid.UpdateNXY, and resets toolbox controls and shared TorlaBex
''' state. Top-level controls stay hidden while the form is built and loaded, and become visible
''' only in the Shown handler.
''' </summary>
Public Class NewGrid

    ''' <summary>
    ''' Holds the numNX spinner value minus one and is passed as the first argument to every
    ''' UpdateNXY call. It changes only on ValueChanged, so it keeps its initial 1 until the spinner
    ''' is moved.
    ''' </summary>
    Private nxValue As Integer = 1
    ''' <summary>
    ''' Same rule as nxValue, but fed by numNY. Apply also tests both fields for 2, which is a
    ''' spinner reading of 3, to decide whether the Art-Net controls stay usable.
    ''' </summary>
    Private nyValue As Integer = 1
    ''' <summary>
    ''' When True, the single-screen path in Apply skips TorlaBex.InitUndoBuffer. The multi-head
    ''' paths ignore this flag and always reset the undo buffer.
    ''' </summary>
    Public DialogAddItem As Boolean = False
    ''' <summary>
    ''' Overwritten by Apply on the single-screen path as the inverse of cbxOffset, so it is False
    ''' only when the offset/aspect box is checked. It is public, so callers can read it after the
    ''' dialog closes.
    ''' </summary>
    Public offset As Boolean = False
    ''' <summary>
    ''' Chooses the branch Apply runs. Custom has no Case in Apply, so OK with Type = Custom closes
    ''' the dialog without changing anything.
    ''' </summary>
    Public Type As newtypes = newtypes.SingleScreen

    Enum newtypes
        SingleScreen = 0
        DualHead = 1
        TrippleHead = 2
        Quad = 3
        Custom = 4
    End Enum

    ''' <summary>
    ''' Only direct children in Me.Controls are hidden. The Shown handler makes them visible again
    ''' once the form is on screen.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        For Each ctrl As Control In Me.Controls
            ctrl.Visible = False
        Next

    End Sub

    ''' <summary>
    ''' Runs on both show and hide, and places the dialog 10 pixels right of and below the toolbox
    ''' window's current location each time.
    ''' </summary>
    Private Sub NewGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim tbox As Point = General.toolbox.Location
        Me.Location = New Drawing.Point(tbox.X + 10, tbox.Y + 10)

    End Sub

    Private Sub numNX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numNX.ValueChanged
        ' numNX.Value is a Decimal and is narrowed to Integer here. For example, a spinner value
        ' of 4 stores 3.
        nxValue = numNX.Value - 1

    End Sub

    Private Sub numNY_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numNY.ValueChanged
        ' Same conversion as numNX, so a spinner value of 3 stores 2.
        nyValue = numNY.Value - 1

    End Sub

    ''' <summary>
    ''' Does all the work of the dialog. The single-screen branch rebuilds one grid and resets view
    ''' values, while the multi-head branches rebuild the whole mesh list and place each mesh over
    ''' its own slice of the warp width.
    ''' </summary>
    Sub Apply()

        Select Case Type
            Case newtypes.SingleScreen
                Dim item As String

                ' The stored offset is the opposite of the check box. With no mode box checked it
                ' becomes True, and that value reaches the fallback UpdateNXY call below.
                If cbxOffset.Checked = True Then
                    offset = False
                Else
                    offset = True
                End If

                If DialogAddItem = False Then
                    TorlaBex.InitUndoBuffer()
                End If

                ' The If/ElseIf chain takes the first checked mode in the order size, offset,
                ' units. The Click handlers normally leave at most one of them checked. Size mode
                ' passes True plus the numW/numH pixel values, which the Shown handler defaults to
                ' 1024 and 768.
                If cbxSize.Checked = True Then
                    UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 1.0#, True, numW.Value, numH.Value) 'New Grid..
                ElseIf cbxOffset.Checked = True Then
                    ' The aspect text picks the ratio argument, for example "16:9" gives 1.777.
                    ' Any text not in this list matches no Case, and no UpdateNXY call happens.
                    ' The fallback below is also skipped because cbxOffset is checked, so the grid
                    ' is left unchanged.
                    item = cmbAspect.Text
                    Select Case item
                        Case "None"
                            UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 1.0#, False, 16.0#, 12.0#) 'New Grid..
                        Case "4:3"
                            UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 4.0# / 3.0#, False, 16.0#, 12.0#) 'New Grid..
                        Case "5:4"
                            UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 5.0# / 4.0#, False, 16.0#, 12.0#) 'New Grid..
                        Case "16:9"
                            UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 16.0# / 9.0#, False, 16.0#, 12.0#) 'New Grid..
                        Case "16:10"
                            UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 16.0# / 10.0#, False, 16.0#, 12.0#) 'New Grid..
                    End Select
                ElseIf cbxUnits.Checked = True Then
                    ' Units are scaled by WarpWidth / 16 for both axes, and WarpHeight is not
                    ' used. For example, with WarpWidth 800 and the default 16 × 12 units, the
                    ' call receives 800 and 600.
                    UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 1.0#, True, TorlaBex.WarpWidth / 16.0# * numUnitX.Value, TorlaBex.WarpWidth / 16.0# * numUnitY.Value) 'New Grid..
                End If

                ' The fallback when no mode box is checked. Because cbxOffset is unchecked here,
                ' offset is True and the aspect is 1.
                If cbxUnits.Checked = False And cbxOffset.Checked = False And cbxSize.Checked = False Then
                    UpdateGrid.UpdateNXY(nxValue, nyValue, offset, 1.0#, False, 16.0#, 12.0#) 'New Grid..
                End If

                ' Art-Net inputs are enabled only for stored values 2 × 2, that is, spinners at 3
                ' × 3. Any other size disables them, unchecks Art-Net and turns the Art-Net input
                ' off.
                If nxValue = 2 And nyValue = 2 Then
                    toolbox.cbxEnableArtnet.Enabled = True
                    toolbox.numArtSubnet.Enabled = True
                    toolbox.numArtUniverse.Enabled = True
                    toolbox.numArtStart.Enabled = True
                Else
                    toolbox.cbxEnableArtnet.Enabled = False
                    toolbox.numArtSubnet.Enabled = False
                    toolbox.numArtUniverse.Enabled = False
                    toolbox.numArtStart.Enabled = False
                    toolbox.cbxEnableArtnet.Checked = False
                    CreateArtnetInput.ArtnetInput.EnableArtNet(False)
                End If

                TorlaBex.changesmade = True

                ' Screen ID and IP options are cleared, and the ID is reset to 1, for every new
                ' single-screen grid.
                toolbox.cbxScreenID.Checked = False
                toolbox.numID.Value = 1
                toolbox.cbxIP.Checked = False

                ' The view factors return to identity (zoom 1, aspect 1, no offsets) and are then
                ' copied into the toolbox spinners.
                TorlaBex.Zfactor = 1
                TorlaBex.Aspectfactor = 1
                TorlaBex.XOffset = 0
                TorlaBex.YOffset = 0
                TorlaBex.ZOffset = 0
                toolbox.numZoom.Value = TorlaBex.Zfactor
                toolbox.numAspect.Value = TorlaBex.Aspectfactor
                toolbox.numXOff.Value = TorlaBex.XOffset
                toolbox.numYOff.Value = TorlaBex.YOffset
                ' The Z spinner shows the negated ZOffset, so its sign runs opposite to the stored
                ' value.
                toolbox.numZ.Value = -1 * TorlaBex.ZOffset

                ' When connected, the reset view and every grid point are pushed out. Both loops
                ' are inclusive of their upper bounds, so they cover NX + 1 by NY + 1 input points
                ' and ResolutionX + 1 by ResolutionY + 1 output points.
                If TorlaBex.isConnected = True Then
                    TorlaBex.UpdateSetMaskWhite()
                    TorlaBex.UpdateSetZoomValue()
                    TorlaBex.UpdateSetAspectValue()
                    TorlaBex.UpdateSetXYOffset()
                    Dim i, j As Integer
                    For i = 0 To TorlaBex.NX
                        For j = 0 To TorlaBex.NY
                            TorlaBex.UpdateInP(i, j, TorlaBex.InP(i, j).x, TorlaBex.InP(i, j).y)
                        Next
                    Next
                    For i = 0 To TorlaBex.ResolutionX
                        For j = 0 To TorlaBex.ResolutionY
                            TorlaBex.UpdateOutP(i, j, TorlaBex.OutP(i, j).xoffset, TorlaBex.OutP(i, j).yoffset)
                        Next
                    Next
                End If

            ' Clears the mask to plain white, discards all meshes and builds Mesh1 over the left
            ' half and Mesh2 over the right half of the warp width.
            Case newtypes.DualHead

                MaskCanvas.ICMask.Strokes.Clear()
                MaskCanvas.ICMask.Background = New Windows.Media.SolidColorBrush(Windows.Media.Colors.White)

                ' UpdateNXY runs with fixed arguments (offset True, aspect 1, no size, 16 × 12)
                ' here and again before the second mesh is added. The grid spinners still come
                ' from this dialog.
                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.InitUndoBuffer()
                TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
                TorlaBex.MeshCol.Clear()
                ' Restarting the index at 1 makes the new meshes Mesh1, Mesh2 and so on, and each
                ' name is built from the index before it is incremented.
                TorlaBex.MeshIndex = 1

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

                TorlaBex.changesmade = True

                ' These toolbox values are set while the new mesh is selected. The X offset is
                ' +0.25 for the left mesh and -0.25 for the right one.
                toolbox.numZoom.Value = 2.0#
                toolbox.numAspect.Value = 2.0#
                toolbox.numXOff.Value = +0.25
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                Dim counter, counter2 As Integer
                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' WarpWidth - WarpWidth / 2 is half the width, so x runs from 0 at counter
                        ' 0 to half the width at counter = NX, and y spans the full height. For
                        ' example, with WarpWidth 1000 the left mesh covers x 0 to 500.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth - TorlaBex.WarpWidth / 2) / TorlaBex.NX
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                ' Writes the freshly set points back to the named mesh before the next UpdateNXY
                ' call and mesh switch.
                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 2.0#
                toolbox.numAspect.Value = 2.0#
                toolbox.numXOff.Value = -0.25
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Adding half the width moves this mesh to the right half. With WarpWidth
                        ' 1000 it covers x 500 to 1000.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 2) / TorlaBex.NX + TorlaBex.WarpWidth / 2
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                ' Setting SelectedIndex before each planarMap1to1 call steps through every mesh in
                ' the list, so each one gets its own mapping call. Mapping inside the loop without
                ' the selection change would repeat the same mesh.
                For counter = 0 To (toolbox.tscmbMeshlist.Items.Count - 1)
                    toolbox.tscmbMeshlist.SelectedIndex = counter
                    TorlaBex.planarMap1to1()
                Next

            ' Same sequence as the two-head case, with three meshes across thirds of the width and
            ' X offsets of about +1/3, 0 and -1/3.
            Case newtypes.TrippleHead

                MaskCanvas.ICMask.Strokes.Clear()
                MaskCanvas.ICMask.Background = New Windows.Media.SolidColorBrush(Windows.Media.Colors.White)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.InitUndoBuffer()
                TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
                TorlaBex.MeshCol.Clear()
                TorlaBex.MeshIndex = 1

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 3.0#
                toolbox.numAspect.Value = 3.0#
                toolbox.numXOff.Value = +0.333333333333333
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                Dim counter, counter2 As Integer
                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' x runs from 0 to one third of the width. For example, with WarpWidth 900
                        ' the first mesh covers 0 to 300.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 3) / TorlaBex.NX
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 3.0#
                toolbox.numAspect.Value = 3.0#
                toolbox.numXOff.Value = -0.0#
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Shifted by one third, so with WarpWidth 900 it covers 300 to 600.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 3) / TorlaBex.NX + TorlaBex.WarpWidth / 3
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 3.0#
                toolbox.numAspect.Value = 3.0#
                toolbox.numXOff.Value = -0.333333333333333
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Shifted by two thirds, so with WarpWidth 900 it covers 600 to 900.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 3) / TorlaBex.NX + TorlaBex.WarpWidth / 3 + TorlaBex.WarpWidth / 3
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                ' Maps each of the three meshes in turn by selecting it first, as in the two-head
                ' case.
                For counter = 0 To (toolbox.tscmbMeshlist.Items.Count - 1)
                    toolbox.tscmbMeshlist.SelectedIndex = counter
                    TorlaBex.planarMap1to1()
                Next

            ' Same sequence with four meshes across quarters of the width. The X offsets +0.375,
            ' +0.125, -0.125 and -0.375 step by 0.25 from left to right.
            Case newtypes.Quad
                MaskCanvas.ICMask.Strokes.Clear()
                MaskCanvas.ICMask.Background = New Windows.Media.SolidColorBrush(Windows.Media.Colors.White)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.InitUndoBuffer()
                TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
                TorlaBex.MeshCol.Clear()
                TorlaBex.MeshIndex = 1

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)

                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 4.0#
                toolbox.numAspect.Value = 4.0#
                toolbox.numXOff.Value = +0.375
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                Dim counter, counter2 As Integer
                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' x runs from 0 to a quarter of the width. For example, with WarpWidth
                        ' 1000 the first mesh covers 0 to 250.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 4) / TorlaBex.NX
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 4.0#
                toolbox.numAspect.Value = 4.0#
                toolbox.numXOff.Value = +0.125
                toolbox.numYOff.Value = 0.0#
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Shifted by one quarter, so with WarpWidth 1000 it covers 250 to 500.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 4) / TorlaBex.NX + TorlaBex.WarpWidth / 4
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)
                TorlaBex.MeshIndex += 1

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 4.0#
                toolbox.numAspect.Value = 4.0#
                toolbox.numXOff.Value = -0.125
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Shifted by two quarters, so with WarpWidth 1000 it covers 500 to 750.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 4) / TorlaBex.NX + TorlaBex.WarpWidth / 4 + TorlaBex.WarpWidth / 4
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                UpdateGrid.UpdateNXY(nxValue, nyValue, True, 1.0#, False, 16.0#, 12.0#) 'New Grid..

                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)

                toolbox.RefreshMeshItemList()
                toolbox.tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
                TorlaBex.changesmade = True

                toolbox.numZoom.Value = 4.0#
                toolbox.numAspect.Value = 4.0#
                toolbox.numXOff.Value = -0.375
                toolbox.numYOff.Value = 0.0#
                toolbox.numZ.Value = 0.0#
                toolbox.numResX.Value = 32.0#
                toolbox.numResY.Value = 24.0#

                For counter = 0 To TorlaBex.NX
                    For counter2 = 0 To TorlaBex.NY
                        ' Shifted by three quarters, so with WarpWidth 1000 it covers 750 to 1000.
                        TorlaBex.InP(counter, counter2).x = counter * (TorlaBex.WarpWidth / 4) / TorlaBex.NX + TorlaBex.WarpWidth / 4 + TorlaBex.WarpWidth / 4 + TorlaBex.WarpWidth / 4
                        TorlaBex.InP(counter, counter2).y = counter2 * TorlaBex.WarpHeight / TorlaBex.NY
                        TorlaBex.InP(counter, counter2).z = 0
                        TorlaBex.InP(counter, counter2).selected = False
                    Next
                Next

                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

                ' Maps all four meshes one after another by changing the selection before each
                ' call.
                For counter = 0 To (toolbox.tscmbMeshlist.Items.Count - 1)
                    toolbox.tscmbMeshlist.SelectedIndex = counter
                    TorlaBex.planarMap1to1()
                Next

        End Select
    End Sub

    ''' <summary>
    ''' Apply runs before DialogResult is set. If Apply throws, the form is neither closed nor
    ''' marked OK.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Apply()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without Apply. Any spinner changes remain only in nxValue and nyValue and are not
    ''' applied.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Click is raised after the box has toggled, so Checked already holds the new state. Setting
    ''' Checked on the other boxes in code does not raise their Click handlers, so this handler
    ''' disables their inputs itself to keep the three modes exclusive.
    ''' </summary>
    Private Sub cbxSize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSize.Click
        If cbxSize.Checked = True Then
            cbxUnits.Checked = False
            numUnitX.Enabled = False
            numUnitY.Enabled = False
            cbxOffset.Checked = False
            ' Resetting the aspect to "None" keeps a stale ratio from being shown when offset mode
            ' is later turned back on.
            cmbAspect.Text = "None"
            cmbAspect.Enabled = False
            numH.Enabled = True
            numW.Enabled = True
        Else
            numH.Enabled = False
            numW.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the size handler: checking units clears size and offset mode, enables only the unit
    ''' spinners and resets the aspect combo.
    ''' </summary>
    Private Sub cbxUnits_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxUnits.Click
        If cbxUnits.Checked = True Then
            cbxSize.Checked = False
            numH.Enabled = False
            numW.Enabled = False
            cbxOffset.Checked = False
            cmbAspect.Text = "None"
            cmbAspect.Enabled = False
            numUnitX.Enabled = True
            numUnitY.Enabled = True
        Else
            numUnitX.Enabled = False
            numUnitY.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Offset mode only enables the aspect combo, and unchecking it resets the combo to "None". A
    ''' ratio is read in Apply only while this box is checked.
    ''' </summary>
    Private Sub cbxOffset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxOffset.Click
        If cbxOffset.Checked = True Then
            cbxSize.Checked = False
            cbxUnits.Checked = False
            cmbAspect.Enabled = True

            numH.Enabled = False
            numW.Enabled = False

            numUnitX.Enabled = False
            numUnitY.Enabled = False
        Else
            cmbAspect.Enabled = False
            cmbAspect.Text = "None"
        End If
    End Sub

    ''' <summary>
    ''' Hides the direct child controls again at load time. They stay hidden until the Shown handler
    ''' runs.
    ''' </summary>
    Private Sub NewGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each ctrl As Control In Me.Controls
            ctrl.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Restores visibility, then leaves the four numeric inputs disabled and filled with defaults
    ''' (1024 × 768 pixels and 16 × 12 units), so nothing can be edited until a mode box is clicked.
    ''' </summary>
    Private Sub NewGrid_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        For Each ctrl As Control In Me.Controls
            ctrl.Visible = True
        Next

        numW.Invalidate()
        numH.Invalidate()
        numUnitX.Invalidate()
        numUnitY.Invalidate()

        'lose focus then get it again
        numW.Enabled = False
        numH.Enabled = False
        numUnitX.Enabled = False
        numUnitY.Enabled = False

        numW.Enabled = True
        numH.Enabled = True
        numUnitX.Enabled = True
        numUnitY.Enabled = True

        ' After the enable/disable toggling the final state is disabled. The mode Click handlers
        ' are what enable these inputs later.
        numW.Enabled = False
        numH.Enabled = False
        numUnitX.Enabled = False
        numUnitY.Enabled = False

        numW.Value = 1024
        numH.Value = 768
        numUnitX.Value = 16
        numUnitY.Value = 12

        ' The combo ends disabled with "None", which matches the unchecked offset box.
        cmbAspect.Text = "None"
        cmbAspect.Enabled = False
        cmbAspect.Enabled = True
        cmbAspect.Enabled = False

        ' A single screen leaves the mode boxes enabled. Every other type ends with them disabled,
        ' since only the single-screen branch of Apply reads them.
        If Type = newtypes.SingleScreen Then
        Else
            cbxOffset.Enabled = False
            cbxSize.Enabled = False
            cbxUnits.Enabled = False
            cbxOffset.Enabled = True
            cbxSize.Enabled = True
            cbxUnits.Enabled = True
            cbxOffset.Enabled = False
            cbxSize.Enabled = False
            cbxUnits.Enabled = False
        End If

        ' numCount also ends disabled after the toggle.
        numCount.Enabled = False
        numCount.Enabled = True
        numCount.Enabled = False

    End Sub
End Class
