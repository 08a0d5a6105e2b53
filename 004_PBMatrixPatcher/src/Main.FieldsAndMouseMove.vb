' Lets the user place and edit lighting fixtures on a gridded canvas, both on the form and on
' Panel1. Each mouse move turns the pointer into grid cells and shows them in the status bar. In
' the Patch view it also shows the DMX address under the pointer. While mousehit is set and the
' mouse is in use, the move, scale and rotate modes edit each selected fixture in either its Patch
' or its Map coordinate set. Otherwise the move stretches the selection rectangle. Edits that use
' mousedelta are recomputed from mousedeltastart and the fixtures' *Start values, which must hold
' their state from the start of the drag. Moves instead add up the grid step since
' lastXpos/lastYpos, which every event stores as it ends.
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region
#Region "Cursors"
    'custom cursors
#End Region

    'DrawingMouse

    Private Sub UpdateTextFields(ByRef item As DMXFixture, ByVal fixturemode As FixtureModes)
        ' A Nothing item clears every field and re-enables the addressing controls, so the panel
        ' is left ready for the next selection.
        If Not item Is Nothing Then
            lblVendor.Text = item.Manufacturer
            lblType.Text = item.Name
            txtAlias.Text = item.AliasName
            txtStartAddress.Text = item.StartAddress
            txtSubnet.Text = item.ArtnetSubnet
            txtUniverse.Text = item.ArtnetDMXUniverse
            txtFixtureIP.Text = item.TargetIP
            cmbDMXProtocol.Text = item.DMXProtocolStr
            cbxKiSync.Checked = item.KiSync
            txtKiNetHWPort.Text = item.KiNetPhysicalPort
            txtAdapter.Text = item.ArtnetAdapter
            ' A fixture that is not DMX still shows its address values, but its addressing
            ' controls are locked so they cannot be edited.
            If item.IsDMXFixture = True Then
                txtStartAddress.Enabled = True
                txtSubnet.Enabled = True
                txtUniverse.Enabled = True
                txtFixtureIP.Enabled = True
                cmbDMXProtocol.Enabled = True
                cbxKiSync.Enabled = True
                txtKiNetHWPort.Enabled = True
                txtAdapter.Enabled = True

            Else
                txtStartAddress.Enabled = False
                txtSubnet.Enabled = False
                txtUniverse.Enabled = False
                txtFixtureIP.Enabled = False
                cmbDMXProtocol.Enabled = False
                cbxKiSync.Enabled = False
                txtKiNetHWPort.Enabled = False
                txtAdapter.Enabled = False
            End If
            ' Only Patch and Map fill the angle, location and size fields; any other mode leaves
            ' their old text in place. Size is shown as a percentage of the nominal Size: a
            ' drawing width of 30 with Size.Width 20 gives 30 / 0.2 = 150.
            If fixturemode = FixtureModes.Patch Then
                txtAngle.Text = item.Rotation
                txtLocX.Text = item.Position.X
                txtLocY.Text = item.Position.Y
                txtSizeW.Text = item.DrawingSize.Width / (item.Size.Width / 100)
                txtSizeH.Text = item.DrawingSize.Height / (item.Size.Height / 100)
            End If
            If fixturemode = FixtureModes.Map Then
                txtAngle.Text = item.MapRotation
                txtLocX.Text = item.MapPosition.X
                txtLocY.Text = item.MapPosition.Y
                txtSizeW.Text = item.MapDrawingSize.Width / (item.MapSize.Width / 100)
                txtSizeH.Text = item.MapDrawingSize.Height / (item.MapSize.Height / 100)
            End If
        Else
            lblVendor.Text = ""
            lblType.Text = ""
            txtAlias.Text = ""
            txtStartAddress.Text = ""
            txtSubnet.Text = ""
            txtUniverse.Text = ""
            txtFixtureIP.Text = ""
            cmbDMXProtocol.Text = ""
            cbxKiSync.Checked = False
            txtKiNetHWPort.Text = ""
            txtAdapter.Text = ""
            txtAngle.Text = ""
            txtLocX.Text = ""
            txtLocY.Text = ""
            txtSizeW.Text = ""
            txtSizeH.Text = ""

            txtStartAddress.Enabled = True
            txtSubnet.Enabled = True
            txtUniverse.Enabled = True
            txtFixtureIP.Enabled = True
            cmbDMXProtocol.Enabled = True
            cbxKiSync.Enabled = True
            txtKiNetHWPort.Enabled = True
            txtAdapter.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Picks the cursor that matches the current InputMode when the pointer enters the form or
    ''' Panel1. Case Else, which includes scaleGroup, leaves the cursor as it was.
    ''' </summary>
    Private Sub PanelPatch_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, Panel1.MouseEnter

        Select Case InputMode
            Case Inputmodes.addItem
                Me.Cursor = Cursors.Cross
            Case Inputmodes.moveItem
                Me.Cursor = curMove
            Case Inputmodes.rotateItem
                Me.Cursor = curRotate
            Case Inputmodes.rotateGroup
                Me.Cursor = curRotate
            Case Inputmodes.scaleItem
                Me.Cursor = curScale
            Case Inputmodes.selectItem
                Me.Cursor = Cursors.Arrow
            Case Inputmodes.dragall
                Me.Cursor = curDrag
            Case Inputmodes.quickpatch
                Me.Cursor = curPatch
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Restores the default cursor on leaving, so the tool cursor shows only over the canvas.
    ''' </summary>
    Private Sub PanelPatch_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave, Panel1.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs for moves over both the form and Panel1. x and y are relative to whichever control
    ''' raised the event, and the scale, rotate and drag deltas below use these raw pixels.
    ''' </summary>
    Private Sub PanelPatch_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, Panel1.MouseMove
        Dim x, y As Integer
        x = e.X
        y = e.Y
        Me.PointToClient(e.Location)
        ' The cursor is set again on every move, so a change of InputMode while the pointer is
        ' already inside shows up without a new MouseEnter.
        Select Case InputMode
            Case Inputmodes.addItem
                Me.Cursor = Cursors.Cross
            Case Inputmodes.moveItem
                Me.Cursor = curMove
            Case Inputmodes.rotateItem
                Me.Cursor = curRotate
            Case Inputmodes.rotateGroup
                Me.Cursor = curRotate
            Case Inputmodes.scaleItem
                Me.Cursor = curScale
            Case Inputmodes.selectItem
                Me.Cursor = Cursors.Arrow
            Case Inputmodes.dragall
                Me.Cursor = curDrag
            Case Inputmodes.quickpatch
                Me.Cursor = curPatch
            Case Else
        End Select
        Dim local As Point
        ' The form-relative pointer is the default. For Panel1 the event's own panel-relative
        ' coordinates are used instead, because the panel draws with its own origin.
        local = Me.PointToClient(Control.MousePosition)
        If sender.name = "Panel1" Then
            local = New Point(x, y)
        End If
        Dim CurrentPositionX As Integer
        Dim CurrentPositionY As Integer
        ' Removes the view offset and rounds to the nearest grid cell by adding half a cell first.
        ' With m_GridSpace 10, offset 0 and pixel 57: (57 + 5) / 10 = 6.2, which gives 6. CInt
        ' rounds exact halves to the even number, so 6.5 gives 6.
        CurrentPositionX = CInt((local.X - Viewoffset.X + m_GridSpace / 2) / m_GridSpace)
        CurrentPositionY = CInt((local.Y - Viewoffset.Y + m_GridSpace / 2) / m_GridSpace)
        CopyTargetLocation = New Point(CurrentPositionX, CurrentPositionY)
        XStripStatusLabel.Text = "X: " & CurrentPositionX
        YStripStatusLabel.Text = "Y: " & CurrentPositionY
        PatchToolStripStatusLabel.Text = "Patch: "
        ' The hit test is exclusive on the left and top edges and inclusive on the right and
        ' bottom. Overlapping fixtures are all tested, and the last match in DMXPatchList
        ' enumeration sets the label.
        If cmbViewText = "Patch" Then
            For Each pair As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If CurrentPositionX > pair.Value.Position.X And CurrentPositionX <= pair.Value.Position.X + pair.Value.DrawingSize.Width Then
                    If CurrentPositionY > pair.Value.Position.Y And CurrentPositionY <= pair.Value.Position.Y + pair.Value.DrawingSize.Height Then
                        PatchToolStripStatusLabel.Text = "Patch: " & pair.Value.StartAddress & "," & pair.Value.ArtnetSubnet & "," & pair.Value.ArtnetDMXUniverse
                    End If
                End If
            Next
        End If
        If mousehit = True Then
            ' A move uses the grid-cell change since the previous event, not since the drag began.
            ' With lastXpos 4 and a current cell of 6, each selected fixture moves 2 cells right.
            If InputMode = Inputmodes.moveItem And m_MouseInUse = True And e.Button = Windows.Forms.MouseButtons.Left Then
                Dim newPosition As Point
                For Each item As DMXFixture In Me.selectionCollection
                    If item.Selected = True Then
                        If cmbViewText = "Patch" Then
                            newPosition = New Point(item.Position.X + CurrentPositionX - lastXpos, item.Position.Y + CurrentPositionY - lastYpos)
                            item.Position = newPosition
                            ' The text fields are updated only when at most one item is in the
                            ' selection, since a single field cannot show several fixtures.
                            If Me.selectionCollection.Count <= 1 Then
                                txtLocX.Text = item.Position.X
                                txtLocY.Text = item.Position.Y
                            End If
                        End If
                        If cmbViewText = "Map" Then
                            newPosition = New Point(item.MapPosition.X + CurrentPositionX - lastXpos, item.MapPosition.Y + CurrentPositionY - lastYpos)
                            item.MapPosition = newPosition
                            If Me.selectionCollection.Count <= 1 Then
                                txtLocX.Text = item.MapPosition.X
                                txtLocY.Text = item.MapPosition.Y
                            End If
                        End If
                    End If
                Next
                ' cmbViewText picks which coordinate set is edited, and cmbView.Text picks where
                ' it is shown. Map data shown outside the Map view lives in Panel1, so only the
                ' panel is repainted there.
                If cmbViewText = "Patch" Then Me.Refresh()
                If cmbViewText = "Map" Then
                    If cmbView.Text = "Map" Then
                        Me.Refresh()
                    Else
                        Panel1.Refresh()
                    End If
                End If

            End If
            If InputMode = Inputmodes.scaleItem And e.Button = Windows.Forms.MouseButtons.Left Then

                If m_MouseInUse = True And e.Button = Windows.Forms.MouseButtons.Left Then
                    Dim factor As Double
                    mousedelta = New Point(x - mousedeltastart.X, y - mousedeltastart.Y)

                    Dim combinedDelta As Integer
                    ' Dragging right or up enlarges and dragging left or down shrinks. With dx 50
                    ' and dy -50 the combined delta is 100, so factor = 1 + 100/200 = 1.5. Both
                    ' branches below give the same result.
                    combinedDelta = mousedelta.X - mousedelta.Y
                    If mousedelta.X > 0 Then
                        factor = 1 + (combinedDelta / 200)
                    Else
                        factor = 1 + (combinedDelta / 200)
                    End If
                    For Each item As DMXFixture In Me.selectionCollection
                        If item.Selected Then
                            If cmbViewText = "Patch" Then
                                ' The new size is always start size × factor, so repeated events
                                ' do not compound. Results outside 1–2047 after CInt are rejected,
                                ' which includes any negative factor once combinedDelta drops
                                ' below -200. A rejected item keeps its last size for that event.
                                If CInt(item.DrawingStartSize.Width * factor) > 0 And CInt(item.DrawingStartSize.Width * factor) < 2048 Then
                                    If CInt(item.DrawingStartSize.Height * factor) > 0 And CInt(item.DrawingStartSize.Height * factor) < 2048 Then
                                        Dim widthGrowth, heightGrowth As Double
                                        ' Growth is measured against the current drawing size, not
                                        ' the start size. Moving Position back by half the growth
                                        ' keeps the centre fixed. For example, going from 40 to 60
                                        ' wide shifts X left by 10.
                                        widthGrowth = (item.DrawingStartSize.Width * factor) - item.DrawingSize.Width
                                        heightGrowth = (item.DrawingStartSize.Height * factor) - item.DrawingSize.Height
                                        item.DrawingSize = New SizeF(item.DrawingStartSize.Width * factor, item.DrawingStartSize.Height * factor)
                                        item.Position = New PointF(item.Position.X - (widthGrowth / 2), item.Position.Y - (heightGrowth / 2))
                                        If Me.selectionCollection.Count <= 1 Then
                                            txtSizeW.Text = item.DrawingSize.Width / (item.Size.Width / 100)
                                            txtSizeH.Text = item.DrawingSize.Height / (item.Size.Height / 100)
                                        End If
                                    End If
                                End If
                            End If
                            If cmbViewText = "Map" Then
                                If CInt(item.MapDrawingStartSize.Width * factor) > 0 And CInt(item.MapDrawingStartSize.Width * factor) < 2048 Then
                                    If CInt(item.MapDrawingStartSize.Height * factor) > 0 And CInt(item.MapDrawingStartSize.Height * factor) < 2048 Then
                                        Dim widthGrowth, heightGrowth As Double
                                        widthGrowth = (item.MapDrawingStartSize.Width * factor) - item.MapDrawingSize.Width
                                        heightGrowth = (item.MapDrawingStartSize.Height * factor) - item.MapDrawingSize.Height
                                        ' This is the same centred scaling as the Patch branch,
                                        ' applied to the Map coordinate set. Here the result is
                                        ' stored as an integer Size.
                                        item.MapDrawingSize = New Size(item.MapDrawingStartSize.Width * factor, item.MapDrawingStartSize.Height * factor)
                                        item.MapPosition = New PointF(item.MapPosition.X - (widthGrowth / 2), item.MapPosition.Y - (heightGrowth / 2))
                                        If Me.selectionCollection.Count <= 1 Then
                                            txtSizeW.Text = item.MapDrawingSize.Width / (item.MapSize.Width / 100)
                                            txtSizeH.Text = item.MapDrawingSize.Height / (item.MapSize.Height / 100)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If cmbViewText = "Patch" Then Me.Refresh()
                    If cmbViewText = "Map" Then
                        If cmbView.Text = "Map" Then
                            Me.Refresh()
                        Else
                            Panel1.Refresh()
                        End If
                    End If
                End If

            End If
            If InputMode = Inputmodes.scaleGroup And e.Button = Windows.Forms.MouseButtons.Left Then

                If m_MouseInUse = True And e.Button = Windows.Forms.MouseButtons.Left Then
                    Dim factor As Double
                    mousedelta = New Point(x - mousedeltastart.X, y - mousedeltastart.Y)

                    Dim combinedDelta As Integer
                    ' Group scaling adds dx and dy, so dragging right and down enlarges. With dx
                    ' 20 and dy 20 the factor is 1 + 40/200 = 1.2. Positions are not shifted here,
                    ' so each fixture grows from its Position and not about its centre.
                    combinedDelta = mousedelta.X + mousedelta.Y
                    If mousedelta.X > 0 Then
                        factor = 1 + (combinedDelta / 200)
                    Else
                        factor = 1 + (combinedDelta / 200)
                    End If
                    For Each item As DMXFixture In Me.selectionCollection
                        If item.Selected Then
                            If cmbViewText = "Patch" Then
                                ' The same 1–2047 bounds check as single-item scaling applies, and
                                ' the size is again derived from DrawingStartSize.
                                If CInt(item.DrawingStartSize.Width * factor) > 0 And CInt(item.DrawingStartSize.Width * factor) < 2048 Then
                                    If CInt(item.DrawingStartSize.Height * factor) > 0 And CInt(item.DrawingStartSize.Height * factor) < 2048 Then
                                        item.DrawingSize = New Size(item.DrawingStartSize.Width * factor, item.DrawingStartSize.Height * factor)
                                        If Me.selectionCollection.Count <= 1 Then
                                            txtSizeW.Text = item.DrawingSize.Width / (item.Size.Width / 100)
                                            txtSizeH.Text = item.DrawingSize.Height / (item.Size.Height / 100)
                                        End If
                                    End If
                                End If
                            End If
                            If cmbViewText = "Map" Then
                                If CInt(item.MapDrawingStartSize.Width * factor) > 0 And CInt(item.MapDrawingStartSize.Width * factor) < 2048 Then
                                    If CInt(item.MapDrawingStartSize.Height * factor) > 0 And CInt(item.MapDrawingStartSize.Height * factor) < 2048 Then
                                        item.MapDrawingSize = New Size(item.MapDrawingStartSize.Width * factor, item.MapDrawingStartSize.Height * factor)
                                        If Me.selectionCollection.Count <= 1 Then
                                            txtSizeW.Text = item.MapDrawingSize.Width / (item.MapSize.Width / 100)
                                            txtSizeH.Text = item.MapDrawingSize.Height / (item.MapSize.Height / 100)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If cmbViewText = "Patch" Then Me.Refresh()
                    If cmbViewText = "Map" Then
                        If cmbView.Text = "Map" Then
                            Me.Refresh()
                        Else
                            Panel1.Refresh()
                        End If
                    End If
                End If

            End If

            'rotate
            If InputMode = Inputmodes.rotateItem And e.Button = Windows.Forms.MouseButtons.Left Then

                ' Only vertical movement rotates. Four pixels make one degree, measured from
                ' RotationStart, so dragging up 40 pixels (dy -40) adds 10 degrees to the angle
                ' the fixture had when the drag began.
                If m_MouseInUse = True And e.Button = Windows.Forms.MouseButtons.Left Then
                    mousedelta = New Point(x - mousedeltastart.X, y - mousedeltastart.Y)

                    For Each item As DMXFixture In Me.selectionCollection
                        If item.Selected Then
                            If cmbViewText = "Patch" Then
                                item.Rotation = item.RotationStart - (mousedelta.Y / 4)
                                If Me.selectionCollection.Count <= 1 Then
                                    txtAngle.Text = item.Rotation
                                End If
                            End If
                            If cmbViewText = "Map" Then
                                item.MapRotation = item.MapRotationStart - (mousedelta.Y / 4)
                                If Me.selectionCollection.Count <= 1 Then
                                    txtAngle.Text = item.MapRotation
                                End If
                            End If
                        End If
                    Next
                    ' The Patch view only invalidates here, so the repaint is queued for the
                    ' message loop instead of running at once as Refresh does elsewhere.
                    If cmbViewText = "Patch" Then Me.Invalidate()
                    If cmbViewText = "Map" Then
                        If cmbView.Text = "Map" Then
                            Me.Refresh()
                        Else
                            Panel1.Refresh()
                        End If
                    End If
                End If

            End If
            If InputMode = Inputmodes.rotateGroup And e.Button = Windows.Forms.MouseButtons.Left Then
                Dim angledelta As Double
                If m_MouseInUse = True And e.Button = Windows.Forms.MouseButtons.Left Then
                    mousedelta = New Point(x - mousedeltastart.X, y - mousedeltastart.Y)
                    ' Right and up both turn the group. With dx 20 and dy -20 the group turns (20
                    ' + 20) / 4 = 10 degrees.
                    angledelta = (mousedelta.X - mousedelta.Y) / 4

                    For Each item As DMXFixture In Me.selectionCollection
                        If item.Selected Then
                            If cmbViewText = "Patch" Then
                                ' Each position is rotated from its start position about
                                ' CenterRotateGroupPT rather than from its current position, so
                                ' repeated events add no drift. The fixture's own angle turns by
                                ' the same amount, so its orientation follows its orbit.
                                item.Position = Rotate(item.PositionStart, CenterRotateGroupPT, angledelta)
                                item.Rotation = item.RotationStart + angledelta
                                If Me.selectionCollection.Count <= 1 Then
                                    txtAngle.Text = item.Rotation
                                End If
                            End If
                            If cmbViewText = "Map" Then
                                ' This is the Map counterpart of the orbit above; it rotates
                                ' MapPositionStart about the same CenterRotateGroupPT.
                                item.MapPosition = Rotate(item.MapPositionStart, CenterRotateGroupPT, angledelta)
                                item.MapRotation = item.MapRotationStart + angledelta
                                If Me.selectionCollection.Count <= 1 Then
                                    txtAngle.Text = item.MapRotation
                                End If
                            End If
                        End If
                    Next
                    If cmbViewText = "Patch" Then Me.Refresh()
                    If cmbViewText = "Map" Then
                        If cmbView.Text = "Map" Then
                            Me.Refresh()
                        Else
                            Panel1.Refresh()
                        End If
                    End If
                End If

            End If
        Else
            ' When Map data is shown in Panel1 outside the Map view, x is shifted by the panel's
            ' left offset before it reaches the selection rectangle. In all other cases the raw
            ' event coordinates are used.
            If cmbViewText = "Map" And cmbView.Text <> "Map" Then
                selectionArea.Stretch(x + Panel1.Location.X, y)
            Else
                selectionArea.Stretch(x, y)

            End If


        End If

        'drag
        If InputMode = Inputmodes.dragall And (e.Button = Windows.Forms.MouseButtons.Left Or e.Button = Windows.Forms.MouseButtons.Middle) Then
            ' Panning runs whether or not mousehit is set, and both the left and middle buttons
            ' pan. The offset is the start offset plus the raw pixel drag, so it does not drift
            ' across events.
            mousedelta = New Point(x - mousedeltastart.X, y - mousedeltastart.Y)
            Viewoffset = New Point(ViewOffsetStart.X + mousedelta.X, ViewOffsetStart.Y + mousedelta.Y)
            If cmbViewText = "Patch" Then Me.Refresh()
            If cmbViewText = "Map" Then
                If cmbView.Text = "Map" Then
                    Me.Refresh()
                Else
                    Panel1.Refresh()
                End If
            End If

        End If
        ' Stored on every move, including those that edit nothing, so the next move step is
        ' measured from this event's cell.
        lastXpos = CurrentPositionX
        lastYpos = CurrentPositionY
    End Sub

    ''' <summary>
    ''' Rotates FixturePos about CenterPos by angle degrees, using the standard 2D rotation matrix
    ''' on the offset from the centre. With Y pointing down on screen, a positive angle turns
    ''' clockwise. For example, an offset of (10, 0) at 90° becomes (0, 10), which is straight below
    ''' the centre.
    ''' </summary>
    Private Function Rotate(ByVal FixturePos As PointF, ByVal CenterPos As PointF, ByVal angle As Double) As PointF

        Dim relativeX, relativeY As Double
        Dim angleInRadians As Double
        Dim rotatedX, rotatedY As Double

        relativeX = FixturePos.X - CenterPos.X
        relativeY = FixturePos.Y - CenterPos.Y

        ' Converts degrees to the radians that Math.Cos and Math.Sin expect.
        angleInRadians = (Math.PI * angle) / 180
        rotatedX = ((relativeX * Math.Cos(angleInRadians)) - (relativeY * Math.Sin(angleInRadians)))
        rotatedY = ((relativeX * Math.Sin(angleInRadians)) + (relativeY * Math.Cos(angleInRadians)))

        ' Adds the centre back so the result is in the same coordinates as the input.
        Return New PointF(rotatedX + CenterPos.X, rotatedY + CenterPos.Y)
    End Function


    ''' <summary>
    ''' Returns True only when every point lies inside rect, with edges counted as inside. An empty
    ''' array returns True. One point outside is enough for False, and the loop still visits the
    ''' rest.
    ''' </summary>
    Private Function PointsInRectangle(ByRef PointsF As PointF(), ByRef rect As Rectangle) As Boolean
        Dim rtn As Boolean = True
        For i As Integer = 0 To PointsF.Length - 1
            If PointsF(i).X >= rect.X And PointsF(i).X <= rect.X + rect.Width Then
                If PointsF(i).Y >= rect.Y And PointsF(i).Y <= rect.Y + rect.Height Then
                    'ok
                Else
                    rtn = False
                End If
            Else
                rtn = False
            End If
        Next i
        Return rtn
    End Function

End Class
