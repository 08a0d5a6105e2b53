<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateLensCalibrationMesh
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.numk1 = New System.Windows.Forms.NumericUpDown()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numk2 = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numk3 = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nump2 = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.nump1 = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.numcy = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.numcx = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.numfy = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numfx = New System.Windows.Forms.NumericUpDown()
        CType(Me.numk1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numk2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numk3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nump2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nump1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numcy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numcx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numfy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numfx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(40, 140)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(108, 23)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Generate Mesh"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'numk1
        '
        Me.numk1.DecimalPlaces = 10
        Me.numk1.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numk1.Location = New System.Drawing.Point(231, 12)
        Me.numk1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numk1.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numk1.Name = "numk1"
        Me.numk1.Size = New System.Drawing.Size(108, 20)
        Me.numk1.TabIndex = 0
        Me.numk1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(264, 164)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(197, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "k1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(197, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "k2"
        '
        'numk2
        '
        Me.numk2.DecimalPlaces = 10
        Me.numk2.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numk2.Location = New System.Drawing.Point(231, 38)
        Me.numk2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numk2.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numk2.Name = "numk2"
        Me.numk2.Size = New System.Drawing.Size(108, 20)
        Me.numk2.TabIndex = 1
        Me.numk2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(197, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "k3"
        '
        'numk3
        '
        Me.numk3.DecimalPlaces = 10
        Me.numk3.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numk3.Location = New System.Drawing.Point(231, 64)
        Me.numk3.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numk3.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numk3.Name = "numk3"
        Me.numk3.Size = New System.Drawing.Size(108, 20)
        Me.numk3.TabIndex = 2
        Me.numk3.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(197, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "p2"
        '
        'nump2
        '
        Me.nump2.DecimalPlaces = 10
        Me.nump2.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.nump2.Location = New System.Drawing.Point(231, 116)
        Me.nump2.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nump2.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nump2.Name = "nump2"
        Me.nump2.Size = New System.Drawing.Size(108, 20)
        Me.nump2.TabIndex = 4
        Me.nump2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(197, 92)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(19, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "p1"
        '
        'nump1
        '
        Me.nump1.DecimalPlaces = 10
        Me.nump1.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.nump1.Location = New System.Drawing.Point(231, 90)
        Me.nump1.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.nump1.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.nump1.Name = "nump1"
        Me.nump1.Size = New System.Drawing.Size(108, 20)
        Me.nump1.TabIndex = 3
        Me.nump1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(18, 13)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "cy"
        '
        'numcy
        '
        Me.numcy.DecimalPlaces = 10
        Me.numcy.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numcy.Location = New System.Drawing.Point(40, 38)
        Me.numcy.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numcy.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numcy.Name = "numcy"
        Me.numcy.Size = New System.Drawing.Size(108, 20)
        Me.numcy.TabIndex = 8
        Me.numcy.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 14)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(18, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "cx"
        '
        'numcx
        '
        Me.numcx.DecimalPlaces = 10
        Me.numcx.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numcx.Location = New System.Drawing.Point(40, 12)
        Me.numcx.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numcx.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numcx.Name = "numcx"
        Me.numcx.Size = New System.Drawing.Size(108, 20)
        Me.numcx.TabIndex = 7
        Me.numcx.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 94)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 13)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "fy"
        '
        'numfy
        '
        Me.numfy.DecimalPlaces = 10
        Me.numfy.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numfy.Location = New System.Drawing.Point(40, 92)
        Me.numfy.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numfy.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numfy.Name = "numfy"
        Me.numfy.Size = New System.Drawing.Size(108, 20)
        Me.numfy.TabIndex = 6
        Me.numfy.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(9, 68)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(15, 13)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "fx"
        '
        'numfx
        '
        Me.numfx.DecimalPlaces = 10
        Me.numfx.Increment = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.numfx.Location = New System.Drawing.Point(40, 66)
        Me.numfx.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numfx.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numfx.Name = "numfx"
        Me.numfx.Size = New System.Drawing.Size(108, 20)
        Me.numfx.TabIndex = 5
        Me.numfx.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CreateLensCalibrationMesh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 199)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.numcy)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.numcx)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.numfy)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.numfx)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.nump2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.nump1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.numk3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numk2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.numk1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "CreateLensCalibrationMesh"
        Me.Text = "Create Lens Mesh"
        Me.TopMost = True
        CType(Me.numk1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numk2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numk3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nump2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nump1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numcy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numcx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numfy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numfx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents numk1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numk2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numk3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nump2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nump1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents numcy As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents numcx As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents numfy As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numfx As System.Windows.Forms.NumericUpDown
End Class
