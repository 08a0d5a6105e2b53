Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SourcePin1 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Dim DSAudioPreview1 As Mitov.VideoLab.DSAudioPreview = New Mitov.VideoLab.DSAudioPreview()
        Dim SinkPin1 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim StatePin1 As OpenWire.Proxy.StatePin = New OpenWire.Proxy.StatePin()
        Dim SinkPin2 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim DSGraph1 As Mitov.AudioLab.DSGraph = New Mitov.AudioLab.DSGraph()
        Dim SourcePin2 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SourcePin3 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim StatePin2 As OpenWire.Proxy.StatePin = New OpenWire.Proxy.StatePin()
        Dim DSPlaybackPrefill1 As Mitov.AudioLab.DSPlaybackPrefill = New Mitov.AudioLab.DSPlaybackPrefill()
        Dim DSPlaybackRate1 As Mitov.AudioLab.DSPlaybackRate = New Mitov.AudioLab.DSPlaybackRate()
        Dim StatePin3 As OpenWire.Proxy.StatePin = New OpenWire.Proxy.StatePin()
        Dim SourcePin4 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SourcePin5 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SourcePin6 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim DSVideoPreview1 As Mitov.VideoLab.DSVideoPreview = New Mitov.VideoLab.DSVideoPreview()
        Dim SourcePin7 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SinkPin3 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin4 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin8 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading1 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue1 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin5 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim StatePin4 As OpenWire.Proxy.StatePin = New OpenWire.Proxy.StatePin()
        Dim SourcePin9 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim DSVideoCompressionItem1 As Mitov.VideoLab.DSVideoCompressionItem = New Mitov.VideoLab.DSVideoCompressionItem()
        Dim DSCompressionItemParams1 As Mitov.AudioLab.DSCompressionItemParams = New Mitov.AudioLab.DSCompressionItemParams()
        Dim SinkPin6 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim DSGraph2 As Mitov.AudioLab.DSGraph = New Mitov.AudioLab.DSGraph()
        Dim SourcePin10 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SinkPin7 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin11 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading2 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue2 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin8 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin9 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin12 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading3 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue3 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin10 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin11 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin13 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading4 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue4 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadSettingsAndContentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadVideoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadImageSequenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadStillImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportImageSequenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportImageSequenceToMpegToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportImageSequenceMultiBatchModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportVideoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputsToFitScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignPanorama360OutputToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputsWithOverlapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputCounttofitScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ResetAllOutputRegionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.HighPerformanceModeImageSeqIOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.DrawImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowWrapZoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverrideMpegSizeLimitsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DsVideoPlayer1 = New Mitov.VideoLab.DSVideoPlayer(Me.components)
        Me.GenericFilter1Playback = New Mitov.VideoLab.GenericFilter(Me.components)
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnPause = New System.Windows.Forms.Button()
        Me.btnPlay = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblExpFrame = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.createOutputToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.MoveToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.DragToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBoxName = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBoxXpos = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBoxYpos = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBoxWidth = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripTextBoxHeight = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbFormat = New System.Windows.Forms.ToolStripComboBox()
        Me.ResizeToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.lblWidthToolStripLabel = New System.Windows.Forms.ToolStripLabel()
        Me.RszWidthToolStripTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.lblHeightToolStripLabel = New System.Windows.Forms.ToolStripLabel()
        Me.RszHeightToolStripTextBox = New System.Windows.Forms.ToolStripTextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CreateRegionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomSizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1200ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1080ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1080ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X768ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1200ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1080ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1050ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1024ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X768ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X600ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X480ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.X4096ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X2048ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X2000ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X2048ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1024ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X1024ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X512ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X512ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X256ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X256ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X128ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.X128ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.X64ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DragToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.AlignOutputsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputsToPanorama360ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputsForPanoramaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlignOutputsCountToFitScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.ClearAllOutputsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClockGen1 = New Mitov.TimingLab.ClockGen(Me.components)
        Me.lblRegionSize = New System.Windows.Forms.Label()
        Me.PanelExport = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnCancelExport = New System.Windows.Forms.Button()
        Me.TextBoxDummy = New System.Windows.Forms.TextBox()
        Me.DsVideoCompressor1 = New Mitov.VideoLab.DSVideoCompressor(Me.components)
        Me.GenericFilter1 = New Mitov.VideoLab.GenericFilter(Me.components)
        Me.GenericFilter2 = New Mitov.SignalLab.GenericFilter(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        CType(Me.DsVideoPlayer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilter1Playback, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.ClockGen1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelExport.SuspendLayout()
        CType(Me.DsVideoCompressor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1353, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.ToolStripSeparator3, Me.LoadSettingsToolStripMenuItem, Me.LoadSettingsAndContentToolStripMenuItem, Me.SaveSettingsToolStripMenuItem, Me.ToolStripSeparator4, Me.LoadVideoToolStripMenuItem, Me.LoadImageSequenceToolStripMenuItem, Me.LoadStillImageToolStripMenuItem, Me.ToolStripSeparator1, Me.ExportImageSequenceToolStripMenuItem, Me.ExportImageSequenceToMpegToolStripMenuItem, Me.ToolStripSeparator16, Me.ExportImageSequenceMultiBatchModeToolStripMenuItem, Me.ToolStripSeparator15, Me.ExportVideoToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.NewToolStripMenuItem.Text = "New..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(311, 6)
        '
        'LoadSettingsToolStripMenuItem
        '
        Me.LoadSettingsToolStripMenuItem.Name = "LoadSettingsToolStripMenuItem"
        Me.LoadSettingsToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.LoadSettingsToolStripMenuItem.Text = "Load Settings"
        '
        'LoadSettingsAndContentToolStripMenuItem
        '
        Me.LoadSettingsAndContentToolStripMenuItem.Name = "LoadSettingsAndContentToolStripMenuItem"
        Me.LoadSettingsAndContentToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.LoadSettingsAndContentToolStripMenuItem.Text = "Load Settings && Content"
        '
        'SaveSettingsToolStripMenuItem
        '
        Me.SaveSettingsToolStripMenuItem.Name = "SaveSettingsToolStripMenuItem"
        Me.SaveSettingsToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.SaveSettingsToolStripMenuItem.Text = "Save Settings"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(311, 6)
        '
        'LoadVideoToolStripMenuItem
        '
        Me.LoadVideoToolStripMenuItem.Name = "LoadVideoToolStripMenuItem"
        Me.LoadVideoToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.LoadVideoToolStripMenuItem.Text = "Load Video"
        '
        'LoadImageSequenceToolStripMenuItem
        '
        Me.LoadImageSequenceToolStripMenuItem.Name = "LoadImageSequenceToolStripMenuItem"
        Me.LoadImageSequenceToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.LoadImageSequenceToolStripMenuItem.Text = "Load Image Sequence"
        '
        'LoadStillImageToolStripMenuItem
        '
        Me.LoadStillImageToolStripMenuItem.Name = "LoadStillImageToolStripMenuItem"
        Me.LoadStillImageToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.LoadStillImageToolStripMenuItem.Text = "Load Still Image"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(311, 6)
        '
        'ExportImageSequenceToolStripMenuItem
        '
        Me.ExportImageSequenceToolStripMenuItem.Name = "ExportImageSequenceToolStripMenuItem"
        Me.ExportImageSequenceToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.ExportImageSequenceToolStripMenuItem.Text = "Export Image Sequence..."
        '
        'ExportImageSequenceToMpegToolStripMenuItem
        '
        Me.ExportImageSequenceToMpegToolStripMenuItem.Name = "ExportImageSequenceToMpegToolStripMenuItem"
        Me.ExportImageSequenceToMpegToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.ExportImageSequenceToMpegToolStripMenuItem.Text = "Export Image Sequence + MPEG Video..."
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(311, 6)
        '
        'ExportImageSequenceMultiBatchModeToolStripMenuItem
        '
        Me.ExportImageSequenceMultiBatchModeToolStripMenuItem.Name = "ExportImageSequenceMultiBatchModeToolStripMenuItem"
        Me.ExportImageSequenceMultiBatchModeToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.ExportImageSequenceMultiBatchModeToolStripMenuItem.Text = "Export Image Sequence... [Multi-Batch Mode]"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(311, 6)
        '
        'ExportVideoToolStripMenuItem
        '
        Me.ExportVideoToolStripMenuItem.Name = "ExportVideoToolStripMenuItem"
        Me.ExportVideoToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.ExportVideoToolStripMenuItem.Text = "Export Uncompressed AVI Video..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(311, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(314, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AlignOutputsToFitScreenToolStripMenuItem, Me.AlignPanorama360OutputToolStripMenuItem, Me.AlignOutputsWithOverlapToolStripMenuItem, Me.AlignOutputCounttofitScreenToolStripMenuItem, Me.ToolStripSeparator13, Me.ResetAllOutputRegionsToolStripMenuItem, Me.ToolStripSeparator12, Me.HighPerformanceModeImageSeqIOToolStripMenuItem, Me.ToolStripSeparator11, Me.DrawImageToolStripMenuItem, Me.ShowWrapZoneToolStripMenuItem, Me.OverrideMpegSizeLimitsToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'AlignOutputsToFitScreenToolStripMenuItem
        '
        Me.AlignOutputsToFitScreenToolStripMenuItem.Name = "AlignOutputsToFitScreenToolStripMenuItem"
        Me.AlignOutputsToFitScreenToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.AlignOutputsToFitScreenToolStripMenuItem.Text = "Align Outputs to fit Screen"
        '
        'AlignPanorama360OutputToolStripMenuItem
        '
        Me.AlignPanorama360OutputToolStripMenuItem.Name = "AlignPanorama360OutputToolStripMenuItem"
        Me.AlignPanorama360OutputToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.AlignPanorama360OutputToolStripMenuItem.Text = "Align Outputs to Panorama / 360°"
        '
        'AlignOutputsWithOverlapToolStripMenuItem
        '
        Me.AlignOutputsWithOverlapToolStripMenuItem.Name = "AlignOutputsWithOverlapToolStripMenuItem"
        Me.AlignOutputsWithOverlapToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.AlignOutputsWithOverlapToolStripMenuItem.Text = "Align Outputs with Overlap"
        '
        'AlignOutputCounttofitScreenToolStripMenuItem
        '
        Me.AlignOutputCounttofitScreenToolStripMenuItem.Name = "AlignOutputCounttofitScreenToolStripMenuItem"
        Me.AlignOutputCounttofitScreenToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.AlignOutputCounttofitScreenToolStripMenuItem.Text = "Align Outputs Count to fit Screen"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(280, 6)
        '
        'ResetAllOutputRegionsToolStripMenuItem
        '
        Me.ResetAllOutputRegionsToolStripMenuItem.Name = "ResetAllOutputRegionsToolStripMenuItem"
        Me.ResetAllOutputRegionsToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.ResetAllOutputRegionsToolStripMenuItem.Text = "Clear All Output Regions"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(280, 6)
        '
        'HighPerformanceModeImageSeqIOToolStripMenuItem
        '
        Me.HighPerformanceModeImageSeqIOToolStripMenuItem.CheckOnClick = True
        Me.HighPerformanceModeImageSeqIOToolStripMenuItem.Name = "HighPerformanceModeImageSeqIOToolStripMenuItem"
        Me.HighPerformanceModeImageSeqIOToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.HighPerformanceModeImageSeqIOToolStripMenuItem.Text = "High Performance Mode Image Seq I/O"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(280, 6)
        '
        'DrawImageToolStripMenuItem
        '
        Me.DrawImageToolStripMenuItem.Checked = True
        Me.DrawImageToolStripMenuItem.CheckOnClick = True
        Me.DrawImageToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DrawImageToolStripMenuItem.Name = "DrawImageToolStripMenuItem"
        Me.DrawImageToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.DrawImageToolStripMenuItem.Text = "Draw Image"
        '
        'ShowWrapZoneToolStripMenuItem
        '
        Me.ShowWrapZoneToolStripMenuItem.Checked = True
        Me.ShowWrapZoneToolStripMenuItem.CheckOnClick = True
        Me.ShowWrapZoneToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowWrapZoneToolStripMenuItem.Name = "ShowWrapZoneToolStripMenuItem"
        Me.ShowWrapZoneToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.ShowWrapZoneToolStripMenuItem.Text = "Show Wrap Zone"
        '
        'OverrideMpegSizeLimitsToolStripMenuItem
        '
        Me.OverrideMpegSizeLimitsToolStripMenuItem.CheckOnClick = True
        Me.OverrideMpegSizeLimitsToolStripMenuItem.Name = "OverrideMpegSizeLimitsToolStripMenuItem"
        Me.OverrideMpegSizeLimitsToolStripMenuItem.Size = New System.Drawing.Size(283, 22)
        Me.OverrideMpegSizeLimitsToolStripMenuItem.Text = "Override Mpeg Size Limits"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RevToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(24, 20)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'RevToolStripMenuItem
        '
        Me.RevToolStripMenuItem.Name = "RevToolStripMenuItem"
        Me.RevToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.RevToolStripMenuItem.Text = "Rev 'Set in Main'"
        '
        'DsVideoPlayer1
        '
        SourcePin1.ConnectionData = CType(resources.GetObject("SourcePin1.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.AudioOutputPin = SourcePin1
        Me.DsVideoPlayer1.AudioPreview = DSAudioPreview1
        SinkPin1.ConnectionData = CType(resources.GetObject("SinkPin1.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.ClockPin = SinkPin1
        StatePin1.ConnectionData = CType(resources.GetObject("StatePin1.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.EnablePin = StatePin1
        SinkPin2.ConnectionData = CType(resources.GetObject("SinkPin2.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.FileNamePin = SinkPin2
        SourcePin2.ConnectionData = CType(resources.GetObject("SourcePin2.ConnectionData"), OpenWire.PinConnections)
        DSGraph1.GraphPin = SourcePin2
        Me.DsVideoPlayer1.Graph = DSGraph1
        Me.DsVideoPlayer1.InternalData = CType(resources.GetObject("DsVideoPlayer1.InternalData"), Vcl.VclBinaryData)
        SourcePin3.ConnectionData = CType(resources.GetObject("SourcePin3.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.OutputPin = SourcePin3
        StatePin2.ConnectionData = CType(resources.GetObject("StatePin2.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.PausePin = StatePin2
        DSPlaybackPrefill1.Interval = 0
        Me.DsVideoPlayer1.PlaybackPrefill = DSPlaybackPrefill1
        DSPlaybackRate1.Rate = 1
        Me.DsVideoPlayer1.PlaybackRate = DSPlaybackRate1
        StatePin3.ConnectionData = CType(resources.GetObject("StatePin3.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.ProgressPin = StatePin3
        SourcePin4.ConnectionData = CType(resources.GetObject("SourcePin4.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.RawAudioOutputPin = SourcePin4
        SourcePin5.ConnectionData = CType(resources.GetObject("SourcePin5.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.RawOutputPin = SourcePin5
        SourcePin6.ConnectionData = CType(resources.GetObject("SourcePin6.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoPlayer1.TextOutputPin = SourcePin6
        SourcePin7.ConnectionData = CType(resources.GetObject("SourcePin7.ConnectionData"), OpenWire.PinConnections)
        DSVideoPreview1.PreviewPin = SourcePin7
        Me.DsVideoPlayer1.VideoPreview = DSVideoPreview1
        '
        'GenericFilter1Playback
        '
        SinkPin3.ConnectionData = CType(resources.GetObject("SinkPin3.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1Playback.EnablePin = SinkPin3
        SinkPin4.ConnectionData = CType(resources.GetObject("SinkPin4.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1Playback.InputPin = SinkPin4
        Me.GenericFilter1Playback.InternalData = CType(resources.GetObject("GenericFilter1Playback.InternalData"), Vcl.VclBinaryData)
        SourcePin8.ConnectionData = CType(resources.GetObject("SourcePin8.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1Playback.OutputPin = SourcePin8
        ThreadingQueue1.Size = CType(15UI, UInteger)
        Threading1.Queue = ThreadingQueue1
        Me.GenericFilter1Playback.Threading = Threading1
        '
        'btnStop
        '
        Me.btnStop.Image = My.Resources.Resources._stop
        Me.btnStop.Location = New System.Drawing.Point(519, 25)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(42, 38)
        Me.btnStop.TabIndex = 14
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnPause
        '
        Me.btnPause.Image = My.Resources.Resources.pause
        Me.btnPause.Location = New System.Drawing.Point(471, 25)
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(42, 38)
        Me.btnPause.TabIndex = 13
        Me.btnPause.UseVisualStyleBackColor = True
        '
        'btnPlay
        '
        Me.btnPlay.Image = My.Resources.Resources.play
        Me.btnPlay.Location = New System.Drawing.Point(423, 25)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(42, 38)
        Me.btnPlay.TabIndex = 12
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnPlay)
        Me.Panel2.Controls.Add(Me.btnPause)
        Me.Panel2.Controls.Add(Me.btnStop)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 600)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1353, 130)
        Me.Panel2.TabIndex = 34
        Me.Panel2.Visible = False
        '
        'lblExpFrame
        '
        Me.lblExpFrame.AutoSize = True
        Me.lblExpFrame.Location = New System.Drawing.Point(6, 28)
        Me.lblExpFrame.Name = "lblExpFrame"
        Me.lblExpFrame.Size = New System.Drawing.Size(13, 13)
        Me.lblExpFrame.TabIndex = 38
        Me.lblExpFrame.Text = "0"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.createOutputToolStripButton1, Me.ToolStripSeparator6, Me.MoveToolStripButton2, Me.DragToolStripButton3, Me.ToolStripSeparator5, Me.ToolStripComboBox1, Me.ToolStripSeparator7, Me.ToolStripLabel1, Me.ComboBox1, Me.ToolStripButton1, Me.ToolStripLabel2, Me.ToolStripTextBoxName, Me.ToolStripLabel3, Me.ToolStripTextBoxXpos, Me.ToolStripLabel4, Me.ToolStripTextBoxYpos, Me.ToolStripLabel5, Me.ToolStripTextBoxWidth, Me.ToolStripLabel6, Me.ToolStripTextBoxHeight, Me.ToolStripSeparator9, Me.ToolStripLabel7, Me.cmbFormat, Me.ResizeToolStripButton, Me.lblWidthToolStripLabel, Me.RszWidthToolStripTextBox, Me.lblHeightToolStripLabel, Me.RszHeightToolStripTextBox})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1353, 36)
        Me.ToolStrip1.TabIndex = 35
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'createOutputToolStripButton1
        '
        Me.createOutputToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.createOutputToolStripButton1.Image = My.Resources.Resources.add
        Me.createOutputToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.createOutputToolStripButton1.Name = "createOutputToolStripButton1"
        Me.createOutputToolStripButton1.Size = New System.Drawing.Size(23, 33)
        Me.createOutputToolStripButton1.Text = "Create Region"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 36)
        '
        'MoveToolStripButton2
        '
        Me.MoveToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MoveToolStripButton2.Image = My.Resources.Resources.move
        Me.MoveToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MoveToolStripButton2.Name = "MoveToolStripButton2"
        Me.MoveToolStripButton2.Size = New System.Drawing.Size(23, 33)
        Me.MoveToolStripButton2.Text = "Move Region"
        '
        'DragToolStripButton3
        '
        Me.DragToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DragToolStripButton3.Image = My.Resources.Resources.hand
        Me.DragToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DragToolStripButton3.Name = "DragToolStripButton3"
        Me.DragToolStripButton3.Size = New System.Drawing.Size(23, 33)
        Me.DragToolStripButton3.Text = "Drag View"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 36)
        '
        'ToolStripComboBox1
        '
        Me.ToolStripComboBox1.AutoSize = False
        Me.ToolStripComboBox1.Items.AddRange(New Object() {"10%", "25%", "50%", "75%", "100%", "150%", "200%", "400%", "800%"})
        Me.ToolStripComboBox1.Name = "ToolStripComboBox1"
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(58, 23)
        Me.ToolStripComboBox1.Text = "50%"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 36)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(85, 33)
        Me.ToolStripLabel1.Text = "Output Region"
        '
        'ComboBox1
        '
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 36)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 33)
        Me.ToolStripButton1.Text = "X"
        Me.ToolStripButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.ToolStripButton1.ToolTipText = "Delete Region"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(39, 33)
        Me.ToolStripLabel2.Text = "Name"
        '
        'ToolStripTextBoxName
        '
        Me.ToolStripTextBoxName.Name = "ToolStripTextBoxName"
        Me.ToolStripTextBoxName.Size = New System.Drawing.Size(100, 36)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(36, 33)
        Me.ToolStripLabel3.Text = "X Pos"
        '
        'ToolStripTextBoxXpos
        '
        Me.ToolStripTextBoxXpos.Name = "ToolStripTextBoxXpos"
        Me.ToolStripTextBoxXpos.Size = New System.Drawing.Size(35, 36)
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(36, 33)
        Me.ToolStripLabel4.Text = "Y Pos"
        '
        'ToolStripTextBoxYpos
        '
        Me.ToolStripTextBoxYpos.Name = "ToolStripTextBoxYpos"
        Me.ToolStripTextBoxYpos.Size = New System.Drawing.Size(35, 36)
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(39, 33)
        Me.ToolStripLabel5.Text = "Width"
        '
        'ToolStripTextBoxWidth
        '
        Me.ToolStripTextBoxWidth.Name = "ToolStripTextBoxWidth"
        Me.ToolStripTextBoxWidth.Size = New System.Drawing.Size(35, 36)
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(43, 33)
        Me.ToolStripLabel6.Text = "Height"
        '
        'ToolStripTextBoxHeight
        '
        Me.ToolStripTextBoxHeight.Name = "ToolStripTextBoxHeight"
        Me.ToolStripTextBoxHeight.Size = New System.Drawing.Size(35, 36)
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 36)
        '
        'ToolStripLabel7
        '
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripLabel7.Size = New System.Drawing.Size(67, 33)
        Me.ToolStripLabel7.Text = "Colordepth"
        '
        'cmbFormat
        '
        Me.cmbFormat.AutoSize = False
        Me.cmbFormat.DropDownWidth = 110
        Me.cmbFormat.Items.AddRange(New Object() {"BMP 24bit", "BMP 32bit", "PNG 24bit", "PNG 32bit", "DDS (RGB)", "DDS (RGBA)", "DDS (RGB).snp", "DDS (RGBA).snp", "JPEG(HQ)", "BMP 24bit.snp", "BMP 32bit.snp"})
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(110, 23)
        Me.cmbFormat.Text = "PNG 24bit"
        '
        'ResizeToolStripButton
        '
        Me.ResizeToolStripButton.CheckOnClick = True
        Me.ResizeToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ResizeToolStripButton.Image = CType(resources.GetObject("ResizeToolStripButton.Image"), System.Drawing.Image)
        Me.ResizeToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ResizeToolStripButton.Name = "ResizeToolStripButton"
        Me.ResizeToolStripButton.Size = New System.Drawing.Size(43, 33)
        Me.ResizeToolStripButton.Text = "Resize"
        '
        'lblWidthToolStripLabel
        '
        Me.lblWidthToolStripLabel.Enabled = False
        Me.lblWidthToolStripLabel.Name = "lblWidthToolStripLabel"
        Me.lblWidthToolStripLabel.Size = New System.Drawing.Size(39, 33)
        Me.lblWidthToolStripLabel.Text = "Width"
        '
        'RszWidthToolStripTextBox
        '
        Me.RszWidthToolStripTextBox.Enabled = False
        Me.RszWidthToolStripTextBox.Name = "RszWidthToolStripTextBox"
        Me.RszWidthToolStripTextBox.Size = New System.Drawing.Size(35, 36)
        '
        'lblHeightToolStripLabel
        '
        Me.lblHeightToolStripLabel.Enabled = False
        Me.lblHeightToolStripLabel.Name = "lblHeightToolStripLabel"
        Me.lblHeightToolStripLabel.Size = New System.Drawing.Size(43, 33)
        Me.lblHeightToolStripLabel.Text = "Height"
        '
        'RszHeightToolStripTextBox
        '
        Me.RszHeightToolStripTextBox.Enabled = False
        Me.RszHeightToolStripTextBox.Name = "RszHeightToolStripTextBox"
        Me.RszHeightToolStripTextBox.Size = New System.Drawing.Size(35, 36)
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateRegionToolStripMenuItem, Me.MoveToolStripMenuItem, Me.DragToolStripMenuItem, Me.ToolStripSeparator10, Me.AlignOutputsToolStripMenuItem, Me.AlignOutputsToPanorama360ToolStripMenuItem, Me.AlignOutputsForPanoramaToolStripMenuItem, Me.AlignOutputsCountToFitScreenToolStripMenuItem, Me.ToolStripSeparator14, Me.ClearAllOutputsToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(254, 192)
        '
        'CreateRegionToolStripMenuItem
        '
        Me.CreateRegionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CustomSizeToolStripMenuItem, Me.X1200ToolStripMenuItem1, Me.X1080ToolStripMenuItem2, Me.X1080ToolStripMenuItem, Me.X768ToolStripMenuItem, Me.X1200ToolStripMenuItem, Me.X1080ToolStripMenuItem1, Me.X1050ToolStripMenuItem, Me.X1024ToolStripMenuItem, Me.X768ToolStripMenuItem1, Me.X600ToolStripMenuItem, Me.X480ToolStripMenuItem, Me.ToolStripSeparator8, Me.X4096ToolStripMenuItem, Me.X2048ToolStripMenuItem1, Me.X2000ToolStripMenuItem, Me.X2048ToolStripMenuItem, Me.X1024ToolStripMenuItem2, Me.X1024ToolStripMenuItem1, Me.X512ToolStripMenuItem1, Me.X512ToolStripMenuItem, Me.X256ToolStripMenuItem1, Me.X256ToolStripMenuItem, Me.X128ToolStripMenuItem1, Me.X128ToolStripMenuItem, Me.X64ToolStripMenuItem})
        Me.CreateRegionToolStripMenuItem.Image = My.Resources.Resources.add
        Me.CreateRegionToolStripMenuItem.Name = "CreateRegionToolStripMenuItem"
        Me.CreateRegionToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.CreateRegionToolStripMenuItem.Text = "Create Region"
        '
        'CustomSizeToolStripMenuItem
        '
        Me.CustomSizeToolStripMenuItem.Name = "CustomSizeToolStripMenuItem"
        Me.CustomSizeToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.CustomSizeToolStripMenuItem.Text = "Custom Size"
        '
        'X1200ToolStripMenuItem1
        '
        Me.X1200ToolStripMenuItem1.Name = "X1200ToolStripMenuItem1"
        Me.X1200ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X1200ToolStripMenuItem1.Text = "3840x1200"
        '
        'X1080ToolStripMenuItem2
        '
        Me.X1080ToolStripMenuItem2.Name = "X1080ToolStripMenuItem2"
        Me.X1080ToolStripMenuItem2.Size = New System.Drawing.Size(139, 22)
        Me.X1080ToolStripMenuItem2.Text = "3840x1080"
        '
        'X1080ToolStripMenuItem
        '
        Me.X1080ToolStripMenuItem.Name = "X1080ToolStripMenuItem"
        Me.X1080ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X1080ToolStripMenuItem.Text = "2048x1080"
        '
        'X768ToolStripMenuItem
        '
        Me.X768ToolStripMenuItem.Name = "X768ToolStripMenuItem"
        Me.X768ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X768ToolStripMenuItem.Text = "2048x768"
        '
        'X1200ToolStripMenuItem
        '
        Me.X1200ToolStripMenuItem.Name = "X1200ToolStripMenuItem"
        Me.X1200ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X1200ToolStripMenuItem.Text = "1920x1200"
        '
        'X1080ToolStripMenuItem1
        '
        Me.X1080ToolStripMenuItem1.Name = "X1080ToolStripMenuItem1"
        Me.X1080ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X1080ToolStripMenuItem1.Text = "1920x1080"
        '
        'X1050ToolStripMenuItem
        '
        Me.X1050ToolStripMenuItem.Name = "X1050ToolStripMenuItem"
        Me.X1050ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X1050ToolStripMenuItem.Text = "1400x1050"
        '
        'X1024ToolStripMenuItem
        '
        Me.X1024ToolStripMenuItem.Name = "X1024ToolStripMenuItem"
        Me.X1024ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X1024ToolStripMenuItem.Text = "1280x1024"
        '
        'X768ToolStripMenuItem1
        '
        Me.X768ToolStripMenuItem1.Name = "X768ToolStripMenuItem1"
        Me.X768ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X768ToolStripMenuItem1.Text = "1024x768"
        '
        'X600ToolStripMenuItem
        '
        Me.X600ToolStripMenuItem.Name = "X600ToolStripMenuItem"
        Me.X600ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X600ToolStripMenuItem.Text = "800x600"
        '
        'X480ToolStripMenuItem
        '
        Me.X480ToolStripMenuItem.Name = "X480ToolStripMenuItem"
        Me.X480ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X480ToolStripMenuItem.Text = "640x480"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(136, 6)
        '
        'X4096ToolStripMenuItem
        '
        Me.X4096ToolStripMenuItem.Name = "X4096ToolStripMenuItem"
        Me.X4096ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X4096ToolStripMenuItem.Text = "4096x4096"
        '
        'X2048ToolStripMenuItem1
        '
        Me.X2048ToolStripMenuItem1.Name = "X2048ToolStripMenuItem1"
        Me.X2048ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X2048ToolStripMenuItem1.Text = "4096x2048"
        '
        'X2000ToolStripMenuItem
        '
        Me.X2000ToolStripMenuItem.Name = "X2000ToolStripMenuItem"
        Me.X2000ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X2000ToolStripMenuItem.Text = "4000x2000"
        '
        'X2048ToolStripMenuItem
        '
        Me.X2048ToolStripMenuItem.Name = "X2048ToolStripMenuItem"
        Me.X2048ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X2048ToolStripMenuItem.Text = "2048x2048"
        '
        'X1024ToolStripMenuItem2
        '
        Me.X1024ToolStripMenuItem2.Name = "X1024ToolStripMenuItem2"
        Me.X1024ToolStripMenuItem2.Size = New System.Drawing.Size(139, 22)
        Me.X1024ToolStripMenuItem2.Text = "2048x1024"
        '
        'X1024ToolStripMenuItem1
        '
        Me.X1024ToolStripMenuItem1.Name = "X1024ToolStripMenuItem1"
        Me.X1024ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X1024ToolStripMenuItem1.Text = "1024x1024"
        '
        'X512ToolStripMenuItem1
        '
        Me.X512ToolStripMenuItem1.Name = "X512ToolStripMenuItem1"
        Me.X512ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X512ToolStripMenuItem1.Text = "1024x512"
        '
        'X512ToolStripMenuItem
        '
        Me.X512ToolStripMenuItem.Name = "X512ToolStripMenuItem"
        Me.X512ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X512ToolStripMenuItem.Text = "512x512"
        '
        'X256ToolStripMenuItem1
        '
        Me.X256ToolStripMenuItem1.Name = "X256ToolStripMenuItem1"
        Me.X256ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X256ToolStripMenuItem1.Text = "512x256"
        '
        'X256ToolStripMenuItem
        '
        Me.X256ToolStripMenuItem.Name = "X256ToolStripMenuItem"
        Me.X256ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X256ToolStripMenuItem.Text = "256x256"
        '
        'X128ToolStripMenuItem1
        '
        Me.X128ToolStripMenuItem1.Name = "X128ToolStripMenuItem1"
        Me.X128ToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.X128ToolStripMenuItem1.Text = "256x128"
        '
        'X128ToolStripMenuItem
        '
        Me.X128ToolStripMenuItem.Name = "X128ToolStripMenuItem"
        Me.X128ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X128ToolStripMenuItem.Text = "128x128"
        '
        'X64ToolStripMenuItem
        '
        Me.X64ToolStripMenuItem.Name = "X64ToolStripMenuItem"
        Me.X64ToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.X64ToolStripMenuItem.Text = "128x64"
        '
        'MoveToolStripMenuItem
        '
        Me.MoveToolStripMenuItem.Image = My.Resources.Resources.move
        Me.MoveToolStripMenuItem.Name = "MoveToolStripMenuItem"
        Me.MoveToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.MoveToolStripMenuItem.Text = "Move"
        '
        'DragToolStripMenuItem
        '
        Me.DragToolStripMenuItem.Image = My.Resources.Resources.hand
        Me.DragToolStripMenuItem.Name = "DragToolStripMenuItem"
        Me.DragToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.DragToolStripMenuItem.Text = "Drag"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(250, 6)
        '
        'AlignOutputsToolStripMenuItem
        '
        Me.AlignOutputsToolStripMenuItem.Name = "AlignOutputsToolStripMenuItem"
        Me.AlignOutputsToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.AlignOutputsToolStripMenuItem.Text = "Align Outputs to fit Screen"
        '
        'AlignOutputsToPanorama360ToolStripMenuItem
        '
        Me.AlignOutputsToPanorama360ToolStripMenuItem.Name = "AlignOutputsToPanorama360ToolStripMenuItem"
        Me.AlignOutputsToPanorama360ToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.AlignOutputsToPanorama360ToolStripMenuItem.Text = "Align Outputs to Panorama / 360°"
        '
        'AlignOutputsForPanoramaToolStripMenuItem
        '
        Me.AlignOutputsForPanoramaToolStripMenuItem.Name = "AlignOutputsForPanoramaToolStripMenuItem"
        Me.AlignOutputsForPanoramaToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.AlignOutputsForPanoramaToolStripMenuItem.Text = "Align Outputs with Overlap"
        '
        'AlignOutputsCountToFitScreenToolStripMenuItem
        '
        Me.AlignOutputsCountToFitScreenToolStripMenuItem.Name = "AlignOutputsCountToFitScreenToolStripMenuItem"
        Me.AlignOutputsCountToFitScreenToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.AlignOutputsCountToFitScreenToolStripMenuItem.Text = "Align Outputs Count to fit Screen"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(250, 6)
        '
        'ClearAllOutputsToolStripMenuItem
        '
        Me.ClearAllOutputsToolStripMenuItem.Name = "ClearAllOutputsToolStripMenuItem"
        Me.ClearAllOutputsToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.ClearAllOutputsToolStripMenuItem.Text = "Clear All Outputs"
        '
        'ClockGen1
        '
        SinkPin5.ConnectionData = CType(resources.GetObject("SinkPin5.ConnectionData"), OpenWire.PinConnections)
        Me.ClockGen1.ClockPin = SinkPin5
        Me.ClockGen1.Enabled = False
        StatePin4.ConnectionData = CType(resources.GetObject("StatePin4.ConnectionData"), OpenWire.PinConnections)
        Me.ClockGen1.EnablePin = StatePin4
        Me.ClockGen1.InternalData = CType(resources.GetObject("ClockGen1.InternalData"), Vcl.VclBinaryData)
        SourcePin9.ConnectionData = CType(resources.GetObject("SourcePin9.ConnectionData"), OpenWire.PinConnections)
        Me.ClockGen1.OutputPin = SourcePin9
        Me.ClockGen1.Rate = 15.0!
        '
        'lblRegionSize
        '
        Me.lblRegionSize.AutoSize = True
        Me.lblRegionSize.Location = New System.Drawing.Point(701, 236)
        Me.lblRegionSize.Name = "lblRegionSize"
        Me.lblRegionSize.Size = New System.Drawing.Size(24, 13)
        Me.lblRegionSize.TabIndex = 36
        Me.lblRegionSize.Text = "0x0"
        Me.lblRegionSize.Visible = False
        '
        'PanelExport
        '
        Me.PanelExport.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelExport.Controls.Add(Me.Label1)
        Me.PanelExport.Controls.Add(Me.btnCancelExport)
        Me.PanelExport.Controls.Add(Me.lblExpFrame)
        Me.PanelExport.Location = New System.Drawing.Point(9, 73)
        Me.PanelExport.Name = "PanelExport"
        Me.PanelExport.Size = New System.Drawing.Size(166, 94)
        Me.PanelExport.TabIndex = 37
        Me.PanelExport.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 45
        Me.Label1.Text = "Exporting ..."
        '
        'btnCancelExport
        '
        Me.btnCancelExport.Location = New System.Drawing.Point(35, 57)
        Me.btnCancelExport.Name = "btnCancelExport"
        Me.btnCancelExport.Size = New System.Drawing.Size(94, 23)
        Me.btnCancelExport.TabIndex = 44
        Me.btnCancelExport.Text = "Cancel Export"
        Me.btnCancelExport.UseVisualStyleBackColor = True
        '
        'TextBoxDummy
        '
        Me.TextBoxDummy.Location = New System.Drawing.Point(970, 32)
        Me.TextBoxDummy.Name = "TextBoxDummy"
        Me.TextBoxDummy.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxDummy.TabIndex = 39
        '
        'DsVideoCompressor1
        '
        DSVideoCompressionItem1.Compressor = "MainConcept MPEG-2 Video Encoder"
        DSVideoCompressionItem1.InternalData = CType(resources.GetObject("DsVideoCompressionItem1.InternalData"), Vcl.VclBinaryData)
        DSVideoCompressionItem1.KeyFrameRate = 0
        DSCompressionItemParams1.InternalData = CType(resources.GetObject("DsCompressionItemParams1.InternalData"), Vcl.VclBinaryData)
        DSVideoCompressionItem1.Params = DSCompressionItemParams1
        DSVideoCompressionItem1.PFramesPerKeyFrame = 0
        DSVideoCompressionItem1.Quality = CType(0UI, UInteger)
        DSVideoCompressionItem1.WindowSize = 10
        Me.DsVideoCompressor1.Compressions.AddRange(New Mitov.VideoLab.DSVideoCompressionItem() {DSVideoCompressionItem1})
        SinkPin6.ConnectionData = CType(resources.GetObject("SinkPin6.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.EnablePin = SinkPin6
        SourcePin10.ConnectionData = CType(resources.GetObject("SourcePin10.ConnectionData"), OpenWire.PinConnections)
        DSGraph2.GraphPin = SourcePin10
        Me.DsVideoCompressor1.Graph = DSGraph2
        SinkPin7.ConnectionData = CType(resources.GetObject("SinkPin7.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.InputPin = SinkPin7
        SourcePin11.ConnectionData = CType(resources.GetObject("SourcePin11.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.OutputPin = SourcePin11
        ThreadingQueue2.Size = CType(15UI, UInteger)
        Threading2.Queue = ThreadingQueue2
        Me.DsVideoCompressor1.Threading = Threading2
        '
        'GenericFilter1
        '
        SinkPin8.ConnectionData = CType(resources.GetObject("SinkPin8.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.EnablePin = SinkPin8
        SinkPin9.ConnectionData = CType(resources.GetObject("SinkPin9.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.InputPin = SinkPin9
        SourcePin12.ConnectionData = CType(resources.GetObject("SourcePin12.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.OutputPin = SourcePin12
        ThreadingQueue3.Size = CType(15UI, UInteger)
        Threading3.Queue = ThreadingQueue3
        Me.GenericFilter1.Threading = Threading3
        '
        'GenericFilter2
        '
        SinkPin10.ConnectionData = CType(resources.GetObject("SinkPin10.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.EnablePin = SinkPin10
        SinkPin11.ConnectionData = CType(resources.GetObject("SinkPin11.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.InputPin = SinkPin11
        SourcePin13.ConnectionData = CType(resources.GetObject("SourcePin13.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.OutputPin = SourcePin13
        ThreadingQueue4.Size = CType(15UI, UInteger)
        Threading4.Queue = ThreadingQueue4
        Me.GenericFilter2.Threading = Threading4
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.BG
        Me.ClientSize = New System.Drawing.Size(1353, 730)
        Me.Controls.Add(Me.lblRegionSize)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.PanelExport)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.TextBoxDummy)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Main"
        Me.Text = "Pandoras Box Splitter"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.DsVideoPlayer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilter1Playback, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.ClockGen1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelExport.ResumeLayout(False)
        Me.PanelExport.PerformLayout()
        CType(Me.DsVideoCompressor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadVideoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadImageSequenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportVideoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LoadSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportImageSequenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DsVideoPlayer1 As Mitov.VideoLab.DSVideoPlayer
    Friend WithEvents GenericFilter1Playback As Mitov.VideoLab.GenericFilter
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnPause As System.Windows.Forms.Button
    Friend WithEvents btnPlay As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents createOutputToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MoveToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents DragToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResetAllOutputRegionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CreateRegionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DragToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ClockGen1 As Mitov.TimingLab.ClockGen
    Friend WithEvents lblExpFrame As System.Windows.Forms.Label
    Friend WithEvents lblRegionSize As System.Windows.Forms.Label
    Friend WithEvents HighPerformanceModeImageSeqIOToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomSizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1200ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1080ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1080ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X768ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1200ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1080ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1050ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X768ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X600ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X480ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxXpos As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxYpos As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxWidth As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripTextBoxHeight As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents X4096ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2048ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2000ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X2048ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X1024ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X512ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X512ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X256ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X256ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X128ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X128ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents X64ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelExport As System.Windows.Forms.Panel
    Friend WithEvents btnCancelExport As System.Windows.Forms.Button
    Friend WithEvents ToolStripLabel7 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbFormat As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RevToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDummy As System.Windows.Forms.TextBox
    Friend WithEvents DrawImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowWrapZoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
