' Handles mouse input on the 3D viewport VP3d: picking and cloning meshes, selecting vertices
' (with optional soft selection), placing calibration markers, and painting, erasing or
' flood-filling a mask through texture coordinates. Mouse-down hit-tests the viewport and,
' depending on emode and dmode, changes the selection or turns the hit point into a texture
' coordinate that is scaled by WarpWidth and WarpHeight for MaskCanvas. Mouse-move repeats that
' mapping to add brush dabs while a button is held, and the mouse wheel resizes the brush.
' Mouse-up restores the mask tool after a temporary erase and starts MouseTimeOut, whose tick
' copies the mask to the background. When isConnected is set, each mask action is also passed on
' through the Update*Paint and UpdateBrush* calls.
Option Strict Off
Option Explicit On
Imports System.Windows.Ink
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports System.Windows.Media.Media3D
Imports System.Windows
Imports System.Windows.Media
Imports System.Runtime.InteropServices.Marshal
Imports Emgu.CV
Imports Emgu.CV.Structure
Imports Emgu.Util
Imports MathLibX
Imports Elvozo
Imports Sellaza.Tools
Imports Sellaza.Interop.Wbocx
Imports System.Windows.Input
Imports System.Management

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Texture-space coordinate saved on a mask mouse-down. It holds the Y coordinate of the click
    ''' and keeps strokes on that row while only Xpressed is set.
    ''' </summary>
    Dim m_XLockPos As Double
    ''' <summary>
    ''' Texture-space coordinate saved on a mask mouse-down. It holds the X coordinate of the click
    ''' and keeps strokes on that column while only Ypressed is set.
    ''' </summary>
    Dim m_YLockPos As Double
    ''' <summary>
    ''' Edit mode in effect before a mouse-down. Mouse-up reads it to return from the temporary
    ''' maskdelete mode to mask.
    ''' </summary>
    Dim LastEmode As editmode
    ''' <summary>
    ''' Mouse-down runs one of two paths. Ctrl with only the right button picks a mesh in obj mode
    ''' and clones it. Any other press can add a marker, select a mesh or vertices, and paint, erase
    ''' or fill the mask at the clicked texel.
    ''' </summary>
    Private Sub VP3d_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VP3d.MouseDown
        If (Keyboard.Modifiers And ModifierKeys.Control) <> 0 Then
            ctrlIsPressed = True
        Else
            ctrlIsPressed = False
        End If
        SomeThingHit = True
        ' Stopping the timer here means the mask-to-background copy in MouseTimeOut_Tick only
        ' happens once the mouse has stayed up for a full timer interval after the last click.
        MouseTimeOut.Stop()
        Dim meshHitResult As RayMeshGeometry3DHitTestResult = Nothing
        Dim viewport3D As System.Windows.Controls.Viewport3D = sender
        Dim mousePosition As System.Windows.Point = e.GetPosition(viewport3D)

        If e.ChangedButton = MouseButton.Left Then
            ' Hit testing here runs only when the left button raised the event. For any other
            ' button LastmeshHitResult keeps its previous value, and the Ctrl right-click branch
            ' below runs its own hit test.
            meshHitResult = VisualTreeHelper.HitTest(viewport3D, mousePosition)
            LastmeshHitResult = meshHitResult
        End If

        ' While calibrating, mouse-down does nothing beyond the hit test. VP3d_MouseUp collects
        ' the calibration clicks.
        If emode = editmode.Calibrate3DMarker Then
            Return
        End If

        ' Ctrl plus the right button alone selects the mesh under the cursor and duplicates it.
        If e.RightButton = MouseButtonState.Pressed And e.LeftButton = MouseButtonState.Released And ctrlIsPressed = True Then
            Dim foundItem As Boolean = False
            meshHitResult = VisualTreeHelper.HitTest(viewport3D, mousePosition)
            ' The loop stops at the first mesh whose model or 3ds model is the visual that was
            ' hit. A null hit result ends it at once.
            For Each item As MeshItem In MeshCol
                If meshHitResult Is Nothing Then
                    Exit For
                End If
                If (meshHitResult.VisualHit Is item.Model Or meshHitResult.VisualHit Is item.Out3dsModel3d) And dmode = drawmode.obj Then
                    toolbox.tscmbMeshlist.Text = item.Name
                    ' Setting Text makes the combo box select the matching entry. The name is then
                    ' read back from SelectedItem, and MeshCol.Contains confirms the collection
                    ' has that key before switching.
                    Dim curmeshname As String = toolbox.tscmbMeshlist.SelectedItem.ToString
                    If MeshCol.Contains(curmeshname) = True Then
                        ' UpdateMeshListItem runs with the old CurrentMeshName before the name is
                        ' reassigned, so the state of the mesh being left is stored first.
                        UpdateMeshListItem(CurrentMeshName)
                        UpdateCurrentWarpItem(curmeshname)
                        CurrentMeshName = curmeshname
                        SwitchToSelectedObj(curmeshname)
                    End If
                    foundItem = True
                    Exit For
                End If
            Next

            ' Something was hit, but it is not a listed mesh. In obj mode the current mesh is
            ' re-selected so that it is the one cloned below.
            If meshHitResult Is Nothing = False AndAlso foundItem = False And meshHitResult.VisualHit Is Nothing = False Then
                If dmode = drawmode.obj Then
                    UpdateMeshListItem(CurrentMeshName)
                    UpdateCurrentWarpItem(CurrentMeshName)
                    CurrentMeshName = CurrentMeshName
                    SwitchToSelectedObj(CurrentMeshName)
                    foundItem = True
                End If
            End If

            ' The kind of clone depends on the name. A name containing "Mesh" goes to
            ' CloneCurrentMesh, and a name containing "3d" goes to CloneCurrent3ds, after which
            ' the handler returns.
            If foundItem = True Then
                If CurrentMeshName.Contains("Mesh") Then
                    CloneCurrentMesh(CurrentMeshName)
                End If
                If CurrentMeshName.Contains("3d") Then
                    CloneCurrent3ds(CurrentMeshName)
                    Return
                End If
            End If
        Else
            If e.LeftButton = MouseButtonState.Pressed And meshHitResult Is Nothing = False Then
                ' In add3DMarker mode the 3D hit point and the 2D mouse position become a new
                ' marker, and nothing else is processed.
                If emode = editmode.add3DMarker Then
                    AddMarker(meshHitResult.PointHit, mousePosition.X, mousePosition.Y)
                    Update3DMarker()
                    Return
                End If

                ' Only the first mesh whose model was hit is handled. Both branches at the end of
                ' the loop body exit it.
                For Each item As MeshItem In MeshCol
                    If (meshHitResult.VisualHit Is item.Model Or meshHitResult.VisualHit Is item.Out3dsModel3d) Then
                        If dmode = drawmode.obj Then
                            Dim lastmeshname As String = toolbox.tscmbMeshlist.Text
                            toolbox.tscmbMeshlist.Text = item.Name
                            Dim curmeshname As String = toolbox.tscmbMeshlist.SelectedItem.ToString
                            If MeshCol.Contains(curmeshname) = True Then
                                UpdateMeshListItem(CurrentMeshName)
                                UpdateCurrentWarpItem(curmeshname)
                                CurrentMeshName = curmeshname
                                SwitchToSelectedObj(curmeshname)
                                ' The previous combo text is recorded with the new name so the
                                ' selection change can be undone.
                                UndoStoreObjSelection(lastmeshname, curmeshname, False)
                            End If
                        End If

                        ' In drag3d mode, clicking a 3ds mesh picks the triangle corner nearest
                        ' the hit point as the centre vertex of the selection.
                        If dmode = drawmode.drag3d Then
                            If item.Name.Contains("3d") = True Then
                                GetAllVertsInSelectionRegion(sender)

                                ' Without Ctrl the existing 3ds vertex selection is replaced. With
                                ' Ctrl the new vertices are added to it.
                                If ctrlIsPressed = False Then
                                    CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Clear()
                                End If

                                Try
                                    Dim minDistance As Double
                                    ' The three distances run from the exact hit point to each
                                    ' corner of the hit triangle. The corner with the strictly
                                    ' smallest distance becomes cvx.
                                    minDistance = Distance3D(meshHitResult.PointHit.X, meshHitResult.PointHit.Y, meshHitResult.PointHit.Z, _
                                     CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex1).X, _
                                      CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex1).Y, _
                                       CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex1).Z)
                                    Dim minDistance2 As Double
                                    minDistance2 = Distance3D(meshHitResult.PointHit.X, meshHitResult.PointHit.Y, meshHitResult.PointHit.Z, _
                                     CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex2).X, _
                                      CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex2).Y, _
                                       CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex2).Z)
                                    Dim minDistance3 As Double
                                    minDistance3 = Distance3D(meshHitResult.PointHit.X, meshHitResult.PointHit.Y, meshHitResult.PointHit.Z, _
                                     CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex3).X, _
                                      CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex3).Y, _
                                       CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(meshHitResult.VertexIndex3).Z)

                                    Dim cvx As Integer

                                    If minDistance < minDistance2 And minDistance < minDistance3 Then
                                        cvx = meshHitResult.VertexIndex1
                                    End If

                                    If minDistance2 < minDistance And minDistance2 < minDistance3 Then
                                        cvx = meshHitResult.VertexIndex2
                                    End If

                                    If minDistance3 < minDistance And minDistance3 < minDistance2 Then
                                        cvx = meshHitResult.VertexIndex3
                                    End If

                                    ' With soft selection, the centre vertex is stored as
                                    ' selected, keyed by its index string. Every vertex within
                                    ' SoftSelectionRange of it is stored as soft-selected with its
                                    ' distance.
                                    If UseSoftSelection = True Then
                                        Dim centerPoint As XYZVector
                                        centerPoint = New XYZVector
                                        centerPoint.Vertex3dsID = cvx
                                        centerPoint.selected = True
                                        ' The index string is the collection key, so a vertex
                                        ' already in the selection is not added again. The centre
                                        ' vertex, at distance 0, is therefore skipped by the loop
                                        ' below.
                                        If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(cvx.ToString) = False Then
                                            CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(centerPoint, cvx.ToString)
                                        End If
                                        Dim distance As Double
                                        distance = 0.0
                                        Dim origx As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(cvx).X
                                        Dim origy As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(cvx).Y
                                        Dim origz As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(cvx).Z

                                        For p As Integer = 0 To CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                                            Dim x As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(p).X
                                            Dim y As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(p).Y
                                            Dim z As Double = CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(p).Z
                                            distance = Distance3D(origx, origy, origz, x, y, z)
                                            ' Example: with SoftSelectionRange 5, a vertex 3 units
                                            ' from the centre is added with softSelectedDistance
                                            ' 3, and one 6 units away is left out.
                                            If distance <= SoftSelectionRange Then
                                                Dim centerPoint2 As XYZVector
                                                centerPoint2 = New XYZVector
                                                centerPoint2.Vertex3dsID = p
                                                centerPoint2.softSelected = True
                                                centerPoint2.softSelectedDistance = distance
                                                If CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(p.ToString) = False Then
                                                    CType(MeshCol.Item(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(centerPoint2, p.ToString)
                                                End If
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        End If

                        ' If the hit mesh is not the current mesh, 3ds selection is cleared. In
                        ' obj mode the name was just made current, so this applies only in other
                        ' draw modes.
                        If item.Name = CurrentMeshName Then
                            Exit For
                        Else
                            deselect3Ds()
                            Exit For
                        End If

                    End If
                Next
            End If


            If e.LeftButton = MouseButtonState.Pressed And meshHitResult Is Nothing = False Then
                ' Only hits on triangleMesh are mapped into mask space. A hit on any other
                ' geometry clears the ffd or drag3d selection in the Else branch.
                If meshHitResult.MeshHit Is triangleMesh Then
                    ' Without Ctrl the grid selection of the active draw mode is cleared before
                    ' the new closest point is chosen.
                    If ctrlIsPressed = False Then
                        If dmode = drawmode.ffd Then
                            deselectInP()
                        End If

                        If dmode = drawmode.drag3d Then
                            deselectOutP()
                        End If
                    End If

                    ' Get Current Vertex Point
                    If dmode = drawmode.ffd Or dmode = drawmode.mesh Then
                        ' Get All Vert Points if in Selection Region
                        GetAllVertsInSelectionRegion(sender)
                        ' Choose Closest Vert Point
                        FindAndSelectClosestPointInMesh(meshHitResult)
                    End If

                    ' The texel under the cursor is found by weighting the hit triangle's texture
                    ' coordinates with the hit's barycentric weights. Example: weights 0.5, 0.25,
                    ' 0.25 on UVs (0,0), (1,0), (0,1) give (0.25, 0.25), and with WarpWidth 1024
                    ' and WarpHeight 768 that becomes mask pixel (256, 192).
                    Dim vertex1TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex1)
                    Dim vertex2TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex2)
                    Dim vertex3TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex3)

                    Dim barycentericDrawPoint As New Point( _
                    meshHitResult.VertexWeight1 * vertex1TextureCoordinate.X + meshHitResult.VertexWeight2 * vertex2TextureCoordinate.X + meshHitResult.VertexWeight3 * vertex3TextureCoordinate.X, _
                    meshHitResult.VertexWeight1 * vertex1TextureCoordinate.Y + meshHitResult.VertexWeight2 * vertex2TextureCoordinate.Y + meshHitResult.VertexWeight3 * vertex3TextureCoordinate.Y)

                    ' A press with the right button already held in mask mode switches to
                    ' maskdelete for this stroke. LastEmode keeps mask, so mouse-up can switch
                    ' back.
                    If e.RightButton = MouseButtonState.Pressed And (emode = editmode.mask) And isMaskMode = True Then
                        LastEmode = emode
                        CurrentCursor = curMaskDelete
                        Me.Cursor = CurrentCursor
                        emode = editmode.maskdelete
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurMaskDelete
                        VP3dOverlay.Cursor = WPFCurMaskDelete
                        toolbox.MoveToolStripButton1.Checked = False
                        toolbox.RotateToolStripButton2.Checked = False
                        toolbox.ScaleToolStripButton3.Checked = False
                        toolbox.ZoomToolStripButton4.Checked = False
                        toolbox.PaintToolStripButton5.Checked = False
                        toolbox.FloodFillToolStripButton6.Checked = False
                        toolbox.RubberToolStripButton7.Checked = True
                        toolbox.PanToolStripButton8.Checked = False
                        MaskCanvas.UpdateBrushmode()

                        If isConnected Then
                            UpdateBrushMode("Delete")
                        End If

                        MaskCanvas.ShowCursor(New Point(barycentericDrawPoint.X * WarpWidth, barycentericDrawPoint.Y * WarpHeight))
                        UpdateMask(New System.Drawing.Point(barycentericDrawPoint.X * WarpWidth, barycentericDrawPoint.Y * WarpHeight))

                        If isConnected Then
                            UpdateMaskPaint(barycentericDrawPoint.X, barycentericDrawPoint.Y)
                        End If
                    Else
                        ' LastEmode is recorded on every mask hit, so mouse-up compares against
                        ' the mode in use when the press began.
                        LastEmode = emode
                    End If

                    ' A plain mask click reasserts the paint tool, lays the first dab, and records
                    ' the lock positions used by Xpressed and Ypressed in VP3d_MouseMove. After a
                    ' switch to maskdelete this block is skipped.
                    If emode = editmode.mask Then
                        CurrentCursor = curMask
                        Me.Cursor = CurrentCursor
                        emode = editmode.mask
                        host.Cursor = CurrentCursor
                        VP3d.Cursor = WPFCurMask
                        VP3dOverlay.Cursor = WPFCurMask
                        toolbox.MoveToolStripButton1.Checked = False
                        toolbox.RotateToolStripButton2.Checked = False
                        toolbox.ScaleToolStripButton3.Checked = False
                        toolbox.ZoomToolStripButton4.Checked = False
                        toolbox.PaintToolStripButton5.Checked = True
                        toolbox.FloodFillToolStripButton6.Checked = False
                        toolbox.RubberToolStripButton7.Checked = False
                        toolbox.PanToolStripButton8.Checked = False
                        MaskCanvas.UpdateBrushmode()

                        If isConnected Then
                            UpdateBrushMode("Mask")
                        End If

                        MaskCanvas.ShowCursor(New Point(barycentericDrawPoint.X * WarpWidth, barycentericDrawPoint.Y * WarpHeight))
                        UpdateMask(New System.Drawing.Point(barycentericDrawPoint.X * WarpWidth, barycentericDrawPoint.Y * WarpHeight))
                        m_XLockPos = barycentericDrawPoint.Y
                        m_YLockPos = barycentericDrawPoint.X

                        If isConnected Then
                            UpdateMaskPaint(barycentericDrawPoint.X, barycentericDrawPoint.Y)
                        End If
                    End If

                    ' In maskfill mode the click flood-fills the mask from the clicked texel.
                    ' Coordinates go to MaskCanvas in pixels and to the connected side in texture
                    ' units.
                    If emode = editmode.maskfill Then
                        MaskCanvas.FillBlack(New Point(barycentericDrawPoint.X * WarpWidth, barycentericDrawPoint.Y * WarpHeight))

                        If isConnected Then
                            UpdateFillPaint(barycentericDrawPoint.X, barycentericDrawPoint.Y)
                        End If
                    End If

                Else
                    If dmode = drawmode.ffd Then
                        deselectInP()
                    End If

                    If dmode = drawmode.drag3d Then
                        deselectOutP()
                    End If
                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks the InP (ffd) or OutP (drag3d) grid point nearest the hit as selected, then updates
    ''' soft selection around it. It does nothing unless UseSoftSelection is set, and it clears no
    ''' earlier selection; the caller does that.
    ''' </summary>
    Private Sub FindAndSelectClosestPointInMesh(ByVal meshHitResult As RayMeshGeometry3DHitTestResult)
        If UseSoftSelection = True Then
            LastHitResultPoint = meshHitResult.PointHit
            Dim IPTestDistance As Double
            ' Starting distance for the nearest-point search. Any grid point closer than this
            ' replaces the current best.
            IPTestDistance = 1000000

            Dim testDistance As Double = 0
            Dim toReturnX As Integer = -1
            Dim toReturnY As Integer = -1

            'find point closest to the hit point
            If dmode = drawmode.ffd Then
                ' The InP grid is searched from 0 to NX and 0 to NY inclusive. Only a strictly
                ' smaller distance replaces the best, so on a tie the first point in scan order
                ' wins.
                For x As Integer = 0 To NX
                    For y As Integer = 0 To NY
                        testDistance = Distance3D(meshHitResult.PointHit.X, meshHitResult.PointHit.Y, meshHitResult.PointHit.Z, _
                         InP(x, y).D3Dx, InP(x, y).D3Dy, InP(x, y).D3Dz)

                        If (testDistance < IPTestDistance) Then
                            IPTestDistance = testDistance
                            toReturnX = x
                            toReturnY = y
                        End If

                    Next
                Next

                InP(toReturnX, toReturnY).selected = True

                If UseSoftSelection = True Then
                    For x As Integer = 0 To NX
                        For y As Integer = 0 To NY
                            testDistance = Distance3D( _
                              InP(toReturnX, toReturnY).D3Dx, InP(toReturnX, toReturnY).D3Dy, InP(toReturnX, toReturnY).D3Dz, _
                               InP(x, y).D3Dx, InP(x, y).D3Dy, InP(x, y).D3Dz)
                            ' Every grid point is either marked soft-selected with its distance to
                            ' the chosen point or has the flag cleared, so older soft selection
                            ' does not linger.
                            If testDistance <= SoftSelectionRange Then
                                InP(x, y).softSelected = True
                                InP(x, y).softSelectedDistance = testDistance
                            Else
                                InP(x, y).softSelected = False
                            End If

                        Next
                    Next
                End If
            End If
            If dmode = drawmode.drag3d Then
                ' Same search over the OutP grid, bounded by ResolutionX and ResolutionY
                ' inclusive.
                For x As Integer = 0 To ResolutionX
                    For y As Integer = 0 To ResolutionY
                        testDistance = Distance3D(meshHitResult.PointHit.X, meshHitResult.PointHit.Y, meshHitResult.PointHit.Z, _
                        OutP(x, y).D3Dx, OutP(x, y).D3Dy, OutP(x, y).D3Dz)

                        If (testDistance < IPTestDistance) Then
                            IPTestDistance = testDistance
                            toReturnX = x
                            toReturnY = y
                        End If

                    Next
                Next

                OutP(toReturnX, toReturnY).selected = True

                If UseSoftSelection = True Then
                    For x As Integer = 0 To ResolutionX
                        For y As Integer = 0 To ResolutionY
                            testDistance = Distance3D( _
                              OutP(toReturnX, toReturnY).D3Dx, OutP(toReturnX, toReturnY).D3Dy, OutP(toReturnX, toReturnY).D3Dz, _
                               OutP(x, y).D3Dx, OutP(x, y).D3Dy, OutP(x, y).D3Dz)
                            If testDistance <= SoftSelectionRange Then
                                OutP(x, y).softSelected = True
                                OutP(x, y).softSelectedDistance = testDistance
                            Else
                                OutP(x, y).softSelected = False
                            End If

                        Next
                    Next
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' When the cursor enters in a mask mode, the brush cursor is shown again and the connected
    ''' side is told to show its paint cursor.
    ''' </summary>
    Private Sub VP3d_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles VP3d.MouseEnter
        If (emode = editmode.mask Or emode = editmode.maskdelete) AndAlso isMaskMode = True Then
            MaskCanvas.ShowCursor()

            If isConnected Then
                UpdateShowPaint(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Leaving the viewport always hides the brush cursor, whatever the mode.
    ''' </summary>
    Private Sub VP3d_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles VP3d.MouseLeave
        MaskCanvas.HideCursor()

        If isConnected Then
            UpdateShowPaint(False)
        End If
    End Sub
    ''' <summary>
    ''' Viewport position where the last dab was laid. It spaces the dabs during a drag.
    ''' </summary>
    Dim lastmousepoint As Point
    ''' <summary>
    ''' Texture coordinate of the last hit on triangleMesh. VP3d_MouseWheel redraws the cursor there
    ''' after a resize.
    ''' </summary>
    Dim lasttexCoordHit As Point
    ''' <summary>
    ''' On every move the pointer is hit-tested and mapped to a texel, as in mouse-down. The brush
    ''' cursor follows it, and while a button is held a new dab is added once the pointer has moved
    ''' far enough.
    ''' </summary>
    Private Sub VP3d_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles VP3d.MouseMove
        Dim meshHitResult As RayMeshGeometry3DHitTestResult = Nothing
        Dim viewport3D As System.Windows.Controls.Viewport3D = sender
        Dim mousePosition As System.Windows.Point = e.GetPosition(viewport3D)
        meshHitResult = VisualTreeHelper.HitTest(viewport3D, mousePosition)

        If meshHitResult Is Nothing = False Then
            If meshHitResult.MeshHit Is triangleMesh Then
                Dim vertex1TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex1)
                Dim vertex2TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex2)
                Dim vertex3TextureCoordinate As Point = triangleMesh.TextureCoordinates(meshHitResult.VertexIndex3)

                Dim barycentericPaintPoint As New Point( _
                meshHitResult.VertexWeight1 * vertex1TextureCoordinate.X + meshHitResult.VertexWeight2 * vertex2TextureCoordinate.X + meshHitResult.VertexWeight3 * vertex3TextureCoordinate.X, _
                meshHitResult.VertexWeight1 * vertex1TextureCoordinate.Y + meshHitResult.VertexWeight2 * vertex2TextureCoordinate.Y + meshHitResult.VertexWeight3 * vertex3TextureCoordinate.Y)

                If (emode = editmode.mask Or emode = editmode.maskdelete) AndAlso isMaskMode = True Then
                    MaskCanvas.ShowCursor(New Point(barycentericPaintPoint.X * WarpWidth, barycentericPaintPoint.Y * WarpHeight))

                    If isConnected Then
                        UpdateMovePaint(barycentericPaintPoint.X, barycentericPaintPoint.Y)
                    End If
                End If

                ' Dabs are only added while mouseIsPressed is set and a button is down in mask or
                ' maskdelete mode.
                If mouseIsPressed AndAlso (e.LeftButton = MouseButtonState.Pressed Or e.RightButton = MouseButtonState.Pressed) AndAlso (emode = editmode.mask Or emode = editmode.maskdelete) Then
                    Dim dist As Double
                    dist = Math.Sqrt(Math.Pow(mousePosition.X - lastmousepoint.X, 2) + Math.Pow(mousePosition.Y - lastmousepoint.Y, 2))
                    ' Spacing threshold: the viewport distance since the last dab must exceed 1/32
                    ' of the mask brush width. Example: a width of 64 needs a move of more than 2
                    ' pixels.
                    If dist > MaskCanvas.GetMaskSize.Width / 32 Then

                        ' Exactly one of the four Xpressed/Ypressed combinations runs. Both keys
                        ' or neither paint freely. X alone fixes the vertical coordinate to
                        ' m_XLockPos, and Y alone fixes the horizontal coordinate to m_YLockPos.
                        If Xpressed And Ypressed Then
                            UpdateMask(New System.Drawing.Point(barycentericPaintPoint.X * WarpWidth, barycentericPaintPoint.Y * WarpHeight))

                            If isConnected Then
                                UpdateMaskPaint(barycentericPaintPoint.X, barycentericPaintPoint.Y)
                            End If
                        End If

                        If Xpressed = False And Ypressed = False Then
                            UpdateMask(New System.Drawing.Point(barycentericPaintPoint.X * WarpWidth, barycentericPaintPoint.Y * WarpHeight))

                            If isConnected Then
                                UpdateMaskPaint(barycentericPaintPoint.X, barycentericPaintPoint.Y)
                            End If
                        End If

                        If Xpressed And Ypressed = False Then
                            UpdateMask(New System.Drawing.Point(barycentericPaintPoint.X * WarpWidth, m_XLockPos * WarpHeight))

                            If isConnected Then
                                UpdateMaskPaint(barycentericPaintPoint.X, m_XLockPos)
                            End If
                        End If

                        If Ypressed And Xpressed = False Then
                            UpdateMask(New System.Drawing.Point(m_YLockPos * WarpWidth, barycentericPaintPoint.Y * WarpHeight))

                            If isConnected Then
                                UpdateMaskPaint(m_YLockPos, barycentericPaintPoint.Y)
                            End If
                        End If

                        ' lastmousepoint only advances when a dab is drawn, so small moves add up
                        ' until they pass the threshold.
                        lastmousepoint = mousePosition

                    End If
                End If

                lasttexCoordHit = barycentericPaintPoint
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one dab at mask pixel pt in mask or maskdelete mode. In stretched mode the X coordinate
    ''' is first multiplied by the number of stretched sections.
    ''' </summary>
    Public Sub UpdateMask(ByVal pt As System.Drawing.Point)
        Dim mult As Integer = 1
        ' Left and Right give 2, T1 to T3 give 3, Q1 to Q4 give 4, and anything else gives 1.
        ' Example: with StrechedMode set, Q2 and (100, 50) give (400, 50).
        Select Case StrechedOrientation
            Case "Left"
                mult = 2
            Case "Right"
                mult = 2
            Case "T1"
                mult = 3
            Case "T2"
                mult = 3
            Case "T3"
                mult = 3
            Case "Q1"
                mult = 4
            Case "Q2"
                mult = 4
            Case "Q3"
                mult = 4
            Case "Q4"
                mult = 4
            Case Else
                mult = 1
        End Select

        If StrechedMode = True Then
            pt = New System.Drawing.Point(pt.X * mult, pt.Y)
        End If

        If emode = editmode.mask Then
            MaskCanvas.ICMask.EditingMode = System.Windows.Controls.InkCanvasEditingMode.Ink
            ' Nothing for a System.Drawing.Point is (0,0), so no dab is added at exactly that
            ' pixel.
            If pt <> Nothing Then
                Dim sc As New StylusPointCollection
                ' The two modes differ only in the pressure factor passed with the point: 1 for
                ' mask and 0.5 for maskdelete. AddCustomStroke receives it.
                Dim dab As New StylusPoint(pt.X, pt.Y, 1)
                sc.Add(dab)
                MaskCanvas.ICMask.AddCustomStroke(sc)
                ' Each dab flags the document as changed and marks it for saving on exit.
                changesmade = True
                exitwithsave = True
            End If
        End If
        If emode = editmode.maskdelete Then
            MaskCanvas.ICMask.EditingMode = System.Windows.Controls.InkCanvasEditingMode.Ink
            If pt <> Nothing Then
                Dim sc As New StylusPointCollection
                Dim dab As New StylusPoint(pt.X, pt.Y, 0.5)
                sc.Add(dab)
                MaskCanvas.ICMask.AddCustomStroke(sc)
                changesmade = True
                exitwithsave = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mouse-up either records a calibration click or, after a mask stroke, starts the
    ''' background-copy timer and returns from temporary maskdelete to mask.
    ''' </summary>
    Private Sub VP3d_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VP3d.MouseUp
        If emode = editmode.Calibrate3DMarker Then
            ' Calibration clicks are collected only when isDebug is set. Otherwise mouse-up does
            ' nothing in this mode.
            If isDebug = True Then
                Dim viewport3D As System.Windows.Controls.Viewport3D = sender
                Dim mousePosition As System.Windows.Point = e.GetPosition(viewport3D)
                ' Each click stores its viewport position and advances CalibrationID. Once
                ' CalibrationID exceeds MarkerCol.Count, recalibration runs, the previous mode
                ' returns, and the prompt is hidden.
                ScreenPointCol.Add(mousePosition)
                UpdateMarkerOverlayImage()
                CalibrationID += 1
                wpfMarkerLabel.Content = "Click on Marker " & CalibrationID

                wpfMarkerLabel.Visibility = Visibility.Visible

                If CalibrationID > MarkerCol.Count Then
                    ExecuteRecalibration(True, False)
                    SwitchToLastMode()
                    wpfMarkerLabel.Visibility = Visibility.Hidden
                End If

                changesmade = True
                Return

            End If
        Else
            If (emode = editmode.maskdelete Or emode = editmode.mask) AndAlso isMaskMode = True Then
                ' The timer starts after each stroke and is stopped by the next mouse-down, so the
                ' background copy follows only a pause.
                MouseTimeOut.Start()

                ' LastEmode is mask when this stroke was a temporary erase started from mask, so
                ' the paint tool and its cursors are restored.
                If LastEmode = editmode.mask Then
                    CurrentCursor = curMask
                    Me.Cursor = CurrentCursor
                    emode = editmode.mask
                    host.Cursor = CurrentCursor
                    VP3d.Cursor = WPFCurMask
                    VP3dOverlay.Cursor = WPFCurMask
                    toolbox.MoveToolStripButton1.Checked = False
                    toolbox.RotateToolStripButton2.Checked = False
                    toolbox.ScaleToolStripButton3.Checked = False
                    toolbox.ZoomToolStripButton4.Checked = False
                    toolbox.PaintToolStripButton5.Checked = True
                    toolbox.FloodFillToolStripButton6.Checked = False
                    toolbox.RubberToolStripButton7.Checked = False
                    toolbox.PanToolStripButton8.Checked = False
                    MaskCanvas.UpdateBrushmode()

                    If isConnected Then
                        UpdateBrushMode("Mask")
                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' The timer is stopped first, so each mouse-up causes at most one copy of the mask to the
    ''' background, and only when MaskEnableUndoStack is set.
    ''' </summary>
    Private Sub MouseTimeOut_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MouseTimeOut.Tick
        MouseTimeOut.Stop()

        If MaskEnableUndoStack = True Then
            MaskCanvas.CopyMaskToBG()
        End If
    End Sub
    ''' <summary>
    ''' In mask modes the wheel changes the brush width by a tenth of the wheel delta. Example: a
    ''' delta of 120 adds 12 and -120 subtracts 12.
    ''' </summary>
    Private Sub VP3d_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles VP3d.MouseWheel
        If (emode = editmode.maskdelete Or emode = editmode.mask) AndAlso isMaskMode = True Then
            Dim mouseChangeDelta As Double
            mouseChangeDelta = (e.Delta / 10.0)

            If isConnected Then
                ' When connected, the new width is converted to the connected resolution. Example:
                ' width 20 plus 12 over WarpWidth 1024, times a connected width of 2048, gives 64.
                Dim newsize = ((MaskCanvas.MaskSize.Width + mouseChangeDelta) / WarpWidth) * ConnectedResolution.Width
                UpdateBrushSize(newsize)
                MaskCanvas.UpdateBrush(newsize)

                Try
                    ' A value outside the track bar's range throws. The exception is swallowed, so
                    ' the brush still resizes but the slider keeps its old value.
                    toolbox.TrackBar1.Value = newsize
                Catch ex As Exception

                End Try
            Else
                MaskCanvas.UpdateBrush(MaskCanvas.MaskSize.Width + mouseChangeDelta)
                Try
                    toolbox.TrackBar1.Value = MaskCanvas.MaskSize.Width + mouseChangeDelta
                Catch ex As Exception

                End Try
            End If

            ' The cursor is redrawn at the last texel seen by VP3d_MouseMove so it shows the new
            ' size without waiting for a move.
            MaskCanvas.ShowCursor(New Point(lasttexCoordHit.X * WarpWidth, lasttexCoordHit.Y * WarpHeight))

            If isConnected Then
                UpdateMovePaint(lasttexCoordHit.X, lasttexCoordHit.Y)
            End If
        End If
    End Sub
End Class
