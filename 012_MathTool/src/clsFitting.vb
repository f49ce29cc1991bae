''' <summary>
''' Provides shared numerical routines over tabulated data: bisection lookup on monotonic axes,
''' linear and bilinear interpolation, trapezoidal integration, natural cubic spline resampling,
''' straight-line least squares with a chi-squared goodness of fit, and a double integral of an A/(B
''' + d^g) scatter function. bisection2 is the common lookup, and its index convention of -1 below
''' the axis and UBound+1 above it drives BL_Interpolation and Interpolation. Interpolation in turn
''' feeds Integrate, LinearFitting and LinearFitting2. StraightLineFit reaches gammq, which picks
''' gser or gcf, and both of those call gammln. Every member is Shared and the class has no fields,
''' so no state carries between calls.
''' </summary>
Public Class clsFitting
    ''' -------------------------------------------------------------------------------------------------- 
    ''' <summary>
    ''' Bi-Linear Interpolation
    ''' </summary>
    ''' <param name="z_value">measured data on rectanglar grids</param>
    ''' <param name="x_axis">x-values in the rectangular grids</param>
    ''' <param name="y_axis">y-values in the rectangular grids</param>
    ''' <param name="TargetX">target x</param>
    ''' <param name="TargetY">target y</param>
    ''' <returns>bi-linear interpolation of (TargetX, TargetY)</returns>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------------------------- 
    Public Overloads Shared Function BL_Interpolation(ByVal z_value(,) As Double, ByVal x_axis() As Double, ByVal y_axis() As Double, ByVal TargetX As Double, ByVal TargetY As Double) As Double
        ' kx and ky receive the lower bracketing index and kx1 and ky1 the upper one; for x_axis
        ' {0,1,3} and TargetX 2, bisection2 gives kx=1 and kx1=2.
        Dim kx, ky, kx1, ky1 As Integer
        kx = 0 : ky = 0
        Call bisection2(x_axis, TargetX, kx, kx1)
        Call bisection2(y_axis, TargetY, ky, ky1)

        Dim ux, uy, z00, z10, z01, z11, Interpolation As Double
        Interpolation = Nothing
        ' Off-grid targets come back from bisection2 as -1 or UBound+1, so these tests return 0
        ' (Nothing as a Double) rather than extrapolating.
        If (kx < 0) Or (kx > UBound(x_axis)) Then Return Interpolation
        If (ky < 0) Or (ky > UBound(y_axis)) Then Return Interpolation

        z00 = z_value(kx, ky)
        z10 = z_value(kx1, ky)
        z11 = z_value(kx1, ky1)
        z01 = z_value(kx, ky1)

        ' ux and uy are fractional positions in [0,1] inside the cell; with cell edges 1 and 3 and
        ' TargetX 2, ux is 0.5.
        ux = (TargetX - x_axis(kx)) / (x_axis(kx1) - x_axis(kx))
        uy = (TargetY - y_axis(ky)) / (y_axis(ky1) - y_axis(ky))

        ' The four weights sum to 1, so ux=uy=0 yields z00, ux=1 with uy=0 yields z10, and the
        ' cell centre yields the average of the four corners.
        Interpolation = (1 - ux) * (1 - uy) * z00 + ux * (1 - uy) * z10 + ux * uy * z11 + (1 - ux) * uy * z01

        Return Interpolation

    End Function
    ''' <summary>
    ''' Finds two neighbouring indices that bracket x on an ascending or descending axis with any
    ''' spacing, without changing axis. Below the start it returns -1,-1, and past the end it
    ''' returns UBound+1 for both. A value equal to an end point falls into the first or last
    ''' interval.
    ''' </summary>
    Public Shared Sub bisection2(ByRef axis() As Double, ByVal x As Double, ByRef k1 As Integer, ByRef k2 As Integer)
        '**** the grid may not be uniform, use bisection ********************
        '**** case 1. axis(0) <= axis(UBound(axis)) ********
        '**** case 2. axis(0) >= axis(UBound(axis)) ********
        '================================ case 1
        If axis(0) <= axis(UBound(axis)) Then
            If x < axis(0) Then '**** off grid
                k1 = -1 : k2 = -1
                Exit Sub
            End If
            If x > axis(UBound(axis)) Then '**** off grid
                k1 = UBound(axis) + 1
                k2 = k1
                Exit Sub
            End If
            Dim ju, jm, jl As Integer
            jl = 0
            ju = axis.Length - 1
            ' This keeps axis(jl) <= x <= axis(ju) and halves the gap on each pass. For axis
            ' {0,1,3,6} and x=2: jm=1 gives jl=1, then jm=2 gives ju=2, so the result is 1,2.
            Do While (ju - jl > 1)
                ' Fix truncates the Double quotient, so jm is the lower midpoint and lies strictly
                ' between jl and ju while they differ by more than 1.
                jm = Fix((ju + jl) / 2)
                If axis(jm) > x Then
                    ju = jm
                Else
                    jl = jm
                End If
            Loop
            k1 = jl : k2 = ju
        End If
        '================================  case 2
        If axis(0) >= axis(UBound(axis)) Then
            If x > axis(0) Then '**** off grid
                k1 = -1 : k2 = -1
                Exit Sub
            End If
            If x < axis(UBound(axis)) Then '**** off grid
                k1 = UBound(axis) + 1
                k2 = k1
                Exit Sub
            End If
            Dim ju, jm, jl As Integer
            jl = 0
            ju = axis.Length - 1
            Do While (ju - jl > 1)
                jm = Fix((ju + jl) / 2)
                ' This mirrors case 1 for a descending axis: jl keeps axis(jl) >= x and ju keeps
                ' axis(ju) <= x.
                If axis(jm) < x Then
                    ju = jm
                Else
                    jl = jm
                End If
            Loop
            k1 = jl : k2 = ju
        End If
    End Sub
    ''' <summary>
    ''' Linearly interpolates y at TargetX from the bisection2 bracket. Outside the axis it
    ''' extrapolates along the first or last segment instead of returning 0, so x needs at least two
    ''' points and y must match its length.
    ''' </summary>
    Public Shared Function Interpolation(ByVal x() As Double, ByVal y() As Double, ByVal TargetX As Double) As Double
        '**** x is not necessarily within the range of x
        Dim k, k1 As Integer
        k = 0
        Call bisection2(x, TargetX, k, k1)
        '******** perform linear interpolation *********
        Dim AddY As Double
        If k = -1 Then
            '**** outside of the grid
            Dim slope1, addX1 As Double
            slope1 = y(1) - y(0)
            addX1 = x(1) - x(0)
            ' For x {0,1,2} and y {0,10,30} with TargetX -1: slope1=10 and addX1=1, giving 0 -
            ' 10*(0+1)/1 = -10.
            Return y(0) - slope1 * (x(0) - TargetX) / addX1
        Else
            If k > UBound(x) Then
                '**** outside of the grid
                Dim slope2, addX2 As Double
                slope2 = y(UBound(y)) - y(UBound(y) - 1)
                addX2 = x(UBound(x)) - x(UBound(x) - 1)
                ' With the same table and TargetX 3, the result is 30 + 20*(3-2)/1 = 50.
                Return y(UBound(y)) + slope2 * (TargetX - x(UBound(x))) / addX2
            Else
                ' Inside the grid bisection2 returns adjacent indices; a one-element axis leaves k
                ' equal to k1 and is rejected here.
                If (k1 - k) <> 1 Then
                    Throw New Exception("Unreasonable indexes in Interpolation")
                End If
                AddY = y(k) + (TargetX - x(k)) * (y(k1) - y(k)) / (x(k1) - x(k))
                Return AddY
            End If
        End If
    End Function
    ''' <summary>
    ''' Applies the trapezoidal rule to SamplingNum evenly spaced samples of the interpolated (and,
    ''' outside the table, extrapolated) curve. SamplingNum must be at least 2 because D divides by
    ''' SamplingNum-1.
    ''' </summary>
    Public Shared Function Integrate(ByVal X() As Double, ByVal Y() As Double, ByVal StartX As Double, ByVal EndX As Double, ByVal SamplingNum As Integer) As Double
        Dim mX(SamplingNum - 1) As Double, mY(SamplingNum - 1) As Double
        Dim D As Double
        Dim i As Integer
        D = (EndX - StartX) / (SamplingNum - 1)
        For i = 0 To SamplingNum - 1
            mX(i) = StartX + i * D
            mY(i) = Interpolation(X, Y, mX(i))
        Next i
        Dim Result As Double
        ' End samples count once and interior samples twice, all scaled by D/2. For StartX 0, EndX
        ' 2 and SamplingNum 3, D=1 and the result is (mY(0)+2*mY(1)+mY(2))/2.
        Result = mY(0) + mY(UBound(mY))
        For i = 1 To UBound(mX) - 1
            Result = Result + mY(i) * 2
        Next i
        Return Result * D / 2.0
    End Function
    '''-------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' fitting the tabulated values by Spline Fitting
    ''' </summary>
    ''' <param name="x">independent variable, tabulated values, monotonic doesn't necessary</param>
    ''' <param name="y">dependent variable, tabulated values</param>
    ''' <param name="FitPntNum">Number of points for fitting</param>
    ''' <param name="FittedX">to be fitted independent variable</param>
    ''' <param name="FittedY">to be fitted dependent variable</param>
    ''' <param name="StartX">start point, by default is the minium value of x</param>
    ''' <param name="EndX">end point, by default is the maximum value of x</param>
    ''' <remarks></remarks>
    '''-------------------------------------------------------------------------------------------------
    Public Overloads Shared Sub SplineFitting(ByVal x() As Double, ByVal y() As Double, ByVal FitPntNum As Integer, ByRef FittedX() As Double, ByRef FittedY() As Double _
                                              , Optional ByVal StartX As Double = Nothing, Optional ByVal EndX As Double = Nothing)
        ' Resamples a natural cubic spline through (x, y) at FitPntNum evenly spaced points. With
        ' fewer than three points it exits and leaves FittedX and FittedY untouched.
        If UBound(x) < 2 Then Exit Sub

        Dim NUM As Integer = UBound(x) + 1
        Dim keys(NUM - 1), k As Integer
        '**** x needs to be arranged into ascendent
        Dim temp(NUM - 1), y2(NUM - 1), u(NUM - 1), p, qn, sig, un As Double
        ' keys records the original positions, so after Array.Sort reorders x, y can be permuted
        ' to match. Both arrays are the caller's own array objects, so the caller sees the sorted
        ' order.
        For k = 0 To NUM - 1 : keys(k) = k : temp(k) = y(k) : Next
        System.Array.Sort(x, keys)
        For k = 0 To NUM - 1 : y(k) = temp(keys(k)) : Next k
        ' Equal neighbours are pushed apart by 1e-6 so that no spacing used as a divisor below is
        ' zero.
        For k = 1 To UBound(x)
            If x(k) = x(k - 1) Then x(k) = x(k) + 0.000001
        Next k

        ' y2 collects the second derivatives, and u holds the eliminated right-hand side of the
        ' tridiagonal system. Zero at the first point, together with qn=un=0 at the last, imposes
        ' the natural end condition.
        y2(0) = Nothing : u(0) = Nothing
        For k = 1 To NUM - 2
            sig = (x(k) - x(k - 1)) / (x(k + 1) - x(k - 1))
            p = sig * y2(k - 1) + 2.0
            y2(k) = (sig - 1.0) / p
            u(k) = (y(k + 1) - y(k)) / (x(k + 1) - x(k)) - (y(k) - y(k - 1)) / (x(k) - x(k - 1))
            u(k) = (6.0 * u(k) / (x(k + 1) - x(k - 1)) - sig * u(k - 1)) / p
        Next
        qn = Nothing : un = Nothing
        y2(NUM - 1) = (un - qn * u(NUM - 2)) / (qn * y2(NUM - 2) + 1.0)
        ' Back-substitution, running from last to first, turns the forward sweep into the final
        ' second derivatives.
        For k = NUM - 2 To 0 Step -1
            y2(k) = y2(k) * y2(k + 1) + u(k)
        Next

        If x(UBound(x)) < -x(0) Then
            Dim tempX As Double
            tempX = StartX
            StartX = EndX
            EndX = tempX
        End If
        '***** calculating fitted values *********
        ReDim FittedX(FitPntNum - 1), FittedY(FitPntNum - 1)
        ' Both optional bounds default to 0, so the full x range is used only when both are 0.
        If StartX = Nothing And EndX = Nothing Then
            StartX = x(0)
            EndX = x(UBound(x))
        End If
        Dim kl, kH, km, a, b, h As Double
        For k = 0 To FitPntNum - 1
            kl = 0
            kH = NUM - 1
            ' Points are evenly spaced, so FitPntNum must be at least 2.
            FittedX(k) = StartX + k * (EndX - StartX) / (FitPntNum - 1)
            ' This is the same halving as bisection2 case 1 but without an off-grid check. Targets
            ' outside x clamp to the first or last interval and are extrapolated with that
            ' interval's cubic.
            Do While (kH - kl > 1)
                km = Fix((kH + kl) / 2.0)
                If x(km) > FittedX(k) Then kH = km Else kl = km
            Loop
            h = x(kH) - x(kl)
            a = (x(kH) - FittedX(k)) / h
            b = (FittedX(k) - x(kl)) / h
            ' a and b are linear weights summing to 1, and the cubic terms vanish at both knots,
            ' so a=1 returns y(kl). Midway through an interval with h=2, a=b=0.5, each cubic
            ' factor is -0.375, and the correction is -0.375*(y2(kl)+y2(kH))*4/6.
            FittedY(k) = a * y(kl) + b * y(kH) + ((a * a * a - a) * y2(kl) + (b * b * b - b) * y2(kH)) * (h * h) / 6.0
        Next

    End Sub
    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' fitting the tabulated values by Spline Fitting
    ''' </summary>
    ''' <param name="x">independent variable, montonic doesn't necessary</param>
    ''' <param name="y">dependent variable</param>
    ''' <param name="FittedX">to be fitted independent variable</param>
    ''' <param name="FittedY">to be fitted dependent variable</param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------------------------
    Public Overloads Shared Sub SplineFitting(ByVal x() As Double, ByVal y() As Double, ByRef FittedX() As Double, ByRef FittedY() As Double)
        ' Evaluates the spline at caller-supplied FittedX, with the same in-place sorting and
        ' nudging of x and y. It also separates equal consecutive FittedX values by 1e-6 in the
        ' caller's array and sizes FittedY to match FittedX.
        If UBound(x) < 2 Then Exit Sub

        Dim NUM As Integer = UBound(x) + 1
        Dim keys(NUM - 1), k As Integer
        '**** x needs to be arranged into ascendent 
        Dim temp(NUM - 1), y2(NUM - 1), u(NUM - 1), p, qn, sig, un As Double
        For k = 0 To NUM - 1 : keys(k) = k : temp(k) = y(k) : Next
        System.Array.Sort(x, keys)
        For k = 0 To NUM - 1 : y(k) = temp(keys(k)) : Next k
        For k = 1 To UBound(x)
            If x(k) = x(k - 1) Then x(k) = x(k) + 0.000001
        Next k
        For k = 1 To UBound(FittedX)
            If FittedX(k) = FittedX(k - 1) Then FittedX(k) = FittedX(k) + 0.000001
        Next k

        y2(0) = Nothing : u(0) = Nothing
        For k = 1 To NUM - 2
            sig = (x(k) - x(k - 1)) / (x(k + 1) - x(k - 1))
            p = sig * y2(k - 1) + 2.0
            y2(k) = (sig - 1.0) / p
            u(k) = (y(k + 1) - y(k)) / (x(k + 1) - x(k)) - (y(k) - y(k - 1)) / (x(k) - x(k - 1))
            u(k) = (6.0 * u(k) / (x(k + 1) - x(k - 1)) - sig * u(k - 1)) / p
        Next
        qn = Nothing : un = Nothing
        y2(NUM - 1) = (un - qn * u(NUM - 2)) / (qn * y2(NUM - 2) + 1.0)
        For k = NUM - 2 To 0 Step -1
            y2(k) = y2(k) * y2(k + 1) + u(k)
        Next


        '***** calculating fitted values *********
        ReDim FittedY(UBound(FittedX))
        Dim kl, kH, km, a, b, h As Double
        ' Each FittedX is searched on its own, so FittedX need not be sorted.
        For k = 0 To UBound(FittedX)
            kl = 0
            kH = NUM - 1
            Do While (kH - kl > 1)
                km = Fix((kH + kl) / 2.0)
                If x(km) > FittedX(k) Then kH = km Else kl = km
            Loop
            h = x(kH) - x(kl)
            a = (x(kH) - FittedX(k)) / h
            b = (FittedX(k) - x(kl)) / h
            FittedY(k) = a * y(kl) + b * y(kH) + ((a * a * a - a) * y2(kl) + (b * b * b - b) * y2(kH)) * (h * h) / 6.0
        Next

    End Sub

    ''' <summary>
    ''' Resamples the table at FitPntNum evenly spaced points through Interpolation, so points
    ''' beyond the table are extrapolated. It spans x(0) to x(UBound) unless StartX or EndX is
    ''' nonzero, and FitPntNum must be at least 2.
    ''' </summary>
    Public Shared Sub LinearFitting(ByVal x() As Double, ByVal y() As Double, ByVal FitPntNum As Integer, ByRef FittedX() As Double, ByRef FittedY() As Double _
                                    , Optional ByVal StartX As Double = Nothing, Optional ByVal EndX As Double = Nothing)
        ReDim FittedX(FitPntNum - 1), FittedY(FitPntNum - 1)

        Dim k As Integer
        If StartX = Nothing And EndX = Nothing Then
            For k = 0 To FitPntNum - 1
                FittedX(k) = x(0) + k * (x(UBound(x)) - x(0)) / (FitPntNum - 1)
                FittedY(k) = Interpolation(x, y, FittedX(k))
            Next k
        Else
            For k = 0 To FitPntNum - 1
                FittedX(k) = StartX + k * (EndX - StartX) / (FitPntNum - 1)
                FittedY(k) = Interpolation(x, y, FittedX(k))
            Next k
        End If
    End Sub
    ''' <summary>
    ''' Evaluates Interpolation at each caller-given FittedX; FittedY is reallocated to the same
    ''' length.
    ''' </summary>
    Public Shared Sub LinearFitting2(ByVal x() As Double, ByVal y() As Double, ByVal FittedX() As Double, ByRef FittedY() As Double)


        ReDim FittedY(UBound(FittedX))

        Dim k As Integer

        For k = 0 To UBound(FittedX)
            FittedY(k) = Interpolation(x, y, FittedX(k))
        Next k
    End Sub
    ''' <summary>
    ''' Fits y = a + b*x by least squares, weighting each point by 1/sig(i)^2 when mwt is set. The
    ''' sums are centred on the weighted mean of x (t = x - sx/ss). For unweighted x {0,1,2} and y
    ''' {1,3,5}: sx=3, sy=9, ss=3, t is -1,0,1, st2=2, b=4/2=2 and a=(9-6)/3=1.
    ''' </summary>
    Public Shared Sub StraightLineFit(ByVal x() As Double, ByVal y() As Double, ByVal sig() As Double, ByVal mwt As Boolean _
                                     , ByRef a As Double, ByRef b As Double, ByRef siga As Double, ByRef sigb As Double _
                                     , ByRef chi2 As Double, ByRef q As Double)
        '**** sig: error estimate, known as the standard deviations to each point of the fitting values.
        '**** mwt: 0-asuming constant variance s by setting the weights to 1., others take into account the 
        '**** a: intercept, b: slop, siga: std in intercept, sigb: std in slop, chi2: Chi-squared, q: rejection
        '**** if mwt then chi2 and q are calculated with respect to the model
        '**** if mwt isn't true then rescaling the uncertainties
        Dim ss, sx, sy, st2, t, sxoss, wt, sigdat As Double
        Dim i, ndata As Integer
        '**** Accumulate sums
        sx = 0 : sy = 0 : st2 = 0 : b = Nothing
        ndata = x.Length
        If mwt Then
            ss = Nothing
            For i = 0 To ndata - 1
                ' wt is 1/sig^2, so every sig(i) must be nonzero.
                wt = 1 / SQR(sig(i))
                ss = ss + wt
                sx = sx + x(i) * wt
                sy = sy + y(i) * wt
            Next i
        Else
            For i = 0 To ndata - 1
                sx = sx + x(i)
                sy = sy + y(i)
            Next i
            ss = ndata
        End If
        sxoss = sx / ss
        '**** Compute b
        If mwt Then
            For i = 0 To ndata - 1
                t = (x(i) - sxoss) / sig(i)
                st2 = st2 + t * t
                b = b + t * y(i) / sig(i)
            Next i
        Else
            For i = 0 To ndata - 1
                t = (x(i) - sxoss)
                st2 = st2 + t * t
                b = b + t * y(i)
            Next i
        End If
        ' st2 is zero when all x values are equal.
        b = b / st2
        '**** Solve for a, siga, Sigb and Chi-squared
        a = (sy - sx * b) / ss
        siga = System.Math.Sqrt((1 + sx * sx / (ss * st2)) / ss)
        sigb = System.Math.Sqrt(1 / st2)
        chi2 = Nothing
        q = 1
        If Not mwt Then
            For i = 0 To ndata - 1
                chi2 = chi2 + SQR(y(i) - a - b * x(i))
            Next i
            ' Without weights, the noise level is estimated from the residuals with ndata-2
            ' degrees of freedom and scales siga and sigb. This needs more than two points, and q
            ' stays 1.
            sigdat = System.Math.Sqrt(chi2 / (ndata - 2))
            siga = siga * sigdat
            sigb = sigb * sigdat
        Else
            For i = 0 To ndata - 1
                chi2 = chi2 + SQR((y(i) - a - b * x(i)) / sig(i))
            Next i
            ' q is the upper incomplete gamma Q((n-2)/2, chi2/2), the chance of a chi-squared at
            ' least this large; with two or fewer points q stays 1.
            If (ndata > 2) Then q = gammq(0.5 * (ndata - 2), 0.5 * chi2)
        End If
    End Sub
    ''' <summary>
    ''' Returns v*v; the zero test returns 0, the same value.
    ''' </summary>
    Public Shared Function SQR(ByVal v As Double) As Double
        If v = Nothing Then Return Nothing
        SQR = v * v
    End Function
    ''' <summary>
    ''' Computes the regularized upper incomplete gamma Q(a,x). For x &lt; a+1 it uses the series
    ''' (returning 1-P); otherwise it uses the continued fraction. It requires a&gt;0 and x&gt;=0.
    ''' </summary>
    Public Shared Function gammq(ByVal a As Double, ByVal x As Double)
        Dim gamser, gammcf, gln As Double
        If x < 0 Or a <= 0 Then Throw New Exception("Invalid argument in routine gammq")
        If x < a + 1 Then
            Call gser(gamser, a, x, gln)
            Return 1 - gamser
        Else
            Call gcf(gammcf, a, x, gln)
            Return gammcf
        End If
    End Function
    ''' <summary>
    ''' Sums x^n/(a(a+1)...(a+n)) until a term falls below EPS relative to the total, then
    ''' multiplies by exp(-x + a ln x - ln Gamma(a)) to get P(a,x). x=0 gives 0, and throws after
    ''' ITMAX terms without convergence.
    ''' </summary>
    Public Shared Sub gser(ByRef gamser As Double, ByVal a As Double, ByVal x As Double, ByRef gln As Double)
        Dim ITMAX As Integer = 100
        Dim EPS As Double = 0.00000001
        Dim n As Integer
        Dim sum, del, ap As Double
        gln = gammln(a)
        If x <= Nothing Then
            If x < Nothing Then Throw New Exception("x less than 0 in routine gser")
            gamser = Nothing
            Exit Sub
        Else
            ap = a
            sum = 1 / a : del = sum
            For n = 0 To ITMAX - 1
                ap = ap + 1
                del = del * x / ap : sum = sum + del
                If System.Math.Abs(del) < System.Math.Abs(sum) * EPS Then
                    gamser = sum * System.Math.Exp(-x + a * Math.Log(x) - gln)
                    Exit Sub
                End If
            Next n
            Throw New Exception("a too larger, ITMAX too small in routine gser")
        End If
    End Sub

    ''' <summary>
    ''' Returns the natural log of Gamma(xx) for xx&gt;0 from a six-coefficient Lanczos-type series;
    ''' for example, gammln(1) is close to 0.
    ''' </summary>
    Public Shared Function gammln(ByVal xx As Double) As Double
        Dim x, y, tmp, ser As Double
        Dim cof(0 To 5) As Double
        cof(0) = 76.18009172947146 : cof(1) = -86.50532032941678 : cof(2) = 24.01409824083091
        cof(3) = -1.23173957240155 : cof(4) = 0.001208650973866179 : cof(5) = -0.000005395239384953#
        Dim j As Integer
        x = xx : y = x
        tmp = x + 5.5
        tmp = tmp - (x + 0.5) * Math.Log(tmp)
        ser = 1.000000000190015
        For j = 0 To 5
            ser = ser + cof(j) / (y + 1)
            y = y + 1
        Next j
        Return -tmp + Math.Log(2.5066282746310007 * ser / x)
    End Function
    ''' <summary>
    ''' Evaluates Q(a,x) as a continued fraction by the modified Lentz method. FPMIN replaces
    ''' near-zero c or d to avoid division by zero, and the loop stops once del is within EPS of 1.
    ''' </summary>
    Public Shared Sub gcf(ByRef gammcf As Double, ByVal a As Double, ByVal x As Double, ByRef gln As Double)
        Dim ITMAX As Integer = 100
        Dim EPS As Double = 0.00000001
        Dim FPMIN As Double = 1.0E-30
        Dim i As Integer
        Dim an, b, c, d, del, h As Double
        gln = gammln(a)
        b = x + 1.0 - a
        c = 1.0 / FPMIN
        d = 1.0 / b
        h = d
        For i = 1 To ITMAX
            an = -i * (i - a)
            b = b + 2.0
            d = an * d + b
            If System.Math.Abs(d) < FPMIN Then d = FPMIN
            c = b + an / c
            If System.Math.Abs(c) < FPMIN Then c = FPMIN
            d = 1.0 / d
            del = d * c
            h = h * del
            If System.Math.Abs(del - 1.0) <= EPS Then Exit For
        Next i
        ' If the loop never exits early, the For leaves i at ITMAX+1, which marks non-convergence.
        If i > ITMAX Then Throw New Exception("a too large, ITMAX too small in gcf")
        gammcf = System.Math.Exp(-x + a * System.Math.Log(x) - gln) * h
    End Sub
    ''' <summary>
    ''' Evaluates F = Val_A/(Val_B + deno^Val_g) on a theta-phi grid and integrates
    ''' F*cos(theta)*sin(theta) with a nested trapezoidal rule. IncAngle is in degrees.
    ''' </summary>
    Public Shared Function IntegrateBSDF_TrapezoidalRule_ABg(ByVal IncAngle As Double, ByVal Val_A As Double, ByVal Val_B As Double, ByVal Val_g As Double _
                               , Optional ByVal Num_Theta As Integer = 90, Optional ByVal Num_Phi As Integer = 359) As Double
        Dim Theta(Num_Theta), Phi_B(Num_Phi), Integration As Double
        Dim deno, F_Intensity(,) As Double
        ReDim F_Intensity(Num_Theta, Num_Phi)
        Dim k, j, i As Integer
        For k = 0 To UBound(Theta)
            ' This gives Num_Theta+1 samples from 0 to pi/2 inclusive; the default is 91 samples
            ' one degree apart.
            Theta(k) = System.Math.PI / 2.0 * (k / UBound(Theta))
        Next k
        For j = 0 To UBound(Phi_B)
            ' This gives Num_Phi+1 samples one step of 2*pi/(Num_Phi+1) apart, ending one step
            ' short of 2*pi; the default is 360 one-degree samples.
            Phi_B(j) = j * (2 * System.Math.PI) / (UBound(Phi_B) + 1)
        Next j
        For i = 0 To UBound(Theta)
            For j = 0 To UBound(Phi_B)
                ' deno is the planar distance between (sin(theta)sin(phi), sin(theta)cos(phi)) and
                ' (sin(IncAngle), 0).
                deno = System.Math.Sqrt((System.Math.Sin(Theta(i)) * System.Math.Sin(Phi_B(j)) - System.Math.Sin(System.Math.PI / 180.0 * IncAngle)) ^ 2.0 + (System.Math.Sin(Theta(i)) * System.Math.Cos(Phi_B(j))) ^ 2.0)
                F_Intensity(i, j) = Val_A / (Val_B + deno ^ Val_g)
            Next j
        Next i

        ''''''''    Integration   '''''''''''''''        
        Dim TrapezoidalRule_Theta(), AddPhi, Sum, AddTheta, F_IntensA, Integr As Double
        Dim ThetaNum, PhiNum, kk, i1, j1 As Integer
        Sum = Nothing : ReDim TrapezoidalRule_Theta(UBound(Theta)) : Integr = Nothing
        ThetaNum = UBound(Theta) : PhiNum = UBound(Phi_B)
        AddTheta = (Theta(UBound(Theta)) - Theta(0)) / ThetaNum
        AddPhi = (Phi_B(UBound(Phi_B)) - Phi_B(0)) / PhiNum
        For i1 = 0 To UBound(Theta)
            F_IntensA = System.Math.Cos(Theta(i1)) * System.Math.Sin(Theta(i1))
            For j1 = 1 To PhiNum - 1
                Sum = Sum + F_Intensity(i1, j1) * F_IntensA
            Next j1
            ' The inner trapezoid runs over phi for row i1. Sum holds only interior terms and is
            ' reset after each row.
            TrapezoidalRule_Theta(i1) = 0.5 * AddPhi * (F_Intensity(i1, 0) * F_IntensA + F_Intensity(i1, UBound(Phi_B)) * F_IntensA + 2.0 * Sum)
            Sum = Nothing
        Next i1
        For kk = 1 To ThetaNum - 1
            Integr = Integr + TrapezoidalRule_Theta(kk)
        Next kk
        ' The outer trapezoid combines the row results over theta with step AddTheta.
        Integration = 0.5 * AddTheta * (TrapezoidalRule_Theta(0) + TrapezoidalRule_Theta(UBound(Theta)) + 2.0 * Integr)

        Return Integration

    End Function
End Class
