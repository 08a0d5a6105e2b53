' Handles the form's mouse release, which finishes a rubber-band selection, adds the fixtures
' inside it to the shared selection and sets the group rotation center. It also holds the menu and
' button commands: stepping through fixtures, switching between patch, map and split views,
' copying geometry between patch and map, aligning selected fixtures, background images, quick
' patch mode and updates to the master. Most commands read or change the form-wide DMXPatchList
' and selectionCollection, then repaint both the form and Panel1. cmbViewText, set by the view
' combo, decides whether patch or map coordinates are read and written. A winding-angle
' point-in-polygon test sits alongside.
Imports Sellaza.Tools.Ui
Imports System.Linq

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Properties
    'Mouse

    'Selection

#Region "Mouse handeling"

    ''' <summary>
    ''' Runs for releases on both the form and Panel1, so the same selection logic serves both
    ''' drawing surfaces; sender tells them apart below.
    ''' </summary>
    Private Sub PanelPatch_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp, Panel1.MouseUp
        If (e.Button = Windows.Forms.MouseButtons.Middle) Then
            ' A middle-button release restores the mode kept in LastInputMode and the cursor that
            ' goes with it; zoomall and any mode not listed leave the cursor as it is.
            InputMode = LastInputMode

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
            End Select
        End If

        Dim X = e.X
        Dim Y = e.Y

        ' On the form, the screen mouse position is turned into form client coordinates; on Panel1
        ' the event coordinates are already relative to the panel and replace it.
        Dim cp As Point = Me.PointToClient(Control.MousePosition)

        If sender.name = "Panel1" Then
            cp = New Point(X, Y)
        End If

        ' Snaps the pointer to a grid cell: with m_GridSpace 10 and Viewoffset.X 0, X 37 gives
        ' (37+5)/10 = 4.2 and CInt gives 4, while X 32 gives 3.7 and also 4.
        Dim xp = CInt((((cp.X - Viewoffset.X) + (m_GridSpace / 2)) / m_GridSpace))
        Dim yp = CInt((((cp.Y - Viewoffset.Y) + (m_GridSpace / 2)) / m_GridSpace))

        CopyTargetLocation = New Point((xp), (yp))

        ' Because the first test is InputMode <> dragall, this finishes the rubber band on any
        ' left-button release except in drag mode.
        If (InputMode <> Inputmodes.dragall Or InputMode = Inputmodes.zoomall _
           Or InputMode = Inputmodes.addItem _
           Or InputMode = Inputmodes.rotateGroup _
           Or InputMode = Inputmodes.selectItem) _
           AndAlso e.Button = Windows.Forms.MouseButtons.Left Then

            selectionArea.Finish()

        End If

        If cmbViewText = "Patch" Then
            'Selection of patch items
            For Each item As Collections.Generic.KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                ' Selection here only adds: fixtures outside the rectangle are not deselected, and
                ' the index key keeps a fixture from entering selectionCollection twice.
                If PointsInRectangle(item.Value.ImagePointsSelectionCheck(m_GridSpace), selectionArea.Rectangle) Then
                    item.Value.Selected = True
                    If Not selectionCollection.Contains(item.Value.index) Then
                        selectionCollection.Add(item.Value, item.Value.index)
                    End If
                End If
            Next
        End If

        'Selection of map items
        If cmbViewText = "Map" And cmbView.Text <> "Map" Then
            ' On Panel1 the rubber band is shifted left by Panel1's X position before testing,
            ' because map fixtures are drawn inside that panel.
            Dim rec = New Rectangle((selectionArea.Rectangle.X) - Panel1.Location.X, selectionArea.Rectangle.Y, selectionArea.Rectangle.Width, selectionArea.Rectangle.Height)

            For Each item As Collections.Generic.KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If PointsInRectangle(item.Value.Map_ImagePointsSelectionCheck(m_GridSpace), rec) Then
                    item.Value.Selected = True
                    If Not selectionCollection.Contains(item.Value.index) Then
                        selectionCollection.Add(item.Value, item.Value.index)
                    End If
                End If
            Next
        End If

        ' In the single Map view the combo text also reads "Map". Here the rectangle is tested
        ' unshifted, as it was drawn on the form.
        If cmbViewText = "Map" And cmbView.Text = "Map" Then
            For Each item As Collections.Generic.KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                If PointsInRectangle(item.Value.Map_ImagePointsSelectionCheck(m_GridSpace), selectionArea.Rectangle) Then
                    item.Value.Selected = True
                    If Not selectionCollection.Contains(item.Value.index) Then
                        selectionCollection.Add(item.Value, item.Value.index)
                    End If
                End If
            Next
        End If

        ' Build the bounding box of the selected items in the active view. With an empty
        ' selection the bounds keep their start values and give no finite center.
        If InputMode = Inputmodes.rotateGroup Then
            Dim mostLeft As Double = Double.MaxValue
            Dim mostRight As Double = Double.MinValue
            Dim mostTop As Double = Double.MaxValue
            Dim mostBottom As Double = Double.MinValue

            ' Only entries still flagged Selected widen the box; patch or map positions are used
            ' according to cmbViewText.
            For Each item As DMXFixture In selectionCollection
                If item.Selected Then
                    If cmbViewText = "Patch" Then
                        If item.Position.X < mostLeft Then mostLeft = item.Position.X
                        If item.Position.Y < mostTop Then mostTop = item.Position.Y
                        If item.Position.X > mostRight Then mostRight = item.Position.X
                        If item.Position.Y > mostBottom Then mostBottom = item.Position.Y
                    End If
                    If cmbViewText = "Map" Then
                        If item.MapPosition.X < mostLeft Then mostLeft = item.MapPosition.X
                        If item.MapPosition.Y < mostTop Then mostTop = item.MapPosition.Y
                        If item.MapPosition.X > mostRight Then mostRight = item.MapPosition.X
                        If item.MapPosition.Y > mostBottom Then mostBottom = item.MapPosition.Y
                    End If
                End If
            Next
            ' Center is the midpoint of the position extremes: items at X 10 and 50, Y 20 and 60
            ' give (30, 40).
            CenterRotateGroupPT = New PointF(mostLeft + (((mostRight - mostLeft) / 2)), mostTop + (((mostBottom - mostTop) / 2)))
        End If

        If InputMode = Inputmodes.scaleItem Then
            For Each item As DMXFixture In selectionCollection
                If item.Selected = False Then
                    Exit For
                End If
                Exit For
            Next
        End If

        ' The edit fields show entry 1 of selectionCollection, the first fixture that was added,
        ' in the view's fixture mode.
        If selectionCollection.Count > 0 Then
            If cmbViewText = "Map" Then
                UpdateTextFields(selectionCollection(1), FixtureModes.Map)
            Else
                UpdateTextFields(selectionCollection(1), FixtureModes.Patch)
            End If
        End If

        Refresh()

        ' An undo snapshot is stored on every release that leaves a selection, except in drag
        ' mode.
        If (selectionCollection.Count > 0) And (InputMode <> Inputmodes.dragall) Then
            StoreToUndoStack()
        End If

        ' Both flags are cleared on every release, whatever button or mode.
        mousehit = False
        m_MouseInUse = False
    End Sub

