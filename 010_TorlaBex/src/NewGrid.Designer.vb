<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewGrid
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
        Me.numNY = New System.Windows.Forms.NumericUpDown
        Me.numNX = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cbxOffset = New System.Windows.Forms.CheckBox
        Me.cmbAspect = New System.Windows.Forms.ComboBox
        Me.numH = New System.Windows.Forms.NumericUpDown
        Me.numW = New System.Windows.Forms.NumericUpDown
        Me.cbxSize = New System.Windows.Forms.CheckBox
        Me.numUnitX = New System.Windows.Forms.NumericUpDown
        Me.cbxUnits = New System.Windows.Forms.CheckBox
        Me.numUnitY = New System.Windows.Forms.NumericUpDown
        Me.numCount = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.numNY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numH, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numUnitX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numUnitY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'numNY
        '
        Me.numNY.BackColor = System.Drawing.SystemColors.Window
        Me.numNY.Location = New System.Drawing.Point(163, 32)
        Me.numNY.Maximum = New Decimal(New Integer() {11, 0, 0, 0})
        Me.numNY.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numNY.Name = "numNY"
        Me.numNY.Size = New System.Drawing.Size(50, 20)
        Me.numNY.TabIndex = 47
        Me.numNY.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'numNX
        '
        Me.numNX.BackColor = System.Drawing.SystemColors.Window
        Me.numNX.Location = New System.Drawing.Point(163, 6)
        Me.numNX.Maximum = New Decimal(New Integer() {11, 0, 0, 0})
        Me.numNX.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.numNX.Name = "numNX"
        Me.numNX.Size = New System.Drawing.Size(50, 20)
        Me.numNX.TabIndex = 46
        Me.numNX.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(18, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 13)
        Me.Label2.TabIndex = 50
        Me.Label2.Text = "Control Points Horizontal :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(18, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 13)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Control Points Vertical :"
        '
        'btnOk
        '
        Me.btnOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOk.Location = New System.Drawing.Point(31, 168)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(81, 23)
        Me.btnOk.TabIndex = 52
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(118, 168)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(81, 23)
        Me.btnCancel.TabIndex = 53
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'cbxOffset
        '
        Me.cbxOffset.AutoSize = True
        Me.cbxOffset.BackColor = System.Drawing.SystemColors.Control
        Me.cbxOffset.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxOffset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxOffset.Location = New System.Drawing.Point(21, 59)
        Me.cbxOffset.Name = "cbxOffset"
        Me.cbxOffset.Size = New System.Drawing.Size(103, 18)
        Me.cbxOffset.TabIndex = 54
        Me.cbxOffset.Text = "1:1 Full Screen"
        Me.cbxOffset.UseVisualStyleBackColor = False
        '
        'cmbAspect
        '
        Me.cmbAspect.FormattingEnabled = True
        Me.cmbAspect.Items.AddRange(New Object() {"None", "4:3", "5:4", "16:9", "16:10"})
        Me.cmbAspect.Location = New System.Drawing.Point(163, 58)
        Me.cmbAspect.Name = "cmbAspect"
        Me.cmbAspect.Size = New System.Drawing.Size(51, 21)
        Me.cmbAspect.TabIndex = 55
        Me.cmbAspect.Text = "None"
        '
        'numH
        '
        Me.numH.BackColor = System.Drawing.SystemColors.Window
        Me.numH.Location = New System.Drawing.Point(163, 85)
        Me.numH.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numH.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numH.Name = "numH"
        Me.numH.Size = New System.Drawing.Size(50, 20)
        Me.numH.TabIndex = 57
        Me.numH.Value = New Decimal(New Integer() {768, 0, 0, 0})
        '
        'numW
        '
        Me.numW.BackColor = System.Drawing.SystemColors.Window
        Me.numW.Location = New System.Drawing.Point(95, 85)
        Me.numW.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numW.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numW.Name = "numW"
        Me.numW.Size = New System.Drawing.Size(50, 20)
        Me.numW.TabIndex = 56
        Me.numW.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'cbxSize
        '
        Me.cbxSize.AutoSize = True
        Me.cbxSize.BackColor = System.Drawing.SystemColors.Control
        Me.cbxSize.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxSize.Location = New System.Drawing.Point(21, 85)
        Me.cbxSize.Name = "cbxSize"
        Me.cbxSize.Size = New System.Drawing.Size(77, 18)
        Me.cbxSize.TabIndex = 58
        Me.cbxSize.Text = "Pixel Size"
        Me.cbxSize.UseVisualStyleBackColor = False
        '
        'numUnitX
        '
        Me.numUnitX.BackColor = System.Drawing.SystemColors.Window
        Me.numUnitX.DecimalPlaces = 3
        Me.numUnitX.Location = New System.Drawing.Point(85, 111)
        Me.numUnitX.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numUnitX.Minimum = New Decimal(New Integer() {8192, 0, 0, -2147483648})
        Me.numUnitX.Name = "numUnitX"
        Me.numUnitX.Size = New System.Drawing.Size(60, 20)
        Me.numUnitX.TabIndex = 59
        Me.numUnitX.Value = New Decimal(New Integer() {16, 0, 0, 0})
        '
        'cbxUnits
        '
        Me.cbxUnits.AutoSize = True
        Me.cbxUnits.BackColor = System.Drawing.SystemColors.Control
        Me.cbxUnits.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxUnits.Location = New System.Drawing.Point(21, 111)
        Me.cbxUnits.Name = "cbxUnits"
        Me.cbxUnits.Size = New System.Drawing.Size(74, 18)
        Me.cbxUnits.TabIndex = 61
        Me.cbxUnits.Text = "Unit Size"
        Me.cbxUnits.UseVisualStyleBackColor = False
        '
        'numUnitY
        '
        Me.numUnitY.BackColor = System.Drawing.SystemColors.Window
        Me.numUnitY.DecimalPlaces = 3
        Me.numUnitY.Location = New System.Drawing.Point(153, 111)
        Me.numUnitY.Maximum = New Decimal(New Integer() {8192, 0, 0, 0})
        Me.numUnitY.Minimum = New Decimal(New Integer() {8192, 0, 0, -2147483648})
        Me.numUnitY.Name = "numUnitY"
        Me.numUnitY.Size = New System.Drawing.Size(60, 20)
        Me.numUnitY.TabIndex = 60
        Me.numUnitY.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'numCount
        '
        Me.numCount.BackColor = System.Drawing.SystemColors.Window
        Me.numCount.Location = New System.Drawing.Point(85, 135)
        Me.numCount.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.numCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCount.Name = "numCount"
        Me.numCount.Size = New System.Drawing.Size(60, 20)
        Me.numCount.TabIndex = 62
        Me.numCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(35, 137)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 13)
        Me.Label3.TabIndex = 63
        Me.Label3.Text = "Count"
        '
        'NewGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(231, 205)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.numCount)
        Me.Controls.Add(Me.numUnitX)
        Me.Controls.Add(Me.cbxUnits)
        Me.Controls.Add(Me.numUnitY)
        Me.Controls.Add(Me.numW)
        Me.Controls.Add(Me.cbxSize)
        Me.Controls.Add(Me.numH)
        Me.Controls.Add(Me.cmbAspect)
        Me.Controls.Add(Me.cbxOffset)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numNY)
        Me.Controls.Add(Me.numNX)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "NewGrid"
        Me.Text = "New Mesh"
        Me.TopMost = True
        CType(Me.numNY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numH, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numUnitX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numUnitY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents numNY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numNX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cbxOffset As System.Windows.Forms.CheckBox
    Friend WithEvents cmbAspect As System.Windows.Forms.ComboBox
    Friend WithEvents numH As System.Windows.Forms.NumericUpDown
    Friend WithEvents numW As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxSize As System.Windows.Forms.CheckBox
    Friend WithEvents numUnitX As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbxUnits As System.Windows.Forms.CheckBox
    Friend WithEvents numUnitY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
