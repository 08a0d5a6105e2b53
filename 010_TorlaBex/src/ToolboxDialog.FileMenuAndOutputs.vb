' Runs the toolbox dialog's resolution change, keyboard shortcuts, startup setup and File/Window
' menus. The menus load and save settings files with a recent-files submenu, export meshes as
' DirectX .x files or morph data, and move the main TorlaBex form between output layouts. Most
' state lives on the TorlaBex form (current mesh name, MeshCol, the OutP grid, export flags), and
' these handlers read and change it directly. Before a save or a full export, UpdateMeshListItem
' and UpdateCurrentWarpItem are called on the current mesh so the collections hold its latest
' edits. Exports that loop over objects switch TorlaBex to each one with SwitchObj and switch back
' to the starting object afterwards.
Option Explicit On
Imports System.Drawing.Bitmap

Partial Public Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Changing the vertical resolution rebuilds the whole output grid. The global ResolutionY and
    ''' the current MeshItem both get the new value, and every point's offsets and UV are reset to a
    ''' regular grid. Nothing happens while MuteValueChangedEvents is True, so code that sets
    ''' numResY itself can set that flag to skip this rebuild.
    ''' </summary>
    Private Sub numResY_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numResY.ValueChanged
        If MuteValueChangedEvents = False Then
            ' The undo buffer is initialised and the change flags are raised before any grid data
            ' is touched.
            TorlaBex.InitUndoBuffer()
            TorlaBex.changesmade = True
            TorlaBex.exitwithsave = True
            TorlaBex.deselectOutP()
            TorlaBex.ResolutionY = numResY.Value

            ' The current mesh is looked up by name, so a name missing from MeshCol only updates
            ' the global resolution.
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).ResolutionY = numResY.Value

            ' The output is told the new size only while connected, and the current numResX value
            ' is passed with it.
            If TorlaBex.isConnected Then TorlaBex.UpdateOutPResolution(numResX.Value, numResY.Value)
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                ' Dome master and sphere map meshes get their type-specific init here, before the
                ' grid reset below.
                Select Case CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Type
                    Case TorlaBex.Meshtypes.CircularDomeMaster
                        TorlaBex.initCircularDomeMaster()
                    Case TorlaBex.Meshtypes.CircularSphereMap
                        TorlaBex.initCircularSphericalMap()
                End Select
            End If

            ' Both loops run inclusive of the resolution, so the grid has
            ' (ResolutionX+1)*(ResolutionY+1) points. Example: with ResolutionX = 4 and
            ' ResolutionY = 4, point X = 2, Y = 1 gets u = 2/4 = 0.5 and v = 1 - 1/4 = 0.75.
            For X As Integer = 0 To TorlaBex.ResolutionX
                For Y As Integer = 0 To TorlaBex.ResolutionY
                    TorlaBex.OutP(X, Y).xoffset = 0
                    TorlaBex.OutP(X, Y).yoffset = 0
                    TorlaBex.OutP(X, Y).zoffset = 0
                    TorlaBex.OutP(X, Y).u = (X * 1) / TorlaBex.ResolutionX
                    ' v is flipped so row Y = 0 maps to v = 1 and the last row maps to v = 0.
                    TorlaBex.OutP(X, Y).v = 1 - (Y * 1) / TorlaBex.ResolutionY
                    TorlaBex.OutP(X, Y).uoffset = 0
                    TorlaBex.OutP(X, Y).voffset = 0
                    ' Each reset point is pushed to the connected output one at a time.
                    If TorlaBex.isConnected Then TorlaBex.UpdateOutP(X, Y, 0, 0)
                    ' The same reset is mirrored into the current MeshItem's own OutP array, field
                    ' by field, so the stored mesh matches the global grid.
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).xoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).yoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).zoffset = 0

                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).u = (X * 1) / TorlaBex.ResolutionX
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).v = 1 - (Y * 1) / TorlaBex.ResolutionY
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).uoffset = 0
                    If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).OutP(X, Y).voffset = 0

                Next Y
            Next X
            ' These mappings run after the reset, so for these two types they act on the freshly
            ' regular grid.
            If TorlaBex.MeshCol.Contains(TorlaBex.CurrentMeshName) Then
                Select Case CType(TorlaBex.MeshCol(TorlaBex.CurrentMeshName), MeshItem).Type
                    Case TorlaBex.Meshtypes.CircularDomeMaster
                        TorlaBex.planarMap(True)
                    Case TorlaBex.Meshtypes.CircularSphereMap
                        TorlaBex.planarMap1to1()
                End Select
            End If
            ' The view is redrawn and the texture refreshed only after all points are final.
            TorlaBex.Invalidate()
            TorlaBex.UpdateTexture()
        End If

    End Sub

    ''' <summary>
    ''' H hides both the toolbox and RemoteList. Escape raises StopExporting for code that polls it
    ''' and puts the dialog back into an interactive state. Ctrl+Z and Ctrl+Y map to Undo and Redo.
    ''' </summary>
    Private Sub toolbox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.H
                Me.Hide()
                RemoteList.Hide()
            Case Windows.Forms.Keys.Escape
                TorlaBex.StopExporting = True
                TabControl1.Enabled = True
                MenuStrip1.Enabled = True
                ToolStrip1.Enabled = True
                ProgressBar1.Visible = False
                Panel1.SendToBack()
            Case Windows.Forms.Keys.ControlKey
                ' Only the press is recorded here; this handler never clears ctrlIsPressed.
                TorlaBex.ctrlIsPressed = True
            Case Windows.Forms.Keys.Z
                If e.Control = True Then
                    TorlaBex.Undo()
                End If
            Case Windows.Forms.Keys.Y
                If e.Control = True Then
                    TorlaBex.Redo()
                End If
        End Select
    End Sub

