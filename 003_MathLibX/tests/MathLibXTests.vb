' The trial check keeps its state in the (Mono-emulated) registry, which every job reads: no two
' tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class MathLibXJobs
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so every test starts
    ''' and ends with no stored trial state.
    ''' </summary>
    Public Sub New()
        ClearTrialSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ClearTrialSettings()
    End Sub

    Private Shared Sub ClearTrialSettings()
        For Each section As String In {"Ran1", "Ran2"}
            Try
                ' DeleteSetting throws ArgumentException when the section is absent, which is the
                ' usual case and is ignored.
                DeleteSetting("NCS3", section)
            Catch ex As ArgumentException
            End Try
        Next
    End Sub

    <Fact>
    Public Sub SortX_SortsAscendingAndDescending()
        Dim sorter As New SortX()
        Dim v() As Double = {5, 3.5, -2, 9, 0}
        ' A return of 1 means success, and the vector is sorted ascending in place.
        Assert.Equal(1, CInt(sorter.VectorSort_Double(v, 5)))
        Assert.Equal(New Double() {-2, 0, 3.5, 5, 9}, v)
        ' With SortOrder 1, rows are expected in descending order of their second value (30, 20,
        ' 10), which puts the first-column keys in the order 1, 3, 2.
        sorter.SortOrder = 1
        Dim table(,) As Long = {{1, 30}, {2, 10}, {3, 20}}
        Assert.Equal(1, sorter.ColumnSort_Long(table, 3, 2, 1))
        Assert.Equal(New Long() {1, 3, 2}, {table(0, 0), table(1, 0), table(2, 0)})
    End Sub

    <Fact>
    Public Sub FFTX_TransformsAndInvertsAStep()
        Dim fourier As New FFTX()
        Dim re() As Double = {1, 1, 1, 1, 0, 0, 0, 0}, im(7) As Double
        ' Four ones in eight samples: X0 is their sum 4, and X1 is 1 - (1 + √2)i. The absolute
        ' value tests only the magnitude 2.41421356, not the sign of the imaginary part.
        Assert.Equal(0, fourier.CFFT(re, im, 8))
        Assert.Equal(4, re(0), 9)
        Assert.Equal(1, re(1), 9)
        Assert.Equal(2.41421356, Math.Abs(im(1)), 6)
        fourier.ICFFT(re, im, 8)
        Assert.Equal(New Double() {1, 1, 1, 1, 0, 0, 0, 0}, re.Select(Function(d) Math.Round(d, 9)).ToArray())
        ' The interleaved pair gives the data back too.
        Dim data() As Double = {1, 0, 2, 0, 3, 0, 4, 0}
        ' FFT takes interleaved real and imaginary pairs, so eight doubles are four complex
        ' points.
        Assert.Equal(0, fourier.FFT(data, 4))
        fourier.IFFT(data, 4)
        Assert.Equal(New Double() {1, 0, 2, 0, 3, 0, 4, 0}, data.Select(Function(d) Math.Round(d, 9)).ToArray())
    End Sub

    <Fact>
    Public Sub KalmanFtX_FiltersASingleState()
        Dim filter As New KalmanFtX()
        Dim x() As Double = {0}, P(,) As Double = {{100}}
        For Each z As Double In {4.9, 5.1, 5.0, 4.95, 5.05}
            ' This is a scalar filter with H = Phi = 1, Q = 0 and R = 1. A return of 1 means the
            ' measurement was used.
            Assert.Equal(1, filter.Kalman({z}, {{1}}, x, P, {{1}}, {{0}}, {{1}}, 1, 1))
        Next
        ' Starting from P = 100, the estimate settles near the mean of the readings and the
        ' variance falls below 1.
        Assert.Equal(5.0, x(0), 1)
        Assert.True(P(0, 0) < 1)
        ' With no covariance and no measurement noise H*P*H'+R cannot be inverted: the failure is
        ' returned and the measurement is not used.
        x = {3} : P = {{0}}
        Assert.Equal(-2, filter.Kalman({5.0}, {{0}}, x, P, {{1}}, {{0}}, {{1}}, 1, 1))
        Assert.Equal(3.0, x(0))
        Dim x2() As Double = {0, 0}, P2(,) As Double = {{1, 1}, {1, 1}}
        ' P2 of all ones with R = 0 makes H*P*H'+R singular, so -2 is returned and x2 and P2 keep
        ' their values.
        Assert.Equal(-2, filter.Kalman({1.0, 2.0}, {{0, 0}, {0, 0}}, x2, P2, {{1, 0}, {0, 1}}, {{0, 0}, {0, 0}}, {{1, 0}, {0, 1}}, 2, 2))
        Assert.Equal(New Double() {0, 0}, x2)
        Assert.Equal(New Double(,) {{1, 1}, {1, 1}}, P2)
    End Sub

    <Fact>
    Public Sub LeastSqX_FitsAQuadratic()
        Dim fitter As New LeastSqX()
        Dim co(2) As Double, stdev As Double
        ' The points (0,1), (1,2), (2,5) and (3,10) lie exactly on 1 + x^2, so the coefficients
        ' round to {1, 0, 1}.
        Assert.True(fitter.polyfit(4, 3, {0, 1, 2, 3}, {1, 2, 5, 10}, co, stdev) >= 0)
        Assert.Equal(New Double() {1, 0, 1}, co.Select(Function(d) Math.Round(d, 6)).ToArray())
        ' A large coefficient: 2e6 exp(0.7 x) from a start 10% off.
        Dim x() As Double = {0, 0.5, 1, 1.5, 2, 2.5}, start() As Double = {1800000.0, 0.6}, P(,) As Double, chiSq As Double
        ' Unit weights and the model c0 * exp(c1 * x); FitData refines start in place, and c1 must
        ' reach 0.7.
        Assert.True(fitter.FitData(6, 2, x, x.Select(Function(v) 2000000.0 * Math.Exp(0.7 * v)).ToArray(), {1, 1, 1, 1, 1, 1},
                                   Function(v, c, n) c(0) * Math.Exp(c(1) * v), start, P, chiSq, stdev) >= 0)
        Assert.Equal(0.7, start(1), 6)
    End Sub

    <Fact>
    Public Sub RootX_FindsRootAndMinimum()
        Dim finder As New RootX()
        Dim xr As Double, yr As Double
        ' x^2 - 2 changes sign on [0, 10], so the root √2 is found with code 0.
        Assert.Equal(0, finder.rootfind(0, 10, 0.0000001, xr, yr, Function(x) x * x - 2))
        Assert.Equal(Math.Sqrt(2), xr, 6)
        ' (x - 3)^2 + 1 has its minimum at x = 3 with value 1.
        Assert.Equal(0, finder.minmaxfind(-10, 10, 0.0000001, xr, yr, Function(x) (x - 3) ^ 2 + 1))
        Assert.Equal(3, xr, 4)
        Assert.Equal(1, yr, 6)
        finder.xx = 2.5
        Assert.Equal(2.5, finder.xx)
    End Sub

    <Fact>
    Public Sub RootX_RefusesAnIntervalWithoutSignChange()
        Dim xr As Double, yr As Double
        ' x^2 + 1 never changes sign, so -1 is returned even with a zero tolerance.
        Assert.Equal(-1, New RootX().rootfind(-10, 10, 0, xr, yr, Function(x) x * x + 1))
    End Sub

    <Fact>
    Public Sub EncriptX_RoundTripsAndChecksThePassword()
        Dim cipher As New EncriptX()
        Dim text As String = "Hello world"
        Assert.True(cipher.encrypt("secret", text, True))
        Assert.NotEqual("secretHello world", text)
        Dim wrong As String = text
        ' Decrypting with a wrong password must return False.
        Assert.False(cipher.encrypt("Secrex", wrong, False))
        Assert.True(cipher.encrypt("secret", text, False))
        Assert.Equal("Hello world", text)
        ' The extreme codes 255 and 0 must survive a round trip.
        Dim codes As String = StrDup(6, Chr(255)) & Chr(0)
        Assert.True(cipher.encrypt("secret", codes, True))
        Assert.True(cipher.encrypt("secret", codes, False))
        Assert.Equal(StrDup(6, Chr(255)) & Chr(0), codes)
        ' Text encrypted by earlier versions still decrypts.
        Dim stored As String = String.Concat({162, 101, 233, 206, 232, 233, 205, 197, 15, 245, 36, 119, 168, 6, 25, 208, 244}.Select(Function(c) ChrW(c)))
        Assert.True(cipher.encrypt("secret", stored, False))
        Assert.Equal("Hello world", stored)
    End Sub

    <Fact>
    Public Sub RegisterCheck_PassesWithoutASeedAtRunTime()
        Dim delta As Long = -1
        ' With no stored seed, the run-time check passes.
        Assert.True(registercheck(False, delta))
    End Sub

    <Fact>
    Public Sub RegisterCheck_InDesignModeStoresASeedAndFails()
        Dim delta As Long
        ' In design mode a nonzero seed is written under Ran1 and the check returns False.
        Assert.False(registercheck(True, delta))
        Assert.NotEqual("0", GetSetting("NCS3", "Ran1", "Number", "0"))
    End Sub

    <Fact>
    Public Sub RegisterCheck_RefusesAWrongKey()
        SaveSetting("NCS3", "Ran1", "Number", "1234")
        SaveSetting("NCS3", "Ran2", "Number", "-5")
        Dim delta As Long = -1
        ' A Ran2 key that does not match Ran1 fails the check and sets delta to 0.
        Assert.False(registercheck(False, delta))
        Assert.Equal(0, delta)
    End Sub

    <Fact>
    Public Sub RegisterCheck_NonNumericKeyFailsTheJob()
        SaveSetting("NCS3", "Ran2", "Number", "abc")
        Dim re() As Double = {1, 0}, im(1) As Double
        ' A non-numeric key makes CFFT return -1 on valid input, which shows that each job runs
        ' the check.
        Assert.Equal(-1, New FFTX().CFFT(re, im, 2))
    End Sub
End Class
