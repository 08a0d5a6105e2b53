' Wires the toolbox's controls and menu items to the main TorlaBex view: crosshair and video-flip
' display, light and crosshair colours, a timer that refreshes camera and light, per-camera
' numeric settings, and creation of new meshes. Every mesh-creation method follows the same order.
' It first saves the outgoing mesh's state and then mutes value-changed events while a dialog
' runs. On OK it raises MeshIndex, names the mesh "Mesh" plus the index, lists and selects it,
' maps its texture and records undo entries. It then unmutes events and updates texture opacity.
' UpdatePBLensMap builds a distortion map and sends it with a binary header as a single command.
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Sellaza.Tools.Ui

Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores the normal view after calibrate drag. Pass False to keep the current mode while
    ''' still hiding the marker label, returning both viewports to full opacity and showing VP3d
    ''' again.
    ''' </summary>
    Private Sub ExitCalibrateDragMode(Optional switchtolastmode As Boolean = True)
        '----------------------------exit calibrate drag mode---------------------------------------------
        If (switchtolastmode) Then TorlaBex.SwitchToLastMode()
        TorlaBex.wpfMarkerLabel.Visibility = Windows.Visibility.Hidden
        TorlaBex.VP3d.Opacity = 1.0
        TorlaBex.VP3dOverlay.Opacity = 1.0
        ' numOpacity works on a 0 to 255 scale and is divided by 255 to get the 0-to-1 opacity the
        ' brushes take. For example, 255 gives 1.0 and 51 gives 0.2. The same value goes to the
        ' image, video and mask brushes so they stay matched.
        TorlaBex.imgBrush.Opacity = toolbox.numOpacity.Value / 255
        TorlaBex.VideoBrush.Opacity = toolbox.numOpacity.Value / 255
        TorlaBex.maskBrush.Opacity = toolbox.numOpacity.Value / 255
        TorlaBex.VP3d.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub ResetAll2DPointsToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ResetAll2DPointsToolStripMenuItem.Click
        TorlaBex.ResetAll2DPoints()
    End Sub

    ''' <summary>
    ''' Places one marker at the first selected vertex of the current mesh. Names containing "Mesh"
    ''' read the grid points in OutP, and names containing "3d" read the mesh item's selected-vertex
    ''' list. The two checks are independent, so a name matching neither does nothing and shows no
    ''' message.
    ''' </summary>
    Private Sub AddToSelectedVertexToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles AddToSelectedVertexToolStripMenuItem.Click

        If TorlaBex.CurrentMeshName.Contains("Mesh") Then
            Dim AddedMarker As Boolean = False
            ' Both bounds are inclusive, so the grid is scanned as (ResolutionX+1) by
            ' (ResolutionY+1) points, with iX in the outer loop. The selected point with the
            ' smallest iX wins, then the one with the smallest iY.
            For iX As Integer = 0 To TorlaBex.ResolutionX
                For iY As Integer = 0 To TorlaBex.ResolutionY
                    If TorlaBex.OutP(iX, iY).selected Then
                        Dim currentX3D As Double = TorlaBex.OutP(iX, iY).D3Dx
                        Dim currentY3D As Double = TorlaBex.OutP(iX, iY).D3Dy
                        Dim currentZ3D As Double = TorlaBex.OutP(iX, iY).D3Dz
                        TorlaBex.AddMarker(New Media3D.Point3D(currentX3D, currentY3D, currentZ3D), 0, 0)
                        AddedMarker = True
                        ' Exit For leaves only the inner iY loop. The AddedMarker check after it
                        ' is what stops the outer loop, so the search ends after the first marker.
                        Exit For
                    End If
                Next
                If AddedMarker Then Exit For
            Next
            If Not AddedMarker Then
                MsgBox.Show("No Vertex is selected, Marker could not be added.", "Add Marker not possible", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If
        If TorlaBex.CurrentMeshName.Contains("3d") Then
            Dim AddedMarker As Boolean = False
            ' The list is looked up by the current mesh name and cast to MeshItem, and each entry
            ' is checked again for its selected flag before it is used.
            For Each oVert3d As TorlaBex.XYZVector In CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsSelectedVertices
                If oVert3d.selected Then
                    ' An entry whose Vertex3dsID lies at or past the end of Positions is skipped
                    ' and the next entry is tried. A selection that points beyond the geometry
                    ' therefore never indexes out of range.
                    If oVert3d.Vertex3dsID < CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions.Count Then
                        Dim currentX3D As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(oVert3d.Vertex3dsID).X
                        Dim currentY3D As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(oVert3d.Vertex3dsID).Y
                        Dim currentZ3D As Double = CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Out3dsGeometry3D.Positions(oVert3d.Vertex3dsID).Z
                        TorlaBex.AddMarker(New Media3D.Point3D(currentX3D, currentY3D, currentZ3D), 0, 0)
                        AddedMarker = True
                        Exit For
                    End If
                End If
            Next
            If Not AddedMarker Then
                MsgBox.Show("No Vertex is selected, Marker could not be added.", "Add Marker not possible", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checked mirrors the video horizontally through a negative ScaleX, and unchecked restores
    ''' ScaleX 1.
    ''' </summary>
    Private Sub cbxFlipH_Click(sender As Object, e As System.EventArgs) Handles cbxFlipH.Click
        If cbxFlipH.Checked = True Then
            TorlaBex.VideoScaleTransform.ScaleX = -1
        Else
            TorlaBex.VideoScaleTransform.ScaleX = 1
        End If
    End Sub

    ''' <summary>
    ''' Here the checked state writes ScaleY 1 and the unchecked state writes ScaleY -1.
    ''' </summary>
    Private Sub cbxFlipV_Click(sender As Object, e As System.EventArgs) Handles cbxFlipV.Click
        If cbxFlipV.Checked = True Then
            TorlaBex.VideoScaleTransform.ScaleY = 1
        Else
            TorlaBex.VideoScaleTransform.ScaleY = -1
        End If
    End Sub

    Private Sub cbxCrossHairShow_Click(sender As Object, e As System.EventArgs) Handles cbxCrossHairShow.Click
        UpdateCrossHair()
    End Sub

    ''' <summary>
    ''' Kept apart from the click handler so other code can bring the crosshair's visibility back in
    ''' line with the checkbox.
    ''' </summary>
    Private Sub UpdateCrossHair()
        If cbxCrossHairShow.Checked Then
            TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Visible
        Else
            TorlaBex.wpfCrossHair.Visibilty = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub numCrossHairSize_ValueChanged(sender As Object, e As System.EventArgs) Handles numCrossHairSize.ValueChanged
        ' The NumericUpDown value is a Decimal, so it is converted to Double before it is passed
        ' on as the crosshair thickness.
        TorlaBex.wpfCrossHair.SetThickness(CDbl(numCrossHairSize.Value))
    End Sub

    Private Sub btnCrossHairColor_Click(sender As System.Object, e As System.EventArgs) Handles btnCrossHairColor.Click
        ' Places the colour dialog 100 pixels right of and below the toolbox's top-left corner.
        ColorDialog1.Location = New Point(Me.Location.X + 100, Me.Location.Y + 100)
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TorlaBex.wpfCrossHair.SetColor(ColorDialog1.Color)
            ' The button's background mirrors the chosen colour so the current choice stays
            ' visible in the toolbox.
            btnCrossHairColor.BackColor = ColorDialog1.Color
        End If
    End Sub

    Private Sub btnLightCol_Click(sender As System.Object, e As System.EventArgs) Handles btnLightCol.Click
        ColorDialog1.Location = New Point(Me.Location.X + 100, Me.Location.Y + 100)
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Only R, G and B are copied from the dialog's colour, and alpha is set to 0.
            TorlaBex.WpfAmbiLight.Color = Color.FromArgb(0, ColorDialog1.Color.R, ColorDialog1.Color.G, ColorDialog1.Color.B)
            btnLightCol.BackColor = ColorDialog1.Color
        End If
    End Sub

    Private Sub cbxEnablePBCam_Click(sender As System.Object, e As System.EventArgs) Handles cbxEnablePBCam.Click
        UpdateEnablePBCam()
    End Sub
    ''' <summary>
    ''' Public so other code can start or stop the refresh timer to match the checkbox without
    ''' raising a click.
    ''' </summary>
    Public Sub UpdateEnablePBCam()
        If cbxEnablePBCam.Checked Then
            TimerPBCam.Start()
        Else
            TimerPBCam.Stop()
        End If
    End Sub
    ''' <summary>
    ''' Each tick refreshes the camera first and then the light, the same pair of calls the manual
    ''' update button makes.
    ''' </summary>
    Private Sub TimerPBCam_Tick(sender As Object, e As System.EventArgs) Handles TimerPBCam.Tick
        UpdatePBCam()
        UpdatePBLight()
    End Sub

    Private Sub numPBCamInterval_ValueChanged(sender As Object, e As System.EventArgs) Handles numPBCamInterval.ValueChanged
        ' The control's value is used directly as the timer interval. CInt rounds the Decimal to
        ' the nearest even integer on ties, so 100.5 becomes 100.
        TimerPBCam.Interval = CInt(numPBCamInterval.Value)
    End Sub

    Private Sub ConvertObjectSequenceToMorphTargetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ConvertObjectSequenceToMorphTargetToolStripMenuItem.Click
        mergeDxFiles.Convert3DFilsToMorphTargetFile()
    End Sub

    Private Sub BatchConvertObjectToxFileToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BatchConvertObjectToxFileToolStripMenuItem.Click
        mergeDxFiles.ConvertObjectToXFiles()
    End Sub

    Private Sub ApplyCurrentMeshToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ApplyCurrentMeshToolStripMenuItem.Click
        NvidiaWarpBlend.ApplyNVWarping()
    End Sub

    Private Sub ResetDesktopToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ResetDesktopToolStripMenuItem.Click
        NvidiaWarpBlend.NVResetDesktop()
    End Sub

    Private Sub EditCalibrationSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EditCalibrationSettingsToolStripMenuItem.Click
        CameraCalibrationEditor.Show()
    End Sub

    ''' <summary>
    ''' Clears any drawn mask strokes first, then uses the texture file as the mask canvas
    ''' background and pushes a black mask if connected. If loading throws, the exception is caught,
    ''' the strokes stay cleared and the previous background remains.
    ''' </summary>
    Private Sub btnTextureMask_Click(sender As System.Object, e As System.EventArgs) Handles btnTextureMask.Click
        MaskCanvas.ICMask.Strokes.Clear()
        Dim maskbrushTemp As New ImageBrush
        If TorlaBex.TextureFile <> "" Then
            Try
                maskbrushTemp.ImageSource = New BitmapImage(New Uri(TorlaBex.TextureFile))
                MaskCanvas.ICMask.Background = maskbrushTemp
                If (TorlaBex.isConnected) Then
                    TorlaBex.UpdateSetMaskBlack()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub OutputResolutionToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OutputResolutionToolStripMenuItem.Click
        ' Shows the warp output size as width "x" height, for example "1920x1080".
        MsgBox.Show("File Output Pixel Resolution: " & TorlaBex.WarpWidth & "x" & TorlaBex.WarpHeight, Nothing, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
    End Sub

    Private Sub TestToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles TestToolStripMenuItem.Click
        ' Runs the mesh distortion and flags unsaved changes.
        TorlaBex.DistortMesh()
        TorlaBex.changesmade = True
    End Sub

    Private Sub btnUpdateCamLight_Click(sender As System.Object, e As System.EventArgs) Handles btnUpdateCamLight.Click
        UpdatePBCam()
        UpdatePBLight()
    End Sub

    Private Sub numPBCamSite_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numPBCamSite.ValueChanged
        ' Changes are written back only while the form is shown, and only when CamCol holds the
        ' current camera. Otherwise the value stays in the control alone.
        If Me.Visible Then
            If TorlaBex.CamCol.Contains(TorlaBex.CurrentCamName) Then
                CType(TorlaBex.CamCol(TorlaBex.CurrentCamName), CamItem).PBCamSite = CInt(toolbox.numPBCamSite.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same write-back rule as the site value, applied to the device number.
    ''' </summary>
    Private Sub numPBCamDevice_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numPBCamDevice.ValueChanged
        If Me.Visible Then
            If TorlaBex.CamCol.Contains(TorlaBex.CurrentCamName) Then
                CType(TorlaBex.CamCol(TorlaBex.CurrentCamName), CamItem).PBCamDevice = CInt(toolbox.numPBCamDevice.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Light site and device are stored on the current CamItem as well, next to the camera values,
    ''' rather than in a separate record.
    ''' </summary>
    Private Sub numPBLightSite_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numPBLightSite.ValueChanged
        If Me.Visible Then
            If TorlaBex.CamCol.Contains(TorlaBex.CurrentCamName) Then
                CType(TorlaBex.CamCol(TorlaBex.CurrentCamName), CamItem).PBLightSite = CInt(toolbox.numPBLightSite.Value)
            End If
        End If
    End Sub

    Private Sub numPBLightDevice_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numPBLightDevice.ValueChanged
        If Me.Visible Then
            If TorlaBex.CamCol.Contains(TorlaBex.CurrentCamName) Then
                CType(TorlaBex.CamCol(TorlaBex.CurrentCamName), CamItem).PBLightDevice = CInt(toolbox.numPBLightDevice.Value)
            End If
        End If
    End Sub

    Private Sub MeasureProjectorLocationToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MeasureProjectorLocationToolStripMenuItem.Click
        ' The local variable has the same name as its type. The dialog is modal with the toolbox
        ' as owner, and its result is not read.
        Dim YawPitchDistance_Location_Calculator As New YawPitchDistance_Location_Calculator
        YawPitchDistance_Location_Calculator.ShowDialog(toolbox)
    End Sub

    ''' <summary>
    ''' Adds a circular dome master mesh. Unless overridedefault is set, the dialog is prefilled
    ''' from the toolbox resolution; otherwise NX and NY are used. After OK, numResX becomes nxValue
    ''' + 1, so 32 gives 33.
    ''' </summary>
    Public Sub AddCircularDomeMaster(Optional overridedefault As Boolean = False, Optional NX As Integer = 3, Optional NY As Integer = 1)
        Dim oldname As String = TorlaBex.CurrentMeshName
        ' Both updates run while CurrentMeshName still names the outgoing mesh, so whatever they
        ' store belongs to that mesh and not to the new one.
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)

        NewCircularDomeMaster.DialogAddItem = True
        NewCircularDomeMaster.Text = "New Circular Dome Master"
        If Not overridedefault Then
            NewCircularDomeMaster.numNX.Value = toolbox.numResX.Value
            NewCircularDomeMaster.numNY.Value = toolbox.numResY.Value
        Else
            NewCircularDomeMaster.numNX.Value = NX
            NewCircularDomeMaster.numNY.Value = NY
        End If
        ' The mute flag is raised before the dialog and the resolution writes, and it is cleared
        ' after the If whether the dialog returned OK or not.
        toolbox.MuteValueChangedEvents = True
        If NewCircularDomeMaster.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then
            NewCircularDomeMaster.Location = New Point(TorlaBex.Location.X + 150, 150)
            NewCircularDomeMaster.Focus()
            NewCircularDomeMaster.BringToFront()
            ' MeshIndex is raised before the name is built, so if MeshIndex is 4 the new mesh is
            ' "Mesh5". Because the name contains "Mesh", marker placement later uses the grid
            ' branch for it.
            TorlaBex.MeshIndex += 1
            TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
            TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.CircularDomeMaster)
            RefreshMeshItemList()
            ' The flag is raised only around setting the combo text. The undo entries for the
            ' switch and the new mesh are then written explicitly with oldname and the new name.
            MuteUpdateMeshIndexChangedUndo = True
            tscmbMeshlist.Text = TorlaBex.CurrentMeshName
            MuteUpdateMeshIndexChangedUndo = False
            ' planarMap(False) is what sets a dome master apart from the spherical map, which uses
            ' planarMap1to1.
            TorlaBex.planarMap(False)
            TorlaBex.UndoStoreObjSelection(oldname, tscmbMeshlist.Text, True)
            TorlaBex.UndoStoreMesh(TorlaBex.CurrentMeshName)
            numResX.Value = NewCircularDomeMaster.nxValue + 1
            numResY.Value = NewCircularDomeMaster.nyValue + 1
        End If
        toolbox.MuteValueChangedEvents = False
        UpdateTextureOpacity()
    End Sub

    ''' <summary>
    ''' Same flow as AddCircularDomeMaster and the same dialog instance, but with its own title, the
    ''' CircularSphereMap mesh type and planarMap1to1 texture mapping.
    ''' </summary>
    Public Sub AddCircularSphericalMap(Optional overridedefault As Boolean = False, Optional NX As Integer = 3, Optional NY As Integer = 1)
        Dim oldname As String = TorlaBex.CurrentMeshName
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        NewCircularDomeMaster.DialogAddItem = True
        NewCircularDomeMaster.Text = "New Circular Spherical Map"
        If Not overridedefault Then
            NewCircularDomeMaster.numNX.Value = toolbox.numResX.Value
            NewCircularDomeMaster.numNY.Value = toolbox.numResY.Value
        Else
            NewCircularDomeMaster.numNX.Value = NX
            NewCircularDomeMaster.numNY.Value = NY
        End If
        toolbox.MuteValueChangedEvents = True
        If NewCircularDomeMaster.ShowDialog(toolbox) = Windows.Forms.DialogResult.OK Then
            NewCircularDomeMaster.Location = New Point(TorlaBex.Location.X + 150, 150)
            NewCircularDomeMaster.Focus()
            NewCircularDomeMaster.BringToFront()
            TorlaBex.MeshIndex += 1
            TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
            TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.CircularSphereMap)
            RefreshMeshItemList()
            MuteUpdateMeshIndexChangedUndo = True
            tscmbMeshlist.Text = TorlaBex.CurrentMeshName
            MuteUpdateMeshIndexChangedUndo = False
            TorlaBex.planarMap1to1()
            TorlaBex.UndoStoreObjSelection(oldname, tscmbMeshlist.Text, True)
            TorlaBex.UndoStoreMesh(TorlaBex.CurrentMeshName)
            numResX.Value = NewCircularDomeMaster.nxValue + 1
            numResY.Value = NewCircularDomeMaster.nyValue + 1
        End If
        toolbox.MuteValueChangedEvents = False
        UpdateTextureOpacity()
    End Sub

    ''' <summary>
    ''' Adds numCount FFD meshes from the NewGrid dialog. HideDialog applies NewGrid's current
    ''' settings without showing it, CreateFullScreenMesh presets the offset option and locks the
    ''' size and unit fields, and DoApplyUndo set to False skips the undo entries.
    ''' </summary>
    Public Sub AddMesh(Optional HideDialog As Boolean = False, Optional CreateFullScreenMesh As Boolean = False, Optional DoApplyUndo As Boolean = True)
        Dim oldname As String = TorlaBex.CurrentMeshName
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        '-----------------add grid from toolbox--------------
        NewGrid.cbxOffset.Enabled = True
        NewGrid.cmbAspect.Enabled = True
        NewGrid.cbxSize.Enabled = True
        NewGrid.numH.Enabled = False
        NewGrid.numW.Enabled = False
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.offset = True
        NewGrid.Type = NewGrid.newtypes.SingleScreen
        NewGrid.DialogAddItem = True
        NewGrid.cbxOffset.Checked = False
        NewGrid.cbxSize.Checked = False
        NewGrid.cbxUnits.Checked = False
        NewGrid.numCount.Enabled = True
        toolbox.MuteValueChangedEvents = True
        ' The full-screen preset is applied after the defaults so that it overrides them.
        If CreateFullScreenMesh Then
            NewGrid.cbxOffset.Checked = True
            NewGrid.cbxSize.Checked = False
            NewGrid.cbxUnits.Checked = False
            NewGrid.cmbAspect.Enabled = True
            NewGrid.numH.Enabled = False
            NewGrid.numW.Enabled = False
            NewGrid.numUnitX.Enabled = False
            NewGrid.numUnitY.Enabled = False
        End If
        ' Success means the dialog returned OK, or, when hidden, that Apply was run directly,
        ' which always counts as success.
        Dim gridsuccess As Boolean = False
        If Not HideDialog Then
            Dim GridResult As DialogResult = NewGrid.ShowDialog(toolbox)
            If GridResult = Windows.Forms.DialogResult.OK Then gridsuccess = True
        Else
            NewGrid.Apply()
            gridsuccess = True
        End If

        If (gridsuccess) Then

            ' Each pass takes the next index, so numCount 3 with MeshIndex 2 creates Mesh3, Mesh4
            ' and Mesh5 and leaves Mesh5 current. oldname is never updated, so every selection
            ' undo records the switch from the mesh that was current at the start. A count of 0
            ' creates nothing.
            For i As Integer = 1 To CInt(NewGrid.numCount.Value)
                TorlaBex.MeshIndex += 1
                TorlaBex.CurrentMeshName = "Mesh" & TorlaBex.MeshIndex
                TorlaBex.AddMeshListItem(TorlaBex.CurrentMeshName, TorlaBex.Meshtypes.FFDMesh)

                RefreshMeshItemList()
                MuteUpdateMeshIndexChangedUndo = True
                tscmbMeshlist.Text = TorlaBex.CurrentMeshName
                MuteUpdateMeshIndexChangedUndo = False
                TorlaBex.planarMap1to1()
                If DoApplyUndo Then
                    TorlaBex.UndoStoreObjSelection(oldname, tscmbMeshlist.Text, True)
                    TorlaBex.UndoStoreMesh(TorlaBex.CurrentMeshName)
                End If
            Next
        End If
        toolbox.MuteValueChangedEvents = False
        ' cmbAspect is hidden on every path, including cancel.
        NewGrid.cmbAspect.Hide()
        UpdateTextureOpacity()
    End Sub
    ''' <summary>
    ''' Builds a temporary full-screen FFD mesh with no dialog and no undo, then runs the lens
    ''' distortion right after AddMesh has made it current. It can export the mesh, then delete it
    ''' by the combo text, which AddMesh set to the new mesh's name.
    ''' </summary>
    Public Sub SaveLensMesh(k1 As Double, k2 As Double, k3 As Double, p1 As Double, p2 As Double, fx As Double, fy As Double, cx As Double, cy As Double, lensXOffset As Double, lensYoffset As Double, Optional exportObj As Boolean = True, Optional deletemeshafterexport As Boolean = True)
        AddMesh(True, True, False)
        TorlaBex.DoLensDistortion(k1, k2, k3, p1, p2, fx, fy, cx, cy, lensXOffset, lensYoffset)
        If exportObj Then ExportObject(TorlaBex.CurrentMeshName, "")
        If deletemeshafterexport Then DeleteObj(tscmbMeshlist.Text, -1, -1, False)
    End Sub

    ''' <summary>
    ''' The map holds two Singles per pixel, so 640x480 needs 614400 entries. k1 to k3 and p1, p2
    ''' are negated before the map is filled, while fx, fy, cx and cy pass through unchanged.
    ''' </summary>
    Public Sub UpdatePBLensMap(iWidth As Integer, iHeight As Integer, k1 As Double, k2 As Double, k3 As Double, p1 As Double, p2 As Double, fx As Double, fy As Double, cx As Double, cy As Double)
        Dim iIMGDistortionMap(iWidth * iHeight * 2 - 1) As Single
        TorlaBex.InitDistortMap(iIMGDistortionMap, iWidth, iHeight, -k1, -k2, -k3, -p1, -p2, fx, fy, cx, cy)
        Dim distortmap As New List(Of Byte)
        ' The header is written in a fixed order: an int 0, a short 1, two strings, width, height,
        ' two zero ints and then the payload size.
        distortmap.AddRange(ByteConverter.AddInt(0))
        distortmap.AddRange(ByteConverter.AddShort(1))
        distortmap.AddRange(ByteConverter.AddString("BlitBuffer"))
        distortmap.AddRange(ByteConverter.AddString("G32R32F"))
        distortmap.AddRange(ByteConverter.AddInt(iWidth))
        distortmap.AddRange(ByteConverter.AddInt(iHeight))
        distortmap.AddRange(ByteConverter.AddInt(0))
        distortmap.AddRange(ByteConverter.AddInt(0))
        ' The size field matches the payload of two four-byte Singles per pixel. For 640x480 that
        ' is 8 * 307200 = 2457600 bytes.
        distortmap.AddRange(ByteConverter.AddInt(8 * iWidth * iHeight))
        ' The payload follows the header in array order, pixel by pixel.
        For i As Integer = 0 To iIMGDistortionMap.Length - 1
            distortmap.AddRange(ByteConverter.AddFloat(iIMGDistortionMap(i)))
        Next
        Dim commands As Byte() = distortmap.ToArray()
        ' The whole header and payload go out in one call, together with the total byte count.
        PBAutomation.AutoExecuteCanvasBinaryCmd(0, 0, commands(0), commands.Length, True)
        ' References to the large buffers are dropped once the command has been sent.
        distortmap.Clear()
        distortmap = Nothing
        iIMGDistortionMap = Nothing
        commands = Nothing
    End Sub

    ''' <summary>
    ''' Invalidate repaints the view after the U flip, and changesmade marks the edit as unsaved.
    ''' </summary>
    Private Sub FlipUToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles FlipUToolStripMenuItem.Click
        TorlaBex.FlipU()
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub

    Private Sub FlipVToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles FlipVToolStripMenuItem.Click
        TorlaBex.FlipV()
        TorlaBex.Invalidate()
        TorlaBex.changesmade = True
    End Sub

    Private Sub CreateFFDMeshToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CreateFFDMeshToolStripMenuItem.Click
        ' Shows the grid dialog and records undo, unlike the hidden call SaveLensMesh makes.
        AddMesh(False, False, True)
    End Sub

    Private Sub CreateCircularDomeMasterToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles CreateCircularDomeMasterToolStripMenuItem.Click
        ' Prefills the dome master dialog with 32 by 24, and the user can still change the values
        ' before OK.
        AddCircularDomeMaster(True, 32, 24)
    End Sub

    Private Sub CircularSphericalMapToolStripMenuItem_Click_1(sender As System.Object, e As System.EventArgs) Handles CircularSphericalMapToolStripMenuItem.Click
        AddCircularSphericalMap(True, 32, 24)
    End Sub

    Private Sub TriangleToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles TriangleToolStripMenuItem.Click
        ' The shape items reuse the dome master dialog with preset NX and NY values of 3 and 1, 5
        ' and 5, or 6 and 6.
        AddCircularDomeMaster(True, 3, 1)
    End Sub

    Private Sub PentagonToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PentagonToolStripMenuItem.Click
        AddCircularDomeMaster(True, 5, 5)
    End Sub

    Private Sub HexagonToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HexagonToolStripMenuItem.Click
        AddCircularDomeMaster(True, 6, 6)
    End Sub
End Class
