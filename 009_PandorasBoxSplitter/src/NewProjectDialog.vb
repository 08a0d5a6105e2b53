''' <summary>
''' Copies the width and height chosen in numW and numH into public fields, then closes the dialog
''' with an OK result.
''' </summary>
Public Class NewProjectDialog


    Public ScreenWidth As Integer
    Public ScreenHeight As Integer

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ScreenWidth = Me.numW.Value
        ScreenHeight = Me.numH.Value

        Me.DialogResult = Windows.Forms.DialogResult.OK
        
    End Sub

End Class
