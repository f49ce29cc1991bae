Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports MathTool
Imports Xunit

Public Class MathToolFittingTests
    <Fact>
    Public Sub SplineInterpolationAndBilinear()
        ' SplineFitting sorts the caller's arrays in place; a spline through points on a line stays on it.
        Dim x() As Double = {3, 0, 1, 2}, y() As Double = {7, 1, 3, 5}
        ' fy starts as Nothing and is filled by the call.
        Dim fx() As Double = {0.5, 2.5}, fy() As Double = Nothing
        ' y is sorted together with x, and the points lie on y = 2x + 1, so 0.5 gives 2 and 2.5
        ' gives 6.
        clsFitting.SplineFitting(x, y, fx, fy)
        Assert.Equal(New Double() {0, 1, 2, 3}, x)
        Assert.Equal(2.0, fy(0), 9)
        Assert.Equal(6.0, fy(1), 9)
        ' Outside the range the line through (0,0) and (1,2) is extended: at -1 it gives -2.
        Assert.Equal(-2.0, clsFitting.Interpolation({0.0, 1.0}, {0.0, 2.0}, -1), 9)
        Dim grid(,) As Double = {{0, 1}, {2, 3}}
        ' At the centre of the cell, bilinear interpolation is the mean of 0, 1, 2 and 3, which is
        ' 1.5.
        Assert.Equal(1.5, clsFitting.BL_Interpolation(grid, {0.0, 1.0}, {0.0, 1.0}, 0.5, 0.5), 9)
        ' An x beyond the axis gives 0, not an extrapolated value.
        Assert.Equal(0.0, clsFitting.BL_Interpolation(grid, {0.0, 1.0}, {0.0, 1.0}, 2, 0.5))
    End Sub

    <Fact>
    Public Sub WeightedStraightLineFitGivesGoodnessOfFit()
        Dim a, b, siga, sigb, chi2, q As Double
        ' The outputs come back through the ByRef arguments a, b, siga, sigb, chi2 and q.
        clsFitting.StraightLineFit({0.0, 1, 2, 3, 4, 5}, {1.0, 3.2, 4.8, 7.3, 8.9, 11.0}, {0.1, 0.1, 0.1, 0.1, 0.1, 0.1}, True, a, b, siga, sigb, chi2, q)
        ' Equal sigmas make the slope the plain least-squares one: Sxy 34.8 / Sxx 17.5 = 1.988571.
        Assert.Equal(1.988571, b, 5)
        ' q = Q(2, chi2/2) = exp(-t)(1+t) for t = chi2/2
        Dim t As Double = chi2 / 2
        Assert.Equal(Math.Exp(-t) * (1 + t), q, 6)
        ' lnΓ(5) = ln 4! = ln 24.
        Assert.Equal(Math.Log(24), clsFitting.gammln(5), 8)
        ' Q(2,1) = e^-1 × (1 + 1) = 2/e ≈ 0.7357588823.
        Assert.Equal(0.7357588823, CDbl(clsFitting.gammq(2, 1)), 7)
    End Sub

    <Fact>
    Public Sub ABgHemisphereIntegral()
        ' g = 0 makes the BSDF the constant A / (B + 1); its cosine-weighted hemisphere integral is π times that.
        Assert.Equal(1.0, clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(0, 2, 0.5, 0) / (Math.PI * 2 / 1.5), 2)
    End Sub

    <Fact>
    Public Sub PearsonCorrelation()
        ' The values fall exactly along a line, so r is -1.
        Assert.Equal(-1.0, CDbl(clsStatistics.PearsonCorrelationCf({1.0, 2, 3, 4}, {8.0, 6, 4, 2})), 9)
        ' For {1, 3} the deviations are ±1. Dividing by n gives 1, where dividing by n-1 would
        ' give √2.
        Assert.Equal(1.0, CDbl(clsStatistics.StandardDeviation({1.0, 3.0})), 9)
    End Sub
End Class

