''' <summary>
''' Holds a complex-coefficient polynomial in C, where C(i) is the coefficient of x^i, and finds its
''' roots with Laguerre's method.
''' </summary>
Public Class clsPolynomial

    ' ****************************************************************************
    '
    ' Real coefficient pollynomial Rootfind function.
    ' Is widely used in mathematics,science and engineering.
    ' Solutions are complex numbers.(epecially the conjugate complex
    ' roots are very common in phsical and electrical problems.)
    ' The method is found in <<Numertical Recepies in C 2nd>> by Press W.H.。
    ' This code only shows the Main logic ,many tools are realized in other VB class.
    ' see tools.
    ' 
    ' *************************************************************************

    Public C() As struComplex      'Index from 0 to mHTerm
    Dim mLength As Integer      'Means the highest term ,NOT number of terms.
    ' e.g. x^3+1 mlength=3 but the real terms number is 2.

    Public Sub New(ByVal HTerm As Integer)

        ReDim C(HTerm)
        mLength = HTerm

    End Sub
    ''' <summary>
    ''' Coei must have at least HTerm+1 elements; only indexes 0 to HTerm are copied, and any extra
    ''' entries are ignored.
    ''' </summary>
    Public Sub New(ByVal HTerm As Integer, ByVal Coei() As struComplex)

        ReDim C(HTerm)
        For i As Integer = 0 To HTerm
            C(i) = Coei(i)
        Next
        mLength = HTerm

    End Sub


    Public Property Length() As Integer
        Get
            Return mLength
        End Get
        Set(ByVal value As Integer)
            ' ReDim Preserve keeps the existing coefficients. Raising Length adds new high-order
            ' entries; lowering it drops the highest coefficients.
            ReDim Preserve C(value)
            mLength = value
        End Set
    End Property

    Default Public Property exp(ByVal index As Integer) As struComplex
        Get
            Return C(index)
        End Get
        Set(ByVal value As MathTool.struComplex)
            C(index) = value
        End Set
    End Property


    ''' <summary>
    ''' Runs Laguerre iteration from x0 on C. The result comes back through Return when |p| falls to
    ''' roundoff level or the step no longer changes x0.
    ''' </summary>
    Public Function FindRoot(ByVal x0 As struComplex, _
            ByRef its As Integer) As struComplex
        'Return the structure of one root (always a complex number)
        ' its Returns the number of iterations taken.

        Dim iter, j As Integer
        'MAXIT is the maximum allowed number of iterations. EPS is the estimated
        'fractional roundoff error used in the convergence test.

        Dim eps As Double = 0.0000000001
        Dim p, df, d2f, dx, x, grad, grad2, hess, sq, gp, gm As struComplex
        Dim abx, abp, abm, err As Double
        Dim deg As Object
        Dim MR As Integer = 8
        Dim MT As Integer = 10
        Dim MAXIT As Integer
        ' MAXIT = 8 * 10 = 80. Every 10th pass takes a fractional step with frac(iter/10), which
        ' uses frac(1) to frac(8), so frac(0) is never read.
        MAXIT = MR * MT

        'Incremental factors for successive reduction
        Dim frac() As Double = New Double() {0.0, 0.5, 0.25, 0.75, 0.13, 0.38, 0.62, 0.88, 1.0}

        ' The degree comes from the bound of C, so it follows Length and any direct assignment to
        ' the public C array.
        deg = UBound(C, 1)

        For iter = 1 To MAXIT 'Laguerre iteration loop.
            its = iter

            p = C(deg)

            err = p.Abs
            df = New struComplex(0, 0)
            d2f = New struComplex(0, 0)

            'Horner
            abx = x0.Abs
            ' One Horner pass evaluates p, its first derivative (df) and half its second
            ' derivative (d2f). That halving is why hess multiplies d2f by 2.
            For j = deg - 1 To 0 Step -1
                d2f = x0 * d2f + df
                df = x0 * df + p
                p = x0 * p + C(j)
                ' err accumulates a bound on the rounding error in p. After scaling by eps, a p at
                ' or below it counts as zero.
                err = p.Abs + abx * err
            Next j
            err = err * eps

            If (p.Abs <= err) Then
                Return x0
            End If
            grad = df / p
            grad2 = grad * grad
            hess = grad2 - 2 * d2f / p

            sq = struComplex.Sqrt((deg - 1) * (deg * hess - grad2))

            gp = grad + sq
            gm = grad - sq
            abp = gp.Abs()
            abm = gm.Abs()

            ' The denominator with the larger magnitude is kept, so dx = deg / gp is the shorter
            ' of the two candidate steps.
            If (abp < abm) Then gp = gm

            If (System.Math.Max(abp, abm) > 0) Then
                dx = CDbl(deg) / gp
            Else
                'Prevent df goes infinitely large
                dx = struComplex.Polar(1 + abx, iter)
            End If
            x = x0 - dx
            ' If subtracting dx leaves x0 unchanged, the step is below double precision and
            ' further passes cannot move it.
            If (struComplex.Equal(x0, x)) Then
                Return x0
            End If

            ' Passes 10, 20, ..., 80 take only a fraction of dx, which breaks the limit cycles a
            ' plain Laguerre step can fall into.
            If (iter Mod MT <> 0) Then
                'Standard Laguerre step.
                x0 = x
            Else
                'Every so many steps ,take a  fractional reduction step.
                x0 = x0 - frac(CInt(iter / MT)) * dx
            End If
        Next iter
        Return x0

    End Function

    ''' <summary>
    ''' roots needs at least mHigh elements, and it is filled from the highest index down. Each root
    ''' found is divided out of a working copy, so C itself is left unchanged.
    ''' </summary>
    Public Overloads Sub FindRoots(ByVal roots() As struComplex, ByVal NeedPolish As Boolean)
        'Fill roots with the struComplex solutions.
        Dim i, j, its, mLow, mHigh As Integer
        Dim TINY As Double = 0.0000000001
        Dim x, NextCoef, SwapVal As struComplex
        Dim a() As struComplex

        mHigh = UBound(C, 1)
        ReDim a(UBound(C, 1))
        For j = 0 To mHigh
            a(j) = C(j)
        Next j

        For j = mHigh - 1 To 0 Step -1
            ' Each deflated polynomial is searched starting from the origin.
            x = New struComplex(0, 0)
            ' The shared FindRoot takes its degree from UBound, so this copy must hold exactly j+2
            ' coefficients, the current deflated polynomial of degree j+1.
            Dim temp(j + 1) As struComplex
            For mLow = 0 To j + 1
                temp(mLow) = a(mLow)
            Next
            FindRoot(temp, x, its)
            ' An imaginary part within 2e-10 of the real magnitude is treated as roundoff. For
            ' example, 3 + 4e-10i gives 4e-10 <= 6e-10 and becomes the real value 3.
            If (Math.Abs(x.Image) <= 2.0# * TINY * Math.Abs(x.Real)) Then
                x = New struComplex(x.Real, 0)
            End If

            roots(j) = x
            NextCoef = a(j + 1)

            ' Synthetic division by (x - root) leaves the quotient in a(0..j). The final NextCoef
            ' is the remainder and is discarded.
            For mLow = j To 0 Step -1
                SwapVal = a(mLow)
                a(mLow) = NextCoef
                NextCoef = x * NextCoef + SwapVal
            Next

        Next

        ' Polishing reruns each root against the full undeflated C, which removes error built up
        ' through successive deflations.
        If NeedPolish Then

            For i = 0 To mHigh - 1
                roots(i) = Me.FindRoot(roots(i), its)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Same iteration as the instance FindRoot, but it works on a() and updates x0 in place. If all
    ''' 80 passes run, x0 keeps the last iterate.
    ''' </summary>
    Public Shared Sub FindRoot(ByVal a() As struComplex, ByRef x0 As struComplex, ByRef its As Integer)


        Dim iter, j As Integer
        'MAXIT is the maximum allowed number of iterations. EPS is the estimated
        'fractional roundoff error used in the convergence test.

        Dim eps As Double = 0.0000000001
        Dim p, df, d2f, dx, x, grad, grad2, hess, sq, gp, gm As struComplex
        Dim abx, abp, abm, err As Double
        Dim deg As Object
        Dim MR As Integer = 8
        Dim MT As Integer = 10
        Dim MAXIT As Integer
        MAXIT = MR * MT

        'Incremental factors for successive reduction
        Dim frac() As Double = New Double() {0.0, 0.5, 0.25, 0.75, 0.13, 0.38, 0.62, 0.88, 1.0}

        ' The caller must size a to exactly degree+1 elements, because any trailing entry raises
        ' the degree.
        deg = UBound(a, 1)

        For iter = 1 To MAXIT 'Laguerre iteration loop.
            its = iter

            p = a(deg)

            err = p.Abs
            df = New struComplex(0, 0)
            d2f = New struComplex(0, 0)

            'Horner
            abx = x0.Abs
            For j = deg - 1 To 0 Step -1
                d2f = x0 * d2f + df
                df = x0 * df + p
                p = x0 * p + a(j)
                err = p.Abs + abx * err
            Next j
            err = err * eps

            If (p.Abs <= err) Then
                Exit Sub
            End If
            grad = df / p
            grad2 = grad * grad
            hess = grad2 - 2 * d2f / p

            sq = struComplex.Sqrt((deg - 1) * (deg * hess - grad2))

            gp = grad + sq
            gm = grad - sq
            abp = gp.Abs()
            abm = gm.Abs()

            If (abp < abm) Then gp = gm

            If (System.Math.Max(abp, abm) > 0) Then
                dx = CDbl(deg) / gp
            Else
                'Prevent df goes infinitely large
                dx = struComplex.Polar(1 + abx, iter)
            End If
            x = x0 - dx
            If (struComplex.Equal(x0, x)) Then
                Exit Sub
            End If

            If (iter Mod MT <> 0) Then
                'Standard Laguerre step.
                x0 = x
            Else
                'Every so many steps ,take a  fractional reduction step.
                x0 = x0 - frac(CInt(iter / MT)) * dx
            End If
        Next iter

    End Sub

End Class
