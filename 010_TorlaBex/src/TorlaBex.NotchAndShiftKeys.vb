' Moves, extends and rescales the current selection in response to shift-style keyboard commands
' on the form. The four Shift methods are the entry points. When the marker overlay box is ticked
' they nudge the marker screen coordinates in the toolbox and may rerun recalibration; otherwise
' they dispatch on emode either to a PosNotch method or to RelativeScale. Each PosNotch method
' branches on dmode to step selected InP grid points, selected OutP offsets, or selected vertices
' of the current 3D mesh in MeshCol, choosing the axis from the Xpressed, Ypressed and Zpressed
' flags. Edits set meshdirty, changesmade and exitwithsave, and when isConnected is set they
' forward grid values through UpdateInP or UpdateOutP.
Partial Public Class TorlaBex
    Inherits Form

    ' user selected options

    ' storage

    ' connectivity

    ' flow triggers

    ' position editing

    ' modes

    ' mesh settings

    ' morph update

    ' keys pressed status

    ' shift keyboard methods
    Public Sub ControlRight()
        ' Extends the selection one column to the right in whichever grid dmode targets: InP in
        ' ffd mode, OutP otherwise. Columns are scanned from right to left (NX - i), so a column
        ' newly selected at v has already been visited and does not cascade. With NX = 3 and only
        ' column 1 selected, i = 2 reaches column 1 and selects column 2, which was already
        ' scanned at i = 1, so the result is columns 1 and 2. Existing selections are kept, not
        ' moved.
        Dim v As Integer = 0
        If dmode = drawmode.ffd Then
            For i As Integer = 0 To NX
                For j As Integer = 0 To NY
                    If InP(NX - i, j).selected = True Then
                        v = NX - i + 1
                        ' At the rightmost column NX - i + 1 is NX + 1, so the clamp reselects the
                        ' same point and the selection stops at the edge.
                        If v > NX Then v = NX
                        If v < 0 Then v = 0
                        InP(v, j).selected = True
                        If isConnected = True Then
                            UpdateInPSelection(v, j, True)
                        End If
                    End If
                Next
            Next
            ' meshdirty is set even when nothing was selected, so every call in ffd mode marks the
            ' mesh dirty.
            meshdirty = True
        Else
            For i As Integer = 0 To ResolutionX
                For j As Integer = 0 To ResolutionY
                    ' Same right-to-left scan over the OutP grid, bounded by ResolutionX and
                    ' ResolutionY instead of NX and NY.
                    If OutP(ResolutionX - i, j).selected = True Then
                        v = ResolutionX - i + 1
                        If v > ResolutionX Then v = ResolutionX
                        If v < 0 Then v = 0
                        OutP(v, j).selected = True
                        If isConnected = True Then
                            UpdateOutPSelection(v, j, True)
                        End If
                    End If
                Next
            Next
            ' As in the ffd branch, the flag is set whether or not any point was selected.
            meshdirty = True
        End If
    End Sub

    ''' <summary>
    ''' Steps every selected point of the active target one notch in the up direction along the axis
    ''' chosen by the held axis keys: grid y goes down, 3D vertex Y goes up, and z goes down in
    ''' every target.
    ''' </summary>
    Public Sub PosNotchUP()
        Dim currpoint As XYZVector
        ' dmode picks the target: ffd edits InP, and mesh edits OutP or 3D vertices depending on
        ' the mesh name. Other modes change nothing but still reach the flag check after End
        ' Select.
        Select Case dmode

            Case drawmode.ffd

                For i As Integer = 0 To NX
                    For j As Integer = 0 To NY
                        If InP(i, j).selected = True Then
                            changesmade = True
                            exitwithsave = True
                            ' The six tests form a truth table on Xpressed, Ypressed and Zpressed.
                            ' With no key held, or with Y, X+Y or Y+Z, y moves by one Precision;
                            ' X+Z or Z alone moves z by 0.01 × Precision. With X alone, or all
                            ' three keys held, no test matches and the point stays put, although
                            ' the change flags above are still set. For example, Precision = 2
                            ' moves y by 2 or z by 0.02.
                            If Xpressed = False And Ypressed = False And Zpressed = False Then InP(i, j).y -= 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = False Then InP(i, j).y -= 1 * Precision
                            If Xpressed = True And Ypressed = True And Zpressed = False Then InP(i, j).y -= 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = True Then InP(i, j).y -= 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = True Then InP(i, j).z -= 0.01 * Precision
                            If Xpressed = False And Ypressed = False And Zpressed = True Then InP(i, j).z -= 0.01 * Precision
                            ' meshdirty is set for each selected point. The connected update below
                            ' passes on only x and y, so a z-only step sends the unchanged x and
                            ' y.
                            meshdirty = True
                            If isConnected = True Then
                                UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                            End If
                            ' doUpdateMorph only records that a selected point was found; it is
                            ' consumed after the Select Case.
                            doUpdateMorph = True
                        End If
                    Next
                Next

            Case drawmode.mesh

                ' String.Contains is case-sensitive, so only names containing "Mesh" edit the OutP
                ' grid. A name containing both "Mesh" and "3d" runs both blocks in one call.
                If CurrentMeshName.Contains("Mesh") = True Then

                    For i As Integer = 0 To ResolutionX
                        For j As Integer = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                changesmade = True
                                exitwithsave = True
                                ' Same key table as the ffd branch, applied to the yoffset and
                                ' zoffset fields of OutP rather than to InP coordinates.
                                If Xpressed = False And Ypressed = False And Zpressed = False Then OutP(i, j).yoffset -= 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = False Then OutP(i, j).yoffset -= 1 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then OutP(i, j).yoffset -= 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then OutP(i, j).yoffset -= 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset -= 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset -= 0.01 * Precision
                                meshdirty = True
                                If isConnected = True Then
                                    UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                                End If
                                doUpdateMorph = True
                            End If
                        Next
                    Next

                End If
                If CurrentMeshName.Contains("3d") = True Then

                    ' Walks the vertex list held by the current MeshItem, where each entry points
                    ' at a geometry position through Vertex3dsID. The MeshCol lookup and
                    ' DirectCast are repeated on every access, so MeshCol(CurrentMeshName) must
                    ' hold a MeshItem or the cast throws InvalidCastException.
                    For Each currpoint In DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                        If currpoint.selected = True Then
                            changesmade = True
                            exitwithsave = True
                            ' An ID at or beyond Positions.Count is skipped, so such an entry
                            ' moves nothing, though the change flags were already set.
                            If currpoint.Vertex3dsID < DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                ' Point3D is a structure and the collection indexer returns a
                                ' copy, so the coordinates are read into locals, changed, and
                                ' written back as a new Point3D below.
                                Dim X As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).X
                                Dim Y As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Y
                                Dim Z As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Z
                                ' In 3D every step, Y included, is 0.01 × Precision. Up raises Y
                                ' here while the grid branches lower y; z still decreases, as it
                                ' does on the grids.
                                If Xpressed = False And Ypressed = False And Zpressed = False Then Y += 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = False Then Y += 0.01 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then Y += 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then Y += 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then Z -= 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then Z -= 0.01 * Precision
                                meshdirty = True
                                ' Assigning through the Positions indexer replaces the stored
                                ' point; without this assignment the changes to the locals would
                                ' be lost.
                                DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(X, Y, Z)
                            End If
                            doUpdateMorph = True
                        End If
                    Next

                End If

            Case Else

        End Select
        ' Clears the flag so the next call starts fresh, and records the change. A doUpdateMorph
        ' left set by other code before this call is also cleared here.
        If doUpdateMorph = True Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

    ''' <summary>
    ''' Mirror of PosNotchUP with every sign reversed: grid y and z increase, 3D Y falls and Z
    ''' rises. The key table and step sizes are the same.
    ''' </summary>
    Public Sub PosNotchDWN()
        Dim currpoint As XYZVector
        Select Case dmode

            Case drawmode.ffd

                For i As Integer = 0 To NX
                    For j As Integer = 0 To NY
                        If InP(i, j).selected = True Then
                            changesmade = True
                            exitwithsave = True
                            ' With Precision = 1, a point at y = 40 with no axis key held moves to
                            ' 41; with Z alone held, its z rises by 0.01 instead.
                            If Xpressed = False And Ypressed = False And Zpressed = False Then InP(i, j).y += 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = False Then InP(i, j).y += 1 * Precision
                            If Xpressed = True And Ypressed = True And Zpressed = False Then InP(i, j).y += 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = True Then InP(i, j).y += 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = True Then InP(i, j).z += 0.01 * Precision
                            If Xpressed = False And Ypressed = False And Zpressed = True Then InP(i, j).z += 0.01 * Precision
                            meshdirty = True
                            If isConnected = True Then
                                UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                            End If
                            doUpdateMorph = True
                        End If
                    Next
                Next

            Case drawmode.mesh

                If CurrentMeshName.Contains("Mesh") = True Then

                    For i As Integer = 0 To ResolutionX
                        For j As Integer = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                changesmade = True
                                exitwithsave = True
                                If Xpressed = False And Ypressed = False And Zpressed = False Then OutP(i, j).yoffset += 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = False Then OutP(i, j).yoffset += 1 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then OutP(i, j).yoffset += 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then OutP(i, j).yoffset += 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset += 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset += 0.01 * Precision
                                meshdirty = True
                                If isConnected = True Then
                                    ' Only xoffset and yoffset are forwarded, so a zoffset step
                                    ' sends the unchanged pair.
                                    UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                                End If
                                doUpdateMorph = True
                            End If
                        Next
                    Next

                End If

                ' CUSTOM 3DS OBJECT EDITING

                If CurrentMeshName.Contains("3d") = True Then

                    ' Same bounds check and read-modify-write of each Point3D as in PosNotchUP,
                    ' with the signs reversed.
                    For Each currpoint In DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                        If currpoint.selected = True Then
                            changesmade = True
                            exitwithsave = True
                            If currpoint.Vertex3dsID < DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                Dim X As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).X
                                Dim Y As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Y
                                Dim Z As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Z
                                If Xpressed = False And Ypressed = False And Zpressed = False Then Y -= 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = False Then Y -= 0.01 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then Y -= 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then Y -= 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then Z += 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then Z += 0.01 * Precision
                                meshdirty = True
                                DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(X, Y, Z)
                            End If
                            doUpdateMorph = True
                        End If
                    Next

                End If

            Case Else

        End Select
        If doUpdateMorph = True Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

    ''' <summary>
    ''' Horizontal counterpart of the vertical notches, with the roles of X and Y swapped in the key
    ''' table. With no key held, or with X, X+Y or X+Z, x moves; Y+Z or Z alone moves z; Y alone or
    ''' all three keys held moves nothing.
    ''' </summary>
    Public Sub PosNotchLEFT()
        Dim currpoint As XYZVector
        Select Case dmode

            Case drawmode.ffd

                For i As Integer = 0 To NX
                    For j As Integer = 0 To NY
                        If InP(i, j).selected = True Then
                            changesmade = True
                            exitwithsave = True
                            ' Grid x drops by one Precision, and z drops by 0.01 × Precision.
                            If Xpressed = False And Ypressed = False And Zpressed = False Then InP(i, j).x -= 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = False Then InP(i, j).x -= 1 * Precision
                            If Xpressed = True And Ypressed = True And Zpressed = False Then InP(i, j).x -= 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = True Then InP(i, j).x -= 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = True Then InP(i, j).z -= 0.01 * Precision
                            If Xpressed = False And Ypressed = False And Zpressed = True Then InP(i, j).z -= 0.01 * Precision
                            meshdirty = True
                            If isConnected = True Then
                                UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                            End If
                            doUpdateMorph = True
                        End If
                    Next
                Next

            Case drawmode.mesh

                If CurrentMeshName.Contains("Mesh") = True Then

                    For i As Integer = 0 To ResolutionX
                        For j As Integer = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                changesmade = True
                                exitwithsave = True
                                If Xpressed = False And Ypressed = False And Zpressed = False Then OutP(i, j).xoffset -= 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = False Then OutP(i, j).xoffset -= 1 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then OutP(i, j).xoffset -= 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then OutP(i, j).xoffset -= 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then OutP(i, j).zoffset -= 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset -= 0.01 * Precision
                                meshdirty = True
                                If isConnected = True Then
                                    UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                                End If
                                doUpdateMorph = True
                            End If
                        Next
                    Next

                End If

                ' CUSTOM 3DS OBJECT EDITING

                If CurrentMeshName.Contains("3d") = True Then

                    For Each currpoint In DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                        If currpoint.selected = True Then
                            changesmade = True
                            exitwithsave = True
                            If currpoint.Vertex3dsID < DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                Dim X As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).X
                                Dim Y As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Y
                                Dim Z As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Z
                                ' On 3D vertices the x step is 0.01 × Precision, a hundredth of
                                ' the grid step for the same Precision.
                                If Xpressed = False And Ypressed = False And Zpressed = False Then X -= 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = False Then X -= 0.01 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then X -= 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then X -= 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then Z -= 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then Z -= 0.01 * Precision
                                meshdirty = True
                                DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(X, Y, Z)
                            End If
                            doUpdateMorph = True
                        End If
                    Next

                End If

            Case Else

        End Select
        If doUpdateMorph = True Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

    ''' <summary>
    ''' Mirror of PosNotchLEFT with the signs reversed, so x and z increase on grids and 3D vertices
    ''' alike.
    ''' </summary>
    Public Sub PosNotchRIGHT()
        Dim currpoint As XYZVector
        Select Case dmode

            Case drawmode.ffd

                For i As Integer = 0 To NX
                    For j As Integer = 0 To NY
                        If InP(i, j).selected = True Then
                            changesmade = True
                            exitwithsave = True
                            If Xpressed = False And Ypressed = False And Zpressed = False Then InP(i, j).x += 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = False Then InP(i, j).x += 1 * Precision
                            If Xpressed = True And Ypressed = True And Zpressed = False Then InP(i, j).x += 1 * Precision
                            If Xpressed = True And Ypressed = False And Zpressed = True Then InP(i, j).x += 1 * Precision
                            If Xpressed = False And Ypressed = True And Zpressed = True Then InP(i, j).z += 0.01 * Precision
                            If Xpressed = False And Ypressed = False And Zpressed = True Then InP(i, j).z += 0.01 * Precision
                            meshdirty = True
                            If isConnected = True Then
                                UpdateInP(i, j, InP(i, j).x, InP(i, j).y)
                            End If
                            doUpdateMorph = True
                        End If
                    Next
                Next

            Case drawmode.mesh

                If CurrentMeshName.Contains("Mesh") = True Then

                    For i As Integer = 0 To ResolutionX
                        For j As Integer = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                changesmade = True
                                exitwithsave = True
                                If Xpressed = False And Ypressed = False And Zpressed = False Then OutP(i, j).xoffset += 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = False Then OutP(i, j).xoffset += 1 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then OutP(i, j).xoffset += 1 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then OutP(i, j).xoffset += 1 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then OutP(i, j).zoffset += 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then OutP(i, j).zoffset += 0.01 * Precision
                                meshdirty = True
                                If isConnected = True Then
                                    UpdateOutP(i, j, OutP(i, j).xoffset, OutP(i, j).yoffset)
                                End If
                                doUpdateMorph = True
                            End If
                        Next
                    Next

                End If

                ' CUSTOM 3DS OBJECT EDITING

                If CurrentMeshName.Contains("3d") = True Then

                    For Each currpoint In DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                        If currpoint.selected = True Then
                            changesmade = True
                            exitwithsave = True
                            If currpoint.Vertex3dsID < DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                Dim X As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).X
                                Dim Y As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Y
                                Dim Z As Double = DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID).Z
                                If Xpressed = False And Ypressed = False And Zpressed = False Then X += 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = False Then X += 0.01 * Precision
                                If Xpressed = True And Ypressed = True And Zpressed = False Then X += 0.01 * Precision
                                If Xpressed = True And Ypressed = False And Zpressed = True Then X += 0.01 * Precision
                                If Xpressed = False And Ypressed = True And Zpressed = True Then Z += 0.01 * Precision
                                If Xpressed = False And Ypressed = False And Zpressed = True Then Z += 0.01 * Precision
                                meshdirty = True
                                DirectCast(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(currpoint.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(X, Y, Z)
                            End If
                            doUpdateMorph = True
                        End If
                    Next

                End If

            Case Else

        End Select
        If doUpdateMorph = True Then
            doUpdateMorph = False
            changesmade = True
        End If

    End Sub

    ''' <summary>
    ''' The marker overlay takes priority. When it is ticked, the marker's screen Y value drops by
    ''' one and the Exit Sub leaves the mesh and selection untouched.
    ''' </summary>
    Public Sub ShiftUp()
        If toolbox.cbxMarkerOverlay.Checked = True Then
            ' NumericUpDown throws ArgumentOutOfRangeException when the new Value falls outside
            ' Minimum to Maximum, so the new Value is held at Minimum here.
            toolbox.numMarkerScreenY.Value = Math.Max(toolbox.numMarkerScreenY.Minimum, toolbox.numMarkerScreenY.Value - 1)
            ' With liveRecalibration set, each nudge reruns ExecuteRecalibration at once with the
            ' arguments True and False.
            If liveRecalibration = True Then
                ExecuteRecalibration(True, False)
            End If
            Exit Sub
        End If
        ' Otherwise emode decides: position mode steps the selection by one notch and scale mode
        ' calls RelativeScale. Any other emode does nothing.
        Select Case emode
            Case editmode.position
                PosNotchUP()
            Case editmode.scale
                ' Passes 100.25 in the second numeric slot with only the second flag set.
                ' ShiftDown passes 99.75 in the same place, so the two values sit a quarter above
                ' and below 100.
                RelativeScale(False, True, False, 0, 100.25, 0)
        End Select
    End Sub

    Public Sub ShiftDown()
        If toolbox.cbxMarkerOverlay.Checked = True Then
            ' Raises the marker's screen Y value by one, the opposite of ShiftUp, then
            ' recalibrates if live recalibration is on.
            toolbox.numMarkerScreenY.Value += 1
            If liveRecalibration = True Then
                ExecuteRecalibration(True, False)
            End If
            Exit Sub
        End If
        Select Case emode
            Case editmode.position
                PosNotchDWN()
            Case editmode.scale
                RelativeScale(False, True, False, 0, 99.75, 0)
        End Select
    End Sub

    Public Sub ShiftLeft()
        If toolbox.cbxMarkerOverlay.Checked = True Then
            ' Same Minimum clamp as ShiftUp, applied to the X coordinate.
            toolbox.numMarkerScreenX.Value = Math.Max(toolbox.numMarkerScreenX.Minimum, toolbox.numMarkerScreenX.Value - 1)
            If liveRecalibration = True Then
                ExecuteRecalibration(True, False)
            End If
            Exit Sub
        End If
        Select Case emode
            Case editmode.position
                PosNotchLEFT()
            Case editmode.scale
                ' Horizontal scaling sets only the first flag and uses the first numeric slot:
                ' 99.75 here, 100.25 in ShiftRight.
                RelativeScale(True, False, False, 99.75, 0, 0)
        End Select
    End Sub

    Public Sub ShiftRight()
        If toolbox.cbxMarkerOverlay.Checked = True Then
            ' Raises the marker's screen X value by one, then recalibrates if live recalibration
            ' is on.
            toolbox.numMarkerScreenX.Value += 1
            If liveRecalibration = True Then
                ExecuteRecalibration(True, False)
            End If
            Exit Sub
        End If
        Select Case emode
            Case editmode.position
                PosNotchRIGHT()
            Case editmode.scale
                RelativeScale(True, False, False, 100.25, 0, 0)
        End Select
    End Sub
End Class
