' Draws a crosshair from two WPF lines laid over a Grid. The constructor styles both lines, and
' LoadVisuals adds them to a Grid. Position then stretches the horizontal line across the TorlaBex
' form's full WarpWidth at the point's Y, and the vertical line down its full WarpHeight at the
' point's X. Colour, thickness and visibility are always set on both lines together.
Imports System.Drawing.Imaging
Imports System.Windows.Media
Imports System.Math
Imports System.Windows.Shapes
Imports System.Windows.Controls
Imports Elvozo.Common
Imports System.Windows

Public Class CrossHair

    Public horiontalLine As New Line()
    Public verticalLine As New Line()

    Sub New()

        'Line style
        horiontalLine.Stroke = System.Windows.Media.Brushes.LightSteelBlue
        horiontalLine.HorizontalAlignment = Windows.HorizontalAlignment.Left
        horiontalLine.VerticalAlignment = Windows.VerticalAlignment.Top
        horiontalLine.StrokeThickness = 1
        ' Hit testing is off so the lines never take mouse events meant for the content beneath
        ' them.
        horiontalLine.IsHitTestVisible = False
        verticalLine.Stroke = System.Windows.Media.Brushes.LightSteelBlue
        verticalLine.HorizontalAlignment = Windows.HorizontalAlignment.Left
        verticalLine.VerticalAlignment = Windows.VerticalAlignment.Top
        verticalLine.StrokeThickness = 1
        verticalLine.IsHitTestVisible = False
        ' Needed for 1:1 scaling
        horiontalLine.SnapsToDevicePixels = True
        ' Aliased edges plus device-pixel snapping keep a 1-pixel line one pixel wide rather than
        ' blurred across two antialiased pixels.
        horiontalLine.SetValue(System.Windows.Media.RenderOptions.EdgeModeProperty, System.Windows.Media.EdgeMode.Aliased)
        verticalLine.SnapsToDevicePixels = True
        verticalLine.SetValue(System.Windows.Media.RenderOptions.EdgeModeProperty, System.Windows.Media.EdgeMode.Aliased)

        ' Overrides the LightSteelBlue strokes set above, so every new crosshair starts opaque
        ' white.
        SetColor(System.Drawing.Color.White)

    End Sub

    ''' <summary>
    ''' A WPF element can have only one parent panel, so adding these lines to a second Grid throws
    ''' unless they are removed from the first.
    ''' </summary>
    Sub LoadVisuals(ByRef visual As Grid)
        visual.Children.Add(horiontalLine)
        visual.Children.Add(verticalLine)
    End Sub

    Sub SetColor(col As System.Drawing.Color)
        ' The alpha of col is ignored, so the strokes are always fully opaque.
        horiontalLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, col.R, col.G, col.B))
        verticalLine.Stroke = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, col.R, col.G, col.B))
        horiontalLine.Opacity = 1
        verticalLine.Opacity = 1
    End Sub

    Sub SetThickness(thickness As Double)
        horiontalLine.StrokeThickness = thickness
        verticalLine.StrokeThickness = thickness
    End Sub


    Private m_Visibility As Windows.Visibility
    Property Visibilty() As Windows.Visibility
        Get
            Return m_Visibility
        End Get
        Set(val As Windows.Visibility)
            m_Visibility = val
            horiontalLine.Visibility = val
            verticalLine.Visibility = val
        End Set
    End Property

    ''' <summary>
    ''' Example: for position (120, 45) the horizontal line runs from (0, 45) to (WarpWidth, 45) and
    ''' the vertical line from (120, 0) to (120, WarpHeight).
    ''' </summary>
    Sub Position(position As Windows.Point)
        horiontalLine.X1 = 0
        horiontalLine.Y1 = position.Y
        horiontalLine.X2 = My.Forms.TorlaBex.WarpWidth
        horiontalLine.Y2 = position.Y
        verticalLine.X1 = position.X
        verticalLine.Y1 = 0
        verticalLine.X2 = position.X
        verticalLine.Y2 = My.Forms.TorlaBex.WarpHeight
    End Sub


End Class
