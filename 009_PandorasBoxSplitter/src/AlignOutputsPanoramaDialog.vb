''' <summary>
''' Copies the count, overlap and mode text into public fields when Start is clicked, then returns
''' OK so the caller can read them after the dialog closes.
''' </summary>
Public Class AlignOutputsPanoramaDialog

    Public Count As Integer
    Public Overlap As Integer
    Public Mode As String = ""

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Count = CType(numCount.Value, Integer)
        Mode = cmbMode.Text
        Overlap = CType(numOverlap.Value, Integer)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
