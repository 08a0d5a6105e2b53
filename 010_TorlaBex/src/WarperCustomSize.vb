''' <summary>
''' Custom output of the toolbox: the output window's position (numX, numY) and size (numWidth,
''' numHeight) in pixels, read by the caller after OK.
''' </summary>
Public Class WarperCustomSize
    Private Sub WarperCustomSize_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        numX.Value = TorlaBex.Location.X
        numY.Value = TorlaBex.Location.Y
        numWidth.Value = TorlaBex.Width
        numHeight.Value = TorlaBex.Height
    End Sub
End Class
