' An ink canvas that draws live input through a CustomDynamicRenderer and replaces each collected
' stroke with a CustomStroke built from the same stylus points before raising StrokeCollected.
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows

Public Class CustomCanvas
    Inherits InkCanvas

    Public customRenderer As CustomDynamicRenderer

    Public Sub New()
        customRenderer = New CustomDynamicRenderer()
        ' The renderer is kept in a public field so CustomStroke can reach it through
        ' MaskCanvas.ICMask.
        DynamicRenderer = customRenderer
    End Sub

    Protected Overrides Sub OnStrokeCollected(ByVal e As System.Windows.Controls.InkCanvasStrokeCollectedEventArgs)
        ' The default stroke is removed first; otherwise both strokes would stay in Strokes and be
        ' drawn.
        Me.Strokes.Remove(e.Stroke)

        Dim customStroke As CustomStroke = New CustomStroke(e.Stroke.StylusPoints)

        Me.Strokes.Add(customStroke)

        Dim args As InkCanvasStrokeCollectedEventArgs = New InkCanvasStrokeCollectedEventArgs(customStroke)

        ' Raising the event with the replacement stroke means handlers receive the CustomStroke.
        MyBase.OnStrokeCollected(args)
    End Sub

    ''' <summary>
    ''' Adds a stroke from given points without pen input, going through the same path as collected
    ''' strokes.
    ''' </summary>
    Public Sub AddCustomStroke(ByVal pts As StylusPointCollection)
        Dim customStroke As CustomStroke = New CustomStroke(pts)

        Me.Strokes.Add(customStroke)

        Dim args As InkCanvasStrokeCollectedEventArgs = New InkCanvasStrokeCollectedEventArgs(customStroke)

        MyBase.OnStrokeCollected(args)
    End Sub

    Public Sub CustomCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown

    End Sub
End Class
