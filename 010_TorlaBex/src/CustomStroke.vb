' A stroke that, while the edit mode is mask or maskdelete, stamps the mask image centred on each
' stylus point, then passes the context and points to the canvas's custom renderer.
Imports System.Windows.Ink
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Input

Public Class CustomStroke
    Inherits System.Windows.Ink.Stroke

    Private strokeBrush As New RadialGradientBrush

    Private strokePen As System.Windows.Media.Pen
    ''' <summary>
    ''' This is a field, so it keeps its value between DrawCore calls: it starts at (0,0) and
    ''' afterwards holds the last stamped point.
    ''' </summary>
    Private prevPoint As Windows.Point

    Public Sub New(ByVal stylusPoints As StylusPointCollection)
        MyBase.New(stylusPoints)
    End Sub

    Protected Overrides Sub DrawCore(ByVal drawingContext As System.Windows.Media.DrawingContext, ByVal drawingAttributes As System.Windows.Ink.DrawingAttributes)
        For i As Integer = 0 To Me.StylusPoints.Count - 1
            Dim pt As Windows.Point = Me.StylusPoints(i)

            Dim v As Vector = Windows.Point.Subtract(prevPoint, pt)
            Dim s As Windows.Size = MaskCanvas.GetMaskSize
            ' A zero-length vector means the point repeats the previous one, so no second stamp is
            ' drawn there.
            If v.Length > 0.0 Then
                '<Example shape drawing>
                If TorlaBex.emode = TorlaBex.editmode.mask Or TorlaBex.emode = TorlaBex.editmode.maskdelete Then
                    ' The rect is centred on the point: a 20x20 mask at (100,50) gives a rect
                    ' starting at (90,40).
                    drawingContext.DrawImage(MaskCanvas.GetMaskImage, New Rect(pt.X - s.Width / 2, pt.Y - s.Height / 2, s.Width, s.Height))
                End If
                '</Example shape drawing>
                prevPoint = pt
            End If
        Next

        MaskCanvas.ICMask.customRenderer.updatepts(drawingContext, Me.StylusPoints)
    End Sub
End Class
