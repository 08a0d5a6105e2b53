''' <summary>
''' A modal dialog that collects a rescale factor and reports OK or Cancel through DialogResult, so
''' the caller reads Factor after the form closes. The numeric control is treated as a percentage.
''' Each time the form is shown or hidden, it moves to just below and right of General.toolbox.
''' Cancel gets the focus on load.
''' </summary>
Public Class ImportFBXRescale
   Public Factor As Double = 1.0

   Private Sub numNX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numNX.ValueChanged
      ' The control value is divided by 100 before conversion, so 250 gives 2.5; if the control
      ' never changes, Factor stays 1.0.
      Factor = CDbl(numNX.Value / 100)
   End Sub

   Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
   End Sub

   Private Sub NewGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
      Me.Location = New Point(General.toolbox.Location.X + 10, General.toolbox.Location.Y + 10)
   End Sub

   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Me.Close()
   End Sub

   Private Sub Import3dsRescale_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Button1.Focus()
   End Sub

   Private Sub btnOk_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnOk.KeyUp
      ' Only Return confirms here, and only while btnOk has the focus; other keys are ignored.
      If (e.KeyCode = Keys.Return) Then
         Me.DialogResult = Windows.Forms.DialogResult.OK
         Me.Close()
      End If
   End Sub
End Class
