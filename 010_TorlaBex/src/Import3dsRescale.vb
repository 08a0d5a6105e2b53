''' <summary>
''' Asked by Load3ds when an imported .3ds model is larger than the scene: shows the model's size
''' (SizeX/Y/Z, set by the caller) and turns the percentage entered in numNX into the multiplier
''' the caller reads from Factor. The labels follow the percentage with the resized dimensions.
''' </summary>
Public Class Import3dsRescale
    Public SizeX As Double
    Public SizeY As Double
    Public SizeZ As Double
    Public Factor As Double = 1.0

    Private Sub numNX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numNX.ValueChanged
        Factor = CDbl(numNX.Value / 100)
        lblX.Text = (SizeX * Factor).ToString("0.000")
        lblY.Text = (SizeY * Factor).ToString("0.000")
        lblZ.Text = (SizeZ * Factor).ToString("0.000")
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Import3dsRescale_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Me.Location = New Point(General.toolbox.Location.X + 10, General.toolbox.Location.Y + 10)
    End Sub
End Class
