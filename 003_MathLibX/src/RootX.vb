''' <summary>
''' Finds a root of a one-variable function by bisection and an extremum by repeated parabolic
''' interpolation. Both take the function as a delegate and return the final x and y through ByRef
''' arguments. They return EX_OK when the interval or spacing falls below tolerance and EX_TOLERANCE
''' at their iteration limit; rootfind returns -1 when its start points do not bracket a sign
''' change. The xx and yy properties mirror values into the public xxx and yyy fields.
''' </summary>
Public Class RootX

    Declare Function c_rootfind Lib "mathdll.dll" (ByVal functionptr As Long, ByVal x1 As Double, ByVal x2 As Double, ByVal xacc As Double, ByRef xxx As Double, ByRef yyy As Double) As Long
    Declare Function c_minmaxfind Lib "mathdll.dll" (ByVal functionptr As Long, ByVal x1 As Double, ByVal x2 As Double, ByVal xacc As Double, ByRef xxx As Double, ByRef yyy As Double) As Long

    ''' <summary>
    ''' Return codes: converged within tolerance, or stopped at the iteration limit with the last
    ''' estimate.
    ''' </summary>
    Private Const EX_OK As Long = 0
    Private Const EX_TOLERANCE As Long = 1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public M_RegKey As Long
    Public m_xx As Double
    Public xxx As Double
    Public yyy As Double
    Public m_yy As Double

    Private Sub RootX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Property RegKey() As Long
        Get
            Return (M_RegKey)
        End Get
        Set(ByVal Value As Long)
            M_RegKey = Value
            SaveSetting("NCS3", "Ran2", "Number", M_RegKey)
        End Set
    End Property

    Public Property xx() As Double
        Get
            ' Reads are taken from xxx, so xx reports a direct write to that public field.
            m_xx = xxx
            Return (m_xx)
        End Get
        Set(ByVal Value As Double)
            xxx = Value
            m_xx = Value
        End Set


    End Property

    Public Property yy() As Double
        Get
            m_yy = yyy
            Return (m_yy)
        End Get
        Set(ByVal Value As Double)
            yyy = Value
            m_yy = Value

        End Set


    End Property
    Public Delegate Function roottestdel(ByVal x1 As Double) As Double
    ''' <summary>
    ''' Needs f(initX1) and f(initX2) of opposite sign; a zero at either end also counts as no
    ''' bracket. An xacc of zero or less falls back to 1e-5.
    ''' </summary>
    Public Function rootfind(ByVal initX1 As Double, ByVal initX2 As Double, ByVal xacc As Double, ByRef Xfinal As Double, ByRef Yfinal As Double, ByVal userfunc As roottestdel) As Long
        Dim dfmid As Double, fmid As Double, rtn As Double, dx As Double, x1 As Double, x2 As Double, iter As Double, accur As Double
        Dim fx1 As Double, fx2 As Double
        Dim n As Long
        x1 = initX1
        x2 = initX2
        accur = xacc
        If xacc <= 0.0# Then accur = 0.00001
        fx1 = userfunc(x1)
        fx2 = userfunc(x2)
        If ((fx1) * (fx2) >= 0.0#) Then
            Return (-1)

        End If
        n = 0
        Do
            fx1 = userfunc(x1)
            fx2 = userfunc(x2)
            rtn = (x1 + x2) / 2.0#
            fmid = userfunc(rtn)
            ' Keeps the half whose ends still differ in sign. For f(x) = x^2 - 2 on [0, 2], the
            ' midpoint 1 gives -1, the same sign as f(0), so x1 becomes 1; the next midpoint 1.5
            ' gives 0.25, so x2 becomes 1.5.
            If (fx1 * fmid >= 0.0) Then
                x1 = rtn
            Else
                x2 = rtn

            End If
            If (Math.Abs(x1 - x2) < accur) Then
                Xfinal = rtn
                Yfinal = fmid
                Return (EX_OK)

            End If
            ' At most 101 halvings run; shrinking a width of 2 below 1e-5 takes 18 of them.
            n = n + 1
        Loop While (n <= 100)

        Xfinal = rtn
        Yfinal = fmid
        Return (EX_TOLERANCE)
    End Function
    Public Delegate Function mintestdel(ByVal x1 As Double) As Double
    ''' <summary>
    ''' Starts from the two ends and their midpoint, then on each pass replaces the highest-valued
    ''' point by the vertex of the parabola through all three. It stops once the new point lies
    ''' within xacc (1e-5 if xacc is not positive) of the middle-valued point, or after 101 passes.
    ''' </summary>
    Public Function minmaxfind(ByVal initX1 As Double, ByVal initX2 As Double, ByVal xacc As Double, ByRef Xfinal As Double, ByRef Yfinal As Double, ByVal userfunc As mintestdel) As Long
        Dim n As Long, ihigh As Long, ilow As Long, imid As Long, j As Long
        Dim x(3) As Double, xl As Double, xr As Double, xacc1 As Double
        Dim Ans(3) As Double, avg As Double, Current As Double, Status As Long
        ReDim x(3), Ans(3)

        xl = initX1
        xr = initX2
        xacc1 = xacc
        x(0) = xl
        x(2) = xr
        Ans(0) = userfunc(x(0))
        Ans(2) = userfunc(x(2))
        x(1) = (x(0) + x(2)) / 2.0#
        Ans(1) = userfunc(x(1))

        xacc1 = xacc
        If xacc1 <= 0.0# Then xacc1 = 0.00001
        n = 0
        Do

            'Find Low Point, HighPoint, and Mid point
            Dim Low As Double, High As Double
            Low = 1.0E+31
            High = -1.0E+31
            ' Low uses a strict test and High uses >=, so even with three equal values ilow is 0
            ' and ihigh is 2, leaving index 1 as the middle point.
            For j = 0 To 2
                If ((Ans(j)) < Low) Then
                    Low = Ans(j)
                    ilow = j
                End If
                If ((Ans(j)) >= High) Then
                    High = Ans(j)
                    ihigh = j
                End If
            Next j
            If (ihigh = 0 Or ilow = 0) And (ihigh = 2 Or ilow = 2) Then
                imid = 1
            End If
            If (ihigh = 0 Or ilow = 0) And (ihigh = 1 Or ilow = 1) Then
                imid = 2
            End If
            If (ihigh = 1 Or ilow = 1) And (ihigh = 2 Or ilow = 2) Then
                imid = 0
            End If
            ' maxcalc gets the middle-valued point first and the lowest second, so the vertex is
            ' measured from the lowest point.
            x(ihigh) = maxcalc(x(imid), x(ilow), x(ihigh), Ans(imid), Ans(ilow), Ans(ihigh))
            Ans(ihigh) = userfunc(x(ihigh))

            If (Math.Abs(x(imid) - x(ihigh))) < xacc1 Then
                Xfinal = x(ihigh)
                Yfinal = Ans(ihigh)
                Return (EX_OK)

            End If
            n = n + 1
        Loop While n <= 100
        Xfinal = x(ihigh)
        Yfinal = Ans(ihigh)
        Return (EX_TOLERANCE)
    End Function


    ''' <summary>
    ''' Returns the x of the vertex of the parabola through (t1, a1), (t2, a2) and (t3, a3), written
    ''' as an offset from t2. For y = x^2 through (-1, 1), (1, 1) and (2, 4): d1 = -2, d2 = 1, t4 =
    ''' -12 and t5 = 12, giving 1 - 1 = 0. Collinear points make t5 zero, and t2 is returned.
    ''' </summary>
    Public Function maxcalc( _
    ByVal t1 As Double, _
    ByVal t2 As Double, _
    ByVal t3 As Double, _
    ByVal a1 As Double, _
    ByVal a2 As Double, _
    ByVal a3 As Double _
    ) As Double
        Dim d1 As Double, d2 As Double, d3 As Double


        d1 = (t1 - t2)
        d2 = (t3 - t2)
        Dim t4 As Double, t5 As Double
        t4 = d2 * d2 * a1 + a2 * d1 * d1 - a2 * d2 * d2 - d1 * d1 * a3
        t5 = 2 * (d2 * a1 - a2 * d2 + a2 * d1 - d1 * a3)
        If (t5 <> 0) Then
            maxcalc = t2 + t4 / t5
        Else
            maxcalc = t2
        End If
    End Function

End Class
