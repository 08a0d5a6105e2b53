<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim segment1 As Mitov.AudioLab.DSAudioCompression = New Mitov.AudioLab.DSAudioCompression()
        Dim SinkPin1 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Dim SinkPin2 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin3 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim segment2 As Mitov.AudioLab.DSGraph = New Mitov.AudioLab.DSGraph()
        Dim SourcePin1 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim SinkPin4 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin5 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim threading1 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim threadingQueue1 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim segment3 As Mitov.VideoLab.DSVideoCompression = New Mitov.VideoLab.DSVideoCompression()
        Dim SinkPin6 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin7 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin2 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim threading2 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim threadingQueue2 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Dim SinkPin8 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SinkPin9 As OpenWire.Proxy.SinkPin = New OpenWire.Proxy.SinkPin()
        Dim SourcePin3 As OpenWire.Proxy.SourcePin = New OpenWire.Proxy.SourcePin()
        Dim threading3 As Mitov.SignalLab.Threading = New Mitov.SignalLab.Threading()
        Dim threadingQueue3 As Mitov.SignalLab.ThreadingQueue = New Mitov.SignalLab.ThreadingQueue()
        Me.rbSingle = New System.Windows.Forms.RadioButton()
        Me.rbBatch = New System.Windows.Forms.RadioButton()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtInputFolder = New System.Windows.Forms.TextBox()
        Me.txtOutputFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnRefreshFile = New System.Windows.Forms.Button()
        Me.btnRefreshFolder = New System.Windows.Forms.Button()
        Me.cbxHighPerformance = New System.Windows.Forms.CheckBox()
        Me.btnBatch = New System.Windows.Forms.Button()
        Me.ColorDialog = New System.Windows.Forms.ColorDialog()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblRev = New System.Windows.Forms.Label()
        Me.cmbPreset = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.cmbFormat = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.cbxResize = New System.Windows.Forms.CheckBox()
        Me.btnToAVI = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.DsVideoLogger1 = New Mitov.VideoLab.DSVideoLogger(Me.components)
        Me.PanelOutput = New System.Windows.Forms.Panel()
        Me.PanelInput = New System.Windows.Forms.Panel()
        Me.GenericFilterAVI = New Mitov.VideoLab.GenericFilter(Me.components)
        Me.lblFileInfo = New System.Windows.Forms.Label()
        Me.ChangeFormat1 = New Mitov.VideoLab.ChangeFormat(Me.components)
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DsVideoLogger1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GenericFilterAVI, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChangeFormat1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rbSingle
        '
        Me.rbSingle.AutoSize = True
        Me.rbSingle.Checked = True
        Me.rbSingle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSingle.Location = New System.Drawing.Point(6, 19)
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
        Me.rbBatch.Location = New System.Drawing.Point(6, 42)
        Me.rbBatch.Name = "rbBatch"
        Me.rbBatch.Size = New System.Drawing.Size(91, 18)
        Me.rbBatch.TabIndex = 1
        Me.rbBatch.Text = "Batch Folder"
        Me.rbBatch.UseVisualStyleBackColor = True
        '
        'txtFile
        '
        Me.txtFile.Location = New System.Drawing.Point(98, 18)
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(465, 20)
        Me.txtFile.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(570, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtInputFolder
        '
        Me.txtInputFolder.Location = New System.Drawing.Point(143, 41)
        Me.txtInputFolder.Name = "txtInputFolder"
        Me.txtInputFolder.Size = New System.Drawing.Size(420, 20)
        Me.txtInputFolder.TabIndex = 4
        '
        'txtOutputFolder
        '
        Me.txtOutputFolder.Location = New System.Drawing.Point(143, 64)
        Me.txtOutputFolder.Name = "txtOutputFolder"
        Me.txtOutputFolder.Size = New System.Drawing.Size(420, 20)
        Me.txtOutputFolder.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(97, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Input"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(570, 39)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(32, 23)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "..."
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(97, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Output"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(570, 62)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(32, 23)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Original"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(240, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Processed"
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(238, 346)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(80, 23)
        Me.btnConvert.TabIndex = 14
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.btnRefreshFile)
        Me.GroupBox4.Controls.Add(Me.btnRefreshFolder)
        Me.GroupBox4.Controls.Add(Me.txtFile)
        Me.GroupBox4.Controls.Add(Me.rbSingle)
        Me.GroupBox4.Controls.Add(Me.rbBatch)
        Me.GroupBox4.Controls.Add(Me.Button1)
        Me.GroupBox4.Controls.Add(Me.txtInputFolder)
        Me.GroupBox4.Controls.Add(Me.txtOutputFolder)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.Button2)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Button3)
        Me.GroupBox4.Controls.Add(Me.cbxHighPerformance)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(646, 95)
        Me.GroupBox4.TabIndex = 24
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "File (Formats: .bmp, .dds, .gif, .jpeg, .j2k, .jp2, .png, .psd, .tga, .tif)"
        '
        'btnRefreshFile
        '
        Me.btnRefreshFile.Image = My.Resources.refresh
        Me.btnRefreshFile.Location = New System.Drawing.Point(608, 16)
        Me.btnRefreshFile.Name = "btnRefreshFile"
        Me.btnRefreshFile.Size = New System.Drawing.Size(32, 23)
        Me.btnRefreshFile.TabIndex = 28
        Me.btnRefreshFile.UseVisualStyleBackColor = True
        '
        'btnRefreshFolder
        '
        Me.btnRefreshFolder.Image = My.Resources.refresh
        Me.btnRefreshFolder.Location = New System.Drawing.Point(608, 39)
        Me.btnRefreshFolder.Name = "btnRefreshFolder"
        Me.btnRefreshFolder.Size = New System.Drawing.Size(32, 23)
        Me.btnRefreshFolder.TabIndex = 29
        Me.btnRefreshFolder.UseVisualStyleBackColor = True
        '
        'cbxHighPerformance
        '
        Me.cbxHighPerformance.AutoSize = True
        Me.cbxHighPerformance.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxHighPerformance.Location = New System.Drawing.Point(6, 65)
        Me.cbxHighPerformance.Name = "cbxHighPerformance"
        Me.cbxHighPerformance.Size = New System.Drawing.Size(101, 18)
        Me.cbxHighPerformance.TabIndex = 27
        Me.cbxHighPerformance.Text = "Use Multi-Core"
        Me.cbxHighPerformance.UseVisualStyleBackColor = True
        '
        'btnBatch
        '
        Me.btnBatch.Location = New System.Drawing.Point(492, 346)
        Me.btnBatch.Name = "btnBatch"
        Me.btnBatch.Size = New System.Drawing.Size(80, 23)
        Me.btnBatch.TabIndex = 25
        Me.btnBatch.Text = "Batch"
        Me.btnBatch.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(324, 346)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(80, 23)
        Me.btnSave.TabIndex = 25
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblRev)
        Me.GroupBox1.Controls.Add(Me.cmbPreset)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.numWidth)
        Me.GroupBox1.Controls.Add(Me.cmbFormat)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.numHeight)
        Me.GroupBox1.Controls.Add(Me.cbxResize)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 389)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(646, 55)
        Me.GroupBox1.TabIndex = 26
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Settings"
        '
        'lblRev
        '
        Me.lblRev.AutoSize = True
        Me.lblRev.Location = New System.Drawing.Point(598, 21)
        Me.lblRev.Name = "lblRev"
        Me.lblRev.Size = New System.Drawing.Size(37, 13)
        Me.lblRev.TabIndex = 29
        Me.lblRev.Text = "Rev X"
        '
        'cmbPreset
        '
        Me.cmbPreset.FormattingEnabled = True
        Me.cmbPreset.Items.AddRange(New Object() {"512x128", "512x256", "1000x250", "1000x500", "1024x256", "1024x512", "2000x500", "2000x1000", "2048x512", "2048x1024", "4000x1000", "4000x2000", "4096x1024", "4096x2048", "8000x2000", "8000x4000", "8192x2048", "8192x4096", "", "2x2", "4x4", "8x8", "16x16", "32x32", "64x64", "128x128", "256x256", "512x512", "1024x1024", "2048x2048", "4096x4096", "8192x8192"})
        Me.cmbPreset.Location = New System.Drawing.Point(359, 18)
        Me.cmbPreset.Name = "cmbPreset"
        Me.cmbPreset.Size = New System.Drawing.Size(81, 21)
        Me.cmbPreset.TabIndex = 33
        Me.cmbPreset.Text = "2048x1024"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 21)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Format"
        '
        'numWidth
        '
        Me.numWidth.Location = New System.Drawing.Point(231, 19)
        Me.numWidth.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numWidth.Name = "numWidth"
        Me.numWidth.Size = New System.Drawing.Size(50, 20)
        Me.numWidth.TabIndex = 1
        Me.numWidth.Value = New Decimal(New Integer() {2048, 0, 0, 0})
        '
        'cmbFormat
        '
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Items.AddRange(New Object() {"BMP 24bit", "BMP 32bit", "PNG 24bit", "PNG 32bit", "DDS (RGB)", "DDS (RGBA)", "DDS (RGB).snp", "DDS (RGBA).snp", "JPEG(HQ)"})
        Me.cmbFormat.Location = New System.Drawing.Point(55, 18)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(95, 21)
        Me.cmbFormat.TabIndex = 29
        Me.cmbFormat.Text = "PNG 32bit"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(287, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "x"
        '
        'numHeight
        '
        Me.numHeight.Location = New System.Drawing.Point(303, 19)
        Me.numHeight.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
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
        Me.cbxResize.Location = New System.Drawing.Point(174, 19)
        Me.cbxResize.Name = "cbxResize"
        Me.cbxResize.Size = New System.Drawing.Size(64, 18)
        Me.cbxResize.TabIndex = 32
        Me.cbxResize.Text = "Resize"
        Me.cbxResize.UseVisualStyleBackColor = True
        '
        'btnToAVI
        '
        Me.btnToAVI.Location = New System.Drawing.Point(578, 346)
        Me.btnToAVI.Name = "btnToAVI"
        Me.btnToAVI.Size = New System.Drawing.Size(80, 23)
        Me.btnToAVI.TabIndex = 27
        Me.btnToAVI.Text = "AVI Export"
        Me.btnToAVI.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(235, 372)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(423, 14)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "File"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'DsVideoLogger1
        '
        Me.DsVideoLogger1.AudioCompression = segment1
        SinkPin1.ConnectionData = CType(resources.GetObject("SinkPin1.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.AudioInputPin = SinkPin1
        SinkPin2.ConnectionData = CType(resources.GetObject("SinkPin2.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.EnablePin = SinkPin2
        SinkPin3.ConnectionData = CType(resources.GetObject("SinkPin3.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.FileNamePin = SinkPin3
        SourcePin1.ConnectionData = CType(resources.GetObject("SourcePin1.ConnectionData"), OpenWire.PinConnections)
        segment2.GraphPin = SourcePin1
        Me.DsVideoLogger1.Graph = segment2
        SinkPin4.ConnectionData = CType(resources.GetObject("SinkPin4.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.InputPin = SinkPin4
        SinkPin5.ConnectionData = CType(resources.GetObject("SinkPin5.ConnectionData"), OpenWire.PinConnections)
        Me.DsVideoLogger1.TextInputPin = SinkPin5
        threadingQueue1.Size = CType(15UI, UInteger)
        threading1.Queue = threadingQueue1
        Me.DsVideoLogger1.Threading = threading1
        Me.DsVideoLogger1.VideoCompression = segment3
        '
        'PanelOutput
        '
        Me.PanelOutput.BackColor = System.Drawing.Color.Black
        Me.PanelOutput.BackgroundImage = My.Resources.BG_wide
        Me.PanelOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelOutput.ForeColor = System.Drawing.Color.White
        Me.PanelOutput.Location = New System.Drawing.Point(238, 130)
        Me.PanelOutput.Name = "PanelOutput"
        Me.PanelOutput.Size = New System.Drawing.Size(420, 210)
        Me.PanelOutput.TabIndex = 11
        '
        'PanelInput
        '
        Me.PanelInput.BackColor = System.Drawing.Color.Black
        Me.PanelInput.BackgroundImage = CType(resources.GetObject("PanelInput.BackgroundImage"), System.Drawing.Image)
        Me.PanelInput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelInput.ForeColor = System.Drawing.Color.White
        Me.PanelInput.Location = New System.Drawing.Point(12, 130)
        Me.PanelInput.Name = "PanelInput"
        Me.PanelInput.Size = New System.Drawing.Size(210, 210)
        Me.PanelInput.TabIndex = 10
        '
        'GenericFilterAVI
        '
        SinkPin6.ConnectionData = CType(resources.GetObject("SinkPin6.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.EnablePin = SinkPin6
        SinkPin7.ConnectionData = CType(resources.GetObject("SinkPin7.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.InputPin = SinkPin7
        SourcePin2.ConnectionData = CType(resources.GetObject("SourcePin2.ConnectionData"), OpenWire.PinConnections)
        Me.GenericFilterAVI.OutputPin = SourcePin2
        threadingQueue2.Size = CType(15UI, UInteger)
        threading2.Queue = threadingQueue2
        Me.GenericFilterAVI.Threading = threading2
        '
        'lblFileInfo
        '
        Me.lblFileInfo.AutoSize = True
        Me.lblFileInfo.Location = New System.Drawing.Point(15, 351)
        Me.lblFileInfo.Name = "lblFileInfo"
        Me.lblFileInfo.Size = New System.Drawing.Size(25, 13)
        Me.lblFileInfo.TabIndex = 23
        Me.lblFileInfo.Text = "Info"
        '
        'ChangeFormat1
        '
        SinkPin8.ConnectionData = CType(resources.GetObject("SinkPin8.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.EnablePin = SinkPin8
        SinkPin9.ConnectionData = CType(resources.GetObject("SinkPin9.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.InputPin = SinkPin9
        Me.ChangeFormat1.InternalData = CType(resources.GetObject("ChangeFormat1.InternalData"), Vcl.VclBinaryData)
        SourcePin3.ConnectionData = CType(resources.GetObject("SourcePin3.ConnectionData"), OpenWire.PinConnections)
        Me.ChangeFormat1.OutputPin = SourcePin3
        threadingQueue3.Size = CType(15UI, UInteger)
        threading3.Queue = threadingQueue3
        Me.ChangeFormat1.Threading = threading3
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(671, 452)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnToAVI)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnBatch)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.lblFileInfo)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PanelOutput)
        Me.Controls.Add(Me.PanelInput)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(687, 490)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(687, 490)
        Me.Name = "Main"
        Me.Text = "WelmeZo"
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DsVideoLogger1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GenericFilterAVI, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChangeFormat1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbSingle As System.Windows.Forms.RadioButton
    Friend WithEvents rbBatch As System.Windows.Forms.RadioButton
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtInputFolder As System.Windows.Forms.TextBox
    Friend WithEvents txtOutputFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents PanelInput As System.Windows.Forms.Panel
    Friend WithEvents PanelOutput As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBatch As System.Windows.Forms.Button
    Friend WithEvents ColorDialog As System.Windows.Forms.ColorDialog
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents cbxHighPerformance As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label9 As Label
    Friend WithEvents numWidth As NumericUpDown
    Friend WithEvents cmbFormat As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents numHeight As NumericUpDown
    Friend WithEvents cbxResize As CheckBox
    Friend WithEvents cmbPreset As ComboBox
    Friend WithEvents btnToAVI As Button
    Friend WithEvents Label8 As Label
    Friend WithEvents DsVideoLogger1 As Mitov.VideoLab.DSVideoLogger
    Friend WithEvents GenericFilterAVI As Mitov.VideoLab.GenericFilter
    Friend WithEvents lblFileInfo As Label
    Friend WithEvents lblRev As Label
    Friend WithEvents btnRefreshFile As Button
    Friend WithEvents btnRefreshFolder As Button
    Friend WithEvents ChangeFormat1 As Mitov.VideoLab.ChangeFormat
End Class
