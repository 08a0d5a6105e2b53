<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FOV_Calculator
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.numDistance = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.Text = "Image width"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 38)
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.Text = "Distance"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 64)
        Me.Label3.Size = New System.Drawing.Size(90, 13)
        Me.Label3.Text = "FOV (degrees)"
        Me.lblResult.AutoSize = True
        Me.lblResult.Location = New System.Drawing.Point(106, 64)
        Me.lblResult.Size = New System.Drawing.Size(80, 13)
        Me.numDistance.DecimalPlaces = 3
        Me.numDistance.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numDistance.Maximum = 100000
        Me.numDistance.Value = 5
        Me.numDistance.Location = New System.Drawing.Point(106, 36)
        Me.numDistance.Size = New System.Drawing.Size(80, 20)
        Me.numWidth.DecimalPlaces = 3
        Me.numWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 196608})
        Me.numWidth.Maximum = 100000
        Me.numWidth.Value = 4
        Me.numWidth.Location = New System.Drawing.Point(106, 10)
        Me.numWidth.Size = New System.Drawing.Size(80, 20)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(30, 90)
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.Text = "OK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(111, 90)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(200, 124)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.Label3, Me.lblResult, Me.numWidth, Me.numDistance, Me.btnOk, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FOV_Calculator"
        Me.Text = "FOV Calculator"
        Me.TopMost = True
    End Sub

    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents numDistance As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
