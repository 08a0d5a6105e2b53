''' <summary>
''' Splits Main.ScreenSize into a CountX by CountY grid when Start is clicked, rounding each cell
''' size with CInt (1920 wide over 3 columns gives 640), then returns OK so the caller reads these
''' public fields.
''' </summary>
Public Class AlignOutputDialog

    Public CountX As Integer
    Public CountY As Integer
    Public ScreenWidth As Integer
    Public ScreenHeight As Integer

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        CountX = CType(numCountX.Value, Integer)
        CountY = CType(numCountY.Value, Integer)
        ScreenWidth = CInt(Main.ScreenSize.Width / CountX)
        ScreenHeight = CInt(Main.ScreenSize.Height / CountY)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
