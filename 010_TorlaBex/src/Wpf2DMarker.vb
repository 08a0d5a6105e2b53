' Draws a 16 by 16 marker, a RoyalBlue circle with a white outline and a white crosshair, directly
' in OnRender.
Imports System.Windows.Media
Imports System.Windows.Controls
Public Class Wpf2DMarker : Inherits Canvas

    Sub New()
        ' Matches the hard-coded 0–16 drawing coordinates.
        Width = 16
        Height = 16
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        MyBase.OnRender(dc)

        Dim myPen As New System.Windows.Media.Pen(System.Windows.Media.Brushes.White, 1)
        Dim fill As System.Windows.Media.Brush = New SolidColorBrush(Colors.RoyalBlue)
        Dim realSize As System.Windows.Rect = New System.Windows.Rect(0, 0, 16, 16)
        Dim offset As Double
        ' Half of the 1-unit pen width, 0.5, puts the guidelines on pixel boundaries so the
        ' strokes snap sharply instead of blurring.
        offset = myPen.Thickness / 2
        Dim gls As New GuidelineSet
        gls.GuidelinesX.Add(realSize.Left + offset)
        gls.GuidelinesX.Add(realSize.Right + offset)
        gls.GuidelinesY.Add(realSize.Top + offset)
        gls.GuidelinesY.Add(realSize.Bottom + offset)
        dc.PushGuidelineSet(gls)

        dc.DrawEllipse(fill, myPen, New System.Windows.Point(8, 8), 8, 8)
        dc.DrawLine(myPen, New System.Windows.Point(0, 8), New System.Windows.Point(16, 8))
        dc.DrawLine(myPen, New System.Windows.Point(8, 0), New System.Windows.Point(8, 16))
        ' Pops the guideline set pushed above.
        dc.Pop()

    End Sub
End Class
