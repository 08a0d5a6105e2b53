''' <summary>
''' A modal dialog with no data of its own. It reports the user's choice only through DialogResult:
''' OK from btnOk or Return on it, Cancel from Button1. Each time it is shown or hidden, it moves 10
''' pixels right and down from General.toolbox.
''' </summary>
Public Class WarperCustomSplit

   Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   Private Sub NewGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
      ' VisibleChanged also fires on hide, so the position is set again as the form closes.
      Me.Location = New Point(General.toolbox.Location.X + 10, General.toolbox.Location.Y + 10)
   End Sub

   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

   Private Sub btnOk_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnOk.KeyUp
      If (e.KeyCode = Keys.Return) Then
         Me.DialogResult = Windows.Forms.DialogResult.OK
         Me.Close()
      End If
   End Sub

End Class
