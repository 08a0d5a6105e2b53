Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Input.StylusPlugIns
Imports System.Windows.Media

''' <summary>
''' Live ink of the mask canvas (CustomCanvas): while a mask is painted or erased, the mask brush
''' image is stamped, centred, at each stylus point that differs from the last one, as CustomStroke
''' stamps the collected stroke. updatepts hands the collected stroke's points back, so the next
''' live stroke goes on from its last point.
''' </summary>
Public Class CustomDynamicRenderer
    Inherits DynamicRenderer

    Private prevPoint As Windows.Point

    Protected Overrides Sub OnDraw(ByVal drawingContext As DrawingContext, ByVal stylusPoints As StylusPointCollection, ByVal geometry As Geometry, ByVal fillBrush As Brush)
        If Not (TorlaBex.emode = TorlaBex.editmode.mask Or TorlaBex.emode = TorlaBex.editmode.maskdelete) Then Exit Sub
        Dim s As Windows.Size = MaskCanvas.GetMaskSize
        For i As Integer = 0 To stylusPoints.Count - 1
            Dim pt As Windows.Point = stylusPoints(i)
            If Windows.Point.Subtract(prevPoint, pt).Length > 0.0 Then
                drawingContext.DrawImage(MaskCanvas.GetMaskImage, New Rect(pt.X - s.Width / 2, pt.Y - s.Height / 2, s.Width, s.Height))
                prevPoint = pt
            End If
        Next
    End Sub

    Public Sub updatepts(ByVal drawingContext As DrawingContext, ByVal stylusPoints As StylusPointCollection)
        If stylusPoints.Count > 0 Then prevPoint = stylusPoints(stylusPoints.Count - 1)
    End Sub
End Class
