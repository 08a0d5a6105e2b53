' Scales the active mesh about the centre of its bounding box along chosen axes, sets up the 3D
' helper visuals, and pushes entries onto a shared undo/redo buffer. RelativeScale picks branches
' by whether CurrentMeshName contains "Mesh" or "3d" and by dmode. Each branch gathers the min/max
' extents of the points it edits, rescales those points by a percentage, and then sets the dirty
' and change flags that other code reads. Every UndoStore method runs the same sequence on
' UndoRedoBuffer and UndoRedoBufferIndex: drop the redo entries past the index, advance the index,
' evict the oldest entry once UndoLevels is reached, then append an undoItem tagged with its
' undoTypes value.
Imports System.Management
Imports System.Runtime.InteropServices
Imports Elvozo
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports System.Windows
Imports Sellaza.Tools.General
Imports Sellaza.Tools.Drawing
Imports Emgu.CV
Imports Emgu.Util
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

#Region "Variable Defines"

#End Region

#Region "Alignment Methods"
    ''' <summary>
    ''' The offsets are percentages of the current distance from the centre: 100 leaves points where
    ''' they are, 200 doubles their distance and 50 halves it. ScaleZ and iZoffset are read only by
    ''' the "3d" branches.
    ''' </summary>
    Sub RelativeScale(ByVal ScaleX As Boolean, ByVal ScaleY As Boolean, ByVal ScaleZ As Boolean, ByVal iXoffset As Double, ByVal iYoffset As Double, ByVal iZoffset As Double)
        Dim relRatio As Double = 16
        Dim actRatio As Double = WarpHeight / WarpWidth

        ' Extents start at opposite extremes so the first point examined replaces them, which
        ' assumes coordinates lie within ±10000. These variables are shared by every branch below.
        Dim objYmin, objYmax, objXmin, objXmax, objZmin, objZmax As Double
        objYmin = 10000 : objYmax = -10000 : objXmin = 10000 : objXmax = -10000 : objZmin = 10000 : objZmax = -10000
        Dim center As System.Windows.Media.Media3D.Vector3D
        Dim objScaleX, objScaleY As Double

        'obj scaling
        If CurrentMeshName.Contains("Mesh") And dmode = drawmode.obj Then
            ' Bounds come from every control point of the grid, with both NX and NY inclusive.
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).x < objXmin Then objXmin = InP(i, j).x
                    If InP(i, j).x > objXmax Then objXmax = InP(i, j).x
                    If InP(i, j).y < objYmin Then objYmin = InP(i, j).y
                    If InP(i, j).y > objYmax Then objYmax = InP(i, j).y
                Next
            Next
            ' The centre is the midpoint of the bounding box on each axis.
            center.X = objXmin + (objXmax - objXmin) / 2 : center.Y = objYmin + (objYmax - objYmin) / 2
            ' objScaleX is the positive half width and objScaleY is ymin minus the centre, a
            ' negative half height. They cancel in the formula below, so only whether they are
            ' zero matters.
            objScaleX = objXmax - center.X : objScaleY = objYmin - center.Y
            For i = 0 To NX
                For j = 0 To NY
                    If ScaleX Then
                        ' This is zero only when every point has the same x, so the division is
                        ' skipped and x stays put.
                        If objScaleX <> 0 Then
                            If InP(i, j).x > center.X Then
                                ' The half width cancels out, leaving centre + (x − centre) ×
                                ' iXoffset / 100, and both branches reduce to that. Example: x
                                ' spans 0 to 10, so the centre is 5; with iXoffset 120, x = 10
                                ' becomes 11 and x = 0 becomes −1.
                                InP(i, j).x = center.X + ((InP(i, j).x - center.X) / objScaleX * (objScaleX * iXoffset / 100))
                            Else
                                InP(i, j).x = center.X - ((center.X - InP(i, j).x) / objScaleX * (objScaleX * iXoffset / 100))
                            End If
                        End If
                    End If
                    If ScaleY Then
                        If objScaleY <> 0 Then
                            If InP(i, j).y > center.Y Then
                                ' The negative objScaleY cancels the same way, so for values over
                                ' 100 points above and below the centre both move away from it.
                                InP(i, j).y = center.Y + ((InP(i, j).y - center.Y) / objScaleY * (objScaleY * iYoffset / 100))
                            Else
                                InP(i, j).y = center.Y - ((center.Y - InP(i, j).y) / objScaleY * (objScaleY * iYoffset / 100))
                            End If
                        End If
                    End If
                Next
            Next
            ' These flags mark the mesh for a morph rebuild and record unsaved changes. Invalidate
            ' queues a repaint of the form.
            meshdirty = True
            doUpdateMorph = True
            Me.Invalidate()
            changesmade = True
            exitwithsave = True
        End If

        Dim ffdScaleX, ffdScaleY As Double
        ' Bounds are taken over all control points, but only selected or soft-selected ones move.
        ' A partial selection is therefore scaled about the centre of the whole grid, not of the
        ' selection.
        If CurrentMeshName.Contains("Mesh") And dmode = drawmode.ffd Then
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).x < objXmin Then objXmin = InP(i, j).x
                    If InP(i, j).x > objXmax Then objXmax = InP(i, j).x
                    If InP(i, j).y < objYmin Then objYmin = InP(i, j).y
                    If InP(i, j).y > objYmax Then objYmax = InP(i, j).y
                Next
            Next
            center.X = objXmin + (objXmax - objXmin) / 2 : center.Y = objYmin + (objYmax - objYmin) / 2
            ffdScaleX = objXmax - center.X : ffdScaleY = objYmin - center.Y
            For i = 0 To NX
                For j = 0 To NY
                    If InP(i, j).selected Or InP(i, j).softSelected Then
                        If ScaleX Then
                            If ffdScaleX <> 0 Then
                                If InP(i, j).x > center.X Then
                                    InP(i, j).x = center.X + ((InP(i, j).x - center.X) / ffdScaleX * (ffdScaleX * iXoffset / 100))
                                Else
                                    InP(i, j).x = center.X - ((center.X - InP(i, j).x) / ffdScaleX * (ffdScaleX * iXoffset / 100))
                                End If
                            End If
                        End If
                        If ScaleY Then
                            If ffdScaleY <> 0 Then
                                If InP(i, j).y > center.Y Then
                                    InP(i, j).y = center.Y + ((InP(i, j).y - center.Y) / ffdScaleY * (ffdScaleY * iYoffset / 100))
                                Else
                                    InP(i, j).y = center.Y - ((center.Y - InP(i, j).y) / ffdScaleY * (ffdScaleY * iYoffset / 100))
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            meshdirty = True
            doUpdateMorph = True
            Me.Invalidate()
            changesmade = True
            exitwithsave = True
        End If

        Dim meshScaleX, meshScaleY As Double
        ' This branch works on the output grid, where a point's shown position is x + xoffset.
        ' Only selected points set the bounds, and only xoffset and yoffset are rewritten, so the
        ' base x and y stay fixed and the scaling lives entirely in the offsets.
        If CurrentMeshName.Contains("Mesh") And dmode = drawmode.mesh Then
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected = True Then
                        Dim meshonlyFixedmaxX, meshonlyFixedmaxY As Double
                        meshonlyFixedmaxX = OutP(i, j).x + OutP(i, j).xoffset
                        meshonlyFixedmaxY = OutP(i, j).y + OutP(i, j).yoffset

                        If meshonlyFixedmaxX < objXmin Then objXmin = meshonlyFixedmaxX
                        If meshonlyFixedmaxX > objXmax Then objXmax = meshonlyFixedmaxX
                        If meshonlyFixedmaxY < objYmin Then objYmin = meshonlyFixedmaxY
                        If meshonlyFixedmaxY > objYmax Then objYmax = meshonlyFixedmaxY

                    End If
                Next
            Next
            ' If nothing is selected, the extents keep their starting values, but the loop below
            ' then moves no point.
            center.X = objXmin + (objXmax - objXmin) / 2 : center.Y = objYmin + (objYmax - objYmin) / 2
            meshScaleX = objXmax - center.X : meshScaleY = objYmin - center.Y
            For i = 0 To ResolutionX
                For j = 0 To ResolutionY
                    If OutP(i, j).selected = True Then
                        If ScaleX Then
                            If meshScaleX <> 0 Then
                                If OutP(i, j).x + OutP(i, j).xoffset > center.X Then
                                    Dim newx As Double = center.X + ((OutP(i, j).x + OutP(i, j).xoffset - center.X) / meshScaleX * (meshScaleX * iXoffset / 100))
                                    ' The offset is recomputed from the scaled position. Example:
                                    ' x 4 with xoffset 2 is shown at 6; with centre 5 and iXoffset
                                    ' 200 it moves to 7, so xoffset becomes 3.
                                    OutP(i, j).xoffset = newx - OutP(i, j).x
                                Else
                                    Dim newx As Double = center.X - ((center.X - (OutP(i, j).x + OutP(i, j).xoffset)) / meshScaleX * (meshScaleX * iXoffset / 100))
                                    OutP(i, j).xoffset = newx - OutP(i, j).x
                                End If
                            End If
                        End If
                        If ScaleY Then
                            If meshScaleY <> 0 Then
                                If OutP(i, j).y + OutP(i, j).yoffset > center.Y Then
                                    Dim newY As Double = center.Y + ((OutP(i, j).y + OutP(i, j).yoffset - center.Y) / meshScaleY * (meshScaleY * iYoffset / 100))
                                    OutP(i, j).yoffset = newY - OutP(i, j).y
                                Else
                                    Dim newY As Double = center.Y - ((center.Y - (OutP(i, j).y + OutP(i, j).yoffset)) / meshScaleY * (meshScaleY * iYoffset / 100))
                                    OutP(i, j).yoffset = newY - OutP(i, j).y
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            meshdirty = True
            doUpdateMorph = True
            changesmade = True
            exitwithsave = True
        End If

        ' Every vertex of Out3dsGeometry3D is scaled about the centre of the full 3D bounding box,
        ' with Z included.
        If CurrentMeshName.Contains("3d") And dmode = drawmode.obj Then

            For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                Dim tempx, tempY, tempZ As Double
                tempx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).X
                tempY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).Y
                tempZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).Z

                If tempx < objXmin Then objXmin = tempx
                If tempx > objXmax Then objXmax = tempx
                If tempY < objYmin Then objYmin = tempY
                If tempY > objYmax Then objYmax = tempY
                If tempZ < objZmin Then objZmin = tempZ
                If tempZ > objZmax Then objZmax = tempZ
            Next
            center.X = objXmin + (objXmax - objXmin) / 2 : center.Y = objYmin + (objYmax - objYmin) / 2 : center.Z = objZmin + (objZmax - objZmin) / 2
            ' objScaleZ follows the Y pattern, zmin minus the centre, and only its being non-zero
            ' matters.
            objScaleX = objXmax - center.X : objScaleY = objYmin - center.Y : Dim objScaleZ As Double = objZmin - center.Z
            For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                Dim tempx, tempY, tempZ As Double
                tempx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).X
                tempY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).Y
                tempZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i).Z

                If ScaleX Then
                    If objScaleX <> 0 Then
                        If tempx > center.X Then
                            tempx = center.X + ((tempx - center.X) / objScaleX * (objScaleX * iXoffset / 100))
                        Else
                            tempx = center.X - ((center.X - tempx) / objScaleX * (objScaleX * iXoffset / 100))
                        End If
                    End If
                End If
                If ScaleY Then
                    If objScaleY <> 0 Then
                        If tempY > center.Y Then
                            tempY = center.Y + ((tempY - center.Y) / objScaleY * (objScaleY * iYoffset / 100))
                        Else
                            tempY = center.Y - ((center.Y - tempY) / objScaleY * (objScaleY * iYoffset / 100))
                        End If
                    End If
                End If

                If ScaleZ Then
                    If objScaleZ <> 0 Then
                        If tempZ > center.Z Then
                            tempZ = center.Z + ((tempZ - center.Z) / objScaleZ * (objScaleZ * iZoffset / 100))
                        Else
                            tempZ = center.Z - ((center.Z - tempZ) / objScaleZ * (objScaleZ * iZoffset / 100))
                        End If
                    End If
                End If

                ' Point3D is a structure, so its coordinates can't be set through the collection
                ' item. The whole point is replaced at index i instead.
                CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i) = New System.Windows.Media.Media3D.Point3D(tempx, tempY, tempZ)
            Next
            changesmade = True
            doUpdateMorph = True
            meshdirty = True
            exitwithsave = True
        End If

        ' Only entries of Out3dsSelectedVertices whose selected flag is set and whose Vertex3dsID
        ' indexes into Positions are measured and moved. The bounds come from those same vertices,
        ' so the selection scales about its own centre.
        If CurrentMeshName.Contains("3d") And dmode = drawmode.mesh Then

            For Each v In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                Dim tempSelVert As XYZVector = v

                If tempSelVert.selected Then
                    ' IDs at or past Positions.Count are skipped in both passes, which keeps the
                    ' Item lookup in range.
                    If tempSelVert.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                        Dim tempx, tempY, tempZ As Double
                        tempx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).X
                        tempY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).Y
                        tempZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).Z

                        If tempx < objXmin Then objXmin = tempx
                        If tempx > objXmax Then objXmax = tempx
                        If tempY < objYmin Then objYmin = tempY
                        If tempY > objYmax Then objYmax = tempY
                        If tempZ < objZmin Then objZmin = tempZ
                        If tempZ > objZmax Then objZmax = tempZ
                    End If
                End If
            Next

            center.X = objXmin + (objXmax - objXmin) / 2 : center.Y = objYmin + (objYmax - objYmin) / 2 : center.Z = objZmin + (objZmax - objZmin) / 2
            objScaleX = objXmax - center.X : objScaleY = objYmin - center.Y : Dim objScaleZ As Double = objZmin - center.Z

            For Each v In CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices
                Dim tempSelVert As XYZVector = v

                If tempSelVert.selected Then
                    If tempSelVert.Vertex3dsID < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                        Dim tempx, tempY, tempZ As Double
                        tempx = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).X
                        tempY = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).Y
                        tempZ = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID).Z

                        ' Axes that are not scaled keep their original values in the rebuilt
                        ' point.
                        Dim newX As Double = tempx : Dim newY As Double = tempY : Dim newZ As Double = tempZ

                        If ScaleX Then
                            If objScaleX <> 0 Then
                                If tempx > center.X Then
                                    newX = center.X + ((tempx - center.X) / objScaleX * (objScaleX * iXoffset / 100))
                                Else
                                    newX = center.X - ((center.X - tempx) / objScaleX * (objScaleX * iXoffset / 100))
                                End If
                            End If
                        End If
                        If ScaleY Then
                            If objScaleY <> 0 Then
                                If tempY > center.Y Then
                                    newY = center.Y + ((tempY - center.Y) / objScaleY * (objScaleY * iYoffset / 100))
                                Else
                                    newY = center.Y - ((center.Y - tempY) / objScaleY * (objScaleY * iYoffset / 100))
                                End If
                            End If
                        End If

                        If ScaleZ Then
                            If objScaleZ <> 0 Then
                                If tempZ > center.Z Then
                                    newZ = center.Z + ((tempZ - center.Z) / objScaleZ * (objScaleZ * iZoffset / 100))
                                Else
                                    newZ = center.Z - ((center.Z - tempZ) / objScaleZ * (objScaleZ * iZoffset / 100))
                                End If
                            End If
                        End If

                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(tempSelVert.Vertex3dsID) = New System.Windows.Media.Media3D.Point3D(newX, newY, newZ)
                    End If
                End If
            Next

            changesmade = True
            doUpdateMorph = True
            meshdirty = True
            exitwithsave = True
        End If


    End Sub
#End Region

    ''' <summary>
    ''' Styles the grid, the origin axes and the centre gizmo. A 10 by 10 grid split into 20 by 20
    ''' cells gives cells 0.5 units wide, and the gizmo length of 5.5 is half the 11-unit origin
    ''' lines.
    ''' </summary>
    Sub Init3DHelper()
        ' The casts reach the colour and thickness properties that are declared on the base line
        ' visual types.
        CType(Grid, Visuals.BaseLineVisual3D).LineColor = System.Windows.Media.Color.FromRgb(128, 128, 128)
        CType(Grid, Visuals.BaseLineVisual3D).LineThickness = 1.0
        Grid.IsClosed = False
        Grid.Size = New System.Windows.Size(10, 10)
        Grid.WidthCellsCount = 20
        Grid.HeightCellsCount = 20
        CType(Origin, Visuals.BaseLineVisual3D).LineColor = System.Windows.Media.Color.FromRgb(200, 200, 200)
        CType(Origin, Visuals.BaseLineVisual3D).LineThickness = 2
        Origin.LinesLength = 11
        CenterGizmo.Length = 5.5
        ' Flat end caps on all three gizmo axes, each drawn at thickness 3.
        CType(CenterGizmo.XAxis, Visuals.BaseLineCapVisual3D).EndLineCap = Common.Models.LineCap.Flat
        CType(CenterGizmo.YAxis, Visuals.BaseLineCapVisual3D).EndLineCap = Common.Models.LineCap.Flat
        CType(CenterGizmo.ZAxis, Visuals.BaseLineCapVisual3D).EndLineCap = Common.Models.LineCap.Flat
        CType(CenterGizmo.XAxis, Visuals.BaseLineVisual3D).LineThickness = 3
        CType(CenterGizmo.YAxis, Visuals.BaseLineVisual3D).LineThickness = 3
        CType(CenterGizmo.ZAxis, Visuals.BaseLineVisual3D).LineThickness = 3

    End Sub

    ''' <summary>
    ''' Records a change of selected object from LastObj to NextObj. NextIsNewObj is kept in the
    ''' same entry for whatever replays it.
    ''' </summary>
    Sub UndoStoreObjSelection(ByVal LastObj As String, ByVal NextObj As String, Optional ByVal NextIsNewObj As Boolean = False)
        'dmode determines to a greater extent which items to store
        'so the only things stored are the object and dmode

        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            ' Entries past the index are redo history and are discarded when a new action is
            ' recorded. Removing from Count downward always takes the current last item, so no
            ' remaining position shifts. Example: Count 5 and index 2 remove positions 5, 4 and 3.
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            ' Both branches advance the index, so it points at the slot the new entry will take.
            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.objSelection
        ui.LastObj = LastObj
        ui.NextObj = NextObj
        ui.NextObjIsNew = NextIsNewObj

        ' When the buffer is full, the oldest entry (position 1) is dropped and the index is
        ' pinned to UndoLevels. Example: UndoLevels 3, Count 3, index 3: the index becomes 4,
        ' position 1 is removed, the index is reset to 3, and the Add brings Count back to 3.
        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        ' After the add, the index equals Count (the position of this entry) whenever the index
        ' did not exceed Count on entry.
        UndoRedoBuffer.Add(ui)
    End Sub

    ''' <summary>
    ''' The buffer handling is identical to UndoStoreObjSelection but stores camera names, and the
    ''' entry is tagged camSelection. The trimming and cap logic is repeated in every UndoStore
    ''' method, so a change to it must be made in each.
    ''' </summary>
    Sub UndoStoreCamSelection(ByVal LastCam As String, ByVal NextCam As String, Optional ByVal NextIsNewCam As Boolean = False)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.camSelection
        ui.LastCam = LastCam
        ui.NextCam = NextCam
        ui.NextCamIsNew = NextIsNewCam

        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)
    End Sub

    ''' <summary>
    ''' Pushes a single zoom value for ObjName with the same trim, advance and cap steps.
    ''' </summary>
    Sub UndoStoreZoom(ByVal ObjName As String, ByVal zoom As Double)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.zoom
        ui.CurrentObjName = ObjName
        ui.zoom = zoom

        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)
    End Sub

    ''' <summary>
    ''' Pushes a single aspect value for ObjName with the same trim, advance and cap steps.
    ''' </summary>
    Sub UndoStoreAspect(ByVal ObjName As String, ByVal aspect As Double)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.aspect
        ui.CurrentObjName = ObjName
        ui.aspect = aspect

        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)
    End Sub

    ''' <summary>
    ''' Both offsets go into one entry, so they are undone and redone together.
    ''' </summary>
    Sub UndoStoreOffset(ByVal ObjName As String, ByVal Xoff As Double, ByVal Yoff As Double)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.offset
        ui.CurrentObjName = ObjName
        ui.OffsetX = Xoff
        ui.OffsetY = Yoff

        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)
    End Sub

    ''' <summary>
    ''' The Bitmap is stored as the reference passed in, and no copy is made here. The caller should
    ''' not change or dispose that image while the entry remains in the buffer.
    ''' </summary>
    Sub UndoStoreMask(ByVal ObjName As String, ByVal img As Bitmap)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem

        ui.type = undoTypes.mask
        ui.CurrentObjName = ObjName

        ui.mask = img

        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)
    End Sub


    ''' <summary>
    ''' Snapshots the control grid and the output grid into one entry so the whole mesh state can be
    ''' restored together.
    ''' </summary>
    Sub UndoStoreMesh(ByVal ObjName As String)
        If UndoRedoBuffer.Count > UndoRedoBufferIndex Then
            For i As Integer = UndoRedoBuffer.Count To UndoRedoBufferIndex + 1 Step -1
                UndoRedoBuffer.Remove(i)
            Next

            UndoRedoBufferIndex += 1
        Else
            UndoRedoBufferIndex += 1
        End If

        Dim ui As New undoItem
        ui.CurrentObjName = ObjName

        ui.type = undoTypes.mesh
        ' The copy depends on CurrentMeshName, not ObjName. When that name is missing from MeshCol
        ' or lacks "Mesh", an entry of type mesh with no grids is still pushed.
        If MeshCol.Contains(CurrentMeshName) And CurrentMeshName.Contains("Mesh") Then

            ' inpB gets one spare row and column beyond the NX by NY range copied below, while
            ' outpB matches the output grid exactly. New arrays are allocated, so the entry does
            ' not share the InP and OutP arrays themselves.
            ReDim ui.inpB(NX + 1, NY + 1)
            ReDim ui.outpB(ResolutionX, ResolutionY)

            For i As Integer = 0 To NX
                For j As Integer = 0 To NY
                    ui.inpB(i, j) = InP(i, j)
                Next
            Next

            For i As Integer = 0 To ResolutionX
                For j As Integer = 0 To ResolutionY
                    ui.outpB(i, j) = OutP(i, j)
                Next
            Next
        End If

        ' The same cap as the other store methods, applied after the grids are copied.
        If UndoRedoBuffer.Count = UndoLevels Then
            UndoRedoBuffer.Remove(1)
            UndoRedoBufferIndex = UndoLevels
        End If

        UndoRedoBuffer.Add(ui)

    End Sub

End Class
