' Turns keyboard input on the main form into patch-editing commands and prepares the form when it
' loads. Undo, redo and quick save work at any time, while selection, tool-mode, delete and nudge
' keys act only while txtdummy has focus. Those keys read and change the shared DMXPatchList,
' selectionCollection and SelectionIndex. Main_Load reads the command line, applies the skin,
' builds the network adapter list and the fixture tree, creates an empty patch, loads fixtures
' from disk and sets up the undo stack. The helper methods below are also called elsewhere to
' rebuild the adapter list, the fixture tree or the selection.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'Project initilization:

#Region "Windows Events"

    Private Sub Main_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Global shortcuts are checked first and each exits at once, so they work whichever
        ' control has focus.
        If e.Control And e.KeyCode = Keys.Z Then 'Undo last action
            Undo()
            e.SuppressKeyPress = True
            Exit Sub
        ElseIf e.Control And e.KeyCode = Keys.Y Then 'Redo last action
            Redo()
            e.SuppressKeyPress = True
            Exit Sub
        ElseIf e.Control And e.KeyCode = Keys.S Then
            ' Ctrl+S saves only to a file name already known from an earlier save or from the
            ' "edit" command line; with no name it does nothing.
            If SavePatchFile.LastSaveFileName <> "" Then
                SavePatchFile.SavePatchData(SavePatchFile.LastSaveFileName, False)
            End If
            e.SuppressKeyPress = True
            Exit Sub
        End If

        'Hack Focus:
        If txtdummy.Focused = True Then
            'Selection Patter and Fixture Keyboard Controls
            If e.Control = True Then
                ' Holding Ctrl turns on multiselect; Main_KeyUp turns it off again when any key is
                ' released.
                multiselect = True
            End If
            If e.KeyCode = Keys.Escape Then
                Me.Enabled = True
            End If

            If e.Control And e.KeyCode = Keys.A Then
                ' Ctrl+A clears the collection before adding every patched fixture, keyed by its
                ' index, so no key is added twice.
                selectionCollection.Clear()
                For Each patchitem As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                    patchitem.Value.Selected = True
                    selectionCollection.Add(patchitem.Value, patchitem.Value.index)
                Next
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.Control And e.KeyCode = Keys.C Then 'Copy
                CopySelection()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.Control And e.KeyCode = Keys.V Then 'Paste
                PasteSelection()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.A Then
                AddMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.S Then
                ScaleMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.M Then
                MoveMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.R Then
                RotateMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.E Then
                SelectMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.D Then
                DragMode()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.Delete Then

                ' Collects the fixture type names of the deleted fixtures, one entry each (the
                ' name is also the key), so their cached images can be checked afterwards.
                Dim selectedFixtureTypes As New Collection

                For Each F As DMXFixture In selectionCollection

                    ' Only fixtures still in the patch are removed, which skips stale entries in
                    ' the selection.
                    If DMXPatchList.ContainsKey(F.index) Then
                        If selectedFixtureTypes.Contains(F.Name) = False Then
                            selectedFixtureTypes.Add(F.Name, F.Name)
                        End If

                        DMXPatchList.Remove(F.index)
                    End If
                Next
                selectionCollection.Clear()


                ' For each deleted type, scans the remaining patch; if no fixture of that name is
                ' left, its pixel, selected-pixel and map images are dropped. A type still used by
                ' another fixture keeps its images.
                Dim typeStillUsed As Boolean = False
                For Each F As String In selectedFixtureTypes
                    typeStillUsed = False
                    For Each P As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
                        If P.Value.Name = F Then
                            typeStillUsed = True
                        End If
                    Next
                    If typeStillUsed = False Then
                        If FixturePixelImageList.ContainsKey(F) Then
                            FixturePixelImageList.Remove(F)
                        End If
                        If FixturePixelSelectedImageList.ContainsKey(F) Then
                            FixturePixelSelectedImageList.Remove(F)
                        End If
                        If Me.FixtureMapImageList.Contains(F) Then
                            Me.FixtureMapImageList.Remove(F)
                        End If
                        If Me.FixtureMapImageList.Contains(F) Then
                            Me.FixtureMapImageList.Remove(F)
                        End If
                    End If
                Next

                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub
            End If

            'Select Fixture Keyboard Controls
            If e.KeyCode = Keys.Right And e.Control = False And e.Shift = False And e.Alt = False Then
                ' A plain Right arrow selects only the next fixture, because ClearSelection resets
                ' every Selected flag first.
                ClearSelection()
                ' Steps through DMXPatchList in order with a 1-based SelectionIndex that wraps.
                ' With 3 fixtures and index 3, 3+1 > 3 resets it to 1, and ElementAt(0) is chosen.
                ' With an empty list the index becomes 1, the Count check fails and nothing is
                ' selected.
                If SelectionIndex + 1 > DMXPatchList.Count Then
                    SelectionIndex = 1
                Else
                    SelectionIndex += 1
                End If
                If DMXPatchList.Count >= SelectionIndex Then
                    Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
                    stepFixture.Selected = True
                    If selectionCollection.Contains(stepFixture.index) = False Then
                        selectionCollection.Add(stepFixture, stepFixture.index)
                    End If

                    UpdateTextFields(stepFixture, FixtureModes.Patch)
                End If
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.Right And e.Control = True And e.Shift = False And e.Alt = False Then
                If SelectionIndex + 1 > DMXPatchList.Count Then
                    SelectionIndex = 1
                Else
                    SelectionIndex += 1
                End If
                If DMXPatchList.Count >= SelectionIndex Then
                    Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
                    stepFixture.Selected = True
                    If selectionCollection.Contains(stepFixture.index) = False Then
                        selectionCollection.Add(stepFixture, stepFixture.index)
                    End If
                    UpdateTextFields(stepFixture, FixtureModes.Patch)
                End If
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.KeyCode = Keys.Left And e.Control = False And e.Shift = False And e.Alt = False Then
                ClearSelection()
                ' Left wraps the other way: from index 1 it jumps to the last fixture, e.g. to 3
                ' with 3 fixtures.
                If SelectionIndex - 1 < 1 Then
                    SelectionIndex = DMXPatchList.Count
                Else
                    SelectionIndex -= 1
                End If
                ' An empty patch makes the wrapped index 0. The block is skipped, so the key press
                ' is not suppressed and falls through.
                If SelectionIndex <> 0 Then
                    If DMXPatchList.Count >= SelectionIndex Then
                        Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
                        stepFixture.Selected = True
                        If selectionCollection.Contains(stepFixture.index) = False Then
                            selectionCollection.Add(stepFixture, stepFixture.index)
                        End If
                        UpdateTextFields(stepFixture, FixtureModes.Patch)
                    End If
                    Me.Invalidate()
                    Panel1.Refresh()
                    e.SuppressKeyPress = True
                    Exit Sub
                End If

            ElseIf e.KeyCode = Keys.Left And e.Control = True And e.Shift = False And e.Alt = False Then
                If SelectionIndex - 1 < 1 Then
                    SelectionIndex = DMXPatchList.Count
                Else
                    SelectionIndex -= 1
                End If
                If SelectionIndex <> 0 Then
                    If DMXPatchList.Count >= SelectionIndex Then
                        Dim stepFixture As DMXFixture = DMXPatchList.Values.ElementAt(SelectionIndex - 1)
                        stepFixture.Selected = True
                        If selectionCollection.Contains(stepFixture.index) = False Then
                            selectionCollection.Add(stepFixture, stepFixture.index)
                        End If
                        UpdateTextFields(stepFixture, FixtureModes.Patch)
                    End If
                    Me.Invalidate()
                    Panel1.Refresh()
                    e.SuppressKeyPress = True
                    Exit Sub
                End If

            ElseIf e.Shift = True And e.KeyCode = Keys.Left Then
                ' Shift+arrow nudges each selected fixture by one pixel. It moves Position in the
                ' "Patch" view and MapPosition in the "Map" view, so the two layouts move
                ' independently.
                Dim newPoint As Point
                For Each F As DMXFixture In selectionCollection
                    If F.Selected = True Then
                        If cmbViewText = "Patch" Then
                            newPoint = New Point((F.Position.X - 1), F.Position.Y)
                            F.Position = newPoint
                        End If
                        If cmbViewText = "Map" Then
                            newPoint = New Point((F.MapPosition.X - 1), F.MapPosition.Y)
                            F.MapPosition = newPoint
                        End If
                        ' The location boxes are only updated when at most one fixture is
                        ' selected, because several fixtures have no single position to show.
                        If selectionCollection.Count <= 1 Then
                            txtLocX.Text = newPoint.X
                            txtLocY.Text = newPoint.Y
                        End If
                    End If
                Next
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.Shift = True And e.KeyCode = Keys.Right Then
                Dim newPoint As Point
                For Each F As DMXFixture In selectionCollection

                    If F.Selected = True Then
                        If cmbViewText = "Patch" Then
                            newPoint = New Point((F.Position.X + 1), F.Position.Y)
                            F.Position = newPoint
                        End If
                        If cmbViewText = "Map" Then
                            newPoint = New Point((F.MapPosition.X + 1), F.MapPosition.Y)
                            F.MapPosition = newPoint
                        End If
                        If selectionCollection.Count <= 1 Then
                            txtLocX.Text = newPoint.X
                            txtLocY.Text = newPoint.Y
                        End If
                    End If
                Next
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.Shift = True And e.KeyCode = Keys.Up Then
                Dim newPoint As Point
                ' Screen coordinates grow downward, so Up subtracts 1 from Y and Down adds 1.
                For Each F As DMXFixture In selectionCollection
                    If F.Selected = True Then
                        If cmbViewText = "Patch" Then
                            newPoint = New Point(F.Position.X, (F.Position.Y - 1))
                            F.Position = newPoint
                        End If
                        If cmbViewText = "Map" Then
                            newPoint = New Point(F.MapPosition.X, (F.MapPosition.Y - 1))
                            F.MapPosition = newPoint
                        End If
                        If selectionCollection.Count <= 1 Then
                            txtLocX.Text = newPoint.X
                            txtLocY.Text = newPoint.Y
                        End If
                    End If
                Next
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub

            ElseIf e.Shift = True And e.KeyCode = Keys.Down Then
                Dim newPoint As Point
                For Each F As DMXFixture In selectionCollection
                    If F.Selected = True Then
                        If cmbViewText = "Patch" Then
                            newPoint = New Point(F.Position.X, (F.Position.Y + 1))
                            F.Position = newPoint
                        End If
                        If cmbViewText = "Map" Then
                            newPoint = New Point(F.MapPosition.X, (F.MapPosition.Y + 1))
                            F.MapPosition = newPoint
                        End If
                        If selectionCollection.Count <= 1 Then
                            txtLocX.Text = newPoint.X
                            txtLocY.Text = newPoint.Y
                        End If
                    End If
                Next
                Me.Invalidate()
                Panel1.Refresh()
                e.SuppressKeyPress = True
                Exit Sub
            End If
        End If

    End Sub

    Private Sub Main_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        ' Releasing any key ends multiselect, not only the Ctrl key.
        multiselect = False
    End Sub

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' The keyword can be anywhere in the arguments, but the values are read from fixed
        ' positions 1 and 2. A missing or non-numeric argument raises an exception that is caught
        ' and ignored, so the values assigned before it stay set.
        If My.Application.CommandLineArgs.Contains("create") Then
            Startup.StartMode = Startup.StartModes.Create
            Try
                Startup.PBStartDomain = CInt(My.Application.CommandLineArgs(1))
                Startup.PBStartProjectPath = My.Application.CommandLineArgs(2)
            Catch ex As Exception

            End Try
        End If
        If My.Application.CommandLineArgs.Contains("edit") Then
            Startup.StartMode = Startup.StartModes.Edit
            Try
                Startup.PBStartDomain = CInt(My.Application.CommandLineArgs(1))
                Startup.PBStartProjectPath = My.Application.CommandLineArgs(2)
                Startup.PBStartFilePath = My.Application.CommandLineArgs(3)
                ' In edit mode the file being edited becomes the Ctrl+S target, so quick save
                ' writes back to the file that was opened.
                SavePatchFile.LastSaveFileName = Startup.PBStartFilePath

            Catch ex As Exception

            End Try
        End If

        'UI Skin and Look and Feel
        DSkin.Apply(0, "PB_Dark")

        ' An identity ColorMatrix with Matrix33 set to 0.5 keeps the colours and halves the alpha,
        ' so images drawn with m_ImgAttr appear half transparent.
        m_ImgAttr = New System.Drawing.Imaging.ImageAttributes()
        Dim matrix As System.Drawing.Imaging.ColorMatrix
        matrix = New System.Drawing.Imaging.ColorMatrix()

        matrix.Matrix33 = 0.5F

        m_ImgAttr.SetColorMatrix(matrix)

        GetLocalIP()

        ResetAdapterList()

        ' Copies the combo box items into NetworkAdapterList after ResetAdapterList has filled
        ' them. With no adapters, ReDim to -1 gives an empty array and the loop does not run.
        ReDim Me.NetworkAdapterList(Me.txtAdapter.Items.Count - 1)
        For i = 0 To Me.txtAdapter.Items.Count - 1
            Me.NetworkAdapterList(i) = txtAdapter.Items(i)
        Next

        'Startup initiate collections and variables:
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        ' Together with OptimizedDoubleBuffer, these styles make the form paint everything itself
        ' in WM_PAINT into a back buffer, which cuts flicker while the canvas redraws.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        ' Creates a blank 1024x768 patch before the fixture tree is built and the fixture library
        ' is loaded from disk.
        NewPatch(1024, 768)
        FixtureListChanged()
        LoadFixtureFromDisc.LoadFixtures()

        WindowState = FormWindowState.Maximized
        ' Shows the patch size as width "x" height, e.g. "1024x768".
        lblPatchWidth.Text = PatchWidth & "x" & PatchHeight
        RevToolStripMenuItem.Text = "Rev " & Revision
        ' Each custom tool cursor is made from an icon handle taken from a bitmap resource.
        Dim CursorHandle As IntPtr = My.Resources.move.GetHicon
        curMove = New Cursor(CursorHandle)
        CursorHandle = My.Resources.rotate.GetHicon
        curRotate = New Cursor(CursorHandle)
        CursorHandle = My.Resources.scale.GetHicon
        curScale = New Cursor(CursorHandle)
        CursorHandle = My.Resources.hand.GetHicon
        curDrag = New Cursor(CursorHandle)
        CursorHandle = My.Resources.patch.GetHicon
        curPatch = New Cursor(CursorHandle)

        'Double buffering help to prevent flicking when using mouse wheel.
        Me.DoubleBuffered = True

        ' The undo stack is set up last, after the patch and fixture library exist.
        InitUndoStack()

    End Sub