#Region "Menu"

    '________________Initialisiere__________________

    Private Sub toolbox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the form's direct child controls are hidden; controls nested inside them keep their
        ' own Visible value.
        For Each ctl As Windows.Forms.Control In Controls
            ctl.Visible = False
        Next
        TorlaBex.LoadVideoInputDevices()
        ' "None" is always entry 0, so selecting index 0 when devices exist selects "None" rather
        ' than the first device.
        cmbVideoInput.Items.Add("None")
        cmbVideoInput.Items.AddRange(TorlaBex.VideoInputDevices)
        If TorlaBex.VideoInputDevices.Length > 0 Then
            cmbVideoInput.SelectedIndex = 0
        End If

        ' The mask canvas is sized to match the TorlaBex form's current client size.
        MaskCanvas.ICMask.Width = TorlaBex.Width
        MaskCanvas.ICMask.Height = TorlaBex.Height

        RevToolStripMenuItem.Text = "Rev: " & TorlaBex.Rev

        LoadLastSettingsToolStripMenuItem.Checked = My.Settings.LoadLastSetting
        UpdateLastFileList()
        ' Four tab pages and the video input controls are taken out of the UI at startup, and soft
        ' selection is shown.
        TabControl1.TabPages.Remove(TabPage8)
        TabControl1.TabPages.Remove(TabPage7)
        TabControl1.TabPages.Remove(TabPage1)
        TabControl1.TabPages.Remove(TabPage6)
        btnVideoInput.Hide()
        cmbVideoInput.Hide()
        cbxFlipH.Hide()
        cbxFlipV.Hide()
        cbxSoftSelection.Show()
        numSoftSelectionRange.Show()
        ' The Z toolbar button is only offered when TorlaBex is in 3D warp mode.
        If My.Forms.TorlaBex.isWarp3D = False Then
            Z_ToolStripButton.Visible = False
        End If
    End Sub
    Private Sub toolbox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub LoadSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadSettingsToolStripMenuItem.Click
        ' loadsettings returns the loaded path, or an empty string when nothing was loaded. In
        ' that case the recent list, title and undo state stay unchanged.
        Dim FileName As String = loadSettings.loadsettings()
        If FileName <> "" Then
            m_lastloadedfiles.Add(FileName)
            UpdateLastFileList()
            m_lastSelectedFileName = FileName
            UpdateMeText()
            ' Undo is re-initialised after a load so undo cannot step back into the previous
            ' project.
            TorlaBex.UndoInit()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the recent-projects submenu from m_lastloadedfiles. Old handlers are removed before
    ''' Clear so discarded items do not stay wired to LastFileOpen_Click. The item shows only the
    ''' file name, and Tag keeps the full path that LastFileOpen_Click loads. If GetFiles returns
    ''' Nothing, the submenu is left empty.
    ''' </summary>
    Private Sub UpdateLastFileList()
        For Each item As ToolStripMenuItem In LastProjectsToolStripMenuItem.DropDownItems
            RemoveHandler item.Click, AddressOf LastFileOpen_Click
        Next
        LastProjectsToolStripMenuItem.DropDownItems.Clear()
        Dim files() As String = m_lastloadedfiles.GetFiles
        If files IsNot Nothing Then
            For cnt As Integer = 0 To files.Count - 1S
                Dim item As New ToolStripMenuItem
                item.Text = System.IO.Path.GetFileName(files(cnt))
                item.Tag = files(cnt)
                AddHandler item.Click, AddressOf LastFileOpen_Click
                LastProjectsToolStripMenuItem.DropDownItems.Add(item)
            Next
        End If
    End Sub
    Private Sub LastFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim File As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The full path comes from the clicked item's Tag, set in UpdateLastFileList.
        loadSettings.LoadSettinglfile(File.Tag, False)
        ' The opened file is added again so the list reflects the latest open, and the menu is
        ' rebuilt to match.
        m_lastloadedfiles.Add(File.Tag)
        UpdateLastFileList()
    End Sub

    Private Sub SaveSettingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveSettingToolStripMenuItem.Click
        SaveAs()
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        If loadSettings.LastLoadedFileName = "" Then
            SaveAs()
            Exit Sub
        End If

        Save()
    End Sub
    ''' <summary>
    ''' With no remembered file name, Save falls through to SaveAs so the user picks a path.
    ''' Otherwise it writes straight over LastLoadedFileName.
    ''' </summary>
    Public Sub Save()
        If loadSettings.LastLoadedFileName = "" Then
            SaveAs()
            Exit Sub
        End If

        ' The current mesh's live state is copied into the mesh and warp collections first; saving
        ' without this would write stale data for the active object.
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        Dim FileNameToSave As String = loadSettings.LastLoadedFileName
        Dim FileName As String = ""
        saveSettings.savesettings(FileNameToSave, FileName)
    End Sub

    Public Sub SaveAs()
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        Dim FileName As String = ""
        ' savesettings returns True on success, and FileName is read after the call for the path
        ' that was written. An empty FileName after success skips the recent-list and title
        ' updates.
        If saveSettings.savesettings("", FileName) = True Then
            ' From here on, a plain Save writes to the path held in My.Settings.LoadLastPath.
            loadSettings.LastLoadedFileName = My.Settings.LoadLastPath
            If FileName <> "" Then
                m_lastloadedfiles.Add(FileName)
                UpdateLastFileList()
                m_lastSelectedFileName = FileName
                UpdateMeText()
            End If
        End If
    End Sub


    Private Sub ExportAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportAllToolStripMenuItem.Click
        TorlaBex.UpdateMeshListItem(TorlaBex.CurrentMeshName)
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        ' The file name is cleared so the dialog does not offer the previous export's name.
        TorlaBex.sfile.FileName = ""
        TorlaBex.sfile.Filter = "DirectX files(*.x)|*.x"
        If TorlaBex.sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then

            TorlaBex.CurrentSavePath = TorlaBex.sfile.FileName.ToString
            Dim SaveFileName As String = TorlaBex.sfile.FileName.ToString
            ExportAllObj(SaveFileName, True)
        End If

    End Sub
    ''' <summary>
    ''' Exports every object in MeshCol into a single .x file. Each object is written to a temporary
    ''' tmp_N.x, and mergeDxFiles then combines the list into SaveFileName. NotifyPB is passed
    ''' through to the merge step.
    ''' </summary>
    Public Sub ExportAllObj(ByVal SaveFileName As String, Optional ByVal NotifyPB As Boolean = True)

        Dim currentDir As New System.IO.DirectoryInfo(Application.StartupPath)

        ' Files in the startup folder whose name contains "tmp_" are deleted before and after, so
        ' leftovers from an earlier run cannot be merged in.
        For Each tmpfile As System.IO.FileInfo In currentDir.GetFiles
            If tmpfile.Name.Contains("tmp_") Then System.IO.File.Delete(tmpfile.FullName)
        Next

        Dim fileNames As String = ""

        Dim Item As Integer = 1
        Dim firstobject As String = TorlaBex.CurrentMeshName

        ' "Mesh" and "3d" are matched as substrings of the object name. A name containing both
        ' runs both preparations, and a name with neither is still written with whatever point
        ' data is current.
        For Each obj As MeshItem In TorlaBex.MeshCol

            TorlaBex.SwitchObj(obj.Name)

            If obj.Name.Contains("Mesh") Then

                TorlaBex.DxNormals = Nothing
                TorlaBex.DxNormalsIndices = Nothing
                TorlaBex.BypassZoomTexture = False
                TorlaBex.generatePointsLocalMesh(True)
                TorlaBex.generateFaces()
                TorlaBex.generateUV(True)
                TorlaBex.BypassZoomTexture = False

            End If

            If obj.Name.Contains("3d") Then
                TorlaBex.DxNormalsIndices = Nothing
                TorlaBex.Convert3DWarpToDXPoints(obj.Name)
            End If

            ' N counts from 1 in MeshCol order, and every name is followed by "|" for the split
            ' below.
            Call dxFilewrite.generateDXFile("tmp_" & Item & ".x", False)
            fileNames = fileNames & "tmp_" & Item & ".x|"
            Item = Item + 1
        Next

        ' The last object's edits are flushed before switching back to the object that was current
        ' when the export began.
        TorlaBex.UpdateCurrentWarpItem(TorlaBex.CurrentMeshName)
        TorlaBex.SwitchObj(firstobject)
        Dim splitnames() As String = fileNames.Split("|")
        ' The trailing "|" leaves an empty last element, and this drops it. Two objects give
        ' "tmp_1.x|tmp_2.x|", which splits into 3 elements and is cut to 2. An empty MeshCol gives
        ' "", which splits into one element and is cut to an empty array.
        ReDim Preserve splitnames(splitnames.Length - 2)

        mergeDxFiles.ExportMergeAllDx(SaveFileName, splitnames, NotifyPB)

        For Each tmpfile As System.IO.FileInfo In currentDir.GetFiles
            If tmpfile.Name.Contains("tmp_") Then System.IO.File.Delete(tmpfile.FullName)
        Next

    End Sub

    ''' <summary>
    ''' generateIndexXFile is switched on only around the write and switched off after it, so later
    ''' exports produce normal .x files. "3d" objects use the morph-target point conversion and pass
    ''' True as the second argument.
    ''' </summary>
    Private Sub ExportMorphIndexToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMorphIndexToolStripMenuItem.Click
        If TorlaBex.CurrentMeshName.Contains("Mesh") Then
            TorlaBex.DxNormals = Nothing
            TorlaBex.BypassZoomTexture = False
            TorlaBex.generatePointsLocalMesh(True)
            TorlaBex.generateFaces()
            TorlaBex.generateUV(True)
            dxFilewrite.generateIndexXFile = True
            dxFilewrite.generateDXFile("", False)
            dxFilewrite.generateIndexXFile = False
            TorlaBex.BypassZoomTexture = False
        End If
        If TorlaBex.CurrentMeshName.Contains("3d") Then
            dxFilewrite.generateIndexXFile = True
            TorlaBex.Convert3DWarpToDXPointsForMorphTarget()
            dxFilewrite.generateDXFile("", True)
            dxFilewrite.generateIndexXFile = False
        End If
    End Sub


    ''' <summary>
    ''' Available only for "Mesh" or "3d" objects. The chosen .png path is remembered as
    ''' CurrentSavePath and, after export, handed to PBAutomation.AutoAddContentFromLocalNodeW.
    ''' </summary>
    Private Sub ExportMorphTargetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMorphTargetToolStripMenuItem.Click
        If TorlaBex.CurrentMeshName.Contains("Mesh") = True Or TorlaBex.CurrentMeshName.Contains("3d") = True Then
            TorlaBex.sfile.Filter = "Morph Target Files(*.png)|*.png"
            TorlaBex.sfile.FileName = ""
            If TorlaBex.sfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                TorlaBex.CurrentSavePath = TorlaBex.sfile.FileName.ToString
                If TorlaBex.CurrentMeshName.Contains("Mesh") Then SolvoTo.ExportMorph(TorlaBex.sfile.FileName.ToString, False)
                If TorlaBex.CurrentMeshName.Contains("3d") Then
                    ' "3d" objects need their warp converted to DX points before ExportMorph can
                    ' write them.
                    TorlaBex.Convert3DWarpToDXPointsForMorphTarget()
                    SolvoTo.ExportMorph(TorlaBex.sfile.FileName.ToString, True)
                End If
                PBAutomation.AutoAddContentFromLocalNodeW(TorlaBex.sfile.FileName.ToString)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes a single object to filename, preparing geometry by name type the same way
    ''' ExportAllObj does. It is shared by the UV-offset export and the one-file-per-object export.
    ''' Unlike ExportAllObj, the 3D conversion here is given an empty name.
    ''' </summary>
    Private Sub ExportObject(ByVal Name As String, Optional ByVal filename As String = "")
        If Name.Contains("Mesh") Then
            TorlaBex.DxNormals = Nothing
            TorlaBex.BypassZoomTexture = False
            TorlaBex.generatePointsLocalMesh(True)
            TorlaBex.generateFaces()
            TorlaBex.generateUV(True)
            dxFilewrite.generateDXFile(filename, False)
            TorlaBex.BypassZoomTexture = False
        End If
        If Name.Contains("3d") Then
            TorlaBex.Convert3DWarpToDXPoints("")
            dxFilewrite.generateDXFile(filename, False)
        End If
    End Sub

    Private Sub ExportMeshUVOffsetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMeshUVOffsetToolStripMenuItem.Click
        ExportObject((TorlaBex.CurrentMeshName), "")
    End Sub

    Private Sub ExportAllObjectsAsSingleFilesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportAllObjectsAsSingleFilesToolStripMenuItem.Click
        If TorlaBex.MeshCol.Count > 0 Then
            Dim FileName As String = ""
            Dim SaveFileName As String = ""
            If TorlaBex.bfolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
                TorlaBex.CurrentSavePath = TorlaBex.bfolder.SelectedPath
                FileName = TorlaBex.bfolder.SelectedPath
                Dim firstobject As String = TorlaBex.CurrentMeshName

                ' Objects are taken from the toolbar mesh list, not from MeshCol, and each becomes
                ' the current mesh before it is written to <folder>\<name>.x.
                For Each Item As String In tscmbMeshlist.Items
                    TorlaBex.SwitchObj(Item)
                    TorlaBex.CurrentMeshName = Item
                    SaveFileName = FileName & "\" & Item & ".x"
                    ExportObject(Item, SaveFileName)
                Next

                ' After the loop the starting object is restored, as in ExportAllObj.
                TorlaBex.SwitchObj(firstobject)

            End If
        End If
    End Sub

    Private Sub ExportMeshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportMeshToolStripMenuItem.Click
        TorlaBex.DxNormals = Nothing
        ' Only this export bypasses the zoom texture while the UVs are generated. The flag is set
        ' back to False afterwards so other exports and the view keep the zoom texture.
        TorlaBex.BypassZoomTexture = True
        TorlaBex.generatePointsLocalMesh(True)
        TorlaBex.generateFaces()
        TorlaBex.generateUV(True)
        dxFilewrite.generateDXFile("", False)
        TorlaBex.BypassZoomTexture = False
    End Sub

    Private Sub MinimizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinimizeToolStripMenuItem.Click
        TorlaBex.WindowState = FormWindowState.Minimized
        ' The main window is minimized and also left without a border.
        TorlaBex.FormBorderStyle = FormBorderStyle.None
    End Sub

    Private Sub FullScreenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullScreenToolStripMenuItem.Click
        TorlaBex.WindowState = FormWindowState.Normal
        ' The window is resized to the warp output size, WarpWidth by WarpHeight.
        TorlaBex.Size = New System.Drawing.Size(TorlaBex.WarpWidth, TorlaBex.WarpHeight)
        UpdateMeText()
    End Sub

    ''' <summary>
    ''' Each layout item follows the same pattern. TorlaBex moves itself to the chosen output, the
    ''' toolbox is placed 100 pixels right of the main window's left edge at y = 100, and the mesh
    ''' list and title are refreshed for the new layout.
    ''' </summary>
    Private Sub ThirdOutputToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThirdOutputToolStripMenuItem.Click
        TorlaBex.MeToThirdOutput()
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub
    Private Sub SecondaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondaryToolStripMenuItem.Click
        TorlaBex.MeToSecondary()
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub
    Private Sub PrimaryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrimaryToolStripMenuItem.Click
        TorlaBex.MeToPrimary()
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub StretchLeftToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StretchLeftToolStripMenuItem.Click
        ' The stretch, quad and triple layouts all pass True to their MeTo call, while primary,
        ' secondary and third output take no argument.
        TorlaBex.MeToLeft(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub StretchRightToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StretchRightToolStripMenuItem.Click
        TorlaBex.MeToRight(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub QuadOutput1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadOutput1ToolStripMenuItem.Click
        TorlaBex.MeToQ1(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub
    Private Sub QuadOutput2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadOutput2ToolStripMenuItem.Click
        TorlaBex.MeToQ2(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub QuadOutput3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadOutput3ToolStripMenuItem.Click
        TorlaBex.MeToQ3(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub QuadOutput4ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuadOutput4ToolStripMenuItem.Click
        TorlaBex.MeToQ4(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub TrippleOutput1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrippleOutput1ToolStripMenuItem.Click
        TorlaBex.MeToTripple1(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub TrippleOutput2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrippleOutput2ToolStripMenuItem.Click
        TorlaBex.MeToTripple2(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub TrippleOutput3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrippleOutput3ToolStripMenuItem.Click
        TorlaBex.MeToTripple3(True)
        Me.Location = New Point(TorlaBex.Location.X + 100, 100)
        RefreshMeshList()
        UpdateMeText()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Exiting is delegated to ExitWarper.
        ExitWarper()
    End Sub

#End Region

End Class
