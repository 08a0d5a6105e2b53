''' <summary>
''' Draws a rubber-band selection rectangle over a control while the user drags, using reversible
''' drawing in screen coordinates so that drawing the same frame twice erases it. Start records the
''' anchor and sets FirstTime. Each Stretch either draws the first frame or, afterwards, erases the
''' old frame by redrawing it before drawing the new one; Finish erases the last frame and goes
''' Inactive. Points are clamped into the control's client area: on a 640-wide control, x=-5 becomes
''' 0 and x=800 becomes 639. Rectangle reports the normalized box, so dragging from (50,40) to
''' (10,20) gives X=10, Y=20, Width=40, Height=20.
''' </summary>
Public Class rubberband
    Private mBasePoint As Point
    Private mExtentPoint As Point
    Private mCurrentState As RubberBandState

    Public Enum RubberBandState
        [Inactive] = 0
        [FirstTime] = 1
        [Active] = 2
    End Enum

    Public Enum RubberBandStyle
        [DashedLine] = 0
        [ThickLine] = 1
        [SolidBox] = 2
    End Enum

    Public Style As RubberBandStyle
    Public BackColor As Color

    Private mBaseControl As Control

    Public Sub New(ByVal useControl As Control, Optional ByVal usestyle As _
     RubberBandStyle = RubberBandStyle.DashedLine)
        mBaseControl = useControl
        Style = usestyle
        BackColor = Color.Black
    End Sub

    Public Sub New(ByVal useControl As Control, ByVal useStyle As RubberBandStyle, _
     ByVal useColor As Color)
        mBaseControl = useControl
        Style = useStyle
        BackColor = useColor
    End Sub

    Public ReadOnly Property Rectangle() As Rectangle
        Get
            Dim tempRect As Rectangle
            tempRect.X = CInt(IIf(mBasePoint.X < mExtentPoint.X, mBasePoint.X, _
             mExtentPoint.X))
            tempRect.Y = CInt(IIf(mBasePoint.Y < mExtentPoint.Y, _
             mBasePoint.Y, mExtentPoint.Y))
            tempRect.Width = Math.Abs(mExtentPoint.X - mBasePoint.X)
            tempRect.Height = Math.Abs(mExtentPoint.Y - mBasePoint.Y)
            Return tempRect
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

    Public Sub Stretch(ByVal x As Integer, ByVal y As Integer)
        Dim whereIsIt As Point
        whereIsIt.X = x
        whereIsIt.Y = y
        Normalize(whereIsIt)
        Select Case mCurrentState
            Case RubberBandState.FirstTime
                'during first time, we note new point, then draw for first time
                mExtentPoint = whereIsIt
                DrawTheRectangle()
                mCurrentState = RubberBandState.Active

            Case RubberBandState.Active
                'after first time, each time thru the rectangle is
                ' first unmade by drawing right over it,
                ' then the new rectangle is drawn.
                DrawTheRectangle()
                mExtentPoint = whereIsIt
                DrawTheRectangle()

            Case RubberBandState.Inactive
                'if not active, don't do anything
        End Select
    End Sub

    Public Sub Finish()
        DrawTheRectangle()
        mCurrentState = RubberBandState.Inactive
    End Sub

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

    Private Sub DrawTheRectangle()
        Dim basePt As Point = mBaseControl.PointToScreen(mBasePoint)
        Dim extentPt As Point = mBaseControl.PointToScreen(mExtentPoint)
        Dim rc As Rectangle
        rc.X = basePt.X
        rc.Y = basePt.Y
        rc.Width = extentPt.X - basePt.X
        rc.Height = extentPt.Y - basePt.Y
        Select Case Style
            Case RubberBandStyle.DashedLine '3 options for you, dashed..
                ControlPaint.DrawReversibleFrame(rc, Color.White, _
                 FrameStyle.Dashed)

            Case RubberBandStyle.ThickLine '..thick..
                ControlPaint.DrawReversibleFrame(rc, Color.Black, _
                 FrameStyle.Thick)

            Case RubberBandStyle.SolidBox '..or solid (default is black)
                ControlPaint.FillReversibleRectangle(rc, BackColor)
        End Select
    End Sub
End Class
