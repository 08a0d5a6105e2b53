<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WarperCustomSize
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.numX = New System.Windows.Forms.NumericUpDown()
        Me.numY = New System.Windows.Forms.NumericUpDown()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.Text = "X, Y"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 38)
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.Text = "Width, Height"
        For Each num As System.Windows.Forms.NumericUpDown In New System.Windows.Forms.NumericUpDown() {Me.numX, Me.numY, Me.numWidth, Me.numHeight}
            num.Minimum = -32768
            num.Maximum = 32768
            num.Size = New System.Drawing.Size(60, 20)
        Next
        Me.numWidth.Minimum = 1
        Me.numHeight.Minimum = 1
        Me.numX.Location = New System.Drawing.Point(80, 10)
        Me.numY.Location = New System.Drawing.Point(146, 10)
        Me.numWidth.Location = New System.Drawing.Point(80, 36)
        Me.numHeight.Location = New System.Drawing.Point(146, 36)
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(40, 68)
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.Text = "OK"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(121, 68)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(220, 102)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.numX, Me.numY, Me.numWidth, Me.numHeight, Me.btnOk, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "WarperCustomSize"
        Me.Text = "Custom Output"
        Me.TopMost = True
    End Sub

    Friend WithEvents numX As System.Windows.Forms.NumericUpDown
    Friend WithEvents numY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