#End Region

#Region "Window Helper Functions"

    ''' <summary>
    ''' Rebuilds both lists from scratch, so calling it again does not leave stale adapters.
    ''' Loopback and tunnel interfaces are skipped.
    ''' </summary>
    Public Sub ResetAdapterList()
        Me.txtAdapter.Items.Clear()
        KiNetBroadCastList.Clear()
        Dim adapters = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

        For Each adapter In adapters
            If adapter.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback And adapter.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Tunnel Then
                ' Adapter names can repeat, so each name is added at most once to the combo box
                ' and to the broadcast table.
                If Not (Me.txtAdapter.Items.Contains(adapter.Name)) Then
                    Me.txtAdapter.Items.Add(adapter.Name)
                End If
                If Not (Me.KiNetBroadCastList.ContainsKey(adapter.Name)) Then
                    Me.KiNetBroadCastList.Add(adapter.Name, "255.255.255.255")
                End If

            End If
        Next
    End Sub
    Public Sub GetLocalIP()
        Try
            ' Takes the first address that is not IPv6 from the host entry for this machine's
            ' name. GetHostEntry is called again on each pass.
            For i As Integer = 0 To Dns.GetHostEntry(My.Computer.Name).AddressList.Length - 1
                If Dns.GetHostEntry(My.Computer.Name).AddressList(i).AddressFamily <> Sockets.AddressFamily.InterNetworkV6 Then

                    Startup.LocalIP = Dns.GetHostEntry(My.Computer.Name).AddressList(i)
                    Startup.PBLocalIP = Startup.LocalIP.ToString
                    ' If the machine has only IPv6 addresses, neither Startup value is changed.
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any lookup failure stores "None" as the text form, while Startup.LocalIP keeps
            ' whatever value it had before.
            Startup.PBLocalIP = "None"
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the fixture tree in two passes: first one top-level node per manufacturer, then
    ''' each fixture under its manufacturer's node.
    ''' </summary>
    Public Sub FixtureListChanged()
        trvFixtures.Nodes.Clear()
        ' SortedList keys the manufacturers by name, so their nodes are added in sorted order,
        ' each name only once.
        Dim Manufacturers As New SortedList

        For Each FixtureData As DMXFixture In DMXFixturelist
            ' Fixtures with an empty manufacturer get no node and are left out of the tree
            ' completely.
            If Manufacturers.ContainsKey(FixtureData.Manufacturer) = False AndAlso FixtureData.Manufacturer <> "" Then
                Manufacturers.Add(FixtureData.Manufacturer, FixtureData.Manufacturer)
            End If
        Next
        Dim nodeList As IDictionaryEnumerator = Manufacturers.GetEnumerator()
        Dim nodeItem As DictionaryEntry
        Do While nodeList.MoveNext
            nodeItem = nodeList.Current
            ' The node key is the manufacturer name, which lets the second pass find the node with
            ' Nodes(name).
            Me.trvFixtures.Nodes.Add(nodeItem.Key, nodeItem.Value)
        Loop

        For Each FixtureData As DMXFixture In DMXFixturelist
            If FixtureData.Manufacturer <> "" AndAlso Me.trvFixtures.Nodes.ContainsKey(FixtureData.Manufacturer) = True Then
                Dim ManufacturerNode As System.Windows.Forms.TreeNode = Me.trvFixtures.Nodes(FixtureData.Manufacturer)
                ' Fixture nodes keep the order of DMXFixturelist and use the fixture name as both
                ' key and text.
                Dim fixtureNode As New TreeNode(FixtureData.Name)
                fixtureNode.Name = FixtureData.Name
                fixtureNode.Text = FixtureData.Name
                ManufacturerNode.Nodes.Add(fixtureNode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the selection collection and also resets the Selected flag on every patched fixture,
    ''' so no fixture outside the collection still shows as selected.
    ''' </summary>
    Private Sub ClearSelection()
        selectionCollection.Clear()
        For Each patchitem As KeyValuePair(Of Integer, DMXFixture) In DMXPatchList
            patchitem.Value.Selected = False
        Next
    End Sub

#End Region
End Class
