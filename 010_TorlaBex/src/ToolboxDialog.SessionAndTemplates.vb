' Holds the toolbox's menu, toolbar and tab handlers that drive the TorlaBex window and the forms
' around it. Session items disconnect clients or clear the single connectedIPID, then rebuild
' RemoteList. The network scan empties the session menus and IP collections before sending a UDP
' status request. The Dual, Tripple and Quad head items open NewGrid modally and, on OK, reset
' mask, texture, camera, colours and undo state in one fixed sequence. Other handlers set draw
' mode, camera size, texture or mask display, and the SolvoTo and NatNet links, mostly marking
' changesmade so the work counts as unsaved.
Partial Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached to the session menu items;
    ''' sender.text is late-bound, so sender must expose a Text property. The item text "All"
    ''' disconnects every entry in SessionCollection. Any other text is taken as one member's ID;
    ''' connectedIPID is cleared only when it equals that ID, so leaving a different member keeps
    ''' the current connection.
    ''' </summary>
    Public Sub LeaveSessionToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        If sender.text = "All" Then
            For Each member As String In TorlaBex.SessionCollection
                ' Cleared on every pass, so after the loop no member is the connected one,
                ' whichever order the members come in.
                TorlaBex.connectedIPID = ""
                TorlaBex.DisconnectToClient(member)
            Next
            UpdateMeText()
        Else
            If TorlaBex.connectedIPID = sender.text Then
                TorlaBex.connectedIPID = ""
                UpdateMeText()
            End If
            TorlaBex.DisconnectToClient(sender.text)
        End If
        ' RemoteList is rebuilt after either branch so its member buttons match the session that
        ' remains.
        RemoteList.InitSessionMember()
        RemoteList.ResetButtonColors()
    End Sub

    Private Sub ScanNetworkToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles ScanNetworkToolStripMenuItem.Click
        ' Each of the four drop-downs is cut down to a single "None" item, so no entries from an
        ' earlier scan remain.
        JoinSessionToolStripMenuItem.DropDownItems.Clear()
        JoinSessionToolStripMenuItem.DropDownItems.Add("None")

        LeaveSessionToolStripMenuItem.DropDownItems.Clear()
        LeaveSessionToolStripMenuItem.DropDownItems.Add("None")

        StartPrimaryOutputToolStripMenuItem.DropDownItems.Clear()
        StartPrimaryOutputToolStripMenuItem.DropDownItems.Add("None")

        StartSecondaryOutputToolStripMenuItem.DropDownItems.Clear()
        StartSecondaryOutputToolStripMenuItem.DropDownItems.Add("None")

        ' Both IP collections are emptied before the status request goes out, so they hold nothing
        ' from before this scan.
        TorlaBex.WarpIPcollection.Clear()
        TorlaBex.PBMenuIPcollection.Clear()
        TorlaBex.UDPSendStatusRequest()
    End Sub

    Private Sub ShowRemoteMemberToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowRemoteMemberToolStripMenuItem.Click
        RemoteList.StartPosition = FormStartPosition.Manual
        ' Manual StartPosition lets this Location take effect on Show. RemoteList is placed
        ' WarpWidth + 2 pixels right of this form's left edge, at the same top; e.g. form at X=100
        ' with WarpWidth 300 puts it at X=402.
        RemoteList.Location = New Point(Me.Location.X + TorlaBex.WarpWidth + 2, Me.Location.Y)
        RemoteList.Show()
        RemoteList.InitSessionMember()
    End Sub

    Private Sub toolbox_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
    End Sub

    ''' <summary>
    ''' Buttons 13, 14 and 15 act as a radio group on MouseDown: each one checks itself, unchecks
    ''' the other two, sets the matching dmode (15 obj, 13 ffd, 14 mesh) and invalidates TorlaBex so
    ''' it repaints in the new mode.
    ''' </summary>
    Private Sub ToolStripButton15_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButton15.MouseDown
        ToolStripButton13.Checked = False
        ToolStripButton14.Checked = False
        ToolStripButton15.Checked = True
        TorlaBex.dmode = TorlaBex.drawmode.obj
        TorlaBex.Invalidate()
    End Sub

    Private Sub ToolStripButton13_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButton13.MouseDown
        ToolStripButton13.Checked = True
        ToolStripButton14.Checked = False
        ToolStripButton15.Checked = False
        TorlaBex.dmode = TorlaBex.drawmode.ffd
        TorlaBex.Invalidate()
    End Sub

    Private Sub ToolStripButton14_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ToolStripButton14.MouseDown
        ToolStripButton14.Checked = True
        ToolStripButton13.Checked = False
        ToolStripButton15.Checked = False
        TorlaBex.dmode = TorlaBex.drawmode.mesh
        TorlaBex.Invalidate()
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SettingsToolStripMenuItem.Click
        ' Opened modeless at 100,100 from this form's corner; Focus and BringToFront bring it
        ' forward when it is already open behind other windows.
        Settings.StartPosition = FormStartPosition.Manual
        Settings.Location = New Point(Me.Location.X + 100, Me.Location.Y + 100)
        Settings.Show()
        Settings.Focus()
        Settings.BringToFront()
    End Sub

    ''' <summary>
    ''' Only the local connectedIPID is cleared; DisconnectToClient is not called and
    ''' SessionCollection is left as it is, so the member stays in the session.
    ''' </summary>
    Private Sub DisconnectToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles DisconnectToolStripMenuItem1.Click
        TorlaBex.connectedIPID = ""
        UpdateMeText()
        RemoteList.ResetButtonColors()
        RemoteList.InitSessionMember()
    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        ' UpdateCloseClient runs while connectedIPID still names the client; the ID is cleared
        ' only afterwards. The Contains check means an ID missing from SessionCollection is
        ' skipped rather than removed.
        TorlaBex.UpdateCloseClient()
        If TorlaBex.SessionCollection.Contains(TorlaBex.connectedIPID) Then
            TorlaBex.SessionCollection.Remove(TorlaBex.connectedIPID)
        End If
        TorlaBex.connectedIPID = ""
        UpdateMeText()
        RemoteList.ResetButtonColors()
        RemoteList.InitSessionMember()
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Index 2 is the texture tab and index 3 the mask tab; any other tab changes nothing here.
        Select Case TabControl1.SelectedIndex
            Case 2  'textures
                ' With UseImageBrush off, the texture tab switches to the video brush and none of
                ' the texture or label steps below run.
                If TorlaBex.UseImageBrush Then
                    TorlaBex.BypassZoomTexture = False
                    TorlaBex.changesmade = True
                    TorlaBex.ShowTexture()
                    ' Each local mode change is followed by an Update call only when isConnected,
                    ' so a remote client gets the same texture mode and texture display.
                    If TorlaBex.isConnected Then
                        TorlaBex.UpdateTextureMode()
                    End If
                    TorlaBex.TextureMode()
                    If TorlaBex.isConnected Then
                        TorlaBex.UpdateShowTexture()
                    End If
                    ' The screen-ID and IP labels with their shadows become visible only when
                    ' their checkboxes are ticked; the mask tab hides the same pairs.
                    If cbxScreenID.Checked Then
                        TorlaBex.wpfScreenIDlabel.Visibility = System.Windows.Visibility.Visible
                        TorlaBex.wpfScreenIDlabelShadow.Visibility = System.Windows.Visibility.Visible
                    End If
                    If cbxIP.Checked Then
                        TorlaBex.wpfIPlabel.Visibility = System.Windows.Visibility.Visible
                        TorlaBex.wpfIPlabelShadow.Visibility = System.Windows.Visibility.Visible
                    End If
                Else
                    TorlaBex.UpdateToVideoBrush()
                End If
            Case 3  'mask texture
                TorlaBex.BypassZoomTexture = False
                TorlaBex.changesmade = True
                TorlaBex.ShowTexture()
                If TorlaBex.isConnected Then
                    TorlaBex.UpdateTextureMode()
                End If
                TorlaBex.MaskMode()
                If TorlaBex.isConnected Then
                    TorlaBex.UpdateShowMask()
                End If
                If cbxScreenID.Checked Then
                    TorlaBex.wpfScreenIDlabel.Visibility = System.Windows.Visibility.Hidden
                    TorlaBex.wpfScreenIDlabelShadow.Visibility = System.Windows.Visibility.Hidden
                End If
                If cbxIP.Checked Then
                    TorlaBex.wpfIPlabel.Visibility = System.Windows.Visibility.Hidden
                    TorlaBex.wpfIPlabelShadow.Visibility = System.Windows.Visibility.Hidden
                End If
        End Select
    End Sub

    Private Sub ActivateAllVerticesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ActivateAllVerticesToolStripMenuItem.Click
        ' Both bounds are inclusive, so OutP is walked over ResolutionX + 1 by ResolutionY + 1
        ' points; e.g. ResolutionX = 3 visits columns 0 to 3.
        For i As Integer = 0 To TorlaBex.ResolutionX
            For j As Integer = 0 To TorlaBex.ResolutionY
                TorlaBex.OutP(i, j).NotInUse = False
            Next
        Next
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub

    Private Sub MergeMultipleWarpFilesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MergeMultipleWarpFilesToolStripMenuItem.Click
        mergeDxFiles.mergeDx()
    End Sub

    ''' <summary>
    ''' MuteUpdateMeshIndexChangedUndo is raised while the combo box is refilled from MeshCol, so
    ''' selection changes in that time store no undo entry.
    ''' </summary>
    Sub RefreshMeshItemList()
        MuteUpdateMeshIndexChangedUndo = True
        tscmbMeshlist.Items.Clear()
        For Each mi As MeshItem In TorlaBex.MeshCol
            tscmbMeshlist.Items.Add(mi.Name)
        Next
        MuteUpdateMeshIndexChangedUndo = False
    End Sub

    ''' <summary>
    ''' Selects every index in turn. Each change raises tscmbMeshlist_SelectedIndexChanged, which
    ''' runs SwitchObj and UpdateFFD for that mesh with undo recording muted; with 3 items, meshes
    ''' 0, 1 and 2 are switched to and the list ends on index 2. An empty list does nothing.
    ''' </summary>
    Sub RefreshMeshList()
        MuteUpdateMeshIndexChangedUndo = True
        For j As Integer = 0 To tscmbMeshlist.Items.Count - 1
            tscmbMeshlist.SelectedIndex = j
        Next
        MuteUpdateMeshIndexChangedUndo = False
    End Sub

    Private Sub tscmbMeshlist_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles tscmbMeshlist.SelectedIndexChanged
        Dim oldMeshname As String
        Dim newMeshname As String
        ' The current mesh name is read before SwitchObj so the undo entry holds both the old and
        ' the new selection.
        oldMeshname = TorlaBex.CurrentMeshName
        newMeshname = tscmbMeshlist.SelectedItem.ToString
        If Not MuteUpdateMeshIndexChangedUndo Then
            TorlaBex.UndoStoreObjSelection(oldMeshname, newMeshname, False)
        End If
        TorlaBex.SwitchObj(newMeshname)
        UpdateFFD()
    End Sub

    Private Sub DualHeadToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DualHeadToolStripMenuItem.Click
        ' NewGrid is preset to 3 x 3 with its offset, aspect, size, width, height and count
        ' controls turned off and unchecked, so only the head-layout Type decides what grid is
        ' built.
        NewGrid.numNX.Value = 3
        NewGrid.numNY.Value = 3
        NewGrid.cbxOffset.Enabled = False
        NewGrid.cmbAspect.Enabled = False
        NewGrid.cbxSize.Enabled = False
        NewGrid.numH.Enabled = False
        NewGrid.numW.Enabled = False
        NewGrid.numCount.Enabled = False
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.cbxUnits.Checked = False
        NewGrid.Type = NewGrid.newtypes.DualHead

        ' Stays raised through the modal dialog and the whole reset below, so control changes made
        ' in code, such as numOpacity or the checkboxes, do not run their value-changed logic; it
        ' is lowered even when the dialog is cancelled.
        toolbox.MuteValueChangedEvents = True
        ' Everything up to End If runs only on OK; Cancel leaves the current warp untouched.
        If NewGrid.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then
            loadSettings.LastLoadedFileName = ""

            cbxCalibrationMode.Checked = False
            cbxBG.Checked = False
            PlanarMappingModeToolStripMenuItem.Checked = False
            TorlaBex.PlanarMode = False
            TorlaBex.HideBG()
            ' The video is stopped, and then removed from wpfgrid only if it is a child, so the
            ' reset also works when no video was showing.
            TorlaBex.MEELDSVIDEO.Stop()
            If TorlaBex.wpfgrid.Children.Contains(TorlaBex.MEELDSVIDEO) Then
                TorlaBex.wpfgrid.Children.Remove(TorlaBex.MEELDSVIDEO)
            End If

            TorlaBex.deselectInP()
            TorlaBex.deselectOutP()
            TorlaBex.deselect3Ds()
            CamResetToDefault()

            DeleteAllMarkers()

            numOpacity.Value = 255

            ' Clearing the strokes and painting the background white leaves an empty mask.
            MaskCanvas.ICMask.Strokes.Clear()
            MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)

            TorlaBex.isMaskMode = False
            TorlaBex.DefaultTexture()
            TorlaBex.BypassZoomTexture = False

            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            ' A connected client is sent the default texture too, so the remote output matches
            ' this reset.
            If TorlaBex.isConnected Then
                TorlaBex.UpdateSetDefaultTexture()
            End If
            ' Selecting index 0 raises tscmbMeshlist_SelectedIndexChanged, which switches to the
            ' first mesh; undo is not muted here, so that change may store an undo entry.
            tscmbMeshlist.SelectedIndex = 0
            TorlaBex.changesmade = True
            cbxBorder.Checked = True
            UpdateBorder()
            TorlaBex.SetMeshColor(Color.White)
            btnGridCol.BackColor = Color.White
            TorlaBex.SWireSetColor(Color.White)
            TorlaBex.BackColor = Color.Black
            ' transcol is set to the same black as the background and its colour button, so the
            ' three stay matched.
            transcol = Color.Black
            btnBGCol.BackColor = Color.Black
            TorlaBex.SetWPFBGColor(Color.Black)

            m_lastSelectedFileName = ""
            UpdateMeText()
            ' UndoInit is the last step, after the mesh selection and colour changes above.
            TorlaBex.UndoInit()
        End If
        toolbox.MuteValueChangedEvents = False
    End Sub

    ''' <summary>
    ''' Follows the same steps as the dual-head item; only NewGrid.Type differs, set to TrippleHead.
    ''' </summary>
    Private Sub TrippleHeadToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles TrippleHeadToolStripMenuItem.Click
        NewGrid.numNX.Value = 3
        NewGrid.numNY.Value = 3
        NewGrid.cbxOffset.Enabled = False
        NewGrid.cmbAspect.Enabled = False
        NewGrid.cbxSize.Enabled = False
        NewGrid.numH.Enabled = False
        NewGrid.numW.Enabled = False
        NewGrid.Type = NewGrid.newtypes.TrippleHead
        NewGrid.numCount.Enabled = False
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.cbxUnits.Checked = False

        ' Muted for the dialog and the reset, and lowered again whether or not OK was chosen.
        toolbox.MuteValueChangedEvents = True
        If NewGrid.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then
            loadSettings.LastLoadedFileName = ""

            cbxCalibrationMode.Checked = False
            cbxBG.Checked = False
            PlanarMappingModeToolStripMenuItem.Checked = False
            TorlaBex.PlanarMode = False
            TorlaBex.HideBG()
            TorlaBex.MEELDSVIDEO.Stop()
            If TorlaBex.wpfgrid.Children.Contains(TorlaBex.MEELDSVIDEO) Then
                TorlaBex.wpfgrid.Children.Remove(TorlaBex.MEELDSVIDEO)
            End If

            TorlaBex.deselectInP()
            TorlaBex.deselectOutP()
            TorlaBex.deselect3Ds()
            CamResetToDefault()

            DeleteAllMarkers()

            numOpacity.Value = 255

            MaskCanvas.ICMask.Strokes.Clear()
            MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)

            TorlaBex.isMaskMode = False
            TorlaBex.DefaultTexture()
            TorlaBex.BypassZoomTexture = False

            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected Then
                TorlaBex.UpdateSetDefaultTexture()
            End If
            ' Raises the mesh-list handler and switches to the first mesh before UndoInit runs
            ' below.
            tscmbMeshlist.SelectedIndex = 0
            TorlaBex.changesmade = True
            cbxBorder.Checked = True
            UpdateBorder()
            TorlaBex.SetMeshColor(Color.White)
            btnGridCol.BackColor = Color.White
            TorlaBex.SWireSetColor(Color.White)
            TorlaBex.BackColor = Color.Black
            transcol = Color.Black
            btnBGCol.BackColor = Color.Black
            TorlaBex.SetWPFBGColor(Color.Black)

            m_lastSelectedFileName = ""
            UpdateMeText()
            TorlaBex.UndoInit()

        End If
        toolbox.MuteValueChangedEvents = False
    End Sub

    ''' <summary>
    ''' Follows the same steps as the dual-head item with NewGrid.Type set to Quad.
    ''' </summary>
    Private Sub QuadToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles QuadToolStripMenuItem.Click
        NewGrid.numNX.Value = 3
        NewGrid.numNY.Value = 3
        NewGrid.cbxOffset.Enabled = False
        NewGrid.cmbAspect.Enabled = False
        NewGrid.cbxSize.Enabled = False
        NewGrid.numH.Enabled = False
        NewGrid.numW.Enabled = False
        NewGrid.Type = NewGrid.newtypes.Quad
        NewGrid.numCount.Enabled = False
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.cbxUnits.Checked = False

        ' Muted for the dialog and the reset, and lowered again whether or not OK was chosen.
        toolbox.MuteValueChangedEvents = True
        If NewGrid.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then
            loadSettings.LastLoadedFileName = ""

            cbxCalibrationMode.Checked = False
            cbxBG.Checked = False
            PlanarMappingModeToolStripMenuItem.Checked = False
            TorlaBex.PlanarMode = False
            TorlaBex.HideBG()
            TorlaBex.MEELDSVIDEO.Stop()
            If TorlaBex.wpfgrid.Children.Contains(TorlaBex.MEELDSVIDEO) Then
                TorlaBex.wpfgrid.Children.Remove(TorlaBex.MEELDSVIDEO)
            End If

            TorlaBex.deselectInP()
            TorlaBex.deselectOutP()
            TorlaBex.deselect3Ds()
            CamResetToDefault()

            DeleteAllMarkers()

            numOpacity.Value = 255

            MaskCanvas.ICMask.Strokes.Clear()
            MaskCanvas.ICMask.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)

            TorlaBex.isMaskMode = False
            TorlaBex.DefaultTexture()
            TorlaBex.BypassZoomTexture = False

            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            If TorlaBex.isConnected Then
                TorlaBex.UpdateSetDefaultTexture()
            End If
            ' Raises the mesh-list handler and switches to the first mesh before UndoInit runs
            ' below.
            tscmbMeshlist.SelectedIndex = 0
            TorlaBex.changesmade = True
            cbxBorder.Checked = True
            UpdateBorder()
            TorlaBex.SetMeshColor(Color.White)
            btnGridCol.BackColor = Color.White
            TorlaBex.SWireSetColor(Color.White)
            TorlaBex.BackColor = Color.Black
            transcol = Color.Black
            btnBGCol.BackColor = Color.Black
            TorlaBex.SetWPFBGColor(Color.Black)
            m_lastSelectedFileName = ""
            UpdateMeText()
            TorlaBex.UndoInit()
        End If
        toolbox.MuteValueChangedEvents = False
    End Sub

    Private Sub NoneToolStripMenuItem4_Click(sender As System.Object, e As System.EventArgs) Handles NoneToolStripMenuItem4.Click
        ' Camera drawing is turned off while CamSize keeps its last value; each size item below
        ' turns drawing back on and sets its own size.
        TorlaBex.doDrawCam = False
        TorlaBex.changesmade = True
    End Sub

    ''' <summary>
    ''' The camera-size items all follow one pattern: turn on camera drawing, set CamSize to the
    ''' width and height in the item's name, and set changesmade so the change counts as unsaved.
    ''' </summary>
    Private Sub X480ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X480ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(640, 480)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X600ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X600ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(800, 600)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X832ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X832ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(832, 832)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X768ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X768ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(1024, 768)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X720ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X720ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(1280, 720)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X1024ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X1024ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(1280, 1024)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X1200ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X1200ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(1600, 1200)
        TorlaBex.changesmade = True
    End Sub

    Private Sub X1080ToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles X1080ToolStripMenuItem.Click
        TorlaBex.doDrawCam = True
        TorlaBex.CamSize = New Size(1920, 1080)
        TorlaBex.changesmade = True
    End Sub

    Private Sub ExportCameraLookupToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExportCameraLookupToolStripMenuItem.Click
        TorlaBex.ExportCamLookUp()
    End Sub

    Private Sub cbxPBLink_Click(sender As System.Object, e As System.EventArgs) Handles cbxPBLink.Click
        ' On checking, the current site and device values are copied in before SolvoToEnabled is
        ' set, so the link starts with the IDs shown on screen.
        If cbxPBLink.Checked Then
            SolvoTo.SolvoToSiteID = numSite.Value
            SolvoTo.SolvoToDeviceID = numDevice.Value
            SolvoTo.SolvoToEnabled = True
        Else
            SolvoTo.SolvoToEnabled = False
        End If
    End Sub

    Private Sub numSite_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numSite.ValueChanged
        ' Copies the value on every change, even while the link is off, so enabling it later uses
        ' the newest ID.
        SolvoTo.SolvoToSiteID = numSite.Value
    End Sub

    Private Sub numDevice_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numDevice.ValueChanged
        SolvoTo.SolvoToDeviceID = numDevice.Value
    End Sub

    ''' <summary>
    ''' Frames from a NatNet server move the corners of the FFD grid while this is checked.
    ''' </summary>
    Private Sub cbxNatNet_Click(sender As System.Object, e As System.EventArgs) Handles cbxNatNet.Click
        ' Each check creates a new UDPConnection, adds the NatNetNewMessage handler and starts
        ' multicast on the port and group address from My.Settings. Unchecking stops the existing
        ' receiver; the Nothing check covers unchecking before any receiver was made.
        If cbxNatNet.Checked Then
            NatNet.NatNetReceiver = New UDPConnection(TorlaBex)
            AddHandler NatNet.NatNetReceiver.NewMessage, AddressOf NatNet.NatNetNewMessage
            NatNet.NatNetReceiver.StartConnectionMulticast(My.Settings.NatNetPort, My.Settings.NatNetMulticastIp)
        ElseIf NatNet.NatNetReceiver IsNot Nothing Then
            NatNet.NatNetReceiver.StopConnection()
        End If
        ' NatNetTrackingActive mirrors the checkbox after the receiver has been started or
        ' stopped.
        TorlaBex.NatNetTrackingActive = cbxNatNet.Checked
    End Sub

End Class
