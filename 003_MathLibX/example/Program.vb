''' <summary>
''' Example of the MathLibX library: creates its six controls and runs one control's job on the
''' input given on the command line, printing the result.
''' </summary>
Module Program
    Const Usage As String = "usage: MathLibXExample sort n1 n2 ... | fft n1 n2 ... (2^k real samples) | " &
        "kalman z1 z2 ... (positions at unit steps) | fit x1 y1 x2 y2 ... (quadratic) | " &
        "root c0 c1 c2 ... (polynomial: root in [0, 10], minimum in [-10, 10]) | encrypt password text"

    ''' <summary>
    ''' Polynomial is passed to the finder as a delegate that takes only x, so its coefficients live
    ''' here and must be set before rootfind or minmaxfind runs.
    ''' </summary>
    Private poly() As Double

    Function Main(args() As String) As Integer
        Dim sorter As New SortX(), fourier As New FFTX(), kalmanFilter As New KalmanFtX()
        Dim fitter As New LeastSqX(), finder As New RootX(), cipher As New EncriptX()
        ' Every command needs at least one operand, and this check also guarantees args(1) exists
        ' for the encrypt branch.
        If args.Length < 2 Then
            Console.WriteLine(Usage)
            Return 1
        End If
        If args(0) = "encrypt" Then
            ' Everything after the password is joined back with single spaces, so repeated spaces
            ' between words are lost.
            Dim text As String = String.Join(" ", args.Skip(2))
            ' encrypt replaces text with its result, which is why the same variable is printed and
            ' then decrypted.
            If Not cipher.encrypt(args(1), text, True) Then Return Fail("encryption failed")
            ' Each character is printed as its UTF-16 code, so characters that cannot be printed
            ' still show.
            Console.WriteLine("encrypted: " & String.Join(" ", text.Select(Function(c) AscW(c).ToString())))
            If Not cipher.encrypt(args(1), text, False) Then Return Fail("wrong password")
            Console.WriteLine("decrypted: " & text)
            Return 0
        End If
        Dim v() As Double
        Try
            ' The invariant culture makes "1.5" parse the same on every locale; one bad operand
            ' stops the whole command.
            v = args.Skip(1).Select(Function(a) Double.Parse(a, Globalization.CultureInfo.InvariantCulture)).ToArray()
        Catch ex As FormatException
            Return Fail("not a number: " & String.Join(" ", args.Skip(1)))
        End Try
        Select Case args(0)
            Case "sort"
                sorter.VectorSort_Double(v, v.Length)
                Console.WriteLine("sorted: " & Join(v))
            Case "fft"
                ' The input is real, so the imaginary part starts as all zeros; CFFT writes the
                ' spectrum back into v and im.
                Dim im(v.Length - 1) As Double
                If fourier.CFFT(v, im, v.Length) <> 0 Then Return Fail("fft failed")
                For i As Integer = 0 To v.Length - 1
                    ' The format gives the imaginary part an explicit sign, for example 2.414213
                    ' prints as "+2.4142i".
                    Console.WriteLine("X{0} = {1} {2:+0.####;-0.####}i", i, Fmt(v(i)), im(i))
                Next
                ' The inverse runs on the transformed arrays, so v should come back as the input
                ' samples.
                If fourier.ICFFT(v, im, v.Length) <> 0 Then Return Fail("inverse fft failed")
                Console.WriteLine("inverse: " & Join(v))
            Case "kalman"
                ' Constant-velocity model: state (position, velocity), position measured.
                Dim x() As Double = {v(0), 0}
                Dim P(,) As Double = {{1000, 0}, {0, 1000}}, Phi(,) As Double = {{1, 1}, {0, 1}}
                Dim H(,) As Double = {{1, 0}}, R(,) As Double = {{1}}, Q(,) As Double = {{0.001, 0}, {0, 0.001}}
                For Each z As Double In v
                    ' Two states and one measurement; Kalman updates x and P in place on each
                    ' step, and its result code is ignored here.
                    kalmanFilter.Kalman(New Double() {z}, R, x, P, H, Q, Phi, 2, 1)
                    Console.WriteLine("z = {0}: position {1}, velocity {2}", Fmt(z), Fmt(x(0)), Fmt(x(1)))
                Next
            Case "fit"
                ' Integer division drops an unpaired last value: five numbers give n = 2. co has
                ' three slots for the quadratic's three terms.
                Dim n As Integer = v.Length \ 2, co(2) As Double, stdev As Double
                Dim xd() As Double = Enumerable.Range(0, n).Select(Function(i) v(2 * i)).ToArray()
                Dim yd() As Double = Enumerable.Range(0, n).Select(Function(i) v(2 * i + 1)).ToArray()
                If fitter.polyfit(n, 3, xd, yd, co, stdev) < 0 Then Return Fail("fit failed")
                Console.WriteLine("y = {0} + {1} x + {2} x^2 (stdev {3})", Fmt(co(0)), Fmt(co(1)), Fmt(co(2)), Fmt(stdev))
            Case "root"
                ' Coefficients are lowest degree first, so "root -2 0 1" means -2 + x^2.
                poly = v
                Dim xr As Double, yr As Double
                Dim rc As Long = finder.rootfind(0, 10, 0.000001, xr, yr, AddressOf Polynomial)
                Console.WriteLine(If(rc < 0, "root: no sign change in [0, 10]", "root: x = " & Fmt(xr) & " (code " & rc & ")"))
                rc = finder.minmaxfind(-10, 10, 0.000001, xr, yr, AddressOf Polynomial)
                Console.WriteLine("minimum: x = {0}, y = {1} (code {2})", Fmt(xr), Fmt(yr), rc)
            Case Else
                Console.WriteLine(Usage)
                Return 1
        End Select
        Return 0
    End Function

    Private Function Polynomial(x As Double) As Double
        ' The index i is the power: {-2, 0, 1} at x = 2 gives -2 + 0 + 4 = 2.
        Return poly.Select(Function(c, i) c * x ^ i).Sum()
    End Function

    Private Function Fmt(d As Double) As String
        Return Math.Round(d, 4).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function Join(v() As Double) As String
        Return String.Join(" ", v.Select(AddressOf Fmt))
    End Function

    ''' <summary>
    ''' Returns the exit code, so callers can write Return Fail(...).
    ''' </summary>
    Private Function Fail(message As String) As Integer
        Console.WriteLine(message)
        Return 1
    End Function
End Module
