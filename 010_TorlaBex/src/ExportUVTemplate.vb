''' <summary>
''' Dialog that gathers two grid counts, a PNG path and three drawing options, then passes them with
''' the ExportSelected flag to TorlaBex.ExportUVTemplate and closes.
''' </summary>
Public Class ExportUVTemplate
    ''' <summary>
    ''' Defaults to True and is not changed here; it is passed through as the last export argument.
    ''' </summary>
    Public ExportSelected As Boolean = True

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' CInt rounds the spinner decimals using banker's rounding.
        TorlaBex.ExportUVTemplate(CInt(numNX.Value), CInt(numNY.Value), txtFile.Text, cbxAlpha.Checked, cbxLines.Checked, cbxDots.Checked, ExportSelected)
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()

    End Sub

    Private Sub NewGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Runs on every visibility change, hiding included, and places the form 10 pixels right of
        ' and below the toolbox.
        Me.Location = New Point(General.toolbox.Location.X + 10, General.toolbox.Location.Y + 10)

    End Sub

    Private Sub btnFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFile.Click
        ' Clearing the name keeps an earlier pick from prefilling the shared dialog. Cancelling
        ' leaves txtFile unchanged.
        TorlaBex.lfile.FileName = ""
        TorlaBex.lfile.Filter = "PNG Files(*.png)|*.png"
        If TorlaBex.lfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtFile.Text = TorlaBex.lfile.FileName

        End If
    End Sub

End Class
