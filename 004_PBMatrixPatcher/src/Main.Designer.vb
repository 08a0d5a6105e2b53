Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadPatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.SavePatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.SavePatchAsImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveMapAsImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdatePatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMapLightsReMapFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMapVideoTilesReMapFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConvertCSVToReMapFXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixtureEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadBackgroundImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearBackgroundImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.InitializeMapFromPatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InitializePatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ResizePatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.KiNetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManageSyncAddressByAdapterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.EnableKiNetSyncForSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableKiNetSyncForSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.HighQualityRenderingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectFixtureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddFixtureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RotateToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DragToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbView = New System.Windows.Forms.ToolStripComboBox()
        Me.AddArrayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuickPatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignTopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignBottomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsRightClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectFixtureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddFixtureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RotateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.DragToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.HideSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnHideAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdatePandorasBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtStartAddress = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtSubnet = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtUniverse = New System.Windows.Forms.TextBox()
        Me.cbxAutoPatch = New System.Windows.Forms.CheckBox()
        Me.btnRotate90CW = New System.Windows.Forms.Button()
        Me.btnRotate90CCW = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.WStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.HStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.XStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.YStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PatchToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PanelEdit = New System.Windows.Forms.Panel()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnprevious = New System.Windows.Forms.Button()
        Me.trvFixtures = New System.Windows.Forms.TreeView()
        Me.grpFixtureProperties = New System.Windows.Forms.GroupBox()
        Me.txtSizeH = New System.Windows.Forms.TextBox()
        Me.cbxKiSync = New System.Windows.Forms.CheckBox()
        Me.cmbDMXProtocol = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtKiNetHWPort = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtAdapter = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFixtureIP = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtAngle = New System.Windows.Forms.TextBox()
        Me.txtSizeW = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtLocY = New System.Windows.Forms.TextBox()
        Me.txtLocX = New System.Windows.Forms.TextBox()
        Me.lblVendor = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtAlias = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnApplyPatch = New System.Windows.Forms.Button()
        Me.cbxSizeLink = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbxtransparentFixtures = New System.Windows.Forms.CheckBox()
        Me.rbSize = New System.Windows.Forms.RadioButton()
        Me.rbAngle = New System.Windows.Forms.RadioButton()
        Me.rbID = New System.Windows.Forms.RadioButton()
        Me.rbLan = New System.Windows.Forms.RadioButton()
        Me.rbPatch = New System.Windows.Forms.RadioButton()
        Me.btnCenter = New System.Windows.Forms.Button()
        Me.numZoom = New System.Windows.Forms.NumericUpDown()
        Me.cbxBG = New System.Windows.Forms.CheckBox()
        Me.cbxShowGrid = New System.Windows.Forms.CheckBox()
        Me.lblPatchWidth = New System.Windows.Forms.Label()
        Me.cbxShowInfo = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtdummy = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1.SuspendLayout()
        Me.cmsRightClick.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.PanelEdit.SuspendLayout()
        Me.grpFixtureProperties.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolStripMenuItem1, Me.SelectFixtureToolStripMenuItem1, Me.AddFixtureToolStripMenuItem1, Me.MoveToolStripMenuItem1, Me.RotateToolStripMenuItem1, Me.ScaleToolStripMenuItem1, Me.DragToolStripMenuItem1, Me.cmbView, Me.AddArrayToolStripMenuItem, Me.QuickPatchToolStripMenuItem, Me.AlignVerticalToolStripMenuItem, Me.AlignHorizontalToolStripMenuItem, Me.AlignLeftToolStripMenuItem, Me.AlignRightToolStripMenuItem, Me.AlignTopToolStripMenuItem, Me.AlignBottomToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1081, 27)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.ToolStripSeparator1, Me.LoadPatchToolStripMenuItem, Me.ToolStripSeparator12, Me.SavePatchToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator14, Me.SavePatchAsImageToolStripMenuItem, Me.SaveMapAsImageToolStripMenuItem, Me.ToolStripSeparator11, Me.UpdatePatchToolStripMenuItem, Me.ToolStripSeparator4, Me.ExportMatrixToolStripMenuItem, Me.ToolStripSeparator7, Me.ExportMapToolStripMenuItem, Me.ExportMapLightsReMapFXToolStripMenuItem, Me.ExportMapVideoTilesReMapFXToolStripMenuItem, Me.ToolStripSeparator18, Me.ConvertCSVToReMapFXToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 23)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.NewToolStripMenuItem.Text = "New..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(255, 6)
        '
        'LoadPatchToolStripMenuItem
        '
        Me.LoadPatchToolStripMenuItem.Name = "LoadPatchToolStripMenuItem"
        Me.LoadPatchToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.LoadPatchToolStripMenuItem.Text = "Load Patch"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(255, 6)
        '
        'SavePatchToolStripMenuItem
        '
        Me.SavePatchToolStripMenuItem.Name = "SavePatchToolStripMenuItem"
        Me.SavePatchToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.SavePatchToolStripMenuItem.Text = "Save Patch"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save Patch As..."
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(255, 6)
        '
        'SavePatchAsImageToolStripMenuItem
        '
        Me.SavePatchAsImageToolStripMenuItem.Name = "SavePatchAsImageToolStripMenuItem"
        Me.SavePatchAsImageToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.SavePatchAsImageToolStripMenuItem.Text = "Save Patch As Image"
        '
        'SaveMapAsImageToolStripMenuItem
        '
        Me.SaveMapAsImageToolStripMenuItem.Name = "SaveMapAsImageToolStripMenuItem"
        Me.SaveMapAsImageToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.SaveMapAsImageToolStripMenuItem.Text = "Save Map as Image"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(255, 6)
        '
        'UpdatePatchToolStripMenuItem
        '
        Me.UpdatePatchToolStripMenuItem.Name = "UpdatePatchToolStripMenuItem"
        Me.UpdatePatchToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.UpdatePatchToolStripMenuItem.Text = "Update Pandoras Box"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(255, 6)
        Me.ToolStripSeparator4.Visible = False
        '
        'ExportMatrixToolStripMenuItem
        '
        Me.ExportMatrixToolStripMenuItem.Name = "ExportMatrixToolStripMenuItem"
        Me.ExportMatrixToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExportMatrixToolStripMenuItem.Text = "Export Matrix"
        Me.ExportMatrixToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(255, 6)
        '
        'ExportMapToolStripMenuItem
        '
        Me.ExportMapToolStripMenuItem.Name = "ExportMapToolStripMenuItem"
        Me.ExportMapToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExportMapToolStripMenuItem.Text = "Export Map All - ReMap FX"
        '
        'ExportMapLightsReMapFXToolStripMenuItem
        '
        Me.ExportMapLightsReMapFXToolStripMenuItem.Name = "ExportMapLightsReMapFXToolStripMenuItem"
        Me.ExportMapLightsReMapFXToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExportMapLightsReMapFXToolStripMenuItem.Text = "Export Map Lights - ReMap FX"
        '
        'ExportMapVideoTilesReMapFXToolStripMenuItem
        '
        Me.ExportMapVideoTilesReMapFXToolStripMenuItem.Name = "ExportMapVideoTilesReMapFXToolStripMenuItem"
        Me.ExportMapVideoTilesReMapFXToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExportMapVideoTilesReMapFXToolStripMenuItem.Text = "Export Map Video Tiles - ReMap FX"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(255, 6)
        '
        'ConvertCSVToReMapFXToolStripMenuItem
        '
        Me.ConvertCSVToReMapFXToolStripMenuItem.Name = "ConvertCSVToReMapFXToolStripMenuItem"
        Me.ConvertCSVToReMapFXToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ConvertCSVToReMapFXToolStripMenuItem.Text = "Convert CSV File to ReMap FX"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(255, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FixtureEditorToolStripMenuItem, Me.ToolStripSeparator8, Me.ModeToolStripMenuItem, Me.ToolStripSeparator9, Me.LoadBackgroundImageToolStripMenuItem, Me.ClearBackgroundImageToolStripMenuItem, Me.ToolStripSeparator3, Me.InitializeMapFromPatchToolStripMenuItem, Me.InitializePatchToolStripMenuItem, Me.ToolStripSeparator6, Me.ResizePatchToolStripMenuItem, Me.ToolStripSeparator16, Me.KiNetToolStripMenuItem, Me.ToolStripSeparator5, Me.HighQualityRenderingToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 23)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'FixtureEditorToolStripMenuItem
        '
        Me.FixtureEditorToolStripMenuItem.Name = "FixtureEditorToolStripMenuItem"
        Me.FixtureEditorToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.FixtureEditorToolStripMenuItem.Text = "Fixture Editor"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(212, 6)
        '
        'ModeToolStripMenuItem
        '
        Me.ModeToolStripMenuItem.CheckOnClick = True
        Me.ModeToolStripMenuItem.Name = "ModeToolStripMenuItem"
        Me.ModeToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.ModeToolStripMenuItem.Text = "Add Fixture @100% Size"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(212, 6)
        '
        'LoadBackgroundImageToolStripMenuItem
        '
        Me.LoadBackgroundImageToolStripMenuItem.Name = "LoadBackgroundImageToolStripMenuItem"
        Me.LoadBackgroundImageToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.LoadBackgroundImageToolStripMenuItem.Text = "Load Background Image"
        '
        'ClearBackgroundImageToolStripMenuItem
        '
        Me.ClearBackgroundImageToolStripMenuItem.Name = "ClearBackgroundImageToolStripMenuItem"
        Me.ClearBackgroundImageToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.ClearBackgroundImageToolStripMenuItem.Text = "Unload Background Image"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(212, 6)
        '
        'InitializeMapFromPatchToolStripMenuItem
        '
        Me.InitializeMapFromPatchToolStripMenuItem.Name = "InitializeMapFromPatchToolStripMenuItem"
        Me.InitializeMapFromPatchToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.InitializeMapFromPatchToolStripMenuItem.Text = "Initialize Map"
        '
        'InitializePatchToolStripMenuItem
        '
        Me.InitializePatchToolStripMenuItem.Name = "InitializePatchToolStripMenuItem"
        Me.InitializePatchToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.InitializePatchToolStripMenuItem.Text = "Initialize Patch"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(212, 6)
        '
        'ResizePatchToolStripMenuItem
        '
        Me.ResizePatchToolStripMenuItem.Name = "ResizePatchToolStripMenuItem"
        Me.ResizePatchToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.ResizePatchToolStripMenuItem.Text = "Resize Patch"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(212, 6)
        '
        'KiNetToolStripMenuItem
        '
        Me.KiNetToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ManageSyncAddressByAdapterToolStripMenuItem, Me.ToolStripSeparator17, Me.EnableKiNetSyncForSelectionToolStripMenuItem, Me.DisableKiNetSyncForSelectionToolStripMenuItem})
        Me.KiNetToolStripMenuItem.Name = "KiNetToolStripMenuItem"
        Me.KiNetToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.KiNetToolStripMenuItem.Text = "KiNet"
        '
        'ManageSyncAddressByAdapterToolStripMenuItem
        '
        Me.ManageSyncAddressByAdapterToolStripMenuItem.Name = "ManageSyncAddressByAdapterToolStripMenuItem"
        Me.ManageSyncAddressByAdapterToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.ManageSyncAddressByAdapterToolStripMenuItem.Text = "Manage Sync Address By Adapter"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(248, 6)
        '
        'EnableKiNetSyncForSelectionToolStripMenuItem
        '
        Me.EnableKiNetSyncForSelectionToolStripMenuItem.Name = "EnableKiNetSyncForSelectionToolStripMenuItem"
        Me.EnableKiNetSyncForSelectionToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.EnableKiNetSyncForSelectionToolStripMenuItem.Text = "Enable Sync for Selection"
        '
        'DisableKiNetSyncForSelectionToolStripMenuItem
        '
        Me.DisableKiNetSyncForSelectionToolStripMenuItem.Name = "DisableKiNetSyncForSelectionToolStripMenuItem"
        Me.DisableKiNetSyncForSelectionToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.DisableKiNetSyncForSelectionToolStripMenuItem.Text = "Disable Sync for Selection"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(212, 6)
        '
        'HighQualityRenderingToolStripMenuItem
        '
        Me.HighQualityRenderingToolStripMenuItem.Checked = True
        Me.HighQualityRenderingToolStripMenuItem.CheckOnClick = True
        Me.HighQualityRenderingToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HighQualityRenderingToolStripMenuItem.Name = "HighQualityRenderingToolStripMenuItem"
        Me.HighQualityRenderingToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.HighQualityRenderingToolStripMenuItem.Text = "High Quality Rendering"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RevToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(24, 23)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'RevToolStripMenuItem
        '
        Me.RevToolStripMenuItem.Name = "RevToolStripMenuItem"
        Me.RevToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.RevToolStripMenuItem.Text = "Rev defined in load"
        '
        'SelectFixtureToolStripMenuItem1
        '
        Me.SelectFixtureToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.arrow
        Me.SelectFixtureToolStripMenuItem1.Name = "SelectFixtureToolStripMenuItem1"
        Me.SelectFixtureToolStripMenuItem1.Size = New System.Drawing.Size(66, 23)
        Me.SelectFixtureToolStripMenuItem1.Text = "Select"
        '
        'AddFixtureToolStripMenuItem1
        '
        Me.AddFixtureToolStripMenuItem1.BackColor = System.Drawing.Color.Black
        Me.AddFixtureToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.add
        Me.AddFixtureToolStripMenuItem1.Name = "AddFixtureToolStripMenuItem1"
        Me.AddFixtureToolStripMenuItem1.Size = New System.Drawing.Size(57, 23)
        Me.AddFixtureToolStripMenuItem1.Text = "Add"
        '
        'MoveToolStripMenuItem1
        '
        Me.MoveToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.move
        Me.MoveToolStripMenuItem1.Name = "MoveToolStripMenuItem1"
        Me.MoveToolStripMenuItem1.Size = New System.Drawing.Size(65, 23)
        Me.MoveToolStripMenuItem1.Text = "Move"
        '
        'RotateToolStripMenuItem1
        '
        Me.RotateToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.rotate
        Me.RotateToolStripMenuItem1.Name = "RotateToolStripMenuItem1"
        Me.RotateToolStripMenuItem1.Size = New System.Drawing.Size(69, 23)
        Me.RotateToolStripMenuItem1.Text = "Rotate"
        '
        'ScaleToolStripMenuItem1
        '
        Me.ScaleToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.scale
        Me.ScaleToolStripMenuItem1.Name = "ScaleToolStripMenuItem1"
        Me.ScaleToolStripMenuItem1.Size = New System.Drawing.Size(62, 23)
        Me.ScaleToolStripMenuItem1.Text = "Scale"
        '
        'DragToolStripMenuItem1
        '
        Me.DragToolStripMenuItem1.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.hand
        Me.DragToolStripMenuItem1.Name = "DragToolStripMenuItem1"
        Me.DragToolStripMenuItem1.Size = New System.Drawing.Size(60, 23)
        Me.DragToolStripMenuItem1.Text = "Drag"
        '
        'cmbView
        '
        Me.cmbView.Items.AddRange(New Object() {"Patch", "Patch|Map", "Map"})
        Me.cmbView.Name = "cmbView"
        Me.cmbView.Size = New System.Drawing.Size(121, 23)
        Me.cmbView.Text = "Patch"
        '
        'AddArrayToolStripMenuItem
        '
        Me.AddArrayToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.add_array
        Me.AddArrayToolStripMenuItem.Name = "AddArrayToolStripMenuItem"
        Me.AddArrayToolStripMenuItem.Size = New System.Drawing.Size(88, 23)
        Me.AddArrayToolStripMenuItem.Text = "Add Array"
        '
        'QuickPatchToolStripMenuItem
        '
        Me.QuickPatchToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.patch
        Me.QuickPatchToolStripMenuItem.Name = "QuickPatchToolStripMenuItem"
        Me.QuickPatchToolStripMenuItem.Size = New System.Drawing.Size(99, 23)
        Me.QuickPatchToolStripMenuItem.Text = "Quick Patch"
        '
        'AlignVerticalToolStripMenuItem
        '
        Me.AlignVerticalToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignVerticalToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.V_CENTER
        Me.AlignVerticalToolStripMenuItem.Name = "AlignVerticalToolStripMenuItem"
        Me.AlignVerticalToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignVerticalToolStripMenuItem.Text = "AlignVertical"
        '
        'AlignHorizontalToolStripMenuItem
        '
        Me.AlignHorizontalToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignHorizontalToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.H_CENTER
        Me.AlignHorizontalToolStripMenuItem.Name = "AlignHorizontalToolStripMenuItem"
        Me.AlignHorizontalToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignHorizontalToolStripMenuItem.Text = "AlignHorizontal"
        '
        'AlignLeftToolStripMenuItem
        '
        Me.AlignLeftToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignLeftToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.LEFT
        Me.AlignLeftToolStripMenuItem.Name = "AlignLeftToolStripMenuItem"
        Me.AlignLeftToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignLeftToolStripMenuItem.Text = "L"
        '
        'AlignRightToolStripMenuItem
        '
        Me.AlignRightToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignRightToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.RIGHT
        Me.AlignRightToolStripMenuItem.Name = "AlignRightToolStripMenuItem"
        Me.AlignRightToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignRightToolStripMenuItem.Text = "R"
        '
        'AlignTopToolStripMenuItem
        '
        Me.AlignTopToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignTopToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.TOP
        Me.AlignTopToolStripMenuItem.Name = "AlignTopToolStripMenuItem"
        Me.AlignTopToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignTopToolStripMenuItem.Text = "T"
        '
        'AlignBottomToolStripMenuItem
        '
        Me.AlignBottomToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AlignBottomToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.BOTTOM
        Me.AlignBottomToolStripMenuItem.Name = "AlignBottomToolStripMenuItem"
        Me.AlignBottomToolStripMenuItem.Size = New System.Drawing.Size(28, 23)
        Me.AlignBottomToolStripMenuItem.Text = "B"
        '
        'cmsRightClick
        '
        Me.cmsRightClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectFixtureToolStripMenuItem, Me.AddFixtureToolStripMenuItem, Me.MoveToolStripMenuItem, Me.RotateToolStripMenuItem, Me.ScaleToolStripMenuItem, Me.ToolStripSeparator13, Me.DragToolStripMenuItem, Me.ToolStripSeparator15, Me.HideSelectionToolStripMenuItem, Me.UnHideAllToolStripMenuItem, Me.ToolStripSeparator10, Me.UpdatePandorasBoxToolStripMenuItem})
        Me.cmsRightClick.Name = "cmsRightClick"
        Me.cmsRightClick.Size = New System.Drawing.Size(187, 220)
        '
        'SelectFixtureToolStripMenuItem
        '
        Me.SelectFixtureToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.arrow
        Me.SelectFixtureToolStripMenuItem.Name = "SelectFixtureToolStripMenuItem"
        Me.SelectFixtureToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.SelectFixtureToolStripMenuItem.Text = "Select"
        '
        'AddFixtureToolStripMenuItem
        '
        Me.AddFixtureToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.add
        Me.AddFixtureToolStripMenuItem.Name = "AddFixtureToolStripMenuItem"
        Me.AddFixtureToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.AddFixtureToolStripMenuItem.Text = "Add Fixture"
        '
        'MoveToolStripMenuItem
        '
        Me.MoveToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.move
        Me.MoveToolStripMenuItem.Name = "MoveToolStripMenuItem"
        Me.MoveToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.MoveToolStripMenuItem.Text = "Move"
        '
        'RotateToolStripMenuItem
        '
        Me.RotateToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.rotate
        Me.RotateToolStripMenuItem.Name = "RotateToolStripMenuItem"
        Me.RotateToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.RotateToolStripMenuItem.Text = "Rotate"
        '
        'ScaleToolStripMenuItem
        '
        Me.ScaleToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.scale
        Me.ScaleToolStripMenuItem.Name = "ScaleToolStripMenuItem"
        Me.ScaleToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.ScaleToolStripMenuItem.Text = "Scale"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(183, 6)
        '
        'DragToolStripMenuItem
        '
        Me.DragToolStripMenuItem.Image = Global.PB_Matrix_Patcher.My.Resources.Resources.hand
        Me.DragToolStripMenuItem.Name = "DragToolStripMenuItem"
        Me.DragToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.DragToolStripMenuItem.Text = "Drag"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(183, 6)
        '
        'HideSelectionToolStripMenuItem
        '
        Me.HideSelectionToolStripMenuItem.Name = "HideSelectionToolStripMenuItem"
        Me.HideSelectionToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.HideSelectionToolStripMenuItem.Text = "Hide Selection"
        '
        'UnHideAllToolStripMenuItem
        '
        Me.UnHideAllToolStripMenuItem.Name = "UnHideAllToolStripMenuItem"
        Me.UnHideAllToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.UnHideAllToolStripMenuItem.Text = "Unhide All"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(183, 6)
        '
        'UpdatePandorasBoxToolStripMenuItem
        '
        Me.UpdatePandorasBoxToolStripMenuItem.Name = "UpdatePandorasBoxToolStripMenuItem"
        Me.UpdatePandorasBoxToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.UpdatePandorasBoxToolStripMenuItem.Text = "Update Pandoras Box"
        '
        'txtStartAddress
        '
        Me.txtStartAddress.Location = New System.Drawing.Point(86, 158)
        Me.txtStartAddress.Name = "txtStartAddress"
        Me.txtStartAddress.Size = New System.Drawing.Size(40, 20)
        Me.txtStartAddress.TabIndex = 6
        Me.txtStartAddress.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 161)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "DMX Start"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(4, 187)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Artnet Subnet"
        '
        'txtSubnet
        '
        Me.txtSubnet.Location = New System.Drawing.Point(86, 184)
        Me.txtSubnet.Name = "txtSubnet"
        Me.txtSubnet.Size = New System.Drawing.Size(40, 20)
        Me.txtSubnet.TabIndex = 7
        Me.txtSubnet.Text = "0"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 213)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "DMX Universe"
        '
        'txtUniverse
        '
        Me.txtUniverse.Location = New System.Drawing.Point(86, 210)
        Me.txtUniverse.Name = "txtUniverse"
        Me.txtUniverse.Size = New System.Drawing.Size(40, 20)
        Me.txtUniverse.TabIndex = 8
        Me.txtUniverse.Text = "0"
        '
        'cbxAutoPatch
        '
        Me.cbxAutoPatch.AutoSize = True
        Me.cbxAutoPatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxAutoPatch.Location = New System.Drawing.Point(7, 346)
        Me.cbxAutoPatch.Name = "cbxAutoPatch"
        Me.cbxAutoPatch.Size = New System.Drawing.Size(104, 18)
        Me.cbxAutoPatch.TabIndex = 14
        Me.cbxAutoPatch.Text = "Auto Increment"
        Me.cbxAutoPatch.UseVisualStyleBackColor = True
        '
        'btnRotate90CW
        '
        Me.btnRotate90CW.Location = New System.Drawing.Point(6, 230)
        Me.btnRotate90CW.Name = "btnRotate90CW"
        Me.btnRotate90CW.Size = New System.Drawing.Size(95, 23)
        Me.btnRotate90CW.TabIndex = 3
        Me.btnRotate90CW.Text = "Rotate 90° ->"
        Me.btnRotate90CW.UseVisualStyleBackColor = True
        '
        'btnRotate90CCW
        '
        Me.btnRotate90CCW.Location = New System.Drawing.Point(107, 230)
        Me.btnRotate90CCW.Name = "btnRotate90CCW"
        Me.btnRotate90CCW.Size = New System.Drawing.Size(93, 23)
        Me.btnRotate90CCW.TabIndex = 4
        Me.btnRotate90CCW.Text = "Rotate 90° <-"
        Me.btnRotate90CCW.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WStripStatusLabel, Me.HStripStatusLabel, Me.XStripStatusLabel, Me.YStripStatusLabel, Me.PatchToolStripStatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 759)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.ManagerRenderMode
        Me.StatusStrip.Size = New System.Drawing.Size(1081, 22)
        Me.StatusStrip.TabIndex = 19
        Me.StatusStrip.Text = "StatusStrip1"
        '
        'WStripStatusLabel
        '
        Me.WStripStatusLabel.Name = "WStripStatusLabel"
        Me.WStripStatusLabel.Size = New System.Drawing.Size(21, 17)
        Me.WStripStatusLabel.Text = "W:"
        '
        'HStripStatusLabel
        '
        Me.HStripStatusLabel.Name = "HStripStatusLabel"
        Me.HStripStatusLabel.Size = New System.Drawing.Size(19, 17)
        Me.HStripStatusLabel.Text = "H:"
        '
        'XStripStatusLabel
        '
        Me.XStripStatusLabel.Name = "XStripStatusLabel"
        Me.XStripStatusLabel.Size = New System.Drawing.Size(29, 17)
        Me.XStripStatusLabel.Text = "X:    "
        '
        'YStripStatusLabel
        '
        Me.YStripStatusLabel.Name = "YStripStatusLabel"
        Me.YStripStatusLabel.Size = New System.Drawing.Size(29, 17)
        Me.YStripStatusLabel.Text = "Y:    "
        '
        'PatchToolStripStatusLabel
        '
        Me.PatchToolStripStatusLabel.Name = "PatchToolStripStatusLabel"
        Me.PatchToolStripStatusLabel.Size = New System.Drawing.Size(40, 17)
        Me.PatchToolStripStatusLabel.Text = "Patch:"
        '
        'PanelEdit
        '
        Me.PanelEdit.AutoScroll = True
        Me.PanelEdit.BackColor = System.Drawing.SystemColors.Control
        Me.PanelEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelEdit.Controls.Add(Me.btnNext)
        Me.PanelEdit.Controls.Add(Me.btnprevious)
        Me.PanelEdit.Controls.Add(Me.trvFixtures)
        Me.PanelEdit.Controls.Add(Me.grpFixtureProperties)
        Me.PanelEdit.Controls.Add(Me.GroupBox1)
        Me.PanelEdit.Controls.Add(Me.Label1)
        Me.PanelEdit.Controls.Add(Me.btnRotate90CCW)
        Me.PanelEdit.Controls.Add(Me.btnRotate90CW)
        Me.PanelEdit.Controls.Add(Me.txtdummy)
        Me.PanelEdit.Location = New System.Drawing.Point(849, 30)
        Me.PanelEdit.Name = "PanelEdit"
        Me.PanelEdit.Size = New System.Drawing.Size(220, 729)
        Me.PanelEdit.TabIndex = 20
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(107, 201)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(93, 23)
        Me.btnNext.TabIndex = 2
        Me.btnNext.Text = ">>>"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnprevious
        '
        Me.btnprevious.Location = New System.Drawing.Point(6, 201)
        Me.btnprevious.Name = "btnprevious"
        Me.btnprevious.Size = New System.Drawing.Size(95, 23)
        Me.btnprevious.TabIndex = 1
        Me.btnprevious.Text = "<<<"
        Me.btnprevious.UseVisualStyleBackColor = True
        '
        'trvFixtures
        '
        Me.trvFixtures.HideSelection = False
        Me.trvFixtures.Location = New System.Drawing.Point(6, 20)
        Me.trvFixtures.Name = "trvFixtures"
        Me.trvFixtures.Size = New System.Drawing.Size(192, 175)
        Me.trvFixtures.TabIndex = 0
        '
        'grpFixtureProperties
        '
        Me.grpFixtureProperties.Controls.Add(Me.txtSizeH)
        Me.grpFixtureProperties.Controls.Add(Me.cbxKiSync)
        Me.grpFixtureProperties.Controls.Add(Me.cmbDMXProtocol)
        Me.grpFixtureProperties.Controls.Add(Me.Label18)
        Me.grpFixtureProperties.Controls.Add(Me.txtKiNetHWPort)
        Me.grpFixtureProperties.Controls.Add(Me.Label17)
        Me.grpFixtureProperties.Controls.Add(Me.txtAdapter)
        Me.grpFixtureProperties.Controls.Add(Me.Label7)
        Me.grpFixtureProperties.Controls.Add(Me.txtFixtureIP)
        Me.grpFixtureProperties.Controls.Add(Me.Label15)
        Me.grpFixtureProperties.Controls.Add(Me.Label13)
        Me.grpFixtureProperties.Controls.Add(Me.Label14)
        Me.grpFixtureProperties.Controls.Add(Me.txtAngle)
        Me.grpFixtureProperties.Controls.Add(Me.txtSizeW)
        Me.grpFixtureProperties.Controls.Add(Me.Label12)
        Me.grpFixtureProperties.Controls.Add(Me.Label9)
        Me.grpFixtureProperties.Controls.Add(Me.txtLocY)
        Me.grpFixtureProperties.Controls.Add(Me.txtLocX)
        Me.grpFixtureProperties.Controls.Add(Me.lblVendor)
        Me.grpFixtureProperties.Controls.Add(Me.Label11)
        Me.grpFixtureProperties.Controls.Add(Me.txtAlias)
        Me.grpFixtureProperties.Controls.Add(Me.Label10)
        Me.grpFixtureProperties.Controls.Add(Me.lblType)
        Me.grpFixtureProperties.Controls.Add(Me.Label8)
        Me.grpFixtureProperties.Controls.Add(Me.btnApplyPatch)
        Me.grpFixtureProperties.Controls.Add(Me.txtUniverse)
        Me.grpFixtureProperties.Controls.Add(Me.Label5)
        Me.grpFixtureProperties.Controls.Add(Me.txtStartAddress)
        Me.grpFixtureProperties.Controls.Add(Me.Label3)
        Me.grpFixtureProperties.Controls.Add(Me.Label4)
        Me.grpFixtureProperties.Controls.Add(Me.txtSubnet)
        Me.grpFixtureProperties.Controls.Add(Me.cbxAutoPatch)
        Me.grpFixtureProperties.Controls.Add(Me.cbxSizeLink)
        Me.grpFixtureProperties.Location = New System.Drawing.Point(9, 259)
        Me.grpFixtureProperties.Name = "grpFixtureProperties"
        Me.grpFixtureProperties.Size = New System.Drawing.Size(189, 382)
        Me.grpFixtureProperties.TabIndex = 5
        Me.grpFixtureProperties.TabStop = False
        Me.grpFixtureProperties.Text = "Fixture Properties - Patch"
        '
        'txtSizeH
        '
        Me.txtSizeH.Enabled = False
        Me.txtSizeH.Location = New System.Drawing.Point(143, 106)
        Me.txtSizeH.Name = "txtSizeH"
        Me.txtSizeH.Size = New System.Drawing.Size(40, 20)
        Me.txtSizeH.TabIndex = 40
        Me.txtSizeH.Text = "1"
        '
        'cbxKiSync
        '
        Me.cbxKiSync.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxKiSync.Location = New System.Drawing.Point(136, 290)
        Me.cbxKiSync.Name = "cbxKiSync"
        Me.cbxKiSync.Size = New System.Drawing.Size(50, 18)
        Me.cbxKiSync.TabIndex = 12
        Me.cbxKiSync.Text = "SYNC"
        Me.cbxKiSync.UseVisualStyleBackColor = True
        '
        'cmbDMXProtocol
        '
        Me.cmbDMXProtocol.FormattingEnabled = True
        Me.cmbDMXProtocol.Items.AddRange(New Object() {"Art-Net", "KiNet V1", "KiNet V2"})
        Me.cmbDMXProtocol.Location = New System.Drawing.Point(86, 262)
        Me.cmbDMXProtocol.Name = "cmbDMXProtocol"
        Me.cmbDMXProtocol.Size = New System.Drawing.Size(94, 21)
        Me.cmbDMXProtocol.TabIndex = 10
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(4, 265)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 37
        Me.Label18.Text = "DMX Protocol"
        '
        'txtKiNetHWPort
        '
        Me.txtKiNetHWPort.Location = New System.Drawing.Point(86, 289)
        Me.txtKiNetHWPort.Name = "txtKiNetHWPort"
        Me.txtKiNetHWPort.Size = New System.Drawing.Size(40, 20)
        Me.txtKiNetHWPort.TabIndex = 11
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(4, 292)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(55, 13)
        Me.Label17.TabIndex = 36
        Me.Label17.Text = "KiNet Port"
        '
        'txtAdapter
        '
        Me.txtAdapter.FormattingEnabled = True
        Me.txtAdapter.Items.AddRange(New Object() {"Lan", "Lan2"})
        Me.txtAdapter.Location = New System.Drawing.Point(86, 315)
        Me.txtAdapter.Name = "txtAdapter"
        Me.txtAdapter.Size = New System.Drawing.Size(94, 21)
        Me.txtAdapter.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(5, 318)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 13)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Output Adapter"
        '
        'txtFixtureIP
        '
        Me.txtFixtureIP.Location = New System.Drawing.Point(86, 236)
        Me.txtFixtureIP.Name = "txtFixtureIP"
        Me.txtFixtureIP.Size = New System.Drawing.Size(94, 20)
        Me.txtFixtureIP.TabIndex = 9
        Me.txtFixtureIP.Text = "2.255.255.255"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(129, 132)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(11, 13)
        Me.Label15.TabIndex = 30
        Me.Label15.Text = "°"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(5, 135)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(34, 13)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Angle"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(5, 109)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(63, 13)
        Me.Label14.TabIndex = 28
        Me.Label14.Text = "Size W H %"
        '
        'txtAngle
        '
        Me.txtAngle.Location = New System.Drawing.Point(86, 132)
        Me.txtAngle.Name = "txtAngle"
        Me.txtAngle.Size = New System.Drawing.Size(40, 20)
        Me.txtAngle.TabIndex = 5
        Me.txtAngle.Text = "1"
        '
        'txtSizeW
        '
        Me.txtSizeW.Location = New System.Drawing.Point(86, 106)
        Me.txtSizeW.Name = "txtSizeW"
        Me.txtSizeW.Size = New System.Drawing.Size(40, 20)
        Me.txtSizeW.TabIndex = 3
        Me.txtSizeW.Text = "1"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 83)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(65, 13)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "Location XY"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(4, 239)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(51, 13)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "Target IP"
        '
        'txtLocY
        '
        Me.txtLocY.Location = New System.Drawing.Point(143, 80)
        Me.txtLocY.Name = "txtLocY"
        Me.txtLocY.Size = New System.Drawing.Size(40, 20)
        Me.txtLocY.TabIndex = 2
        Me.txtLocY.Text = "1"
        '
        'txtLocX
        '
        Me.txtLocX.Location = New System.Drawing.Point(86, 80)
        Me.txtLocX.Name = "txtLocX"
        Me.txtLocX.Size = New System.Drawing.Size(40, 20)
        Me.txtLocX.TabIndex = 1
        Me.txtLocX.Text = "1"
        '
        'lblVendor
        '
        Me.lblVendor.AutoSize = True
        Me.lblVendor.Location = New System.Drawing.Point(83, 16)
        Me.lblVendor.Name = "lblVendor"
        Me.lblVendor.Size = New System.Drawing.Size(41, 13)
        Me.lblVendor.TabIndex = 20
        Me.lblVendor.Text = "Vendor"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 35)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(31, 13)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Type"
        '
        'txtAlias
        '
        Me.txtAlias.Location = New System.Drawing.Point(86, 54)
        Me.txtAlias.Name = "txtAlias"
        Me.txtAlias.Size = New System.Drawing.Size(97, 20)
        Me.txtAlias.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(69, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Fixture Name"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(83, 35)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(31, 13)
        Me.lblType.TabIndex = 16
        Me.lblType.Text = "Type"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(41, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "Vendor"
        '
        'btnApplyPatch
        '
        Me.btnApplyPatch.Location = New System.Drawing.Point(106, 342)
        Me.btnApplyPatch.Name = "btnApplyPatch"
        Me.btnApplyPatch.Size = New System.Drawing.Size(73, 23)
        Me.btnApplyPatch.TabIndex = 15
        Me.btnApplyPatch.Text = "Apply"
        Me.btnApplyPatch.UseVisualStyleBackColor = True
        '
        'cbxSizeLink
        '
        Me.cbxSizeLink.Checked = True
        Me.cbxSizeLink.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxSizeLink.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxSizeLink.Location = New System.Drawing.Point(128, 107)
        Me.cbxSizeLink.Name = "cbxSizeLink"
        Me.cbxSizeLink.Size = New System.Drawing.Size(22, 18)
        Me.cbxSizeLink.TabIndex = 41
        Me.cbxSizeLink.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbxtransparentFixtures)
        Me.GroupBox1.Controls.Add(Me.rbSize)
        Me.GroupBox1.Controls.Add(Me.rbAngle)
        Me.GroupBox1.Controls.Add(Me.rbID)
        Me.GroupBox1.Controls.Add(Me.rbLan)
        Me.GroupBox1.Controls.Add(Me.rbPatch)
        Me.GroupBox1.Controls.Add(Me.btnCenter)
        Me.GroupBox1.Controls.Add(Me.numZoom)
        Me.GroupBox1.Controls.Add(Me.cbxBG)
        Me.GroupBox1.Controls.Add(Me.cbxShowGrid)
        Me.GroupBox1.Controls.Add(Me.lblPatchWidth)
        Me.GroupBox1.Controls.Add(Me.cbxShowInfo)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 647)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(190, 160)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Patch Settings"
        '
        'cbxtransparentFixtures
        '
        Me.cbxtransparentFixtures.AutoSize = True
        Me.cbxtransparentFixtures.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxtransparentFixtures.Location = New System.Drawing.Point(6, 136)
        Me.cbxtransparentFixtures.Name = "cbxtransparentFixtures"
        Me.cbxtransparentFixtures.Size = New System.Drawing.Size(128, 18)
        Me.cbxtransparentFixtures.TabIndex = 11
        Me.cbxtransparentFixtures.Text = "Transparent Fixtures"
        Me.cbxtransparentFixtures.UseVisualStyleBackColor = True
        '
        'rbSize
        '
        Me.rbSize.AutoSize = True
        Me.rbSize.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSize.Location = New System.Drawing.Point(73, 111)
        Me.rbSize.Name = "rbSize"
        Me.rbSize.Size = New System.Drawing.Size(51, 18)
        Me.rbSize.TabIndex = 9
        Me.rbSize.Text = "Size"
        Me.rbSize.UseVisualStyleBackColor = True
        '
        'rbAngle
        '
        Me.rbAngle.AutoSize = True
        Me.rbAngle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbAngle.Location = New System.Drawing.Point(124, 111)
        Me.rbAngle.Name = "rbAngle"
        Me.rbAngle.Size = New System.Drawing.Size(58, 18)
        Me.rbAngle.TabIndex = 10
        Me.rbAngle.Text = "Angle"
        Me.rbAngle.UseVisualStyleBackColor = True
        '
        'rbID
        '
        Me.rbID.AutoSize = True
        Me.rbID.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbID.Location = New System.Drawing.Point(25, 111)
        Me.rbID.Name = "rbID"
        Me.rbID.Size = New System.Drawing.Size(42, 18)
        Me.rbID.TabIndex = 8
        Me.rbID.Text = "ID"
        Me.rbID.UseVisualStyleBackColor = True
        '
        'rbLan
        '
        Me.rbLan.AutoSize = True
        Me.rbLan.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbLan.Location = New System.Drawing.Point(134, 91)
        Me.rbLan.Name = "rbLan"
        Me.rbLan.Size = New System.Drawing.Size(49, 18)
        Me.rbLan.TabIndex = 7
        Me.rbLan.Text = "Lan"
        Me.rbLan.UseVisualStyleBackColor = True
        '
        'rbPatch
        '
        Me.rbPatch.AutoSize = True
        Me.rbPatch.Checked = True
        Me.rbPatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbPatch.Location = New System.Drawing.Point(81, 91)
        Me.rbPatch.Name = "rbPatch"
        Me.rbPatch.Size = New System.Drawing.Size(59, 18)
        Me.rbPatch.TabIndex = 6
        Me.rbPatch.TabStop = True
        Me.rbPatch.Text = "Patch"
        Me.rbPatch.UseVisualStyleBackColor = True
        '
        'btnCenter
        '
        Me.btnCenter.Location = New System.Drawing.Point(105, 16)
        Me.btnCenter.Name = "btnCenter"
        Me.btnCenter.Size = New System.Drawing.Size(46, 23)
        Me.btnCenter.TabIndex = 2
        Me.btnCenter.Text = "Center"
        Me.btnCenter.UseVisualStyleBackColor = True
        '
        'numZoom
        '
        Me.numZoom.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numZoom.Location = New System.Drawing.Point(48, 19)
        Me.numZoom.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.numZoom.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numZoom.Name = "numZoom"
        Me.numZoom.Size = New System.Drawing.Size(43, 20)
        Me.numZoom.TabIndex = 1
        Me.numZoom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cbxBG
        '
        Me.cbxBG.AutoSize = True
        Me.cbxBG.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxBG.Location = New System.Drawing.Point(106, 68)
        Me.cbxBG.Name = "cbxBG"
        Me.cbxBG.Size = New System.Drawing.Size(77, 18)
        Me.cbxBG.TabIndex = 4
        Me.cbxBG.Text = "Show BG"
        Me.cbxBG.UseVisualStyleBackColor = True
        '
        'cbxShowGrid
        '
        Me.cbxShowGrid.AutoSize = True
        Me.cbxShowGrid.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxShowGrid.Location = New System.Drawing.Point(6, 68)
        Me.cbxShowGrid.Name = "cbxShowGrid"
        Me.cbxShowGrid.Size = New System.Drawing.Size(106, 18)
        Me.cbxShowGrid.TabIndex = 3
        Me.cbxShowGrid.Text = "Show Pixel Grid"
        Me.cbxShowGrid.UseVisualStyleBackColor = True
        '
        'lblPatchWidth
        '
        Me.lblPatchWidth.AutoSize = True
        Me.lblPatchWidth.Location = New System.Drawing.Point(66, 47)
        Me.lblPatchWidth.Name = "lblPatchWidth"
        Me.lblPatchWidth.Size = New System.Drawing.Size(34, 13)
        Me.lblPatchWidth.TabIndex = 5
        Me.lblPatchWidth.Text = "Value"
        '
        'cbxShowInfo
        '
        Me.cbxShowInfo.AutoSize = True
        Me.cbxShowInfo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxShowInfo.Location = New System.Drawing.Point(6, 92)
        Me.cbxShowInfo.Name = "cbxShowInfo"
        Me.cbxShowInfo.Size = New System.Drawing.Size(80, 18)
        Me.cbxShowInfo.TabIndex = 5
        Me.cbxShowInfo.Text = "Show Info"
        Me.cbxShowInfo.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 47)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Patch Size:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(34, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Zoom"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Fixture Library:"
        '
        'txtdummy
        '
        Me.txtdummy.Font = New System.Drawing.Font("Microsoft Sans Serif", 2.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtdummy.Location = New System.Drawing.Point(13, 242)
        Me.txtdummy.Name = "txtdummy"
        Me.txtdummy.Size = New System.Drawing.Size(13, 11)
        Me.txtdummy.TabIndex = 22
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(132, 169)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(219, 204)
        Me.Panel1.TabIndex = 21
        Me.Panel1.TabStop = False
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(1081, 781)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PanelEdit)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Pandoras Box Matrix Patcher"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.cmsRightClick.ResumeLayout(False)
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.PanelEdit.ResumeLayout(False)
        Me.PanelEdit.PerformLayout()
        Me.grpFixtureProperties.ResumeLayout(False)
        Me.grpFixtureProperties.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadPatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SavePatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportMatrixToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FixtureEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtStartAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSubnet As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtUniverse As System.Windows.Forms.TextBox
    Friend WithEvents cbxAutoPatch As System.Windows.Forms.CheckBox
    Friend WithEvents btnRotate90CW As System.Windows.Forms.Button
    Friend WithEvents btnRotate90CCW As System.Windows.Forms.Button
    Friend WithEvents XStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents YStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PanelEdit As System.Windows.Forms.Panel
    Friend WithEvents WStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents HStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents grpFixtureProperties As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbxShowInfo As System.Windows.Forms.CheckBox
    Friend WithEvents btnApplyPatch As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PatchToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents txtdummy As System.Windows.Forms.TextBox
    Friend WithEvents lblPatchWidth As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents RevToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cbxBG As System.Windows.Forms.CheckBox
    Friend WithEvents trvFixtures As System.Windows.Forms.TreeView
    Friend WithEvents cmsRightClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbxShowGrid As System.Windows.Forms.CheckBox
    Friend WithEvents AddFixtureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtAlias As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblVendor As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtAngle As System.Windows.Forms.TextBox
    Friend WithEvents txtSizeW As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtLocY As System.Windows.Forms.TextBox
    Friend WithEvents txtLocX As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents DragToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents numZoom As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnprevious As System.Windows.Forms.Button
    Friend WithEvents btnCenter As System.Windows.Forms.Button
    Friend WithEvents AddFixtureToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotateToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DragToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmbView As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InitializeMapFromPatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtFixtureIP As System.Windows.Forms.TextBox
    Friend WithEvents AddArrayToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtAdapter As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UpdatePandorasBoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UpdatePatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadBackgroundImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResizePatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel1 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SavePatchAsImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbPatch As System.Windows.Forms.RadioButton
    Friend WithEvents rbLan As System.Windows.Forms.RadioButton
    Friend WithEvents QuickPatchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
