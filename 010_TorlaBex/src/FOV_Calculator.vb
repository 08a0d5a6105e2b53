''' <summary>
''' Works out a camera's horizontal field of view in degrees from the width of the projected image
''' and the projector's distance to it (same unit): 2 * atan(width / 2 / distance). The toolbox
''' reads resultvalue after OK; for example width 4 at distance 2 gives 90.
''' </summary>
Public Class FOV_Calculator
    Public resultvalue As Decimal

    Private Sub Values_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles numWidth.ValueChanged, numDistance.ValueChanged
        resultvalue = CDec(Math.Atan(numWidth.Value / 2 / numDistance.Value) * 2 * 180 / Math.PI)
        lblResult.Text = resultvalue.ToString("0.000")
    End Sub

    Private Sub FOV_Calculator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Values_Changed(Me, EventArgs.Empty)
    End Sub
End Class
