''' <summary>
''' Computes the population mean, standard deviation, covariance and Pearson correlation of Double
''' arrays, each dividing by the element count N rather than N-1; the correlation builds on the
''' other three.
''' </summary>
Public Class clsStatistics

    Public Shared Function Mean(ByVal X() As Double)
        Dim s As Double
        For i As Integer = 0 To UBound(X)
            s += X(i)
        Next
        ' An empty array gives 0/0, which is NaN for Doubles.
        Mean = s / X.Length
    End Function
    Public Shared Function StandardDeviation(ByVal X() As Double)
        Dim miu As Double = Mean(X)
        Dim s As Double
        For i As Integer = 0 To UBound(X)
            s += (X(i) - miu) ^ 2
        Next
        StandardDeviation = Math.Sqrt(s / X.Length)

    End Function
    Public Shared Function Covariance(ByVal X() As Double, ByVal Y() As Double)
        ' Arrays of different lengths give 0 instead of a covariance.
        If UBound(X) <> UBound(Y) Then
            Return 0
        End If
        Dim meanX As Double = Mean(X)
        Dim meanY As Double = Mean(Y)
        Dim s As Double
        For i As Integer = 0 To UBound(X)
            s += (X(i) - meanX) * (Y(i) - meanY)
        Next
        Covariance = s / X.Length

    End Function

    Public Shared Function PearsonCorrelationCf(ByVal X() As Double, ByVal Y() As Double)
        Dim cov As Double = Covariance(X, Y)
        Dim szigmaX As Double = StandardDeviation(X)
        Dim szigmaY As Double = StandardDeviation(Y)

        ' Example: X={1,2,3} and Y={2,4,6} give covariance 4/3 and sigmas sqrt(2/3) and sqrt(8/3),
        ' so the result is 1.
        PearsonCorrelationCf = cov / (szigmaX * szigmaY)

    End Function
End Class
