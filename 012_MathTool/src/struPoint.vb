''' <summary>
''' A 2-D point or vector. A value type, so assignment copies it. Angles are in radians, except
''' Rotate, which takes degrees. ToString gives "(x,y)" with "." decimals on any regional setting.
''' </summary>
<Serializable()>
Public Structure struPoint
    Public X As Double
    Public Y As Double

    Public Const Tolerance As Double = 0.000001

    Public Sub New(ByVal X As Double, ByVal Y As Double)
        Me.X = X
        Me.Y = Y
    End Sub
    Public Sub SetVec(ByVal X As Double, ByVal Y As Double)
        Me.X = X
        Me.Y = Y
    End Sub

    Public Shared Operator +(ByVal a As struPoint, ByVal b As struPoint) As struPoint
        Return New struPoint(a.X + b.X, a.Y + b.Y)
    End Operator
    Public Shared Operator -(ByVal a As struPoint, ByVal b As struPoint) As struPoint
        Return New struPoint(a.X - b.X, a.Y - b.Y)
    End Operator
    Public Shared Operator *(ByVal k As Double, ByVal a As struPoint) As struPoint
        Return New struPoint(k * a.X, k * a.Y)
    End Operator
    Public Shared Operator *(ByVal a As struPoint, ByVal k As Double) As struPoint
        Return k * a
    End Operator
    ''' <summary>Dot product.</summary>
    Public Shared Operator *(ByVal a As struPoint, ByVal b As struPoint) As Double
        Return a.X * b.X + a.Y * b.Y
    End Operator

    Public Function Length() As Double
        Return Math.Sqrt(X * X + Y * Y)
    End Function
    Public Shared Function Length(ByVal p As struPoint) As Double
        Return p.Length()
    End Function
    ''' <summary>Scales Me to unit length; a zero vector stays zero.</summary>
    Public Sub Normalize()
        Dim l As Double = Length()
        If l > 0 Then
            X /= l
            Y /= l
        End If
    End Sub
    Public Shared Function Normalize(ByVal p As struPoint) As struPoint
        p.Normalize()
        Return p
    End Function

    ''' <summary>Unsigned angle between a and b in radians, 0..π.</summary>
    Public Shared Function Angle(ByVal a As struPoint, ByVal b As struPoint) As Double
        Dim c As Double = (a * b) / (a.Length() * b.Length())
        If c > 1 Then c = 1
        If c < -1 Then c = -1
        Return Math.Acos(c)
    End Function
    Public Function Angle(ByVal b As struPoint) As Double
        Return Angle(Me, b)
    End Function

    ''' <summary>Same direction within Tolerance; False when either vector is zero.</summary>
    Public Shared Function IsParallel(ByVal a As struPoint, ByVal b As struPoint) As Boolean
        Dim la As Double = a.Length(), lb As Double = b.Length()
        If la = 0 OrElse lb = 0 Then Return False
        Return Math.Abs(a.X / la - b.X / lb) < Tolerance AndAlso Math.Abs(a.Y / la - b.Y / lb) < Tolerance
    End Function

    ''' <summary>A copy turned counter-clockwise by angle degrees.</summary>
    Public Function Rotate(ByVal angle As Double) As struPoint
        Dim r As Double = angle * Math.PI / 180
        Return New struPoint(X * Math.Cos(r) - Y * Math.Sin(r), X * Math.Sin(r) + Y * Math.Cos(r))
    End Function

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1})", X, Y)
    End Function
End Structure
