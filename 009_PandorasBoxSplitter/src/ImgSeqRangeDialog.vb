''' <summary>
''' Asks for the first and last frame (indices into the sequence folder) of an image sequence export.
''' Main sets both maxima and values before showing it and reads numStart and numEnd after OK.
''' </summary>
Public Class ImgSeqRangeDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents numStart As New NumericUpDown With {.Location = New Point(64, 15), .Size = New Size(70, 20)}
    Friend WithEvents numEnd As New NumericUpDown With {.Location = New Point(64, 41), .Size = New Size(70, 20)}
    Friend WithEvents btnStart As New Button With {.Location = New Point(32, 73), .Size = New Size(102, 23), .Text = "Start Export"}

    Public Sub New()
        Controls.AddRange(New Control() {
            New Label With {.Text = "Start:", .Location = New Point(13, 17), .AutoSize = True}, numStart,
            New Label With {.Text = "End:", .Location = New Point(13, 43), .AutoSize = True}, numEnd, btnStart})
        ClientSize = New Size(160, 108)
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        Text = "Frame Range"
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
