' Arrow-key handlers for the TorlaBex form, each moving the current selection one step in one of
' three places, tried in this order. When the marker overlay box is checked, the step changes the
' marker list's selected index. Otherwise, if CurrentMeshName contains "Mesh", a selected grid
' point moves to its neighbour: the InP grid (0..NX by 0..NY) in ffd draw mode, or else the OutP
' grid (0..ResolutionX by 0..ResolutionY), which is mirrored into the MeshItem stored in MeshCol
' under that name. For any other name, the step moves a single selected vertex ID through the
' mesh's Out3dsSelectedVertices collection. When isConnected is True, each deselect and select is
' also passed to UpdateInPSelection or UpdateOutPSelection, and the changesmade, exitwithsave and
' meshdirty flags record that the selection changed.
Option Explicit On
Imports System.Object
Imports Emgu.CV
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports System.Threading.Thread
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Steps the selection: marker index +1, grid points to row j - 1, or 3ds vertex ID +1 with
    ''' wrap-around.
    ''' </summary>
    Sub UpKey()

        ' The marker overlay takes priority, so no mesh or vertex selection changes while it is
        ' checked.
        If toolbox.cbxMarkerOverlay.Checked = True Then
            Try
                ' An index the control rejects raises an exception that is swallowed, so at the
                ' end of the list the key does nothing.
                toolbox.cmbMarker.SelectedIndex += 1
            Catch ex As Exception
            End Try
        Else

            ' Only names containing "Mesh" use the grid branches; every other name goes to the 3ds
            ' vertex branch below.
            If CurrentMeshName.Contains("Mesh") Then
                Dim downindex As Integer = 0
                If dmode = drawmode.ffd Then
                    For i = 0 To NX
                        For j = 0 To NY
                            ' Every selected point found by the scan is moved, not only the first
                            ' one.
                            If InP(i, j).selected = True Then
                                ' deselectInP runs before this point's own flag is cleared and
                                ' before the neighbour is set, so the new selection is written
                                ' last.
                                deselectInP()
                                InP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateInPSelection(i, j, False)
                                End If
                                ' j - 1 is clamped to 0..NY, so a point already on row 0 stays
                                ' selected where it is (j = 0 gives -1, which clamps to 0). The
                                ' new row is one the scan has already passed, so it is not found
                                ' and moved again.
                                downindex = j - 1
                                If downindex > NY Then downindex = NY
                                If downindex < 0 Then downindex = 0
                                InP(i, downindex).selected = True
                                If isConnected = True Then
                                    UpdateInPSelection(i, downindex, True)
                                End If
                                ' Both flags are set only when a selected point was actually
                                ' moved.
                                changesmade = True
                                exitwithsave = True
                            End If
                        Next
                    Next
                    ' meshdirty is set after the scan even when no point was selected.
                    meshdirty = True
                Else

                    ' Same step on the OutP grid, bounded by ResolutionX and ResolutionY instead
                    ' of NX and NY.
                    For i = 0 To ResolutionX
                        For j = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                deselectOutP()
                                OutP(i, j).selected = False
                                ' The flag is cleared both on the form's OutP array and on the
                                ' OutP of the MeshItem stored in MeshCol, keeping the two in step;
                                ' a failed lookup or cast here is not caught.
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateOutPSelection(i, j, False)
                                End If
                                ' Clamped to 0..ResolutionY, so row 0 stays on row 0; as in the
                                ' InP branch, the scan does not meet the new row again.
                                downindex = j - 1
                                If downindex > ResolutionY Then downindex = ResolutionY
                                If downindex < 0 Then downindex = 0
                                OutP(i, downindex).selected = True
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, downindex).selected = True
                                If isConnected = True Then
                                    UpdateOutPSelection(i, downindex, True)
                                End If
                                changesmade = True
                                exitwithsave = True
                            End If
                        Next
                    Next
                    meshdirty = True
                End If
            Else

                ' Any exception in the vertex branch, such as a failed lookup or cast, is
                ' swallowed; changesmade is still set afterwards.
                Try
                    ' The collection is indexed from 1, and only its first entry drives the step.
                    If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count > 0 Then
                        Dim newID As Integer
                        For i = 1 To CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count
                            Dim selxyz As XYZVector = CType(CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices(i), XYZVector)
                            ' IDs move forward while ID + 1 is below Positions.Count and otherwise
                            ' wrap to 1, never 0. With 10 positions, ID 8 goes to 9 and ID 9 goes
                            ' to 1.
                            If selxyz.Vertex3dsID + 1 < CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                newID = selxyz.Vertex3dsID + 1
                            Else
                                newID = 1
                            End If
                            ' The collection is cleared, so the result is always a single selected
                            ' vertex. Exit For is needed because the loop bound was fixed at the
                            ' old count, while the collection now holds only the new entry.
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                            Dim NewIDxyz As New XYZVector
                            NewIDxyz.Vertex3dsID = newID
                            NewIDxyz.selected = True
                            ' The ID string is the collection key, so each vertex ID can appear
                            ' only once.
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                            Exit For
                        Next
                    Else
                        ' With nothing selected, the key starts the selection at vertex ID 1.
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                        Dim NewIDxyz As New XYZVector
                        NewIDxyz.Vertex3dsID = 1
                        NewIDxyz.selected = True
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                    End If
                Catch ex As Exception
                End Try

                changesmade = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Mirror of UpKey: marker index -1, grid points to row j + 1, and the backward vertex step
    ''' explained in the comment inside.
    ''' </summary>
    Sub DownKey()

        If toolbox.cbxMarkerOverlay.Checked = True Then
            Try
                ' Decrementing past the start is handled like UpKey's overrun: an index the
                ' control rejects is swallowed.
                toolbox.cmbMarker.SelectedIndex -= 1
            Catch ex As Exception
            End Try
        Else

            If CurrentMeshName.Contains("Mesh") Then
                Dim upindex As Integer = 0
                If dmode = drawmode.ffd Then
                    For i = 0 To NX
                        For j = 0 To NY
                            If InP(i, j).selected = True Then
                                deselectInP()
                                InP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateInPSelection(i, j, False)
                                End If
                                ' Clamped to 0..NY, so a point on row NY stays selected in place.
                                upindex = j + 1
                                If upindex > NY Then upindex = NY
                                If upindex < 0 Then upindex = 0
                                InP(i, upindex).selected = True
                                If isConnected = True Then
                                    UpdateInPSelection(i, upindex, True)
                                End If
                                ' The new point lies ahead in this scan at row j + 1. Advancing j
                                ' past it stops the scan from finding it and moving it again,
                                ' which would otherwise push the selection all the way to NY in
                                ' one key press. The clamp to NY lets the For loop end normally
                                ' after its own increment.
                                j += 1
                                If j > NY Then j = NY
                                changesmade = True
                                exitwithsave = True
                            End If
                        Next
                    Next
                    ' Set after the scan whether or not a point moved.
                    meshdirty = True
                Else
                    ' OutP version of the same forward step, bounded by ResolutionY and mirrored
                    ' into the stored MeshItem.
                    For i = 0 To ResolutionX
                        For j = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                deselectOutP()
                                OutP(i, j).selected = False
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateOutPSelection(i, j, False)
                                End If
                                upindex = j + 1
                                If upindex > ResolutionY Then upindex = ResolutionY
                                If upindex < 0 Then upindex = 0
                                OutP(i, upindex).selected = True
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, upindex).selected = True
                                If isConnected = True Then
                                    UpdateOutPSelection(i, upindex, True)
                                End If
                                ' Same skip as in the InP branch: the point just selected at j + 1
                                ' is jumped over so it is not moved a second time.
                                j += 1
                                If j > ResolutionY Then j = ResolutionY
                                changesmade = True
                                exitwithsave = True
                            End If
                        Next
                    Next
                    meshdirty = True
                End If
            Else

                Try
                    If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count > 0 Then
                        Dim newID As Integer
                        For i = 1 To CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count
                            Dim selxyz As XYZVector = CType(CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices(i), XYZVector)
                            ' Steps back while ID - 1 stays above 0, else wraps to
                            ' Positions.Count - 1. With 10 positions, ID 2 goes to 1 and ID 1 goes to
                            ' 9.
                            If selxyz.Vertex3dsID - 1 > 0 Then
                                newID = selxyz.Vertex3dsID - 1
                            Else
                                newID = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                            End If
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                            Dim NewIDxyz As New XYZVector
                            NewIDxyz.Vertex3dsID = newID
                            NewIDxyz.selected = True
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                            Exit For
                        Next
                    Else
                        ' An empty selection starts at ID 1 here too, not at the last position.
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                        Dim NewIDxyz As New XYZVector
                        NewIDxyz.Vertex3dsID = 1
                        NewIDxyz.selected = True
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                    End If

                Catch ex As Exception
                End Try

                changesmade = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the marker index -1, grid points to column i - 1, and 3ds vertex IDs one step backward
    ''' like DownKey.
    ''' </summary>
    Sub LeftKey()

        If toolbox.cbxMarkerOverlay.Checked = True Then

            Try
                ' Same step as DownKey on the marker list; an index the control rejects is
                ' swallowed.
                toolbox.cmbMarker.SelectedIndex -= 1
            Catch ex As Exception
            End Try

        Else

            If CurrentMeshName.Contains("Mesh") Then
                Dim leftindex As Integer = 0
                If dmode = drawmode.ffd Then
                    For i = 0 To NX
                        For j = 0 To NY
                            If InP(i, j).selected = True Then
                                deselectInP()
                                InP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateInPSelection(i, j, False)
                                End If
                                ' i - 1 is clamped to 0..NX, so column 0 stays put. The outer loop
                                ' has already passed column i - 1, so the moved point is not met
                                ' again.
                                leftindex = i - 1
                                If leftindex > NX Then leftindex = NX
                                If leftindex < 0 Then leftindex = 0
                                InP(leftindex, j).selected = True
                                If isConnected = True Then
                                    UpdateInPSelection(leftindex, j, True)
                                End If
                            End If
                        Next
                    Next
                    ' Unlike UpKey and DownKey, neither grid branch here sets changesmade or
                    ' exitwithsave; only meshdirty records the move.
                    meshdirty = True
                Else
                    For i = 0 To ResolutionX
                        For j = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                deselectOutP()
                                OutP(i, j).selected = False
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateOutPSelection(i, j, False)
                                End If
                                ' Clamped to 0..ResolutionX; OutP and the stored MeshItem's OutP
                                ' are updated together, as in the other handlers.
                                leftindex = i - 1
                                If leftindex > ResolutionX Then leftindex = ResolutionX
                                If leftindex < 0 Then leftindex = 0
                                OutP(leftindex, j).selected = True
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(leftindex, j).selected = True
                                If isConnected = True Then
                                    UpdateOutPSelection(leftindex, j, True)
                                End If
                            End If
                        Next
                    Next
                    ' Set even when no OutP point was selected.
                    meshdirty = True
                End If
            Else

                Try
                    If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count > 0 Then
                        Dim newID As Integer
                        For i = 1 To CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count
                            Dim selxyz As XYZVector = CType(CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices(i), XYZVector)
                            ' Same backward step and wrap as DownKey. With 10 positions, ID 1 goes
                            ' to 9.
                            If selxyz.Vertex3dsID - 1 > 0 Then
                                newID = selxyz.Vertex3dsID - 1
                            Else
                                newID = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1

                            End If
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                            Dim NewIDxyz As New XYZVector
                            NewIDxyz.Vertex3dsID = newID
                            NewIDxyz.selected = True
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                            Exit For
                        Next
                    Else
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                        Dim NewIDxyz As New XYZVector
                        NewIDxyz.Vertex3dsID = 1
                        NewIDxyz.selected = True
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                    End If
                Catch ex As Exception
                End Try

                changesmade = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Moves the marker index +1, grid points to column i + 1, and 3ds vertex IDs forward with the
    ''' same wrap as UpKey.
    ''' </summary>
    Sub RightKey()

        If toolbox.cbxMarkerOverlay.Checked = True Then
            Try
                ' An index the control rejects at the end of the list is swallowed, leaving the
                ' selection unchanged.
                toolbox.cmbMarker.SelectedIndex += 1
            Catch ex As Exception
            End Try
        Else

            If CurrentMeshName.Contains("Mesh") Then
                Dim rightindex As Integer = 0
                If dmode = drawmode.ffd Then
                    For i = 0 To NX
                        For j = 0 To NY
                            If InP(i, j).selected = True Then
                                deselectInP()
                                InP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateInPSelection(i, j, False)
                                End If
                                ' Clamped to 0..NX, so a point in column NX stays selected in
                                ' place.
                                rightindex = i + 1
                                If rightindex > NX Then rightindex = NX
                                If rightindex < 0 Then rightindex = 0
                                InP(rightindex, j).selected = True
                                If isConnected = True Then
                                    UpdateInPSelection(rightindex, j, True)
                                End If
                                ' The outer counter is advanced from inside the inner loop, so the
                                ' scan continues on column i + 1 from row j + 1 onward. The new
                                ' point at (i + 1, j) lies behind that position and is not moved
                                ' again. The clamp to NX lets the outer Next end the scan.
                                i += 1
                                If i > NX Then i = NX
                            End If
                        Next
                    Next
                    meshdirty = True
                Else
                    For i = 0 To ResolutionX
                        For j = 0 To ResolutionY
                            If OutP(i, j).selected = True Then
                                deselectOutP()
                                OutP(i, j).selected = False
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(i, j).selected = False
                                If isConnected = True Then
                                    UpdateOutPSelection(i, j, False)
                                End If
                                rightindex = i + 1
                                If rightindex > ResolutionX Then rightindex = ResolutionX
                                If rightindex < 0 Then rightindex = 0
                                OutP(rightindex, j).selected = True
                                CType(MeshCol.Item(CurrentMeshName), MeshItem).OutP(rightindex, j).selected = True
                                If isConnected = True Then
                                    UpdateOutPSelection(rightindex, j, True)
                                End If
                                ' Same column skip on the OutP grid: the scan jumps to column i +
                                ' 1 past the newly selected row, with the clamp at ResolutionX.
                                i += 1
                                If i > ResolutionX Then i = ResolutionX
                            End If
                        Next
                    Next
                    meshdirty = True
                End If
            Else

                Try
                    If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count > 0 Then
                        Dim newID As Integer
                        For i = 1 To CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Count
                            Dim selxyz As XYZVector = CType(CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices(i), XYZVector)
                            ' Same forward wrap as UpKey: with 10 positions, ID 9 goes to 1.
                            If selxyz.Vertex3dsID + 1 < CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                                newID = selxyz.Vertex3dsID + 1
                            Else
                                newID = 1
                            End If
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                            Dim NewIDxyz As New XYZVector
                            NewIDxyz.Vertex3dsID = newID
                            NewIDxyz.selected = True
                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                            Exit For
                        Next
                    Else
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                        Dim NewIDxyz As New XYZVector
                        NewIDxyz.Vertex3dsID = 1
                        NewIDxyz.selected = True
                        CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(NewIDxyz, NewIDxyz.Vertex3dsID.ToString, Nothing, Nothing)
                    End If
                Catch ex As Exception
                End Try

                ' Like the other vertex branches, this is set even if an exception cut the step
                ' short.
                changesmade = True
            End If

        End If

    End Sub

End Class