Public Class MathToolMatrixTests
    <Fact>
    Public Sub SolveInvertAndMultiply()
        ' The constructor takes upper bounds, so (2,2) is 3 by 3.
        Dim m As New clsMatrix2D(2, 2)
        Dim v(,) As Double = {{2, 1, 0}, {1, 3, 1}, {0, 1, 4}}
        ' Adds i to every entry with first index i, giving columns {2,1,0}, {2,4,2} and {2,3,6}.
        For i = 0 To 2 : For j = 0 To 2 : m(i, j) = v(i, j) + i : Next : Next
        Dim b As New clsMatrix1D(New struVector(1, 2, 3))
        Dim a As New clsMatrix2D
        ' The solve runs on the copy a, and m is kept for the check below.
        a.Clone(m)
        ' b is overwritten with the solution, which the loop reads back.
        a.LUSolveLE(b)
        ' LUSolveLE reads Expression(column, row), as 005 fills it
        For i = 0 To 2 : Assert.Equal(i + 1.0, m(0, i) * b(0) + m(1, i) * b(1) + m(2, i) * b(2), 9) : Next
        ' The determinant is the same for a matrix and its transpose: 2(24-6) - 1(12-4) = 28.
        Assert.Equal(28.0, m.Determinant(), 9)
        Dim r As New clsMatrix2D(1, 1)
        r(0, 0) = 0 : r(0, 1) = -1 : r(1, 0) = 1 : r(1, 1) = 0
        ' Upper bound 1 means two components, indices 0 and 1.
        Dim p As New clsMatrix1D(1)
        p(0) = 1
        Assert.Equal(1.0, (r * p)(1))
    End Sub

    <Fact>
    Public Sub NonSquareProducts()
        ' m is 3 rows by 2 columns, [1 2; 3 4; 5 6]; Expression is (column, row).
        Dim m As New clsMatrix2D(1, 2)
        ' Row j comes out as (2j+1, 2j+2).
        For i = 0 To 1 : For j = 0 To 2 : m(i, j) = 2 * j + i + 1 : Next : Next
        Dim c As New clsMatrix2D(0, 1)
        c(0, 0) = 1 : c(0, 1) = 1
        ' 3 by 2 times 2 by 1 gives 3 by 1, so Dimension1 (the column bound) is 0 and Dimension2
        ' is 2. Row 2 is 5 + 6 = 11.
        Dim p = m * c
        Assert.Equal(0, p.Dimension1)
        Assert.Equal(2, p.Dimension2)
        Assert.Equal(11.0, p(0, 2))
        Dim v As New clsMatrix1D(2)
        v(0) = 1 : v(1) = 1 : v(2) = 1
        ' A row of ones sums each column: 1+3+5 = 9 and 2+4+6 = 12. Dimension is the upper bound
        ' 1.
        Dim q = v * m
        Assert.Equal(1, q.Dimension)
        Assert.Equal(12.0, q(1))
    End Sub
End Class

