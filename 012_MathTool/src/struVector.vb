''' <summary>
''' A 3-D vector. A value type, so assignment copies it. = and &lt;&gt; compare each component
''' within Tolerance, so vectors built by rotations match the unit axes. Angles are in radians,
''' except the rotation angles, which are in degrees.
''' </summary>
<Serializable()>
Public Structure struVector
    Public X As Double
    Public Y As Double
    Public Z As Double

    Public Const Tolerance As Double = 0.000001

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub
    Public Sub New(ByVal m As clsMatrix1D)
        X = m.Expression(0)
        Y = m.Expression(1)
        Z = m.Expression(2)
    End Sub

    Public Shared Operator +(ByVal a As struVector, ByVal b As struVector) As struVector
        Return New struVector(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator
    Public Shared Operator -(ByVal a As struVector, ByVal b As struVector) As struVector
        Return New struVector(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator
    Public Shared Operator *(ByVal k As Double, ByVal a As struVector) As struVector
        Return New struVector(k * a.X, k * a.Y, k * a.Z)
    End Operator
    Public Shared Operator *(ByVal a As struVector, ByVal k As Double) As struVector
        Return k * a
    End Operator
    ''' <summary>Dot product.</summary>
    Public Shared Operator *(ByVal a As struVector, ByVal b As struVector) As Double
        Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
    End Operator
    Public Shared Operator /(ByVal a As struVector, ByVal k As Double) As struVector
        Return New struVector(a.X / k, a.Y / k, a.Z / k)
    End Operator
    Public Shared Operator =(ByVal a As struVector, ByVal b As struVector) As Boolean
        Return Math.Abs(a.X - b.X) < Tolerance AndAlso Math.Abs(a.Y - b.Y) < Tolerance AndAlso Math.Abs(a.Z - b.Z) < Tolerance
    End Operator
    Public Shared Operator <>(ByVal a As struVector, ByVal b As struVector) As Boolean
        Return Not (a = b)
    End Operator

    Public Function Length() As Double
        Return Math.Sqrt(X * X + Y * Y + Z * Z)
    End Function
    Public Shared Function Length(ByVal v As struVector) As Double
        Return v.Length()
    End Function
    ''' <summary>Scales Me to unit length; a zero vector stays zero.</summary>
    Public Sub Normalize()
        Dim l As Double = Length()
        If l > 0 Then
            X /= l
            Y /= l
            Z /= l
        End If
    End Sub

    ''' <summary>Unsigned angle between a and b in radians, 0..π; 0 when either has no length.</summary>
    Public Shared Function Angle(ByVal a As struVector, ByVal b As struVector) As Double
        Dim c As Double = (a * b) / (a.Length() * b.Length())
        If Double.IsNaN(c) Then Return 0
        If c > 1 Then c = 1
        If c < -1 Then c = -1
        Return Math.Acos(c)
    End Function
    Public Function Angle(ByVal b As struVector) As Double
        Return Angle(Me, b)
    End Function

    Public Shared Function Cross(ByVal a As struVector, ByVal b As struVector) As struVector
        Return New struVector(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
    End Function

    Public Shared ReadOnly Property UnitX As struVector
        Get
            Return New struVector(1, 0, 0)
        End Get
    End Property
    Public Shared ReadOnly Property UnitY As struVector
        Get
            Return New struVector(0, 1, 0)
        End Get
    End Property
    Public Shared ReadOnly Property UnitZ As struVector
        Get
            Return New struVector(0, 0, 1)
        End Get
    End Property

    ''' <summary>Same direction within Tolerance; False when either vector is zero.</summary>
    Public Shared Function IsParallel(ByVal a As struVector, ByVal b As struVector) As Boolean
        Dim la As Double = a.Length(), lb As Double = b.Length()
        If la = 0 OrElse lb = 0 Then Return False
        Return (a / la) = (b / lb)
    End Function
    ''' <summary>Opposite direction within Tolerance; False when either vector is zero.</summary>
    Public Shared Function IsAntiParallel(ByVal a As struVector, ByVal b As struVector) As Boolean
        Return IsParallel(a, -1.0 * b)
    End Function

    ''' <summary>Returns the vector turned by the rotation held in tm.</summary>
    Public Function Transform(ByVal tm As cTransformMatrix) As struVector
        Return tm.Apply(Me)
    End Function
    ''' <summary>Turns Me right-handedly about axis by angle degrees.</summary>
    Public Sub RotateVecArAxis(ByVal axis As struVector, ByVal angle As Double)
        Dim tm As New cTransformMatrix
        tm.Rotate(angle, axis)
        Dim r As struVector = tm.Apply(Me)
        X = r.X
        Y = r.Y
        Z = r.Z
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", X, Y, Z)
    End Function
End Structure
