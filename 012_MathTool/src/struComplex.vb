''' <summary>
''' A value type, so assignment copies it. The default value is 0 + 0i. Image holds the imaginary
''' part.
''' </summary>
Public Structure struComplex
    ''' <summary>
    ''' Real and Image are public, writable fields and hold the whole state, so code outside the
    ''' structure can change either part in place.
    ''' </summary>
    Public Real As Double
    Public Image As Double
#Region "Define the function of mathematical operator"
    Public Shared Operator +(ByVal C1 As struComplex, ByVal C2 As struComplex) As struComplex
        ' Each operator builds a fresh result from the default 0 + 0i and sets both parts, so
        ' neither operand is modified.
        Dim Result As New struComplex()
        Result.Real = C1.Real + C2.Real
        Result.Image = C1.Image + C2.Image

        Return Result
    End Operator
    ''' <summary>
    ''' Adding a real number changes only the real part, so 2 + (1+3i) = 3 + 3i. The imaginary part
    ''' is copied unchanged.
    ''' </summary>
    Public Shared Operator +(ByVal DV As Double, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = DV + C2.Real
        Result.Image = C2.Image

        Return Result
    End Operator
    Public Shared Operator +(ByVal C1 As struComplex, ByVal DV As Double) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real + DV
        Result.Image = C1.Image

        Return Result
    End Operator
    ''' <summary>
    ''' The Integer overloads mirror the Double ones, and the Integer operand widens to Double.
    ''' </summary>
    Public Shared Operator +(ByVal IV As Integer, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = IV + C2.Real
        Result.Image = C2.Image

        Return Result
    End Operator
    Public Shared Operator +(ByVal C1 As struComplex, ByVal IV As Integer) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real + IV
        Result.Image = C1.Image

        Return Result
    End Operator
    ''' <summary>
    ''' Subtraction works part by part: (5+2i) - (1+3i) = 4 - 1i.
    ''' </summary>
    Public Shared Operator -(ByVal C1 As struComplex, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real - C2.Real
        Result.Image = C1.Image - C2.Image

        Return Result

    End Operator
    ''' <summary>
    ''' With the real number on the left, the complex operand's imaginary part is negated too, so 2
    ''' - (1+3i) = 1 - 3i. Unlike addition, operand order changes the result here.
    ''' </summary>
    Public Shared Operator -(ByVal DV As Double, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = DV - C2.Real
        Result.Image = -1 * C2.Image

        Return Result
    End Operator
    ''' <summary>
    ''' With the real number on the right, only the real part moves: (1+3i) - 2 = -1 + 3i.
    ''' </summary>
    Public Shared Operator -(ByVal C1 As struComplex, ByVal DV As Double) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real - DV
        Result.Image = C1.Image

        Return Result
    End Operator
    Public Shared Operator -(ByVal IV As Integer, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = IV - C2.Real
        Result.Image = -1 * C2.Image

        Return Result
    End Operator
    Public Shared Operator -(ByVal C1 As struComplex, ByVal IV As Integer) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real - IV
        Result.Image = C1.Image

        Return Result
    End Operator
    ''' <summary>
    ''' (1+2i)(3+4i) = (3 - 8) + (6 + 4)i = -5 + 10i.
    ''' </summary>
    Public Shared Operator *(ByVal C1 As struComplex, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        ' The imaginary parts' product is subtracted because i * i = -1.
        Result.Real = C1.Real * C2.Real - C1.Image * C2.Image
        Result.Image = C1.Image * C2.Real + C2.Image * C1.Real

        Return Result

    End Operator
    ''' <summary>
    ''' Scaling by a real number multiplies both parts, so 2 * (1+3i) = 2 + 6i.
    ''' </summary>
    Public Shared Operator *(ByVal DV As Double, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = DV * C2.Real
        Result.Image = DV * C2.Image

        Return Result
    End Operator
    Public Shared Operator *(ByVal C1 As struComplex, ByVal DV As Double) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real * DV
        Result.Image = C1.Image * DV

        Return Result
    End Operator
    Public Shared Operator *(ByVal IV As Integer, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = IV * C2.Real
        Result.Image = IV * C2.Image

        Return Result
    End Operator
    Public Shared Operator *(ByVal C1 As struComplex, ByVal IV As Integer) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real * IV
        Result.Image = C1.Image * IV

        Return Result
    End Operator
    ''' <summary>
    ''' Multiplies by the conjugate over the squared magnitude: (1+2i)/(3+4i) = (11+2i)/25 = 0.44 +
    ''' 0.08i. A zero divisor gives NaN or Infinity, not an exception.
    ''' </summary>
    Public Shared Operator /(ByVal C1 As struComplex, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        ' The * and / operators have equal precedence and run left to right. The complex product
        ' with the conjugate is formed first, then the complex / Double overload divides both
        ' parts by Norm2.
        Result = C1 * C2.Conjugate / C2.Norm2
        Return Result
    End Operator
    Public Shared Operator /(ByVal DV As Double, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        ' This uses the Double * complex overload, then complex / Double, so 1 / (3+4i) = (3-4i) /
        ' 25 = 0.12 - 0.16i.
        Result = DV * C2.Conjugate / C2.Norm2
        Return Result
    End Operator
    Public Shared Operator /(ByVal C1 As struComplex, ByVal DV As Double) As struComplex
        Dim Result As New struComplex()
        ' Each part is divided on its own, so DV = 0 gives Infinity or NaN parts rather than an
        ' exception.
        Result.Real = C1.Real / DV
        Result.Image = C1.Image / DV

        Return Result
    End Operator
    Public Shared Operator /(ByVal IV As Integer, ByVal C2 As struComplex) As struComplex
        Dim Result As New struComplex()
        ' CDbl makes the Double * overload apply instead of the Integer one, and both give the
        ' same result.
        Result = CDbl(IV) * C2.Conjugate / C2.Norm2
        Return Result
    End Operator
    ''' <summary>
    ''' In Visual Basic, / is always floating-point division, so IV = 0 gives Infinity or NaN, not
    ''' DivideByZeroException.
    ''' </summary>
    Public Shared Operator /(ByVal C1 As struComplex, ByVal IV As Integer) As struComplex
        Dim Result As New struComplex()
        Result.Real = C1.Real / IV
        Result.Image = C1.Image / IV

        Return Result
    End Operator

#End Region
#Region "Define the operation of mathematical calculation"
    ''' <summary>
    ''' phi is in radians.
    ''' </summary>
    Public Shared Function Polar(ByVal r As Double, ByVal phi As Double) As struComplex
        Dim Result As New struComplex()
        ' Polar form is converted to rectangular. r = 2 and phi = pi/2 give about 0 + 2i, because
        ' Cos(pi/2) is a tiny nonzero number. A negative r points the opposite way.
        Result.Real = r * System.Math.Cos(phi)
        Result.Image = r * System.Math.Sin(phi)
        Return Result
    End Function
    Public Function Norm() As Double
        ' Norm and Abs, in both their instance and shared forms, compute the same magnitude, so 3
        ' + 4i gives 5. Squaring through Pow overflows to Infinity when a part exceeds about
        ' 1e154, even if the true magnitude would fit.
        Return System.Math.Sqrt(System.Math.Pow(Real, 2) + System.Math.Pow(Image, 2))
    End Function
    Public Shared Function Norm(ByVal C As struComplex) As Double
        Return System.Math.Sqrt(System.Math.Pow(C.Real, 2) + System.Math.Pow(C.Image, 2))
    End Function
    Public Function Abs() As Double
        Return System.Math.Sqrt(System.Math.Pow(Real, 2) + System.Math.Pow(Image, 2))
    End Function
    Public Shared Function Abs(ByVal C As struComplex) As Double
        Return System.Math.Sqrt(System.Math.Pow(C.Real, 2) + System.Math.Pow(C.Image, 2))
    End Function
    ''' <summary>
    ''' The squared magnitude, which skips the square root and the rounding it adds.
    ''' </summary>
    Private Function Norm2() As Double
        ' Only the three operators with a complex divisor call this. A 0 + 0i divisor makes it 0,
        ' which produces the NaN or Infinity result.
        Return System.Math.Pow(Real, 2) + System.Math.Pow(Image, 2)
    End Function
    Public Function Conjugate() As struComplex
        Dim Result As New struComplex()
        Result.Real = Real
        ' Negating Image reflects the value across the real axis, so 3+4i becomes 3-4i.
        ' Multiplying a value by its conjugate gives Norm2, here 25 + 0i.
        Result.Image = -1 * Image

        Return Result
    End Function
    Public Shared Function Conjugate(ByVal C As struComplex) As struComplex
        Dim Result As New struComplex()
        Result.Real = C.Real
        Result.Image = -1 * C.Image
        Return Result
    End Function
#End Region


    ''' <summary>
    ''' The structure still has its implicit parameterless form, which gives 0 + 0i, while New(3, 4)
    ''' gives 3 + 4i.
    ''' </summary>
    Public Sub New(ByVal R As Double, ByVal I As Double)
        Real = R
        Image = I
    End Sub


    ''' <summary>
    ''' Principal root. Atan2 lies in (-pi, pi], so the halved angle gives a real part &gt;= 0.
    ''' Example: -4 gives about 1.2e-16 + 2i, not an exact 0 real part.
    ''' </summary>
    Public Shared Function Sqrt(ByVal C As struComplex) As struComplex

        Dim Result As struComplex

        ' Inside this function the local Norm hides the method name, so the magnitude is read once
        ' here and used below.
        Dim Norm As Double = C.Norm()
        ' Atan2 takes the imaginary part first. For 0 + 0i it returns 0, so the square root comes
        ' out as 0 + 0i.
        Dim atan As Double = System.Math.Atan2(C.Image, C.Real)

        ' The result takes the square root of the magnitude and half the angle. For 3 + 4i, the
        ' magnitude 5 and angle of about 0.9273 become sqrt(5) at about 0.4636, which is about 2 +
        ' 1i.
        Result = Polar(System.Math.Sqrt(Norm), atan / 2)

        Return Result
    End Function

    ''' <summary>
    ''' Exact comparison with no tolerance. A NaN component is never equal.
    ''' </summary>
    Public Shared Function Equal(ByVal C1 As struComplex, ByVal C2 As struComplex) As Boolean
        ' And evaluates both comparisons, unlike AndAlso, but the result is the same. A part of -0
        ' compares equal to 0.
        If (C1.Real = C2.Real And C1.Image = C2.Image) Then
            Return True
        Else
            Return False
        End If
    End Function

End Structure
