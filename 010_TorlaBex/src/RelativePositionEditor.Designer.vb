<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RelativePositionEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RelativePositionEditor))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.numX = New System.Windows.Forms.NumericUpDown()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.cbxX = New System.Windows.Forms.CheckBox()
        Me.cbxY = New System.Windows.Forms.CheckBox()
        Me.cbxZ = New System.Windows.Forms.CheckBox()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        Me.numZ = New System.Windows.Forms.NumericUpDown()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        CType(Me.numX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(14, 125)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Apply"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'numX
        '
        Me.numX.DecimalPlaces = 3
        Me.numX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numX.Location = New System.Drawing.Point(78, 30)
        Me.numX.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numX.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.numX.Name = "numX"
        Me.numX.Size = New System.Drawing.Size(77, 20)
        Me.numX.TabIndex = 3
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(95, 125)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'cbxX
        '
        Me.cbxX.AutoSize = True
        Me.cbxX.BackColor = System.Drawing.SystemColors.Control
        Me.cbxX.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxX.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxX.Location = New System.Drawing.Point(33, 32)
        Me.cbxX.Name = "cbxX"
        Me.cbxX.Size = New System.Drawing.Size(39, 18)
        Me.cbxX.TabIndex = 67
        Me.cbxX.Text = "X"
        Me.cbxX.UseVisualStyleBackColor = False
        '
        'cbxY
        '
        Me.cbxY.AutoSize = True
        Me.cbxY.BackColor = System.Drawing.SystemColors.Control
        Me.cbxY.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxY.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxY.Location = New System.Drawing.Point(33, 56)
        Me.cbxY.Name = "cbxY"
        Me.cbxY.Size = New System.Drawing.Size(39, 18)
        Me.cbxY.TabIndex = 68
        Me.cbxY.Text = "Y"
        Me.cbxY.UseVisualStyleBackColor = False
        '
        'cbxZ
        '
        Me.cbxZ.AutoSize = True
        Me.cbxZ.BackColor = System.Drawing.SystemColors.Control
        Me.cbxZ.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbxZ.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxZ.Location = New System.Drawing.Point(33, 82)
        Me.cbxZ.Name = "cbxZ"
        Me.cbxZ.Size = New System.Drawing.Size(39, 18)
        Me.cbxZ.TabIndex = 69
        Me.cbxZ.Text = "Z"
        Me.cbxZ.UseVisualStyleBackColor = False
        '
        'numY
        '
        Me.numY.DecimalPlaces = 3
        Me.numY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numY.Location = New System.Drawing.Point(78, 56)
        Me.numY.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numY.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.numY.Name = "numY"
        Me.numY.Size = New System.Drawing.Size(77, 20)
        Me.numY.TabIndex = 70
        '
        'numZ
        '
        Me.numZ.DecimalPlaces = 3
        Me.numZ.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numZ.Location = New System.Drawing.Point(78, 82)
        Me.numZ.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numZ.Minimum = New Decimal(New Integer() {1000000, 0, 0, -2147483648})
        Me.numZ.Name = "numZ"
        Me.numZ.Size = New System.Drawing.Size(77, 20)
        Me.numZ.TabIndex = 71
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButton1.Location = New System.Drawing.Point(46, 7)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(50, 18)
        Me.RadioButton1.TabIndex = 72
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Unit"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RadioButton2.Location = New System.Drawing.Point(96, 7)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(53, 18)
        Me.RadioButton2.TabIndex = 73
        Me.RadioButton2.Text = "Pixel"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RelativePositionEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(189, 158)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.numZ)
        Me.Controls.Add(Me.numY)
        Me.Controls.Add(Me.cbxZ)
        Me.Controls.Add(Me.cbxY)
        Me.Controls.Add(Me.cbxX)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.numX)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "RelativePositionEditor"
        Me.Text = "Relative Position Tool"
        Me.TopMost = True
        CType(Me.numX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numY, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numZ, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents numX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents cbxX As System.Windows.Forms.CheckBox
    Friend WithEvents cbxY As System.Windows.Forms.CheckBox
    Friend WithEvents cbxZ As System.Windows.Forms.CheckBox
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numZ As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
End Class
