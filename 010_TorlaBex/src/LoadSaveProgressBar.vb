Public Class LoadSaveProgressBar

    ''' <summary>
    ''' Every close, by the user or by code, is cancelled, so hide the form instead.
    ''' </summary>
    Private Sub LoadSaveProgressBar_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' overrides automatic closing of form
        e.Cancel = True
    End Sub

End Class
