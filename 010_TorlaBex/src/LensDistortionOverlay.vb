''' <summary>
''' Shows one of two bitmaps on a black background: bmpVP3D at the origin, or bmpLens shifted by the
''' NumX/numY values. The view buttons set m_paintstate and repaint. Closing only hides the form,
''' and the close button and Escape show toolbox first. The save button passes the TorlaBex lens
''' values to toolbox.SaveLensMesh.
''' </summary>
Public Class LensDistortionOverlay


    Public bmpVP3D As Bitmap
    Public bmpLens As Bitmap
    Dim m_paintstate As Integer = 1

    Private Sub Test_Dialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Hide()
        ' Cancelling keeps the form and its bitmaps alive, so Me.Close elsewhere only hides it.
        e.Cancel = True
    End Sub

    Private Sub Test_Dialog_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub Test_Dialog_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Clearing first leaves a black form when the chosen bitmap is missing.
        e.Graphics.Clear(Color.Black)
        Select Case m_paintstate
            Case 0
                If bmpVP3D Is Nothing Then Return
                e.Graphics.DrawImageUnscaled(bmpVP3D, 0, 0)
            Case 1
                If bmpLens Is Nothing Then Return
                e.Graphics.DrawImageUnscaled(bmpLens, NumX.Value, numY.Value)
        End Select

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        toolbox.Show()

        Me.Close()
    End Sub

    Private Sub btnUndistorted_Click(sender As Object, e As EventArgs) Handles btnUndistorted.Click
        m_paintstate = 0
        Me.Refresh()
    End Sub

    Private Sub btnLensCorrection_Click(sender As Object, e As EventArgs) Handles btnLensCorrection.Click
        m_paintstate = 1
        Me.Refresh()
    End Sub

    Private Sub btnSaveLensMesh_Click(sender As Object, e As EventArgs) Handles btnSaveLensMesh.Click
        toolbox.SaveLensMesh(TorlaBex.K1, TorlaBex.K2, TorlaBex.K3, TorlaBex.P1, TorlaBex.P2, TorlaBex.fx, TorlaBex.fy, TorlaBex.cx, TorlaBex.cy, TorlaBex.LensXOffset, TorlaBex.LensYOffset, True, True)
    End Sub

    Private Sub Test_Dialog_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        m_paintstate = 1
        ' This keeps the button 12 pixels from the top-right corner: a form 800 wide with a
        ' 75-wide button gives X=713.
        btnClose.Location = New Point(Me.Width - 12 - btnClose.Width, 12)
    End Sub

    Private Sub LensDistortionOverlay_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            toolbox.Show()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Both spin boxes share this handler, so either one redraws the shifted lens image.
    ''' </summary>
    Private Sub numY_ValueChanged(sender As Object, e As EventArgs) Handles numY.ValueChanged, NumX.ValueChanged
        Me.Refresh()
    End Sub


End Class
