<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Import3dsRescale
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.numNX = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblX = New System.Windows.Forms.Label()
        Me.lblY = New System.Windows.Forms.Label()
        Me.lblZ = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.lblX.AutoSize = True
        Me.lblX.Location = New System.Drawing.Point(12, 9)
        Me.lblX.Size = New System.Drawing.Size(56, 13)
        Me.lblY.AutoSize = True
        Me.lblY.Location = New System.Drawing.Point(72, 9)
        Me.lblY.Size = New System.Drawing.Size(56, 13)
        Me.lblZ.AutoSize = True
        Me.lblZ.Location = New System.Drawing.Point(132, 9)
        Me.lblZ.Size = New System.Drawing.Size(56, 13)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(48, 35)
        Me.Label2.Text = "Resize %"
        Me.numNX.DecimalPlaces = 2
        Me.numNX.Location = New System.Drawing.Point(102, 33)
        Me.numNX.Maximum = New Decimal(New Integer() {1000000, 0, 0, 0})
        Me.numNX.Minimum = New Decimal(New Integer() {1, 0, 0, 458752})
        Me.numNX.Size = New System.Drawing.Size(61, 20)
        Me.numNX.Value = New Decimal(New Integer() {100, 0, 0, 0})
        Me.btnOk.Location = New System.Drawing.Point(17, 66)
        Me.btnOk.Size = New System.Drawing.Size(81, 23)
        Me.btnOk.Text = "OK"
        Me.Button1.Location = New System.Drawing.Point(104, 66)
        Me.Button1.Size = New System.Drawing.Size(81, 23)
        Me.Button1.Text = "Cancel"
        Me.ClientSize = New System.Drawing.Size(202, 100)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblX, Me.lblY, Me.lblZ, Me.Label2, Me.numNX, Me.btnOk, Me.Button1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Import3dsRescale"
        Me.Text = "3ds Re-Size Option"
        Me.TopMost = True
        CType(Me.numNX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents numNX As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblX As System.Windows.Forms.Label
    Friend WithEvents lblY As System.Windows.Forms.Label
    Friend WithEvents lblZ As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
