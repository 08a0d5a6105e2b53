''' <summary>
''' Draws a rubber-band selection rectangle over a control using reversible screen drawing, where
''' drawing the same rectangle a second time erases it. Callers call Start on mouse down, Stretch on
''' each move and Finish on mouse up. Start only records the anchor, and the first Stretch draws the
''' frame. Each later Stretch erases the old frame before drawing the new one, and Finish erases the
''' last one. Points are clamped to the control's client area, and Rectangle reports the selection
''' in client coordinates with a non-negative size.
''' </summary>
Public Class rubberband
    Public Enum RubberBandState
        Inactive
        FirstTime
        Active
    End Enum
    Public Enum RubberBandStyle
        DashedLine
        ThickLine
        SolidBox
    End Enum
    Dim mBasePoint As Point
    Dim mExtentPoint As Point
    Dim mCurrentState As RubberBandState
    Dim mBaseControl As Control
    Public Style As RubberBandStyle
    Public BackColor As Color
    Public Sub New(ByVal useControl As Control, Optional ByVal usestyle As RubberBandStyle = RubberBandStyle.DashedLine)
        mBaseControl = useControl
        Style = usestyle
        BackColor = System.Drawing.Color.Black
    End Sub
    Public Sub New(ByVal useControl As Control, ByVal useStyle As RubberBandStyle, ByVal useColor As Color)
        mBaseControl = useControl
        Style = useStyle
        BackColor = useColor
    End Sub
    ''' <summary>
    ''' Takes the smaller coordinate of anchor and extent as the corner and the absolute differences
    ''' as the size. For example, base (10,40) and extent (4,50) give X=4, Y=40, Width=6, Height=10.
    ''' </summary>
    Public ReadOnly Property Rectangle() As Rectangle
        Get
            Dim r As Rectangle
            r.X = CInt(IIf(mBasePoint.X < mExtentPoint.X, mBasePoint.X, mExtentPoint.X))
            r.Y = CInt(IIf(mBasePoint.Y < mExtentPoint.Y, mBasePoint.Y, mExtentPoint.Y))
            r.Width = Math.Abs(mExtentPoint.X - mBasePoint.X)
            r.Height = Math.Abs(mExtentPoint.Y - mBasePoint.Y)
            Return r
        End Get
    End Property

    Public Sub Start(ByVal x As Integer, ByVal y As Integer)
        mBasePoint.X = x
        mBasePoint.Y = y
        mExtentPoint.X = x
        mExtentPoint.Y = y
        Normalize(mBasePoint)
        mCurrentState = RubberBandState.FirstTime
    End Sub

    ''' <summary>
    ''' In the Inactive state nothing is drawn or stored, so Stretch has no effect before Start or
    ''' after Finish.
    ''' </summary>
    Public Sub Stretch(ByVal x As Integer, ByVal y As Integer)
        Dim newExtent As Point
        newExtent.X = x
        newExtent.Y = y
        Normalize(newExtent)
        Select Case mCurrentState
            Case RubberBandState.FirstTime
                mExtentPoint = newExtent
                DrawTheRectangle()
                mCurrentState = RubberBandState.Active
            Case RubberBandState.Active
                ' Erasing by redrawing only works because mExtentPoint still holds the old value
                ' here, so the order of these three steps matters.
                DrawTheRectangle()
                mExtentPoint = newExtent
                DrawTheRectangle()
            Case Else
        End Select
    End Sub

    Public Sub Finish()
        DrawTheRectangle()
        mCurrentState = RubberBandState.Inactive
    End Sub

    ''' <summary>
    ''' Clamps into 0 to size-1 on each axis. With a 200x100 client area, (250,-5) becomes (199,0).
    ''' </summary>
    Private Sub Normalize(ByRef whichpoint As Point)
        If whichpoint.X < 0 Then whichpoint.X = 0
        If whichpoint.X >= mBaseControl.ClientSize.Width Then
            whichpoint.X = mBaseControl.ClientSize.Width - 1
        End If
        If whichpoint.Y < 0 Then whichpoint.Y = 0
        If whichpoint.Y >= mBaseControl.ClientSize.Height Then
            whichpoint.Y = mBaseControl.ClientSize.Height - 1
        End If
    End Sub
    ''' <summary>
    ''' Converts both points to screen coordinates, because ControlPaint draws on the screen. Width
    ''' and height keep their sign, so a drag up or left gives a negative size.
    ''' </summary>
    Private Sub DrawTheRectangle()
        Dim basePoint As Point = mBaseControl.PointToScreen(mBasePoint)
        Dim extentPoint As Point = mBaseControl.PointToScreen(mExtentPoint)
        Dim scrRectangle As Rectangle
        scrRectangle.X = basePoint.X
        scrRectangle.Y = basePoint.Y
        scrRectangle.Width = extentPoint.X - basePoint.X
        scrRectangle.Height = extentPoint.Y - basePoint.Y

        Select Case Style
            Case RubberBandStyle.DashedLine
                ' Only SolidBox uses BackColor; the two frame styles use fixed colours.
                ControlPaint.DrawReversibleFrame(scrRectangle, Color.White, FrameStyle.Dashed)
            Case RubberBandStyle.ThickLine
                ControlPaint.DrawReversibleFrame(scrRectangle, Color.Black, FrameStyle.Thick)
            Case RubberBandStyle.SolidBox
                ControlPaint.FillReversibleRectangle(scrRectangle, BackColor)
            Case Else
        End Select
    End Sub

End Class
