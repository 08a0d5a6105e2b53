Partial Module UpdateGrid

    ''' <summary>
    ''' The Bernstein polynomial of degree n: C(n, k) * mu^k * (1 - mu)^(n - k), the weight of
    ''' control point k at parameter mu (0 to 1) of an FFD surface. For n = 2, mu = 0.5 the weights
    ''' of k = 0, 1, 2 are 0.25, 0.5, 0.25; they always add up to 1.
    ''' </summary>
    Public Function BezierBlend(ByVal k As Integer, ByVal mu As Double, ByVal n As Integer) As Double
        Dim binomial As Double = 1
        For i As Integer = 1 To k
            binomial = binomial * (n - k + i) / i
        Next
        Return binomial * Math.Pow(mu, k) * Math.Pow(1 - mu, n - k)
    End Function

End Module
