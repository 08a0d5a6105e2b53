''' <summary>
''' Dialog that passes three axis checkboxes and three numeric factors to the main form's
''' RelativeScale; Button1 applies without closing, so it can repeat, and Button2 closes.
''' </summary>
Public Class RelativeScaleEditor

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Apply()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Apply()
        ' The numeric controls return Decimal values, which CDbl converts to Double for
        ' RelativeScale.
        My.Forms.TorlaBex.RelativeScale(cbxX.Checked, cbxY.Checked, cbxZ.Checked, CDbl(numX.Value), CDbl(numY.Value), CDbl(numZ.Value))
    End Sub


End Class
