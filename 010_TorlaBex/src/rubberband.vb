Imports System.Math
''' <summary>
''' Draws a drag-selection rectangle straight onto the screen with reversible drawing. Drawing the
''' same rectangle a second time erases it, so every draw must be paired with a matching one. Style
''' and BackColor must not change while a rectangle is shown, or the erasing draw will not match.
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

    Private mBasePoint As Point    ' The anchor starting point
    Private mExtentPoint As Point  ' The dragging point
    Private mCurrentState As RubberBandState ' The current state of the rubber band
    Private mBaseControl As Control     ' The control we're working on (Me from form)
    Public Style As RubberBandStyle ' The current style of the rubber band
    Public BackColor As Color       ' Background color for RectSolidBox style
    Public Started As Boolean = False
    Sub New(ByVal useControl As Control, Optional ByVal usestyle As RubberBandStyle = RubberBandStyle.DashedLine)
        mBaseControl = useControl
        Style = usestyle
        BackColor = Color.Black
    End Sub
    Sub New(ByVal useControl As Control, ByVal useStyle As RubberBandStyle, ByVal useColor As Color)
        mBaseControl = useControl
        Style = useStyle
        BackColor = useColor
    End Sub
    Public ReadOnly Property Rectangle() As Rectangle
        ' Returns a Rectangle if needed for some purpose
        Get
            Dim r As Rectangle
            ' Swaps corners so the result always has its top-left at X, Y and a non-negative size.
            ' For example, base (50,20) and extent (10,40) give X=10, Y=20, Width=40, Height=20.
            r.X = IIf(mBasePoint.X < mExtentPoint.X, mBasePoint.X, mExtentPoint.X)
            r.Y = IIf(mBasePoint.Y < mExtentPoint.Y, mBasePoint.Y, mExtentPoint.Y)
            r.Width = Abs(mExtentPoint.X - mBasePoint.X)
            r.Height = Abs(mExtentPoint.Y - mBasePoint.Y)
            Return r
        End Get
    End Property
    Public Sub Start(ByVal x As Integer, ByVal y As Integer)
        ' Start rubber banding at (x, y)
        ' Called from MouseDown() event
        Started = True
        mBasePoint.X = x
        mBasePoint.Y = y
        mExtentPoint.X = x
        mExtentPoint.Y = y
        ' Nothing is drawn yet. FirstTime tells the first Stretch not to erase anything.
        mCurrentState = RubberBandState.FirstTime
    End Sub
    Public Sub Stretch(ByVal x As Integer, ByVal y As Integer)
        ' Stretch the rectangle to (x, y)
        ' Called from MouseMove() event

        ' First, reduce (x, y) to fit the area
        Dim pt As New Point(x, y)
        ' Clamps the point into the client area before it is stored, so the rectangle never
        ' extends past the control.
        Normalize(pt)

        ' Erase if already drawn
        Select Case mCurrentState
            Case RubberBandState.FirstTime
                ' This is the first time we've drawn the rubber band here
                mExtentPoint = pt
                DrawTheRectangle()
                mCurrentState = RubberBandState.Active
            Case RubberBandState.Active
                ' Erase the rubber band square at the previous location
                DrawTheRectangle()
                mExtentPoint = pt
                DrawTheRectangle()
            Case RubberBandState.Inactive
                ' Do nothing -- ignore this call!
        End Select
    End Sub
    Public Sub Finish()
        ' Erase the rectangle and deactivate the rubber band object
        ' Called from MouseUp() event
        ' Your app can now assume the rubber rectangle disappears
        DrawTheRectangle()
        mCurrentState = RubberBandState.Inactive
        Started = False
    End Sub

    Private Sub Normalize(ByRef whichpoint As Point)
        ' Make a point stay within the rectangle

        If whichpoint.X < 0 Then whichpoint.X = 0
        ' Valid range is 0 to ClientSize-1. With a width of 640, x=700 becomes 639 and x=-5
        ' becomes 0.
        If whichpoint.X >= mBaseControl.ClientSize.Width Then whichpoint.X = mBaseControl.ClientSize.Width - 1
        If whichpoint.Y < 0 Then whichpoint.Y = 0
        If whichpoint.Y >= mBaseControl.ClientSize.Height Then whichpoint.Y = mBaseControl.ClientSize.Height - 1
    End Sub

    Private Sub DrawTheRectangle()
        ' It's always the same rectangle ... draw it 
        Dim theRectangle As Rectangle
        ' The ControlPaint reversible methods work in screen coordinates, so both corners are
        ' converted from client coordinates.
        Dim topleft As Point = mBaseControl.PointToScreen(mBasePoint)
        Dim bottomright As Point = mBaseControl.PointToScreen(mExtentPoint)

        theRectangle.X = topleft.X
        theRectangle.Y = topleft.Y
        ' Width and Height are negative when dragging up or left. Unlike the Rectangle property,
        ' the corners are not swapped here.
        theRectangle.Width = bottomright.X - topleft.X
        theRectangle.Height = bottomright.Y - topleft.Y

        ' Use different drawing code depending on the current style
        Select Case Style
            Case RubberBandStyle.DashedLine
                ControlPaint.DrawReversibleFrame(theRectangle, Color.White, FrameStyle.Dashed)
            Case RubberBandStyle.ThickLine
                ControlPaint.DrawReversibleFrame(theRectangle, Color.Black, FrameStyle.Thick)
            Case RubberBandStyle.SolidBox
                ControlPaint.FillReversibleRectangle(theRectangle, BackColor)
        End Select
    End Sub

End Class
