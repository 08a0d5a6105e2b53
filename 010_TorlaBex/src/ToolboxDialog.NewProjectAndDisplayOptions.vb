' Holds the toolbox form's handlers for exiting, starting a new project, colours, on-screen
' labels, texture sources and view offsets. Each handler copies its control's value into shared
' state on TorlaBex, repaints, and calls the matching TorlaBex Update method only when isConnected
' is True. ResetToNewProject puts the controls and TorlaBex state back to fixed defaults, and
' NewToolStripMenuItem_Click runs it only after the NewGrid dialog returns OK. Edits set
' changesmade and exitwithsave, and ExitWarper reads exitwithsave to decide whether to offer a
' save before closing.
Imports sellaza.tools

Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shuts down, asking about saving only while exitwithsave is True. Yes saves and then closes,
    ''' but only if savesettings returns True. On a False return every window stays open and
    ''' exitwithsave stays True, so the next exit asks again. No closes without saving, and Cancel
    ''' does nothing.
    ''' </summary>
    Private Sub ExitWarper()
        If TorlaBex.exitwithsave = True Then

            Dim result As DialogResult = Ui.MsgBox.Show("Would you like to save before you close?", "Application is Closing", MessageBoxButtons.YesNoCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            If (result = DialogResult.Yes) Then

                ' The items for CurrentMeshName are refreshed before savesettings is called.
                TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
                TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
                ' fullpath starts empty and is checked after the call; it is added to
                ' m_lastloadedfiles only when it is non-empty.
                Dim fullpath As String = ""

                If saveSettings.savesettings("", fullpath) = False Then
                    'use exit with save boolean to indicate we did not save
                Else

                    If Not fullpath = "" Then
                        m_lastloadedfiles.Add(fullpath)
                    End If

                    ' Cleared first, so any later ExitWarper call takes the branch that does not
                    ' prompt.
                    TorlaBex.exitwithsave = False
                    Me.Hide()
                    RemoteList.Hide()
                    TorlaBex.Hide()
                    ' toolbox_FormClosing cancels this close, so the toolbox is only hidden;
                    ' closing TorlaBex is what ends the session.
                    Me.Close()
                    TorlaBex.Close()
                End If

            ElseIf (result = DialogResult.No) Then
                ' Discards unsaved edits and follows the same hide-then-close order as after a
                ' successful save.
                TorlaBex.exitwithsave = False
                Me.Hide()
                RemoteList.Hide()
                TorlaBex.Hide()
                Me.Close()
                TorlaBex.Close()
            ElseIf (result = DialogResult.Cancel) Then

            End If
        Else
            ' No unsaved edits are flagged, so the windows close straight away in the same order.
            TorlaBex.exitwithsave = False
            Me.Hide()
            RemoteList.Hide()
            TorlaBex.Hide()
            Me.Close()
            TorlaBex.Close()


        End If

    End Sub

    Private Sub toolbox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        MenuStrip1.Focus()

    End Sub


    Private Sub cbxKey_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If TorlaBex.host.Visible = True Then
        End If

    End Sub


    ''' <summary>
    ''' Preset colour buttons all follow one pattern. They set the mesh and wire colour, show the
    ''' colour on btnGridCol, repaint, and notify only when connected. For a Boolean, "Not
    ''' isConnected = False" behaves the same as "isConnected = True".
    ''' </summary>
    Private Sub btnRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRed.Click
        TorlaBex.SetMeshColor(Color.Red)
        btnGridCol.BackColor = Color.Red
        TorlaBex.SWireSetColor(Color.Red)
        TorlaBex.Invalidate()
        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateGridColour()
        End If
    End Sub

    Private Sub btnGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGreen.Click
        TorlaBex.SetMeshColor(Color.LimeGreen)
        btnGridCol.BackColor = Color.LimeGreen
        TorlaBex.SWireSetColor(Color.LimeGreen)
        TorlaBex.Invalidate()
        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateGridColour()
        End If
    End Sub

    Private Sub btnBlue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBlue.Click
        TorlaBex.SetMeshColor(Color.Blue)
        btnGridCol.BackColor = Color.Blue
        TorlaBex.SWireSetColor(Color.Blue)
        TorlaBex.Invalidate()
        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateGridColour()
        End If
    End Sub

    Private Sub BtnBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btBlack.Click
        TorlaBex.SetMeshColor(Color.Black)
        btnGridCol.BackColor = Color.Black
        TorlaBex.SWireSetColor(Color.Black)
        TorlaBex.Invalidate()
        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateGridColour()
        End If
    End Sub

    Private Sub BtnWhite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhite.Click
        TorlaBex.SetMeshColor(Color.White)
        btnGridCol.BackColor = Color.White
        TorlaBex.SWireSetColor(Color.White)
        TorlaBex.Invalidate()
        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateGridColour()
        End If
    End Sub


    ''' <summary>
    ''' Every close request for this form, from the user or from code, is cancelled and turned into
    ''' a hide, so its controls keep their values for the next Show.
    ''' </summary>
    Private Sub toolbox_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        e.Cancel = True
        Me.Hide()
    End Sub


    ''' <summary>
    ''' The NewGrid fields are preset each time before the dialog opens: a 3 by 3 single-screen grid
    ''' with offset on and sizing off. Values from an earlier use therefore do not carry over.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        NewGrid.numNX.Value = 3
        NewGrid.numNY.Value = 3
        NewGrid.cbxOffset.Enabled = True
        NewGrid.cmbAspect.Enabled = True
        NewGrid.cbxSize.Enabled = True
        NewGrid.numH.Enabled = False
        NewGrid.numW.Enabled = False
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.cbxUnits.Checked = False
        NewGrid.numCount.Enabled = False
        NewGrid.offset = True
        NewGrid.Type = NewGrid.newtypes.SingleScreen

        ' Held True until after the dialog and the reset, and set back to False whether or not OK
        ' was chosen. The zoom, aspect and offset handlers below skip their work while
        ' MuteValueChangedEvents is set, so the reset of those spin boxes pushes nothing to
        ' TorlaBex or the connected side.
        toolbox.MuteValueChangedEvents = True
        If NewGrid.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then

            ' On OK, the loaded file name, calibration, background and planar mode are cleared,
            ' and the video element is stopped and detached before the project is reset.
            loadSettings.LastLoadedFileName = ""
            cbxCalibrationMode.Checked = False
            cbxBG.Checked = False
            PlanarMappingModeToolStripMenuItem.Checked = False
            TorlaBex.PlanarMode = False
            TorlaBex.HideBG()
            TorlaBex.MEELDSVIDEO.Stop()
            ' The Contains check means Remove is only called when the video element is actually a
            ' child of wpfgrid.
            If TorlaBex.wpfgrid.Children.Contains(TorlaBex.MEELDSVIDEO) Then
                TorlaBex.wpfgrid.Children.Remove(TorlaBex.MEELDSVIDEO)
            End If

            TorlaBex.deselectInP()
            TorlaBex.deselectOutP()
            TorlaBex.deselect3Ds()
            ' Runs after the deselect calls. The 1:1 planar map, the cleared file name, the
            ' refreshed text and the undo init then build on the reset state.
            ResetToNewProject()
            TorlaBex.planarMap1to1()
            m_lastSelectedFileName = ""
            UpdateMeText()
            TorlaBex.UndoInit()

        End If
        toolbox.MuteValueChangedEvents = False
    End Sub

    ''' <summary>
    ''' Returns the whole editor to a single default mesh and camera and re-applies every display
    ''' setting. It sets changesmade and exitwithsave to True, so an exit right after a new project
    ''' still brings up the save prompt in ExitWarper.
    ''' </summary>
    Public Sub ResetToNewProject()
        CamResetToDefault()
        DeleteAllMarkers()

        MaskCanvas.ICMask.Strokes.Clear()
        MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        TorlaBex.isMaskMode = False

        TorlaBex.BypassZoomTexture = False
        TorlaBex.changesmade = True
        TorlaBex.exitwithsave = True

        If Not TorlaBex.isConnected = False Then
            TorlaBex.UpdateSetDefaultTexture()
        End If

        ' The combo boxes are emptied and given the same default names that CurrentMeshName and
        ' CurrentCamName receive below.
        tscmbMeshlist.Items.Clear()
        tscmbMeshlist.Text = "Mesh1"
        tscmbCamList.Items.Clear()
        tscmbCamList.Text = "Global Camera"

        ' Mesh items are taken out of the renderer while MeshCol still holds them; the collections
        ' are cleared only afterwards.
        TorlaBex.RemoveAllMeshItemsFromWPFRenderer()
        TorlaBex.MeshCol.Clear()
        TorlaBex.CamCol.Clear()
        TorlaBex.CurrentMeshName = "Mesh1"
        TorlaBex.CurrentCamName = "Global Camera"
        TorlaBex.MeshIndex = 1
        TorlaBex.CamIndex = 0

        ' The lists are rebuilt after the names and indexes are set. The Switch calls then select
        ' "Mesh1" and "Global Camera" from the rebuilt lists.
        TorlaBex.InitMeshList()
        TorlaBex.InitCamList()

        TorlaBex.SwitchToSelectedObj(TorlaBex.CurrentMeshName)
        TorlaBex.SwitchToSelectedCam(TorlaBex.CurrentCamName)
        TorlaBex.changesmade = True
        ' Defaults are aspect 1, zoom 1, all offsets 0, resolution 32 by 24 and opacity 255.
        numAspect.Value = 1
        numZoom.Value = 1
        numXOff.Value = 0
        numYOff.Value = 0
        numZ.Value = 0
        numResX.Value = 32
        numResY.Value = 24
        numOpacity.Value = 255
        TorlaBex.MaskEnableUndoStack = False
        ' cbxBorder handles Click, not CheckedChanged, so setting Checked in code does not reach
        ' TorlaBex.Border; UpdateBorder has to be called.
        cbxBorder.Checked = True
        UpdateBorder()

        ' The checkbox states set here are pushed to TorlaBex by the Update calls below, whether
        ' or not their own event handlers fire.
        cbxBounds.Checked = False
        cbxFFD.Checked = True

        cbxMesh.Checked = True
        cbxVertex.Checked = True
        TorlaBex.SetMeshColor(Color.White)
        btnGridCol.BackColor = Color.White
        TorlaBex.SWireSetColor(Color.White)
        TorlaBex.BackColor = Color.Black
        ' TorlaBex.BackColor, transcol, btnBGCol and the WPF background are always set together
        ' here and in btnBGCol_Click.
        transcol = Color.Black
        btnBGCol.BackColor = Color.Black
        TorlaBex.SetWPFBGColor(Color.Black)
        ' DefaultTexture runs after the black background has been applied.
        TorlaBex.DefaultTexture()
        ' Re-applies every display toggle from its checkbox. The second UpdateBorder call is
        ' harmless because UpdateBorder only adds or removes VPBorder when the grid does not
        ' already match.
        UpdateFFD()
        Update3DBounds()
        UpdateMesh()
        UpdateVertexCross()
        UpdateVertex()
        UpdateBackFace()
        UpdateOrigin()
        UpdateGrid()
        UpdateGizmo()
        UpdateBorder()
        UpdateCrossHair()
        UpdateSoftSelection()
        UpdateIP()
        UpdateScreenID()
        ' The undo buffer is set up last, so its first state is the fully reset project.
        TorlaBex.InitUndoBuffer()


    End Sub


    Private Sub btnGridCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGridCol.Click

        ' The colour dialog opens 100 pixels right of and below the toolbox's corner.
        ColorDialog1.Location = New Point(Me.Location.X + 100, Me.Location.Y + 100)
        ' On cancel nothing changes. On OK the mesh, wire and button get the chosen colour, as
        ' with the preset buttons.
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TorlaBex.SetMeshColor(ColorDialog1.Color)
            btnGridCol.BackColor = ColorDialog1.Color
            TorlaBex.SWireSetColor(ColorDialog1.Color)
            If Not TorlaBex.isConnected = False Then
                TorlaBex.UpdateGridColour()
            End If

        End If
    End Sub


    Private Sub btnBGCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBGCol.Click
        ColorDialog1.Location = New Point(Me.Location.X + 100, Me.Location.Y + 100)

        ' On OK the four background targets are updated together, then the form repaints, and the
        ' connected side is notified only when connected.
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TorlaBex.BackColor = ColorDialog1.Color
            transcol = ColorDialog1.Color
            btnBGCol.BackColor = ColorDialog1.Color
            TorlaBex.SetWPFBGColor(ColorDialog1.Color)
            TorlaBex.Invalidate()
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateBGColour()
            End If

        End If
    End Sub



    Private Sub cbxScreenID_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbxScreenID.CheckedChanged
        UpdateScreenID()
    End Sub

    ''' <summary>
    ''' Shows or hides the screen ID label and its shadow as a pair. Each time they are shown, both
    ''' labels are refilled from TorlaBex.ScreenID. Called from the checkbox handler and from
    ''' ResetToNewProject.
    ''' </summary>
    Private Sub UpdateScreenID()
        TorlaBex.ShowScreenID = cbxScreenID.Checked
        If cbxScreenID.Checked = True Then

            TorlaBex.wpfScreenIDlabel.Content = TorlaBex.ScreenID
            TorlaBex.wpfScreenIDlabel.Visibility = Windows.Visibility.Visible
            TorlaBex.wpfScreenIDlabelShadow.Content = TorlaBex.ScreenID
            TorlaBex.wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Visible
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateShowScreenID()
            End If

        Else
            TorlaBex.wpfScreenIDlabel.Visibility = Windows.Visibility.Hidden
            TorlaBex.wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Hidden
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateHideScreenID()
            End If
        End If
        TorlaBex.Invalidate()
    End Sub

    ''' <summary>
    ''' Writes the new number to both labels and to ScreenID even while they are hidden, so a later
    ''' UpdateScreenID shows the current value. Unlike the offset handlers, this one does not check
    ''' MuteValueChangedEvents.
    ''' </summary>
    Private Sub numID_ValueChanged(sender As Object, e As System.EventArgs) Handles numID.ValueChanged
        TorlaBex.wpfScreenIDlabel.Content = numID.Value
        TorlaBex.wpfScreenIDlabelShadow.Content = numID.Value
        TorlaBex.ScreenID = numID.Value
        TorlaBex.Invalidate()
        If TorlaBex.isConnected = True Then
            TorlaBex.UpdateSetScreenID()
        End If
    End Sub



    Private Sub cbxIP_CheckedChanged(sender As Object, e As System.EventArgs) Handles cbxIP.CheckedChanged
        UpdateIP()
    End Sub

    ''' <summary>
    ''' Works like UpdateScreenID, but the text is LocalIpString, which is read each time the labels
    ''' are shown.
    ''' </summary>
    Private Sub UpdateIP()
        TorlaBex.ShowIP = cbxIP.Checked
        If cbxIP.Checked = True Then
            TorlaBex.wpfIPlabel.Content = TorlaBex.LocalIpString
            TorlaBex.wpfIPlabelShadow.Content = TorlaBex.LocalIpString
            TorlaBex.wpfIPlabel.Visibility = Windows.Visibility.Visible
            TorlaBex.wpfIPlabelShadow.Visibility = Windows.Visibility.Visible
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateShowIP()
            End If
        Else

            TorlaBex.wpfIPlabel.Visibility = Windows.Visibility.Hidden
            TorlaBex.wpfIPlabelShadow.Visibility = Windows.Visibility.Hidden
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateHideIP()
            End If
        End If
        TorlaBex.Invalidate()
    End Sub

    ''' <summary>
    ''' Only stores the value; it does not repaint, mark changes or notify the connected side.
    ''' </summary>
    Private Sub numPrecision_ValueChanged(sender As Object, e As System.EventArgs) Handles numPrecision.ValueChanged
        TorlaBex.Precision = numPrecision.Value

    End Sub

    Private Sub cbxBorder_Click(sender As Object, e As System.EventArgs) Handles cbxBorder.Click
        UpdateBorder()
    End Sub

    ''' <summary>
    ''' The Contains guards add VPBorder at most once and send a show or hide message only when the
    ''' grid really changes. For example, two calls in a row with cbxBorder checked add the border
    ''' and send UpdateShowBorder once.
    ''' </summary>
    Public Sub UpdateBorder()
        TorlaBex.Border = cbxBorder.Checked
        If TorlaBex.Border = True Then
            If Not TorlaBex.wpfgrid.Children.Contains(TorlaBex.VPBorder) Then

                TorlaBex.wpfgrid.Children.Add(TorlaBex.VPBorder)
                If TorlaBex.isConnected = True Then
                    TorlaBex.UpdateShowBorder()
                End If
            End If

        Else
            If TorlaBex.wpfgrid.Children.Contains(TorlaBex.VPBorder) Then
                TorlaBex.wpfgrid.Children.Remove(TorlaBex.VPBorder)
                If TorlaBex.isConnected = True Then
                    TorlaBex.UpdateHideBorder()
                End If
            End If

        End If

        TorlaBex.Invalidate()

    End Sub

    ''' <summary>
    ''' Switches to wireframe drawing, clears the zoom-texture bypass and marks the project changed.
    ''' </summary>
    Private Sub btnWireframe_Click(sender As Object, e As System.EventArgs) Handles btnWireframe.Click
        TorlaBex.DrawWireFramesOnly()
        TorlaBex.BypassZoomTexture = False
        TorlaBex.changesmade = True

    End Sub


    ''' <summary>
    ''' lfile is reset before each use to single selection, an empty name and an all-files filter.
    ''' TextureFile changes only on OK, and UpdateTextureFile is then called.
    ''' </summary>
    Private Sub btnloadTexture_Click(sender As Object, e As System.EventArgs) Handles btnLoadTexture.Click
        TorlaBex.lfile.Multiselect = False
        TorlaBex.lfile.FileName = ""
        TorlaBex.lfile.Filter = "All Files(*.*)|*.*"
        If TorlaBex.lfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TorlaBex.TextureFile = TorlaBex.lfile.FileName
            TorlaBex.UpdateTextureFile()

        End If
    End Sub


    Private Sub btnVideoInput_Click(sender As Object, e As System.EventArgs) Handles btnVideoInput.Click
        TorlaBex.UpdateVideoInputBrush()
    End Sub

    Private Sub btnDefaultTexture_Click(sender As Object, e As System.EventArgs) Handles btnDefaultTexture.Click
        ' The texture path and mask mode are cleared before DefaultTexture runs, and the project
        ' is marked as having unsaved edits.
        TorlaBex.TextureFile = ""
        TorlaBex.isMaskMode = False

        TorlaBex.DefaultTexture()
        TorlaBex.BypassZoomTexture = False
        TorlaBex.changesmade = True
        TorlaBex.exitwithsave = True
        If TorlaBex.isConnected = True Then
            TorlaBex.UpdateSetDefaultTexture()
        End If

    End Sub

    Private Sub HelpToolStripMenuItem_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles HelpToolStripMenuItem.MouseUp
        ' Help is placed 200 pixels right of TorlaBex's left edge, at a fixed height of 200.
        Help.Location = New Point(TorlaBex.Location.X + 200, 200)
        Help.Show()

    End Sub



    ''' <summary>
    ''' SWAPXY, INVX and INVY simply mirror their checkboxes. They do not set changesmade or
    ''' exitwithsave and do not notify the connected side.
    ''' </summary>
    Private Sub cbxSwapXY_Click(sender As Object, e As System.EventArgs) Handles cbxSwapXY.Click
        If (cbxSwapXY.Checked) Then
            TorlaBex.SWAPXY = True
        Else
            TorlaBex.SWAPXY = False

        End If
    End Sub

    Private Sub cbxInvX_Click(sender As Object, e As System.EventArgs) Handles cbxInvX.Click
        If (cbxInvX.Checked) Then
            TorlaBex.INVX = True
        Else
            TorlaBex.INVX = False

        End If
    End Sub

    Private Sub cbxInvY_Click(sender As Object, e As System.EventArgs) Handles cbxInvY.Click
        If (cbxInvY.Checked) Then
            TorlaBex.INVY = True
        Else
            TorlaBex.INVY = False

        End If
    End Sub

    Private Sub numZoom_ValueChanged(sender As Object, e As System.EventArgs) Handles numZoom.ValueChanged

        If Not MuteValueChangedEvents Then

            ' The value goes to TorlaBex and, if MeshCol holds CurrentMeshName, also to that
            ' MeshItem. When it does not, only the global factor changes and no wire brush is
            ' refreshed.
            TorlaBex.Zfactor = numZoom.Value
            ' MeshCol is looked up by name. The value is written to the MeshItem and its wire
            ' brush is refreshed only when that key exists.
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Zfactor = numZoom.Value
            End If
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).UpdateWireBrush()
            End If
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateSetZoomValue()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as numZoom_ValueChanged: the global value, then the current
    ''' MeshItem when present, then the unsaved flags and the connected update.
    ''' </summary>
    Private Sub numAspect_ValueChanged(sender As Object, e As System.EventArgs) Handles numAspect.ValueChanged
        If Not MuteValueChangedEvents Then
            TorlaBex.Aspectfactor = numAspect.Value
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Aspectfactor = numAspect.Value
            End If
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).UpdateWireBrush()
            End If
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateSetAspectValue()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as zoom and aspect. numXOff and numYOff both send
    ''' UpdateSetXYOffset, which carries both offsets.
    ''' </summary>
    Private Sub numXOff_ValueChanged(sender As Object, e As System.EventArgs) Handles numXOff.ValueChanged
        If Not MuteValueChangedEvents Then

            TorlaBex.XOffset = numXOff.Value
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).XOffset = numXOff.Value
            End If

            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).UpdateWireBrush()
            End If
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateSetXYOffset()
            End If
        End If
    End Sub

    Private Sub numYOff_ValueChanged(sender As Object, e As System.EventArgs) Handles numYOff.ValueChanged
        If Not MuteValueChangedEvents Then

            TorlaBex.YOffset = numYOff.Value
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).YOffset = numYOff.Value
            End If
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).UpdateWireBrush()
            End If
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateSetXYOffset()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The depth is stored negated, so numZ at 5 gives a ZOffset of -5. Only the global value
    ''' changes; no MeshItem is written and no wire brush is refreshed. It also sends
    ''' UpdateSetXYOffset.
    ''' </summary>
    Private Sub numZ_ValueChanged(sender As Object, e As System.EventArgs) Handles numZ.ValueChanged
        If Not MuteValueChangedEvents Then

            TorlaBex.ZOffset = -1 * numZ.Value
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected = True Then
                TorlaBex.UpdateSetXYOffset()
            End If
        End If

    End Sub
End Class
