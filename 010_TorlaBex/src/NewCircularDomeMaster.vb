''' <summary>
''' OK resets the view settings and, when a device is connected, sends them and all mesh points to
''' it.
''' </summary>
Public Class NewCircularDomeMaster
    Public nxValue As Integer = 1    '  Set # of columns
    Public nyValue As Integer = 1    '  Set # of rows
    Public DialogAddItem As Boolean = False ' For determining whether change distorts or only adds an item to a 2ND level grid
    Public offset As Boolean = False ' For determining whether a pattern should start offset (ie. masonry).

    Private Sub numNX_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numNX.ValueChanged '  Update value when changed from default or from up/down
        ' Stores the highest zero-based index, not the count: 3 control points give 2.
        nxValue = CInt(numNX.Value - 1)

    End Sub

    Private Sub numNY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numNY.ValueChanged '  Update value when changed from default or from up/down
        nyValue = CInt(numNY.Value - 1)

    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        '  Buttons for taskbar; default is finish

        If DialogAddItem = False Then      ' so warp will undo at master level, not 2nd level
            ' Only master-level changes get a fresh undo buffer here.
            TorlaBex.InitUndoBuffer()       'make first undo buffer so do not need to undo total re-arrangement so take things back 1 step at a time
        End If

        ' The mesh is always built 3 by 3 here; the spinner values only choose the branch below.
        UpdateGrid.UpdateNXY(3, 3, offset, 1, False, 16.0, 12.0) '  update grid from button

        ' 2 and 2 means both spinners are at 3; any other grid unchecks and turns off lighting
        ' input.
        If nxValue = 2 And nyValue = 2 Then
            General.toolbox.cbxEnableArtnet.Enabled = True
            General.toolbox.numArtSubnet.Enabled = True
            General.toolbox.numArtUniverse.Enabled = True
            General.toolbox.numArtStart.Enabled = True
        Else
            General.toolbox.cbxEnableArtnet.Enabled = False
            General.toolbox.numArtSubnet.Enabled = False
            General.toolbox.numArtUniverse.Enabled = False
            General.toolbox.numArtStart.Enabled = False
            General.toolbox.cbxEnableArtnet.Checked = False
            CreateArtnetInput.ArtnetInput.EnableArtNet(False)
        End If


        TorlaBex.changesmade = True

        General.toolbox.cbxScreenID.Checked = False
        General.toolbox.numID.Value = 1
        General.toolbox.cbxIP.Checked = False

        TorlaBex.Zfactor = 1
        TorlaBex.Aspectfactor = 1
        TorlaBex.XOffset = 0
        TorlaBex.YOffset = 0
        TorlaBex.ZOffset = 0
        General.toolbox.numZoom.Value = TorlaBex.Zfactor
        General.toolbox.numAspect.Value = TorlaBex.Aspectfactor
        General.toolbox.numXOff.Value = TorlaBex.XOffset
        General.toolbox.numYOff.Value = TorlaBex.YOffset
        ' Z is shown negated, so a ZOffset of 2 would read -2.
        General.toolbox.numZ.Value = -1 * TorlaBex.ZOffset

        ' Settings go out before the points; nothing is sent when no device is connected.
        If TorlaBex.isConnected Then
            TorlaBex.UpdateSetMaskWhite()
            TorlaBex.UpdateSetZoomValue()
            TorlaBex.UpdateSetAspectValue()
            TorlaBex.UpdateSetXYOffset()

            ''  Update InPlane values
            For nx As Integer = 0 To TorlaBex.NX
                ' Bounds are inclusive, covering NX+1 by NY+1 points.
                For ny As Integer = 0 To TorlaBex.NY
                    TorlaBex.UpdateInP(nx, ny, TorlaBex.InP(nx, ny).x, TorlaBex.InP(nx, ny).y)
                Next
            Next

            ''  Update OutPlane values (non-shifted)
            For ox As Integer = 0 To TorlaBex.ResolutionX
                ' Also inclusive: ResolutionX+1 by ResolutionY+1 entries.
                For oy As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.UpdateOutP(ox, oy, TorlaBex.OutP(ox, oy).xoffset, TorlaBex.OutP(ox, oy).yoffset)  '  Update OutPlane value

                Next
            Next
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel   '  Exit without doing anything
        Me.Close()

    End Sub

    Private Sub NewGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub NewGrid_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    End Sub

    ''' <summary>
    ''' Fires on hide as well as show; puts the dialog 10 pixels right of and below the toolbox.
    ''' </summary>
    Private Sub NewGrid_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        '  Place dialog box next to the toolbox
        Me.Location = New Point(General.toolbox.Location.X + 10, General.toolbox.Location.Y + 10)

    End Sub
End Class
