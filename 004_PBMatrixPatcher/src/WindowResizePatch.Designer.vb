<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowResizePatch
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numWidth = New System.Windows.Forms.NumericUpDown()
        Me.numHeight = New System.Windows.Forms.NumericUpDown()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Size = New System.Drawing.Size(60, 20)
        Me.Label1.Text = "Width"
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Size = New System.Drawing.Size(60, 20)
        Me.Label2.Text = "Height"
        Me.numWidth.Location = New System.Drawing.Point(78, 12)
        Me.numWidth.Size = New System.Drawing.Size(100, 20)
        Me.numWidth.Minimum = 1
        Me.numWidth.Maximum = 16384
        Me.numHeight.Location = New System.Drawing.Point(78, 40)
        Me.numHeight.Size = New System.Drawing.Size(100, 20)
        Me.numHeight.Minimum = 1
        Me.numHeight.Maximum = 16384
        Me.btnOK.Location = New System.Drawing.Point(22, 76)
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New System.Drawing.Point(103, 76)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(192, 112)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.numWidth, Me.numHeight, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "WindowResizePatch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Resize Patch"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents numHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
