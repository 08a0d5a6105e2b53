' Handles mouse release on the WPF grid, switches the view between texture, grid and mask display,
' and selects vertices or control points by projecting them to screen space and testing them
' against a selection rectangle. GetAllVertsInSelectionRegion fills hitResultsList with 2D
' projections whose list index equals the vertex index in the source geometry.
' FilterHitlistToSelectedRegionList and the mouse-up handler both depend on that equality to map a
' screen hit back to a vertex. The CheckIf3dVertex functions share the private _a, _b, _c,
' _faceNormal and _camVector fields as scratch space, so each call overwrites the values the
' previous call left there.
Imports System.Management
Imports Sellaza.Tools
Imports Elvozo
Imports Elvozo.Common
Imports Elvozo.Visuals
Imports Elvozo.Utilities
Imports Elvozo.Cameras
Imports WindowsFormsIntegration
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports System.Windows.Input
Imports Elvozo.Meshes
Imports Elvozo.Animations
Imports _3DTools

Partial Public Class TorlaBex
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cleared by ShowTexture and set by ShowGrid, alongside skipModel and IsTextureShown.
    ''' </summary>
    Public isWireframe As Boolean

    '----------------------------------------------------------
    Public ScreenID As Integer

    ' resolution of FFD input grid

    ' storage for input and output grid control Point locations (TorlaBex)
    Public DxPoints() As XYZVector

    ' mesh scaler

    Public BypassZoomTexture As Boolean

    ' wpf gui variables

    ' 3d geometry and transformation matrices for rendering of model + FFD points
    Private TriangleModel As GeometryModel3D
    ' Modes for the program
    Private offsetdirty As Boolean
    ''' <summary>
    ''' Cleared as soon as the mouse-up handler stores a zoom undo entry, so one zoom gesture yields
    ''' at most one undo entry; offsetdirty is handled the same way for drag.
    ''' </summary>
    Private zoomdirty As Boolean

    ''' <summary>
    ''' Set by MaskMode and cleared by TextureMode; while it is True, the mouse-up handler stores no
    ''' offset or zoom undo entries.
    ''' </summary>
    Public isMaskMode As Boolean
    ''' <summary>
    ''' True after ShowTexture and False after ShowGrid.
    ''' </summary>
    Public IsTextureShown As Boolean

    ' three vertexes of triangle
    Private _a, _b, _c As Point3D
    ' vertex indexin triangle
    Private _indexInTriangle As Integer
    ' index of first vertex of triangle
    Private _i As Integer
    ' Normal of face triangle
    Private _faceNormal As Vector3D
    ' Vector from triangle to camera
    Private _camVector As Vector3D
    ' angle between those two that determines if triangle is Or facing to the camera
    Private _anglebetweenVectors As Double

    Private Sub wpfgrid_PreviewMouseUp(sender As Object, e As MouseButtonEventArgs) Handles wpfgrid.PreviewMouseUp
        ' Cleared first so every branch below, including the early Exit Sub, leaves the press
        ' state reset.
        mouseIsPressed = False

        ' Ends a marker drag by restoring brush opacities from the toolbox value scaled from 0–255
        ' to 0–1 (a value of 128 gives about 0.502), then refreshes the toolbox mesh, vertex and
        ' cross displays.
        If emode = editmode.Calibrate3DMarkerDrag And e.LeftButton = MouseButtonState.Released Then
            Me.imgBrush.Opacity = (toolbox.numOpacity.Value) / 255
            For Each mi As MeshItem In MeshCol
                mi.WireFrameBrush.Opacity = (toolbox.numOpacity.Value) / 255
            Next
            VideoBrush.Opacity = (toolbox.numOpacity.Value) / 255
            maskBrush.Opacity = (toolbox.numOpacity.Value) / 255
            toolbox.UpdateMesh()
            toolbox.UpdateVertex()
            toolbox.UpdateVertexCross()
            changesmade = True
        End If

        ' In marker-click calibration each release records one screen point, unless isDebug is
        ' set, in which case clicks are ignored. CalibrationID counts up, and recalibration runs
        ' once it passes the number of markers. For example, with four markers and the counter at
        ' 1 before the first click, the fourth click raises it to 5 and recalibration runs.
        If emode = TorlaBex.editmode.Calibrate3DMarker Then
            If isDebug = False Then
                Dim mp As Point = e.GetPosition(sender)
                ScreenPointCol.Add(mp)
                UpdateMarkerOverlayImage()
                CalibrationID += 1
                wpfMarkerLabel.Content = "Click on Marker " & CalibrationID
                wpfMarkerLabel.Visibility = Visibility.Visible
                ' After recalibration, the previous mode is restored, the prompt is hidden, both
                ' viewports are made fully opaque and brush opacities return to the toolbox value;
                ' Exit Sub skips the selection logic.
                If CalibrationID > MarkerCol.Count Then
                    ExecuteRecalibration(True, False)
                    SwitchToLastMode()
                    wpfMarkerLabel.Visibility = Visibility.Hidden
                    VP3d.Opacity = 1.0
                    VP3dOverlay.Opacity = 1.0
                    imgBrush.Opacity = (toolbox.numOpacity.Value) / 255
                    VideoBrush.Opacity = (toolbox.numOpacity.Value) / 255
                    maskBrush.Opacity = (toolbox.numOpacity.Value) / 255
                    VP3d.Visibility = Windows.Visibility.Visible
                    Exit Sub
                End If
            End If
        Else
            ' if in position or rotational editing mode with Mesh in selection mode; show selection area overlay
            'mode select, check if selection envelope has been started; if not start it at mouse position        

            If CurrentMeshName.Contains("3d") Then
                UpdateSelectedWireFrame = False
                MuteWire3ds = False
                MuteWireVisual3ds = False
            End If


            ' If something but not one or more 3d vertices are hit then we deselect 3d vertices
            If SomeThingHit = False And e.ChangedButton = MouseButton.Left And dmode = TorlaBex.drawmode.mesh Then
                If CurrentMeshName.Contains("3d") Then
                    deselect3Ds()
                End If
            End If
            Dim clickPoint As Point = Mouse.GetPosition(wpfgrid)
            ' Rectangle selection happens only in selection mode and only while positioning,
            ' rotating, scaling or moving UVs.
            If smode = selectmode.selection Then
                If ((emode = editmode.position) Or (emode = editmode.rotation) Or (emode = editmode.scale) Or (emode = editmode.positionUV)) Then
                    If e.ChangedButton = MouseButton.Left Then
                        ' A plain click with no dragged area becomes a 20×20 box centred on the
                        ' pointer; a click at (100,50) spans (90,40) to (110,60), so a single
                        ' click can still pick a nearby point.
                        If selectionArea.Rectangle.Width = 0 And selectionArea.Rectangle.Height = 0 Then
                            ' only start new selection area onmoush click and no height or width is defined
                            ' this prevents reseting the selection aarea when selection is done by dragging from outside the object
                            selectionArea.Start(clickPoint.X - 10, clickPoint.Y - 10)
                            selectionArea.Stretch(clickPoint.X + 10, clickPoint.Y + 10)
                        End If
                    End If
                    ' if selection area is started 
                    ' mesh or control Points contained in it (in 2D) will be "selected"
                    ' next actions performed upon control Points will affect all control Points selected in this way (in 3D :)
                    ' if not ctrl button then deselect any mesh selections
                    ' selection area then removed ; selections remain

                    If (selectionArea.Started) Then
                        If dmode = TorlaBex.drawmode.mesh And (ctrlIsPressed = False) And (SomeThingHit = False) Then
                            deselectOutP()
                        End If
                        ' if not ctrl button then deselect any OutP selections
                        If dmode = TorlaBex.drawmode.ffd And (ctrlIsPressed = False) And (SomeThingHit = False) Then
                            deselectInP()
                        End If
                        selectionArea.Finish()
                    End If

                    ' In FFD mode each projected wire point inside the rectangle is matched to
                    ' grid cells by exact coordinates. The wire point is expected to sit 0.01
                    ' above the control point's Z, so only the cell whose position equals the wire
                    ' point plus that offset is selected. The grid loops run 0 To NX and 0 To NY
                    ' inclusive.
                    If dmode = TorlaBex.drawmode.ffd Then
                        If CurrentMeshName.Contains("Mesh") Then
                            For i = 0 To hitResultsList.Count - 1
                                ' check if 2D projected control Point is contained in selection area, if it is (probably) mark 3d point selected
                                If (CType(hitResultsList(i), Point).X > selectionArea.Rectangle.X) And (CType(hitResultsList(i), Point).X <= (selectionArea.Rectangle.X + selectionArea.Rectangle.Width)) Then
                                    If (CType(hitResultsList(i), Point).Y > selectionArea.Rectangle.Y) And (CType(hitResultsList(i), Point).Y <= (selectionArea.Rectangle.Y + selectionArea.Rectangle.Height)) Then
                                        For ix As Integer = 0 To NX
                                            For iy As Integer = 0 To NY
                                                ' check to be certain that control Point is on surface before marking selected (resolves normal 2D to 3D projection ambiguity problem)
                                                If i < FFDwire.Points.Count Then
                                                    ' An exact floating-point match is required, so any
                                                    ' difference between the wire point and the cell
                                                    ' coordinates leaves that cell unselected.
                                                    If (FFDwire.Points(i).X = InP(ix, iy).D3Dx) And (FFDwire.Points(i).Y = InP(ix, iy).D3Dy) And (FFDwire.Points(i).Z = InP(ix, iy).D3Dz + 0.01) Then
                                                        InP(ix, iy).selected = True
                                                        ' Setting meshdirty makes the block after the
                                                        ' selection store an undo snapshot of the mesh.
                                                        meshdirty = True
                                                    End If
                                                End If
                                            Next iy
                                        Next ix
                                    End If
                                End If
                            Next i
                        End If
                        changesmade = True
                        exitwithsave = True

                    End If

                    ' In mesh mode the projected points are first reduced to those inside the
                    ' rectangle. For 3ds meshes, when backface selection is off, only vertices
                    ' that belong to at least one camera-facing triangle are added.
                    If dmode = TorlaBex.drawmode.mesh Then
                        FilterHitlistToSelectedRegionList()

                        If CurrentMeshName.Contains("3d") Then
                            For i = 0 To SelectedRegionList.Count - 1
                                If BackfaceSelection = False Then
                                    Dim indexin3dsgeom = CType(SelectedRegionList(i), selectedVertex).id
                                    If CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera(CType(SelectedRegionList(i), selectedVertex).id) = True Then
                                        Dim v As New XYZVector
                                        v.Vertex3dsID = CType(SelectedRegionList(i), selectedVertex).id
                                        v.selected = True
                                        ' Out3dsSelectedVertices is keyed by the vertex id as a
                                        ' string, and adding an existing key to a VB Collection
                                        ' throws, so each add is guarded by Contains.
                                        If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(v.Vertex3dsID.ToString) = False Then
                                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(v, v.Vertex3dsID.ToString)
                                        End If
                                        ' Vertices in the region that share the exact position of
                                        ' the accepted vertex are selected with it, so coincident
                                        ' copies of one corner are selected together. These copies
                                        ' are only checked against the facing test through the
                                        ' vertex that matched them.
                                        For II1 = 0 To SelectedRegionList.Count - 1
                                            Dim ii = CType(SelectedRegionList(II1), selectedVertex).id
                                            If (CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ii).X = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(indexin3dsgeom).X) Then
                                                If (CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ii).Y = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(indexin3dsgeom).Y) Then
                                                    If (CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(ii).Z = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(indexin3dsgeom).Z) Then
                                                        Dim v2 As New XYZVector
                                                        v2.Vertex3dsID = ii
                                                        v2.selected = True
                                                        If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(v2.Vertex3dsID.ToString) = False Then
                                                            CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(v2, v2.Vertex3dsID.ToString)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Else
                                    ' backfaceselection is checked
                                    Dim v As New XYZVector
                                    v.Vertex3dsID = CType(SelectedRegionList(i), selectedVertex).id
                                    v.selected = True
                                    If CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Contains(v.Vertex3dsID.ToString) = False Then
                                        CType(MeshCol(CurrentMeshName), MeshItem).Out3dsSelectedVertices.Add(v, v.Vertex3dsID.ToString)
                                    End If
                                End If
                            Next
                            ' The wire brush is rebuilt so the new selection becomes visible.
                            CType(MeshCol(CurrentMeshName), MeshItem).UpdateWireBrush()
                        End If


                        ' For "Mesh" names, hitResultsList index i is looked up in DxPoints to get
                        ' the grid cell (IDx, IDy). The cell is marked in both the form's OutP and
                        ' the mesh item's OutP; indexes at or beyond the length of DxPoints are
                        ' skipped.
                        If CurrentMeshName.Contains("Mesh") Then
                            For i = 0 To hitResultsList.Count - 1
                                ' check if 2D projected outer Point is contained in selection area, if it is (probably) mark 3d point selected
                                If (CType(hitResultsList(i), Point).X > selectionArea.Rectangle.X) And (CType(hitResultsList(i), Point).X <= (selectionArea.Rectangle.X + selectionArea.Rectangle.Width)) Then
                                    If (CType(hitResultsList(i), Point).Y > selectionArea.Rectangle.Y) And (CType(hitResultsList(i), Point).Y <= (selectionArea.Rectangle.Y + selectionArea.Rectangle.Height)) Then
                                        If i < DxPoints.Length Then
                                            OutP(DxPoints(i).IDx, DxPoints(i).IDy).selected = True
                                            CType(MeshCol(CurrentMeshName), MeshItem).OutP(DxPoints(i).IDx, DxPoints(i).IDy).selected = True
                                        End If
                                    End If
                                End If
                            Next i
                            CType(MeshCol(CurrentMeshName), MeshItem).UpdateWireBrush()
                        End If

                        changesmade = True
                        exitwithsave = True

                    End If
                End If
            End If

            ' Stores one mesh undo entry for the FFD selection change above, then clears the flag
            ' so the next release does not repeat it.
            If meshdirty Then
                UndoStoreMesh(CurrentMeshName)
                meshdirty = False
            End If

            ' Offset and zoom undo entries are stored only after the left button is up and only
            ' outside mask mode, each guarded by its own dirty flag.
            If e.LeftButton = False Then
                If (isMaskMode = False) Then
                    If (emode = editmode.drag) And (offsetdirty = True) Then
                        UndoStoreOffset(CurrentMeshName, XOffset, YOffset)
                        offsetdirty = False
                    End If
                    If (emode = editmode.zoom) And (zoomdirty = True) Then
                        UndoStoreZoom(CurrentMeshName, Zfactor)
                        zoomdirty = False
                    End If
                End If
            End If

            ' Resets to selection mode and clears the hit flag, so the next click starts from a
            ' clean state.
            smode = selectmode.selection
            SomeThingHit = False
            changesmade = True
        End If
    End Sub

    ''' <summary>
    ''' Points the mask brush at the mask canvas with absolute viewport units and sets
    ''' BypassZoomTexture before UpdateMaskBrush runs.
    ''' </summary>
    Public Sub MaskMode()
        isMaskMode = True
        BypassZoomTexture = True
        maskBrush.ViewportUnits = System.Windows.Media.BrushMappingMode.Absolute
        maskBrush.Visual = MaskCanvas.canvasgrid
        UpdateMaskBrush()
        changesmade = True
    End Sub

    ''' <summary>
    ''' Clears the mask flag and rebuilds the image brush before it clears BypassZoomTexture, the
    ''' reverse of the order used in MaskMode.
    ''' </summary>
    Public Sub TextureMode()
        isMaskMode = False
        UpdateImageBrush()
        BypassZoomTexture = False
        changesmade = True
    End Sub

    ''' <summary>
    ''' Re-enables model drawing and shows the host. The IP and screen-ID labels, each drawn twice
    ''' with a shadow copy, appear only when their toolbox boxes are checked.
    ''' </summary>
    Public Sub ShowTexture()
        skipModel = False
        isWireframe = False
        host.Show()
        If toolbox.cbxIP.Checked Then
            wpfIPlabel.Content = LocalIpString
            wpfIPlabelShadow.Content = LocalIpString
            wpfIPlabel.Visibility = Windows.Visibility.Visible
            wpfIPlabelShadow.Visibility = Windows.Visibility.Visible
        Else
            wpfIPlabel.Visibility = Windows.Visibility.Hidden
            wpfIPlabelShadow.Visibility = Windows.Visibility.Hidden
        End If
        If toolbox.cbxScreenID.Checked Then
            wpfScreenIDlabel.Content = ScreenID
            wpfScreenIDlabel.Visibility = Windows.Visibility.Visible
            wpfScreenIDlabelShadow.Content = ScreenID
            wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Visible
        Else
            wpfScreenIDlabel.Visibility = Windows.Visibility.Hidden
            wpfScreenIDlabelShadow.Visibility = Windows.Visibility.Hidden

        End If
        ' Setting TransparencyKey to Nothing gives the Color structure's default, so no form
        ' colour is keyed out while the texture is shown.
        TransparencyKey = Nothing
        IsTextureShown = True
        ' The display mode is pushed to the connected side only when isConnected is true;
        ' otherwise only local flags change.
        If isConnected Then UpdateTextureMode()
    End Sub

    ''' <summary>
    ''' Skips model drawing and flags wireframe display; unlike ShowTexture, it leaves the labels
    ''' and host as they are.
    ''' </summary>
    Public Sub ShowGrid()
        skipModel = True
        isWireframe = True
        IsTextureShown = False

        If isConnected Then
            UpdateWireframeMode()
        End If
    End Sub

    ''' <summary>
    ''' Flips each mesh between meshonly and texture; a mesh in any mode other than meshonly becomes
    ''' meshonly.
    ''' </summary>
    Public Sub ToggleWireTexture()
        For Each Mesh As MeshItem In MeshCol
            If Mesh.DrawMode = MeshItem.drawmodes.meshonly Then
                Mesh.DrawMode = MeshItem.drawmodes.texture
            Else
                Mesh.DrawMode = MeshItem.drawmodes.meshonly
            End If
            Mesh.UpdateWireBrush()
        Next
    End Sub
    ''' <summary>
    ''' Forces every mesh to meshonly and rebuilds its brush so the change is drawn at once.
    ''' </summary>
    Public Sub DrawWireFramesOnly()
        For Each Mesh As MeshItem In MeshCol
            Mesh.DrawMode = MeshItem.drawmodes.meshonly
            Mesh.UpdateWireBrush()
        Next
    End Sub

    ''' <summary>
    ''' Forces every mesh to texture and rebuilds its brush.
    ''' </summary>
    Public Sub DrawTextureOnly()
        For Each Mesh As MeshItem In MeshCol
            Mesh.DrawMode = MeshItem.drawmodes.texture
            Mesh.UpdateWireBrush()
        Next
    End Sub
    Public Sub DrawWireTexture()

    End Sub


    ''' <summary>
    ''' Rebuilds hitResultsList so that entry i is the on-screen position of vertex i of the active
    ''' geometry. A name containing "3d" projects the 3ds model positions. A name containing "Mesh"
    ''' projects either the triangle mesh or the FFD wire, depending on dmode. A name containing
    ''' both strings runs both branches and appends both sets, which would shift the indexes of the
    ''' second set.
    ''' </summary>
    Private Sub GetAllVertsInSelectionRegion(ByVal sender As Viewport3D)
        ' code starts here
        hitResultsList.Clear()
        If CurrentMeshName.Contains("3d") Then
            Dim VisualGeometry3D1 = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsModel3d.Content
            Dim _generalTransform3D As Media3D.GeneralTransform3DTo2D
            ' The transform maps model space into the viewport's 2D space. When it is Nothing, no
            ' points are added and the list stays empty rather than throwing.
            _generalTransform3D = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsModel3d.TransformToAncestor(sender)
            Dim mesh As Media3D.MeshGeometry3D = CType(VisualGeometry3D1, Media3D.GeometryModel3D).Geometry
            For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                If Not _generalTransform3D Is Nothing Then
                    ' Transform 3D point to 2D point on Viewport2D
                    Dim hp As Point = _generalTransform3D.Transform(mesh.Positions.Item(i))
                    hitResultsList.Add(hp)
                End If
            Next
        End If

        If CurrentMeshName.Contains("Mesh") Then


            If dmode = TorlaBex.drawmode.mesh Then
                'selection based on triangle mesh vertices
                Dim VisualGeometry3D1 = TriangleModel
                ' Each triangle-mesh position has its X negated before projection. The list index
                ' still matches triangleMesh.Positions, which FilterHitlistToSelectedRegionList
                ' relies on.
                Dim _generalTransform3D As Media3D.GeneralTransform3DTo2D = Model.TransformToAncestor(sender)
                Dim mesh As Media3D.MeshGeometry3D = CType(VisualGeometry3D1, Media3D.GeometryModel3D).Geometry
                Dim i As Integer
                For i = 0 To triangleMesh.Positions.Count - 1
                    If Not _generalTransform3D Is Nothing Then
                        ' Transform 3D point to 2D point on Viewport2D
                        Dim hp As Point = _generalTransform3D.Transform(New Point3D(-1 * triangleMesh.Positions(i).X, triangleMesh.Positions(i).Y, triangleMesh.Positions(i).Z))
                        hitResultsList.Add(hp)
                    End If
                Next
            End If

            If dmode = TorlaBex.drawmode.ffd Then
                'selection based on FFD wire vertices
                ' slightly modified code borrowed from the a3d powertoy . netand in temp array code borrowed from Tutorial11WpfApplication1.xaml.vb

                Dim VisualGeometry3D1 As GeometryModel3D
                VisualGeometry3D1 = TryCast(CType(FFDwire, ModelVisual3D).Content, GeometryModel3D)


                ' FFD wire points are projected into VP3dOverlay rather than the sender viewport,
                ' and no Nothing check is made on this transform.
                Dim _generalTransform3D As Media3D.GeneralTransform3DTo2D = FFDwire.TransformToAncestor(VP3dOverlay)
                Dim mesh As Media3D.MeshGeometry3D = VisualGeometry3D1.Geometry

                For i = 0 To FFDwire.Points.Count - 1
                    Dim hp As Point = _generalTransform3D.Transform(FFDwire.Points(i))
                    hitResultsList.Add(hp)
                Next

            End If


        End If


    End Sub

    ''' <summary>
    ''' Copies every projected point inside the selection rectangle into SelectedRegionList with its
    ''' index and 2D position. The test is exclusive on the left and top edges and inclusive on the
    ''' right and bottom: with the rectangle at X=90 and Width=20, X=90 is out and X=110 is in. A 3D
    ''' position is attached only when the index exists in the current source geometry.
    ''' </summary>
    Private Sub FilterHitlistToSelectedRegionList()
        SelectedRegionList.Clear()
        For i = 0 To hitResultsList.Count - 1
            ' check if 2D projected Point is contained in selection area, if it is (probably) mark Point selected
            If (CType(hitResultsList(i), Point).X > selectionArea.Rectangle.X) And (CType(hitResultsList(i), Point).X <= (selectionArea.Rectangle.X + selectionArea.Rectangle.Width)) Then
                If (CType(hitResultsList(i), Point).Y > selectionArea.Rectangle.Y) And (CType(hitResultsList(i), Point).Y <= (selectionArea.Rectangle.Y + selectionArea.Rectangle.Height)) Then
                    Dim vertexInfo As New selectedVertex
                    vertexInfo.id = i
                    vertexInfo.Location2D = CType(hitResultsList(i), Point)
                    If CurrentMeshName.Contains("3d") Then
                        If i < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                            vertexInfo.Location3D = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Item(i)
                        End If
                    End If
                    If CurrentMeshName.Contains("Mesh") Then
                        If i < triangleMesh.Positions.Count Then
                            vertexInfo.Location3D = triangleMesh.Positions.Item(i)
                        End If
                    End If

                    SelectedRegionList.Add(vertexInfo)
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns True when any triangle that uses vertex id faces the camera. Out3dsVertexInfos(id)
    ''' lists positions in TriangleIndices where the vertex appears. For an id beyond that array,
    ''' the function reaches its end without a Return and yields Boolean's default, False.
    ''' </summary>
    Private Function CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera(ByVal id As Integer) As Boolean
        Dim _vertexIsMemberOfaFaceOrientedTowardsCamera As Boolean = False
        If id < CType(MeshCol(CurrentMeshName), MeshItem).Out3dsVertexInfos.Length Then
            'Get a triangle face that   vertex  is member of
            For i = 0 To CType(MeshCol(CurrentMeshName), MeshItem).Out3dsVertexInfos(id).Count - 1
                ' _i is a position in TriangleIndices, and _i Mod 3 gives the corner within its
                ' triangle; for _i = 7 the remainder is 1, so the triangle's corners come from
                ' TriangleIndices entries 6, 7 and 8.
                _i = (CType(MeshCol(CurrentMeshName), MeshItem).Out3dsVertexInfos(id))(i)
                ' Get vertex index in the triangle face
                _indexInTriangle = _i Mod 3
                ' Get the vertices that define the trinangle face
                Select Case _indexInTriangle
                    Case 0
                        _a = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i))
                        _b = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i + 1))
                        _c = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i + 2))
                    Case 1
                        _a = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i - 1))
                        _b = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i))
                        _c = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i + 1))
                    Case 2
                        _a = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i - 2))
                        _b = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i - 1))
                        _c = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.TriangleIndices(_i))
                End Select
                ' Get normal of face triangle
                _faceNormal = Vector3D.CrossProduct( _
                    New Vector3D(_b.X - _a.X, _b.Y - _a.Y, _b.Z - _a.Z), _
                    New Vector3D(_c.X - _a.X, _c.Y - _a.Y, _c.Z - _a.Z) _
                    )
                ' Get Vector from triangle to camera
                _camVector = New Vector3D(CamX - _a.X, CamY - _a.Y, -CamZ - _a.Z)
                ' Find angle between those two
                _anglebetweenVectors = Vector3D.AngleBetween(_faceNormal, _camVector)
                ' Check is it obtuse or not
                If (_anglebetweenVectors <= 90.0) Then
                    _vertexIsMemberOfaFaceOrientedTowardsCamera = True
                    Exit For
                Else
                    _vertexIsMemberOfaFaceOrientedTowardsCamera = False
                End If
            Next
            Return _vertexIsMemberOfaFaceOrientedTowardsCamera
        End If
    End Function


    ''' <summary>
    ''' Applies the same facing test to one triangle given directly as three indexes into
    ''' Out3dsGeometry3D.Positions, rather than as positions in TriangleIndices. It overwrites the
    ''' same shared scratch fields as the other overload.
    ''' </summary>
    Private Function CheckIf3dVertexIsMemberOfaFaceOrientedTowardsCamera(ByVal thisindex As Integer, ByVal thisindex1 As Integer, ByVal thisindex2 As Integer) As Boolean
        Dim _vertexIsMemberOfaFaceOrientedTowardsCamera As Boolean = False

        ' Get the vertices that define the trinangle face
        _a = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(thisindex)
        _b = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(thisindex1)
        _c = CType(MeshCol(CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(thisindex2)

        ' Get normal of face triangle
        _faceNormal = Vector3D.CrossProduct( _
            New Vector3D(_b.X - _a.X, _b.Y - _a.Y, _b.Z - _a.Z), _
            New Vector3D(_c.X - _a.X, _c.Y - _a.Y, _c.Z - _a.Z) _
            )
        ' Get Vector from triangle to camera
        _camVector = New Vector3D(CamX - _a.X, CamY - _a.Y, -CamZ - _a.Z)
        ' Find angle between those two
        _anglebetweenVectors = Vector3D.AngleBetween(_faceNormal, _camVector)
        ' Check is it obtuse or not
        If (_anglebetweenVectors <= 90.0) Then
            _vertexIsMemberOfaFaceOrientedTowardsCamera = True
        Else
            _vertexIsMemberOfaFaceOrientedTowardsCamera = False
        End If
        Return _vertexIsMemberOfaFaceOrientedTowardsCamera
    End Function

End Class
