''' <summary>
''' Lets the user drag this form by pressing the left button anywhere on it, shows a hand cursor
''' while the pointer is over it, and hands focus back to the TorlaBex form when the pointer leaves.
''' </summary>
Public Class Help
    Private Const HT_CAPTION As Integer = &H2
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1

    Private Sub btnCose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub Help_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Capture = False
            ' Sending itself a non-client button-down on the caption makes the window start a
            ' normal title-bar drag; capture is released first so the drag can take the mouse.
            WndProc(Message.Create(Handle, WM_NCLBUTTONDOWN, CType(HT_CAPTION, IntPtr), IntPtr.Zero))
        End If
    End Sub

    Private Sub Help_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Cursor = Cursors.Hand
    End Sub

    Private Sub Help_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Cursor = Cursors.Default
        Call My.Forms.TorlaBex.Focus()
    End Sub


    Private Sub Help_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Runs on both showing and hiding, so each change takes focus and raises the form.
        Me.Focus()
        Me.BringToFront()
    End Sub
End Class
