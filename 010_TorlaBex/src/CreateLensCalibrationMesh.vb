''' <summary>
''' Sends the numk1, numk2, numk3, nump1 and nump2 values with their signs flipped, along with
''' numfx, numfy, numcx and numcy unchanged, to toolbox.SaveLensMesh, adding two zeros and two False
''' flags. Closing only hides the form, so the same instance keeps its entered values.
''' </summary>
Public Class CreateLensCalibrationMesh

    Private Sub CreateLensCalibrationMesh_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub CameraCalibrationEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        toolbox.SaveLensMesh(numk1.Value * -1, numk2.Value * -1, numk3.Value * -1, nump1.Value * -1, nump2.Value * -1, numfx.Value, numfy.Value, numcx.Value, numcy.Value, 0.0, 0.0, False, False)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
    End Sub
End Class
