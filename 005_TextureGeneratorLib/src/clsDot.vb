''' <summary>
''' Represents one dot as a position plus a shape, with an empty flag and a cached projected radius
''' mRealR that the box tests read. Setting X, Y, ShapeInfo, Shape, Radius or Height marks the dot
''' non-empty, and Deleted copies its own value into that flag. Radius, Height and ShapeInfo refresh
''' mRealR from the shape when they change it. IsFullyInsideBox and IsPartiallyInsideBox shrink or
''' widen the box by mRealR, then hand the result to IsCenterInsideBox.
''' </summary>
<Serializable()> _
Public Class clsDot
    Private mShapeInfo As clsShapeInfo
    Private mXpos As Double
    Private mYpos As Double
    Private mDeleted As Boolean
    ''' <summary>
    ''' Stays 0 after the parameterless constructor until ShapeInfo, Radius or Height is set, so
    ''' until then the box tests treat the dot as a point.
    ''' </summary>
    Private mRealR As Double '-----actual projected radius to the plane
    Private mIsEmpty As Boolean
    Public Property X() As Double   '-----float position x
        Get
            Return mXpos
        End Get
        Set(ByVal tX As Double)
            mXpos = tX
            mIsEmpty = False
        End Set
    End Property

    Public Property Y() As Double   '-----float position y
        Get
            Return mYpos
        End Get
        Set(ByVal tY As Double)
            mYpos = tY
            mIsEmpty = False
        End Set
    End Property

    Public Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal value As Boolean)
            mDeleted = value
            ' Deleting marks the dot empty, and undeleting marks it non-empty again, whatever its
            ' position.
            mIsEmpty = mDeleted
        End Set
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return mIsEmpty
        End Get
    End Property

    Public Property ShapeInfo() As clsShapeInfo
        Get
            Return mShapeInfo
        End Get
        Set(ByVal NewShapeInfo As clsShapeInfo)
            '-----Use clone command to make a copy of the dot shape so change in the copy will not effect
            '-----the original copy
            mShapeInfo = NewShapeInfo.Clone
            mRealR = NewShapeInfo.ProjectedRadius
            mIsEmpty = False
        End Set
    End Property

    Public Property Shape() As clsShapeInfo.ShapeTypes
        Get
            Return mShapeInfo.ShapeType
        End Get
        Set(ByVal Value As clsShapeInfo.ShapeTypes)
            mShapeInfo.ShapeType = Value
            mIsEmpty = False
        End Set
    End Property

    Public Property Radius() As Double   '-----radius in pixels
        Get
            Return mShapeInfo.Radius
        End Get
        Set(ByVal Value As Double)
            ' mRealR has to be recomputed here so that later box tests use the new footprint.
            mShapeInfo.Radius = Value
            '-----Real radius
            mRealR = mShapeInfo.ProjectedRadius
            mIsEmpty = False
        End Set
    End Property

    Public Property Height() As Double
        Get
            Return mShapeInfo.Height
        End Get
        Set(ByVal Value As Double)
            mShapeInfo.Height = Value
            '-----Real radius
            mRealR = mShapeInfo.ProjectedRadius
            mIsEmpty = False
        End Set
    End Property

    Public Sub New()
        mIsEmpty = True
        mShapeInfo = New clsShapeInfo
        mShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.Sphere
        mDeleted = False
        mIsEmpty = True
    End Sub

    ''' <summary>
    ''' The order of the radius and height assignments matters only in that both come before
    ''' ProjectedRadius is read.
    ''' </summary>
    Public Sub New(ByVal Shape As clsShapeInfo.ShapeTypes, ByVal X As Double, ByVal Y As Double, _
                   ByVal R As Double, ByVal H As Double)
        mIsEmpty = True
        mShapeInfo = New clsShapeInfo
        mShapeInfo.ShapeType = Shape
        mShapeInfo.Radius = R
        mShapeInfo.Height = H
        mRealR = mShapeInfo.ProjectedRadius
        mXpos = X
        mYpos = Y
        mDeleted = False
        mIsEmpty = False
    End Sub

    Public Function IsFullyInsideBox(ByVal x1 As Double, ByVal y1 As Double, _
                                     ByVal x2 As Double, ByVal y2 As Double) _
                                     As Boolean
        '-----Shrink the range by mRealR
        Dim newX1, newX2, newY1, newY2 As Double
        ' For the box (0,0)-(10,4) with mRealR 3, x shrinks to 3..7 but y becomes 3..1. The check
        ' below then rejects it, because a dot wider than the box cannot fit.
        newX1 = Math.Min(x1, x2) + mRealR
        newX2 = Math.Max(x2, x1) - mRealR
        newY1 = Math.Min(y1, y2) + mRealR
        newY2 = Math.Max(y2, y1) - mRealR
        ' The range checks reject boxes that have collapsed after shrinking, and this happens
        ' before the center test runs.
        If newX1 <= newX2 AndAlso newY1 <= newY2 AndAlso IsCenterInsideBox(newX1, newY1, newX2, newY2) Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function IsPartiallyInsideBox(ByVal x1 As Double, _
                                         ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Boolean
        '-----Widen the range by mRealR
        Dim newX1, newX2, newY1, newY2 As Double
        ' For the box (0,0)-(10,10) with mRealR 2, the test box is -2..12. A center at (11,5)
        ' therefore counts as partially inside.
        newX1 = Math.Min(x1, x2) - mRealR
        newX2 = Math.Max(x2, x1) + mRealR
        newY1 = Math.Min(y1, y2) - mRealR
        newY2 = Math.Max(y2, y1) + mRealR
        If IsCenterInsideBox(newX1, newY1, newX2, newY2) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsCenterInsideBox(ByVal x1 As Double, ByVal y1 As Double, _
                                      ByVal x2 As Double, ByVal y2 As Double) As Boolean
        ' The bounds are inclusive, and the corners may be given in either order because of
        ' Min/Max.
        If mXpos >= Math.Min(x1, x2) AndAlso mXpos <= Math.Max(x2, x1) AndAlso _
            mYpos >= Math.Min(y1, y2) AndAlso mYpos <= Math.Max(y2, y1) Then
            Return True
        Else
            Return False
        End If
    End Function

    '-----Make a deep copy of the dot
    Public Function Clone() As clsDot
        ' MemberwiseClone copies position, flags and mRealR. Only the shape reference is then
        ' replaced with the result of its Clone, so the copy does not hold the same reference as
        ' the original.
        Dim copy As clsDot = CType(Me.MemberwiseClone(), clsDot)
        If mShapeInfo IsNot Nothing Then
            copy.mShapeInfo = mShapeInfo.Clone
        End If
        Return copy
    End Function
End Class
