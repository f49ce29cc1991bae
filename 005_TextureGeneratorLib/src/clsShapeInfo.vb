''' <summary>
''' Describes a bump or hole as either a spherical cap, set by sphere radius and cap height, or a
''' thin cone, and works out the circular footprint that shape leaves on a surface. ProjectedRadius
''' turns radius and height into the footprint radius, and both Area members square it, so changing
''' that property changes every area result. The inverse helpers solve the cap-area formula the
''' other way, giving the height or radius that yields a requested footprint area. Clone returns an
''' independent copy.
''' </summary>
<Serializable()> _
Public Class clsShapeInfo
    Public Enum ShapeTypes
        Sphere = 1
        ThinCone = 2
    End Enum

    Public Enum BumpSigns
        Bump = 1
        Hole = -1
    End Enum

    ''' <summary>
    ''' With these defaults, radius and height are both zero, so ProjectedRadius and Area return 0
    ''' until the properties are set.
    ''' </summary>
    Private mShapeType As ShapeTypes = ShapeTypes.Sphere
    Private mRadius As Double = 0
    Private mHeight As Double = 0
    Private mBumpSign As BumpSigns = BumpSigns.Bump

    Public Property ShapeType() As ShapeTypes
        Get
            Return mShapeType
        End Get
        Set(ByVal value As ShapeTypes)
            mShapeType = value
        End Set
    End Property

    Public Property Radius() As Double
        Get
            Return mRadius
        End Get
        Set(ByVal value As Double)
            mRadius = value
        End Set
    End Property

    Public Property Height() As Double
        Get
            Return mHeight
        End Get
        Set(ByVal value As Double)
            mHeight = value
        End Set
    End Property

    Public Property BumpSign() As BumpSigns
        Get
            Return mBumpSign
        End Get
        Set(ByVal value As BumpSigns)
            mBumpSign = value
        End Set
    End Property

    Public ReadOnly Property ProjectedRadius() As Double
        Get
            ' There is no Case Else, so any other enum value falls through and the property
            ' returns the Double default of 0.
            Select Case ShapeType
                Case Is = ShapeTypes.Sphere
                    ' A cap taller than the radius is more than a hemisphere, so its widest circle
                    ' is the full sphere radius.
                    If Me.mHeight > Me.mRadius Then
                        Return Me.mRadius
                    Else
                        ' This is the chord half-width at depth h, sqrt(2Rh - h²); for R=5 and h=2
                        ' it is sqrt(25 - 9) = 4.
                        Return System.Math.Sqrt _
                            (System.Math.Pow(Me.mRadius, 2) - System.Math.Pow(Me.mRadius - Me.mHeight, 2))
                    End If
                Case Is = ShapeTypes.ThinCone
                    Return Me.mRadius
            End Select
        End Get
    End Property

    ''' <summary>
    ''' This gives the same result as the instance Area for both shapes, because a thin cone's
    ''' ProjectedRadius is its Radius.
    ''' </summary>
    Public Shared Function Area(ByVal ShapeInfo As clsShapeInfo) As Double
        Select Case ShapeInfo.ShapeType
            Case Is = ShapeTypes.Sphere
                Dim Radius As Double = ShapeInfo.ProjectedRadius
                Return Math.PI * (Radius ^ 2)
            Case Is = ShapeTypes.ThinCone
                Return Math.PI * Math.Pow(ShapeInfo.ProjectedRadius, 2)
            Case Else
                Return 0
        End Select
    End Function

    Public Function Area() As Double
        Select Case mShapeType
            Case Is = ShapeTypes.Sphere
                Dim Radius As Double = ProjectedRadius
                Return Math.PI * (Radius ^ 2)
            Case Is = ShapeTypes.ThinCone
                Return Math.PI * (Me.mRadius ^ 2)
            Case Else
                Return 0
        End Select
    End Function

    Public Function HeightWithSpecifiedArea(ByVal Area As Double) As Double
        ' Only spheres are handled; for a thin cone the function falls through and returns 0.
        Select Case Me.mShapeType
            Case Is = ShapeTypes.Sphere
                ' An area above πR² is wider than any cap can be, so the hemisphere height R is
                ' returned.
                If Math.Pow(Me.mRadius, 2) - (Area / Math.PI) < 0 Then
                    Return mRadius
                End If
                Dim h As Double
                ' Solves π(2Rh - h^2) = A to get h = R ± sqrt(R^2 - A/π). For R=5 and A=16π the
                ' roots are 2 and 8, and only 2 is within [0, R].
                Dim h1 As Double = Me.mRadius - Math.Sqrt(Math.Pow(Me.mRadius, 2) - (Area / Math.PI))
                Dim h2 As Double = Me.mRadius + Math.Sqrt(Math.Pow(Me.mRadius, 2) - (Area / Math.PI))
                ' h2 is within [0, R] only when the root term is zero, that is when A = πR², and
                ' then both roots equal R.
                If h1 >= 0 And h1 <= Me.mRadius And h2 >= 0 And h2 <= Me.mRadius Then
                    h = Math.Max(h1, h2)
                ElseIf h1 >= 0 And h1 <= Me.mRadius Then
                    h = h1
                ElseIf h2 >= 0 And h2 <= Me.mRadius Then
                    h = h2
                Else
                    ' This is reached only for a negative area, where the root term exceeds R and
                    ' h1 drops below 0.
                    h = 0
                End If
                Return h
        End Select
    End Function

    Public Function HeightWithSpecifiedArea(ByVal Area As Double, _
        ByVal MaxValue As Double, ByVal MinValue As Double) As Double
        Select Case Me.mShapeType
            Case Is = ShapeTypes.Sphere
                Dim h, HeightTemp1, HeightTemp2 As Double
                ' An area of πR² or more clamps the root term to zero, so both candidate heights
                ' become R.
                If Math.Pow(Me.mRadius, 2) - (Area / Math.PI) > 0 Then
                    h = Math.Sqrt(Math.Pow(Me.mRadius, 2) - (Area / Math.PI))
                Else
                    h = 0
                End If
                HeightTemp1 = Me.mRadius - h
                HeightTemp2 = Me.mRadius + h
                If HeightTemp1 >= MinValue And HeightTemp1 <= MaxValue _
                    And HeightTemp2 >= MinValue And HeightTemp2 <= MaxValue Then
                    Return Math.Max(HeightTemp1, HeightTemp2)
                ElseIf HeightTemp1 >= MinValue And HeightTemp1 <= MaxValue Then
                    Return HeightTemp1
                ElseIf HeightTemp2 >= MinValue And HeightTemp2 <= MaxValue Then
                    Return HeightTemp2
                Else
                    ' When neither root fits, the lower root is measured against MinValue and the
                    ' upper root against MaxValue, and the nearer bound is returned. For R=5,
                    ' A=16π, MinValue=3 and MaxValue=6, the roots 2 and 8 are 1 and 2 away, so 3
                    ' is returned.
                    Dim DeltaHeight1 As Double = Math.Abs(HeightTemp1 - MinValue)
                    Dim DeltaHeight2 As Double = Math.Abs(HeightTemp2 - MaxValue)
                    If DeltaHeight1 < DeltaHeight2 Then
                        Return MinValue
                    Else
                        Return MaxValue
                    End If
                End If
            Case Is = ShapeTypes.ThinCone
                Return 0
        End Select
    End Function

    Public Function RadiusWithSpecifiedArea(ByVal Area As Double) As Double
        Select Case Me.mShapeType
            Case Is = ShapeTypes.Sphere
                ' This inverts A = π(2Rh - h²); for h=2 and A=16π it gives (16 + 4) / 4 = 5. A
                ' zero height divides by zero and gives an infinite or NaN Double instead of
                ' throwing.
                Dim Radius As Double = (Area / Math.PI + Math.Pow(Me.mHeight, 2)) / (2 * Me.mHeight)
                ' A radius below the height would describe more than a hemisphere, so the result
                ' is clamped to the height. At that point the footprint radius equals the height.
                If Radius < Me.mHeight Then
                    Return Me.mHeight
                Else
                    Return Radius
                End If
            Case Is = ShapeTypes.ThinCone
                ' This inverts A = πr² for the cone's base radius.
                Return Math.Sqrt(Area / Math.PI)
        End Select
    End Function

    Public Function Clone() As clsShapeInfo
        'All fields are value types, so a member-wise copy is a full copy
        Return CType(Me.MemberwiseClone(), clsShapeInfo)
    End Function

End Class
