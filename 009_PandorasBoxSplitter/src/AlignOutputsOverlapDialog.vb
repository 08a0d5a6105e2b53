''' <summary>
''' Copies the start position, screen size, count, overlap and mode from the dialog's controls into
''' public fields when the start button is clicked, then closes with OK. Callers should read the
''' fields only after that result; until then StartX and StartY stay 0 and Mode stays empty.
''' </summary>
Public Class AlignOutputsOverlapDialog
    Public StartX As Integer = 0
    Public StartY As Integer = 0
    Public ScreenWidth As Integer
    Public ScreenHeight As Integer
    Public Count As Integer
    Public Overlap As Double
    Public Mode As String = ""
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        StartX = numX.Value
        StartY = numY.Value
        ScreenWidth = numW.Value
        ScreenHeight = numH.Value
        Count = numCount.Value
        Overlap = numOverlap.Value
        Mode = cmbMode.Text

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
