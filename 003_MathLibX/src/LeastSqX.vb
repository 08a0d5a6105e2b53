''' <summary>
''' Fits model coefficients to data points by repeated linearised least squares, with polynomial
''' fitting as the simple entry point. polyfit sets unit weights and zero starting coefficients,
''' then passes the polynomial evaluator to FitData. FitData estimates each partial derivative by
''' central differences and builds the normal equations with Multiply_Matrix. It inverts them
''' through Invert_Matrix, matrix_invert and gj, and adds the solved step to the coefficients until
''' the step becomes tiny, starts growing, or 300 passes have run. registercheck runs on Load and
''' again on every FitData call, and the RegKey property stores its key through SaveSetting.
''' </summary>
Public Class LeastSqX

    ''' <summary>
    ''' The model shape FitData expects: it returns the model value at x1, using the first numco
    ''' entries of co.
    ''' </summary>
    Public Delegate Function userfundel(ByVal x1 As Double, ByVal co() As Double, ByVal numco As Long) As Double

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Backing value for RegKey; it is public, so writing it directly skips the SaveSetting done in
    ''' the setter.
    ''' </summary>
    Public M_RegKey As Long
    ''' <summary>
    ''' Result of the latest registercheck, set on Load and overwritten by each FitData call.
    ''' </summary>
    Dim registerok As Boolean
    Private Sub LeastSqX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim delta As Long
        registerok = registercheck(Me.DesignMode, delta)
    End Sub
    Public Property RegKey() As Long
        Get
            Return (M_RegKey)
        End Get
        Set(ByVal Value As Long)
            M_RegKey = Value
            ' Persists the key in the Ran2 section, which registercheck reads back and compares
            ' with values derived from the stored seed.
            SaveSetting("NCS3", "Ran2", "Number", M_RegKey)
        End Set
    End Property

    ''' <summary>
    ''' Evaluates co(0) + co(1)*x1 + ... + co(numco-1)*x1^(numco-1); for co = {1, 2, 3} and x1 = 2
    ''' it returns 1 + 4 + 12 = 17. Because ^ goes through Math.Pow, 0^0 gives 1, so the constant
    ''' term still counts at x1 = 0.
    ''' </summary>
    Private Function polynomial(ByVal x1 As Double, ByVal co() As Double, ByVal numco As Long) As Double
        Dim Total As Double, n As Long

        Total = 0
        For n = 0 To numco - 1
            Total = Total + co(n) * x1 ^ n
        Next n
        Return (Total)
    End Function
    ''' <summary>
    ''' Fits numco polynomial coefficients to the first numpoints points of xd and yd, writing them
    ''' into co, which must hold at least numco entries, and the residual standard deviation into
    ''' stdev. Returns FitData's iteration count, or -1 if any step raises an error; the chi-square
    ''' and covariance matrix stay local.
    ''' </summary>
    Public Function polyfit(ByVal numpoints As Long, ByVal numco As Long, ByRef xd() As Double, ByRef yd() As Double, ByRef co() As Double, ByRef stdev As Double) As Long
        Dim P(numco, numco) As Double
        Dim sigd(numpoints) As Double, ChiSq As Double, n As Long

        On Error GoTo polyfit_error
        ' Unit weights make chi-square the plain sum of squared residuals, so every point counts
        ' equally.
        For n = 0 To numpoints - 1
            sigd(n) = 1
        Next n
        ' The fit starts from all-zero coefficients; a polynomial is linear in them, so in exact
        ' arithmetic one undamped step reaches the least-squares solution.
        For n = 0 To numco - 1
            co(n) = 0
        Next n
        polyfit = FitData(numpoints, numco, xd, yd, sigd, AddressOf polynomial, co, P, ChiSq, stdev)

        Exit Function
polyfit_error:
        polyfit = -1
    End Function
    ''' <summary>
    ''' Minimises chi-square of userfunc over co with Gauss-Newton steps built from numerical
    ''' derivatives. co carries the starting guess in and the fitted values out, and sigd gives
    ''' per-point errors. P receives the inverse of the final normal matrix, and ChiSq and stdev
    ''' receive the goodness of fit. Returns the pass on which the loop stopped (301 if the 300-pass
    ''' limit ended it), or -1 when an error is raised.
    ''' </summary>
    Public Function FitData( _
           ByVal numpoints As Long, _
           ByVal numco As Long, _
        ByRef xd() As Double, _
        ByRef yd() As Double, _
        ByRef sigd() As Double, _
        ByVal userfunc As userfundel, _
    ByRef co() As Double, _
    ByRef P(,) As Double, _
        ByRef ChiSq As Double, _
        ByRef stdev As Double) As Long
        Dim registerval As Long

        ' P is reallocated here, so the caller's array is replaced rather than filled.
        ReDim P(numco, numco)
        Dim dum As Double, delta As Double, Delta1 As Double
        ' m is the weighted Jacobian: row n, column o holds the derivative of f(x_n) with respect
        ' to co(o), divided by sigd(n) and multiplied by lambda.
        Dim m(numpoints, numco) As Double, lambda As Double
        Dim alpha(,) As Double
        Dim n As Long, iter As Long, done, directt As Boolean, o As Long
        Dim alphaP(,) As Double, beta(,) As Double, beta1(,) As Double, alphaPrime(,) As Double
        Dim atry() As Double, betatry() As Double, b As Double
        Dim newchisq As Double
        Dim m1 As Long, Sum As Double, lastsum As Double
        Dim EPS As Double
        Const SMALL As Double = 0.00000000001
        ' alphaPrime holds the solved step in column 0, beta1 the weighted residuals, beta their
        ' product with the transposed Jacobian, and alpha the normal matrix, later its inverse.
        ' atry and betatry are the coefficient vectors shifted up and down by delta.
        ReDim atry(numco), betatry(numco), alphaP(numco, numpoints), alphaPrime(numco, 1), beta1(numpoints, 0)
        ReDim alphaPrime(numco, 1), beta1(numpoints, 0), alpha(numco, numco), beta(numpoints, 0)
        Dim c1(numpoints) As Double
        ' Relative size of the derivative step: with co(o) = 2 the step is 2e-6. SMALL stops it
        ' collapsing to zero when co(o) = 0.
        EPS = 0.000001
        On Error GoTo dofit_error

        'Matrix Setup
        registerok = registercheck(Me.DesignMode, registerval)
        ' A failed check calls popupwarning unless registercheck reported delta 2.
        If registerok = False And registerval <> 2 Then
            popupwarning(iseed)
        End If
        ' directt starts true and is cleared for good once any difference check shows curvature,
        ' so it stays true only if the model acted linearly in every coefficient at every point on
        ' every pass so far.
        directt = True
        lastsum = 0
        For n = 0 To numco - 1
            alphaPrime(n, 0) = co(n)
            P(n, n) = 10
        Next n

        ' Non-positive errors would divide by zero or flip residual signs, so they become 1.
        For n = 0 To numpoints - 1
            If sigd(n) <= 0.0# Then sigd(n) = 1.0#
            beta1(n, 0) = yd(n)
        Next
        iter = 1

        Do
            ' Damping: scaling the Jacobian by lambda divides the solved step by lambda. Pass 1
            ' takes a tenth of the Gauss-Newton step and pass 4 takes 0.4 of it; from pass 10 on,
            ' lambda is clamped at 1 and steps are full.
            lambda = 10 / iter
            If lambda < 1 Then lambda = 1

            ' Builds one row of m and one weighted residual for each data point, all evaluated at
            ' the current co.
            For n = 0 To numpoints - 1
                ' Both probe vectors start equal to co, so only the one coefficient under test is
                ' shifted.
                For o = 0 To numco - 1
                    atry(o) = co(o)
                    betatry(o) = co(o)
                Next
                dum = yd(n)
                beta1(n, 0) = (dum - userfunc(xd(n), co, numco)) / sigd(n) 'chi-squared beta is r
                For o = 0 To numco - 1
                    delta = Math.Abs(EPS * co(o))    'choosing delta.

                    If (delta < SMALL) Then
                        delta = SMALL
                    End If

                    atry(o) = co(o) + delta
                    betatry(o) = co(o) - delta
                    '  convert partial derivative to a chi value
                    Delta1 = userfunc(xd(n), atry, numco)
                    b = userfunc(xd(n), betatry, numco)

                    If (directt) Then
                        dum = userfunc(xd(n), co, numco)

                        ' Linearity test: if the forward change f(co+delta)-f(co) and the backward
                        ' change f(co)-f(co-delta) differ by more than 1e-14, the model curves in
                        ' this coefficient and damping stays on for the rest of the fit.
                        If (Math.Abs((Delta1 - dum) - (dum - b)) > 0.00000000000001) Then
                            directt = False
                        End If
                    End If
                    ' Central difference (f(co+delta) - f(co-delta)) / (2*delta), weighted by
                    ' 1/sigd(n) and scaled by lambda.
                    m(n, o) = lambda * (Delta1 - b) / (sigd(n) * 2 * delta)
                    ' Restores the probes so the next coefficient is shifted from the unchanged
                    ' co.
                    atry(o) = co(o)
                    betatry(o) = co(o)
                Next o
            Next n
            'Matrix A(alpha) From Chi matrix beta to A-Primed
            If (directt) Then
                ' For a model found linear, the lambda scaling is divided back out and lambda set
                ' to 1, so the step below is the undamped least-squares solution.
                For n = 0 To numpoints - 1
                    For o = 0 To numco - 1
                        m(n, o) = m(n, o) / lambda
                    Next o
                Next n

                lambda = 1
            End If

            'matrix finding
            m1 = Multiply_Matrix(m, m, alpha, numco, numpoints, numco, True, False)
            ' alpha, just set to the transposed m times m (the numco by numco normal matrix), is
            ' inverted in place. Invert_Matrix works in a 20 by 20 buffer, so numco above 20
            ' raises an error and FitData returns -1.
            m1 = Invert_Matrix(alpha, numco)
            m1 = Multiply_Matrix(m, beta1, beta, numco, numpoints, 1, True, False)
            ' Step = inverse normal matrix times the transposed Jacobian times the residuals; with
            ' the lambda factors, this equals the Gauss-Newton step divided by lambda.
            m1 = Multiply_Matrix(alpha, beta, alphaPrime, numco, numco, 1, False, False)

            ' Sum is the total absolute size of the step and is used to judge convergence.
            Sum = 0
            For n = 0 To numco - 1
                co(n) = co(n) + alphaPrime(n, 0)
                Sum = Sum + Math.Abs(alphaPrime(n, 0))
            Next n

            ' The step has already been added to co before these checks, and it stays there on
            ' exit. A growing step ends the loop from pass 3 for a linear model and from pass 5
            ' otherwise.
            If ((iter > 2 And directt) And (Sum > lastsum)) Then
                Exit Do
            End If

            If ((iter > 4 And Not directt) And (Sum > lastsum)) Then
                Exit Do
            End If
            lastsum = Sum

            ' A step with total size under 1e-13 counts as converged.
            If (Sum < 0.0000000000001) Then
                Exit Do
            End If
            iter = iter + 1
        Loop While iter <= 300
        stdev = 0
        ChiSq = 0
        ' ChiSq weights each residual by its sigd, while stdev first sums the unweighted squared
        ' residuals.
        For n = 0 To numpoints - 1
            ChiSq = ChiSq + ((yd(n) - userfunc(xd(n), co, numco)) / sigd(n)) ^ 2
            stdev = stdev + ((yd(n) - userfunc(xd(n), co, numco))) ^ 2

        Next n
        ' P receives the inverted normal matrix from the last pass; after a damped pass it still
        ' carries the 1/lambda^2 factor from the scaled Jacobian.
        For n = 0 To numco - 1
            For o = 0 To numco - 1
                P(n, o) = alpha(n, o)
            Next o
        Next n
        ' Divides by the degrees of freedom: 5 points and 2 coefficients with squared residuals
        ' summing to 0.3 give sqrt(0.3 / 3) ≈ 0.316. With no spare points, stdev is 0.
        If numco < numpoints Then
            stdev = Math.Sqrt(stdev / (numpoints - numco))
        Else
            stdev = 0
        End If
        Return (iter)
dofit_error:
        Return (-1)

    End Function
    ''' <summary>
    ''' Writes x + y into the first M rows and n columns of Z, reading an operand as transposed,
    ''' element (b, a), when its flag is set. Z must already be that large.
    ''' </summary>
    Private Function Add_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        Dim a As Long, b As Long
        For a = 0 To M - 1
            For b = 0 To n - 1
                If transposex And transposey Then Z(a, b) = x(b, a) + y(b, a)
                If Not transposex And transposey Then Z(a, b) = x(a, b) + y(b, a)
                If transposex And Not transposey Then Z(a, b) = x(b, a) + y(a, b)
                If Not transposex And Not transposey Then Z(a, b) = x(a, b) + y(a, b)
            Next b
        Next a
    End Function
    ''' <summary>
    ''' Sets Z(a, b) to the sum over cc &lt; n of x'(a, cc) * y'(cc, b) for a &lt; M and b &lt; O,
    ''' where a set flag reads that operand with its indices swapped. With transposex = True,
    ''' FitData gets transposed products of its data-by-coefficient matrix without building the
    ''' transpose.
    ''' </summary>
    Private Function Multiply_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal O As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        Dim a As Long, b As Long, cc As Long
        For a = 0 To M - 1
            For b = 0 To O - 1
                ' Zeroed before accumulating, so values left in Z by a previous pass do not leak
                ' in.
                Z(a, b) = 0
                For cc = 0 To n - 1
                    If transposex And transposey Then Z(a, b) = Z(a, b) + x(cc, a) * y(b, cc)
                    If Not transposex And transposey Then Z(a, b) = Z(a, b) + x(a, cc) * y(b, cc)
                    If transposex And Not transposey Then Z(a, b) = Z(a, b) + x(cc, a) * y(cc, b)
                    If Not transposex And Not transposey Then Z(a, b) = Z(a, b) + x(a, cc) * y(cc, b)
                Next cc
            Next b
        Next a
    End Function
    ''' <summary>
    ''' Inverts the leading M by M block of A in place by copying it into a 20 by 20 buffer,
    ''' inverting it there with matrix_invert, and copying it back. M must be at most 20.
    ''' </summary>
    Private Function Invert_Matrix(ByRef A(,) As Double, ByVal M As Long) As Long
        Dim Ap(19, 19) As Double
        Dim i As Long, j As Long, errcode As Long, n As Long
        ReDim Ap(19, 19)
        n = 0

        For i = 0 To M - 1
            For j = 0 To M - 1
                Ap(i, j) = A(i, j)
            Next j
        Next i

        n = M
        errcode = matrix_invert(Ap, n)
        For i = 0 To M - 1
            For j = 0 To M - 1
                A(i, j) = Ap(i, j)
            Next j
        Next i
    End Function

    ''' <summary>
    ''' Copies covar into the 1-based alpha array that gj expects, inverts it, and copies the result
    ''' back. covar is passed ByVal, but it is an array reference, so element writes reach the
    ''' caller's buffer. Returns gj's code: 0, -1 or -2.
    ''' </summary>
    Private Function matrix_invert(ByVal covar(,) As Double, ByVal mfit As Long) As Long
        Dim b, a, k As Long
        Dim result As Long
        Dim D(mfit, 1) As Double
        Dim alpha(mfit, mfit) As Double
        For a = 1 To mfit
            For b = 1 To mfit
                alpha(a, b) = covar(a - 1, b - 1)

            Next b
        Next a
        ' D is a right-hand side of ones, but gj is called with m = 0, so no right-hand side is
        ' processed and D is left as it is.
        For b = 1 To mfit
            D(b, 1) = 1
        Next b
        result = gj(alpha, mfit, D, 0)
        For a = 1 To mfit
            For b = 1 To mfit
                covar(a - 1, b - 1) = alpha(a, b)

            Next b
        Next a

        Return (result)
    End Function
    ''' <summary>
    ''' Writes x - y into Z for M rows and n columns, using the same transpose handling as
    ''' Add_Matrix.
    ''' </summary>
    Private Function Subtract_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        Dim a As Long, b As Long, cc As Long
        For a = 0 To M - 1
            For b = 0 To n - 1
                If transposex And transposey Then Z(a, b) = x(b, a) - y(b, a)
                If Not transposex And transposey Then Z(a, b) = x(a, b) - y(b, a)
                If transposex And Not transposey Then Z(a, b) = x(b, a) - y(a, b)
                If Not transposex And Not transposey Then Z(a, b) = x(a, b) - y(a, b)
            Next b
        Next a
    End Function
    Private Sub swap(ByRef a As Double, ByRef b As Double)
        Dim s As Double
        s = a
        a = b
        b = s
    End Sub
    ''' <summary>
    ''' Works on the 1-based n by n matrix a, which is replaced by its inverse, and on m
    ''' right-hand-side columns of b. Uses full pivoting. Returns 0 on success, -1 when a column is
    ''' chosen as pivot twice, and -2 on a zero pivot; on failure a is left partly reduced.
    ''' </summary>
    Private Function gj(ByVal a(,) As Double, ByVal n As Long, ByVal b(,) As Double, ByVal m As Long) As Long
        'gauss-jordan elimination
        Dim hold As Double, max As Double
        Dim index(1) As Long, jndex(1) As Long, ipiv(1) As Long
        Dim coef, icol, irow As Long

        Dim i As Long, J As Long
        Dim k As Long, L As Long, Ll As Long
        ReDim index(n)
        ReDim jndex(n)
        ReDim ipiv(n)

        coef = 0
        For J = 1 To n
            ' ipiv counts how often each column has served as the pivot; 0 means it is still free.
            ipiv(J) = 0
        Next J
        For i = 1 To n
            max = 0
            'search for a pivot element
            For J = 1 To n
                If ipiv(J) <> 1 Then
                    For k = 1 To n
                        If ipiv(k) = 0 Then
                            ' Picks the largest magnitude among rows and columns not yet pivoted.
                            ' Because the test is >=, an all-zero remainder still yields a
                            ' candidate, which then fails the zero-pivot check.
                            If Math.Abs(a(J, k)) >= max Then
                                max = Math.Abs(a(J, k))
                                irow = J
                                icol = k
                            End If
                        ElseIf ipiv(k) > 1 Then
                            coef = -1
                            GoTo gj_exit
                        End If
                    Next k
                End If
            Next J
            ipiv(icol) = ipiv(icol) + 1
            'test for singularity
            If irow <> icol Then
                ' Swaps rows irow and icol of a and b to move the pivot onto the diagonal.
                For L = 1 To n
                    swap(a(irow, L), a(icol, L))
                Next L
                For L = 1 To m
                    swap(b(irow, L), b(icol, L))
                Next L
            End If
            ' Records the swap so the column permutation it implies can be undone after
            ' elimination.
            index(i) = irow
            jndex(i) = icol
            If a(icol, icol) = 0 Then
                coef = -2
                GoTo gj_exit
            End If
            'pivot division
            hold = 1 / a(icol, icol)
            ' Setting the pivot cell to 1 before scaling the row leaves 1/pivot in that cell,
            ' which is the inverse's entry, so no separate identity matrix is needed.
            a(icol, icol) = 1
            For L = 1 To n
                a(icol, L) = a(icol, L) * hold
            Next L
            For L = 1 To m
                b(icol, L) = b(icol, L) * hold
            Next L
            'reduce rows except for the pivot
            For Ll = 1 To n
                If Ll <> icol Then
                    hold = a(Ll, icol)
                    ' Zeroing this cell first means the row update leaves -a(icol, icol)*hold in
                    ' it, building the inverse in the same storage.
                    a(Ll, icol) = 0
                    'reduce row except for pivot
                    For L = 1 To n
                        a(Ll, L) = a(Ll, L) - a(icol, L) * hold
                    Next L
                    For L = 1 To m
                        b(Ll, L) = b(Ll, L) - b(icol, L) * hold
                    Next L
                End If
            Next Ll
        Next i
        'interchange columns
        For L = n To 1 Step -1
            ' Undoes the column swaps last-first, the reverse of the order the pivots were taken,
            ' which restores the original column order.
            If index(L) <> jndex(L) Then
                For k = 1 To n
                    swap(a(k, index(L)), a(k, jndex(L)))
                Next k
            End If
        Next L
gj_exit:
        Return (coef)
    End Function
End Class
