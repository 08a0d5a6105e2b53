<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowNewFixture
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WindowNewFixture))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblID = New System.Windows.Forms.Label()
        Me.numStartID = New System.Windows.Forms.NumericUpDown()
        Me.numOffset = New System.Windows.Forms.NumericUpDown()
        Me.RB1 = New System.Windows.Forms.RadioButton()
        Me.RB2 = New System.Windows.Forms.RadioButton()
        Me.RB3 = New System.Windows.Forms.RadioButton()
        Me.txtVendor = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbxDMXFixture = New System.Windows.Forms.CheckBox()
        Me.cbxVideoTile = New System.Windows.Forms.CheckBox()
        Me.cmbDmxProtocol = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.rb8Bit = New System.Windows.Forms.RadioButton()
        Me.rb12Bit = New System.Windows.Forms.RadioButton()
        Me.rb16Bit = New System.Windows.Forms.RadioButton()
        Me.cbxChromAsic = New System.Windows.Forms.CheckBox()
        Me.cbxSync = New System.Windows.Forms.CheckBox()
        Me.RB0 = New System.Windows.Forms.RadioButton()
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numStartID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(66, 250)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 15
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(147, 250)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'numHeight
        '
        Me.numHeight.Location = New System.Drawing.Point(72, 64)
        Me.numHeight.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.numHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numHeight.Name = "numHeight"
        Me.numHeight.Size = New System.Drawing.Size(58, 20)
        Me.numHeight.TabIndex = 3
        Me.numHeight.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'numWidth
        '
        Me.numWidth.Location = New System.Drawing.Point(72, 38)
        Me.numWidth.Maximum = New Decimal(New Integer() {1024, 0, 0, 0})
        Me.numWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numWidth.Name = "numWidth"
        Me.numWidth.Size = New System.Drawing.Size(58, 20)
        Me.numWidth.TabIndex = 2
        Me.numWidth.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(28, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Width"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(28, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Height"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(144, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Offset"
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(144, 40)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(40, 13)
        Me.lblID.TabIndex = 8
        Me.lblID.Text = "StartID"
        '
        'numStartID
        '
        Me.numStartID.Location = New System.Drawing.Point(186, 38)
        Me.numStartID.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.numStartID.Name = "numStartID"
        Me.numStartID.Size = New System.Drawing.Size(58, 20)
        Me.numStartID.TabIndex = 4
        Me.numStartID.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'numOffset
        '
        Me.numOffset.Location = New System.Drawing.Point(186, 64)
        Me.numOffset.Maximum = New Decimal(New Integer() {512, 0, 0, 0})
        Me.numOffset.Name = "numOffset"
        Me.numOffset.Size = New System.Drawing.Size(58, 20)
        Me.numOffset.TabIndex = 5
        Me.numOffset.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'RB1
        '
        Me.RB1.AutoCheck = False
        Me.RB1.Checked = True
        Me.RB1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB1.Location = New System.Drawing.Point(52, 221)
        Me.RB1.Name = "RB1"
        Me.RB1.Size = New System.Drawing.Size(48, 18)
        Me.RB1.TabIndex = 11
        Me.RB1.Text = "RGB"
        Me.RB1.UseVisualStyleBackColor = True
        '
        'RB2
        '
        Me.RB2.AutoCheck = False
        Me.RB2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB2.Location = New System.Drawing.Point(99, 221)
        Me.RB2.Name = "RB2"
        Me.RB2.Size = New System.Drawing.Size(43, 18)
        Me.RB2.TabIndex = 12
        Me.RB2.Text = "CMY"
        Me.RB2.UseVisualStyleBackColor = True
        '
        'RB3
        '
        Me.RB3.AutoCheck = False
        Me.RB3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB3.Location = New System.Drawing.Point(146, 221)
        Me.RB3.Name = "RB3"
        Me.RB3.Size = New System.Drawing.Size(52, 18)
        Me.RB3.TabIndex = 13
        Me.RB3.Text = "RGBW"
        Me.RB3.UseVisualStyleBackColor = True
        '
        'txtVendor
        '
        Me.txtVendor.Location = New System.Drawing.Point(55, 12)
        Me.txtVendor.Name = "txtVendor"
        Me.txtVendor.Size = New System.Drawing.Size(75, 20)
        Me.txtVendor.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Vendor"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(144, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Type"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(186, 12)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(75, 20)
        Me.txtName.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(51, 186)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(181, 26)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "    To create dimmer only fixtures, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "please use RGB Mode and Offset =1"
        '
        'cbxDMXFixture
        '
        Me.cbxDMXFixture.Checked = True
        Me.cbxDMXFixture.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxDMXFixture.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxDMXFixture.Location = New System.Drawing.Point(58, 101)
        Me.cbxDMXFixture.Name = "cbxDMXFixture"
        Me.cbxDMXFixture.Size = New System.Drawing.Size(75, 18)
        Me.cbxDMXFixture.TabIndex = 6
        Me.cbxDMXFixture.Text = "DMX Fixture "
        Me.cbxDMXFixture.UseVisualStyleBackColor = True
        '
        'cbxVideoTile
        '
        Me.cbxVideoTile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxVideoTile.Location = New System.Drawing.Point(156, 101)
        Me.cbxVideoTile.Name = "cbxVideoTile"
        Me.cbxVideoTile.Size = New System.Drawing.Size(69, 18)
        Me.cbxVideoTile.TabIndex = 7
        Me.cbxVideoTile.Text = "Video Tile"
        Me.cbxVideoTile.UseVisualStyleBackColor = True
        '
        'cmbDmxProtocol
        '
        Me.cmbDmxProtocol.FormattingEnabled = True
        Me.cmbDmxProtocol.Items.AddRange(New Object() {"Art-Net", "KiNet V1", "KiNet V2"})
        Me.cmbDmxProtocol.Location = New System.Drawing.Point(112, 127)
        Me.cmbDmxProtocol.Name = "cmbDmxProtocol"
        Me.cmbDmxProtocol.Size = New System.Drawing.Size(138, 21)
        Me.cmbDmxProtocol.TabIndex = 8
        Me.cmbDmxProtocol.Text = "Art-Net"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(33, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "DMX Protocol"
        '
        'rb8Bit
        '
        Me.rb8Bit.AutoSize = True
        Me.rb8Bit.Checked = True
        Me.rb8Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb8Bit.Location = New System.Drawing.Point(248, 205)
        Me.rb8Bit.Name = "rb8Bit"
        Me.rb8Bit.Size = New System.Drawing.Size(49, 18)
        Me.rb8Bit.TabIndex = 22
        Me.rb8Bit.TabStop = True
        Me.rb8Bit.Text = "8Bit"
        Me.rb8Bit.UseVisualStyleBackColor = True
        Me.rb8Bit.Visible = False
        '
        'rb12Bit
        '
        Me.rb12Bit.AutoSize = True
        Me.rb12Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb12Bit.Location = New System.Drawing.Point(248, 229)
        Me.rb12Bit.Name = "rb12Bit"
        Me.rb12Bit.Size = New System.Drawing.Size(55, 18)
        Me.rb12Bit.TabIndex = 23
        Me.rb12Bit.Text = "12Bit"
        Me.rb12Bit.UseVisualStyleBackColor = True
        Me.rb12Bit.Visible = False
        '
        'rb16Bit
        '
        Me.rb16Bit.AutoSize = True
        Me.rb16Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rb16Bit.Location = New System.Drawing.Point(248, 253)
        Me.rb16Bit.Name = "rb16Bit"
        Me.rb16Bit.Size = New System.Drawing.Size(55, 18)
        Me.rb16Bit.TabIndex = 24
        Me.rb16Bit.Text = "16Bit"
        Me.rb16Bit.UseVisualStyleBackColor = True
        Me.rb16Bit.Visible = False
        '
        'cbxChromAsic
        '
        Me.cbxChromAsic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxChromAsic.Location = New System.Drawing.Point(112, 154)
        Me.cbxChromAsic.Name = "cbxChromAsic"
        Me.cbxChromAsic.Size = New System.Drawing.Size(78, 18)
        Me.cbxChromAsic.TabIndex = 9
        Me.cbxChromAsic.Text = "ChromASIC"
        Me.cbxChromAsic.UseVisualStyleBackColor = True
        '
        'cbxSync
        '
        Me.cbxSync.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxSync.Location = New System.Drawing.Point(199, 154)
        Me.cbxSync.Name = "cbxSync"
        Me.cbxSync.Size = New System.Drawing.Size(50, 18)
        Me.cbxSync.TabIndex = 10
        Me.cbxSync.Text = "SYNC"
        Me.cbxSync.UseVisualStyleBackColor = True
        '
        'RB0
        '
        Me.RB0.AutoCheck = False
        Me.RB0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB0.Location = New System.Drawing.Point(203, 221)
        Me.RB0.Name = "RB0"
        Me.RB0.Size = New System.Drawing.Size(27, 18)
        Me.RB0.TabIndex = 14
        Me.RB0.Text = "R"
        Me.RB0.UseVisualStyleBackColor = True
        '
        'WindowNewFixture
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(283, 285)
        Me.Controls.Add(Me.RB0)
        Me.Controls.Add(Me.cbxSync)
        Me.Controls.Add(Me.cbxChromAsic)
        Me.Controls.Add(Me.rb16Bit)
        Me.Controls.Add(Me.rb12Bit)
        Me.Controls.Add(Me.rb8Bit)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cmbDmxProtocol)
        Me.Controls.Add(Me.cbxVideoTile)
        Me.Controls.Add(Me.cbxDMXFixture)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtVendor)
        Me.Controls.Add(Me.RB3)
        Me.Controls.Add(Me.RB2)
        Me.Controls.Add(Me.RB1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.numStartID)
        Me.Controls.Add(Me.numOffset)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.numWidth)
        Me.Controls.Add(Me.numHeight)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WindowNewFixture"
        Me.Text = "Create New Fixture"
        Me.TopMost = True
        CType(Me.numHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numStartID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents numStartID As System.Windows.Forms.NumericUpDown
    Friend WithEvents numOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents RB1 As System.Windows.Forms.RadioButton
    Friend WithEvents RB2 As System.Windows.Forms.RadioButton
    Friend WithEvents RB3 As System.Windows.Forms.RadioButton
    Friend WithEvents txtVendor As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbxDMXFixture As System.Windows.Forms.CheckBox
    Friend WithEvents cbxVideoTile As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDmxProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents rb8Bit As System.Windows.Forms.RadioButton
    Friend WithEvents rb12Bit As System.Windows.Forms.RadioButton
    Friend WithEvents rb16Bit As System.Windows.Forms.RadioButton
    Friend WithEvents cbxChromAsic As System.Windows.Forms.CheckBox
    Friend WithEvents cbxSync As System.Windows.Forms.CheckBox
    Friend WithEvents RB0 As System.Windows.Forms.RadioButton
End Class
