Imports System.IO

Imports BitmapProcessing
Imports Sellaza.Interop.Wbocx
Imports Sellaza.Tools

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles presses on the form and on Panel1. It sets the cursor for the active tool, snaps
    ''' the press to the grid, then adds, selects, scales, rotates, pans or quick-patches
    ''' depending on InputMode.
    ''' </summary>
    Private Sub PanelPatch_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, Panel1.MouseDown

        ' e.X and e.Y are relative to whichever control raised the event, the form or Panel1.
        Dim x As Integer = e.X
        Dim y As Integer = e.Y

        'Set focus to hidden Textbox for keyboard intput
        txtdummy.Focus()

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

        ' A right press only opens the menu. It returns before m_MouseInUse is set and before
        ' any selection change.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            cmsRightClick.Show(sender, New Point(x, y))
            Exit Sub
        End If

        ' Collect the top Z-Index
        ' need to find the max paint order
        Dim count As Integer = DMXPatchList.Count

        ' If the middle mouse button was pressed down, set
        ' the InputMode to DragAll
        If e.Button = System.Windows.Forms.MouseButtons.Middle Then
            ' The previous mode is kept in LastInputMode. Because InputMode changes here, a
            ' middle press always takes the dragall branch below, whatever tool was active,
            ' and the hand cursor replaces the one set above.
            LastInputMode = InputMode
            InputMode = Inputmodes.dragall
            Me.Cursor = Cursors.Hand
        End If

        m_MouseInUse = True

        ' Check if I am using the mouse on the patch or the map window
        Dim p As New Point
        ' For the patch view the press is taken from the cursor in form client coordinates;
        ' the map cases below use e.X and e.Y instead.
        p = Me.PointToClient(MousePosition)

        ' Presses on Panel1 always count as the map view, whatever cmbView shows, while
        ' presses on the form follow cmbView. Every branch below uses cmbViewText to choose
        ' the position, size and rotation fields it reads. sender.name is resolved at run
        ' time.
        If sender.name = "Panel1" Then

            cmbViewText = "Map"
            p = New Point(x, y)
            grpFixtureProperties.Text = "Fixture Properties - Map"
        ElseIf cmbView.Text = "Map" Then
            cmbViewText = "Map"
            p = New Point(x, y)
            grpFixtureProperties.Text = "Fixture Properties - Map"
        Else
            cmbViewText = "Patch"
            grpFixtureProperties.Text = "Fixture Properties - Patch"
        End If

        ' shift grid start in the center of the mouse cursors
        ' snap point to grid coords !
        ' Snaps the mouse X and Y possiton to a valid grid location
        Dim px As Integer = (p.X - Viewoffset.X + m_GridSpace / 2) / m_GridSpace
        Dim py As Integer = (p.Y - Viewoffset.Y + m_GridSpace / 2) / m_GridSpace

        ' CopyTargetLocation holds grid cell indices, not pixels.
        CopyTargetLocation = New Point(px, py)

        ' A fixture is placed only when CreateFixtureName names an entry in DMXFixturelist;
        ' otherwise the press adds nothing.
        If InputMode = Inputmodes.addItem Then

            Dim myFixture As New DMXFixture
            Dim imagePath As String
            Dim fimg As Image
            Dim sfimg As Image
            Dim mimg As Image
            Dim smimg As Image

            ' check if the DMXFixturelist collection includes the
            ' user selected Fixture type
            If DMXFixturelist.Contains(CreateFixtureName) Then
                ' yes Fixture type is in list, get DMXFixture object and return pointer
                ' to new create copy
                myFixture = DMXFixturelist(CreateFixtureName).clone()
                ' Get and set a new patchlist index
                myFixture.index = DMXPatchListindex
                ' Target location of DMX fixture icon
                ' Location == CopyTargetLocation

                myFixture.Position = New Point(px - 1, py - 1)
                ' The fixture starts on the same grid cell in both views, one cell left of and
                ' above the snapped cell.
                myFixture.MapPosition = New Point(px - 1, py - 1)

                'patch settings
                If IsNumeric(txtStartAddress.Text) AndAlso IsNumeric(txtSubnet.Text) _
                    AndAlso IsNumeric(txtUniverse.Text) Then

                    'Write text data to variables
                    m_DMXAddress = txtStartAddress.Text
                    ' If any of the three address boxes is not numeric, all the m_ values from
                    ' the previous placement are kept, including IP, protocol and adapter.
                    m_DMXSubnet = txtSubnet.Text
                    m_DMXUniverse = txtUniverse.Text

                    m_DMXIP = txtFixtureIP.Text
                    m_DMXProtocol = cmbDMXProtocol.Text 'DMX Protocol
                    m_KiSync = cbxKiSync.Checked
                    m_KiNetHWPort = txtKiNetHWPort.Text
                    m_DMXNetAdapter = txtAdapter.Text

                End If

                ' A DMX universe holds channels 1 to 512. A fixture starting at A with N
                ' channels ends at A + N - 1, so it fits only while A + N <= 513. Example: 8
                ' channels fit from 505 (505 to 512) but not from 506. Non-DMX fixtures skip
                ' this check. The exit comes before the fixture is added and before
                ' DMXPatchListindex moves on.
                If m_DMXAddress + myFixture.DMXChannelCount > 513 AndAlso myFixture.IsDMXFixture Then
                    Sellaza.Tools.Ui.MsgBox.Show("DMX Fixture does not fit into selected DMX Universe.", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                    Me.Refresh()
                    Exit Sub
                End If

                myFixture.DrawingSize = New Size(myFixture.InitDrawingSizeWidth, myFixture.InitDrawingSizeHeight)
                myFixture.MapSize = myFixture.Size
                myFixture.MapDrawingSize = New Size(myFixture.InitDrawingSizeWidth, myFixture.InitDrawingSizeHeight)

                imagePath = Application.StartupPath & "\data\matrixtypes\"

                'Loads normal and selected pixel matrix image
                If (Not FixturePixelImageList.ContainsKey(myFixture.Name)) AndAlso (File.Exists(imagePath & myFixture.Name & "_px.png")) Then
                    ' Images are cached per fixture type name and read from data\matrixtypes
                    ' under the startup folder. A type is loaded the first time it is placed;
                    ' a missing file leaves no cache entry and is looked for again on the next
                    ' placement.
                    fimg = ReadImage(imagePath & myFixture.Name & "_px.png")
                    FixturePixelImageList.Add(myFixture.Name, CType(fimg, Bitmap))
                End If

                If (Not FixturePixelSelectedImageList.ContainsKey(myFixture.Name)) AndAlso (File.Exists(imagePath & myFixture.Name & "_pxSel.png")) Then
                    sfimg = ReadImage(imagePath & myFixture.Name & "_pxSel.png")
                    FixturePixelSelectedImageList.Add(myFixture.Name, CType(sfimg, Bitmap))
                End If
                'Loads normal and selected matrix image for map view
                If (Not FixtureMapImageList.Contains(myFixture.Name)) AndAlso (File.Exists(imagePath & myFixture.Name & "_map.png")) Then
                    mimg = ReadImage(imagePath & myFixture.Name & "_map.png")
                    ' The two map lists are checked with Contains and take the image first and
                    ' the name second, the reverse of the Add order on the pixel lists above.
                    FixtureMapImageList.Add(mimg, myFixture.Name)
                End If

                If (Not FixtureMapSelectedImageList.Contains(myFixture.Name)) AndAlso (File.Exists(imagePath & myFixture.Name & "_mapSel.png")) Then
                    smimg = ReadImage(imagePath & myFixture.Name & "_mapSel.png")
                    FixtureMapSelectedImageList.Add(smimg, myFixture.Name)
                End If

                ' When this mode is checked, the drawing sizes follow Size instead of the
                ' initial drawing sizes, so this must stay after those assignments.
                If ModeToolStripMenuItem.Checked Then
                    myFixture.DrawingSize = New Size(myFixture.Size.Width, myFixture.Size.Height)
                    myFixture.MapDrawingSize = New Size(myFixture.Size.Width, myFixture.Size.Height)
                End If

                ' m_DMXAddress is this fixture's own address; the auto-patch block below
                ' advances it only afterwards, for the next fixture. Protocol, KiSync and
                ' hardware port stay in the m_ fields and are not set on the fixture here.
                myFixture.StartAddress = m_DMXAddress
                myFixture.ArtnetSubnet = m_DMXSubnet
                myFixture.ArtnetDMXUniverse = m_DMXUniverse
                myFixture.TargetIP = m_DMXIP
                myFixture.ArtnetAdapter = m_DMXNetAdapter

                ' Adds Fixture to Fixture list-safe add
                DMXPatchList.Add(myFixture.index, myFixture)

                ' Clears and set selection
                ClearSelection()
                selectionCollection.Add(myFixture, myFixture.index)
                DMXPatchList(myFixture.index).Selected = True
                ' Set focus to last Added fixture
                SelectionIndex = DMXPatchList.Count
                ' Marks the press as a hit so the left-button clear at the end of the handler
                ' keeps the new selection.
                mousehit = True

                ' Call Property Fixture Tool at new Fixture 
                Call UpdateTextFields(DMXPatchList(myFixture.index), Main.FixtureModes.Patch)

                ' Every early exit above leaves this counter unchanged.
                DMXPatchListindex += 1

                'quickpatch
                If cbxAutoPatch.Checked Then

                    m_DMXAddress += myFixture.DMXChannelCount

                    ' Wraps when the next address is past 512 or when another fixture with
                    ' this same channel count would not fit. Example with 16 channels: a start
                    ' of 481 gives 497, and 497 + 16 = 513 still fits. A start of 497 gives
                    ' 513, so it wraps to address 1 of the next universe.
                    If m_DMXAddress > 512 Or m_DMXAddress + myFixture.DMXChannelCount > 513 Then
                        m_DMXAddress = 1
                        m_DMXUniverse += 1

                        ' Universe and subnet each run 0 to 15, giving 16 x 16 = 256 universes
                        ' in all. Past subnet 15 the fixture just placed stays added, but the
                        ' text boxes are not updated and still show the values used for it.
                        If m_DMXUniverse > 15 Then
                            m_DMXUniverse = 0
                            m_DMXSubnet += 1
                            If m_DMXSubnet > 15 Then
                                Sellaza.Tools.Ui.MsgBox.Show("End of last available DMX Universe reached!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                Me.Refresh()
                                Exit Sub
                            End If
                        End If
                    End If

                    ' Writing the advanced values back matters. The next placement reads
                    ' address, subnet and universe from these boxes, so without this the
                    ' advance above would be replaced by the old text.
                    txtStartAddress.Text = m_DMXAddress
                    txtSubnet.Text = m_DMXSubnet
                    txtUniverse.Text = m_DMXUniverse
                    txtFixtureIP.Text = m_DMXIP
                    cmbDMXProtocol.Text = m_DMXProtocol
                    cbxKiSync.Checked = m_KiSync
                    txtKiNetHWPort.Text = m_KiNetHWPort
                    txtAdapter.Text = m_DMXNetAdapter

                End If
            End If

            ' Dipatch modus start
        Else
            ' Move and select share this branch. The first fixture in DMXPatchList order whose
            ' outline contains the press point wins, and later fixtures are not tested.
            If InputMode = Inputmodes.moveItem Or InputMode = Inputmodes.selectItem Then

                ' Save mouse down point
                mousedeltastart = New Point(x, y)

                ' start rubber band for this point
                If (cmbViewText = "Map") And (cmbView.Text <> "Map") Then
                    ' On Panel1 while the main view is not Map, the rubber band start is
                    ' shifted right by Panel1's left edge, with y left as is. The hit test
                    ' below still uses the unshifted point.
                    selectionArea.Start(x + Panel1.Location.X, y)
                Else
                    selectionArea.Start(x, y)
                End If

                'save initial point for testing both cases in the Pointinpolygon function
                Dim bx As Integer = x
                Dim by As Integer = y

                Dim fixtureHit As Boolean = False
                ' search for intersection with
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    fixtureHit = False

                    'verifies panel view to select the correct parameters for the spatial detection of the points
                    If cmbViewText = "Patch" Then
                        Dim p1 As New Point(kvp.Value.Position.X, kvp.Value.Position.Y)
                        Dim s1 As New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                    End If

                    If cmbViewText = "Map" Then
                        Dim p1 As New Point(kvp.Value.MapPosition.X, kvp.Value.MapPosition.Y)
                        Dim s1 As New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                    End If

                    ' The hit test uses the press in pixels, not the snapped grid cell,
                    ' against the outline of the view that was pressed.
                    If (cmbViewText = "Patch") AndAlso (Pointinpolygon(kvp.Value.ImagePointsSelectionCheck(m_GridSpace), bx, by)) Then
                        fixtureHit = True
                    End If

                    If (cmbViewText = "Map") AndAlso (Pointinpolygon(kvp.Value.Map_ImagePointsSelectionCheck(m_GridSpace), bx, by)) Then
                        fixtureHit = True
                    End If

                    ' evaluates each of the two fixtureHit cases
                    If fixtureHit Then
                        ' yes - select the Fixture
                        If cmbViewText = "Patch" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Patch)
                        If cmbViewText = "Map" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Map)

                        mousehit = True
                        ' store the last index
                        SelectionIndex = kvp.Value.index

                        ' if shift button is pressed then ...
                        If multiselect Then
                            ' With multiselect the hit fixture is toggled and the rest of the
                            ' selection is left alone.
                            If selectionCollection.Contains(kvp.Value.index) Then

                                selectionCollection.Remove(kvp.Value.index)
                                kvp.Value.Selected = False
                            Else

                                selectionCollection.Add(kvp.Value, kvp.Value.index)
                                kvp.Value.Selected = True
                            End If
                        Else ' no shift button pressed
                            ' test if selection is present in selection collection
                            If Not selectionCollection.Contains(kvp.Value.index) Then
                                ' otherwise add current Fixture at start of collection
                                selectionCollection.Add(kvp.Value, kvp.Value.index)

                                ' set selected to true
                                kvp.Value.Selected = True

                                ' remove all other elements from selection
                                ' with index different from current selected Fixture Index
                                For Each sel As DMXFixture In selectionCollection
                                    ' test for different Fixture indizes in selection list
                                    If sel.index <> kvp.Value.index Then
                                        ' is Fixture in collection?
                                        If selectionCollection.Contains(sel.index) Then
                                            ' yes Fixture is in collection
                                            If DMXPatchList.ContainsKey(CInt(sel.index)) Then
                                                ' This is reached only when the hit fixture was not
                                                ' selected yet. A press on an already selected
                                                ' fixture keeps the whole selection, so a group can
                                                ' be grabbed by any member.
                                                DMXPatchList.Item(CInt(sel.index)).Selected = False
                                            End If
                                            ' remove current Fixture with different index
                                            selectionCollection.Remove(sel.index)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Where fixtures overlap, only the first match is handled.
                        Exit For
                    ElseIf Not multiselect Then
                        ' Fixtures passed before the hit, or all fixtures on a miss, lose a
                        ' single selection here. A selection of two or more is left untouched.
                        If selectionCollection.Count < 2 Then

                            If selectionCollection.Contains(kvp.Value.index) Then

                                selectionCollection.Remove(kvp.Value.index)
                                kvp.Value.Selected = False
                            End If
                        End If
                    End If

                Next kvp

            ElseIf InputMode = Inputmodes.scaleItem Then

                ' Save mouse down point
                mousedeltastart = New Point(x, y)

                ' start rubber band for this point
                If (cmbViewText = "Map") And (cmbView.Text <> "Map") Then
                    selectionArea.Start(x + Panel1.Location.X, y)
                Else
                    selectionArea.Start(x, y)
                End If
                'save initial point for testing both cases in the Pointinpolygon function
                Dim bx As Integer = x
                Dim by As Integer = y
                ' Scaling works on the pressed fixture only. The selection is cleared first
                ' and multiselect is not consulted.
                ClearSelection()

                ' search for intersection , check selection collection from last to first selection

                Dim fixtureHit As Boolean = False

                ' search for intersection with
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    'verifies panel view to select the correct parameters for the spatial detection of the points
                    fixtureHit = False
                    If cmbViewText = "Patch" Then
                        Dim p1 As New Point(kvp.Value.Position.X, kvp.Value.Position.Y)
                        Dim s1 As New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                    End If

                    If cmbViewText = "Map" Then
                        Dim p1 As New Point(kvp.Value.MapPosition.X, kvp.Value.MapPosition.Y)
                        Dim s1 As New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                    End If

                    If (cmbViewText = "Patch") AndAlso Pointinpolygon(kvp.Value.ImagePointsSelectionCheck(m_GridSpace), bx, by) Then
                        fixtureHit = True
                    End If

                    If cmbViewText = "Map" AndAlso Pointinpolygon(kvp.Value.Map_ImagePointsSelectionCheck(m_GridSpace), bx, by) Then
                        fixtureHit = True
                    End If

                    ' evaluates each of the two fixtureHit cases
                    If fixtureHit Then

                        If cmbViewText = "Patch" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Patch)
                        If cmbViewText = "Map" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Map)

                        mousehit = True
                        ' store last array index of selected Fixture
                        ' store the last index
                        SelectionIndex = kvp.Value.index

                        ' test if selection is present in selection collection
                        If Not selectionCollection.Contains(kvp.Value.index) Then
                            ' yes
                            selectionCollection.Add(kvp.Value, kvp.Value.index)

                            ' set selected to true
                            kvp.Value.Selected = True
                            ' set DrawingStart and DrawingStartSize for all resizable items
                            kvp.Value.DrawingStartSize = New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                            ' Both views' sizes are stored as the scale baseline, whichever
                            ' view was pressed.
                            kvp.Value.MapDrawingStartSize = New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                        End If
                        Exit For

                    End If

                Next kvp
                ' test if no pattern was hit, if not then clear selection
                If Not mousehit Then
                    ClearSelection()
                End If

                ' Start position and rotation are stored only for the pressed view, after the
                ' selection is final.
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    If kvp.Value.Selected Then
                        If cmbViewText = "Patch" Then
                            kvp.Value.PositionStart = kvp.Value.Position
                            kvp.Value.RotationStart = kvp.Value.Rotation
                        End If
                        If cmbViewText = "Map" Then
                            kvp.Value.MapPositionStart = kvp.Value.MapPosition
                            kvp.Value.MapRotationStart = kvp.Value.MapRotation
                        End If

                        mousehit = True

                    End If
                Next kvp

            ElseIf InputMode = Inputmodes.rotateItem Then

                ' Save mouse down point
                mousedeltastart = New Point(x, y)

                'save initial point for testing both cases in the Pointinpolygon function
                Dim bx As Integer = x
                Dim by As Integer = y

                ' start rubber band for this point
                If (cmbViewText = "Map") And (cmbView.Text <> "Map") Then
                    selectionArea.Start(x + Panel1.Location.X, y)
                Else
                    selectionArea.Start(x, y)
                End If
                ' Rotating a single item also replaces the selection with the pressed fixture.
                ClearSelection()

                ' search for intersection , check selection collection from last to first selection

                Dim fixtureHit As Boolean = False

                ' search for intersection with
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    'verifies panel view to select the correct parameters for the spatial detection of the points
                    fixtureHit = False
                    If cmbViewText = "Patch" Then
                        Dim p1 As New Point(kvp.Value.Position.X, kvp.Value.Position.Y)
                        Dim s1 As New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                    End If

                    If cmbViewText = "Map" Then
                        Dim p1 As New Point(kvp.Value.MapPosition.X, kvp.Value.MapPosition.Y)
                        Dim s1 As New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                    End If

                    If cmbViewText = "Patch" AndAlso Pointinpolygon(kvp.Value.ImagePointsSelectionCheck(m_GridSpace), bx, by) Then
                        fixtureHit = True
                    End If

                    If cmbViewText = "Map" AndAlso Pointinpolygon(kvp.Value.Map_ImagePointsSelectionCheck(m_GridSpace), bx, by) Then
                        fixtureHit = True
                    End If

                    ' evaluates each of the two fixtureHit cases
                    If fixtureHit Then

                        If cmbViewText = "Patch" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Patch)
                        If cmbViewText = "Map" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Map)

                        mousehit = True
                        ' store last array index of selected Fixture
                        ' store the last index
                        SelectionIndex = kvp.Value.index

                        ' test if selection is present in selection collection
                        If Not selectionCollection.Contains(kvp.Value.index) Then
                            ' yes
                            selectionCollection.Add(kvp.Value, kvp.Value.index)

                            ' set selected to true
                            kvp.Value.Selected = True
                            ' Both rotation baselines are stored here, unlike the scale
                            ' branch, which stores only the pressed view's start after the
                            ' loop.
                            kvp.Value.RotationStart = kvp.Value.Rotation

                            kvp.Value.MapRotationStart = kvp.Value.MapRotation

                        End If
                        Exit For

                    End If
                Next kvp

            ElseIf InputMode = Inputmodes.rotateGroup Then

                ' Variable to hold largest value in selection.
                Dim mostLeft, mostTop, mostRight, mostBottom As Double

                ' Save mouse down point
                mousedeltastart = New Point(x, y)

                ' start rubber band for this point
                If (cmbViewText = "Map") And (cmbView.Text <> "Map") Then
                    selectionArea.Start(x + Panel1.Location.X, y)
                Else
                    selectionArea.Start(x, y)
                End If

                ' Clear the selection flay in case no item was clicked on
                mousehit = False

                ' Loop that cycles through all the patches objects (Fixtures).  
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList

                    ' In group rotation every fixture is tested. There is no Exit For, so
                    ' later hits are processed as well.
                    If cmbViewText = "Patch" Then
                        Dim p1 As New Point(kvp.Value.Position.X, kvp.Value.Position.Y)
                        Dim s1 As New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                        If Pointinpolygon(kvp.Value.ImagePointsSelectionCheck(m_GridSpace), x, y) Then

                            ' store last array index of selected Fixture
                            ' store the last index
                            ' Flag is set here to indicate successful click
                            mousehit = True
                            SelectionIndex = kvp.Value.index

                            ' if shift button is pressed then ...
                            If multiselect Then
                                ' yes controll select
                                ' unselect previous selsected Fixture
                                If selectionCollection.Contains(kvp.Value.index) Then

                                    selectionCollection.Remove(kvp.Value.index)
                                    kvp.Value.Selected = False
                                Else
                                    ' add Fixture to collection
                                    selectionCollection.Add(kvp.Value, kvp.Value.index)
                                    kvp.Value.Selected = True
                                End If
                                ' no controll select
                            Else
                                ' test if actual point in selection
                                If Not selectionCollection.Contains(kvp.Value.index) Then
                                    ' yes
                                    selectionCollection.Add(kvp.Value, kvp.Value.index)

                                    ' set selected to true
                                    kvp.Value.Selected = True
                                    'added extra logic Jan 24 2013. Without this code now, the select object will be
                                    'out of sync every other click unless the mouse is actuall hitting the object
                                    For Each sel As DMXFixture In selectionCollection
                                        ' test for different Fixture indizes in selection list
                                        If sel.index <> kvp.Value.index Then
                                            ' is Fixture in collection?
                                            If selectionCollection.Contains(sel.index) Then
                                                ' yes Fixture is in collection
                                                DMXPatchList.Item(CInt(sel.index)).Selected = False
                                                ' remove current Fixture with other index
                                                selectionCollection.Remove(sel.index)
                                            End If
                                        End If
                                    Next

                                End If
                            End If
                            'Updates the text fields.
                            Call UpdateTextFields(kvp.Value, Main.FixtureModes.Patch)
                        Else
                            ' A miss drops a lone selection only when multiselect is off.
                            If selectionCollection.Count < 2 Then
                                If Not multiselect Then
                                    ' test if actual point in selection
                                    If selectionCollection.Contains(kvp.Value.index) Then

                                        selectionCollection.Remove(kvp.Value.index)
                                        kvp.Value.Selected = False
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If cmbViewText = "Map" Then
                        Dim p1 As New Point(kvp.Value.MapPosition.X, kvp.Value.MapPosition.Y)
                        Dim s1 As New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                        If Pointinpolygon(kvp.Value.Map_ImagePointsSelectionCheck(m_GridSpace), x, y) Then

                            ' Flag is set here to indicate successful click
                            mousehit = True
                            ' store last array Index of selected fixture
                            SelectionIndex = kvp.Value.index

                            ' If CTRL=down then
                            If multiselect Then
                                ' test if actual point in selection
                                If selectionCollection.Contains(kvp.Value.index) Then

                                    ' remove from selection
                                    selectionCollection.Remove(kvp.Value.index)
                                    kvp.Value.Selected = False
                                Else
                                    ' otherwise add Fixture to current selection
                                    selectionCollection.Add(kvp.Value, kvp.Value.index)
                                    kvp.Value.Selected = True
                                End If
                            Else ' no control select
                                ' test if actual point is in Selection
                                If Not selectionCollection.Contains(kvp.Value.index) Then
                                    ' add Fixture to selection colleciton at collection start
                                    selectionCollection.Add(kvp.Value, kvp.Value.index)

                                    ' set selected to true
                                    kvp.Value.Selected = True

                                    ' remove all other elements from selection
                                    ' with Index different from current selected Index
                                    For Each sel As DMXFixture In selectionCollection
                                        ' test for different Fixture indizes in selection list
                                        If sel.index <> kvp.Value.index Then
                                            ' is Fixture in collection?
                                            If selectionCollection.Contains(sel.index) Then
                                                ' yes
                                                DMXPatchList.Item(CInt(sel.index)).Selected = False
                                                ' remove
                                                selectionCollection.Remove(sel.index)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                            'Updates the text fields.
                            Call UpdateTextFields(kvp.Value, Main.FixtureModes.Map)
                        Else
                            If selectionCollection.Count < 2 Then
                                If Not multiselect Then
                                    ' test if actual point in selection
                                    If selectionCollection.Contains(kvp.Value.index) Then

                                        selectionCollection.Remove(kvp.Value.index)
                                        kvp.Value.Selected = False
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' variables to hold the most extreme limits in the selection.
                    mostLeft = Double.MaxValue
                    mostTop = Double.MaxValue
                    mostRight = Double.MinValue
                    mostBottom = Double.MinValue
                    ' Loops to find the remotest points.  
                    For Each item As DMXFixture In selectionCollection

                        If item.Selected Then
                            ' Selects the lowest X value.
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

                    ' Saves the eye of the "rotation storm" in the form of a new point.
                    CenterRotateGroupPT = New PointF(mostLeft + (mostRight - mostLeft) / 2, mostTop + (mostBottom - mostTop) / 2)
                Next kvp

                ' mousehit was reset at the start of this branch, so a miss here clears the
                ' selection.
                If Not mousehit Then
                    ClearSelection()
                End If

                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    ' Search for selected objects - (if selected = true)
                    If kvp.Value.Selected Then

                        'selecting patch values such as x, y, xy and rotation.
                        If cmbViewText = "Patch" Then
                            ' Store the current point in patchlist collection
                            ' as new initial Point, used later in mouse move function
                            ' to get the displacement foctor in screen coordinates
                            kvp.Value.PositionStart = kvp.Value.Position

                            'Store the current rotation of the fixture
                            kvp.Value.RotationStart = kvp.Value.Rotation

                        End If

                        'Selecting Map values such as x, y, xy and rotation.
                        If cmbViewText = "Map" Then
                            ' Store the current point in patchlist collection
                            ' as new initial Point, used later in mouse move function
                            ' to get the displacement foctor in screen coordinates
                            kvp.Value.MapPositionStart = kvp.Value.MapPosition

                            'Store the current rotation of the fixture
                            kvp.Value.MapRotationStart = kvp.Value.MapRotation
                        End If
                        mousehit = True
                    End If
                Next kvp

            ElseIf InputMode = Inputmodes.dragall Then
                ' Only the press point and the current view offset are recorded; the selection
                ' is not touched.
                ViewOffsetStart = New PointF(Viewoffset.X, Viewoffset.Y)
                mousedeltastart = New Point(x, y)

            ElseIf InputMode = Inputmodes.quickpatch Then

                ' Save mouse down point
                mousedeltastart = New Point(x, y)

                ' save initial point for testing both cases in the Pointinpolygon function in Tools_Selection_Classes.vb
                Dim hitX As Integer = x
                Dim hitY As Integer = y

                ' start rubber band for this point
                If (cmbViewText = "Map") And (cmbView.Text <> "Map") Then
                    ' As in the other modes, only the rubber band gets the Panel1 shift; the hit
                    ' test takes the press on the panel, where the map outline lies.
                    selectionArea.Start(x + Panel1.Location.X, y)
                Else
                    selectionArea.Start(x, y)
                End If

                ' search for intersection with
                For Each kvp As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList

                    If cmbViewText = "Patch" Then
                        Dim p1 As New Point(kvp.Value.Position.X, kvp.Value.Position.Y)
                        Dim s1 As New Size(kvp.Value.DrawingSize.Width, kvp.Value.DrawingSize.Height)
                    End If

                    If cmbViewText = "Map" Then
                        Dim p1 As New Point(kvp.Value.MapPosition.X, kvp.Value.MapPosition.Y)
                        Dim s1 As New Size(kvp.Value.MapDrawingSize.Width, kvp.Value.MapDrawingSize.Height)
                    End If

                    If ((cmbViewText = "Patch") AndAlso (Pointinpolygon(kvp.Value.ImagePointsSelectionCheck(m_GridSpace), hitX, hitY))) OrElse ((cmbViewText = "Map") AndAlso (Pointinpolygon(kvp.Value.Map_ImagePointsSelectionCheck(m_GridSpace), hitX, hitY))) Then

                        ' Address, subnet and universe are always overwritten. IP and adapter
                        ' are overwritten only when the quick-patch values are non-empty, so
                        ' an empty field keeps the fixture's own value.
                        kvp.Value.StartAddress = QP_DMXAddress
                        kvp.Value.ArtnetSubnet = QP_DMXSubnet
                        kvp.Value.ArtnetDMXUniverse = QP_DMXUniverse
                        If Not QP_DMXIP = "" Then
                            kvp.Value.TargetIP = QP_DMXIP
                        End If

                        If Not QP_DMXNetAdapter = "" Then
                            kvp.Value.ArtnetAdapter = QP_DMXNetAdapter
                        End If
                        'Quickpatches its settings replacing existing settings

                        QP_DMXAddress += kvp.Value.DMXChannelCount

                        ' This uses the same wrap as auto-patch, but assumes the next fixture
                        ' has the channel count of the one just pressed. Past subnet 15 the
                        ' pressed fixture keeps its new values, but the fields, selection and
                        ' hit flag are not updated, and QP_DMXSubnet is left at 16.
                        If QP_DMXAddress > 512 Or QP_DMXAddress + kvp.Value.DMXChannelCount > 513 Then
                            QP_DMXAddress = 1
                            QP_DMXUniverse += 1

                            If QP_DMXUniverse > 15 Then
                                QP_DMXUniverse = 0
                                QP_DMXSubnet += 1
                                If QP_DMXSubnet > 15 Then
                                    Sellaza.Tools.Ui.MsgBox.Show("End of last available DMX Universe reached!", Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                                    Me.Refresh()
                                    Exit Sub
                                End If
                            End If

                        End If

                        If cmbViewText = "Patch" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Patch)
                        If cmbViewText = "Map" Then Call UpdateTextFields(kvp.Value, Main.FixtureModes.Map)

                        mousehit = True
                        ' store last array index of selected Fixture
                        SelectionIndex = kvp.Value.index

                        ' Quick patch always replaces the selection with the pressed fixture.
                        ' multiselect stays False after this press, including for the clear at
                        ' the end of the handler.
                        multiselect = False
                        If multiselect Then
                            ' yes
                            ' unselect previous selsected Fixture
                            If selectionCollection.Contains(kvp.Value.index) Then

                                selectionCollection.Remove(kvp.Value.index)
                                kvp.Value.Selected = False
                            Else
                                selectionCollection.Add(kvp.Value, kvp.Value.index)
                                kvp.Value.Selected = True
                            End If
                        Else
                            ' test if actual point in selection
                            If Not selectionCollection.Contains(kvp.Value.index) Then
                                ' yes
                                selectionCollection.Add(kvp.Value, kvp.Value.index)

                                ' set selected to true
                                kvp.Value.Selected = True

                                ' remove all other elements from selection
                                ' with Index different from current selected Index
                                For Each sel As DMXFixture In selectionCollection
                                    ' test for different Fixture indizes in selection list
                                    If sel.index <> kvp.Value.index Then
                                        ' is Fixture in collection? - Im removing possible multiple objects selected. Needs to be unique.
                                        If selectionCollection.Contains(sel.index) Then
                                            ' yes
                                            DMXPatchList.Item(CInt(sel.index)).Selected = False

                                            ' remove
                                            selectionCollection.Remove(sel.index)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Only one fixture is patched per press, and the quick-patch counters
                        ' advance once.
                        Exit For
                    Else
                        If selectionCollection.Count < 2 Then
                            If Not multiselect Then
                                ' test if actual point in selection
                                If selectionCollection.Contains(kvp.Value.index) Then

                                    selectionCollection.Remove(kvp.Value.index)
                                    kvp.Value.Selected = False
                                End If
                            End If
                        End If
                    End If

                Next kvp

            End If
        End If

        ' test for mouse down without any hit selection pattern
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Only a left press on empty space clears the selection; a middle press keeps it.
            If Not multiselect Then
                If Not mousehit Then
                    ClearSelection()
                End If
            End If
        End If

        ' Call Property Fixture Tool at and of selection
        If selectionCollection.Count <> 1 Then
            ' The property fields are emptied unless exactly one fixture is selected.
            Call UpdateTextFields(Nothing, Main.FixtureModes.Patch)
        End If

        ' Set focus to hidden Textbox for keyboard intput
        txtdummy.Focus()
        Me.Refresh()

    End Sub

End Class
