''' <summary>
''' Asks for a new patch size and hands it to Main.ResizePatch, which keeps the fixtures.
''' </summary>
Public Class WindowResizePatch

    Private Sub WindowResizePatch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        numWidth.Value = Main.PatchWidth
        numHeight.Value = Main.PatchHeight
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Main.ResizePatch(CInt(numWidth.Value), CInt(numHeight.Value))
        Main.lblPatchWidth.Text = Main.PatchWidth & "x" & Main.PatchHeight
        Main.Invalidate()
        Main.Panel1.Refresh()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