#End Region

#Region "Loading form and cleanup"

    Private Sub Main_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Keeps PanelEdit a 220-pixel column on the right below the menu; Panel1 takes half the
        ' form width starting 110 pixels left of center, so a width of 1200 puts it at X 490 with
        ' width 600.
        PanelEdit.Location = New Point(Me.Width - 220, MenuStrip1.Height)
        PanelEdit.Size = New Size(220, Me.Height - 37 - (MenuStrip1.Height + StatusStrip.Height))
        Panel1.Location = New Point(Me.Width / 2 - PanelEdit.Width / 2, 0)
        Panel1.Size = New Size(Me.Width / 2, Me.Height)
    End Sub

#End Region

#Region "Next/Previous fixture"

    Private Sub btnprevious_Click(sender As Object, e As EventArgs) Handles btnprevious.Click
        ClearSelection()

        ' Wraps backwards: from 1 it jumps to the last fixture. With an empty list SelectionIndex
        ' becomes 0 and the handler leaves after clearing the selection.
        If SelectionIndex - 1 < 1 Then
            SelectionIndex = DMXPatchList.Count
        Else
            SelectionIndex -= 1
        End If

        If SelectionIndex = 0 Then
            Exit Sub
        End If

        If DMXPatchList.Count >= SelectionIndex Then
            ' SelectionIndex is 1-based; ElementAt takes the 0-based position in the Values
            ' sequence, so the step follows the list's enumeration order.
            Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
            stepFixture.Selected = True

            If Not selectionCollection.Contains(stepFixture.index) Then
                selectionCollection.Add(stepFixture, stepFixture.index)
            End If

            UpdateTextFields(stepFixture, FixtureModes.Patch)
        End If

        Refresh()
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ClearSelection()

        ' Wraps forward from the last fixture to 1; with an empty list SelectionIndex becomes 1
        ' and the Count check below skips the selection.
        If SelectionIndex + 1 > DMXPatchList.Count Then
            SelectionIndex = 1
        Else
            SelectionIndex += 1
        End If

        If DMXPatchList.Count >= SelectionIndex Then
            Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
            stepFixture.Selected = True

            If Not selectionCollection.Contains(stepFixture.index) Then
                selectionCollection.Add(stepFixture, stepFixture.index)
            End If

            UpdateTextFields(stepFixture, FixtureModes.Patch)
        End If

        Refresh()
    End Sub

