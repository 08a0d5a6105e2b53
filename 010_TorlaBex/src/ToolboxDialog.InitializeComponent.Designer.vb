Partial Class ToolboxDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cbxFFD = New System.Windows.Forms.CheckBox()
        Me.cbxMesh = New System.Windows.Forms.CheckBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSettingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinimizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRed = New System.Windows.Forms.Button()
        Me.btnGreen = New System.Windows.Forms.Button()
        Me.btnBlue = New System.Windows.Forms.Button()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btBlack = New System.Windows.Forms.Button()
        Me.btnWhite = New System.Windows.Forms.Button()
        Me.btnGridCol = New System.Windows.Forms.Button()
        Me.btnBGCol = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.numID = New System.Windows.Forms.NumericUpDown()
        Me.cbxScreenID = New System.Windows.Forms.CheckBox()
        Me.cbxIP = New System.Windows.Forms.CheckBox()
        Me.numPrecision = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbxBorder = New System.Windows.Forms.CheckBox()
        Me.btnWireframe = New System.Windows.Forms.Button()
        Me.btnLoadTexture = New System.Windows.Forms.Button()
        Me.btnDefaultTexture = New System.Windows.Forms.Button()
        Me.cbxInvX = New System.Windows.Forms.CheckBox()
        Me.cbxInvY = New System.Windows.Forms.CheckBox()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoteServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartRemoteWarperToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.JoinSessionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.MoveToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.RotateToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ScaleToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ZoomToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.FloodFillToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RubberToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.PanToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.btnTextured = New System.Windows.Forms.Button()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnWhiteMask = New System.Windows.Forms.Button()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.SolidCircleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SoftCircleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SolidSquareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SoftSquareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PaintToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.btnInvMask = New System.Windows.Forms.Button()
        Me.btnMaskblack = New System.Windows.Forms.Button()
        Me.UndoToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.RedoToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.StartPrimaryOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartSecondaryOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.picNetStat = New System.Windows.Forms.PictureBox()
        Me.LeaveSessionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ScanNetworkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowRemoteMemberToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton13 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton14 = New System.Windows.Forms.ToolStripButton()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommandToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ActivateAllVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscmbMeshlist = New System.Windows.Forms.ToolStripComboBox()
        Me.NewTemplateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DualHeadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrippleHeadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadOutput1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadOutput2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadOutput3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuadOutput4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrippleOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrippleOutput1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrippleOutput2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrippleOutput3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowCameraFrameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NoneToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.X480ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X600ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X768ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X720ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1024ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1200ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportCameraLookupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVideoInput = New System.Windows.Forms.Button()
        Me.X1080ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbVideoInput = New System.Windows.Forms.ComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblExportLookupInfo = New System.Windows.Forms.Label()
        Me.lblinfo = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.numCamX = New System.Windows.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.numCamY = New System.Windows.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.numCamZ = New System.Windows.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.numCamFOV = New System.Windows.Forms.NumericUpDown()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.cbxEnableArtnet = New System.Windows.Forms.CheckBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.numArtStart = New System.Windows.Forms.NumericUpDown()
        Me.cbxNatNet = New System.Windows.Forms.CheckBox()
        Me.lblMotionPrediction = New System.Windows.Forms.Label()
        Me.numMotionPrediction = New System.Windows.Forms.NumericUpDown()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.numArtSubnet = New System.Windows.Forms.NumericUpDown()
        Me.numArtUniverse = New System.Windows.Forms.NumericUpDown()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.LoadLastSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.cbxBG = New System.Windows.Forms.CheckBox()
        Me.btnLoadBG = New System.Windows.Forms.Button()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.ApplyPlanarMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Apply11MapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.PlanarMappingModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.numLookX = New System.Windows.Forms.NumericUpDown()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.numLookY = New System.Windows.Forms.NumericUpDown()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.numLookZ = New System.Windows.Forms.NumericUpDown()
        Me.btnCamDefault = New System.Windows.Forms.Button()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.numSoftSelectionRange = New System.Windows.Forms.NumericUpDown()
        Me.cbxSoftSelection = New System.Windows.Forms.CheckBox()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.Import3dsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripButton15 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.AdvancedModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Y_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Z_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.cbxShow3DMarker = New System.Windows.Forms.CheckBox()
        Me.cmbMarker = New System.Windows.Forms.ComboBox()
        Me.btnDeleteMarker = New System.Windows.Forms.Button()
        Me.btnAddMarker = New System.Windows.Forms.Button()
        Me.btnPBCamUpdate = New System.Windows.Forms.Button()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.numPBCamSite = New System.Windows.Forms.NumericUpDown()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.numPBCamDevice = New System.Windows.Forms.NumericUpDown()
        Me.X832ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UVToolStripButton16 = New System.Windows.Forms.ToolStripButton()
        Me.numLens = New System.Windows.Forms.NumericUpDown()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.ToolStripSeparator31 = New System.Windows.Forms.ToolStripSeparator()
        Me.Apply11ToAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyPlanarMapToAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlanarMapToBoundsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyPlanarMapToBoundsToAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCalc = New System.Windows.Forms.Button()
        Me.numCamRoll = New System.Windows.Forms.NumericUpDown()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.numCamFar = New System.Windows.Forms.NumericUpDown()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.numCamNear = New System.Windows.Forms.NumericUpDown()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.numCamAspect = New System.Windows.Forms.NumericUpDown()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.numLensX = New System.Windows.Forms.NumericUpDown()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.numLensY = New System.Windows.Forms.NumericUpDown()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cbxMouseFineMode = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnMarkerCol = New System.Windows.Forms.Button()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.numMarkerZ = New System.Windows.Forms.NumericUpDown()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.numMarkerY = New System.Windows.Forms.NumericUpDown()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.numMarkerX = New System.Windows.Forms.NumericUpDown()
        Me.ToolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.numMarkerRadius = New System.Windows.Forms.NumericUpDown()
        Me.MarkersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.CreateTestMarker1x1x1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteAllMarkersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator33 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.MappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyCylindricalMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplySphericalMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportUVTemplateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MeshAddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MeshDeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tscmbCamList = New System.Windows.Forms.ToolStripComboBox()
        Me.AddCamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.numOpacity = New System.Windows.Forms.NumericUpDown()
        Me.DuplicateMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator()
        Me.cbxSwapXY = New System.Windows.Forms.CheckBox()
        Me.cbxShowMarkerIDs = New System.Windows.Forms.CheckBox()
        Me.cbxMarkerOverlay = New System.Windows.Forms.CheckBox()
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbxBounds = New System.Windows.Forms.CheckBox()
        Me.cbxVertex = New System.Windows.Forms.CheckBox()
        Me.cbxBackFaceSelection = New System.Windows.Forms.CheckBox()
        Me.cbxGrid = New System.Windows.Forms.CheckBox()
        Me.cbxOrigin = New System.Windows.Forms.CheckBox()
        Me.cbxGizmo = New System.Windows.Forms.CheckBox()
        Me.btnMarkerSnapToVertex = New System.Windows.Forms.Button()
        Me.btnCalibrateMarker = New System.Windows.Forms.Button()
        Me.btnDeleteAllMarkers = New System.Windows.Forms.Button()
        Me.btnVertexSel = New System.Windows.Forms.Button()
        Me.btnSoftSelCol = New System.Windows.Forms.Button()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.btnSnapToSelectedVertex = New System.Windows.Forms.Button()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numZ = New System.Windows.Forms.NumericUpDown()
        Me.numAspect = New System.Windows.Forms.NumericUpDown()
        Me.btnRstOffset = New System.Windows.Forms.Button()
        Me.btnRstZoom = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.numYOff = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.numXOff = New System.Windows.Forms.NumericUpDown()
        Me.numZoom = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numResX = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numResY = New System.Windows.Forms.NumericUpDown()
        Me.cbxFOVReCall = New System.Windows.Forms.CheckBox()
        Me.RBCoarseMode = New System.Windows.Forms.RadioButton()
        Me.RBFineMode = New System.Windows.Forms.RadioButton()
        Me.RBFinestMode = New System.Windows.Forms.RadioButton()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.numMarkerScreenY = New System.Windows.Forms.NumericUpDown()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.numMarkerScreenX = New System.Windows.Forms.NumericUpDown()
        Me.cbxMarkerSnap = New System.Windows.Forms.CheckBox()
        Me.cbxCalibrationMode = New System.Windows.Forms.CheckBox()
        Me.ResetAll2DPointsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator37 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddToSelectedVertexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbxFlipH = New System.Windows.Forms.CheckBox()
        Me.cbxFlipV = New System.Windows.Forms.CheckBox()
        Me.numCrossHairSize = New System.Windows.Forms.NumericUpDown()
        Me.cbxCrossHairShow = New System.Windows.Forms.CheckBox()
        Me.btnCrossHairColor = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.numInterval = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.numSite = New System.Windows.Forms.NumericUpDown()
        Me.cbxPBLink = New System.Windows.Forms.CheckBox()
        Me.numDevice = New System.Windows.Forms.NumericUpDown()
        Me.btnLightCol = New System.Windows.Forms.Button()
        Me.cbxEnablePBCam = New System.Windows.Forms.CheckBox()
        Me.lblSpecularCol = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.numPBCamInterval = New System.Windows.Forms.NumericUpDown()
        Me.TimerPBCam = New System.Windows.Forms.Timer(Me.components)
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cbxVertexCross = New System.Windows.Forms.CheckBox()
        Me.cbxLiveReCal = New System.Windows.Forms.CheckBox()
        Me.numCalibrationBlend = New System.Windows.Forms.NumericUpDown()
        Me.lblVertexInfo = New System.Windows.Forms.Label()
        Me.NvidiaWarpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyCurrentMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetDesktopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator39 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditCalibrationSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.FullScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTextureMask = New System.Windows.Forms.Button()
        Me.OutputResolutionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator40 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMeshUVOffsetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMorphIndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportMorphTargetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConvertFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConvertxFileToIndexObjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConvertxFileToMorphTargetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator41 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConvertObjectSequenceToMorphTargetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.BatchConvertObjectToxFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator42 = New System.Windows.Forms.ToolStripSeparator()
        Me.MergeMultipleWarpFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StretchLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StretchRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrimaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecondaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator()
        Me.MoveToLeftOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToRightOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator43 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportAllObjectsAsSingleFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPBLightUpdate = New System.Windows.Forms.Button()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.numPBLightDevice = New System.Windows.Forms.NumericUpDown()
        Me.numPBLightSite = New System.Windows.Forms.NumericUpDown()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.btnUpdateCamLight = New System.Windows.Forms.Button()
        Me.MeasureProjectorLocationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator44 = New System.Windows.Forms.ToolStripSeparator()
        Me.FlipUToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlipVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator45 = New System.Windows.Forms.ToolStripSeparator()
        Me.CreateFFDMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateCircularDomeMasterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CircularSphericalMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tMouseCheck = New System.Windows.Forms.Timer(Me.components)
        Me.cbxShowInRenderer = New System.Windows.Forms.CheckBox()
        Me.ExportUVTemplateAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowStartupModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator46 = New System.Windows.Forms.ToolStripSeparator()
        Me.TriangleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PentagonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HexagonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator48 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolboxSeeThruModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThirdOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnLensCorrection = New System.Windows.Forms.Button()
        Me.SaveScreenshotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.cmbAltShiftSel = New System.Windows.Forms.ComboBox()
        Me.ToolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
        Me.FlipMeshXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlipMeshYToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tAddMarkerHighlight = New System.Windows.Forms.Timer(Me.components)
        Me.CustomOutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LastProjectsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomSplitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCameraTexture = New System.Windows.Forms.Button()
        Me.cbx3dPLFlags = New System.Windows.Forms.CheckBox()
        Me.cmbCalMode = New System.Windows.Forms.ComboBox()
        Me.ToolStripSeparator50 = New System.Windows.Forms.ToolStripSeparator()
        Me.CreateLensCalibrationMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.numID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPrecision, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamFOV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numArtStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMotionPrediction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numArtSubnet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numArtUniverse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLookX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLookY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLookZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSoftSelectionRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPBCamSite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPBCamDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLens, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamRoll, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamFar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamNear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCamAspect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLensX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLensY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOpacity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAspect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numYOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numXOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numResX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numResY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerScreenY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMarkerScreenX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCrossHairSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPBCamInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCalibrationBlend, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPBLightDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numPBLightSite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picNetStat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.OutputToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.RemoteToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(440, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.NewTemplateToolStripMenuItem, Me.ToolStripSeparator15, Me.LoadSettingsToolStripMenuItem, Me.LastProjectsToolStripMenuItem, Me.LoadLastSettingsToolStripMenuItem, Me.ToolStripSeparator16, Me.SaveToolStripMenuItem, Me.SaveSettingToolStripMenuItem, Me.ToolStripSeparator28, Me.Import3dsToolStripMenuItem, Me.ToolStripSeparator17, Me.ExportToolStripMenuItem, Me.ConvertFilesToolStripMenuItem, Me.ToolStripSeparator20, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Text = "New..."
        '
        'NewTemplateToolStripMenuItem
        '
        Me.NewTemplateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DualHeadToolStripMenuItem, Me.TrippleHeadToolStripMenuItem, Me.QuadToolStripMenuItem})
        Me.NewTemplateToolStripMenuItem.Name = "NewTemplateToolStripMenuItem"
        Me.NewTemplateToolStripMenuItem.Text = "New Template"
        '
        'DualHeadToolStripMenuItem
        '
        Me.DualHeadToolStripMenuItem.Name = "DualHeadToolStripMenuItem"
        Me.DualHeadToolStripMenuItem.Text = "Dual Head..."
        '
        'TrippleHeadToolStripMenuItem
        '
        Me.TrippleHeadToolStripMenuItem.Name = "TrippleHeadToolStripMenuItem"
        Me.TrippleHeadToolStripMenuItem.Text = "Tripple Head..."
        '
        'QuadToolStripMenuItem
        '
        Me.QuadToolStripMenuItem.Name = "QuadToolStripMenuItem"
        Me.QuadToolStripMenuItem.Text = "Quad..."
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        '
        'LoadSettingsToolStripMenuItem
        '
        Me.LoadSettingsToolStripMenuItem.Name = "LoadSettingsToolStripMenuItem"
        Me.LoadSettingsToolStripMenuItem.Text = "Load Settings..."
        '
        'LastProjectsToolStripMenuItem
        '
        Me.LastProjectsToolStripMenuItem.Name = "LastProjectsToolStripMenuItem"
        Me.LastProjectsToolStripMenuItem.Text = "Last Projects"
        '
        'LoadLastSettingsToolStripMenuItem
        '
        Me.LoadLastSettingsToolStripMenuItem.CheckOnClick = True
        Me.LoadLastSettingsToolStripMenuItem.Name = "LoadLastSettingsToolStripMenuItem"
        Me.LoadLastSettingsToolStripMenuItem.Text = "Load Last Settings"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'SaveSettingToolStripMenuItem
        '
        Me.SaveSettingToolStripMenuItem.Name = "SaveSettingToolStripMenuItem"
        Me.SaveSettingToolStripMenuItem.Text = "Save Setting As..."
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        '
        'Import3dsToolStripMenuItem
        '
        Me.Import3dsToolStripMenuItem.Name = "Import3dsToolStripMenuItem"
        Me.Import3dsToolStripMenuItem.Text = "Import 3D File..."
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportAllToolStripMenuItem, Me.ExportAllObjectsAsSingleFilesToolStripMenuItem, Me.ExportMeshUVOffsetToolStripMenuItem, Me.ExportMeshToolStripMenuItem, Me.ToolStripSeparator24, Me.ExportMorphIndexToolStripMenuItem, Me.ExportMorphTargetToolStripMenuItem, Me.ToolStripSeparator22, Me.ExportMaskToolStripMenuItem, Me.SaveScreenshotToolStripMenuItem, Me.ToolStripSeparator12, Me.ExportUVTemplateToolStripMenuItem, Me.ExportUVTemplateAllToolStripMenuItem, Me.ToolStripSeparator43, Me.ExportCameraLookupToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Text = "Export"
        '
        'ExportAllToolStripMenuItem
        '
        Me.ExportAllToolStripMenuItem.Name = "ExportAllToolStripMenuItem"
        Me.ExportAllToolStripMenuItem.Text = "Export All..."
        '
        'ExportAllObjectsAsSingleFilesToolStripMenuItem
        '
        Me.ExportAllObjectsAsSingleFilesToolStripMenuItem.Name = "ExportAllObjectsAsSingleFilesToolStripMenuItem"
        Me.ExportAllObjectsAsSingleFilesToolStripMenuItem.Text = "Export All Objects As Single Files..."
        '
        'ExportMeshUVOffsetToolStripMenuItem
        '
        Me.ExportMeshUVOffsetToolStripMenuItem.Name = "ExportMeshUVOffsetToolStripMenuItem"
        Me.ExportMeshUVOffsetToolStripMenuItem.Text = "Export Mesh UV Offset..."
        '
        'ExportMeshToolStripMenuItem
        '
        Me.ExportMeshToolStripMenuItem.Name = "ExportMeshToolStripMenuItem"
        Me.ExportMeshToolStripMenuItem.Text = "Export Mesh..."
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        '
        'ExportMorphIndexToolStripMenuItem
        '
        Me.ExportMorphIndexToolStripMenuItem.Name = "ExportMorphIndexToolStripMenuItem"
        Me.ExportMorphIndexToolStripMenuItem.Text = "Export Morph Index..."
        '
        'ExportMorphTargetToolStripMenuItem
        '
        Me.ExportMorphTargetToolStripMenuItem.Name = "ExportMorphTargetToolStripMenuItem"
        Me.ExportMorphTargetToolStripMenuItem.Text = "Export Morph Target..."
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        '
        'ExportMaskToolStripMenuItem
        '
        Me.ExportMaskToolStripMenuItem.Name = "ExportMaskToolStripMenuItem"
        Me.ExportMaskToolStripMenuItem.Text = "Export Mask..."
        '
        'SaveScreenshotToolStripMenuItem
        '
        Me.SaveScreenshotToolStripMenuItem.Name = "SaveScreenshotToolStripMenuItem"
        Me.SaveScreenshotToolStripMenuItem.Text = "Save Screenshot..."
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        '
        'ExportUVTemplateToolStripMenuItem
        '
        Me.ExportUVTemplateToolStripMenuItem.Name = "ExportUVTemplateToolStripMenuItem"
        Me.ExportUVTemplateToolStripMenuItem.Text = "Export UV Template..."
        '
        'ExportUVTemplateAllToolStripMenuItem
        '
        Me.ExportUVTemplateAllToolStripMenuItem.Name = "ExportUVTemplateAllToolStripMenuItem"
        Me.ExportUVTemplateAllToolStripMenuItem.Text = "Export UV Template All..."
        '
        'ToolStripSeparator43
        '
        Me.ToolStripSeparator43.Name = "ToolStripSeparator43"
        '
        'ExportCameraLookupToolStripMenuItem
        '
        Me.ExportCameraLookupToolStripMenuItem.Name = "ExportCameraLookupToolStripMenuItem"
        Me.ExportCameraLookupToolStripMenuItem.Text = "Export Camera Lookup..."
        '
        'ConvertFilesToolStripMenuItem
        '
        Me.ConvertFilesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConvertxFileToIndexObjectToolStripMenuItem, Me.ConvertxFileToMorphTargetToolStripMenuItem, Me.ToolStripSeparator41, Me.ConvertObjectSequenceToMorphTargetToolStripMenuItem, Me.ToolStripSeparator25, Me.BatchConvertObjectToxFileToolStripMenuItem, Me.ToolStripSeparator42, Me.MergeMultipleWarpFilesToolStripMenuItem})
        Me.ConvertFilesToolStripMenuItem.Name = "ConvertFilesToolStripMenuItem"
        Me.ConvertFilesToolStripMenuItem.Text = "Convert Files"
        '
        'ConvertxFileToIndexObjectToolStripMenuItem
        '
        Me.ConvertxFileToIndexObjectToolStripMenuItem.Name = "ConvertxFileToIndexObjectToolStripMenuItem"
        Me.ConvertxFileToIndexObjectToolStripMenuItem.Text = "Convert .x File To Index Object..."
        '
        'ConvertxFileToMorphTargetToolStripMenuItem
        '
        Me.ConvertxFileToMorphTargetToolStripMenuItem.Name = "ConvertxFileToMorphTargetToolStripMenuItem"
        Me.ConvertxFileToMorphTargetToolStripMenuItem.Text = "Convert .x File To Morph Target..."
        '
        'ToolStripSeparator41
        '
        Me.ToolStripSeparator41.Name = "ToolStripSeparator41"
        '
        'ConvertObjectSequenceToMorphTargetToolStripMenuItem
        '
        Me.ConvertObjectSequenceToMorphTargetToolStripMenuItem.Name = "ConvertObjectSequenceToMorphTargetToolStripMenuItem"
        Me.ConvertObjectSequenceToMorphTargetToolStripMenuItem.Text = "Convert Object Sequence To Morph Target..."
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        '
        'BatchConvertObjectToxFileToolStripMenuItem
        '
        Me.BatchConvertObjectToxFileToolStripMenuItem.Name = "BatchConvertObjectToxFileToolStripMenuItem"
        Me.BatchConvertObjectToxFileToolStripMenuItem.Text = "Batch Convert Object To .x File..."
        '
        'ToolStripSeparator42
        '
        Me.ToolStripSeparator42.Name = "ToolStripSeparator42"
        '
        'MergeMultipleWarpFilesToolStripMenuItem
        '
        Me.MergeMultipleWarpFilesToolStripMenuItem.Name = "MergeMultipleWarpFilesToolStripMenuItem"
        Me.MergeMultipleWarpFilesToolStripMenuItem.Text = "Merge Multiple Warp Files..."
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsToolStripMenuItem, Me.ToolStripSeparator11, Me.ActivateAllVerticesToolStripMenuItem, Me.DuplicateMeshToolStripMenuItem, Me.ToolStripSeparator49, Me.FlipMeshXToolStripMenuItem, Me.FlipMeshYToolStripMenuItem, Me.ToolStripSeparator36, Me.MappingToolStripMenuItem, Me.ToolStripSeparator32, Me.MarkersToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Text = "Settings..."
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        '
        'ActivateAllVerticesToolStripMenuItem
        '
        Me.ActivateAllVerticesToolStripMenuItem.Name = "ActivateAllVerticesToolStripMenuItem"
        Me.ActivateAllVerticesToolStripMenuItem.Text = "Activate All Vertices"
        '
        'DuplicateMeshToolStripMenuItem
        '
        Me.DuplicateMeshToolStripMenuItem.Name = "DuplicateMeshToolStripMenuItem"
        Me.DuplicateMeshToolStripMenuItem.Text = "Duplicate Mesh"
        '
        'ToolStripSeparator49
        '
        Me.ToolStripSeparator49.Name = "ToolStripSeparator49"
        '
        'FlipMeshXToolStripMenuItem
        '
        Me.FlipMeshXToolStripMenuItem.Name = "FlipMeshXToolStripMenuItem"
        Me.FlipMeshXToolStripMenuItem.Text = "Flip Mesh X"
        '
        'FlipMeshYToolStripMenuItem
        '
        Me.FlipMeshYToolStripMenuItem.Name = "FlipMeshYToolStripMenuItem"
        Me.FlipMeshYToolStripMenuItem.Text = "Flip Mesh Y"
        '
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        '
        'MappingToolStripMenuItem
        '
        Me.MappingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplyPlanarMappingToolStripMenuItem, Me.ApplyPlanarMapToAllToolStripMenuItem, Me.PlanarMapToBoundsToolStripMenuItem, Me.ApplyPlanarMapToBoundsToAllToolStripMenuItem, Me.ToolStripSeparator26, Me.ApplyCylindricalMapToolStripMenuItem, Me.ApplySphericalMapToolStripMenuItem, Me.ToolStripSeparator27, Me.Apply11MapToolStripMenuItem, Me.Apply11ToAllToolStripMenuItem, Me.ToolStripSeparator31, Me.FlipUToolStripMenuItem, Me.FlipVToolStripMenuItem, Me.ToolStripSeparator45, Me.PlanarMappingModeToolStripMenuItem})
        Me.MappingToolStripMenuItem.Name = "MappingToolStripMenuItem"
        Me.MappingToolStripMenuItem.Text = "Mapping"
        '
        'ApplyPlanarMappingToolStripMenuItem
        '
        Me.ApplyPlanarMappingToolStripMenuItem.Name = "ApplyPlanarMappingToolStripMenuItem"
        Me.ApplyPlanarMappingToolStripMenuItem.Text = "Apply Planar Mapping"
        '
        'ApplyPlanarMapToAllToolStripMenuItem
        '
        Me.ApplyPlanarMapToAllToolStripMenuItem.Name = "ApplyPlanarMapToAllToolStripMenuItem"
        Me.ApplyPlanarMapToAllToolStripMenuItem.Text = "Apply Planar Map To All"
        '
        'PlanarMapToBoundsToolStripMenuItem
        '
        Me.PlanarMapToBoundsToolStripMenuItem.Name = "PlanarMapToBoundsToolStripMenuItem"
        Me.PlanarMapToBoundsToolStripMenuItem.Text = "Planar Map To Bounds"
        '
        'ApplyPlanarMapToBoundsToAllToolStripMenuItem
        '
        Me.ApplyPlanarMapToBoundsToAllToolStripMenuItem.Name = "ApplyPlanarMapToBoundsToAllToolStripMenuItem"
        Me.ApplyPlanarMapToBoundsToAllToolStripMenuItem.Text = "Apply Planar Map To Bounds To All"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        '
        'ApplyCylindricalMapToolStripMenuItem
        '
        Me.ApplyCylindricalMapToolStripMenuItem.Name = "ApplyCylindricalMapToolStripMenuItem"
        Me.ApplyCylindricalMapToolStripMenuItem.Text = "Apply Cylindrical Map"
        '
        'ApplySphericalMapToolStripMenuItem
        '
        Me.ApplySphericalMapToolStripMenuItem.Name = "ApplySphericalMapToolStripMenuItem"
        Me.ApplySphericalMapToolStripMenuItem.Text = "Apply Spherical Map"
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        '
        'Apply11MapToolStripMenuItem
        '
        Me.Apply11MapToolStripMenuItem.Name = "Apply11MapToolStripMenuItem"
        Me.Apply11MapToolStripMenuItem.Text = "Apply 1:1 Map"
        '
        'Apply11ToAllToolStripMenuItem
        '
        Me.Apply11ToAllToolStripMenuItem.Name = "Apply11ToAllToolStripMenuItem"
        Me.Apply11ToAllToolStripMenuItem.Text = "Apply 1:1 To All"
        '
        'ToolStripSeparator31
        '
        Me.ToolStripSeparator31.Name = "ToolStripSeparator31"
        '
        'FlipUToolStripMenuItem
        '
        Me.FlipUToolStripMenuItem.Name = "FlipUToolStripMenuItem"
        Me.FlipUToolStripMenuItem.Text = "Flip U"
        '
        'FlipVToolStripMenuItem
        '
        Me.FlipVToolStripMenuItem.Name = "FlipVToolStripMenuItem"
        Me.FlipVToolStripMenuItem.Text = "Flip V"
        '
        'ToolStripSeparator45
        '
        Me.ToolStripSeparator45.Name = "ToolStripSeparator45"
        '
        'PlanarMappingModeToolStripMenuItem
        '
        Me.PlanarMappingModeToolStripMenuItem.CheckOnClick = True
        Me.PlanarMappingModeToolStripMenuItem.Name = "PlanarMappingModeToolStripMenuItem"
        Me.PlanarMappingModeToolStripMenuItem.Text = "Planar Mapping Mode"
        '
        'ToolStripSeparator32
        '
        Me.ToolStripSeparator32.Name = "ToolStripSeparator32"
        '
        'MarkersToolStripMenuItem
        '
        Me.MarkersToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToSelectedVertexToolStripMenuItem, Me.CreateTestMarker1x1x1ToolStripMenuItem, Me.ToolStripSeparator35, Me.DeleteAllMarkersToolStripMenuItem, Me.ToolStripSeparator34, Me.ResetAll2DPointsToolStripMenuItem, Me.ToolStripSeparator37, Me.OverlayObjectsDuringCalibrationToolStripMenuItem, Me.EditCalibrationSettingsToolStripMenuItem, Me.ToolStripSeparator38, Me.CreateLensCalibrationMeshToolStripMenuItem, Me.TestToolStripMenuItem, Me.ToolStripSeparator44, Me.MeasureProjectorLocationToolStripMenuItem})
        Me.MarkersToolStripMenuItem.Name = "MarkersToolStripMenuItem"
        Me.MarkersToolStripMenuItem.Text = "Markers"
        '
        'AddToSelectedVertexToolStripMenuItem
        '
        Me.AddToSelectedVertexToolStripMenuItem.Name = "AddToSelectedVertexToolStripMenuItem"
        Me.AddToSelectedVertexToolStripMenuItem.Text = "Add To Selected Vertex"
        '
        'CreateTestMarker1x1x1ToolStripMenuItem
        '
        Me.CreateTestMarker1x1x1ToolStripMenuItem.Name = "CreateTestMarker1x1x1ToolStripMenuItem"
        Me.CreateTestMarker1x1x1ToolStripMenuItem.Text = "Create Test Marker 1x1x1"
        '
        'ToolStripSeparator35
        '
        Me.ToolStripSeparator35.Name = "ToolStripSeparator35"
        '
        'DeleteAllMarkersToolStripMenuItem
        '
        Me.DeleteAllMarkersToolStripMenuItem.Name = "DeleteAllMarkersToolStripMenuItem"
        Me.DeleteAllMarkersToolStripMenuItem.Text = "Delete All Markers"
        '
        'ToolStripSeparator34
        '
        Me.ToolStripSeparator34.Name = "ToolStripSeparator34"
        '
        'ResetAll2DPointsToolStripMenuItem
        '
        Me.ResetAll2DPointsToolStripMenuItem.Name = "ResetAll2DPointsToolStripMenuItem"
        Me.ResetAll2DPointsToolStripMenuItem.Text = "Reset All 2D Points"
        '
        'ToolStripSeparator37
        '
        Me.ToolStripSeparator37.Name = "ToolStripSeparator37"
        '
        'OverlayObjectsDuringCalibrationToolStripMenuItem
        '
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem.Checked = True
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem.CheckOnClick = True
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem.Name = "OverlayObjectsDuringCalibrationToolStripMenuItem"
        Me.OverlayObjectsDuringCalibrationToolStripMenuItem.Text = "Overlay Objects During Calibration"
        '
        'EditCalibrationSettingsToolStripMenuItem
        '
        Me.EditCalibrationSettingsToolStripMenuItem.Name = "EditCalibrationSettingsToolStripMenuItem"
        Me.EditCalibrationSettingsToolStripMenuItem.Text = "Edit Calibration Settings..."
        '
        'ToolStripSeparator38
        '
        Me.ToolStripSeparator38.Name = "ToolStripSeparator38"
        '
        'CreateLensCalibrationMeshToolStripMenuItem
        '
        Me.CreateLensCalibrationMeshToolStripMenuItem.Name = "CreateLensCalibrationMeshToolStripMenuItem"
        Me.CreateLensCalibrationMeshToolStripMenuItem.Text = "Create Lens Calibration Mesh..."
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        Me.TestToolStripMenuItem.Text = "Test"
        '
        'ToolStripSeparator44
        '
        Me.ToolStripSeparator44.Name = "ToolStripSeparator44"
        '
        'MeasureProjectorLocationToolStripMenuItem
        '
        Me.MeasureProjectorLocationToolStripMenuItem.Name = "MeasureProjectorLocationToolStripMenuItem"
        Me.MeasureProjectorLocationToolStripMenuItem.Text = "Measure Projector Location..."
        '
        'OutputToolStripMenuItem
        '
        Me.OutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrimaryToolStripMenuItem, Me.SecondaryToolStripMenuItem, Me.ThirdOutputToolStripMenuItem, Me.ToolStripSeparator30, Me.MoveToLeftOutputToolStripMenuItem, Me.MoveToRightOutputToolStripMenuItem, Me.ToolStripSeparator19, Me.StretchLeftToolStripMenuItem, Me.StretchRightToolStripMenuItem, Me.ToolStripSeparator18, Me.QuadOutputToolStripMenuItem, Me.TrippleOutputToolStripMenuItem, Me.ToolStripSeparator21, Me.CustomOutputToolStripMenuItem, Me.CustomSplitToolStripMenuItem, Me.ToolStripSeparator23, Me.OutputResolutionToolStripMenuItem, Me.FullScreenToolStripMenuItem, Me.MinimizeToolStripMenuItem})
        Me.OutputToolStripMenuItem.Name = "OutputToolStripMenuItem"
        Me.OutputToolStripMenuItem.Text = "Output"
        '
        'PrimaryToolStripMenuItem
        '
        Me.PrimaryToolStripMenuItem.Name = "PrimaryToolStripMenuItem"
        Me.PrimaryToolStripMenuItem.Text = "Primary"
        '
        'SecondaryToolStripMenuItem
        '
        Me.SecondaryToolStripMenuItem.Name = "SecondaryToolStripMenuItem"
        Me.SecondaryToolStripMenuItem.Text = "Secondary"
        '
        'ThirdOutputToolStripMenuItem
        '
        Me.ThirdOutputToolStripMenuItem.Name = "ThirdOutputToolStripMenuItem"
        Me.ThirdOutputToolStripMenuItem.Text = "Third Output"
        '
        'ToolStripSeparator30
        '
        Me.ToolStripSeparator30.Name = "ToolStripSeparator30"
        '
        'MoveToLeftOutputToolStripMenuItem
        '
        Me.MoveToLeftOutputToolStripMenuItem.Name = "MoveToLeftOutputToolStripMenuItem"
        Me.MoveToLeftOutputToolStripMenuItem.Text = "Move To Left Output"
        '
        'MoveToRightOutputToolStripMenuItem
        '
        Me.MoveToRightOutputToolStripMenuItem.Name = "MoveToRightOutputToolStripMenuItem"
        Me.MoveToRightOutputToolStripMenuItem.Text = "Move To Right Output"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        '
        'StretchLeftToolStripMenuItem
        '
        Me.StretchLeftToolStripMenuItem.Name = "StretchLeftToolStripMenuItem"
        Me.StretchLeftToolStripMenuItem.Text = "Stretch Left"
        '
        'StretchRightToolStripMenuItem
        '
        Me.StretchRightToolStripMenuItem.Name = "StretchRightToolStripMenuItem"
        Me.StretchRightToolStripMenuItem.Text = "Stretch Right"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        '
        'QuadOutputToolStripMenuItem
        '
        Me.QuadOutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuadOutput1ToolStripMenuItem, Me.QuadOutput2ToolStripMenuItem, Me.QuadOutput3ToolStripMenuItem, Me.QuadOutput4ToolStripMenuItem})
        Me.QuadOutputToolStripMenuItem.Name = "QuadOutputToolStripMenuItem"
        Me.QuadOutputToolStripMenuItem.Text = "Quad Output"
        '
        'QuadOutput1ToolStripMenuItem
        '
        Me.QuadOutput1ToolStripMenuItem.Name = "QuadOutput1ToolStripMenuItem"
        Me.QuadOutput1ToolStripMenuItem.Text = "Quad Output 1"
        '
        'QuadOutput2ToolStripMenuItem
        '
        Me.QuadOutput2ToolStripMenuItem.Name = "QuadOutput2ToolStripMenuItem"
        Me.QuadOutput2ToolStripMenuItem.Text = "Quad Output 2"
        '
        'QuadOutput3ToolStripMenuItem
        '
        Me.QuadOutput3ToolStripMenuItem.Name = "QuadOutput3ToolStripMenuItem"
        Me.QuadOutput3ToolStripMenuItem.Text = "Quad Output 3"
        '
        'QuadOutput4ToolStripMenuItem
        '
        Me.QuadOutput4ToolStripMenuItem.Name = "QuadOutput4ToolStripMenuItem"
        Me.QuadOutput4ToolStripMenuItem.Text = "Quad Output 4"
        '
        'TrippleOutputToolStripMenuItem
        '
        Me.TrippleOutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TrippleOutput1ToolStripMenuItem, Me.TrippleOutput2ToolStripMenuItem, Me.TrippleOutput3ToolStripMenuItem})
        Me.TrippleOutputToolStripMenuItem.Name = "TrippleOutputToolStripMenuItem"
        Me.TrippleOutputToolStripMenuItem.Text = "Tripple Output"
        '
        'TrippleOutput1ToolStripMenuItem
        '
        Me.TrippleOutput1ToolStripMenuItem.Name = "TrippleOutput1ToolStripMenuItem"
        Me.TrippleOutput1ToolStripMenuItem.Text = "Tripple Output 1"
        '
        'TrippleOutput2ToolStripMenuItem
        '
        Me.TrippleOutput2ToolStripMenuItem.Name = "TrippleOutput2ToolStripMenuItem"
        Me.TrippleOutput2ToolStripMenuItem.Text = "Tripple Output 2"
        '
        'TrippleOutput3ToolStripMenuItem
        '
        Me.TrippleOutput3ToolStripMenuItem.Name = "TrippleOutput3ToolStripMenuItem"
        Me.TrippleOutput3ToolStripMenuItem.Text = "Tripple Output 3"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        '
        'CustomOutputToolStripMenuItem
        '
        Me.CustomOutputToolStripMenuItem.Name = "CustomOutputToolStripMenuItem"
        Me.CustomOutputToolStripMenuItem.Text = "Custom Output..."
        '
        'CustomSplitToolStripMenuItem
        '
        Me.CustomSplitToolStripMenuItem.Name = "CustomSplitToolStripMenuItem"
        Me.CustomSplitToolStripMenuItem.Text = "Custom Split..."
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        '
        'OutputResolutionToolStripMenuItem
        '
        Me.OutputResolutionToolStripMenuItem.Name = "OutputResolutionToolStripMenuItem"
        Me.OutputResolutionToolStripMenuItem.Text = "Output Resolution"
        '
        'FullScreenToolStripMenuItem
        '
        Me.FullScreenToolStripMenuItem.Name = "FullScreenToolStripMenuItem"
        Me.FullScreenToolStripMenuItem.Text = "Full Screen"
        '
        'MinimizeToolStripMenuItem
        '
        Me.MinimizeToolStripMenuItem.Name = "MinimizeToolStripMenuItem"
        Me.MinimizeToolStripMenuItem.Text = "Minimize"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowCameraFrameToolStripMenuItem, Me.ToolStripSeparator39, Me.NvidiaWarpToolStripMenuItem, Me.ToolStripSeparator14, Me.AdvancedModeToolStripMenuItem, Me.ToolStripSeparator46, Me.ShowStartupModeToolStripMenuItem, Me.ToolboxSeeThruModeToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'ShowCameraFrameToolStripMenuItem
        '
        Me.ShowCameraFrameToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem4, Me.ToolStripSeparator13, Me.X480ToolStripMenuItem, Me.X600ToolStripMenuItem, Me.X832ToolStripMenuItem, Me.X768ToolStripMenuItem, Me.X720ToolStripMenuItem, Me.X1024ToolStripMenuItem, Me.X1200ToolStripMenuItem, Me.X1080ToolStripMenuItem})
        Me.ShowCameraFrameToolStripMenuItem.Name = "ShowCameraFrameToolStripMenuItem"
        Me.ShowCameraFrameToolStripMenuItem.Text = "Show Camera Frame"
        '
        'NoneToolStripMenuItem4
        '
        Me.NoneToolStripMenuItem4.Name = "NoneToolStripMenuItem4"
        Me.NoneToolStripMenuItem4.Text = "None"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        '
        'X480ToolStripMenuItem
        '
        Me.X480ToolStripMenuItem.Name = "X480ToolStripMenuItem"
        Me.X480ToolStripMenuItem.Text = "640x480"
        '
        'X600ToolStripMenuItem
        '
        Me.X600ToolStripMenuItem.Name = "X600ToolStripMenuItem"
        Me.X600ToolStripMenuItem.Text = "800x600"
        '
        'X832ToolStripMenuItem
        '
        Me.X832ToolStripMenuItem.Name = "X832ToolStripMenuItem"
        Me.X832ToolStripMenuItem.Text = "832x832"
        '
        'X768ToolStripMenuItem
        '
        Me.X768ToolStripMenuItem.Name = "X768ToolStripMenuItem"
        Me.X768ToolStripMenuItem.Text = "1024x768"
        '
        'X720ToolStripMenuItem
        '
        Me.X720ToolStripMenuItem.Name = "X720ToolStripMenuItem"
        Me.X720ToolStripMenuItem.Text = "1280x720"
        '
        'X1024ToolStripMenuItem
        '
        Me.X1024ToolStripMenuItem.Name = "X1024ToolStripMenuItem"
        Me.X1024ToolStripMenuItem.Text = "1280x1024"
        '
        'X1200ToolStripMenuItem
        '
        Me.X1200ToolStripMenuItem.Name = "X1200ToolStripMenuItem"
        Me.X1200ToolStripMenuItem.Text = "1600x1200"
        '
        'X1080ToolStripMenuItem
        '
        Me.X1080ToolStripMenuItem.Name = "X1080ToolStripMenuItem"
        Me.X1080ToolStripMenuItem.Text = "1920x1080"
        '
        'ToolStripSeparator39
        '
        Me.ToolStripSeparator39.Name = "ToolStripSeparator39"
        '
        'NvidiaWarpToolStripMenuItem
        '
        Me.NvidiaWarpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApplyCurrentMeshToolStripMenuItem, Me.ResetDesktopToolStripMenuItem})
        Me.NvidiaWarpToolStripMenuItem.Name = "NvidiaWarpToolStripMenuItem"
        Me.NvidiaWarpToolStripMenuItem.Text = "Nvidia Warp"
        '
        'ApplyCurrentMeshToolStripMenuItem
        '
        Me.ApplyCurrentMeshToolStripMenuItem.Name = "ApplyCurrentMeshToolStripMenuItem"
        Me.ApplyCurrentMeshToolStripMenuItem.Text = "Apply Current Mesh"
        '
        'ResetDesktopToolStripMenuItem
        '
        Me.ResetDesktopToolStripMenuItem.Name = "ResetDesktopToolStripMenuItem"
        Me.ResetDesktopToolStripMenuItem.Text = "Reset Desktop"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        '
        'AdvancedModeToolStripMenuItem
        '
        Me.AdvancedModeToolStripMenuItem.CheckOnClick = True
        Me.AdvancedModeToolStripMenuItem.Name = "AdvancedModeToolStripMenuItem"
        Me.AdvancedModeToolStripMenuItem.Text = "Advanced Mode"
        '
        'ToolStripSeparator46
        '
        Me.ToolStripSeparator46.Name = "ToolStripSeparator46"
        '
        'ShowStartupModeToolStripMenuItem
        '
        Me.ShowStartupModeToolStripMenuItem.CheckOnClick = True
        Me.ShowStartupModeToolStripMenuItem.Name = "ShowStartupModeToolStripMenuItem"
        Me.ShowStartupModeToolStripMenuItem.Text = "Show Startup Mode"
        '
        'ToolboxSeeThruModeToolStripMenuItem
        '
        Me.ToolboxSeeThruModeToolStripMenuItem.CheckOnClick = True
        Me.ToolboxSeeThruModeToolStripMenuItem.Name = "ToolboxSeeThruModeToolStripMenuItem"
        Me.ToolboxSeeThruModeToolStripMenuItem.Text = "Toolbox See-Thru Mode"
        '
        'RemoteToolStripMenuItem
        '
        Me.RemoteToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoteServerToolStripMenuItem, Me.StartRemoteWarperToolStripMenuItem, Me.ToolStripSeparator6, Me.ScanNetworkToolStripMenuItem, Me.ToolStripSeparator7, Me.JoinSessionToolStripMenuItem, Me.LeaveSessionToolStripMenuItem, Me.ToolStripSeparator9, Me.ShowRemoteMemberToolStripMenuItem, Me.ToolStripSeparator10, Me.CommandToolStripMenuItem})
        Me.RemoteToolStripMenuItem.Name = "RemoteToolStripMenuItem"
        Me.RemoteToolStripMenuItem.Text = "Remote"
        '
        'RemoteServerToolStripMenuItem
        '
        Me.RemoteServerToolStripMenuItem.CheckOnClick = True
        Me.RemoteServerToolStripMenuItem.Name = "RemoteServerToolStripMenuItem"
        Me.RemoteServerToolStripMenuItem.Text = "Remote Server"
        '
        'StartRemoteWarperToolStripMenuItem
        '
        Me.StartRemoteWarperToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StartPrimaryOutputToolStripMenuItem, Me.StartSecondaryOutputToolStripMenuItem})
        Me.StartRemoteWarperToolStripMenuItem.Name = "StartRemoteWarperToolStripMenuItem"
        Me.StartRemoteWarperToolStripMenuItem.Text = "Start Remote Warper"
        '
        'StartPrimaryOutputToolStripMenuItem
        '
        Me.StartPrimaryOutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem3})
        Me.StartPrimaryOutputToolStripMenuItem.Name = "StartPrimaryOutputToolStripMenuItem"
        Me.StartPrimaryOutputToolStripMenuItem.Text = "Start Primary Output"
        '
        'NoneToolStripMenuItem3
        '
        Me.NoneToolStripMenuItem3.Name = "NoneToolStripMenuItem3"
        Me.NoneToolStripMenuItem3.Text = "None"
        '
        'StartSecondaryOutputToolStripMenuItem
        '
        Me.StartSecondaryOutputToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem2})
        Me.StartSecondaryOutputToolStripMenuItem.Name = "StartSecondaryOutputToolStripMenuItem"
        Me.StartSecondaryOutputToolStripMenuItem.Text = "Start Secondary Output"
        '
        'NoneToolStripMenuItem2
        '
        Me.NoneToolStripMenuItem2.Name = "NoneToolStripMenuItem2"
        Me.NoneToolStripMenuItem2.Text = "None"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'ScanNetworkToolStripMenuItem
        '
        Me.ScanNetworkToolStripMenuItem.Name = "ScanNetworkToolStripMenuItem"
        Me.ScanNetworkToolStripMenuItem.Text = "Scan Network"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'JoinSessionToolStripMenuItem
        '
        Me.JoinSessionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem1})
        Me.JoinSessionToolStripMenuItem.Name = "JoinSessionToolStripMenuItem"
        Me.JoinSessionToolStripMenuItem.Text = "Join Session"
        '
        'NoneToolStripMenuItem1
        '
        Me.NoneToolStripMenuItem1.Name = "NoneToolStripMenuItem1"
        Me.NoneToolStripMenuItem1.Text = "None"
        '
        'LeaveSessionToolStripMenuItem
        '
        Me.LeaveSessionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoneToolStripMenuItem})
        Me.LeaveSessionToolStripMenuItem.Name = "LeaveSessionToolStripMenuItem"
        Me.LeaveSessionToolStripMenuItem.Text = "Leave Session"
        '
        'NoneToolStripMenuItem
        '
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Text = "None"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        '
        'ShowRemoteMemberToolStripMenuItem
        '
        Me.ShowRemoteMemberToolStripMenuItem.Name = "ShowRemoteMemberToolStripMenuItem"
        Me.ShowRemoteMemberToolStripMenuItem.Text = "Show Remote Member"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        '
        'CommandToolStripMenuItem
        '
        Me.CommandToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DisconnectToolStripMenuItem1, Me.CloseToolStripMenuItem})
        Me.CommandToolStripMenuItem.Name = "CommandToolStripMenuItem"
        Me.CommandToolStripMenuItem.Text = "Command"
        '
        'DisconnectToolStripMenuItem1
        '
        Me.DisconnectToolStripMenuItem1.Name = "DisconnectToolStripMenuItem1"
        Me.DisconnectToolStripMenuItem1.Text = "Disconnect"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem, Me.RevToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "?"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'RevToolStripMenuItem
        '
        Me.RevToolStripMenuItem.Name = "RevToolStripMenuItem"
        Me.RevToolStripMenuItem.Text = "Rev"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MoveToolStripButton1, Me.UVToolStripButton16, Me.RotateToolStripButton2, Me.ScaleToolStripButton3, Me.ToolStripSeparator1, Me.X_ToolStripButton, Me.Y_ToolStripButton, Me.Z_ToolStripButton, Me.ToolStripSeparator2, Me.ZoomToolStripButton4, Me.PanToolStripButton8, Me.ToolStripSeparator3, Me.PaintToolStripButton5, Me.FloodFillToolStripButton6, Me.RubberToolStripButton7, Me.ToolStripDropDownButton1, Me.ToolStripSeparator4, Me.ToolStripButton9, Me.ToolStripButton10, Me.ToolStripSeparator5, Me.UndoToolStripButton11, Me.RedoToolStripButton12, Me.ToolStripSeparator8, Me.ToolStripButton13, Me.ToolStripButton14, Me.ToolStripButton15, Me.ToolStripSeparator29, Me.tscmbMeshlist, Me.MeshAddToolStripMenuItem, Me.MeshDeleteToolStripMenuItem, Me.ToolStripSeparator40, Me.tscmbCamList, Me.AddCamToolStripMenuItem, Me.DeleteCamToolStripMenuItem})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(440, 50)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'MoveToolStripButton1
        '
        Me.MoveToolStripButton1.Checked = True
        Me.MoveToolStripButton1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MoveToolStripButton1.Name = "MoveToolStripButton1"
        Me.MoveToolStripButton1.Text = "Move"
        Me.MoveToolStripButton1.ToolTipText = "Move (right click: relative position)"
        '
        'UVToolStripButton16
        '
        Me.UVToolStripButton16.Name = "UVToolStripButton16"
        Me.UVToolStripButton16.Text = "UV"
        '
        'RotateToolStripButton2
        '
        Me.RotateToolStripButton2.Name = "RotateToolStripButton2"
        Me.RotateToolStripButton2.Text = "Rotate"
        Me.RotateToolStripButton2.ToolTipText = "Rotate (right click: relative rotation)"
        '
        'ScaleToolStripButton3
        '
        Me.ScaleToolStripButton3.Name = "ScaleToolStripButton3"
        Me.ScaleToolStripButton3.Text = "Scale"
        Me.ScaleToolStripButton3.ToolTipText = "Scale (right click: relative scale)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'X_ToolStripButton
        '
        Me.X_ToolStripButton.CheckOnClick = True
        Me.X_ToolStripButton.Name = "X_ToolStripButton"
        Me.X_ToolStripButton.Text = "X"
        '
        'Y_ToolStripButton
        '
        Me.Y_ToolStripButton.CheckOnClick = True
        Me.Y_ToolStripButton.Name = "Y_ToolStripButton"
        Me.Y_ToolStripButton.Text = "Y"
        '
        'Z_ToolStripButton
        '
        Me.Z_ToolStripButton.CheckOnClick = True
        Me.Z_ToolStripButton.Name = "Z_ToolStripButton"
        Me.Z_ToolStripButton.Text = "Z"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'ZoomToolStripButton4
        '
        Me.ZoomToolStripButton4.Name = "ZoomToolStripButton4"
        Me.ZoomToolStripButton4.Text = "Zoom"
        '
        'PanToolStripButton8
        '
        Me.PanToolStripButton8.Name = "PanToolStripButton8"
        Me.PanToolStripButton8.Text = "Pan"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'PaintToolStripButton5
        '
        Me.PaintToolStripButton5.Name = "PaintToolStripButton5"
        Me.PaintToolStripButton5.Text = "Paint"
        '
        'FloodFillToolStripButton6
        '
        Me.FloodFillToolStripButton6.Name = "FloodFillToolStripButton6"
        Me.FloodFillToolStripButton6.Text = "Fill"
        '
        'RubberToolStripButton7
        '
        Me.RubberToolStripButton7.Name = "RubberToolStripButton7"
        Me.RubberToolStripButton7.Text = "Rubber"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SolidCircleToolStripMenuItem, Me.SoftCircleToolStripMenuItem, Me.SolidSquareToolStripMenuItem, Me.SoftSquareToolStripMenuItem})
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Text = "Brush"
        '
        'SolidCircleToolStripMenuItem
        '
        Me.SolidCircleToolStripMenuItem.Name = "SolidCircleToolStripMenuItem"
        Me.SolidCircleToolStripMenuItem.Text = "Solid Circle"
        '
        'SoftCircleToolStripMenuItem
        '
        Me.SoftCircleToolStripMenuItem.Name = "SoftCircleToolStripMenuItem"
        Me.SoftCircleToolStripMenuItem.Text = "Soft Circle"
        '
        'SolidSquareToolStripMenuItem
        '
        Me.SolidSquareToolStripMenuItem.Name = "SolidSquareToolStripMenuItem"
        Me.SolidSquareToolStripMenuItem.Text = "Solid Square"
        '
        'SoftSquareToolStripMenuItem
        '
        Me.SoftSquareToolStripMenuItem.Name = "SoftSquareToolStripMenuItem"
        Me.SoftSquareToolStripMenuItem.Text = "Soft Square"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripButton9.Text = "Deselect"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.Name = "ToolStripButton10"
        Me.ToolStripButton10.Text = "Reset Points"
        Me.ToolStripButton10.ToolTipText = "Reset the offsets of the selected points"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'UndoToolStripButton11
        '
        Me.UndoToolStripButton11.Name = "UndoToolStripButton11"
        Me.UndoToolStripButton11.Text = "Undo"
        '
        'RedoToolStripButton12
        '
        Me.RedoToolStripButton12.Name = "RedoToolStripButton12"
        Me.RedoToolStripButton12.Text = "Redo"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        '
        'ToolStripButton13
        '
        Me.ToolStripButton13.Checked = True
        Me.ToolStripButton13.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripButton13.Name = "ToolStripButton13"
        Me.ToolStripButton13.Text = "FFD"
        '
        'ToolStripButton14
        '
        Me.ToolStripButton14.Name = "ToolStripButton14"
        Me.ToolStripButton14.Text = "Mesh"
        '
        'ToolStripButton15
        '
        Me.ToolStripButton15.Name = "ToolStripButton15"
        Me.ToolStripButton15.Text = "Object"
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        '
        'tscmbMeshlist
        '
        Me.tscmbMeshlist.Name = "tscmbMeshlist"
        Me.tscmbMeshlist.Size = New System.Drawing.Size(110, 23)
        '
        'MeshAddToolStripMenuItem
        '
        Me.MeshAddToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateFFDMeshToolStripMenuItem, Me.CreateCircularDomeMasterToolStripMenuItem, Me.CircularSphericalMapToolStripMenuItem, Me.ToolStripSeparator48, Me.TriangleToolStripMenuItem, Me.PentagonToolStripMenuItem, Me.HexagonToolStripMenuItem})
        Me.MeshAddToolStripMenuItem.Name = "MeshAddToolStripMenuItem"
        Me.MeshAddToolStripMenuItem.Text = "Add Mesh"
        '
        'CreateFFDMeshToolStripMenuItem
        '
        Me.CreateFFDMeshToolStripMenuItem.Name = "CreateFFDMeshToolStripMenuItem"
        Me.CreateFFDMeshToolStripMenuItem.Text = "FFD Mesh..."
        '
        'CreateCircularDomeMasterToolStripMenuItem
        '
        Me.CreateCircularDomeMasterToolStripMenuItem.Name = "CreateCircularDomeMasterToolStripMenuItem"
        Me.CreateCircularDomeMasterToolStripMenuItem.Text = "Circular Dome Master..."
        '
        'CircularSphericalMapToolStripMenuItem
        '
        Me.CircularSphericalMapToolStripMenuItem.Name = "CircularSphericalMapToolStripMenuItem"
        Me.CircularSphericalMapToolStripMenuItem.Text = "Circular Spherical Map..."
        '
        'ToolStripSeparator48
        '
        Me.ToolStripSeparator48.Name = "ToolStripSeparator48"
        '
        'TriangleToolStripMenuItem
        '
        Me.TriangleToolStripMenuItem.Name = "TriangleToolStripMenuItem"
        Me.TriangleToolStripMenuItem.Text = "Triangle..."
        '
        'PentagonToolStripMenuItem
        '
        Me.PentagonToolStripMenuItem.Name = "PentagonToolStripMenuItem"
        Me.PentagonToolStripMenuItem.Text = "Pentagon..."
        '
        'HexagonToolStripMenuItem
        '
        Me.HexagonToolStripMenuItem.Name = "HexagonToolStripMenuItem"
        Me.HexagonToolStripMenuItem.Text = "Hexagon..."
        '
        'MeshDeleteToolStripMenuItem
        '
        Me.MeshDeleteToolStripMenuItem.Name = "MeshDeleteToolStripMenuItem"
        Me.MeshDeleteToolStripMenuItem.Text = "Delete Mesh"
        '
        'ToolStripSeparator40
        '
        Me.ToolStripSeparator40.Name = "ToolStripSeparator40"
        '
        'tscmbCamList
        '
        Me.tscmbCamList.Name = "tscmbCamList"
        Me.tscmbCamList.Size = New System.Drawing.Size(110, 23)
        '
        'AddCamToolStripMenuItem
        '
        Me.AddCamToolStripMenuItem.Name = "AddCamToolStripMenuItem"
        Me.AddCamToolStripMenuItem.Text = "Add Cam"
        '
        'DeleteCamToolStripMenuItem
        '
        Me.DeleteCamToolStripMenuItem.Name = "DeleteCamToolStripMenuItem"
        Me.DeleteCamToolStripMenuItem.Text = "Delete Cam"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 74)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(440, 466)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cbxFFD)
        Me.TabPage2.Controls.Add(Me.cbxMesh)
        Me.TabPage2.Controls.Add(Me.cbxBorder)
        Me.TabPage2.Controls.Add(Me.cbxShowInRenderer)
        Me.TabPage2.Controls.Add(Me.cbxBounds)
        Me.TabPage2.Controls.Add(Me.cbxVertex)
        Me.TabPage2.Controls.Add(Me.cbxVertexCross)
        Me.TabPage2.Controls.Add(Me.cbxBackFaceSelection)
        Me.TabPage2.Controls.Add(Me.cbxOrigin)
        Me.TabPage2.Controls.Add(Me.cbxGrid)
        Me.TabPage2.Controls.Add(Me.cbxGizmo)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.btnGridCol)
        Me.TabPage2.Controls.Add(Me.btnRed)
        Me.TabPage2.Controls.Add(Me.btnGreen)
        Me.TabPage2.Controls.Add(Me.btnBlue)
        Me.TabPage2.Controls.Add(Me.btBlack)
        Me.TabPage2.Controls.Add(Me.btnWhite)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.btnBGCol)
        Me.TabPage2.Controls.Add(Me.Label47)
        Me.TabPage2.Controls.Add(Me.btnVertexSel)
        Me.TabPage2.Controls.Add(Me.btnSoftSelCol)
        Me.TabPage2.Controls.Add(Me.cbxScreenID)
        Me.TabPage2.Controls.Add(Me.numID)
        Me.TabPage2.Controls.Add(Me.cbxIP)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.numPrecision)
        Me.TabPage2.Controls.Add(Me.cbxCrossHairShow)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.numCrossHairSize)
        Me.TabPage2.Controls.Add(Me.btnCrossHairColor)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(432, 440)
        Me.TabPage2.TabIndex = 0
        Me.TabPage2.Text = "Display"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cbxFFD
        '
        Me.cbxFFD.AutoSize = True
        Me.cbxFFD.Checked = True
        Me.cbxFFD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxFFD.Location = New System.Drawing.Point(8, 8)
        Me.cbxFFD.Name = "cbxFFD"
        Me.cbxFFD.TabIndex = 0
        Me.cbxFFD.Text = "FFD Grid"
        '
        'cbxMesh
        '
        Me.cbxMesh.AutoSize = True
        Me.cbxMesh.Checked = True
        Me.cbxMesh.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxMesh.Location = New System.Drawing.Point(110, 8)
        Me.cbxMesh.Name = "cbxMesh"
        Me.cbxMesh.TabIndex = 1
        Me.cbxMesh.Text = "Mesh"
        '
        'cbxBorder
        '
        Me.cbxBorder.AutoSize = True
        Me.cbxBorder.Checked = True
        Me.cbxBorder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxBorder.Location = New System.Drawing.Point(212, 8)
        Me.cbxBorder.Name = "cbxBorder"
        Me.cbxBorder.TabIndex = 2
        Me.cbxBorder.Text = "Border"
        '
        'cbxShowInRenderer
        '
        Me.cbxShowInRenderer.AutoSize = True
        Me.cbxShowInRenderer.Checked = True
        Me.cbxShowInRenderer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxShowInRenderer.Location = New System.Drawing.Point(300, 8)
        Me.cbxShowInRenderer.Name = "cbxShowInRenderer"
        Me.cbxShowInRenderer.TabIndex = 3
        Me.cbxShowInRenderer.Text = "Show In Renderer"
        '
        'cbxBounds
        '
        Me.cbxBounds.AutoSize = True
        Me.cbxBounds.Location = New System.Drawing.Point(8, 32)
        Me.cbxBounds.Name = "cbxBounds"
        Me.cbxBounds.TabIndex = 4
        Me.cbxBounds.Text = "Bounds"
        '
        'cbxVertex
        '
        Me.cbxVertex.AutoSize = True
        Me.cbxVertex.Checked = True
        Me.cbxVertex.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxVertex.Location = New System.Drawing.Point(110, 32)
        Me.cbxVertex.Name = "cbxVertex"
        Me.cbxVertex.TabIndex = 5
        Me.cbxVertex.Text = "Vertices"
        '
        'cbxVertexCross
        '
        Me.cbxVertexCross.AutoSize = True
        Me.cbxVertexCross.Checked = True
        Me.cbxVertexCross.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxVertexCross.Location = New System.Drawing.Point(212, 32)
        Me.cbxVertexCross.Name = "cbxVertexCross"
        Me.cbxVertexCross.TabIndex = 6
        Me.cbxVertexCross.Text = "Vertex Cross"
        '
        'cbxBackFaceSelection
        '
        Me.cbxBackFaceSelection.AutoSize = True
        Me.cbxBackFaceSelection.Location = New System.Drawing.Point(300, 32)
        Me.cbxBackFaceSelection.Name = "cbxBackFaceSelection"
        Me.cbxBackFaceSelection.TabIndex = 7
        Me.cbxBackFaceSelection.Text = "Backface Selection"
        '
        'cbxOrigin
        '
        Me.cbxOrigin.AutoSize = True
        Me.cbxOrigin.Checked = True
        Me.cbxOrigin.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxOrigin.Location = New System.Drawing.Point(8, 56)
        Me.cbxOrigin.Name = "cbxOrigin"
        Me.cbxOrigin.TabIndex = 8
        Me.cbxOrigin.Text = "Origin"
        '
        'cbxGrid
        '
        Me.cbxGrid.AutoSize = True
        Me.cbxGrid.Checked = True
        Me.cbxGrid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxGrid.Location = New System.Drawing.Point(110, 56)
        Me.cbxGrid.Name = "cbxGrid"
        Me.cbxGrid.TabIndex = 9
        Me.cbxGrid.Text = "Grid Lines"
        '
        'cbxGizmo
        '
        Me.cbxGizmo.AutoSize = True
        Me.cbxGizmo.Location = New System.Drawing.Point(212, 56)
        Me.cbxGizmo.Name = "cbxGizmo"
        Me.cbxGizmo.TabIndex = 10
        Me.cbxGizmo.Text = "Gizmo"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 92)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Grid Colour:"
        '
        'btnGridCol
        '
        Me.btnGridCol.BackColor = System.Drawing.Color.White
        Me.btnGridCol.Location = New System.Drawing.Point(100, 87)
        Me.btnGridCol.Name = "btnGridCol"
        Me.btnGridCol.Size = New System.Drawing.Size(40, 23)
        Me.btnGridCol.TabIndex = 12
        Me.btnGridCol.Text = ""
        Me.btnGridCol.UseVisualStyleBackColor = True
        '
        'btnRed
        '
        Me.btnRed.Location = New System.Drawing.Point(146, 87)
        Me.btnRed.Name = "btnRed"
        Me.btnRed.Size = New System.Drawing.Size(52, 23)
        Me.btnRed.TabIndex = 13
        Me.btnRed.Text = "Red"
        Me.btnRed.UseVisualStyleBackColor = True
        '
        'btnGreen
        '
        Me.btnGreen.Location = New System.Drawing.Point(200, 87)
        Me.btnGreen.Name = "btnGreen"
        Me.btnGreen.Size = New System.Drawing.Size(52, 23)
        Me.btnGreen.TabIndex = 14
        Me.btnGreen.Text = "Green"
        Me.btnGreen.UseVisualStyleBackColor = True
        '
        'btnBlue
        '
        Me.btnBlue.Location = New System.Drawing.Point(254, 87)
        Me.btnBlue.Name = "btnBlue"
        Me.btnBlue.Size = New System.Drawing.Size(52, 23)
        Me.btnBlue.TabIndex = 15
        Me.btnBlue.Text = "Blue"
        Me.btnBlue.UseVisualStyleBackColor = True
        '
        'btBlack
        '
        Me.btBlack.Location = New System.Drawing.Point(308, 87)
        Me.btBlack.Name = "btBlack"
        Me.btBlack.Size = New System.Drawing.Size(52, 23)
        Me.btBlack.TabIndex = 16
        Me.btBlack.Text = "Black"
        Me.btBlack.UseVisualStyleBackColor = True
        '
        'btnWhite
        '
        Me.btnWhite.Location = New System.Drawing.Point(362, 87)
        Me.btnWhite.Name = "btnWhite"
        Me.btnWhite.Size = New System.Drawing.Size(52, 23)
        Me.btnWhite.TabIndex = 17
        Me.btnWhite.Text = "White"
        Me.btnWhite.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Background:"
        '
        'btnBGCol
        '
        Me.btnBGCol.BackColor = System.Drawing.Color.Black
        Me.btnBGCol.Location = New System.Drawing.Point(100, 117)
        Me.btnBGCol.Name = "btnBGCol"
        Me.btnBGCol.Size = New System.Drawing.Size(40, 23)
        Me.btnBGCol.TabIndex = 19
        Me.btnBGCol.Text = ""
        Me.btnBGCol.UseVisualStyleBackColor = True
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(8, 152)
        Me.Label47.Name = "Label47"
        Me.Label47.TabIndex = 20
        Me.Label47.Text = "Selection:"
        '
        'btnVertexSel
        '
        Me.btnVertexSel.Location = New System.Drawing.Point(100, 147)
        Me.btnVertexSel.Name = "btnVertexSel"
        Me.btnVertexSel.Size = New System.Drawing.Size(90, 23)
        Me.btnVertexSel.TabIndex = 21
        Me.btnVertexSel.Text = "Selected"
        Me.btnVertexSel.UseVisualStyleBackColor = True
        '
        'btnSoftSelCol
        '
        Me.btnSoftSelCol.Location = New System.Drawing.Point(196, 147)
        Me.btnSoftSelCol.Name = "btnSoftSelCol"
        Me.btnSoftSelCol.Size = New System.Drawing.Size(90, 23)
        Me.btnSoftSelCol.TabIndex = 22
        Me.btnSoftSelCol.Text = "Soft Selected"
        Me.btnSoftSelCol.UseVisualStyleBackColor = True
        '
        'cbxScreenID
        '
        Me.cbxScreenID.AutoSize = True
        Me.cbxScreenID.Location = New System.Drawing.Point(8, 182)
        Me.cbxScreenID.Name = "cbxScreenID"
        Me.cbxScreenID.TabIndex = 23
        Me.cbxScreenID.Text = "Screen ID"
        '
        'numID
        '
        Me.numID.Location = New System.Drawing.Point(100, 180)
        Me.numID.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numID.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numID.Name = "numID"
        Me.numID.Size = New System.Drawing.Size(60, 20)
        Me.numID.TabIndex = 24
        '
        'cbxIP
        '
        Me.cbxIP.AutoSize = True
        Me.cbxIP.Location = New System.Drawing.Point(212, 182)
        Me.cbxIP.Name = "cbxIP"
        Me.cbxIP.TabIndex = 25
        Me.cbxIP.Text = "Show IP"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 210)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Precision:"
        '
        'numPrecision
        '
        Me.numPrecision.DecimalPlaces = 3
        Me.numPrecision.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numPrecision.Location = New System.Drawing.Point(100, 208)
        Me.numPrecision.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numPrecision.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numPrecision.Name = "numPrecision"
        Me.numPrecision.Size = New System.Drawing.Size(80, 20)
        Me.numPrecision.TabIndex = 27
        Me.numPrecision.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cbxCrossHairShow
        '
        Me.cbxCrossHairShow.AutoSize = True
        Me.cbxCrossHairShow.Location = New System.Drawing.Point(8, 242)
        Me.cbxCrossHairShow.Name = "cbxCrossHairShow"
        Me.cbxCrossHairShow.TabIndex = 28
        Me.cbxCrossHairShow.Text = "Crosshair"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(110, 242)
        Me.Label25.Name = "Label25"
        Me.Label25.TabIndex = 29
        Me.Label25.Text = "Size:"
        '
        'numCrossHairSize
        '
        Me.numCrossHairSize.Location = New System.Drawing.Point(150, 240)
        Me.numCrossHairSize.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numCrossHairSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCrossHairSize.Name = "numCrossHairSize"
        Me.numCrossHairSize.Size = New System.Drawing.Size(50, 20)
        Me.numCrossHairSize.TabIndex = 30
        Me.numCrossHairSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCrossHairColor
        '
        Me.btnCrossHairColor.Location = New System.Drawing.Point(212, 237)
        Me.btnCrossHairColor.Name = "btnCrossHairColor"
        Me.btnCrossHairColor.Size = New System.Drawing.Size(80, 23)
        Me.btnCrossHairColor.TabIndex = 31
        Me.btnCrossHairColor.Text = "Colour"
        Me.btnCrossHairColor.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.cbxSoftSelection)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.Controls.Add(Me.numSoftSelectionRange)
        Me.TabPage3.Controls.Add(Me.Label55)
        Me.TabPage3.Controls.Add(Me.cmbAltShiftSel)
        Me.TabPage3.Controls.Add(Me.cbxSwapXY)
        Me.TabPage3.Controls.Add(Me.cbxInvX)
        Me.TabPage3.Controls.Add(Me.cbxInvY)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(432, 440)
        Me.TabPage3.TabIndex = 1
        Me.TabPage3.Text = "Selection"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'cbxSoftSelection
        '
        Me.cbxSoftSelection.AutoSize = True
        Me.cbxSoftSelection.Location = New System.Drawing.Point(8, 10)
        Me.cbxSoftSelection.Name = "cbxSoftSelection"
        Me.cbxSoftSelection.TabIndex = 0
        Me.cbxSoftSelection.Text = "Soft Selection"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(130, 10)
        Me.Label29.Name = "Label29"
        Me.Label29.TabIndex = 1
        Me.Label29.Text = "Range:"
        '
        'numSoftSelectionRange
        '
        Me.numSoftSelectionRange.DecimalPlaces = 3
        Me.numSoftSelectionRange.Increment = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numSoftSelectionRange.Location = New System.Drawing.Point(180, 8)
        Me.numSoftSelectionRange.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numSoftSelectionRange.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numSoftSelectionRange.Name = "numSoftSelectionRange"
        Me.numSoftSelectionRange.Size = New System.Drawing.Size(80, 20)
        Me.numSoftSelectionRange.TabIndex = 2
        Me.numSoftSelectionRange.Value = New Decimal(New Integer() {1, 0, 0, 196608})
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(8, 42)
        Me.Label55.Name = "Label55"
        Me.Label55.TabIndex = 3
        Me.Label55.Text = "Alt+Shift Selection:"
        '
        'cmbAltShiftSel
        '
        Me.cmbAltShiftSel.Items.AddRange(New Object() {"All", "Skip Top", "Skip Bottom", "Skip Both"})
        Me.cmbAltShiftSel.FormattingEnabled = True
        Me.cmbAltShiftSel.Location = New System.Drawing.Point(130, 39)
        Me.cmbAltShiftSel.Name = "cmbAltShiftSel"
        Me.cmbAltShiftSel.Size = New System.Drawing.Size(120, 21)
        Me.cmbAltShiftSel.TabIndex = 4
        Me.cmbAltShiftSel.Text = "All"
        '
        'cbxSwapXY
        '
        Me.cbxSwapXY.AutoSize = True
        Me.cbxSwapXY.Location = New System.Drawing.Point(8, 72)
        Me.cbxSwapXY.Name = "cbxSwapXY"
        Me.cbxSwapXY.TabIndex = 5
        Me.cbxSwapXY.Text = "Swap XY"
        '
        'cbxInvX
        '
        Me.cbxInvX.AutoSize = True
        Me.cbxInvX.Location = New System.Drawing.Point(110, 72)
        Me.cbxInvX.Name = "cbxInvX"
        Me.cbxInvX.TabIndex = 6
        Me.cbxInvX.Text = "Invert X"
        '
        'cbxInvY
        '
        Me.cbxInvY.AutoSize = True
        Me.cbxInvY.Location = New System.Drawing.Point(212, 72)
        Me.cbxInvY.Name = "cbxInvY"
        Me.cbxInvY.TabIndex = 7
        Me.cbxInvY.Text = "Invert Y"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnWireframe)
        Me.TabPage4.Controls.Add(Me.btnTextured)
        Me.TabPage4.Controls.Add(Me.btnLoadTexture)
        Me.TabPage4.Controls.Add(Me.btnDefaultTexture)
        Me.TabPage4.Controls.Add(Me.btnCameraTexture)
        Me.TabPage4.Controls.Add(Me.Label12)
        Me.TabPage4.Controls.Add(Me.numOpacity)
        Me.TabPage4.Controls.Add(Me.cmbVideoInput)
        Me.TabPage4.Controls.Add(Me.btnVideoInput)
        Me.TabPage4.Controls.Add(Me.cbxFlipH)
        Me.TabPage4.Controls.Add(Me.cbxFlipV)
        Me.TabPage4.Controls.Add(Me.cbxBG)
        Me.TabPage4.Controls.Add(Me.btnLoadBG)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(432, 440)
        Me.TabPage4.TabIndex = 2
        Me.TabPage4.Text = "Texture"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnWireframe
        '
        Me.btnWireframe.Location = New System.Drawing.Point(8, 8)
        Me.btnWireframe.Name = "btnWireframe"
        Me.btnWireframe.Size = New System.Drawing.Size(100, 23)
        Me.btnWireframe.TabIndex = 0
        Me.btnWireframe.Text = "Wireframe"
        Me.btnWireframe.UseVisualStyleBackColor = True
        '
        'btnTextured
        '
        Me.btnTextured.Location = New System.Drawing.Point(114, 8)
        Me.btnTextured.Name = "btnTextured"
        Me.btnTextured.Size = New System.Drawing.Size(100, 23)
        Me.btnTextured.TabIndex = 1
        Me.btnTextured.Text = "Textured"
        Me.btnTextured.UseVisualStyleBackColor = True
        '
        'btnLoadTexture
        '
        Me.btnLoadTexture.Location = New System.Drawing.Point(8, 38)
        Me.btnLoadTexture.Name = "btnLoadTexture"
        Me.btnLoadTexture.Size = New System.Drawing.Size(100, 23)
        Me.btnLoadTexture.TabIndex = 2
        Me.btnLoadTexture.Text = "Load Texture..."
        Me.btnLoadTexture.UseVisualStyleBackColor = True
        '
        'btnDefaultTexture
        '
        Me.btnDefaultTexture.Location = New System.Drawing.Point(114, 38)
        Me.btnDefaultTexture.Name = "btnDefaultTexture"
        Me.btnDefaultTexture.Size = New System.Drawing.Size(100, 23)
        Me.btnDefaultTexture.TabIndex = 3
        Me.btnDefaultTexture.Text = "Default Texture"
        Me.btnDefaultTexture.UseVisualStyleBackColor = True
        '
        'btnCameraTexture
        '
        Me.btnCameraTexture.Location = New System.Drawing.Point(220, 38)
        Me.btnCameraTexture.Name = "btnCameraTexture"
        Me.btnCameraTexture.Size = New System.Drawing.Size(140, 23)
        Me.btnCameraTexture.TabIndex = 4
        Me.btnCameraTexture.Text = "Texture From Viewport"
        Me.btnCameraTexture.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(8, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Opacity:"
        '
        'numOpacity
        '
        Me.numOpacity.Location = New System.Drawing.Point(100, 72)
        Me.numOpacity.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numOpacity.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numOpacity.Name = "numOpacity"
        Me.numOpacity.Size = New System.Drawing.Size(60, 20)
        Me.numOpacity.TabIndex = 6
        Me.numOpacity.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'cmbVideoInput
        '
        Me.cmbVideoInput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVideoInput.FormattingEnabled = True
        Me.cmbVideoInput.Location = New System.Drawing.Point(8, 103)
        Me.cmbVideoInput.Name = "cmbVideoInput"
        Me.cmbVideoInput.Size = New System.Drawing.Size(200, 21)
        Me.cmbVideoInput.TabIndex = 7
        '
        'btnVideoInput
        '
        Me.btnVideoInput.Location = New System.Drawing.Point(214, 102)
        Me.btnVideoInput.Name = "btnVideoInput"
        Me.btnVideoInput.Size = New System.Drawing.Size(100, 23)
        Me.btnVideoInput.TabIndex = 8
        Me.btnVideoInput.Text = "Video Input"
        Me.btnVideoInput.UseVisualStyleBackColor = True
        '
        'cbxFlipH
        '
        Me.cbxFlipH.AutoSize = True
        Me.cbxFlipH.Location = New System.Drawing.Point(8, 132)
        Me.cbxFlipH.Name = "cbxFlipH"
        Me.cbxFlipH.TabIndex = 9
        Me.cbxFlipH.Text = "Flip Video H"
        '
        'cbxFlipV
        '
        Me.cbxFlipV.AutoSize = True
        Me.cbxFlipV.Location = New System.Drawing.Point(110, 132)
        Me.cbxFlipV.Name = "cbxFlipV"
        Me.cbxFlipV.TabIndex = 10
        Me.cbxFlipV.Text = "Flip Video V"
        '
        'cbxBG
        '
        Me.cbxBG.AutoSize = True
        Me.cbxBG.Location = New System.Drawing.Point(8, 164)
        Me.cbxBG.Name = "cbxBG"
        Me.cbxBG.TabIndex = 11
        Me.cbxBG.Text = "Background Image"
        '
        'btnLoadBG
        '
        Me.btnLoadBG.Location = New System.Drawing.Point(150, 160)
        Me.btnLoadBG.Name = "btnLoadBG"
        Me.btnLoadBG.Size = New System.Drawing.Size(120, 23)
        Me.btnLoadBG.TabIndex = 12
        Me.btnLoadBG.Text = "Load Background..."
        Me.btnLoadBG.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Label10)
        Me.TabPage5.Controls.Add(Me.TrackBar1)
        Me.TabPage5.Controls.Add(Me.btnWhiteMask)
        Me.TabPage5.Controls.Add(Me.btnMaskblack)
        Me.TabPage5.Controls.Add(Me.btnInvMask)
        Me.TabPage5.Controls.Add(Me.btnTextureMask)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(432, 440)
        Me.TabPage5.TabIndex = 3
        Me.TabPage5.Text = "Mask"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 14)
        Me.Label10.Name = "Label10"
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Brush Size:"
        '
        'TrackBar1
        '
        Me.TrackBar1.LargeChange = 10
        Me.TrackBar1.Location = New System.Drawing.Point(90, 8)
        Me.TrackBar1.Maximum = 500
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(330, 45)
        Me.TrackBar1.TabIndex = 1
        Me.TrackBar1.TickFrequency = 50
        Me.TrackBar1.Value = 100
        '
        'btnWhiteMask
        '
        Me.btnWhiteMask.Location = New System.Drawing.Point(8, 64)
        Me.btnWhiteMask.Name = "btnWhiteMask"
        Me.btnWhiteMask.Size = New System.Drawing.Size(90, 23)
        Me.btnWhiteMask.TabIndex = 2
        Me.btnWhiteMask.Text = "White"
        Me.btnWhiteMask.UseVisualStyleBackColor = True
        '
        'btnMaskblack
        '
        Me.btnMaskblack.Location = New System.Drawing.Point(104, 64)
        Me.btnMaskblack.Name = "btnMaskblack"
        Me.btnMaskblack.Size = New System.Drawing.Size(90, 23)
        Me.btnMaskblack.TabIndex = 3
        Me.btnMaskblack.Text = "Black"
        Me.btnMaskblack.UseVisualStyleBackColor = True
        '
        'btnInvMask
        '
        Me.btnInvMask.Location = New System.Drawing.Point(200, 64)
        Me.btnInvMask.Name = "btnInvMask"
        Me.btnInvMask.Size = New System.Drawing.Size(90, 23)
        Me.btnInvMask.TabIndex = 4
        Me.btnInvMask.Text = "Invert"
        Me.btnInvMask.UseVisualStyleBackColor = True
        '
        'btnTextureMask
        '
        Me.btnTextureMask.Location = New System.Drawing.Point(8, 94)
        Me.btnTextureMask.Name = "btnTextureMask"
        Me.btnTextureMask.Size = New System.Drawing.Size(186, 23)
        Me.btnTextureMask.TabIndex = 5
        Me.btnTextureMask.Text = "Texture As Mask"
        Me.btnTextureMask.UseVisualStyleBackColor = True
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.Label1)
        Me.TabPage9.Controls.Add(Me.numResX)
        Me.TabPage9.Controls.Add(Me.Label2)
        Me.TabPage9.Controls.Add(Me.numResY)
        Me.TabPage9.Controls.Add(Me.Label6)
        Me.TabPage9.Controls.Add(Me.numZoom)
        Me.TabPage9.Controls.Add(Me.Label9)
        Me.TabPage9.Controls.Add(Me.numAspect)
        Me.TabPage9.Controls.Add(Me.btnRstZoom)
        Me.TabPage9.Controls.Add(Me.Label7)
        Me.TabPage9.Controls.Add(Me.numXOff)
        Me.TabPage9.Controls.Add(Me.Label8)
        Me.TabPage9.Controls.Add(Me.numYOff)
        Me.TabPage9.Controls.Add(Me.Label11)
        Me.TabPage9.Controls.Add(Me.numZ)
        Me.TabPage9.Controls.Add(Me.btnRstOffset)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(432, 440)
        Me.TabPage9.TabIndex = 4
        Me.TabPage9.Text = "Mesh"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Resolution X:"
        '
        'numResX
        '
        Me.numResX.Location = New System.Drawing.Point(100, 10)
        Me.numResX.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numResX.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numResX.Name = "numResX"
        Me.numResX.Size = New System.Drawing.Size(60, 20)
        Me.numResX.TabIndex = 1
        Me.numResX.Value = New Decimal(New Integer() {32, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(220, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Resolution Y:"
        '
        'numResY
        '
        Me.numResY.Location = New System.Drawing.Point(312, 10)
        Me.numResY.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.numResY.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numResY.Name = "numResY"
        Me.numResY.Size = New System.Drawing.Size(60, 20)
        Me.numResY.TabIndex = 3
        Me.numResY.Value = New Decimal(New Integer() {24, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 44)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Zoom:"
        '
        'numZoom
        '
        Me.numZoom.DecimalPlaces = 3
        Me.numZoom.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numZoom.Location = New System.Drawing.Point(100, 42)
        Me.numZoom.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numZoom.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numZoom.Name = "numZoom"
        Me.numZoom.Size = New System.Drawing.Size(80, 20)
        Me.numZoom.TabIndex = 5
        Me.numZoom.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(220, 44)
        Me.Label9.Name = "Label9"
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Aspect:"
        '
        'numAspect
        '
        Me.numAspect.DecimalPlaces = 3
        Me.numAspect.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numAspect.Location = New System.Drawing.Point(312, 42)
        Me.numAspect.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numAspect.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numAspect.Name = "numAspect"
        Me.numAspect.Size = New System.Drawing.Size(80, 20)
        Me.numAspect.TabIndex = 7
        Me.numAspect.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnRstZoom
        '
        Me.btnRstZoom.Location = New System.Drawing.Point(100, 68)
        Me.btnRstZoom.Name = "btnRstZoom"
        Me.btnRstZoom.Size = New System.Drawing.Size(100, 23)
        Me.btnRstZoom.TabIndex = 8
        Me.btnRstZoom.Text = "Reset Zoom"
        Me.btnRstZoom.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "X Offset:"
        '
        'numXOff
        '
        Me.numXOff.DecimalPlaces = 3
        Me.numXOff.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numXOff.Location = New System.Drawing.Point(100, 104)
        Me.numXOff.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numXOff.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.numXOff.Name = "numXOff"
        Me.numXOff.Size = New System.Drawing.Size(80, 20)
        Me.numXOff.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(220, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Y Offset:"
        '
        'numYOff
        '
        Me.numYOff.DecimalPlaces = 3
        Me.numYOff.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numYOff.Location = New System.Drawing.Point(312, 104)
        Me.numYOff.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numYOff.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.numYOff.Name = "numYOff"
        Me.numYOff.Size = New System.Drawing.Size(80, 20)
        Me.numYOff.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 132)
        Me.Label11.Name = "Label11"
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "Z Offset:"
        '
        'numZ
        '
        Me.numZ.DecimalPlaces = 3
        Me.numZ.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numZ.Location = New System.Drawing.Point(100, 130)
        Me.numZ.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numZ.Minimum = New Decimal(New Integer() {1000, 0, 0, -2147483648})
        Me.numZ.Name = "numZ"
        Me.numZ.Size = New System.Drawing.Size(80, 20)
        Me.numZ.TabIndex = 14
        '
        'btnRstOffset
        '
        Me.btnRstOffset.Location = New System.Drawing.Point(100, 156)
        Me.btnRstOffset.Name = "btnRstOffset"
        Me.btnRstOffset.Size = New System.Drawing.Size(100, 23)
        Me.btnRstOffset.TabIndex = 15
        Me.btnRstOffset.Text = "Reset Offset"
        Me.btnRstOffset.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cbxPBLink)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.numSite)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.numDevice)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.numInterval)
        Me.TabPage1.Controls.Add(Me.cbxEnablePBCam)
        Me.TabPage1.Controls.Add(Me.Label51)
        Me.TabPage1.Controls.Add(Me.numPBCamInterval)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.numPBCamSite)
        Me.TabPage1.Controls.Add(Me.Label33)
        Me.TabPage1.Controls.Add(Me.numPBCamDevice)
        Me.TabPage1.Controls.Add(Me.Label54)
        Me.TabPage1.Controls.Add(Me.numPBLightSite)
        Me.TabPage1.Controls.Add(Me.Label53)
        Me.TabPage1.Controls.Add(Me.numPBLightDevice)
        Me.TabPage1.Controls.Add(Me.btnPBCamUpdate)
        Me.TabPage1.Controls.Add(Me.btnPBLightUpdate)
        Me.TabPage1.Controls.Add(Me.btnUpdateCamLight)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(432, 440)
        Me.TabPage1.TabIndex = 5
        Me.TabPage1.Text = "PB Link"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cbxPBLink
        '
        Me.cbxPBLink.AutoSize = True
        Me.cbxPBLink.Location = New System.Drawing.Point(8, 10)
        Me.cbxPBLink.Name = "cbxPBLink"
        Me.cbxPBLink.TabIndex = 0
        Me.cbxPBLink.Text = "PB Link"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 38)
        Me.Label14.Name = "Label14"
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "Site:"
        '
        'numSite
        '
        Me.numSite.Location = New System.Drawing.Point(100, 36)
        Me.numSite.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numSite.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numSite.Name = "numSite"
        Me.numSite.Size = New System.Drawing.Size(60, 20)
        Me.numSite.TabIndex = 2
        Me.numSite.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(220, 38)
        Me.Label13.Name = "Label13"
        Me.Label13.TabIndex = 3
        Me.Label13.Text = "Device:"
        '
        'numDevice
        '
        Me.numDevice.Location = New System.Drawing.Point(312, 36)
        Me.numDevice.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numDevice.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numDevice.Name = "numDevice"
        Me.numDevice.Size = New System.Drawing.Size(60, 20)
        Me.numDevice.TabIndex = 4
        Me.numDevice.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 66)
        Me.Label15.Name = "Label15"
        Me.Label15.TabIndex = 5
        Me.Label15.Text = "Interval:"
        '
        'numInterval
        '
        Me.numInterval.Location = New System.Drawing.Point(100, 64)
        Me.numInterval.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numInterval.Name = "numInterval"
        Me.numInterval.Size = New System.Drawing.Size(60, 20)
        Me.numInterval.TabIndex = 6
        Me.numInterval.Value = New Decimal(New Integer() {40, 0, 0, 0})
        '
        'cbxEnablePBCam
        '
        Me.cbxEnablePBCam.AutoSize = True
        Me.cbxEnablePBCam.Location = New System.Drawing.Point(8, 102)
        Me.cbxEnablePBCam.Name = "cbxEnablePBCam"
        Me.cbxEnablePBCam.TabIndex = 7
        Me.cbxEnablePBCam.Text = "PB Camera Sync"
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(220, 102)
        Me.Label51.Name = "Label51"
        Me.Label51.TabIndex = 8
        Me.Label51.Text = "Interval (ms):"
        '
        'numPBCamInterval
        '
        Me.numPBCamInterval.Location = New System.Drawing.Point(312, 100)
        Me.numPBCamInterval.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numPBCamInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPBCamInterval.Name = "numPBCamInterval"
        Me.numPBCamInterval.Size = New System.Drawing.Size(60, 20)
        Me.numPBCamInterval.TabIndex = 9
        Me.numPBCamInterval.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(8, 130)
        Me.Label32.Name = "Label32"
        Me.Label32.TabIndex = 10
        Me.Label32.Text = "Cam Site:"
        '
        'numPBCamSite
        '
        Me.numPBCamSite.Location = New System.Drawing.Point(100, 128)
        Me.numPBCamSite.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numPBCamSite.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numPBCamSite.Name = "numPBCamSite"
        Me.numPBCamSite.Size = New System.Drawing.Size(60, 20)
        Me.numPBCamSite.TabIndex = 11
        Me.numPBCamSite.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(220, 130)
        Me.Label33.Name = "Label33"
        Me.Label33.TabIndex = 12
        Me.Label33.Text = "Cam Device:"
        '
        'numPBCamDevice
        '
        Me.numPBCamDevice.Location = New System.Drawing.Point(312, 128)
        Me.numPBCamDevice.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numPBCamDevice.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numPBCamDevice.Name = "numPBCamDevice"
        Me.numPBCamDevice.Size = New System.Drawing.Size(60, 20)
        Me.numPBCamDevice.TabIndex = 13
        Me.numPBCamDevice.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(8, 158)
        Me.Label54.Name = "Label54"
        Me.Label54.TabIndex = 14
        Me.Label54.Text = "Light Site:"
        '
        'numPBLightSite
        '
        Me.numPBLightSite.Location = New System.Drawing.Point(100, 156)
        Me.numPBLightSite.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numPBLightSite.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numPBLightSite.Name = "numPBLightSite"
        Me.numPBLightSite.Size = New System.Drawing.Size(60, 20)
        Me.numPBLightSite.TabIndex = 15
        Me.numPBLightSite.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label53
        '
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(220, 158)
        Me.Label53.Name = "Label53"
        Me.Label53.TabIndex = 16
        Me.Label53.Text = "Light Device:"
        '
        'numPBLightDevice
        '
        Me.numPBLightDevice.Location = New System.Drawing.Point(312, 156)
        Me.numPBLightDevice.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numPBLightDevice.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numPBLightDevice.Name = "numPBLightDevice"
        Me.numPBLightDevice.Size = New System.Drawing.Size(60, 20)
        Me.numPBLightDevice.TabIndex = 17
        Me.numPBLightDevice.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnPBCamUpdate
        '
        Me.btnPBCamUpdate.Location = New System.Drawing.Point(8, 188)
        Me.btnPBCamUpdate.Name = "btnPBCamUpdate"
        Me.btnPBCamUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnPBCamUpdate.TabIndex = 18
        Me.btnPBCamUpdate.Text = "Update Cam"
        Me.btnPBCamUpdate.UseVisualStyleBackColor = True
        '
        'btnPBLightUpdate
        '
        Me.btnPBLightUpdate.Location = New System.Drawing.Point(114, 188)
        Me.btnPBLightUpdate.Name = "btnPBLightUpdate"
        Me.btnPBLightUpdate.Size = New System.Drawing.Size(100, 23)
        Me.btnPBLightUpdate.TabIndex = 19
        Me.btnPBLightUpdate.Text = "Update Light"
        Me.btnPBLightUpdate.UseVisualStyleBackColor = True
        '
        'btnUpdateCamLight
        '
        Me.btnUpdateCamLight.Location = New System.Drawing.Point(220, 188)
        Me.btnUpdateCamLight.Name = "btnUpdateCamLight"
        Me.btnUpdateCamLight.Size = New System.Drawing.Size(130, 23)
        Me.btnUpdateCamLight.TabIndex = 20
        Me.btnUpdateCamLight.Text = "Update Cam + Light"
        Me.btnUpdateCamLight.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.Label19)
        Me.TabPage6.Controls.Add(Me.numCamX)
        Me.TabPage6.Controls.Add(Me.Label26)
        Me.TabPage6.Controls.Add(Me.numLookX)
        Me.TabPage6.Controls.Add(Me.Label18)
        Me.TabPage6.Controls.Add(Me.numCamY)
        Me.TabPage6.Controls.Add(Me.Label27)
        Me.TabPage6.Controls.Add(Me.numLookY)
        Me.TabPage6.Controls.Add(Me.Label17)
        Me.TabPage6.Controls.Add(Me.numCamZ)
        Me.TabPage6.Controls.Add(Me.Label28)
        Me.TabPage6.Controls.Add(Me.numLookZ)
        Me.TabPage6.Controls.Add(Me.Label36)
        Me.TabPage6.Controls.Add(Me.numCamRoll)
        Me.TabPage6.Controls.Add(Me.Label42)
        Me.TabPage6.Controls.Add(Me.numCamAspect)
        Me.TabPage6.Controls.Add(Me.Label16)
        Me.TabPage6.Controls.Add(Me.numCamFOV)
        Me.TabPage6.Controls.Add(Me.Label37)
        Me.TabPage6.Controls.Add(Me.numCamNear)
        Me.TabPage6.Controls.Add(Me.Label34)
        Me.TabPage6.Controls.Add(Me.numLens)
        Me.TabPage6.Controls.Add(Me.Label38)
        Me.TabPage6.Controls.Add(Me.numCamFar)
        Me.TabPage6.Controls.Add(Me.Label39)
        Me.TabPage6.Controls.Add(Me.numLensX)
        Me.TabPage6.Controls.Add(Me.Label40)
        Me.TabPage6.Controls.Add(Me.numLensY)
        Me.TabPage6.Controls.Add(Me.btnCalc)
        Me.TabPage6.Controls.Add(Me.btnCamDefault)
        Me.TabPage6.Controls.Add(Me.RBCoarseMode)
        Me.TabPage6.Controls.Add(Me.RBFineMode)
        Me.TabPage6.Controls.Add(Me.RBFinestMode)
        Me.TabPage6.Controls.Add(Me.lblSpecularCol)
        Me.TabPage6.Controls.Add(Me.btnLightCol)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(432, 440)
        Me.TabPage6.TabIndex = 6
        Me.TabPage6.Text = "Camera"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 12)
        Me.Label19.Name = "Label19"
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Cam X:"
        '
        'numCamX
        '
        Me.numCamX.DecimalPlaces = 3
        Me.numCamX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamX.Location = New System.Drawing.Point(90, 10)
        Me.numCamX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numCamX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numCamX.Name = "numCamX"
        Me.numCamX.Size = New System.Drawing.Size(90, 20)
        Me.numCamX.TabIndex = 1
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(220, 12)
        Me.Label26.Name = "Label26"
        Me.Label26.TabIndex = 2
        Me.Label26.Text = "Look X:"
        '
        'numLookX
        '
        Me.numLookX.DecimalPlaces = 3
        Me.numLookX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numLookX.Location = New System.Drawing.Point(302, 10)
        Me.numLookX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numLookX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numLookX.Name = "numLookX"
        Me.numLookX.Size = New System.Drawing.Size(90, 20)
        Me.numLookX.TabIndex = 3
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 38)
        Me.Label18.Name = "Label18"
        Me.Label18.TabIndex = 4
        Me.Label18.Text = "Cam Y:"
        '
        'numCamY
        '
        Me.numCamY.DecimalPlaces = 3
        Me.numCamY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamY.Location = New System.Drawing.Point(90, 36)
        Me.numCamY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numCamY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numCamY.Name = "numCamY"
        Me.numCamY.Size = New System.Drawing.Size(90, 20)
        Me.numCamY.TabIndex = 5
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(220, 38)
        Me.Label27.Name = "Label27"
        Me.Label27.TabIndex = 6
        Me.Label27.Text = "Look Y:"
        '
        'numLookY
        '
        Me.numLookY.DecimalPlaces = 3
        Me.numLookY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numLookY.Location = New System.Drawing.Point(302, 36)
        Me.numLookY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numLookY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numLookY.Name = "numLookY"
        Me.numLookY.Size = New System.Drawing.Size(90, 20)
        Me.numLookY.TabIndex = 7
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 64)
        Me.Label17.Name = "Label17"
        Me.Label17.TabIndex = 8
        Me.Label17.Text = "Cam Z:"
        '
        'numCamZ
        '
        Me.numCamZ.DecimalPlaces = 3
        Me.numCamZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamZ.Location = New System.Drawing.Point(90, 62)
        Me.numCamZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numCamZ.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numCamZ.Name = "numCamZ"
        Me.numCamZ.Size = New System.Drawing.Size(90, 20)
        Me.numCamZ.TabIndex = 9
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(220, 64)
        Me.Label28.Name = "Label28"
        Me.Label28.TabIndex = 10
        Me.Label28.Text = "Look Z:"
        '
        'numLookZ
        '
        Me.numLookZ.DecimalPlaces = 3
        Me.numLookZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numLookZ.Location = New System.Drawing.Point(302, 62)
        Me.numLookZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numLookZ.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numLookZ.Name = "numLookZ"
        Me.numLookZ.Size = New System.Drawing.Size(90, 20)
        Me.numLookZ.TabIndex = 11
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(8, 90)
        Me.Label36.Name = "Label36"
        Me.Label36.TabIndex = 12
        Me.Label36.Text = "Roll:"
        '
        'numCamRoll
        '
        Me.numCamRoll.DecimalPlaces = 3
        Me.numCamRoll.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamRoll.Location = New System.Drawing.Point(90, 88)
        Me.numCamRoll.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.numCamRoll.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.numCamRoll.Name = "numCamRoll"
        Me.numCamRoll.Size = New System.Drawing.Size(90, 20)
        Me.numCamRoll.TabIndex = 13
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(220, 90)
        Me.Label42.Name = "Label42"
        Me.Label42.TabIndex = 14
        Me.Label42.Text = "Aspect:"
        '
        'numCamAspect
        '
        Me.numCamAspect.DecimalPlaces = 3
        Me.numCamAspect.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamAspect.Location = New System.Drawing.Point(302, 88)
        Me.numCamAspect.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numCamAspect.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numCamAspect.Name = "numCamAspect"
        Me.numCamAspect.Size = New System.Drawing.Size(90, 20)
        Me.numCamAspect.TabIndex = 15
        Me.numCamAspect.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(8, 116)
        Me.Label16.Name = "Label16"
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "FOV:"
        '
        'numCamFOV
        '
        Me.numCamFOV.DecimalPlaces = 3
        Me.numCamFOV.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamFOV.Location = New System.Drawing.Point(90, 114)
        Me.numCamFOV.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.numCamFOV.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numCamFOV.Name = "numCamFOV"
        Me.numCamFOV.Size = New System.Drawing.Size(90, 20)
        Me.numCamFOV.TabIndex = 17
        Me.numCamFOV.Value = New Decimal(New Integer() {35489, 0, 0, 196608})
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(220, 116)
        Me.Label37.Name = "Label37"
        Me.Label37.TabIndex = 18
        Me.Label37.Text = "Near:"
        '
        'numCamNear
        '
        Me.numCamNear.DecimalPlaces = 3
        Me.numCamNear.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamNear.Location = New System.Drawing.Point(302, 114)
        Me.numCamNear.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numCamNear.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numCamNear.Name = "numCamNear"
        Me.numCamNear.Size = New System.Drawing.Size(90, 20)
        Me.numCamNear.TabIndex = 19
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Location = New System.Drawing.Point(8, 142)
        Me.Label34.Name = "Label34"
        Me.Label34.TabIndex = 20
        Me.Label34.Text = "Lens Ratio:"
        '
        'numLens
        '
        Me.numLens.DecimalPlaces = 3
        Me.numLens.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numLens.Location = New System.Drawing.Point(90, 140)
        Me.numLens.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.numLens.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numLens.Name = "numLens"
        Me.numLens.Size = New System.Drawing.Size(90, 20)
        Me.numLens.TabIndex = 21
        Me.numLens.Value = New Decimal(New Integer() {1562, 0, 0, 196608})
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(220, 142)
        Me.Label38.Name = "Label38"
        Me.Label38.TabIndex = 22
        Me.Label38.Text = "Far:"
        '
        'numCamFar
        '
        Me.numCamFar.DecimalPlaces = 3
        Me.numCamFar.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numCamFar.Location = New System.Drawing.Point(302, 140)
        Me.numCamFar.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numCamFar.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numCamFar.Name = "numCamFar"
        Me.numCamFar.Size = New System.Drawing.Size(90, 20)
        Me.numCamFar.TabIndex = 23
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(8, 168)
        Me.Label39.Name = "Label39"
        Me.Label39.TabIndex = 24
        Me.Label39.Text = "Lens Shift X:"
        '
        'numLensX
        '
        Me.numLensX.DecimalPlaces = 3
        Me.numLensX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numLensX.Location = New System.Drawing.Point(90, 166)
        Me.numLensX.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numLensX.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.numLensX.Name = "numLensX"
        Me.numLensX.Size = New System.Drawing.Size(90, 20)
        Me.numLensX.TabIndex = 25
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(220, 168)
        Me.Label40.Name = "Label40"
        Me.Label40.TabIndex = 26
        Me.Label40.Text = "Lens Shift Y:"
        '
        'numLensY
        '
        Me.numLensY.DecimalPlaces = 3
        Me.numLensY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numLensY.Location = New System.Drawing.Point(302, 166)
        Me.numLensY.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numLensY.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.numLensY.Name = "numLensY"
        Me.numLensY.Size = New System.Drawing.Size(90, 20)
        Me.numLensY.TabIndex = 27
        '
        'btnCalc
        '
        Me.btnCalc.Location = New System.Drawing.Point(8, 194)
        Me.btnCalc.Name = "btnCalc"
        Me.btnCalc.Size = New System.Drawing.Size(120, 23)
        Me.btnCalc.TabIndex = 28
        Me.btnCalc.Text = "FOV Calculator..."
        Me.btnCalc.UseVisualStyleBackColor = True
        '
        'btnCamDefault
        '
        Me.btnCamDefault.Location = New System.Drawing.Point(134, 194)
        Me.btnCamDefault.Name = "btnCamDefault"
        Me.btnCamDefault.Size = New System.Drawing.Size(110, 23)
        Me.btnCamDefault.TabIndex = 29
        Me.btnCamDefault.Text = "Default Camera"
        Me.btnCamDefault.UseVisualStyleBackColor = True
        '
        'RBCoarseMode
        '
        Me.RBCoarseMode.AutoSize = True
        Me.RBCoarseMode.Checked = True
        Me.RBCoarseMode.Location = New System.Drawing.Point(8, 226)
        Me.RBCoarseMode.Name = "RBCoarseMode"
        Me.RBCoarseMode.TabIndex = 30
        Me.RBCoarseMode.TabStop = True
        Me.RBCoarseMode.Text = "Coarse"
        Me.RBCoarseMode.UseVisualStyleBackColor = True
        '
        'RBFineMode
        '
        Me.RBFineMode.AutoSize = True
        Me.RBFineMode.Location = New System.Drawing.Point(110, 226)
        Me.RBFineMode.Name = "RBFineMode"
        Me.RBFineMode.TabIndex = 31
        Me.RBFineMode.Text = "Fine"
        Me.RBFineMode.UseVisualStyleBackColor = True
        '
        'RBFinestMode
        '
        Me.RBFinestMode.AutoSize = True
        Me.RBFinestMode.Location = New System.Drawing.Point(212, 226)
        Me.RBFinestMode.Name = "RBFinestMode"
        Me.RBFinestMode.TabIndex = 32
        Me.RBFinestMode.Text = "Finest"
        Me.RBFinestMode.UseVisualStyleBackColor = True
        '
        'lblSpecularCol
        '
        Me.lblSpecularCol.AutoSize = True
        Me.lblSpecularCol.Location = New System.Drawing.Point(220, 260)
        Me.lblSpecularCol.Name = "lblSpecularCol"
        Me.lblSpecularCol.TabIndex = 33
        Me.lblSpecularCol.Text = "Light Colour:"
        '
        'btnLightCol
        '
        Me.btnLightCol.Location = New System.Drawing.Point(302, 255)
        Me.btnLightCol.Name = "btnLightCol"
        Me.btnLightCol.Size = New System.Drawing.Size(40, 23)
        Me.btnLightCol.TabIndex = 34
        Me.btnLightCol.Text = ""
        Me.btnLightCol.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.GroupBox1)
        Me.TabPage7.Controls.Add(Me.GroupBox2)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(432, 440)
        Me.TabPage7.TabIndex = 7
        Me.TabPage7.Text = "Calibration"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbMarker)
        Me.GroupBox1.Controls.Add(Me.btnAddMarker)
        Me.GroupBox1.Controls.Add(Me.btnDeleteMarker)
        Me.GroupBox1.Controls.Add(Me.btnDeleteAllMarkers)
        Me.GroupBox1.Controls.Add(Me.btnMarkerCol)
        Me.GroupBox1.Controls.Add(Me.Label43)
        Me.GroupBox1.Controls.Add(Me.numMarkerX)
        Me.GroupBox1.Controls.Add(Me.Label44)
        Me.GroupBox1.Controls.Add(Me.numMarkerY)
        Me.GroupBox1.Controls.Add(Me.Label45)
        Me.GroupBox1.Controls.Add(Me.numMarkerZ)
        Me.GroupBox1.Controls.Add(Me.Label46)
        Me.GroupBox1.Controls.Add(Me.numMarkerRadius)
        Me.GroupBox1.Controls.Add(Me.Label50)
        Me.GroupBox1.Controls.Add(Me.numMarkerScreenX)
        Me.GroupBox1.Controls.Add(Me.Label49)
        Me.GroupBox1.Controls.Add(Me.numMarkerScreenY)
        Me.GroupBox1.Controls.Add(Me.btnMarkerSnapToVertex)
        Me.GroupBox1.Controls.Add(Me.btnSnapToSelectedVertex)
        Me.GroupBox1.Controls.Add(Me.cbxMarkerSnap)
        Me.GroupBox1.Controls.Add(Me.cbxShow3DMarker)
        Me.GroupBox1.Controls.Add(Me.cbxShowMarkerIDs)
        Me.GroupBox1.Controls.Add(Me.cbxMarkerOverlay)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(420, 194)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.Text = "Markers"
        '
        'cmbMarker
        '
        Me.cmbMarker.FormattingEnabled = True
        Me.cmbMarker.Location = New System.Drawing.Point(8, 20)
        Me.cmbMarker.Name = "cmbMarker"
        Me.cmbMarker.Size = New System.Drawing.Size(120, 21)
        Me.cmbMarker.TabIndex = 0
        '
        'btnAddMarker
        '
        Me.btnAddMarker.Location = New System.Drawing.Point(134, 19)
        Me.btnAddMarker.Name = "btnAddMarker"
        Me.btnAddMarker.Size = New System.Drawing.Size(60, 23)
        Me.btnAddMarker.TabIndex = 1
        Me.btnAddMarker.Text = "Add"
        Me.btnAddMarker.UseVisualStyleBackColor = True
        '
        'btnDeleteMarker
        '
        Me.btnDeleteMarker.Location = New System.Drawing.Point(198, 19)
        Me.btnDeleteMarker.Name = "btnDeleteMarker"
        Me.btnDeleteMarker.Size = New System.Drawing.Size(60, 23)
        Me.btnDeleteMarker.TabIndex = 2
        Me.btnDeleteMarker.Text = "Delete"
        Me.btnDeleteMarker.UseVisualStyleBackColor = True
        '
        'btnDeleteAllMarkers
        '
        Me.btnDeleteAllMarkers.Location = New System.Drawing.Point(262, 19)
        Me.btnDeleteAllMarkers.Name = "btnDeleteAllMarkers"
        Me.btnDeleteAllMarkers.Size = New System.Drawing.Size(70, 23)
        Me.btnDeleteAllMarkers.TabIndex = 3
        Me.btnDeleteAllMarkers.Text = "Delete All"
        Me.btnDeleteAllMarkers.UseVisualStyleBackColor = True
        '
        'btnMarkerCol
        '
        Me.btnMarkerCol.BackColor = System.Drawing.Color.Yellow
        Me.btnMarkerCol.Location = New System.Drawing.Point(336, 19)
        Me.btnMarkerCol.Name = "btnMarkerCol"
        Me.btnMarkerCol.Size = New System.Drawing.Size(70, 23)
        Me.btnMarkerCol.TabIndex = 4
        Me.btnMarkerCol.Text = "Colour"
        Me.btnMarkerCol.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(8, 54)
        Me.Label43.Name = "Label43"
        Me.Label43.TabIndex = 5
        Me.Label43.Text = "X:"
        '
        'numMarkerX
        '
        Me.numMarkerX.DecimalPlaces = 3
        Me.numMarkerX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numMarkerX.Location = New System.Drawing.Point(28, 52)
        Me.numMarkerX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMarkerX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numMarkerX.Name = "numMarkerX"
        Me.numMarkerX.Size = New System.Drawing.Size(80, 20)
        Me.numMarkerX.TabIndex = 6
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(120, 54)
        Me.Label44.Name = "Label44"
        Me.Label44.TabIndex = 7
        Me.Label44.Text = "Y:"
        '
        'numMarkerY
        '
        Me.numMarkerY.DecimalPlaces = 3
        Me.numMarkerY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numMarkerY.Location = New System.Drawing.Point(140, 52)
        Me.numMarkerY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMarkerY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numMarkerY.Name = "numMarkerY"
        Me.numMarkerY.Size = New System.Drawing.Size(80, 20)
        Me.numMarkerY.TabIndex = 8
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(232, 54)
        Me.Label45.Name = "Label45"
        Me.Label45.TabIndex = 9
        Me.Label45.Text = "Z:"
        '
        'numMarkerZ
        '
        Me.numMarkerZ.DecimalPlaces = 3
        Me.numMarkerZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numMarkerZ.Location = New System.Drawing.Point(252, 52)
        Me.numMarkerZ.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMarkerZ.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numMarkerZ.Name = "numMarkerZ"
        Me.numMarkerZ.Size = New System.Drawing.Size(80, 20)
        Me.numMarkerZ.TabIndex = 10
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(8, 82)
        Me.Label46.Name = "Label46"
        Me.Label46.TabIndex = 11
        Me.Label46.Text = "Radius:"
        '
        'numMarkerRadius
        '
        Me.numMarkerRadius.DecimalPlaces = 3
        Me.numMarkerRadius.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numMarkerRadius.Location = New System.Drawing.Point(58, 80)
        Me.numMarkerRadius.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numMarkerRadius.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numMarkerRadius.Name = "numMarkerRadius"
        Me.numMarkerRadius.Size = New System.Drawing.Size(70, 20)
        Me.numMarkerRadius.TabIndex = 12
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(136, 82)
        Me.Label50.Name = "Label50"
        Me.Label50.TabIndex = 13
        Me.Label50.Text = "Screen X:"
        '
        'numMarkerScreenX
        '
        Me.numMarkerScreenX.DecimalPlaces = 2
        Me.numMarkerScreenX.Location = New System.Drawing.Point(192, 80)
        Me.numMarkerScreenX.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMarkerScreenX.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numMarkerScreenX.Name = "numMarkerScreenX"
        Me.numMarkerScreenX.Size = New System.Drawing.Size(70, 20)
        Me.numMarkerScreenX.TabIndex = 14
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(270, 82)
        Me.Label49.Name = "Label49"
        Me.Label49.TabIndex = 15
        Me.Label49.Text = "Screen Y:"
        '
        'numMarkerScreenY
        '
        Me.numMarkerScreenY.DecimalPlaces = 2
        Me.numMarkerScreenY.Location = New System.Drawing.Point(328, 80)
        Me.numMarkerScreenY.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMarkerScreenY.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numMarkerScreenY.Name = "numMarkerScreenY"
        Me.numMarkerScreenY.Size = New System.Drawing.Size(70, 20)
        Me.numMarkerScreenY.TabIndex = 16
        '
        'btnMarkerSnapToVertex
        '
        Me.btnMarkerSnapToVertex.Location = New System.Drawing.Point(8, 108)
        Me.btnMarkerSnapToVertex.Name = "btnMarkerSnapToVertex"
        Me.btnMarkerSnapToVertex.Size = New System.Drawing.Size(120, 23)
        Me.btnMarkerSnapToVertex.TabIndex = 17
        Me.btnMarkerSnapToVertex.Text = "Snap To Vertex"
        Me.btnMarkerSnapToVertex.UseVisualStyleBackColor = True
        '
        'btnSnapToSelectedVertex
        '
        Me.btnSnapToSelectedVertex.Location = New System.Drawing.Point(134, 108)
        Me.btnSnapToSelectedVertex.Name = "btnSnapToSelectedVertex"
        Me.btnSnapToSelectedVertex.Size = New System.Drawing.Size(150, 23)
        Me.btnSnapToSelectedVertex.TabIndex = 18
        Me.btnSnapToSelectedVertex.Text = "Snap To Selected Vertex"
        Me.btnSnapToSelectedVertex.UseVisualStyleBackColor = True
        '
        'cbxMarkerSnap
        '
        Me.cbxMarkerSnap.AutoSize = True
        Me.cbxMarkerSnap.Checked = True
        Me.cbxMarkerSnap.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxMarkerSnap.Location = New System.Drawing.Point(8, 142)
        Me.cbxMarkerSnap.Name = "cbxMarkerSnap"
        Me.cbxMarkerSnap.TabIndex = 19
        Me.cbxMarkerSnap.Text = "Snap On Creation"
        '
        'cbxShow3DMarker
        '
        Me.cbxShow3DMarker.AutoSize = True
        Me.cbxShow3DMarker.Checked = True
        Me.cbxShow3DMarker.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxShow3DMarker.Location = New System.Drawing.Point(140, 142)
        Me.cbxShow3DMarker.Name = "cbxShow3DMarker"
        Me.cbxShow3DMarker.TabIndex = 20
        Me.cbxShow3DMarker.Text = "Show Markers"
        '
        'cbxShowMarkerIDs
        '
        Me.cbxShowMarkerIDs.AutoSize = True
        Me.cbxShowMarkerIDs.Checked = True
        Me.cbxShowMarkerIDs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxShowMarkerIDs.Location = New System.Drawing.Point(260, 142)
        Me.cbxShowMarkerIDs.Name = "cbxShowMarkerIDs"
        Me.cbxShowMarkerIDs.TabIndex = 21
        Me.cbxShowMarkerIDs.Text = "Show IDs"
        '
        'cbxMarkerOverlay
        '
        Me.cbxMarkerOverlay.AutoSize = True
        Me.cbxMarkerOverlay.Location = New System.Drawing.Point(8, 166)
        Me.cbxMarkerOverlay.Name = "cbxMarkerOverlay"
        Me.cbxMarkerOverlay.TabIndex = 22
        Me.cbxMarkerOverlay.Text = "Marker Overlay"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbxCalibrationMode)
        Me.GroupBox2.Controls.Add(Me.cmbCalMode)
        Me.GroupBox2.Controls.Add(Me.cbxFOVReCall)
        Me.GroupBox2.Controls.Add(Me.cbxLiveReCal)
        Me.GroupBox2.Controls.Add(Me.cbxMouseFineMode)
        Me.GroupBox2.Controls.Add(Me.Label23)
        Me.GroupBox2.Controls.Add(Me.numCalibrationBlend)
        Me.GroupBox2.Controls.Add(Me.cbx3dPLFlags)
        Me.GroupBox2.Controls.Add(Me.btnCalibrateMarker)
        Me.GroupBox2.Controls.Add(Me.btnLensCorrection)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 206)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(420, 140)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.Text = "Calibration"
        '
        'cbxCalibrationMode
        '
        Me.cbxCalibrationMode.AutoSize = True
        Me.cbxCalibrationMode.Location = New System.Drawing.Point(8, 22)
        Me.cbxCalibrationMode.Name = "cbxCalibrationMode"
        Me.cbxCalibrationMode.TabIndex = 0
        Me.cbxCalibrationMode.Text = "Calibration Mode"
        '
        'cmbCalMode
        '
        Me.cmbCalMode.Items.AddRange(New Object() {"2D", "3D Pose", "3D Lens Camera", "3D Lens Mesh", "3D Lens Mesh Only"})
        Me.cmbCalMode.FormattingEnabled = True
        Me.cmbCalMode.Location = New System.Drawing.Point(150, 20)
        Me.cmbCalMode.Name = "cmbCalMode"
        Me.cmbCalMode.Size = New System.Drawing.Size(140, 21)
        Me.cmbCalMode.TabIndex = 1
        Me.cmbCalMode.Text = "3D Pose"
        '
        'cbxFOVReCall
        '
        Me.cbxFOVReCall.AutoSize = True
        Me.cbxFOVReCall.Enabled = False
        Me.cbxFOVReCall.Location = New System.Drawing.Point(8, 50)
        Me.cbxFOVReCall.Name = "cbxFOVReCall"
        Me.cbxFOVReCall.TabIndex = 2
        Me.cbxFOVReCall.Text = "FOV Recall"
        '
        'cbxLiveReCal
        '
        Me.cbxLiveReCal.AutoSize = True
        Me.cbxLiveReCal.Enabled = False
        Me.cbxLiveReCal.Location = New System.Drawing.Point(110, 50)
        Me.cbxLiveReCal.Name = "cbxLiveReCal"
        Me.cbxLiveReCal.TabIndex = 3
        Me.cbxLiveReCal.Text = "Live Recalibration"
        '
        'cbxMouseFineMode
        '
        Me.cbxMouseFineMode.AutoSize = True
        Me.cbxMouseFineMode.Location = New System.Drawing.Point(250, 50)
        Me.cbxMouseFineMode.Name = "cbxMouseFineMode"
        Me.cbxMouseFineMode.TabIndex = 4
        Me.cbxMouseFineMode.Text = "Mouse Fine Mode"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(8, 80)
        Me.Label23.Name = "Label23"
        Me.Label23.TabIndex = 5
        Me.Label23.Text = "Blend:"
        '
        'numCalibrationBlend
        '
        Me.numCalibrationBlend.Location = New System.Drawing.Point(58, 78)
        Me.numCalibrationBlend.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numCalibrationBlend.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numCalibrationBlend.Name = "numCalibrationBlend"
        Me.numCalibrationBlend.Size = New System.Drawing.Size(60, 20)
        Me.numCalibrationBlend.TabIndex = 6
        '
        'cbx3dPLFlags
        '
        Me.cbx3dPLFlags.AutoSize = True
        Me.cbx3dPLFlags.Enabled = False
        Me.cbx3dPLFlags.Location = New System.Drawing.Point(140, 80)
        Me.cbx3dPLFlags.Name = "cbx3dPLFlags"
        Me.cbx3dPLFlags.TabIndex = 7
        Me.cbx3dPLFlags.Text = "3D PL Flags"
        '
        'btnCalibrateMarker
        '
        Me.btnCalibrateMarker.Location = New System.Drawing.Point(8, 106)
        Me.btnCalibrateMarker.Name = "btnCalibrateMarker"
        Me.btnCalibrateMarker.Size = New System.Drawing.Size(100, 23)
        Me.btnCalibrateMarker.TabIndex = 8
        Me.btnCalibrateMarker.Text = "Calibrate"
        Me.btnCalibrateMarker.UseVisualStyleBackColor = True
        '
        'btnLensCorrection
        '
        Me.btnLensCorrection.Enabled = False
        Me.btnLensCorrection.Location = New System.Drawing.Point(114, 106)
        Me.btnLensCorrection.Name = "btnLensCorrection"
        Me.btnLensCorrection.Size = New System.Drawing.Size(120, 23)
        Me.btnLensCorrection.TabIndex = 9
        Me.btnLensCorrection.Text = "Lens Correction"
        Me.btnLensCorrection.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.cbxEnableArtnet)
        Me.TabPage8.Controls.Add(Me.Label20)
        Me.TabPage8.Controls.Add(Me.numArtSubnet)
        Me.TabPage8.Controls.Add(Me.Label21)
        Me.TabPage8.Controls.Add(Me.numArtUniverse)
        Me.TabPage8.Controls.Add(Me.Label22)
        Me.TabPage8.Controls.Add(Me.numArtStart)
        Me.TabPage8.Controls.Add(Me.cbxNatNet)
        Me.TabPage8.Controls.Add(Me.lblMotionPrediction)
        Me.TabPage8.Controls.Add(Me.numMotionPrediction)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(432, 440)
        Me.TabPage8.TabIndex = 8
        Me.TabPage8.Text = "Art-Net"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'cbxEnableArtnet
        '
        Me.cbxEnableArtnet.AutoSize = True
        Me.cbxEnableArtnet.Location = New System.Drawing.Point(8, 10)
        Me.cbxEnableArtnet.Name = "cbxEnableArtnet"
        Me.cbxEnableArtnet.TabIndex = 0
        Me.cbxEnableArtnet.Text = "Enable Art-Net"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(8, 40)
        Me.Label20.Name = "Label20"
        Me.Label20.TabIndex = 1
        Me.Label20.Text = "Subnet:"
        '
        'numArtSubnet
        '
        Me.numArtSubnet.Location = New System.Drawing.Point(100, 38)
        Me.numArtSubnet.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.numArtSubnet.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numArtSubnet.Name = "numArtSubnet"
        Me.numArtSubnet.Size = New System.Drawing.Size(60, 20)
        Me.numArtSubnet.TabIndex = 2
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(8, 66)
        Me.Label21.Name = "Label21"
        Me.Label21.TabIndex = 3
        Me.Label21.Text = "Universe:"
        '
        'numArtUniverse
        '
        Me.numArtUniverse.Location = New System.Drawing.Point(100, 64)
        Me.numArtUniverse.Maximum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.numArtUniverse.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numArtUniverse.Name = "numArtUniverse"
        Me.numArtUniverse.Size = New System.Drawing.Size(60, 20)
        Me.numArtUniverse.TabIndex = 4
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(8, 92)
        Me.Label22.Name = "Label22"
        Me.Label22.TabIndex = 5
        Me.Label22.Text = "Start Address:"
        '
        'numArtStart
        '
        Me.numArtStart.Location = New System.Drawing.Point(100, 90)
        Me.numArtStart.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.numArtStart.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.numArtStart.Name = "numArtStart"
        Me.numArtStart.Size = New System.Drawing.Size(60, 20)
        Me.numArtStart.TabIndex = 6
        '
        'cbxNatNet
        '
        Me.cbxNatNet.AutoSize = True
        Me.cbxNatNet.Location = New System.Drawing.Point(8, 130)
        Me.cbxNatNet.Name = "cbxNatNet"
        Me.cbxNatNet.TabIndex = 7
        Me.cbxNatNet.Text = "NatNet tracking"
        '
        'lblMotionPrediction
        '
        Me.lblMotionPrediction.AutoSize = True
        Me.lblMotionPrediction.Location = New System.Drawing.Point(8, 158)
        Me.lblMotionPrediction.Name = "lblMotionPrediction"
        Me.lblMotionPrediction.TabIndex = 8
        Me.lblMotionPrediction.Text = "Prediction (frames):"
        '
        'numMotionPrediction
        '
        Me.numMotionPrediction.DecimalPlaces = 1
        Me.numMotionPrediction.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.numMotionPrediction.Location = New System.Drawing.Point(120, 156)
        Me.numMotionPrediction.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMotionPrediction.Name = "numMotionPrediction"
        Me.numMotionPrediction.Size = New System.Drawing.Size(60, 20)
        Me.numMotionPrediction.TabIndex = 9
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblExportLookupInfo)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 74)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(440, 466)
        Me.Panel1.TabIndex = 3
        '
        'lblExportLookupInfo
        '
        Me.lblExportLookupInfo.AutoSize = True
        Me.lblExportLookupInfo.Location = New System.Drawing.Point(8, 8)
        Me.lblExportLookupInfo.Name = "lblExportLookupInfo"
        Me.lblExportLookupInfo.TabIndex = 0
        Me.lblExportLookupInfo.Text = "Exporting camera lookup ... press Esc to stop."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 540)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(440, 20)
        Me.ProgressBar1.TabIndex = 4
        '
        'picNetStat
        '
        Me.picNetStat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picNetStat.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picNetStat.Location = New System.Drawing.Point(416, 4)
        Me.picNetStat.Name = "picNetStat"
        Me.picNetStat.Size = New System.Drawing.Size(20, 16)
        Me.picNetStat.TabIndex = 5
        Me.picNetStat.TabStop = False
        '
        'tMouseCheck
        '
        Me.tMouseCheck.Enabled = True
        '
        'TimerPBCam
        '
        Me.TimerPBCam.Interval = 100
        '
        'tAddMarkerHighlight
        '
        Me.tAddMarkerHighlight.Interval = 500
        '
        'Label24
        '
        Me.Label24.Name = "Label24"
        '
        'Label30
        '
        Me.Label30.Name = "Label30"
        '
        'Label31
        '
        Me.Label31.Name = "Label31"
        '
        'Label35
        '
        Me.Label35.Name = "Label35"
        '
        'Label41
        '
        Me.Label41.Name = "Label41"
        '
        'Label48
        '
        Me.Label48.Name = "Label48"
        '
        'Label52
        '
        Me.Label52.Name = "Label52"
        '
        'lblinfo
        '
        Me.lblinfo.Name = "lblinfo"
        '
        'lblVertexInfo
        '
        Me.lblVertexInfo.Name = "lblVertexInfo"
        '
        'ToolStripSeparator33
        '
        Me.ToolStripSeparator33.Name = "ToolStripSeparator33"
        '
        'ToolStripSeparator47
        '
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
        '
        'ToolStripSeparator50
        '
        Me.ToolStripSeparator50.Name = "ToolStripSeparator50"
        '
        'ToolboxDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(440, 560)
        Me.Controls.Add(Me.picNetStat)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "ToolboxDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Toolbox"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.numID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPrecision, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamFOV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numArtStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMotionPrediction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numArtSubnet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numArtUniverse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLookX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLookY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLookZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSoftSelectionRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPBCamSite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPBCamDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLens, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamRoll, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamFar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamNear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCamAspect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLensX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLensY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerRadius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOpacity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAspect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numYOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numXOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numZoom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numResX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numResY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerScreenY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMarkerScreenX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCrossHairSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPBCamInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCalibrationBlend, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPBLightDevice, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numPBLightSite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picNetStat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
