' Keeps MeshCol, a keyed collection of MeshItem entries, in step with the form's one working mesh
' state: ResolutionX/Y, NX/NY, Zfactor, Aspectfactor, the offsets, and the InP and OutP point
' arrays. InitMeshList, AddMeshListItem and CloneCurrentMesh build FFD-style entries by setting
' sizes, calling InitMesh, then copying points in. CloneCurrent3ds and AddMeshListItem3DS build
' 3ds entries from a MeshGeometry3D with a fixed 1x1 grid. UpdateMeshListItem writes the working
' state into a stored entry, while UpdateCurrentWarpItem and InitWithCurrentWarpItem read an entry
' back into it; the two directions copy different subsets of point fields. Every method except
' ConnectPB can set changesmade, and ConnectPB separately reopens the PBAutomation link.
Imports System.Windows.Media
Imports System.Windows.Media.Media3D


Partial Public Class TorlaBex
    Inherits Form

    ''' <summary>
    ''' Passed as the first argument to PBAutomation.AutoInitializeTCP each time ConnectPB runs.
    ''' </summary>
    Public PBIP As String
    ''' <summary>
    ''' True once ConnectPB has completed AutoInitializeTCP, so the next call uninitializes before
    ''' connecting again.
    ''' </summary>
    Public PBAisInitialized As Boolean



    ''' <summary>
    ''' Discards every entry and rebuilds MeshCol with a single FFD entry "Mesh1" made from the
    ''' current working state, so callers must have filled InP and OutP beforehand.
    ''' </summary>
    Public Sub InitMeshList()
        ' This initializes a default usefull meshlist which is mandatory

        'Init the state 
        MeshCol.Clear()

        ' Set before the item is built because it is also the key used in the Add below, and it
        ' must match the item's Name.
        CurrentMeshName = "Mesh1"

        Dim MeshItemTemp As MeshItem = New MeshItem
        MeshItemTemp.Name = "Mesh1"
        MeshItemTemp.Type = Meshtypes.FFDMesh


        'Fix resolution and grid due to the fact that the original default mesh is based on that!!
        MeshItemTemp.ResolutionX = ResolutionX
        MeshItemTemp.ResolutionY = ResolutionY
        MeshItemTemp.NX = NX
        MeshItemTemp.NY = NY

        MeshItemTemp.Zfactor = Zfactor
        MeshItemTemp.Aspectfactor = Aspectfactor
        MeshItemTemp.XOffset = XOffset
        MeshItemTemp.YOffset = YOffset
        MeshItemTemp.ZOffset = ZOffset


        MeshItemTemp.ShowInRenderer = True

        ' Runs after resolution and grid counts are set; the loops below then overwrite its points
        ' with the working ones.
        MeshItemTemp.InitMesh(False)

        'Transfer the default mesh created in InitMesh to the new mesh

        'The Input Points 
        For i As Integer = 0 To NX
            ' Both bounds are inclusive, so NX = 3 and NY = 2 copy 4 x 3 = 12 control points.
            For j As Integer = 0 To NY
                MeshItemTemp.InP(i, j).x = InP(i, j).x
                MeshItemTemp.InP(i, j).y = InP(i, j).y
                MeshItemTemp.InP(i, j).z = InP(i, j).z
            Next
        Next


        'The Output points 
        For Px As Integer = 0 To ResolutionX
            ' Inclusive again: ResolutionX = 4 visits Px = 0..4, five columns.
            For Py As Integer = 0 To ResolutionY
                MeshItemTemp.OutP(Px, Py).InitX = OutP(Px, Py).InitX
                MeshItemTemp.OutP(Px, Py).InitY = OutP(Px, Py).InitY
                MeshItemTemp.OutP(Px, Py).InitZ = OutP(Px, Py).InitZ
                MeshItemTemp.OutP(Px, Py).NotInUse = OutP(Px, Py).NotInUse
                MeshItemTemp.OutP(Px, Py).xoffset = OutP(Px, Py).xoffset
                MeshItemTemp.OutP(Px, Py).yoffset = OutP(Px, Py).yoffset
                MeshItemTemp.OutP(Px, Py).zoffset = OutP(Px, Py).zoffset
                ' "/" is floating division in VB, so nothing truncates; with ResolutionX = 4 and
                ' Px = 1, u = 0.25, and Px = ResolutionX gives exactly 1.
                MeshItemTemp.OutP(Px, Py).u = Px * 1 / ResolutionX
                ' v runs top-down: with ResolutionY = 4, Py = 0 gives v = 1 and Py = 1 gives v =
                ' 0.75.
                MeshItemTemp.OutP(Px, Py).v = 1 - Py * 1 / ResolutionY
                MeshItemTemp.OutP(Px, Py).uoffset = 0
                MeshItemTemp.OutP(Px, Py).voffset = 0
                MeshItemTemp.OutP(Px, Py).voffset = 0

            Next
        Next

        ' Called only after all points are in place.
        MeshItemTemp.UpdateWireBrush()

        ' MeshCol was cleared at the start, so the "Mesh1" key cannot already exist here.
        MeshCol.Add(Item:=MeshItemTemp, key:=CurrentMeshName)


        changesmade = True

    End Sub

    ''' <summary>
    ''' Copies the entry stored under Name into a new FFD entry named "Mesh" plus the next
    ''' MeshIndex. It also loads the source's points into the working InP and OutP, and does nothing
    ''' if Name is not in MeshCol.
    ''' </summary>
    Public Sub CloneCurrentMesh(ByVal Name As String)

        'Get the original mesh at the desired index 
        If MeshCol.Contains(Name) = True Then


            ' Built field by field from the source, so the clone holds its own point values rather
            ' than sharing the source's arrays.
            Dim MeshItemTemp As MeshItem = New MeshItem

            MeshItemTemp.Type = DirectCast(MeshCol.Item(Name), MeshItem).Type

            MeshItemTemp.ResolutionX = DirectCast(MeshCol.Item(Name), MeshItem).ResolutionX
            MeshItemTemp.ResolutionY = DirectCast(MeshCol.Item(Name), MeshItem).ResolutionY
            MeshItemTemp.NX = DirectCast(MeshCol.Item(Name), MeshItem).NX
            MeshItemTemp.NY = DirectCast(MeshCol.Item(Name), MeshItem).NY
            MeshItemTemp.ShowInRenderer = DirectCast(MeshCol.Item(Name), MeshItem).ShowInRenderer

            ' InitMesh sees only type, resolution, grid counts and visibility; the zoom, aspect
            ' and offsets are copied after it.
            MeshItemTemp.InitMesh(False)

            MeshItemTemp.Zfactor = DirectCast(MeshCol.Item(Name), MeshItem).Zfactor
            MeshItemTemp.Aspectfactor = DirectCast(MeshCol.Item(Name), MeshItem).Aspectfactor
            MeshItemTemp.XOffset = DirectCast(MeshCol.Item(Name), MeshItem).XOffset
            MeshItemTemp.YOffset = DirectCast(MeshCol.Item(Name), MeshItem).YOffset
            MeshItemTemp.ZOffset = DirectCast(MeshCol.Item(Name), MeshItem).ZOffset

            ' Runs before the point loops below, so it sees the points InitMesh left, not the
            ' source's.
            MeshItemTemp.UpdatePaint3DWarp()

            'Transfer the default mesh created in InitMesh to the new mesh

            'The Input Points 
            For i As Integer = 0 To DirectCast(MeshCol.Item(Name), MeshItem).NX
                ' The bounds come from the source's NX/NY, yet the working InP is written too, so
                ' it must be at least that large.
                For j As Integer = 0 To DirectCast(MeshCol.Item(Name), MeshItem).NY
                    MeshItemTemp.InP(i, j).x = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).x
                    MeshItemTemp.InP(i, j).y = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).y
                    MeshItemTemp.InP(i, j).z = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).z

                    ' The working points get the same values as the clone. The form's working
                    ' state then matches the new entry without a separate load.
                    InP(i, j).x = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).x
                    InP(i, j).y = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).y
                    InP(i, j).z = DirectCast(MeshCol.Item(Name), MeshItem).InP(i, j).z
                Next
            Next


            'The Output points 
            For Px As Integer = 0 To DirectCast(MeshCol.Item(Name), MeshItem).ResolutionX
                For Py As Integer = 0 To DirectCast(MeshCol.Item(Name), MeshItem).ResolutionY
                    ' Unlike AddMeshListItem, every OutP field is copied, including x, y, z and
                    ' the source's u/v, so a warped texture layout survives the clone.
                    MeshItemTemp.OutP(Px, Py).x = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).x
                    MeshItemTemp.OutP(Px, Py).y = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).y
                    MeshItemTemp.OutP(Px, Py).z = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).z
                    MeshItemTemp.OutP(Px, Py).ix = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).ix
                    MeshItemTemp.OutP(Px, Py).iy = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).iy
                    MeshItemTemp.OutP(Px, Py).iz = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).iz
                    MeshItemTemp.OutP(Px, Py).InitX = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitX
                    MeshItemTemp.OutP(Px, Py).InitY = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitY
                    MeshItemTemp.OutP(Px, Py).InitZ = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitZ
                    MeshItemTemp.OutP(Px, Py).NotInUse = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).NotInUse
                    MeshItemTemp.OutP(Px, Py).xoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).xoffset
                    MeshItemTemp.OutP(Px, Py).yoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).yoffset
                    MeshItemTemp.OutP(Px, Py).zoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).zoffset
                    MeshItemTemp.OutP(Px, Py).u = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).u
                    MeshItemTemp.OutP(Px, Py).v = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).v
                    MeshItemTemp.OutP(Px, Py).uoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).uoffset
                    MeshItemTemp.OutP(Px, Py).voffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).voffset

                    ' Mirrors the clone's OutP into the working OutP; the working ResolutionX/Y
                    ' are not changed here.
                    OutP(Px, Py).x = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).x
                    OutP(Px, Py).y = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).y
                    OutP(Px, Py).z = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).z
                    OutP(Px, Py).ix = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).ix
                    OutP(Px, Py).iy = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).iy
                    OutP(Px, Py).iz = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).iz
                    OutP(Px, Py).InitX = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitX
                    OutP(Px, Py).InitY = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitY
                    OutP(Px, Py).InitZ = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).InitZ
                    OutP(Px, Py).NotInUse = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).NotInUse
                    OutP(Px, Py).xoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).xoffset
                    OutP(Px, Py).yoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).yoffset
                    OutP(Px, Py).zoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).zoffset
                    OutP(Px, Py).u = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).u
                    OutP(Px, Py).v = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).v
                    OutP(Px, Py).uoffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).uoffset
                    OutP(Px, Py).voffset = DirectCast(MeshCol.Item(Name), MeshItem).OutP(Px, Py).voffset

                Next
            Next

            changesmade = True
            ' Worked example: MeshIndex 3 becomes 4, giving "Mesh4". If MeshCol already holds that
            ' key, the Add below throws.
            MeshIndex += 1
            CurrentMeshName = "Mesh" & CStr(MeshIndex)

            MeshItemTemp.Name = CurrentMeshName

            MeshItemTemp.UpdateWireBrush()

            MeshCol.Add(Item:=MeshItemTemp, key:=CurrentMeshName)


            ' Rebuilt after the Add so the new name appears in the list before it is selected in
            ' the combo box.
            toolbox.RefreshMeshItemList()

            ' Selecting the clone by text relies on the list refresh above having added this name.
            toolbox.tscmbMeshlist.Text = CurrentMeshName
        End If


    End Sub

    ''' <summary>
    ''' Makes a 3ds entry named "3ds Obj" plus the next MeshIndex. It copies the geometry of the
    ''' entry under name into a new MeshGeometry3D, so later edits to either entry's vertices leave
    ''' the other untouched. If name is missing, nothing happens.
    ''' </summary>
    Public Sub CloneCurrent3ds(ByVal name As String)


        'Get the original mesh at the desired index 
        If MeshCol.Contains(name) = True Then


            Dim MeshItemTemp As MeshItem = New MeshItem
            MeshItemTemp.Type = Meshtypes._3ds

            ' A fresh geometry, so the Clear calls below run on empty collections; the loops
            ' append in source order.
            Dim geometry3d As MeshGeometry3D = New MeshGeometry3D()
            Dim model3d As ModelVisual3D = New ModelVisual3D()

            geometry3d.Positions.Clear()
            geometry3d.TriangleIndices.Clear()
            geometry3d.Normals.Clear()
            geometry3d.TextureCoordinates.Clear()


            ' Positions are appended in the source order, and the triangle indices copied next
            ' refer to those positions by index. Changing this order would scramble the faces.
            For i As Integer = 0 To DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Positions.Count - 1
                Dim P As Point3D = New Point3D(DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Positions(i).X, DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Positions(i).Y, DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Positions(i).Z)
                geometry3d.Positions.Add(P)
            Next

            For i As Integer = 0 To DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.TriangleIndices.Count - 1
                geometry3d.TriangleIndices.Add(DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.TriangleIndices(i))
            Next

            For i As Integer = 0 To DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Normals.Count - 1
                geometry3d.Normals.Add(DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.Normals(i))
            Next

            For i As Integer = 0 To DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.TextureCoordinates.Count - 1
                Dim t As System.Windows.Point = New System.Windows.Point(DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.TextureCoordinates(i).X, DirectCast(MeshCol.Item(name), MeshItem).Out3dsGeometry3D.TextureCoordinates(i).Y)
                geometry3d.TextureCoordinates.Add(t)
            Next


            ' Uses the form's mat, not the source entry's Material as AddMeshListItem3DS does, so
            ' the clone's look follows the form's current material.
            model3d.Content = New GeometryModel3D(geometry3d, mat)




            MeshItemTemp.Out3dsModel3d = model3d
            MeshItemTemp.Out3dsGeometry3D = geometry3d
            'Please do not overwrite the Out3deGeometry3d as it contains modified vertex coordinates.
            'So just keep it!!!

            MeshItemTemp.initVertexInfo()


            ' 3ds entries carry a fixed 1x1 grid, whatever the source had.
            MeshItemTemp.ResolutionX = 1
            MeshItemTemp.ResolutionY = 1
            MeshItemTemp.NX = 1
            MeshItemTemp.NY = 1

            ' Zoom, aspect and offsets come from the working state, not from the source entry.
            MeshItemTemp.Zfactor = Zfactor
            MeshItemTemp.Aspectfactor = Aspectfactor
            MeshItemTemp.XOffset = XOffset
            MeshItemTemp.YOffset = YOffset
            MeshItemTemp.ZOffset = ZOffset

            ' Visibility follows the form's current ShowInRenderer, not the source's.
            MeshItemTemp.ShowInRenderer = ShowInRenderer

            changesmade = True
            MeshIndex += 1
            ' This name lacks "Mesh", so UpdateMeshListItem and UpdateCurrentWarpItem skip their
            ' point-copying blocks for the clone.
            CurrentMeshName = "3ds Obj" & CStr(MeshIndex)

            MeshItemTemp.Name = CurrentMeshName

            MeshItemTemp.UpdateWireBrush()

            MeshCol.Add(Item:=MeshItemTemp, key:=CurrentMeshName)


            ' Same refresh-then-select order as in CloneCurrentMesh.
            toolbox.RefreshMeshItemList()

            toolbox.tscmbMeshlist.Text = CurrentMeshName
        End If


    End Sub

    ''' <summary>
    ''' Saves the working state into the stored entry. The fields are copied for entries whose name
    ''' contains "Mesh"; the visibility flag is copied for any stored entry.
    ''' </summary>
    Public Sub UpdateMeshListItem(ByVal name As String)

        ' String.Contains is ordinal and case-sensitive, so "mesh2" or "3ds Obj5" skip this block.
        ' A name of Nothing throws here.
        If name.Contains("Mesh") Then


            If MeshCol.Contains(name) = True Then
                ' Only the stored counts change; InitMesh is not called, so the entry's arrays
                ' must already span the working NX and ResolutionX ranges used by the loops.
                DirectCast(MeshCol.Item(name), MeshItem).ResolutionX = ResolutionX
                DirectCast(MeshCol.Item(name), MeshItem).ResolutionY = ResolutionY
                DirectCast(MeshCol.Item(name), MeshItem).NX = NX
                DirectCast(MeshCol.Item(name), MeshItem).NY = NY
                DirectCast(MeshCol.Item(name), MeshItem).Zfactor = Zfactor
                DirectCast(MeshCol.Item(name), MeshItem).Aspectfactor = Aspectfactor
                DirectCast(MeshCol.Item(name), MeshItem).XOffset = XOffset
                DirectCast(MeshCol.Item(name), MeshItem).YOffset = YOffset
                DirectCast(MeshCol.Item(name), MeshItem).ZOffset = ZOffset

                'InputP 
                For i As Integer = 0 To NX
                    ' Copies x, y and z of every control point, 0..NX by 0..NY inclusive.
                    For j As Integer = 0 To NY
                        DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).x = InP(i, j).x
                        DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).y = InP(i, j).y
                        DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).z = InP(i, j).z
                    Next
                Next

                'Output P
                For Px As Integer = 0 To ResolutionX
                    For Py As Integer = 0 To ResolutionY
                        ' OutP x, y and z are not stored here; only the i, Init, offset and
                        ' texture fields are. Whatever the entry last held for x, y, z is kept.
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).ix = OutP(Px, Py).ix
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iy = OutP(Px, Py).iy
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iz = OutP(Px, Py).iz
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitX = OutP(Px, Py).InitX
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitY = OutP(Px, Py).InitY
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitZ = OutP(Px, Py).InitZ
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).NotInUse = OutP(Px, Py).NotInUse
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).xoffset = OutP(Px, Py).xoffset
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).yoffset = OutP(Px, Py).yoffset
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).zoffset = OutP(Px, Py).zoffset
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).u = OutP(Px, Py).u
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).v = OutP(Px, Py).v
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).uoffset = OutP(Px, Py).uoffset
                        DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).voffset = OutP(Px, Py).voffset
                    Next

                Next

                ' Built from the points just stored, so the object shows its latest edits once another is edited.
                DirectCast(MeshCol.Item(name), MeshItem).UpdatePaint3DWarp()

            End If
        End If
        ' Applies even to names without "Mesh", so 3ds entries still save their visibility.
        If MeshCol.Contains(name) = True Then
            DirectCast(MeshCol.Item(name), MeshItem).ShowInRenderer = ShowInRenderer

        End If

        ' Set even when name is not in MeshCol.
        changesmade = True

    End Sub

    ''' <summary>
    ''' Loads the entry under name into the working state and the toolbox controls, enabling or
    ''' disabling tools by mesh type.
    ''' </summary>
    Public Sub UpdateCurrentWarpItem(ByVal name As String)

        ' Raised before any control value is written and cleared at the end. If an exception
        ' occurs in between, it stays raised.
        toolbox.MuteValueChangedEvents = True


        If name.Contains("Mesh") Then


            If MeshCol.Contains(name) = True Then

                ' Only entries whose name contains "Mesh" reach this choice, so a 3ds entry named
                ' "3ds Obj..." never gets here.
                Select Case DirectCast(MeshCol.Item(name), MeshItem).Type

                    Case Meshtypes.FFDMesh

                        toolbox.cbxFFD.Enabled = True
                        toolbox.numResX.Enabled = True
                        toolbox.numResY.Enabled = True
                        toolbox.ToolStripButton13.Enabled = True


                    Case Meshtypes._3ds

                        ' Unchecked before it is disabled, so a 3ds entry never leaves FFD editing
                        ' on.
                        toolbox.cbxFFD.Checked = False
                        toolbox.cbxFFD.Enabled = False
                        toolbox.numResX.Enabled = False
                        toolbox.numResY.Enabled = False
                        toolbox.ToolStripButton13.Enabled = False

                    ' The dome and sphere cases also switch the view into mesh mode and repaint.
                    ' They leave numResX/numResY enabled state as it was.
                    Case Meshtypes.CircularDomeMaster

                        toolbox.cbxFFD.Enabled = False
                        toolbox.ToolStripButton13.Enabled = False

                        toolbox.ToolStripButton14.Checked = True
                        toolbox.ToolStripButton13.Checked = False
                        toolbox.ToolStripButton15.Checked = False

                        ' dmode is changed before Invalidate so the repaint uses the new mode.
                        dmode = drawmode.mesh
                        Me.Invalidate()

                    Case Meshtypes.CircularSphereMap

                        toolbox.cbxFFD.Enabled = False
                        toolbox.ToolStripButton13.Enabled = False

                        toolbox.ToolStripButton14.Checked = True
                        toolbox.ToolStripButton13.Checked = False
                        toolbox.ToolStripButton15.Checked = False

                        dmode = drawmode.mesh
                        Me.Invalidate()

                    Case Else
                        toolbox.cbxFFD.Enabled = True
                        toolbox.numResX.Enabled = True
                        toolbox.numResY.Enabled = True
                        toolbox.ToolStripButton13.Enabled = True
                End Select


                ' Loaded before the controls are written, because the control values are taken
                ' from these fields.
                ResolutionX = DirectCast(MeshCol.Item(name), MeshItem).ResolutionX
                ResolutionY = DirectCast(MeshCol.Item(name), MeshItem).ResolutionY

                ' NumericUpDown.Value throws if the value is outside the control's
                ' Minimum..Maximum, so a stored resolution beyond those limits aborts the load
                ' here.
                toolbox.numResX.Value = ResolutionX
                toolbox.numResY.Value = ResolutionY

                NX = DirectCast(MeshCol.Item(name), MeshItem).NX
                NY = DirectCast(MeshCol.Item(name), MeshItem).NY
                Zfactor = DirectCast(MeshCol.Item(name), MeshItem).Zfactor
                Aspectfactor = DirectCast(MeshCol.Item(name), MeshItem).Aspectfactor
                XOffset = DirectCast(MeshCol.Item(name), MeshItem).XOffset
                YOffset = DirectCast(MeshCol.Item(name), MeshItem).YOffset
                ZOffset = DirectCast(MeshCol.Item(name), MeshItem).ZOffset


                toolbox.numZoom.Value = Zfactor
                toolbox.numAspect.Value = Aspectfactor
                toolbox.numXOff.Value = XOffset
                toolbox.numYOff.Value = YOffset
                ' The control shows the negated offset: a stored ZOffset of 2.5 appears as -2.5.
                toolbox.numZ.Value = -1 * ZOffset

                'InputP 
                For i As Integer = 0 To NX
                    For j As Integer = 0 To NY
                        ' Bounds are the just-loaded NX/NY, so the working InP must be at least
                        ' that large.
                        InP(i, j).x = DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).x
                        InP(i, j).y = DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).y
                        InP(i, j).z = DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).z
                    Next
                Next

                'Output P
                For Px As Integer = 0 To ResolutionX
                    For Py As Integer = 0 To ResolutionY
                        ' OutP x, y and z are not loaded; only the fields UpdateMeshListItem
                        ' stores are read back, except that OutP ix/iy/iz are read here as well.
                        OutP(Px, Py).InitX = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitX
                        OutP(Px, Py).InitY = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitY
                        OutP(Px, Py).InitZ = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitZ
                        OutP(Px, Py).ix = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).ix
                        OutP(Px, Py).iy = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iy
                        OutP(Px, Py).iz = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iz
                        OutP(Px, Py).NotInUse = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).NotInUse
                        OutP(Px, Py).xoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).xoffset
                        OutP(Px, Py).yoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).yoffset
                        OutP(Px, Py).zoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).zoffset
                        OutP(Px, Py).u = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).u
                        OutP(Px, Py).v = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).v
                        OutP(Px, Py).uoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).uoffset
                        OutP(Px, Py).voffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).voffset
                    Next
                Next


                ' Called on the stored entry, not on the working state.
                DirectCast(MeshCol.Item(name), MeshItem).UpdatePaint3DWarp()


            End If

        End If
        ' Read for any stored name, so 3ds entries restore their visibility too.
        If MeshCol.Contains(name) = True Then
            ShowInRenderer = DirectCast(MeshCol.Item(name), MeshItem).ShowInRenderer
        End If
        ' Set even when name is missing, in which case it shows the unchanged working value.
        toolbox.cbxShowInRenderer.Checked = ShowInRenderer
        changesmade = True

        ' Cleared only after every control has its final value.
        toolbox.MuteValueChangedEvents = False

    End Sub

    ''' <summary>
    ''' Like UpdateCurrentWarpItem's load, but touches no toolbox control, has no "Mesh" name
    ''' filter, and ends with InitMesh on the stored entry.
    ''' </summary>
    Public Sub InitWithCurrentWarpItem(ByVal name As String)


        If MeshCol.Contains(name) = True Then

            ResolutionX = DirectCast(MeshCol.Item(name), MeshItem).ResolutionX
            ResolutionY = DirectCast(MeshCol.Item(name), MeshItem).ResolutionY

            NX = DirectCast(MeshCol.Item(name), MeshItem).NX
            NY = DirectCast(MeshCol.Item(name), MeshItem).NY
            Zfactor = DirectCast(MeshCol.Item(name), MeshItem).Zfactor
            Aspectfactor = DirectCast(MeshCol.Item(name), MeshItem).Aspectfactor
            XOffset = DirectCast(MeshCol.Item(name), MeshItem).XOffset
            YOffset = DirectCast(MeshCol.Item(name), MeshItem).YOffset
            ZOffset = DirectCast(MeshCol.Item(name), MeshItem).ZOffset

            'InputP 
            For i As Integer = 0 To NX
                For j As Integer = 0 To NY
                    ' Only x and y are loaded; each working InP z keeps its previous value.
                    InP(i, j).x = DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).x
                    InP(i, j).y = DirectCast(MeshCol.Item(name), MeshItem).InP(i, j).y
                Next
            Next

            'Output P
            For Px As Integer = 0 To ResolutionX
                For Py As Integer = 0 To ResolutionY
                    OutP(Px, Py).InitX = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitX
                    OutP(Px, Py).InitY = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitY
                    OutP(Px, Py).InitZ = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).InitZ
                    OutP(Px, Py).ix = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).ix
                    OutP(Px, Py).iy = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iy
                    OutP(Px, Py).iz = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).iz
                    OutP(Px, Py).NotInUse = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).NotInUse
                    OutP(Px, Py).xoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).xoffset
                    OutP(Px, Py).yoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).yoffset
                    OutP(Px, Py).zoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).zoffset
                    OutP(Px, Py).u = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).u
                    OutP(Px, Py).v = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).v
                    OutP(Px, Py).uoffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).uoffset
                    OutP(Px, Py).voffset = DirectCast(MeshCol.Item(name), MeshItem).OutP(Px, Py).voffset
                Next
            Next

            ' Runs after the working state has been loaded from this entry and calls
            ' InitMesh(False) on the stored entry itself.
            DirectCast(MeshCol.Item(name), MeshItem).InitMesh(False)

            ' Set only when the entry exists, unlike UpdateMeshListItem.
            changesmade = True

        End If


    End Sub

    ''' <summary>
    ''' Adds a new entry of the given type built from the working state. If name is already a key,
    ''' nothing happens and changesmade stays as it was.
    ''' </summary>
    Public Sub AddMeshListItem(ByVal name As String, Optional ByVal iMeshType As Meshtypes = Meshtypes.FFDMesh)


        'In principle the MeshCol is initialized with 3ds objects.
        'Later ffd and other stuff is added to this col.
        '*Important*: When adding a FFD-mesh, this means, the currently selcted mesh must be taken
        'to populate the data for the new mesh. This means, that non-ffd entries are to be avoided!!!

        If MeshCol.Contains(name) = False Then

            ' The type is taken from the argument, but the data always comes from the working
            ' state; the default type is FFDMesh.
            Dim MeshItemTemp As MeshItem = New MeshItem
            MeshItemTemp.Name = name
            MeshItemTemp.Type = iMeshType

            MeshItemTemp.ResolutionX = ResolutionX
            MeshItemTemp.ResolutionY = ResolutionY
            MeshItemTemp.NX = NX
            MeshItemTemp.NY = NY

            MeshItemTemp.Zfactor = Zfactor
            MeshItemTemp.Aspectfactor = Aspectfactor
            MeshItemTemp.XOffset = XOffset
            MeshItemTemp.YOffset = YOffset
            MeshItemTemp.ZOffset = ZOffset
            ' New entries always start visible, unlike the 3ds adds, which copy ShowInRenderer.
            MeshItemTemp.ShowInRenderer = True

            ' Sizes come from the working state before this call, so its output matches the loops
            ' below.
            MeshItemTemp.InitMesh(False)

            'Transfer the default mesh created in InitMesh to the new mesh

            'The Input Points 
            'Always take the warp parameters
            For i As Integer = 0 To NX
                For j As Integer = 0 To NY
                    ' Only x and y are copied; z keeps whatever InitMesh produced.
                    MeshItemTemp.InP(i, j).x = InP(i, j).x
                    MeshItemTemp.InP(i, j).y = InP(i, j).y
                Next
            Next


            'The Output points 
            For Px As Integer = 0 To ResolutionX
                For Py As Integer = 0 To ResolutionY
                    MeshItemTemp.OutP(Px, Py).InitX = OutP(Px, Py).InitX
                    MeshItemTemp.OutP(Px, Py).InitY = OutP(Px, Py).InitY
                    MeshItemTemp.OutP(Px, Py).InitZ = OutP(Px, Py).InitZ
                    MeshItemTemp.OutP(Px, Py).NotInUse = OutP(Px, Py).NotInUse
                    MeshItemTemp.OutP(Px, Py).xoffset = OutP(Px, Py).xoffset
                    MeshItemTemp.OutP(Px, Py).yoffset = OutP(Px, Py).yoffset
                    MeshItemTemp.OutP(Px, Py).zoffset = OutP(Px, Py).zoffset
                    ' Texture coordinates are regenerated as an even grid instead of copied, and
                    ' both offsets are zeroed. Any texture warp in the working OutP is therefore
                    ' not carried over.
                    MeshItemTemp.OutP(Px, Py).u = Px * 1 / ResolutionX
                    MeshItemTemp.OutP(Px, Py).v = 1 - Py * 1 / ResolutionY
                    MeshItemTemp.OutP(Px, Py).uoffset = 0
                    MeshItemTemp.OutP(Px, Py).voffset = 0
                Next
            Next


            MeshItemTemp.UpdateWireBrush()

            ' Added only after every point and the wire brush are set.
            MeshCol.Add(Item:=MeshItemTemp, key:=name)

            changesmade = True

        End If

    End Sub

    ''' <summary>
    ''' Registers an imported 3ds model under name with a fixed 1x1 grid. The given model and
    ''' geometry objects are stored as they are, and nothing happens if name is already a key.
    ''' </summary>
    Public Sub AddMeshListItem3DS(ByVal name As String, ByVal imodel3d As ModelVisual3D, ByVal igeometry3d As MeshGeometry3D, Optional ByRef iNormalIndices As Int32Collection = Nothing)


        'Add a 3DS meshitem
        'This is intended to be initialized before creating a FFD mesh uppon it (the data taken from the 
        'currently selected Mesh)
        If MeshCol.Contains(name) = False Then

            ' Created first because its Material is needed for the GeometryModel3D below.
            Dim MeshItemTemp As MeshItem = New MeshItem
            MeshItemTemp.Name = name

            MeshItemTemp.Type = Meshtypes._3ds
            ' Replaces the Content of the caller's model, so the caller's ModelVisual3D now
            ' renders with this entry's material.
            imodel3d.Content = New GeometryModel3D(igeometry3d, MeshItemTemp.Material)

            ' The entry keeps these same objects, so the caller and the entry share one model and
            ' one geometry.
            MeshItemTemp.Out3dsModel3d = imodel3d

            MeshItemTemp.Out3dsGeometry3D = igeometry3d

            ' May be Nothing when the optional argument is omitted.
            MeshItemTemp.Out3dsNormalIndices = iNormalIndices

            ' 3ds entries keep a fixed 1x1 grid, matching CloneCurrent3ds.
            MeshItemTemp.ResolutionX = 1
            MeshItemTemp.ResolutionY = 1

            MeshItemTemp.NX = 1
            MeshItemTemp.NY = 1

            ' Zoom, aspect, offsets and visibility come from the current working state.
            MeshItemTemp.Zfactor = Zfactor
            MeshItemTemp.Aspectfactor = Aspectfactor
            MeshItemTemp.XOffset = XOffset
            MeshItemTemp.YOffset = YOffset
            MeshItemTemp.ZOffset = ZOffset
            MeshItemTemp.ShowInRenderer = ShowInRenderer


            ' Called after the geometry is assigned above, then the wire brush is updated.
            MeshItemTemp.initVertexInfo()
            MeshItemTemp.UpdateWireBrush()

            ' Added last, once the entry is fully set up.
            MeshCol.Add(Item:=MeshItemTemp, key:=name)
            changesmade = True

        End If

    End Sub


    ''' <summary>
    ''' Tears down any earlier PBAutomation session, then connects again with PBIP and PBDomain.
    ''' </summary>
    Public Sub ConnectPB()

        ' Checks the flag, so a first call goes straight to AutoInitializeTCP.
        If PBAisInitialized = True Then

            'simple reinit has no effect. Only Unveil, but that kills the questions!!!!
            PBAutomation.AutoUnInitialize()
            ' Cleared right away, so if the reconnect below throws, the flag does not claim a live
            ' session.
            PBAisInitialized = False


        End If

        ' If this call throws, PBAisInitialized stays False.
        PBAutomation.AutoInitializeTCP(PBIP, PBDomain, True)

        ' Set only after AutoInitializeTCP has returned.
        PBAisInitialized = True

    End Sub


End Class
