Public Class KalmanFtX
    Dim registerok As Boolean
    Private Sub KalmanFtX_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iseed As Long
        ' The result is kept in registerok; Kalman repeats the check when P(1,0) is zero.
        registerok = registercheck(DesignMode, iseed)
    End Sub
    ''' <summary>
    ''' Assigning M_RegKey directly skips the SaveSetting call in RegKey.
    ''' </summary>
    Public M_RegKey As Long
    Public Property RegKey() As Long
        Get
            RegKey = M_RegKey
        End Get
        Set(ByVal Value As Long)
            M_RegKey = Value
            ' SaveSetting stores the key under the user's VB and VBA Program Settings registry
            ' key; the getter returns only the field and does not read it back.
            SaveSetting("NCS3", "Ran2", "Number", CStr(M_RegKey))
        End Set
    End Property
    ''' <summary>
    ''' Result is M x n; a transposed input is read as (col,row), so it must be stored n x M. Z may
    ''' be an untransposed input, since each element reads only its own position before it is
    ''' written.
    ''' </summary>
    Private Function Add_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        '---------------------------------------------------------------
        'Adds two matrixes x+y, places result in z
        'Handles normal and transposed matrices
        'Subroutine developed using MathCAD template
        '---------------------------------------------------------------
        Dim row, col As Long

        For row = 0 To M - 1
            For col = 0 To n - 1
                If (transposex = True) And (transposey = True) Then
                    Z(row, col) = x(col, row) + y(col, row)
                ElseIf (transposex = False) And (transposey = True) Then
                    Z(row, col) = x(row, col) + y(col, row)
                ElseIf (transposex = True) And (transposey = False) Then
                    Z(row, col) = x(col, row) + y(row, col)
                ElseIf (transposex = False) And (transposey = False) Then
                    Z(row, col) = x(row, col) + y(row, col)
                End If
            Next col
        Next row

    End Function
    Private Function Propagate_Covariance(ByRef P(,) As Double, ByRef Q(,) As Double, ByRef Phi(,) As Double, ByRef Np As Long)
        '------------------------------------------------------------
        'Subroutine 6.2 
        'Propagates the covariance matrix.
        '------------------------------------------------------------

        'Dimension variables
        Dim i, j As Long
        Dim temp(Np, Np) As Double
        ReDim temp(Np, Np)

        'Calculate Phi*P*MatTrans(Phi) 
        i = Multiply_Matrix(P, Phi, temp, Np, Np, Np, False, True)
        ' temp already holds P*Phi', so P can be overwritten here with Phi*P*Phi'.
        i = Multiply_Matrix(Phi, temp, P, Np, Np, Np, False, False)

        'Calculate Covariance
        i = Add_Matrix(P, Q, temp, Np, Np, False, False)
        For i = 0 To Np - 1
            For j = 0 To Np - 1
                P(i, j) = temp(i, j)
            Next j
        Next i
    End Function
    ''' <summary>
    ''' Produces an M x O result with inner dimension n. With transposex, x is stored n x M; with
    ''' transposey, y is stored O x n. Z must not be x or y, because each element is zeroed and
    ''' summed while the inputs are still being read.
    ''' </summary>
    Private Function Multiply_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal O As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        '------------------------------------------------------------
        'Subroutine multiplies two matricies N*M and M*O resulting in NxO
        'Handels transposed matrices (transosex & transosey)
        '------------------------------------------------------------


        Dim row, col, com As Long

        For row = 0 To M - 1                                'Row
            For col = 0 To O - 1                            'Column
                Z(row, col) = 0.0#                          'Set Element to Zero
                For com = 0 To n - 1                        'Common Matrix Size
                    If (transposex = True) And (transposey = True) Then
                        Z(row, col) = Z(row, col) + x(com, row) * y(col, com)
                    ElseIf (transposex = False) And (transposey = True) Then
                        Z(row, col) = Z(row, col) + x(row, com) * y(col, com)
                    ElseIf (transposex = True) And (transposey = False) Then
                        Z(row, col) = Z(row, col) + x(com, row) * y(com, col)
                    ElseIf (transposex = False) And (transposey = False) Then
                        Z(row, col) = Z(row, col) + x(row, com) * y(com, col)
                    End If
                Next com
            Next col
        Next row

    End Function
    ''' <summary>
    ''' Scalar example: P=4, H=1, R=1 gives H*P*H'+R = 5 and K = 4/5 = 0.8. temp1 keeps P*H' for the
    ''' final product, and temp3 is inverted in place.
    ''' </summary>
    Private Function Derive_Gain(ByRef P(,) As Double, ByRef H(,) As Double, ByRef r(,) As Double, ByVal Np As Long, ByVal Nz As Long, ByRef k(,) As Double)
        '------------------------------------------------------------
        'Subroutine 6.1 Derives Kalman gain matrix K. 
        '------------------------------------------------------------

        'Dimension variables
        Dim temp1(Np, Nz) As Double 'Stores product of P * H' temporarily
        Dim temp2(Nz, Nz) As Double 'Stores product of H * P * H' temporarily
        Dim temp3(Nz, Nz) As Double
        ReDim temp1(Np, Nz)
        ReDim temp2(Nz, Nz)
        ReDim temp3(Nz, Nz)
        Dim error_flag As Long

        'Calculate H*P*H'+R
        error_flag = Multiply_Matrix(P, H, temp1, Np, Np, Nz, False, True)
        error_flag = Multiply_Matrix(H, temp1, temp2, Nz, Np, Nz, False, False)
        error_flag = Add_Matrix(temp2, r, temp3, Nz, Nz, False, False)

        'Invert residual Covariance Matrix
        error_flag = Invert_Matrix(temp3, Nz)
        ' A singular H*P*H'+R has no inverse: K is left zero, so the measurement is not used.
        If error_flag <> 0 Then Return error_flag

        'Calculate Gain = P*H'*Inv[H*P*H' + r]
        error_flag = Multiply_Matrix(temp1, temp3, k, Np, Nz, Nz, False, False)
        Return 0
    End Function
    ''' <summary>
    ''' Copies through a fixed 20 x 20 buffer, so M above 20 throws IndexOutOfRangeException.
    ''' </summary>
    Private Function Invert_Matrix(ByRef A(,) As Double, ByVal M As Long) As Long
        '------------------------------------------------------------
        'Subroutine inverts matrix A using Gauss-Jordan Algorithm
        '------------------------------------------------------------

        'Declare Variables
        Dim x(19, 19) As Double
        Dim i, j, error_flag As Long

        ReDim x(19, 19)
        For i = 0 To M - 1  'Copy A contents to X 
            For j = 0 To M - 1
                x(i, j) = A(i, j)
            Next j
        Next i

        ' matrix_invert writes the inverse back into x although x is passed ByVal, since only the
        ' array reference is copied.
        error_flag = matrix_invert(x, M)

        For i = 0 To M - 1  'Copy inverted X contents to A
            For j = 0 To M - 1
                A(i, j) = x(i, j)
            Next j
        Next i
        Return error_flag

    End Function
    ''' <summary>
    ''' Example: Phi = [[1,1],[0,1]] and x = [2,3] give [5,3]. The result goes through temp because
    ''' Multiply_Matrix cannot write into x while reading it.
    ''' </summary>
    Private Function Propagate_State(ByRef x(,) As Double, ByRef Phi(,) As Double, ByVal Np As Long)
        '------------------------------------------------------------
        'Subroutine 6.5 
        'Propagates state vector.
        '------------------------------------------------------------

        'Dimension variables
        Dim i As Long
        Dim temp(Np, 0) As Double
        ReDim temp(Np, 0)

        'Calculate state Phi*X
        i = Multiply_Matrix(Phi, x, temp, Np, Np, 1, False, False)
        For i = 0 To Np - 1
            x(i, 0) = temp(i, 0)
        Next i
    End Function
    ''' <summary>
    ''' Example continued: x(-)=10 and z=15 give x(+) = 10 + 0.8*(15-10) = 14. Only column 0 of the
    ''' work arrays is used.
    ''' </summary>
    Private Function Update_States(ByRef x(,) As Double, ByRef H(,) As Double, ByRef k(,) As Double, ByRef Z(,) As Double, ByVal Np As Long, ByVal Nz As Long)
        '------------------------------------------------------------
        'Subroutine 6.4 
        'Updates state vector using measurement data. 
        '------------------------------------------------------------

        'Dimension variables
        Dim i, error_flag As Long

        Dim [error](Nz, 1) As Double        'Stores H * Xhat
        Dim error2(Nz, 1) As Double         'Stores z-error
        Dim K_error(Np, 1) As Double        'Stores K*e
        Dim updated(Np, 1) As Double        'Stores Xhat(+)
        ReDim [error](Nz, 1)
        ReDim error2(Nz, 1)
        ReDim K_error(Np, 1)
        ReDim updated(Np, 1)

        'Calculate Xhat(+) = Xhat(-) + K*[z - H*Xhat(-)]
        error_flag = Multiply_Matrix(H, x, [error], Nz, Np, 1, False, False)
        error_flag = Subtract_Matrix(Z, [error], error2, Nz, 1, False, False)
        error_flag = Multiply_Matrix(k, error2, K_error, Np, Nz, 1, False, False)
        error_flag = Add_Matrix(x, K_error, updated, Np, 1, False, False)

        'Copy to state vector
        For error_flag = 0 To Np - 1
            x(error_flag, 0) = updated(error_flag, 0)
        Next error_flag
    End Function
    ''' <summary>
    ''' Example continued: P(+) = (1 - 0.8*1)*4 = 0.8. temp3 is needed because Multiply_Matrix
    ''' cannot write into P while reading it.
    ''' </summary>
    Private Function Update_Covariance(ByRef P(,) As Double, ByRef H(,) As Double, ByRef k(,) As Double, ByVal Np As Long, ByVal Nz As Long)
        '------------------------------------------------------------
        'Subroutine 6.3
        'Updates the covariance using the gain matrix and the
        '  measurement matrix. 
        '------------------------------------------------------------

        'Dimension variables
        Dim i, j, error_flag As Long

        Dim eye(Np, Np) As Double         'Identity
        Dim temp1(Np, Np) As Double       'Stores K*H temporarily
        Dim temp2(Np, Np) As Double       'Stores I-K*H temporarily
        Dim temp3(Np, Np) As Double       'Stores (I-K*H)*P temporarily

        ReDim eye(Np, Np)
        ReDim temp1(Np, Np)
        ReDim temp2(Np, Np)
        ReDim temp3(Np, Np)

        ' eye starts all zero from its declaration, so only the diagonal is set.
        For i = 0 To Np - 1
            eye(i, i) = 1.0#
        Next i

        'Calculate [I - K*H]*P
        error_flag = Multiply_Matrix(k, H, temp1, Np, Nz, Np, False, False)
        error_flag = Subtract_Matrix(eye, temp1, temp2, Np, Np, False, False)
        error_flag = Multiply_Matrix(temp2, P, temp3, Np, Np, Np, False, False)

        'Copy to covariance matrix
        For i = 0 To Np - 1
            For j = 0 To Np - 1
                P(i, j) = temp3(i, j)
            Next j
        Next i


    End Function
    ''' <summary>
    ''' Same indexing rules as Add_Matrix, with y subtracted from x.
    ''' </summary>
    Private Function Subtract_Matrix(ByRef x(,) As Double, ByRef y(,) As Double, ByRef Z(,) As Double, ByVal M As Long, ByVal n As Long, ByVal transposex As Boolean, ByVal transposey As Boolean) As Long
        '------------------------------------------------------------
        'Subtracts two conformable matricies (nxm + nxm --> nxm).  
        'Processes normal and transposed arrays
        '------------------------------------------------------------

        Dim row, col As Long

        For row = 0 To M - 1
            For col = 0 To n - 1
                If (transposex = True) And (transposey = True) Then
                    Z(row, col) = x(col, row) - y(col, row)
                ElseIf (transposex = False) And (transposey = True) Then
                    Z(row, col) = x(row, col) - y(col, row)
                ElseIf (transposex = True) And (transposey = False) Then
                    Z(row, col) = x(col, row) - y(row, col)
                ElseIf (transposex = False) And (transposey = False) Then
                    Z(row, col) = x(row, col) - y(row, col)
                End If
            Next col
        Next row
    End Function
    ''' <summary>
    ''' x and P are updated in place for the next call; Z, r, H, Q and Phi are only read.
    ''' Derive_Gain must run after Propagate_Covariance and before Update_Covariance, since P holds
    ''' P(-) only between those calls. Update_States does not read P, so running it after
    ''' Update_Covariance does not change the result. Returns 1, or the negative code of the
    ''' inversion (-1 or -2) when H*P*H'+R cannot be inverted; the measurement is then not used, so
    ''' x and P hold the propagated x(-) and P(-).
    ''' </summary>
    Public Function Kalman(ByRef Z() As Double, ByRef r(,) As Double, ByRef x() As Double, ByRef P(,) As Double, ByRef H(,) As Double, ByRef Q(,) As Double, ByRef Phi(,) As Double, ByVal Num_states As Long, ByVal Num_measurements As Long) As Long
        '-----------------------------------------------------------------------
        'Subroutine implements Kalman estimator where z-vector 
        '  available at user-defined measurement rate.
        '-----------------------------------------------------------------------
        'Num_states: dimension of state vector
        'State(i,0), 0 pos, 1 velocity 2 acceleration
        'Num_measurements: dimension of measurement vector
        'Z(i) 0 the measured state in state space
        'DIMENSIONS:
        Dim K(Num_states, Num_measurements) As Double
        ' nxm matrix of Kalman gains
        Dim XHat(Num_states, 0) As Double
        ' nx1 column vector of states
        Dim zHat(Num_measurements, 0) As Double
        ' mx1 column vector of measurements

        Dim error_flag, i As Long

        ReDim K(Num_states, Num_measurements)
        ReDim XHat(Num_states, 0)
        ReDim zHat(Num_measurements, 0)

        ' The check runs only when P(1,0) (P(0,0) for a single state) is exactly zero.
        If P(Math.Min(1, Num_states - 1), 0) = 0.0 Then
            registerok = registercheck(DesignMode, error_flag)
            If Not registerok And Not (error_flag = 3) Then popupwarning(iseed)
        End If
        'TIME UPDATE:

        '-------------------------------------------------
        'Step 1. Copy state and measurement vectors into column matrices
        For i = 0 To Num_states - 1
            ' Multiply_Matrix works on 2-D arrays, so the vectors are copied into single-column
            ' matrices.
            XHat(i, 0) = x(i)
        Next i
        For i = 0 To Num_measurements - 1
            zHat(i, 0) = Z(i)
        Next i
        ' Reset because the registration check above reused error_flag.
        error_flag = 0
        '----------------------------------------------------
        'Step 2. PROPAGATE COVARIANCE (Kalman Filter Subroutine 6.2)
        'P(-) = phi * P(+) * phi transpose + Q 
        Propagate_Covariance(P, Q, Phi, Num_states)
        '----------------------------------------------------
        'Step 3. PROPAGATE STATE (Kalman Filter Subroutine 6.5)
        'xhat(-) = phi * xhat(+)
        Propagate_State(XHat, Phi, Num_states)

        'MEASUREMENT UPDATE:

        '-------------------------------------------------
        'Step 4. DERIVE KALMAN GAIN (Kalman Filter Subroutine 6.1)
        'K(k) = P(-) * H transpose * [H * P(-) * H transpose + R]^-1
        error_flag = Derive_Gain(P, H, r, Num_states, Num_measurements, K)
        '-------------------------------------------------
        'Step 5. UPDATE COVARIANCE (Kalman Filter Subroutine 6.3) Note updated before state!
        'P(+) = [I - K(k) * H] * P(-)
        Update_Covariance(P, H, K, Num_states, Num_measurements)
        '----------------------------------------------------
        'Step 6. UPDATE STATE (Kalman Filter Subroutine 6.4)
        'xhat(+) = xhat(-) + K(K)*[z - H * xhat(-)]
        Update_States(XHat, H, K, zHat, Num_states, Num_measurements)

        For i = 0 To Num_states - 1
            x(i) = XHat(i, 0)
        Next i

        If error_flag <> 0 Then Return error_flag
        Return 1
    End Function

    '------------------------------------------------------------------------------
    Private Function matrix_invert(ByVal covar(,) As Double, ByVal mfit As Long) As Long

        Dim b(mfit, 1) As Double
        Dim a(mfit, mfit) As Double
        Dim i, j, error_flag As Long

        ' gj counts from 1, so covar is shifted into a, whose bound of mfit allows indices
        ' 1..mfit.
        For i = 1 To mfit
            For j = 1 To mfit
                a(i, j) = covar(i - 1, j - 1)
            Next
        Next

        For i = 1 To mfit
            b(i, 1) = 1.0#
        Next

        error_flag = gj(a, mfit, b, 0)

        ' a now holds the inverse; it is shifted back to 0-based indices.
        For i = 1 To mfit
            For j = 1 To mfit
                covar(i - 1, j - 1) = a(i, j)
            Next
        Next

        Return error_flag

    End Function
    ''' <summary>
    ''' Array elements passed ByRef are swapped in place.
    ''' </summary>
    Private Sub swap(ByRef a As Double, ByRef b As Double)
        Dim temp As Double
        temp = a
        a = b
        b = temp
    End Sub
    ''' <summary>
    ''' Gauss-Jordan elimination with full pivoting on indices 1..n. Arrays passed ByVal still share
    ''' their elements with the caller, so a is inverted in place. Returns 0 on success, -1 when a
    ''' column would be pivot twice and -2 on a zero pivot.
    ''' </summary>
    Private Function gj(ByVal a(,) As Double, ByVal n As Long, ByVal b(,) As Double, ByVal m As Long) As Long

        'Declare gj Variables
        Dim temp, pivinv As Double
        Dim i, j, k, l, ll As Long
        Dim irow As Long
        Dim icol As Long
        Dim ipiv(1) As Long
        Dim indxr(1) As Long
        Dim indxc(1) As Long
        gj = 0

        ' ReDim to n gives indices 0..n; index 0 is unused because gj counts from 1.
        ReDim ipiv(n)
        ReDim indxr(n)
        ReDim indxc(n)

        For j = 1 To n
            ipiv(j) = 0
        Next

        For i = 1 To n                             'This is the main loop over the columns
            temp = 0
            For j = 1 To n                         'This is the outer loop of the search for a pivot element
                If ipiv(j) <> 1 Then
                    For k = 1 To n
                        If ipiv(k) = 0 Then
                            ' The test uses >= so a pivot is always chosen, even when every
                            ' remaining element is zero; that case then stops at the zero-pivot
                            ' test below.
                            If Math.Abs(a(j, k)) >= temp Then
                                temp = Math.Abs(a(j, k))
                                irow = j
                                icol = k
                            End If
                        ElseIf ipiv(k) > 1 Then
                            gj = -1
                            GoTo done1
                        End If
                    Next
                End If
            Next

            ' ipiv counts how often each column has been pivot; the search rejects columns already
            ' at 1.
            ipiv(icol) = ipiv(icol) + 1
            If irow <> icol Then
                For l = 1 To n
                    swap(a(irow, l), a(icol, l))
                Next
                For l = 1 To m
                    swap(b(irow, l), b(icol, l))
                Next
            End If
            indxr(i) = irow
            indxc(i) = icol
            If (a(icol, icol) = 0.0) Then
                gj = -2
                GoTo done1
            End If
            pivinv = 1.0# / a(icol, icol)
            ' The diagonal is set to 1 before the row is scaled, so the row ends up holding the
            ' matching row of the inverse with no separate identity matrix.
            a(icol, icol) = 1.0#
            For l = 1 To n
                a(icol, l) = a(icol, l) * pivinv
            Next
            For l = 1 To m
                b(icol, l) = b(icol, l) * pivinv
            Next
            For ll = 1 To n
                If ll <> icol Then
                    temp = a(ll, icol)
                    ' Zeroing this element before the row operation lets the same storage build up
                    ' the inverse in place.
                    a(ll, icol) = 0.0#
                    For l = 1 To n
                        a(ll, l) = a(ll, l) - a(icol, l) * temp
                    Next
                    For l = 1 To m
                        b(ll, l) = b(ll, l) - b(icol, l) * temp
                    Next
                End If
            Next
        Next

        ' Row interchanges made while pivoting become column interchanges of the inverse, so they
        ' are undone as column swaps in reverse pivot order.
        For l = n To 1 Step -1
            If indxr(l) <> indxc(l) Then
                For k = 1 To n
                    swap(a(k, indxr(l)), a(k, indxc(l)))
                Next
            End If
        Next
done1:
        Return gj

    End Function
End Class
