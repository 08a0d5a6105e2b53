Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim SinkPin1 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Dim SinkPin2 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin1 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading1 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue1 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim DsVideoCompressionItem1 As Mitov.VideoLab.DSVideoCompressionItem = New Mitov.VideoLab.DSVideoCompressionItem()
        Dim DsCompressionItemParams1 As Mitov.AudioLab.DSCompressionItemParams = New Mitov.AudioLab.DSCompressionItemParams()
        Dim SinkPin3 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim DsGraph1 As Mitov.AudioLab.DSGraph = New Mitov.AudioLab.DSGraph()
        Dim SourcePin2 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SinkPin4 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin3 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading2 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue2 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim DsAudioCompression1 As Mitov.AudioLab.DSAudioCompression = New Mitov.AudioLab.DSAudioCompression()
        Dim SinkPin5 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin6 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin7 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim DsGraph2 As Mitov.AudioLab.DSGraph = New Mitov.AudioLab.DSGraph()
        Dim SourcePin4 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SinkPin8 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin9 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim Threading3 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue3 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim DsVideoCompression1 As Mitov.VideoLab.DSVideoCompression = New Mitov.VideoLab.DSVideoCompression()
        Dim SinkPin10 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin11 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin5 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading4 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue4 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin12 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin13 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin6 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading5 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue5 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin14 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin15 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin7 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim Threading6 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim ThreadingQueue6 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.rbBatch = New System.Windows.Forms.RadioButton()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.txtInputFolder = New System.Windows.Forms.TextBox()
        Me.txtOutputFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btniFolder = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnoFolder = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblProcessed = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.lblRev = New System.Windows.Forms.Label()
        Me.lbloutput = New System.Windows.Forms.Label()
        Me.cbxMatch = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.btnBG = New System.Windows.Forms.Button()
        Me.cbxBG = New System.Windows.Forms.CheckBox()
        Me.cbxFit = New System.Windows.Forms.CheckBox()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.lblAspect = New System.Windows.Forms.Label()
        Me.cmbsmoothing = New System.Windows.Forms.ComboBox()
        Me.cmbScaling = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPreset = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.cbxResize = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblFileInfo = New System.Windows.Forms.Label()
        Me.NumThreads = New System.Windows.Forms.NumericUpDown()
        Me.btnFileRefresh = New System.Windows.Forms.Button()
        Me.btnFolderRefresh = New System.Windows.Forms.Button()
        Me.cbxOverwriteFilesOnBatch = New System.Windows.Forms.CheckBox()
        Me.cbxDeleteInputImages = New System.Windows.Forms.CheckBox()
        Me.cbxEvenFramesOnly = New System.Windows.Forms.CheckBox()
        Me.cbxOddFramesOnly = New System.Windows.Forms.CheckBox()
        Me.cbxIncludeSubFolders = New System.Windows.Forms.CheckBox()
        Me.cbxHighPerformance = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxCloseAfterBatch = New System.Windows.Forms.CheckBox()
        Me.btnUltraBatch = New System.Windows.Forms.Button()
        Me.btnBatch = New System.Windows.Forms.Button()
        Me.ColorDialog = New System.Windows.Forms.ColorDialog()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnToAVI = New System.Windows.Forms.Button()
        Me.lblinfo = New System.Windows.Forms.Label()
        Me.btnMpegExport = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GenericFilter1 = New Mitov.VideoLab.GenericFilter(Me.components)
        Me.DsVideoCompressor1 = New Mitov.VideoLab.DSVideoCompressor(Me.components)
        Me.DsVideoLogger1 = New Mitov.VideoLab.DSVideoLogger(Me.components)
        Me.GenericFilter2 = New Mitov.SignalLab.GenericFilter(Me.components)
        Me.ChangeFormat1 = New Mitov.VideoLab.ChangeFormat(Me.components)
        Me.PanelOutput = New System.Windows.Forms.Panel()
        Me.cmsProcessed = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.rtxtBatch = New System.Windows.Forms.RichTextBox()
        Me.PanelInput = New System.Windows.Forms.Panel()
        Me.cmsOriginal = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Preview11ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.GenericFilterAVI = New Mitov.VideoLab.GenericFilter(Me.components)
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnPauseResume = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumThreads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsVideoCompressor1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsVideoLogger1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChangeFormat1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelOutput.SuspendLayout()
        Me.cmsProcessed.SuspendLayout()
        Me.cmsOriginal.SuspendLayout()
        CType(Me.GenericFilterAVI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbSingle
        '
        Me.rbSingle.AutoSize = True
        Me.rbSingle.Checked = True
        Me.rbSingle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSingle.Location = New System.Drawing.Point(18, 33)
        Me.rbSingle.Name = "rbSingle"
        Me.rbSingle.Size = New System.Drawing.Size(92, 18)
        Me.rbSingle.TabIndex = 0
        Me.rbSingle.TabStop = True
        Me.rbSingle.Text = "Single Image"
        Me.rbSingle.UseVisualStyleBackColor = True
        '
        'rbBatch
        '
        Me.rbBatch.AutoSize = True
        Me.rbBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbBatch.Location = New System.Drawing.Point(18, 56)
        Me.rbBatch.Name = "rbBatch"
        Me.rbBatch.Size = New System.Drawing.Size(91, 18)
        Me.rbBatch.TabIndex = 1
        Me.rbBatch.Text = "Batch Folder"
        Me.rbBatch.UseVisualStyleBackColor = True
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(155, 32)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(427, 20)
        Me.txtFile.TabIndex = 2
        '
        'btnFile
        '
        Me.btnFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFile.Location = New System.Drawing.Point(587, 29)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(32, 23)
        Me.btnFile.TabIndex = 3
        Me.btnFile.Text = "..."
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'txtInputFolder
        '
        Me.txtInputFolder.Location = New System.Drawing.Point(155, 55)
        Me.txtInputFolder.Name = "txtInputFolder"
        Me.txtInputFolder.Size = New System.Drawing.Size(427, 20)
        Me.txtInputFolder.TabIndex = 4
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(155, 78)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(427, 20)
        Me.txtOutputFolder.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(129, 58)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "In:"
        '
        'btniFolder
        '
        Me.btniFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btniFolder.Location = New System.Drawing.Point(587, 53)
        Me.btniFolder.Name = "btniFolder"
        Me.btniFolder.Size = New System.Drawing.Size(32, 23)
        Me.btniFolder.TabIndex = 7
        Me.btniFolder.Text = "..."
        Me.btniFolder.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(129, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Out:"
        '
        'btnoFolder
        '
        Me.btnoFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnoFolder.Location = New System.Drawing.Point(587, 76)
        Me.btnoFolder.Name = "btnoFolder"
        Me.btnoFolder.Size = New System.Drawing.Size(32, 23)
        Me.btnoFolder.TabIndex = 9
        Me.btnoFolder.Text = "..."
        Me.btnoFolder.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 154)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Original"
        '
        'lblProcessed
        '
        Me.lblProcessed.AutoSize = True
        Me.lblProcessed.Location = New System.Drawing.Point(338, 154)
        Me.lblProcessed.Name = "lblProcessed"
        Me.lblProcessed.Size = New System.Drawing.Size(57, 13)
        Me.lblProcessed.TabIndex = 13
        Me.lblProcessed.Text = "Processed"
        '
        'btnConvert
        '
        Me.btnConvert.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConvert.Location = New System.Drawing.Point(338, 416)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(52, 23)
        Me.btnConvert.TabIndex = 14
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'lblRev
        '
        Me.lblRev.AutoSize = True
        Me.lblRev.ForeColor = System.Drawing.Color.White
        Me.lblRev.Location = New System.Drawing.Point(598, 486)
        Me.lblRev.Name = "lblRev"
        Me.lblRev.Size = New System.Drawing.Size(37, 13)
        Me.lblRev.TabIndex = 35
        Me.lblRev.Text = "Rev X"
        '
        'lbloutput
        '
        Me.lbloutput.AutoSize = True
        Me.lbloutput.Location = New System.Drawing.Point(468, 486)
        Me.lbloutput.Name = "lbloutput"
        Me.lbloutput.Size = New System.Drawing.Size(0, 13)
        Me.lbloutput.TabIndex = 34
        '
        'cbxMatch
        '
        Me.cbxMatch.AutoSize = True
        Me.cbxMatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxMatch.Location = New System.Drawing.Point(365, 484)
        Me.cbxMatch.Name = "cbxMatch"
        Me.cbxMatch.Size = New System.Drawing.Size(85, 18)
        Me.cbxMatch.TabIndex = 33
        Me.cbxMatch.Text = "Match Size"
        Me.cbxMatch.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(15, 486)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Format"
        '
        'numWidth
        '
        Me.numWidth.Enabled = False
        Me.numWidth.Location = New System.Drawing.Point(87, 514)
        Me.numWidth.Maximum = New Decimal(New Integer() {32768, 0, 0, 0})
        Me.numWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numWidth.Name = "numWidth"
        Me.numWidth.Size = New System.Drawing.Size(50, 20)
        Me.numWidth.TabIndex = 1
        Me.numWidth.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'btnBG
        '
        Me.btnBG.BackColor = System.Drawing.Color.Black
        Me.btnBG.Location = New System.Drawing.Point(226, 481)
        Me.btnBG.Name = "btnBG"
        Me.btnBG.Size = New System.Drawing.Size(23, 23)
        Me.btnBG.TabIndex = 31
        Me.btnBG.UseVisualStyleBackColor = False
        '
        'cbxBG
        '
        Me.cbxBG.AutoSize = True
        Me.cbxBG.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxBG.Location = New System.Drawing.Point(177, 484)
        Me.cbxBG.Name = "cbxBG"
        Me.cbxBG.Size = New System.Drawing.Size(47, 18)
        Me.cbxBG.TabIndex = 28
        Me.cbxBG.Text = "BG"
        Me.cbxBG.UseVisualStyleBackColor = True
        '
        'cbxFit
        '
        Me.cbxFit.AutoSize = True
        Me.cbxFit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxFit.Location = New System.Drawing.Point(269, 484)
        Me.cbxFit.Name = "cbxFit"
        Me.cbxFit.Size = New System.Drawing.Size(78, 18)
        Me.cbxFit.TabIndex = 27
        Me.cbxFit.Text = "Output Fit"
        Me.cbxFit.UseVisualStyleBackColor = True
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Location = New System.Drawing.Point(60, 483)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(111, 21)
        Me.cmbFormat.TabIndex = 29
        Me.cmbFormat.Text = "PNG 32bit"
        '
        'lblAspect
        '
        Me.lblAspect.AutoSize = True
        Me.lblAspect.ForeColor = System.Drawing.Color.White
        Me.lblAspect.Location = New System.Drawing.Point(223, 516)
        Me.lblAspect.Name = "lblAspect"
        Me.lblAspect.Size = New System.Drawing.Size(34, 13)
        Me.lblAspect.TabIndex = 26
        Me.lblAspect.Text = "1,000"
        '
        'cmbsmoothing
        '
        Me.cmbsmoothing.FormattingEnabled = True
        Me.cmbsmoothing.Items.AddRange(New Object() {"AntiAlias", "HighQuality", "HighSpeed"})
        Me.cmbsmoothing.Location = New System.Drawing.Point(536, 513)
        Me.cmbsmoothing.Name = "cmbsmoothing"
        Me.cmbsmoothing.Size = New System.Drawing.Size(109, 21)
        Me.cmbsmoothing.TabIndex = 22
        Me.cmbsmoothing.Text = "HighQuality"
        '
        'cmbScaling
        '
        Me.cmbScaling.FormattingEnabled = True
        Me.cmbScaling.Items.AddRange(New Object() {"Bilinear", "Bicubic", "High", "HighQualityBicubic", "HighQualityBilinear", "Low", "NearestNeighbor"})
        Me.cmbScaling.Location = New System.Drawing.Point(410, 513)
        Me.cmbScaling.Name = "cmbScaling"
        Me.cmbScaling.Size = New System.Drawing.Size(117, 21)
        Me.cmbScaling.TabIndex = 20
        Me.cmbScaling.Text = "HighQualityBilinear"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(362, 517)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Scaling"
        '
        'cmbPreset
        '
        Me.cmbPreset.FormattingEnabled = True
        Me.cmbPreset.Items.AddRange(New Object() {"320x240", "768x576", "640x480", "800x600", "1024x768", "1280x720", "1280x1024", "1400x1050", "1600x1200", "1920x1080", "1920x1200", "2000x1000", "2048x1024", "2048x1080", "3840x1080", "4000x2000", "", "2x2", "4x4", "8x8", "16x16", "32x32", "64x64", "128x128", "256x256", "512x512", "1024x1024", "2048x2048", "4096x4096"})
        Me.cmbPreset.Location = New System.Drawing.Point(269, 513)
        Me.cmbPreset.Name = "cmbPreset"
        Me.cmbPreset.Size = New System.Drawing.Size(81, 21)
        Me.cmbPreset.TabIndex = 18
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(143, 516)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "x"
        '
        'numHeight
        '
        Me.numHeight.Enabled = False
        Me.numHeight.Location = New System.Drawing.Point(161, 514)
        Me.numHeight.Maximum = New Decimal(New Integer() {32768, 0, 0, 0})
        Me.numHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numHeight.Name = "numHeight"
        Me.numHeight.Size = New System.Drawing.Size(50, 20)
        Me.numHeight.TabIndex = 2
        Me.numHeight.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'cbxResize
        '
        Me.cbxResize.AutoSize = True
        Me.cbxResize.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxResize.Location = New System.Drawing.Point(18, 514)
        Me.cbxResize.Name = "cbxResize"
        Me.cbxResize.Size = New System.Drawing.Size(64, 18)
        Me.cbxResize.TabIndex = 32
        Me.cbxResize.Text = "Resize"
        Me.cbxResize.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(15, 421)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(28, 13)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = "Info:"
        '
        'lblFileInfo
        '
        Me.lblFileInfo.AutoSize = True
        Me.lblFileInfo.Location = New System.Drawing.Point(42, 421)
        Me.lblFileInfo.Name = "lblFileInfo"
        Me.lblFileInfo.Size = New System.Drawing.Size(0, 13)
        Me.lblFileInfo.TabIndex = 23
        '
        'NumThreads
        '
        Me.NumThreads.Location = New System.Drawing.Point(613, 103)
        Me.NumThreads.Maximum = New Decimal(New Integer() {64, 0, 0, 0})
        Me.NumThreads.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NumThreads.Name = "NumThreads"
        Me.NumThreads.Size = New System.Drawing.Size(34, 20)
        Me.NumThreads.TabIndex = 34
        Me.NumThreads.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'btnFileRefresh
        '
        Me.btnFileRefresh.Image = My.Resources.Resources.refresh
        Me.btnFileRefresh.Location = New System.Drawing.Point(622, 29)
        Me.btnFileRefresh.Name = "btnFileRefresh"
        Me.btnFileRefresh.Size = New System.Drawing.Size(32, 23)
        Me.btnFileRefresh.TabIndex = 32
        Me.btnFileRefresh.UseVisualStyleBackColor = True
        '
        'btnFolderRefresh
        '
        Me.btnFolderRefresh.Image = My.Resources.Resources.refresh
        Me.btnFolderRefresh.Location = New System.Drawing.Point(622, 53)
        Me.btnFolderRefresh.Name = "btnFolderRefresh"
        Me.btnFolderRefresh.Size = New System.Drawing.Size(32, 23)
        Me.btnFolderRefresh.TabIndex = 33
        Me.btnFolderRefresh.UseVisualStyleBackColor = True
        '
        'cbxOverwriteFilesOnBatch
        '
        Me.cbxOverwriteFilesOnBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxOverwriteFilesOnBatch.Location = New System.Drawing.Point(471, 127)
        Me.cbxOverwriteFilesOnBatch.Name = "cbxOverwriteFilesOnBatch"
        Me.cbxOverwriteFilesOnBatch.Size = New System.Drawing.Size(180, 18)
        Me.cbxOverwriteFilesOnBatch.TabIndex = 36
        Me.cbxOverwriteFilesOnBatch.Text = "Overwrite Existing Files On Batch"
        Me.cbxOverwriteFilesOnBatch.UseVisualStyleBackColor = True
        '
        'cbxDeleteInputImages
        '
        Me.cbxDeleteInputImages.AutoSize = True
        Me.cbxDeleteInputImages.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDeleteInputImages.Location = New System.Drawing.Point(18, 103)
        Me.cbxDeleteInputImages.Name = "cbxDeleteInputImages"
        Me.cbxDeleteInputImages.Size = New System.Drawing.Size(127, 18)
        Me.cbxDeleteInputImages.TabIndex = 31
        Me.cbxDeleteInputImages.Text = "Delete Input Images"
        Me.cbxDeleteInputImages.UseVisualStyleBackColor = True
        '
        'cbxEvenFramesOnly
        '
        Me.cbxEvenFramesOnly.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxEvenFramesOnly.Location = New System.Drawing.Point(155, 127)
        Me.cbxEvenFramesOnly.Name = "cbxEvenFramesOnly"
        Me.cbxEvenFramesOnly.Size = New System.Drawing.Size(105, 18)
        Me.cbxEvenFramesOnly.TabIndex = 30
        Me.cbxEvenFramesOnly.Text = "Even Frames Only"
        Me.cbxEvenFramesOnly.UseVisualStyleBackColor = True
        '
        'cbxOddFramesOnly
        '
        Me.cbxOddFramesOnly.AutoSize = True
        Me.cbxOddFramesOnly.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxOddFramesOnly.Location = New System.Drawing.Point(155, 103)
        Me.cbxOddFramesOnly.Name = "cbxOddFramesOnly"
        Me.cbxOddFramesOnly.Size = New System.Drawing.Size(113, 18)
        Me.cbxOddFramesOnly.TabIndex = 29
        Me.cbxOddFramesOnly.Text = "Odd Frames Only"
        Me.cbxOddFramesOnly.UseVisualStyleBackColor = True
        '
        'cbxIncludeSubFolders
        '
        Me.cbxIncludeSubFolders.AutoSize = True
        Me.cbxIncludeSubFolders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxIncludeSubFolders.Location = New System.Drawing.Point(18, 79)
        Me.cbxIncludeSubFolders.Name = "cbxIncludeSubFolders"
        Me.cbxIncludeSubFolders.Size = New System.Drawing.Size(121, 18)
        Me.cbxIncludeSubFolders.TabIndex = 28
        Me.cbxIncludeSubFolders.Text = "Include Sub Folder"
        Me.cbxIncludeSubFolders.UseVisualStyleBackColor = True
        '
        'cbxHighPerformance
        '
        Me.cbxHighPerformance.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxHighPerformance.Location = New System.Drawing.Point(375, 103)
        Me.cbxHighPerformance.Name = "cbxHighPerformance"
        Me.cbxHighPerformance.Size = New System.Drawing.Size(151, 18)
        Me.cbxHighPerformance.TabIndex = 27
        Me.cbxHighPerformance.Text = "Use Multi-Core (Batch Only!)"
        Me.cbxHighPerformance.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(529, 105)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 13)
        Me.Label4.TabIndex = 31
        Me.Label4.Text = "Cores/Threads:"
        '
        'cbxCloseAfterBatch
        '
        Me.cbxCloseAfterBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxCloseAfterBatch.Location = New System.Drawing.Point(375, 127)
        Me.cbxCloseAfterBatch.Name = "cbxCloseAfterBatch"
        Me.cbxCloseAfterBatch.Size = New System.Drawing.Size(98, 18)
        Me.cbxCloseAfterBatch.TabIndex = 35
        Me.cbxCloseAfterBatch.Text = "Exit After Batch"
        Me.cbxCloseAfterBatch.UseVisualStyleBackColor = True
        '
        'btnUltraBatch
        '
        Me.btnUltraBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUltraBatch.Location = New System.Drawing.Point(575, 441)
        Me.btnUltraBatch.Name = "btnUltraBatch"
        Me.btnUltraBatch.Size = New System.Drawing.Size(83, 23)
        Me.btnUltraBatch.TabIndex = 31
        Me.btnUltraBatch.Text = "Multi-Batch ..."
        Me.btnUltraBatch.UseVisualStyleBackColor = True
        '
        'btnBatch
        '
        Me.btnBatch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBatch.Location = New System.Drawing.Point(575, 416)
        Me.btnBatch.Name = "btnBatch"
        Me.btnBatch.Size = New System.Drawing.Size(83, 23)
        Me.btnBatch.TabIndex = 25
        Me.btnBatch.Text = "Batch"
        Me.btnBatch.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSave.Location = New System.Drawing.Point(393, 416)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(61, 23)
        Me.btnSave.TabIndex = 25
        Me.btnSave.Text = "Save ..."
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnToAVI
        '
        Me.btnToAVI.Enabled = False
        Me.btnToAVI.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnToAVI.Location = New System.Drawing.Point(491, 441)
        Me.btnToAVI.Name = "btnToAVI"
        Me.btnToAVI.Size = New System.Drawing.Size(81, 23)
        Me.btnToAVI.TabIndex = 26
        Me.btnToAVI.Text = "AVI Export"
        Me.btnToAVI.UseVisualStyleBackColor = True
        '
        'lblinfo
        '
        Me.lblinfo.ForeColor = System.Drawing.Color.White
        Me.lblinfo.Location = New System.Drawing.Point(15, 441)
        Me.lblinfo.Name = "lblinfo"
        Me.lblinfo.Size = New System.Drawing.Size(320, 13)
        Me.lblinfo.TabIndex = 27
        Me.lblinfo.Text = "Processed Image: 10000 / 10000 Folder: 1 / 10"
        Me.lblinfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnMpegExport
        '
        Me.btnMpegExport.Enabled = False
        Me.btnMpegExport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnMpegExport.Location = New System.Drawing.Point(491, 416)
        Me.btnMpegExport.Name = "btnMpegExport"
        Me.btnMpegExport.Size = New System.Drawing.Size(81, 23)
        Me.btnMpegExport.TabIndex = 28
        Me.btnMpegExport.Text = "MPEG Export"
        Me.btnMpegExport.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'GenericFilter1
        '
        SinkPin1.ConnectionData = CType(resources.GetObject("SinkPin1.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.EnablePin = SinkPin1
        SinkPin2.ConnectionData = CType(resources.GetObject("SinkPin2.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.InputPin = SinkPin2
        SourcePin1.ConnectionData = CType(resources.GetObject("SourcePin1.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter1.OutputPin = SourcePin1
        ThreadingQueue1.Size = CType(15, UInt32)
        Threading1.Queue = ThreadingQueue1
        Me.GenericFilter1.Threading = Threading1
        '
        'DsVideoCompressor1
        '
        DsVideoCompressionItem1.Compressor = "MainConcept MPEG-2 Video Encoder"
        DsVideoCompressionItem1.InternalData = CType(resources.GetObject("DsVideoCompressionItem1.InternalData"), Vcl.VclBinaryData)
        DsVideoCompressionItem1.KeyFrameRate = 0
        DsVideoCompressionItem1.Params = DsCompressionItemParams1
        DsVideoCompressionItem1.PFramesPerKeyFrame = 0
        DsVideoCompressionItem1.Quality = CType(0, UInt32)
        DsVideoCompressionItem1.WindowSize = CType(10, Long)
        Me.DsVideoCompressor1.Compressions.AddRange(New Mitov.VideoLab.DSVideoCompressionItem() {DsVideoCompressionItem1})
        SinkPin3.ConnectionData = CType(resources.GetObject("SinkPin3.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.EnablePin = SinkPin3
        SourcePin2.ConnectionData = CType(resources.GetObject("SourcePin2.ConnectionData"), OpenWire.PinConnections)
        DsGraph1.GraphPin = SourcePin2
        Me.DsVideoCompressor1.Graph = DsGraph1
        SinkPin4.ConnectionData = CType(resources.GetObject("SinkPin4.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.InputPin = SinkPin4
        SourcePin3.ConnectionData = CType(resources.GetObject("SourcePin3.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoCompressor1.OutputPin = SourcePin3
        ThreadingQueue2.Size = CType(15, UInt32)
        Threading2.Queue = ThreadingQueue2
        Me.DsVideoCompressor1.Threading = Threading2
        '
        'DsVideoLogger1
        '
        Me.DsVideoLogger1.AudioCompression = DsAudioCompression1
        SinkPin5.ConnectionData = CType(resources.GetObject("SinkPin5.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.AudioInputPin = SinkPin5
        SinkPin6.ConnectionData = CType(resources.GetObject("SinkPin6.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.EnablePin = SinkPin6
        SinkPin7.ConnectionData = CType(resources.GetObject("SinkPin7.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.FileNamePin = SinkPin7
        SourcePin4.ConnectionData = CType(resources.GetObject("SourcePin4.ConnectionData"), OpenWire.PinConnections)
        DsGraph2.GraphPin = SourcePin4
        Me.DsVideoLogger1.Graph = DsGraph2
        SinkPin8.ConnectionData = CType(resources.GetObject("SinkPin8.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.InputPin = SinkPin8
        SinkPin9.ConnectionData = CType(resources.GetObject("SinkPin9.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.TextInputPin = SinkPin9
        ThreadingQueue3.Size = CType(15, UInt32)
        Threading3.Queue = ThreadingQueue3
        Me.DsVideoLogger1.Threading = Threading3
        Me.DsVideoLogger1.VideoCompression = DsVideoCompression1
        '
        'GenericFilter2
        '
        SinkPin10.ConnectionData = CType(resources.GetObject("SinkPin10.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.EnablePin = SinkPin10
        SinkPin11.ConnectionData = CType(resources.GetObject("SinkPin11.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.InputPin = SinkPin11
        SourcePin5.ConnectionData = CType(resources.GetObject("SourcePin5.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilter2.OutputPin = SourcePin5
        ThreadingQueue4.Size = CType(15, UInt32)
        Threading4.Queue = ThreadingQueue4
        Me.GenericFilter2.Threading = Threading4
        '
        'ChangeFormat1
        '
        SinkPin12.ConnectionData = CType(resources.GetObject("SinkPin12.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.EnablePin = SinkPin12
        SinkPin13.ConnectionData = CType(resources.GetObject("SinkPin13.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.InputPin = SinkPin13
        Me.ChangeFormat1.InternalData = CType(resources.GetObject("ChangeFormat1.InternalData"), Vcl.VclBinaryData)
        SourcePin6.ConnectionData = CType(resources.GetObject("SourcePin6.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.OutputPin = SourcePin6
        ThreadingQueue5.Size = CType(15, UInt32)
        Threading5.Queue = ThreadingQueue5
        Me.ChangeFormat1.Threading = Threading5
        '
        'PanelOutput
        '
        Me.PanelOutput.BackColor = System.Drawing.Color.Black
        Me.PanelOutput.BackgroundImage = My.Resources.Resources.BG
        Me.PanelOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelOutput.ContextMenuStrip = Me.cmsProcessed
        Me.PanelOutput.Controls.Add(Me.rtxtBatch)
        Me.PanelOutput.ForeColor = System.Drawing.Color.White
        Me.PanelOutput.Location = New System.Drawing.Point(338, 170)
        Me.PanelOutput.Name = "PanelOutput"
        Me.PanelOutput.Size = New System.Drawing.Size(320, 240)
        Me.PanelOutput.TabIndex = 11
        '
        'cmsProcessed
        '
        Me.cmsProcessed.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.cmsProcessed.Name = "cmsOriginal"
        Me.cmsProcessed.Size = New System.Drawing.Size(134, 26)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(133, 22)
        Me.ToolStripMenuItem1.Text = "Preview 1:1"
        '
        'rtxtBatch
        '
        Me.rtxtBatch.BackColor = System.Drawing.Color.Black
        Me.rtxtBatch.ForeColor = System.Drawing.Color.White
        Me.rtxtBatch.Location = New System.Drawing.Point(0, -1)
        Me.rtxtBatch.Name = "rtxtBatch"
        Me.rtxtBatch.Size = New System.Drawing.Size(319, 240)
        Me.rtxtBatch.TabIndex = 0
        Me.rtxtBatch.Text = ""
        Me.rtxtBatch.Visible = False
        '
        'PanelInput
        '
        Me.PanelInput.BackColor = System.Drawing.Color.Black
        Me.PanelInput.BackgroundImage = CType(resources.GetObject("PanelInput.BackgroundImage"), System.Drawing.Image)
        Me.PanelInput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelInput.ContextMenuStrip = Me.cmsOriginal
        Me.PanelInput.ForeColor = System.Drawing.Color.White
        Me.PanelInput.Location = New System.Drawing.Point(12, 170)
        Me.PanelInput.Name = "PanelInput"
        Me.PanelInput.Size = New System.Drawing.Size(320, 240)
        Me.PanelInput.TabIndex = 10
        '
        'cmsOriginal
        '
        Me.cmsOriginal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Preview11ToolStripMenuItem})
        Me.cmsOriginal.Name = "cmsOriginal"
        Me.cmsOriginal.Size = New System.Drawing.Size(134, 26)
        '
        'Preview11ToolStripMenuItem
        '
        Me.Preview11ToolStripMenuItem.Name = "Preview11ToolStripMenuItem"
        Me.Preview11ToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.Preview11ToolStripMenuItem.Text = "Preview 1:1"
        '
        'Timer2
        '
        Me.Timer2.Interval = 5000
        '
        'GenericFilterAVI
        '
        SinkPin14.ConnectionData = CType(resources.GetObject("SinkPin14.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.EnablePin = SinkPin14
        SinkPin15.ConnectionData = CType(resources.GetObject("SinkPin15.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.InputPin = SinkPin15
        SourcePin7.ConnectionData = CType(resources.GetObject("SourcePin7.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.OutputPin = SourcePin7
        ThreadingQueue6.Size = CType(15, UInt32)
        Threading6.Queue = ThreadingQueue6
        Me.GenericFilterAVI.Threading = Threading6
        '
        'btnStop
        '
        Me.btnStop.Image = My.Resources.Resources._stop
        Me.btnStop.Location = New System.Drawing.Point(575, 416)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 23)
        Me.btnStop.TabIndex = 29
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnPauseResume
        '
        Me.btnPauseResume.Image = My.Resources.Resources.pause
        Me.btnPauseResume.Location = New System.Drawing.Point(602, 416)
        Me.btnPauseResume.Name = "btnPauseResume"
        Me.btnPauseResume.Size = New System.Drawing.Size(23, 23)
        Me.btnPauseResume.TabIndex = 30
        Me.btnPauseResume.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(15, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(339, 13)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "File (Formats: .bmp, .dds, .dpx, .gif, .jpeg, .j2k, .jp2, .png, .psd, .snp, .tga, ." & _
            "tif)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(15, 462)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "Settings:"
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 553)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblRev)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lbloutput)
        Me.Controls.Add(Me.NumThreads)
        Me.Controls.Add(Me.cbxMatch)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnBG)
        Me.Controls.Add(Me.numWidth)
        Me.Controls.Add(Me.btnBatch)
        Me.Controls.Add(Me.cbxBG)
        Me.Controls.Add(Me.btnFileRefresh)
        Me.Controls.Add(Me.cbxFit)
        Me.Controls.Add(Me.btnMpegExport)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.btnFolderRefresh)
        Me.Controls.Add(Me.lblAspect)
        Me.Controls.Add(Me.btnToAVI)
        Me.Controls.Add(Me.cmbsmoothing)
        Me.Controls.Add(Me.txtOutputFolder)
        Me.Controls.Add(Me.cmbScaling)
        Me.Controls.Add(Me.btnPauseResume)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cbxOverwriteFilesOnBatch)
        Me.Controls.Add(Me.cmbPreset)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numHeight)
        Me.Controls.Add(Me.cbxDeleteInputImages)
        Me.Controls.Add(Me.cbxResize)
        Me.Controls.Add(Me.cbxEvenFramesOnly)
        Me.Controls.Add(Me.PanelOutput)
        Me.Controls.Add(Me.cbxOddFramesOnly)
        Me.Controls.Add(Me.PanelInput)
        Me.Controls.Add(Me.cbxIncludeSubFolders)
        Me.Controls.Add(Me.lblProcessed)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblinfo)
        Me.Controls.Add(Me.rbSingle)
        Me.Controls.Add(Me.rbBatch)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnFile)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtInputFolder)
        Me.Controls.Add(Me.lblFileInfo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.btniFolder)
        Me.Controls.Add(Me.btnUltraBatch)
        Me.Controls.Add(Me.btnoFolder)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.cbxHighPerformance)
        Me.Controls.Add(Me.cbxCloseAfterBatch)
        Me.Controls.Add(Me.Label4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(687, 592)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(687, 592)
        Me.Name = "Main"
        Me.Text = "Pandoras Box Image Converter"
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumThreads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsVideoCompressor1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsVideoLogger1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChangeFormat1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelOutput.ResumeLayout(False)
        Me.cmsProcessed.ResumeLayout(False)
        Me.cmsOriginal.ResumeLayout(False)
        CType(Me.GenericFilterAVI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rbSingle As System.Windows.Forms.RadioButton
    Friend WithEvents rbBatch As System.Windows.Forms.RadioButton
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btniFolder As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnoFolder As System.Windows.Forms.Button
    Friend WithEvents PanelInput As System.Windows.Forms.Panel
    Friend WithEvents PanelOutput As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblProcessed As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents cmbPreset As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblFileInfo As System.Windows.Forms.Label
    Friend WithEvents btnBatch As System.Windows.Forms.Button
    Friend WithEvents cmbScaling As System.Windows.Forms.ComboBox
    Friend WithEvents cmbsmoothing As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents lblAspect As System.Windows.Forms.Label
    Friend WithEvents cbxHighPerformance As System.Windows.Forms.CheckBox
    Friend WithEvents cbxFit As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnBG As System.Windows.Forms.Button
    Friend WithEvents cbxBG As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents cbxResize As System.Windows.Forms.CheckBox
    Friend WithEvents btnToAVI As System.Windows.Forms.Button
    Friend WithEvents lblinfo As System.Windows.Forms.Label
    Friend WithEvents cbxMatch As System.Windows.Forms.CheckBox
    Friend WithEvents lbloutput As System.Windows.Forms.Label
    Friend WithEvents lblRev As System.Windows.Forms.Label
    Friend WithEvents btnMpegExport As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cbxEvenFramesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbxOddFramesOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cbxIncludeSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDeleteInputImages As System.Windows.Forms.CheckBox
    Friend WithEvents btnFileRefresh As System.Windows.Forms.Button
    Friend WithEvents btnFolderRefresh As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents rtxtBatch As System.Windows.Forms.RichTextBox
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnPauseResume As System.Windows.Forms.Button
End Class
