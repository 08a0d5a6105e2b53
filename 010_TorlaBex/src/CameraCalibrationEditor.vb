''' <summary>
''' A dialog that loads TorlaBex.PositIterations and PositEPS into two numeric fields, writes them
''' back only when Button1 is clicked, and closes without saving on Button2.
''' </summary>
Public Class CameraCalibrationEditor

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Apply()
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Apply()
        TorlaBex.PositIterations = numIter.Value
        TorlaBex.PositEPS = numAcc.Value
    End Sub

    Private Sub CameraCalibrationEditor_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        numIter.Value = TorlaBex.PositIterations
        numAcc.Value = TorlaBex.PositEPS
    End Sub
End Class
