<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WindowQuickPatch
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.numAddress = New System.Windows.Forms.NumericUpDown()
        Me.numSubnet = New System.Windows.Forms.NumericUpDown()
        Me.numUniverse = New System.Windows.Forms.NumericUpDown()
        Me.txtFixtureIP = New System.Windows.Forms.TextBox()
        Me.txtAdapter = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Size = New System.Drawing.Size(90, 20)
        Me.Label1.Text = "DMX Address"
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Size = New System.Drawing.Size(90, 20)
        Me.Label2.Text = "Subnet"
        Me.Label3.Location = New System.Drawing.Point(12, 70)
        Me.Label3.Size = New System.Drawing.Size(90, 20)
        Me.Label3.Text = "Universe"
        Me.Label4.Location = New System.Drawing.Point(12, 98)
        Me.Label4.Size = New System.Drawing.Size(90, 20)
        Me.Label4.Text = "IP"
        Me.Label5.Location = New System.Drawing.Point(12, 126)
        Me.Label5.Size = New System.Drawing.Size(90, 20)
        Me.Label5.Text = "Adapter"
        Me.numAddress.Location = New System.Drawing.Point(108, 12)
        Me.numAddress.Size = New System.Drawing.Size(150, 20)
        Me.numAddress.Minimum = 1
        Me.numAddress.Maximum = 512
        Me.numSubnet.Location = New System.Drawing.Point(108, 40)
        Me.numSubnet.Size = New System.Drawing.Size(150, 20)
        Me.numSubnet.Maximum = 15
        Me.numUniverse.Location = New System.Drawing.Point(108, 68)
        Me.numUniverse.Size = New System.Drawing.Size(150, 20)
        Me.numUniverse.Maximum = 15
        Me.txtFixtureIP.Location = New System.Drawing.Point(108, 96)
        Me.txtFixtureIP.Size = New System.Drawing.Size(150, 20)
        Me.txtAdapter.Location = New System.Drawing.Point(108, 124)
        Me.txtAdapter.Size = New System.Drawing.Size(150, 21)
        Me.btnOK.Location = New System.Drawing.Point(102, 160)
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        Me.btnCancel.Location = New System.Drawing.Point(183, 160)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(272, 196)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.numAddress, Me.numSubnet, Me.numUniverse, Me.txtFixtureIP, Me.txtAdapter, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "WindowQuickPatch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Quick Patch"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents numAddress As System.Windows.Forms.NumericUpDown
    Friend WithEvents numSubnet As System.Windows.Forms.NumericUpDown
    Friend WithEvents numUniverse As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtFixtureIP As System.Windows.Forms.TextBox
    Friend WithEvents txtAdapter As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