Public Class MathToolOptimiserTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each one starts at NoResult.
    ''' </summary>
    Private Result As clsSimplexAlgo.OptimResults = clsSimplexAlgo.OptimResults.NoResult

    <Fact>
    Public Sub SimplexFindsMinimumWithinLimits()
        ' The unconstrained minimum of the objective is at (1, -2).
        Dim s As New clsSimplexAlgo({3.0, 3.0}, Function(v) (v(0) - 1) ^ 2 + (v(1) + 2) ^ 2)
        AddHandler s.OptimizationDone, Sub(r) Result = r
        ' Bounds of 1.5 and 10 exclude x = 1, so the best value sits on the 1.5 bound; the -10 to
        ' 10 range keeps -2.
        s.SetVarLimits(0, 10, 1.5)
        s.SetVarLimits(1, 10, -10)
        ' At the default tolerance the random start simplex at times settles about 0.01 short of the minimum.
        s.ErrFuncTol = 1.0E-12
        ' Start returns only when the run is over, so Result is set by then.
        s.Start()
        Assert.Equal(clsSimplexAlgo.OptimResults.FindBestSolution, Result)
        Assert.Equal(1.5, s.BestSoFarVarList(0), 2)
        Assert.Equal(-2.0, s.BestSoFarVarList(1), 2)
    End Sub

    <Fact>
    Public Sub SimplexAbortedFromAHandlerReportsUserAborted()
        Dim s As New clsSimplexAlgo({3.0, 3.0}, Function(v) (v(0) - 1) ^ 2 + (v(1) + 2) ^ 2)
        s.SetVarCharLength(1.0)
        AddHandler s.OptimizationDone, Sub(r) Result = r
        ' Aborting on the first reflection step ends the run early, with UserAborted.
        AddHandler s.TryNewVarList, Sub(a) If a = clsSimplexAlgo.ActionTypes.Reflection Then s.Abort()
        s.Start()
        Assert.Equal(clsSimplexAlgo.OptimResults.UserAborted, Result)
    End Sub

    <Fact>
    Public Sub GoldenSectionFindsMinimum()
        Dim g As New clsGoldenBraketAlgo(Function(x) (x - 2) ^ 2 + 1)
        ' The start range -5 to -4 does not contain 2, yet the minimum is still found.
        g.XMin = -5 : g.XMax = -4
        g.Start()
        Assert.Equal(2.0, g.VarArray, 4)
    End Sub

    <Fact>
    Public Sub PolynomialRoots()
        ' Coefficients run from the constant term up: -6 + 11x - 6x² + x³ = (x-1)(x-2)(x-3).
        Dim c() As struComplex = {New struComplex(-6, 0), New struComplex(11, 0), New struComplex(-6, 0), New struComplex(1, 0)}
        Dim roots(2) As struComplex
        Call New clsPolynomial(3, c).FindRoots(roots, True)
        ' Roots come back in no fixed order, so their real parts are rounded and sorted.
        Dim re = roots.Select(Function(r) Math.Round(r.Real, 8)).OrderBy(Function(r) r).ToArray()
        Assert.Equal(New Double() {1, 2, 3}, re)
        ' 1 + x² has roots ±i; Abs ignores which of the two comes first.
        Dim i2() As struComplex = {New struComplex(1, 0), New struComplex(0, 0), New struComplex(1, 0)}
        Dim r2(1) As struComplex
        Call New clsPolynomial(2, i2).FindRoots(r2, False)
        Assert.Equal(1.0, Math.Abs(r2(0).Image), 6)
    End Sub

    <Fact>
    Public Sub UnpolishedPolynomialRootsAreAccurate()
        Dim c() As struComplex = {New struComplex(-6, 0), New struComplex(11, 0), New struComplex(-6, 0), New struComplex(1, 0)}
        Dim roots(2) As struComplex
        Call New clsPolynomial(3, c).FindRoots(roots, False)
        Dim re = roots.Select(Function(r) r.Real).OrderBy(Function(r) r).ToArray()
        ' Even with False passed, the roots match to 12 places.
        For k = 0 To 2 : Assert.Equal(k + 1.0, re(k), 12) : Next
    End Sub
End Class

Public Class MathToolDistributionTests
    <Fact>
    Public Sub CandelaIntegralAndBetaAzimuthRoundTrip()
        Dim flux(,) As Double = {{1, 1}, {1, 1}}
        Dim c As New clsCandelaDistribute(flux, {0.0, 90.0}, {0.0, 360.0})
        c.UpdateCandelaInfo()
        ' A constant 1 over the hemisphere integrates to its solid angle, 2π.
        Assert.Equal(2 * Math.PI, c.IntegratedVal, 2)
        Dim beta, azi, th, ph As Double
        ' Angles here are in radians; the round trip restores theta 0.7 and phi 2.0.
        clsCandelaDistribute.Transform_ThetaPhi2BetaAzi(0.3, 0.7, 2.0, beta, azi)
        clsCandelaDistribute.Transform_BetaAzi2ThetaPhi(0.3, beta, azi, th, ph)
        Assert.Equal(0.7, th, 9)
        Assert.Equal(2.0, ph, 9)
        ' sin(Inc) + beta·sin(azi) = 0 exactly: the direction lies on the y axis
        ph = 99
        clsCandelaDistribute.Transform_BetaAzi2ThetaPhi(0, 0.5, 0, th, ph)
        Assert.Equal(3 * Math.PI / 2, ph, 9)
    End Sub

    <Fact>
    Public Sub BSDFUsesIncidenceForBetaAndTables()
        Dim d As New clsBSDFDistribute("ABg", 30, 0)
        Dim th, ph, beta, azi As Double
        ' Beta 0 is the specular direction, so theta equals the 30-degree incidence.
        d.BetaPhi2ThetaPhi(0, 90, th, ph)
        Assert.Equal(30.0, th, 1)
        Assert.Equal(0.0, ph, 3)
        d.ThetaPhi2BetaPhi(30, 0, beta, azi)
        Assert.Equal(0.0, beta, 4)
        ' At the specular direction itself the azimuth has no reference and must not be NaN.
        Assert.False(Double.IsNaN(azi))
        ' At the specular direction beta is 0, so A/(B + β^g) = 1/0.1 = 10.
        Assert.Equal(10.0, d.GetBSDFbyABg(1, 0.1, 2, 30, 0), 2)
        ' Out to beta/azimuth and back, one direction in each quadrant, at normal, near-normal and
        ' oblique incidence.
        For Each inc In {0.0, 0.01, 30.0}
            d = New clsBSDFDistribute("BSDF", inc, 0)
            For Each p In {40.0, 120.0, 210.0, 300.0}
                d.ThetaPhi2BetaPhi(50, p, beta, azi)
                d.BetaPhi2ThetaPhi(beta, azi, th, ph)
                ' Each angle must come back to within one decimal.
                Assert.Equal(50.0, th, 1) : Assert.Equal(p, ph, 1)
            Next
        Next
        ' a constant BSDF of 1/π on theta/phi axes integrates to 1
        d = New clsBSDFDistribute("BSDF", 0, 0)
        Dim t(,) As Double = {{1 / Math.PI, 1 / Math.PI}, {1 / Math.PI, 1 / Math.PI}}
        d.SetData(clsBSDFDistribute.CreationModes.ThetaPhi, {0.0, 90.0}, {0.0, 360.0}, t, 31, 91, 20, 36)
        ' (1/π)·cosθ integrated over the hemisphere is 1.
        Assert.Equal(1.0, d.IntegratedVal, 2)
        Assert.Equal(1 / Math.PI, d.BSDFTable(0, 0), 4)
        ' three phi samples are read as a symmetric table
        t = New Double(,) {{1 / Math.PI, 1 / Math.PI, 1 / Math.PI}, {1 / Math.PI, 1 / Math.PI, 1 / Math.PI}}
        d.SetData(clsBSDFDistribute.CreationModes.ThetaPhi, {0.0, 90.0}, {0.0, 180.0, 360.0}, t, 31, 91, 20, 36)
        Assert.Equal(1 / Math.PI, d.BSDFTable(0, 0), 4)
    End Sub
End Class

Public Class MathToolGeometryTests
    <Fact>
    Public Sub VectorRotationsCompareWithinTolerance()
        Dim tm As New cTransformMatrix
        ' A 90-degree turn about +z, given by an axis of length 2, takes x to y.
        tm.Rotate(90, New struVector(0, 0, 2))
        Assert.True(struVector.UnitX.Transform(tm) = struVector.UnitY)
        ' = compares within a tolerance, and 0.001 lies outside it.
        Assert.False(New struVector(1, 0.001, 0) = struVector.UnitX)
        Dim t2 As New cTransformMatrix
        ' -90 degrees about x sends +y to -z.
        t2.RotateX(-90)
        Assert.True(struVector.IsAntiParallel(struVector.UnitY.Transform(t2), struVector.UnitZ))
        Assert.True(struVector.Cross(struVector.UnitZ, struVector.UnitX) = struVector.UnitY)
        Dim v As New struVector(1, 0, 0)
        v.RotateVecArAxis(struVector.UnitZ, -90)
        ' -90 degrees about z sends +x to -y, which is π/2 from x.
        Assert.True(v = -1.0 * struVector.UnitY)
        Assert.Equal(Math.PI / 2, v.Angle(struVector.UnitX), 9)
    End Sub

    <Fact>
    Public Sub PointRotateAndTextRoundTripUnderCommaCulture()
        Dim old = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Dim p As struPoint = New struPoint(1.5, 0).Rotate(90)
            ' cos 90° leaves a tiny residue in X, hence the rounding. The text uses a point even
            ' under de-DE.
            Assert.Equal("(0,1.5)", New struPoint(Math.Round(p.X, 9), p.Y).ToString())
            GeneralTool.USformatchk = False
            ' With the flag off, the point-decimal text still reads as -2.25 under de-DE.
            Assert.Equal(-2.25, GeneralTool._CDbl("-2.25"))
        Finally
            ' USformatchk is shared state, so it is set back to True for other tests.
            GeneralTool.USformatchk = True
            Thread.CurrentThread.CurrentCulture = old
        End Try
        Assert.True(struPoint.IsParallel(New struPoint(2, 2), New struPoint(1, 1)))
        ' IsParallel is true only for the same direction, not the opposite one.
        Assert.False(struPoint.IsParallel(New struPoint(2, 2), New struPoint(-1, -1)))
    End Sub

    <Fact>
    Public Sub SegmentIntersection()
        Dim p As PointF
        Assert.True(LineLineIntersection(New PointF(0, 0), New PointF(2, 2), New PointF(0, 2), New PointF(2, 0), p))
        Assert.Equal(New PointF(1, 1), p)
        ' The lines meet at (1,1), which lies beyond the end (0.5,1.5) of the second segment.
        Assert.False(LineLineIntersection(New PointF(0, 0), New PointF(1, 1), New PointF(0, 2), New PointF(0.5, 1.5), p))
    End Sub

    <Fact>
    Public Sub BinaryCloneKeepsVectorsAndIncidence()
        Dim d As New clsBSDFDistribute("BSDF", 40, 90)
        Dim f As New BinaryFormatter, ms As New MemoryStream
        f.Serialize(ms, New Object() {d, New struPoint(1, 2), New struVector(1, 2, 3)})
        ms.Position = 0
        Dim o() As Object = CType(f.Deserialize(ms), Object())
        Dim th, ph As Double
        ' Beta 0 maps back to the incidence (40, 90), so it survives the serialisation round trip.
        CType(o(0), clsBSDFDistribute).BetaPhi2ThetaPhi(0, 0, th, ph)
        Assert.Equal(40.0, th, 1)
        Assert.Equal(90.0, ph, 1)
        Assert.Equal(2.0, CType(o(1), struPoint).Y)
        Assert.True(CType(o(2), struVector) = New struVector(1, 2, 3))
    End Sub
End Class
