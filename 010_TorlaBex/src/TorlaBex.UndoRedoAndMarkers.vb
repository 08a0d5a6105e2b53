' Keeps the form's undo/redo history and its marker tools. Undo and Redo move UndoRedoBufferIndex
' through UndoRedoBuffer, and each entry's type decides what is restored: the mesh point grids,
' the mask, zoom, aspect, offset, or the camera or object selection. While isConnected, the view
' branches also call the matching UpdateSet method. InitUndoBuffer empties the history and
' UndoInit records a mesh snapshot. The marker methods keep MarkerCol, the toolbox fields and the
' 3D overlay in step: the toolbox numeric fields hold a marker's position with Z negated, the snap
' methods rewrite those fields from mesh vertices, and screen points are worked out from them.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Sellaza.Physics


Imports System.Object
Imports System.Management
Imports TorlaBex.OpenGL.Tao.OpenGl
Imports System.Runtime.InteropServices
Imports System.Threading.Thread

Imports System.Math
Imports System.IO

Imports TorlaBex.Extensions

Imports Emgu.CV
Imports Emgu.CV.Structure

Partial Public Class TorlaBex 'UI_GUI
    Inherits System.Windows.Forms.Form

#Region "Undo | Redo"

    ''' <summary>
    ''' Applies the entry at UndoRedoBufferIndex - 1 and then lowers the index by one. Every type
    ''' branch requires Index - 1 &gt; 0, so the entry at position 0 is never restored by Undo.
    ''' </summary>
    Public Sub Undo()
        ' And evaluates both comparisons. With Index 0 the second one reads Count > -1, so any
        ' non-empty buffer passes and the inner guards decide what happens.
        If UndoRedoBuffer.Count > 0 And UndoRedoBuffer.Count > UndoRedoBufferIndex - 1 Then
            '-----------------------------------------------------------------
            '/////////////////////////////////////////////////////////////// Undo | Mesh
            '-----------------------------------------------------------------
            If UndoRedoBufferIndex - 1 > 0 AndAlso (CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.mesh) Then


                ' The snapshot is written back only when the current mesh exists and its name
                ' contains "Mesh". For any other mesh the arrays stay as they are, but the index
                ' still moves below.
                If MeshCol.Contains(CurrentMeshName) And CurrentMeshName.Contains("Mesh") Then
                    ' InP is refilled over 0..NX by 0..NY and OutP over 0..ResolutionX by
                    ' 0..ResolutionY, so the stored inpB and outpB arrays must cover these ranges.
                    For i = 0 To NX
                        For j = 0 To NY
                            Me.InP(i, j) = UndoRedoBuffer(UndoRedoBufferIndex - 1).inpB(i, j)
                        Next
                    Next
                    For i = 0 To Me.ResolutionX
                        For j = 0 To Me.ResolutionY
                            Me.OutP(i, j) = UndoRedoBuffer(UndoRedoBufferIndex - 1).outpB(i, j)
                        Next
                    Next
                End If

                ' The index moves only after the restore, so the entry just applied becomes the
                ' next one Redo will reapply.
                UndoRedoBufferIndex -= 1
                Me.Invalidate()
                changesmade = True
                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | Mask
                '-----------------------------------------------------------------
            ElseIf UndoRedoBufferIndex - 1 > 0 AndAlso CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.mask Then

                ' The stored mask is handed to ApplyMaskToBG as it is. No exitwithsave is set for
                ' mask and mesh entries, unlike the view and selection entries.
                MaskCanvas.ApplyMaskToBG(UndoRedoBuffer(UndoRedoBufferIndex - 1).mask)
                UndoRedoBufferIndex -= 1
                Me.Invalidate()
                changesmade = True
                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | Zoom
                '-----------------------------------------------------------------
            ElseIf UndoRedoBufferIndex - 1 > 0 AndAlso CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.zoom Then

                ' Zfactor is set before UpdateSetZoomValue runs, so the connected update sees the
                ' restored value.
                Zfactor = UndoRedoBuffer(UndoRedoBufferIndex - 1).zoom

                changesmade = True
                exitwithsave = True
                If isConnected Then
                    UpdateSetZoomValue()
                End If
                UndoRedoBufferIndex -= 1
                Me.Invalidate()
                changesmade = True
                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | Aspect
                '-----------------------------------------------------------------
            ElseIf UndoRedoBufferIndex - 1 > 0 AndAlso CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.aspect Then

                ' Follows the same order as zoom: restore the value first, then push it with
                ' UpdateSetAspectValue while connected.
                Aspectfactor = UndoRedoBuffer(UndoRedoBufferIndex - 1).aspect

                changesmade = True
                exitwithsave = True

                If isConnected Then
                    UpdateSetAspectValue()
                End If
                UndoRedoBufferIndex -= 1
                Me.Invalidate()
                changesmade = True

                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | Offset
                '-----------------------------------------------------------------
            ElseIf UndoRedoBufferIndex - 1 > 0 AndAlso CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.offset Then

                ' Both offsets are restored before UpdateSetXYOffset, so the update always sees a
                ' matching X/Y pair.
                XOffset = UndoRedoBuffer(UndoRedoBufferIndex - 1).OffsetX
                YOffset = UndoRedoBuffer(UndoRedoBufferIndex - 1).OffsetY

                changesmade = True
                exitwithsave = True
                If isConnected Then
                    UpdateSetXYOffset()
                End If
                UndoRedoBufferIndex -= 1
                Me.Invalidate()
                changesmade = True
                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | CamChange
                '-----------------------------------------------------------------
            ElseIf UndoRedoBufferIndex - 1 > 0 AndAlso CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.camSelection Then

                ' If LastCam is no longer in CamCol, nothing is switched and the entry is passed
                ' over.
                If CamCol.Contains(CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).LastCam) Then
                    ' When the entry records the creation of a camera, undoing it means deleting
                    ' that camera. Deletion happens only on OK, and only if NextCam is still the
                    ' current camera. The index does not move in this path, so the next Undo meets
                    ' the same entry again.
                    If CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).NextCamIsNew = True Then
                        If Sellaza.Tools.Ui.MsgBox.Show("Do you really want to delete the current camera?" & vbNewLine & "This action can not be undone!" & vbNewLine & "No Redo would be available from this point.", "Delete Camera", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                            If CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).NextCam = CurrentCamName Then
                                toolbox.DeleteCam(CurrentCamName, False)
                            End If
                        End If
                    Else
                        ' The toolbox flag is raised only for the duration of SwithToCam. It must
                        ' be cleared afterwards, or it would stay set for later camera index
                        ' changes.
                        toolbox.MuteUpdateCamIndexChangedUndo = True
                        toolbox.SwithToCam(CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).LastCam)
                        changesmade = True
                        exitwithsave = True
                        toolbox.MuteUpdateCamIndexChangedUndo = False
                        UndoRedoBufferIndex -= 1
                    End If
                Else
                    UndoRedoBufferIndex -= 1
                End If

                Me.Invalidate()
                changesmade = True
            Else
                ' This is the fallback for any type not matched above, including objSelection. The
                ' index drops by one first, and the entry under the new index is then checked for
                ' objSelection. Trace: with Index 5 and entry 4 of an unmatched type, Index
                ' becomes 4; if entry 3 is objSelection, its LastObj is selected and Index ends at
                ' 3.
                If UndoRedoBufferIndex - 1 > 0 Then UndoRedoBufferIndex -= 1

                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Undo | ObjectChange
                '-----------------------------------------------------------------
                If UndoRedoBufferIndex - 1 > 0 Then
                    If CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).type = undoTypes.objSelection Then

                        ' If LastObj is no longer in MeshCol, the index drops past the entry
                        ' without switching anything.
                        If MeshCol.Contains(CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).LastObj) Then

                            ' Mirrors the camera case: undoing a new object asks for confirmation,
                            ' deletes only if NextObj is still current, and leaves the index
                            ' unchanged.
                            If CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).NextObjIsNew = True Then
                                If Sellaza.Tools.Ui.MsgBox.Show("Do you really want to delete the current mesh?" & vbNewLine & "This action can not be undone!" & vbNewLine & "No Redo would be available from this point.", "Delete Mesh", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                                    If CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).NextObj = CurrentMeshName Then
                                        toolbox.DeleteObj(CurrentMeshName, -1, -1, False)
                                    End If
                                End If
                            Else
                                ' As with cameras, the mute flag brackets SwitchObj and is cleared
                                ' straight after.
                                toolbox.MuteUpdateMeshIndexChangedUndo = True
                                SwitchObj(CType(UndoRedoBuffer(UndoRedoBufferIndex - 1), undoItem).LastObj)
                                toolbox.MuteUpdateMeshIndexChangedUndo = False
                                changesmade = True
                                exitwithsave = True
                                UndoRedoBufferIndex -= 1
                            End If
                        Else
                            UndoRedoBufferIndex -= 1
                        End If
                        Me.Invalidate()
                        changesmade = True
                    End If
                ElseIf UndoRedoBufferIndex > 0 Then
                    ' Reached when Index - 1 is 0. Nothing is applied and the index goes to 0.
                    ' Trace: Index 1 becomes 0, and a further Undo at 0 changes nothing.
                    UndoRedoBufferIndex -= 1
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Applies the entry at UndoRedoBufferIndex + 1 and raises the index. If that entry's type
    ''' matches none of the branches, nothing happens and the index stays put.
    ''' </summary>
    Public Sub Redo()
        ' Redo needs Index + 1 to be within both Count and UndoLevels. Example: with Count 3,
        ' Index 2 may redo entry 3, while Index 3 is blocked because 4 > 3.
        If UndoRedoBuffer.Count > 0 And UndoRedoBuffer.Count >= UndoRedoBufferIndex + 1 And UndoRedoBufferIndex + 1 <= UndoLevels Then

            '-----------------------------------------------------------------
            '/////////////////////////////////////////////////////////////// Redo | Mesh
            '-----------------------------------------------------------------

            If CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.mesh Then

                ' Uses the same guard as Undo, so only a current "Mesh" mesh gets its grids
                ' restored, though the index advances either way.
                If MeshCol.Contains(CurrentMeshName) And CurrentMeshName.Contains("Mesh") Then
                    For i = 0 To NX
                        For j = 0 To NY
                            Me.InP(i, j) = UndoRedoBuffer(UndoRedoBufferIndex + 1).inpB(i, j)
                        Next
                    Next
                    For i = 0 To Me.ResolutionX
                        For j = 0 To Me.ResolutionY
                            Me.OutP(i, j) = UndoRedoBuffer(UndoRedoBufferIndex + 1).outpB(i, j)
                        Next
                    Next
                End If

                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True


                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | Mask
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.mask Then


                MaskCanvas.ApplyMaskToBG(UndoRedoBuffer(UndoRedoBufferIndex + 1).mask)
                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True

                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | Zoom
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.zoom Then

                Zfactor = UndoRedoBuffer(UndoRedoBufferIndex + 1).zoom

                changesmade = True
                exitwithsave = True
                If isConnected Then
                    UpdateSetZoomValue()
                End If
                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True
                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | Aspect
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.aspect Then

                Aspectfactor = UndoRedoBuffer(UndoRedoBufferIndex + 1).aspect

                changesmade = True
                exitwithsave = True
                If isConnected Then
                    UpdateSetAspectValue()
                End If


                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True


                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | Offset
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.offset Then

                XOffset = UndoRedoBuffer(UndoRedoBufferIndex + 1).OffsetX
                YOffset = UndoRedoBuffer(UndoRedoBufferIndex + 1).OffsetY

                changesmade = True
                exitwithsave = True
                If isConnected Then
                    UpdateSetXYOffset()
                End If
                UndoRedoBufferIndex += 1

                Me.Invalidate()
                changesmade = True

                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | CamChange
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.camSelection Then

                ' Switches forward to NextCam. There is no NextCamIsNew handling here, so redoing
                ' a camera creation only selects that camera if it still exists in CamCol.
                If CamCol.Contains(CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).NextCam) Then


                    toolbox.MuteUpdateCamIndexChangedUndo = True
                    toolbox.SwithToCam(CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).NextCam)
                    toolbox.MuteUpdateCamIndexChangedUndo = False
                    changesmade = True
                    exitwithsave = True
                End If

                ' Like undo, redo steps past a camera entry even when NextCam no longer exists
                ' in CamCol.
                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True


                '-----------------------------------------------------------------
                '/////////////////////////////////////////////////////////////// Redo | ObjectChange
                '-----------------------------------------------------------------
            ElseIf CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).type = undoTypes.objSelection Then

                ' Selects NextObj only if it is still in MeshCol, and advances the index in either
                ' case.
                If MeshCol.Contains(CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).NextObj) Then


                    toolbox.MuteUpdateMeshIndexChangedUndo = True
                    SwitchObj(CType(UndoRedoBuffer(UndoRedoBufferIndex + 1), undoItem).NextObj)
                    toolbox.MuteUpdateMeshIndexChangedUndo = False
                    changesmade = True
                    exitwithsave = True
                End If

                UndoRedoBufferIndex += 1
                Me.Invalidate()
                changesmade = True


            End If

        End If

    End Sub

    ''' <summary>
    ''' Records the current mesh through UndoStoreMesh, giving later Undo calls a starting state for
    ''' that mesh.
    ''' </summary>
    Public Sub UndoInit()

        UndoStoreMesh(CurrentMeshName)
    End Sub

    ''' <summary>
    ''' After this, Undo finds no entry to apply and Redo fails its Count &gt; 0 test until new
    ''' entries are stored.
    ''' </summary>
    Public Sub InitUndoBuffer()
        UndoRedoBuffer.Clear()
        UndoRedoBufferIndex = 0
        ' Forces a full collection and blocks until pending finalizers finish, so the memory held
        ' by the discarded snapshots is reclaimed at this point.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