#End Region

#Region "View & size"

    Private Sub btnCenter_Click(sender As Object, e As EventArgs) Handles btnCenter.Click
        ' Centers the patch grid in the form width less 250 pixels: width 1250, PatchWidth 40 and
        ' grid 10 give 500 − 200 = 300; the Y term also subtracts 24.
        Dim x1 As Single = ((Me.Width - 250) / 2) - PatchWidth / 2 * m_GridSpace
        Dim y1 As Single = Me.Height / 2 - (24 + (PatchHeight / 2) * m_GridSpace)

        Viewoffset = New PointF(x1, y1)

        Invalidate()
        Panel1.Refresh()
    End Sub

#End Region

#Region "Optional patch|map modes"

    Private Sub cmbView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbView.SelectedIndexChanged
        ' LastViewMode keeps the chosen text so cmbView_TextChanged can restore it.
        LastViewMode = cmbView.Text

        Select Case cmbView.Text
            Case "Patch"
                Panel1.Hide()
                cmbViewText = "Patch"
            Case "Map"
                Panel1.Hide()
                cmbViewText = "Map"
            ' In split mode cmbViewText is left at the last single-view value, so the form keeps
            ' drawing that view while Panel1 is shown as well.
            Case "Patch|Map"
                Panel1.Show()
        End Select

        Invalidate()
        Panel1.Refresh()
    End Sub

    Private Sub cmbView_TextChanged(sender As Object, e As EventArgs) Handles cmbView.TextChanged
        ' The three known texts are kept; any other text typed into the combo is replaced by the
        ' last chosen view.
        Select Case cmbView.Text
            Case "Patch"
                cmbView.Text = "Patch"
            Case "Map"
                cmbView.Text = "Map"
            Case "Patch|Map"
                cmbView.Text = "Patch|Map"
            Case Else
                cmbView.Text = LastViewMode
        End Select
    End Sub

#End Region

