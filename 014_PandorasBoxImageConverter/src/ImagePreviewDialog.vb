''' <summary>
''' Shows one bitmap 1:1 as the background of Panel1, which Main sizes to the bitmap; the form scrolls
''' when the bitmap is larger. Closing only hides it, so Main can show the same dialog again.
''' </summary>
Public Class ImagePreviewDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel1 As System.Windows.Forms.Panel

    Public Sub New()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(640, 480)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.Add(Me.Panel1)
    End Sub

    Private Sub ImagePreviewDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
