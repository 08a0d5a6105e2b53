''' <summary>
''' Asks how many program instances the Multi-Batch runs (numCount); OK starts them.
''' </summary>
Public Class BatchConfigDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents numCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' Builds the dialog in code: four controls at fixed pixel positions inside a 184x80 client
    ''' area.
    ''' </summary>
    Public Sub New()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numCount = New System.Windows.Forms.NumericUpDown()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Text = "Instances:"
        Me.numCount.Location = New System.Drawing.Point(84, 12)
        Me.numCount.Size = New System.Drawing.Size(50, 20)
        ' The spinner keeps its value between 1 and 64 and opens at 2, so a count read from it is
        ' never zero.
        Me.numCount.Minimum = 1
        Me.numCount.Maximum = 64
        Me.numCount.Value = 2
        Me.btnOK.Location = New System.Drawing.Point(12, 44)
        Me.btnOK.Text = "OK"
        ' With DialogResult set, a click closes a modal dialog and returns OK without any Click
        ' handler; btnCancel returns Cancel the same way.
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnCancel.Location = New System.Drawing.Point(96, 44)
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ' Enter triggers OK and Escape triggers Cancel.
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(184, 80)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Multi-Batch"
        ' Controls are added only once each is fully configured.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.numCount, Me.btnOK, Me.btnCancel})
    End Sub
End Class