#End Region

#Region "new Class Variables"
    '-----------------------------------------------------------------
    '/////////////////////////////////////////////////////////////// Markers
    '-----------------------------------------------------------------
    ''' <summary>
    ''' The marker key is "Marker" plus MarkerIndex. If that key already exists, nothing is added
    ''' and MarkerIndex does not advance. The rest of the method then acts on whichever marker is
    ''' current.
    ''' </summary>
    Public Sub AddMarker(ByVal location As System.Windows.Media.Media3D.Point3D, Optional ByVal x As Double = 0, Optional ByVal y As Double = 0)
        ' The new marker takes its radius and colour from the values currently set in the toolbox.
        Dim m As New MarkerItem("Marker" & MarkerIndex, location, 0, 0)
        m.Radius = toolbox.numMarkerRadius.Value
        m.Colour = toolbox.btnMarkerCol.BackColor

        If Not MarkerCol.Contains("Marker" & MarkerIndex) Then
            MarkerCol.Add(m, "Marker" & MarkerIndex)
            CurrentMarkerName = "Marker" & MarkerIndex
            toolbox.cmbMarker.Text = CurrentMarkerName
            toolbox.numMarkerX.Value = location.X
            toolbox.numMarkerY.Value = location.Y
            ' The Z field shows the negated location.Z. Every reader in this code negates it back,
            ' as in the screen point below and in both snap methods.
            toolbox.numMarkerZ.Value = -location.Z
            toolbox.numMarkerRadius.Value = m.Radius
            toolbox.btnMarkerCol.BackColor = m.Colour
            ' MarkerIndex advances only when an add succeeds, so the names run Marker0, Marker1,
            ' and so on.
            MarkerIndex += 1
        End If
        changesmade = True
        toolbox.UpdateMarkerList()
        ' Snapping runs before the screen point is worked out, so the screen point follows the
        ' snapped position.
        If MarkerSnapOnCreation Then SnapToNextVertex()
        If MarkerCol.Contains(CurrentMarkerName) Then
            ' The screen point is built from the toolbox fields rather than from location, so it
            ' reflects any snap. -numMarkerZ recovers the scene Z.
            CType(MarkerCol(CurrentMarkerName), MarkerItem).ScreenPoint = CalcScreenPositionOf3DPoint(New Windows.Media.Media3D.Point3D(toolbox.numMarkerX.Value, toolbox.numMarkerY.Value, -toolbox.numMarkerZ.Value))
            ' A separate Point is built, so InitialScreenPoint keeps the creation-time position
            ' while ResetAll2DPoints later rewrites only ScreenPoint.
            CType(MarkerCol(CurrentMarkerName), MarkerItem).InitialScreenPoint = New System.Windows.Point(CType(MarkerCol(CurrentMarkerName), MarkerItem).ScreenPoint.X, CType(MarkerCol(CurrentMarkerName), MarkerItem).ScreenPoint.Y)
            ' A NumericUpDown throws when given a value outside its Minimum/Maximum. The empty
            ' Catch leaves the screen fields as they were in that case.
            Try
                toolbox.numMarkerScreenX.Value = CType(MarkerCol(CurrentMarkerName), MarkerItem).ScreenPoint.X
                toolbox.numMarkerScreenY.Value = CType(MarkerCol(CurrentMarkerName), MarkerItem).ScreenPoint.Y
            Catch ex As Exception

            End Try


            ' The overlay image is redrawn here only while the overlay checkbox is on.
            If toolbox.cbxMarkerOverlay.Checked Then UpdateMarkerOverlayImage()
        End If

    End Sub
    ''' <summary>
    ''' Removes the marker's sphere, ID text and WPF element before the collection entry, so no
    ''' visual is left without its item. For an unknown name only the refresh steps below run.
    ''' </summary>
    Public Sub DeleteMarker(ByVal name As String)

        'load entry from collection
        If MarkerCol.Contains(name) Then
            If VP3dOverlay.Children.Contains(CType(MarkerCol(name), MarkerItem).SphereVisual) Then VP3dOverlay.Children.Remove(CType(MarkerCol(name), MarkerItem).SphereVisual)
            If VP3dOverlay.Children.Contains(CType(MarkerCol(name), MarkerItem).IDVisual) Then VP3dOverlay.Children.Remove(CType(MarkerCol(name), MarkerItem).IDVisual)
            If wpfgrid.Children.Contains(CType(MarkerCol(name), MarkerItem).WPFMarker) Then wpfgrid.Children.Remove(CType(MarkerCol(name), MarkerItem).WPFMarker)

            MarkerCol.Remove(name)
        End If

        changesmade = True
        toolbox.UpdateMarkerList()
        ' Unlike AddMarker, this redraws the overlay image regardless of the checkbox.
        UpdateMarkerOverlayImage()
    End Sub
    ''' <summary>
    ''' Removes every SphereVisual3D and TextVisual3D child of VP3dOverlay, whether or not it
    ''' belongs to a marker, and leaves MarkerCol and wpfgrid untouched.
    ''' </summary>
    Public Sub DeleteAllMarkersFromVP3D()
        ' The For bound is read once at the start, while removals shrink the collection, so the
        ' test below ends the loop once i passes the live count.
        For i = 0 To VP3dOverlay.Children.Count
            If i >= VP3dOverlay.Children.Count Then Exit For
            If TypeOf (VP3dOverlay.Children(i)) Is Elvozo.Visuals.SphereVisual3D Then
                VP3dOverlay.Children.RemoveAt(i)
                ' Stepping i back makes the next pass reread slot i, which now holds the element
                ' that followed the removed one. Trace: [Sphere, Text, Other] loses Sphere, then
                ' Text, keeps Other, and exits at i = 1.
                i -= 1
            ElseIf TypeOf (VP3dOverlay.Children(i)) Is Elvozo.Visuals.TextVisual3D Then
                VP3dOverlay.Children.RemoveAt(i)
                i -= 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Moves the marker fields to the vertex with the smallest Distance3D to the marker, using a
    ''' linear scan over the current mesh's points.
    ''' </summary>
    Public Sub SnapToNextVertex()
        'Cols old
        If CurrentMeshName.Contains("Mesh") Then
            ' If no point gives a distance below this start value, or there are no points,
            ' MinX/MinY/MinZ keep their default 0 and the marker is moved to the origin.
            Dim minDist As Double = 10000000
            Dim MinX As Double
            Dim MinY As Double
            Dim MinZ As Double
            For i = 0 To Me.ResolutionX
                For j = 0 To Me.ResolutionY
                    Dim x1 = Me.OutP(i, j).D3Dx
                    Dim y1 = Me.OutP(i, j).D3Dy
                    Dim z1 = Me.OutP(i, j).D3Dz

                    Dim x2 = toolbox.numMarkerX.Value
                    Dim y2 = toolbox.numMarkerY.Value
                    ' The marker's scene Z is recovered by negating the displayed field.
                    Dim z2 = -toolbox.numMarkerZ.Value

                    Dim dist As Double = Distance3D(x1, y1, z1, x2, y2, z2)
                    ' Strict less-than keeps the first point found among equally near ones.
                    If dist < minDist Then
                        minDist = dist
                        MinX = x1
                        MinY = y1
                        MinZ = z1
                    End If
                Next
            Next
            ' The result is written back with Z negated again to match the display convention.
            toolbox.numMarkerX.Value = MinX
            toolbox.numMarkerY.Value = MinY
            toolbox.numMarkerZ.Value = -MinZ
        End If
        'Cols New 3ds
        If CurrentMeshName.Contains("3d") Then
            ' The "3d" path scans Out3dsGeometry3D.Positions. A name containing both "Mesh" and
            ' "3d" runs both searches, and this second result overwrites the first.
            Dim minDist As Double = 10000000
            Dim MinX As Double
            Dim MinY As Double
            Dim MinZ As Double
            For Each item In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions

                Dim x1 = item.X
                Dim y1 = item.Y
                Dim z1 = item.Z

                Dim x2 = toolbox.numMarkerX.Value
                Dim y2 = toolbox.numMarkerY.Value
                Dim z2 = -toolbox.numMarkerZ.Value

                Dim dist As Double = Distance3D(x1, y1, z1, x2, y2, z2)
                If dist < minDist Then
                    minDist = dist
                    MinX = x1
                    MinY = y1
                    MinZ = z1
                End If
            Next
            toolbox.numMarkerX.Value = MinX
            toolbox.numMarkerY.Value = MinY
            toolbox.numMarkerZ.Value = -MinZ
        End If
    End Sub
    ''' <summary>
    ''' Moves the marker to the first selected vertex found. If none is selected, a message is shown
    ''' and the marker stays where it is.
    ''' </summary>
    Public Sub SnapToSelectedVertex()

        'Col old
        If CurrentMeshName.Contains("Mesh") Then
            Dim gotone As Boolean = False
            For i = 0 To Me.ResolutionX
                For j = 0 To Me.ResolutionY
                    ' The scan runs in i-then-j order. Exit For leaves only the j loop, so gotone
                    ' is what ends the i loop.
                    If Me.OutP(i, j).selected = True Then

                        Dim x1 = Me.OutP(i, j).D3Dx
                        Dim y1 = Me.OutP(i, j).D3Dy
                        Dim z1 = Me.OutP(i, j).D3Dz

                        toolbox.numMarkerX.Value = x1
                        toolbox.numMarkerY.Value = y1
                        toolbox.numMarkerZ.Value = -z1
                        gotone = True
                        Exit For
                    End If
                Next
                If gotone = True Then Exit For
            Next
            If gotone = False Then
                Sellaza.Tools.Ui.MsgBox.Show("No Vertex is selected, Marker could not be moved.", "Snap Marker not possible", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If
        'Col new 3ds
        If CurrentMeshName.Contains("3d") Then
            Dim gotone As Boolean = False

            ' An entry is used only when it is selected and its Vertex3dsID is below
            ' Positions.Count, so out-of-range IDs are passed over rather than indexed.
            For Each item In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices

                Dim item_ = CType(item, XYZVector)

                If item_.selected = True AndAlso item_.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then

                    Dim x1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(item_.Vertex3dsID).X
                    Dim y1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(item_.Vertex3dsID).Y
                    Dim z1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(item_.Vertex3dsID).Z

                    toolbox.numMarkerX.Value = x1
                    toolbox.numMarkerY.Value = y1
                    toolbox.numMarkerZ.Value = -z1
                    gotone = True
                    Exit For
                End If

            Next
            ' Each mesh type reports separately. A name matching neither "Mesh" nor "3d" does
            ' nothing and shows no message.
            If gotone = False Then
                Sellaza.Tools.Ui.MsgBox.Show("No Vertex is selected, Marker could not be moved.", "Snap Marker not possible", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Recomputes every marker's ScreenPoint from its Center for the current view, leaving
    ''' InitialScreenPoint at its creation-time value, then redraws the overlay image.
    ''' </summary>
    Public Sub ResetAll2DPoints()
        For Each Item As MarkerItem In MarkerCol
            ' Center is passed as stored, without the Z negation used for the toolbox fields.
            Item.ScreenPoint = CalcScreenPositionOf3DPoint(New Windows.Media.Media3D.Point3D(Item.Center.X, Item.Center.Y, Item.Center.Z))
        Next
        UpdateMarkerOverlayImage()
    End Sub


    '-----------------------------------------------------------------
    '/////////////////////////////////////////////////////////////// Cameras
    '-----------------------------------------------------------------
    ''Cameras

    '-----------------------------------------------------------------
    '/////////////////////////////////////////////////////////////// Overlay
    '-----------------------------------------------------------------
    '-----------------------------------------------------------------
    '/////////////////////////////////////////////////////////////// Mesh
    '-----------------------------------------------------------------
    '-----------------------------------------------------------------
    '/////////////////////////////////////////////////////////////// File-IO
    '-----------------------------------------------------------------

#End Region


End Class