#Region "Map reset"

    Private Sub InitializeMapFromPatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InitializeMapFromPatchToolStripMenuItem.Click
        Dim ans As DialogResult = MsgBox.Show("Do you really want to reset the Map?", "Reset Map to Patch state", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        If ans <> DialogResult.OK Then
            Exit Sub
        End If

        ' Overwrites every fixture's map size, drawing sizes, position and rotation with its patch
        ' values; Cancel leaves everything untouched.
        For Each fixt As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            fixt.Value.MapSize = fixt.Value.Size
            fixt.Value.MapDrawingStartSize = fixt.Value.DrawingStartSize
            fixt.Value.MapDrawingSize = fixt.Value.DrawingSize
            fixt.Value.MapPosition = fixt.Value.Position
            fixt.Value.MapRotation = fixt.Value.Rotation
        Next

        Me.Invalidate()
        Panel1.Refresh()
    End Sub

#End Region

#Region "Patch reset"

    Private Sub InitializePatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InitializePatchToolStripMenuItem.Click
        Dim ans As DialogResult = MsgBox.Show("Do you really want to reset the Patch?", "Reset Patch to Map state", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        If ans <> DialogResult.OK Then
            Exit Sub
        End If

        ' Mirror of the map reset: patch geometry is overwritten from the map fields for every
        ' fixture.
        For Each fixt As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            fixt.Value.Size = fixt.Value.MapSize
            fixt.Value.DrawingStartSize = fixt.Value.MapDrawingStartSize
            fixt.Value.DrawingSize = fixt.Value.MapDrawingSize
            fixt.Value.Position = fixt.Value.MapPosition
            fixt.Value.Rotation = fixt.Value.MapRotation
        Next

        Me.Invalidate()
        Panel1.Refresh()
    End Sub

#End Region

#Region "Add Array"

    Private Sub AddArrayToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddArrayToolStripMenuItem.Click
        ' Runs only when a fixture type is chosen and found in DMXFixturelist. DMX fixtures get a
        ' preset size of 500 in the dialog; other types have the Art-Net group disabled.
        If CreateFixtureName <> "" Then
            If DMXFixturelist.Contains(CreateFixtureName) Then
                If DirectCast(DMXFixturelist.Item(CreateFixtureName), DMXFixture).IsDMXFixture Then
                    ArrDialog.numSize.Value = 500
                Else
                    ArrDialog.grpArtnet.Enabled = False
                End If

                ArrDialog.lblVendor.Text = DirectCast(DMXFixturelist.Item(CreateFixtureName), DMXFixture).Manufacturer
                ArrDialog.lblType.Text = DirectCast(DMXFixturelist.Item(CreateFixtureName), DMXFixture).Name

                ' The undo snapshot is taken only when the dialog returns OK.
                If ArrDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    StoreToUndoStack()
                End If
            End If
        End If
    End Sub

#End Region

#Region "File I/O"

    Private Sub UpdatePandorasBoxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdatePandorasBoxToolStripMenuItem.Click
        UpdatePandorasBox()
    End Sub

    Public Sub UpdatePandorasBox()
        ' In Copy start mode there is no link to the master, so only a message is shown; otherwise
        ' the patch is saved through SavePatchFile.SavePatch(False). Both update menu items route
        ' here.
        If Startup.StartMode = PB_Matrix_Patcher.Startup.StartModes.Copy Then
            MsgBox.Show("No connection possible to Pandoras Box Master." & vbCrLf & _
                        "Please launch Matrix Patcher from Master.", "Pandoras Box Update Error", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
        Else
            SavePatchFile.SavePatch(False)
        End If
    End Sub

    Private Sub UpdatePatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UpdatePatchToolStripMenuItem.Click
        UpdatePandorasBox()
    End Sub

#End Region

#Region "Background Image"

    Private Sub LoadBackgroundImageToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles LoadBackgroundImageToolStripMenuItem.Click
        Dim dia As New OpenFileDialog
        dia.Filter = "All Files (*.*)|*.*|Bitmap (*.bmp)|*.bmp|Jpeg (*.jpg)|*.jpg|PNG (*.png)|*.png|GIF (*.gif)|*.gif"
        If dia.ShowDialog() = Windows.Forms.DialogResult.OK Then
            BGimagepath = dia.FileName.ToString()
            ' Any failure while opening or decoding is swallowed: BGimage and the checkbox keep
            ' their earlier state while BGimagepath already holds the new name.
            Try
                Dim fs As New System.IO.FileStream(BGimagepath, IO.FileMode.Open, IO.FileAccess.Read)
                Dim myImg As Image
                myImg = Image.FromStream(fs)
                fs.Close()
                BGimage = CType(myImg, Bitmap)
                cbxBG.Checked = True
            Catch
            End Try
        End If
    End Sub

    Private Sub ClearBackgroundImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearBackgroundImageToolStripMenuItem.Click
        BGimagepath = ""
        BGimage = Nothing
        cbxBG.Checked = False
    End Sub

#End Region

#Region "Resize"

    Private Sub ResizePatchToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles ResizePatchToolStripMenuItem.Click
        SuspendLayout()
        ' Show does not block, so the repaint and collection below run as the resize window opens,
        ' not after it closes.
        My.Forms.WindowResizePatch.Show()
        ResumeLayout()

        Invalidate()
        Panel1.Refresh()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

#End Region

#Region "Save Image"

    Private Sub SavePatchAsImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SavePatchAsImageToolStripMenuItem.Click
        SavePatchAsImage()
    End Sub

    Private Sub SaveMapAsImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveMapAsImageToolStripMenuItem.Click
        SaveMapAsImage()
    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Each of these radio buttons only changes what the fixtures show, so a repaint of both
    ''' surfaces is all that is needed.
    ''' </summary>
    Private Sub rbLanPatch_CheckedChanged(sender As Object, e As EventArgs) Handles rbAngle.CheckedChanged, rbPatch.CheckedChanged, rbLan.CheckedChanged, rbID.CheckedChanged, rbSize.CheckedChanged
        Invalidate()
        Panel1.Invalidate()
    End Sub

#End Region

#Region "QuickPatch"

    Private Sub QuickPatchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuickPatchToolStripMenuItem.Click
        Dim qpdia As New WindowQuickPatch

        If qpdia.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Only an OK result enters quick patch mode; the other mode items lose their highlight
            ' and the QuickPatch item is marked blue. The cursor is not changed here.
            InputMode = Inputmodes.quickpatch

            AddFixtureToolStripMenuItem1.BackColor = Color.Black
            MoveToolStripMenuItem1.BackColor = Color.Black
            RotateToolStripMenuItem1.BackColor = Color.Black
            ScaleToolStripMenuItem1.BackColor = Color.Black
            DragToolStripMenuItem1.BackColor = Color.Black

            AddFixtureToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
            MoveToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
            RotateToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
            ScaleToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)
            DragToolStripMenuItem.BackColor = Color.FromKnownColor(KnownColor.Control)

            QuickPatchToolStripMenuItem.BackColor = Color.RoyalBlue
        End If
    End Sub

#End Region

#Region "Polygon Geometry"

    ''' <summary>
    ''' Integer overload: copies the vertices to PointF and delegates to the floating-point version.
    ''' </summary>
    Public Function PointInPolygon(ByVal points() As Point, ByVal X As Double, ByVal Y As Double) As Boolean
        Dim pts(points.Length - 1) As PointF
        For i = 0 To points.Length - 1
            pts(i) = New PointF(points(i).X, points(i).Y)
        Next i
        Return PointInPolygon(pts, X, Y)
    End Function

    ''' <summary>
    ''' Winding test: sums the signed angles seen from (X, Y) between each pair of consecutive
    ''' vertices, closing with the last-to-first edge. Inside a closed polygon the sum is about ±2π,
    ''' outside about 0; for the square (0,0),(10,0),(10,10),(0,10), point (5,5) gives four 90°
    ''' turns, while (20,5) gives 0. The array needs at least one vertex, since points(num_points -
    ''' 1) is read first.
    ''' </summary>
    Public Function PointInPolygon(ByVal points() As PointF, ByVal X As Double, ByVal Y As Double) As Boolean
        Dim num_points As Integer = points.Length

        Dim total_angle As Single = GetAngle(points(num_points - 1).X, points(num_points - 1).Y, X, Y, points(0).X, points(0).Y)

        For i As Integer = 0 To num_points - 2
            total_angle += GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next

        ' The small threshold absorbs rounding in the Single accumulator, so an outside point
        ' whose angles cancel counts as outside.
        Return (Math.Abs(total_angle) > 0.000001)
    End Function

    ''' <summary>
    ''' Returns the signed angle at B from BA to BC, in the range −π to π; Atan2 of cross and dot
    ''' gives the direction of turn as the sign. If A or C coincides with B, both terms are 0 and
    ''' the angle is 0.
    ''' </summary>
    Public Function GetAngle(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim dot_product As Double = DotProduct(Ax, Ay, Bx, By, Cx, Cy)

        Dim cross_product As Double = CrossProductLength(Ax, Ay, Bx, By, Cx, Cy)

        Return Math.Atan2(cross_product, dot_product)
    End Function

    ''' <summary>
    ''' Dot product of the vectors B→A and B→C; its sign tells whether the angle at B is below or
    ''' above 90°.
    ''' </summary>
    Private Function DotProduct(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim BAx As Double = Ax - Bx
        Dim BAy As Double = Ay - By
        Dim BCx As Double = Cx - Bx
        Dim BCy As Double = Cy - By

        Return (BAx * BCx + BAy * BCy)
    End Function

    ''' <summary>
    ''' Z component of the cross product of B→A and B→C; positive when C lies counterclockwise from
    ''' A around B in standard axes.
    ''' </summary>
    Public Function CrossProductLength(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim BAx As Double = Ax - Bx
        Dim BAy As Double = Ay - By
        Dim BCx As Double = Cx - Bx
        Dim BCy As Double = Cy - By

        Return (BAx * BCy - BAy * BCx)
    End Function

#End Region

#Region "Edit Changes"

    Private Sub editTXT_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtAlias.KeyDown, txtAdapter.KeyDown, txtStartAddress.KeyDown, txtUniverse.KeyDown, txtSubnet.KeyDown, txtSizeW.KeyDown, txtSizeH.KeyDown, txtLocY.KeyDown, txtLocX.KeyDown, txtFixtureIP.KeyDown, txtAngle.KeyDown
        ' Enter in any edit box applies all edit fields at once; SuppressKeyPress keeps the key
        ' from being passed on to the text box.
        If e.KeyCode = Keys.Enter Then
            ApplyEditChanges()
            e.SuppressKeyPress = True
        End If
    End Sub

#End Region

#Region "TransParency"

    Private Sub cbxtransparentFixtures_Click(sender As Object, e As EventArgs) Handles cbxtransparentFixtures.Click
        Invalidate()
        Panel1.Refresh()
    End Sub

#End Region

#Region "Align"

    ''' <summary>
    ''' Collect the topmost Y and the lowest bottom edge, position plus drawing height, in the
    ''' active view.
    ''' </summary>
    Private Sub AlignVerticalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignVerticalToolStripMenuItem.Click
        ' Start values of ±1e7 assume coordinates inside that range. With an empty selection
        ' nothing moves, but an undo snapshot is still stored.
        Dim mostTop As Double = 1.0E+07
        Dim mostBottom As Double = -(1.0E+07)

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                If item.Position.Y + item.DrawingSize.Height > mostBottom Then mostBottom = item.Position.Y + item.DrawingSize.Height
                If item.Position.Y < mostTop Then mostTop = item.Position.Y
            End If
            If cmbViewText = "Map" Then
                If item.MapPosition.Y + item.MapDrawingSize.Height > mostBottom Then mostBottom = item.MapPosition.Y + item.MapDrawingSize.Height
                If item.MapPosition.Y < mostTop Then mostTop = item.MapPosition.Y
            End If
        Next

        ' Each item's vertical center is placed on the middle of the span: tops 0 and 100 with
        ' heights 20 and 40 give a span of 0–140, target 70, new Y 60 and 50.
        Dim Y_Target = mostTop + ((mostBottom - mostTop) / 2)

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                item.Position = New PointF(item.Position.X, Y_Target - item.DrawingSize.Height / 2)
            End If
            If cmbViewText = "Map" Then
                item.MapPosition = New PointF(item.MapPosition.X, Y_Target - item.MapDrawingSize.Height / 2)
            End If
        Next
        Invalidate()
        Panel1.Refresh()
        Call StoreToUndoStack()
    End Sub

    Private Sub AlignHorizontalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignHorizontalToolStripMenuItem.Click
        Dim mostLeft As Double = 1.0E+07
        Dim mostRight As Double = -(1.0E+07)

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                If item.Position.X + item.DrawingSize.Width > mostRight Then mostRight = item.Position.X + item.DrawingSize.Width
                If item.Position.X < mostLeft Then mostLeft = item.Position.X
            End If
            If cmbViewText = "Map" Then
                If item.MapPosition.X + item.MapDrawingSize.Width > mostRight Then mostRight = item.MapPosition.X + item.MapDrawingSize.Width
                If item.MapPosition.X < mostLeft Then mostLeft = item.MapPosition.X
            End If
        Next

        ' Same as the vertical case along X: lefts 0 and 100 with widths 20 and 40 give target 70
        ' and new X 60 and 50.
        Dim x_target = mostLeft + ((mostRight - mostLeft) / 2)

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                item.Position = New PointF(x_target - item.DrawingSize.Width / 2, item.Position.Y)
            End If
            If cmbViewText = "Map" Then
                item.MapPosition = New PointF(x_target - item.MapDrawingSize.Width / 2, item.MapPosition.Y)
            End If
        Next
        Invalidate()
        Panel1.Refresh()
        Call StoreToUndoStack()
    End Sub

    Private Sub AlignLeftToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlignLeftToolStripMenuItem.Click
        Dim mostLeft As Double = 1.0E+07
        Dim mostRight As Double = -(1.0E+07)

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                If item.Position.X + item.DrawingSize.Width > mostRight Then mostRight = item.Position.X + item.DrawingSize.Width
                If item.Position.X < mostLeft Then mostLeft = item.Position.X
            End If
            If cmbViewText = "Map" Then
                If item.MapPosition.X + item.MapDrawingSize.Width > mostRight Then mostRight = item.MapPosition.X + item.MapDrawingSize.Width
                If item.MapPosition.X < mostLeft Then mostLeft = item.MapPosition.X
            End If
        Next

        ' Every selected item's X is set to the leftmost X found, so left edges line up and Y
        ' stays as it was.
        Dim x_target = mostLeft

        For Each item As DMXFixture In selectionCollection
            If cmbViewText = "Patch" Then
                item.Position = New PointF(CSng(x_target), item.Position.Y)
            End If
            If cmbViewText = "Map" Then
                item.MapPosition = New PointF(CSng(x_target), item.MapPosition.Y)
            End If
        Next

        Invalidate()
        Panel1.Refresh()
        Call StoreToUndoStack()
    End Sub

#End Region

End Class
