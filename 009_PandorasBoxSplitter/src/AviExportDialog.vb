''' <summary>
''' Turns the chosen frame-rate text into a per-frame value that shrinks as the rate grows, so "24"
''' gives 416666 and "50" gives 200000. Any other text falls back to the "25" value of 400000. It
''' then copies the format text and closes with OK.
''' </summary>
Public Class AviExportDialog
    Public Framerate As Integer
    Public Format As String
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Select Case cmbFrameRate.Text
            Case "24"
                Framerate = 416666
            Case "25"
                Framerate = 400000
            Case "30"
                Framerate = 333333
            Case "50"
                Framerate = 200000
            Case "60"
                Framerate = 166666
            Case Else
                Framerate = 400000
        End Select
        Format = cmbFormat.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
