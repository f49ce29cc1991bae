' Models a circular-arc segment, derived from cSpline, whose bulge is set by a single control
' point and exposed as an editable Radius parameter. The constructor rebuilds the popup menu and
' registers the Radius parameter through getter and setter delegates. SetRadius turns a radius
' into a control-point offset, and GetLocalY uses the control point, mRadius and mCenter to
' compute arc heights in local coordinates. Split replaces the arc with two cSphere pieces that
' meet at a given point; each piece gets its own midpoint control point.
Partial Public Class cSphere
    Inherits cSpline
    Private mRadius As Double 'radius
    ''' <summary>
    ''' GetLocalY maps this point into local coordinates and uses it as the circle centre.
    ''' </summary>
    Private mCenter As PointF 'center of circle

    Public ReadOnly Property Radius() As Double
        Get
            Return mRadius
        End Get
    End Property

    Public ReadOnly Property Center() As PointF
        Get
            Return mCenter
        End Get
    End Property
    Public Overrides Property StartSegPnt() As cSegmentPoint
        Get
            Return MyBase.StartSegPnt
        End Get
        Set(value As cSegmentPoint)
            MyBase.StartSegPnt = value
        End Set
    End Property
    Public Overrides Property EndSegPnt() As cSegmentPoint
        Get
            Return MyBase.EndSegPnt
        End Get
        Set(value As cSegmentPoint)
            MyBase.EndSegPnt = value
        End Set
    End Property

    Public Sub New(ByRef TransformMatrix As Object)
        MyBase.New(TransformMatrix)
        mType = "Sphere"
        ' The menu items added by the base constructor are cleared before InitPopupMenu runs, so
        ' they are not duplicated.
        mPopupMenu.Items.Clear()
        InitPopupMenu()
        ' Both endpoints are new points with ID 0.
        msPnt = New cSegmentPoint(0)
        mePnt = New cSegmentPoint(0)

        Dim p As cParameter

        ' The Radius parameter reads through GetParam0 and writes through SetParam0, so an edit
        ' made by the user goes through SetRadius.
        p = New cParameter(New cParameter.GetValueProc(AddressOf GetParam0), New cParameter.SetValueProc(AddressOf SetParam0))
        p.Description = "Radius"
        mParameterCollection.Add(p)
    End Sub

    Private Function GetParam0() As Object
        ' The radius is rounded to 6 decimals for display only; mRadius itself keeps full
        ' precision.
        Return Math.Round(mRadius, 6)
    End Function

    Private Sub SetParam0(ByVal NewValue As Object)
        SetRadius(CDbl(NewValue))
    End Sub

    ''' <summary>
    ''' Hides "Add Control Point" and checks only the "Sphere" entry among the segment-type items.
    ''' </summary>
    Protected Overrides Sub InitPopupMenu()
        MyBase.InitPopupMenu()
        Dim mItem As Object
        Dim mTstrip As ToolStripMenuItem
        Dim a() As String
        a = cSegment.GetAllAvaliableSegmentTypes

        For Each mItem In mPopupMenu.Items
            If TypeOf mItem Is ToolStripMenuItem Then
                mTstrip = CType(mItem, ToolStripMenuItem)
                If mTstrip.Name = "Add Control Point" Then
                    mTstrip.Visible = False
                Else
                    For i As Integer = 0 To UBound(a)
                        If mTstrip.Name = a(i) Then
                            If mTstrip.Name = "Sphere" Then
                                mTstrip.Checked = True
                            Else
                                mTstrip.Checked = False
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Curve1 takes the Name, while both pieces get ObjectID and every fresnel and facet setting.
    ''' </summary>
    Public Overrides Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)
        Curve1 = New cSphere(mTransformMatrix)
        Curve2 = New cSphere(mTransformMatrix)
        Curve1.Name = Name
        Curve1.StartSegPnt = StartSegPnt
        ' The same SegPnt object becomes the end of Curve1 and the start of Curve2, so the two
        ' pieces share it.
        Curve1.EndSegPnt = SegPnt
        Curve2.StartSegPnt = SegPnt
        Curve2.EndSegPnt = EndSegPnt
        Curve1.ObjectID = ObjectID
        Curve2.ObjectID = ObjectID

        Curve1.IsFresnel = IsFresnel
        Curve2.IsFresnel = IsFresnel
        Curve1.IsFaceted = IsFaceted
        Curve2.IsFaceted = IsFaceted
        Curve1.FresnelingMethod = FresnelingMethod
        Curve2.FresnelingMethod = FresnelingMethod
        Curve1.FresnelType = FresnelType
        Curve2.FresnelType = FresnelType
        Curve1.Fringe = Fringe
        Curve2.Fringe = Fringe
        Curve1.FresnelHeight = FresnelHeight
        Curve2.FresnelHeight = FresnelHeight
        Curve1.FacetizingMethod = FacetizingMethod
        Curve2.FacetizingMethod = FacetizingMethod
        Curve1.FacetSegNum = FacetSegNum
        Curve2.FacetSegNum = FacetSegNum

        Dim NewCtrlPnt As cSegmentPoint
        NewCtrlPnt = New cSegmentPoint(1)
        NewCtrlPnt.Parent = Curve1
        NewCtrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        ' The scale is copied from the element at index 1 of this segment's GetCtrlPnt().
        NewCtrlPnt.ScalingFactor = CType(GetCtrlPnt()(1), cSegmentPoint).ScalingFactor
        ' The new control point starts at the chord midpoint, the same offset that SetRadius gives
        ' for R = 0.
        NewCtrlPnt.Position = New PointF((Curve1.StartSegPnt.Position.X + Curve1.EndSegPnt.Position.X) / 2.0, (Curve1.StartSegPnt.Position.Y + Curve1.EndSegPnt.Position.Y) / 2.0)
        NewCtrlPnt.Size = 4
        NewCtrlPnt.DrawColor = Color.Gray
        NewCtrlPnt.ObjectID = Curve1.ObjectID
        Dim pop As ContextMenuStrip
        pop = NewCtrlPnt.PopupMenu
        ' With the Delete item removed, this control point's menu offers nothing.
        pop.Items.Clear()
        Curve1.AddCtrlPnt(NewCtrlPnt)

        NewCtrlPnt = New cSegmentPoint(1)
        NewCtrlPnt.Parent = Curve2
        NewCtrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        NewCtrlPnt.ScalingFactor = CType(GetCtrlPnt()(1), cSegmentPoint).ScalingFactor
        NewCtrlPnt.Position = New PointF((Curve2.StartSegPnt.Position.X + Curve2.EndSegPnt.Position.X) / 2.0, (Curve2.StartSegPnt.Position.Y + Curve2.EndSegPnt.Position.Y) / 2.0)
        NewCtrlPnt.Size = 4
        NewCtrlPnt.DrawColor = Color.Gray
        NewCtrlPnt.ObjectID = Curve2.ObjectID
        pop = NewCtrlPnt.PopupMenu
        pop.Items.Clear()
        Curve2.AddCtrlPnt(NewCtrlPnt)
    End Sub
    ''' <summary>
    ''' Returns the arc height at each local X. It returns a flat line at the start's local Y when
    ''' there is no control point or when the control point has the start's Y, and it returns
    ''' Nothing when the radius cannot reach the control point's X.
    ''' </summary>
    Protected Overrides Function GetLocalY(ByVal localX() As Double) As Double()
        Dim i As Integer
        Dim dTemp As Double
        Dim localY(UBound(localX)) As Double
        Dim lcCnvtMatrix As Drawing2D.Matrix = GetGlobaltoLocalConversionMatrix()
        Dim ptf() As PointF = Nothing
        Dim a0 As Integer
        Dim b0, b1 As Double

        If mControlPntCollection.Count = 0 Then
            ReDim ptf(0)
            ptf(0) = msPnt.Position
            lcCnvtMatrix.TransformPoints(ptf)
            For i = 0 To UBound(localX)
                localY(i) = ptf(0).Y
            Next
            Return localY
        End If
        Dim ctrlPnt As cSegmentPoint
        ctrlPnt = CType(mControlPntCollection.Item(1), cSegmentPoint)


        ReDim ptf(2)
        ptf(0) = msPnt.Position
        ptf(1) = ctrlPnt.Position
        ptf(2) = mCenter

        lcCnvtMatrix.TransformPoints(ptf)
        ' The check goes through dist with a 1e-6 threshold.
        If dist(ptf(0).Y, ptf(1).Y) < 0.000001 Then 'flat
            For i = 0 To UBound(localX)
                localY(i) = ptf(0).Y
            Next
            Return localY
        End If
        a0 = 1
        b0 = 0
        b1 = 0
        ' Example: R 5 with the centre at local (0,0) and the control point at x 3 gives dTemp 16,
        ' so b0 is 4 and b1 is -4.
        dTemp = (mRadius ^ 2) - (ptf(1).X - ptf(2).X) ^ 2
        ' A tiny negative value caused by rounding is treated as a tangent point instead of a
        ' failure.
        If Math.Abs(dTemp) < 0.000001 Then dTemp = Math.Abs(dTemp)
        If dTemp >= 0 Then 'R is bigger enough
            b0 = Math.Sqrt(dTemp) + ptf(2).Y
            b1 = ptf(2).Y - Math.Sqrt(dTemp)
            ' If the control point is nearer the lower crossing b1, for example at y -3.9, a0
            ' becomes -1 and the lower half of the circle is used.
            If dist(b0, ptf(1).Y) > dist(b1, ptf(1).Y) Then
                a0 = -1
            End If
        Else
            Return Nothing
        End If

        For i = 0 To UBound(localX)
            dTemp = (mRadius ^ 2) - ((localX(i) - ptf(2).X) ^ 2)
            ' X values outside the circle's span are clamped, so they land at the centre's Y.
            If dTemp < 0 Then
                dTemp = 0
            End If
            localY(i) = ptf(2).Y + a0 * Math.Sqrt(dTemp)
        Next
        Return localY
    End Function

    ''' <summary>
    ''' Moves the control point perpendicular to the chord by the sagitta, which is the radius minus
    ''' the distance from the centre to the chord.
    ''' </summary>
    Public Sub SetRadius(ByVal R As Double)
        Dim ctrlPnt As cSegmentPoint
        ctrlPnt = mControlPntCollection(1)

        ' A radius of 0 sets an offset of 0, which gives a flat chord.
        If R = 0 Then
            SetControlPoint(ctrlPnt, 0.0)
            Exit Sub
        End If

        Dim dY, delY As Single
        Dim ptf(1) As PointF
        Dim Tmatrix As Drawing2D.Matrix


        ptf(0) = msPnt.Position
        ptf(1) = mePnt.Position
        Tmatrix = GetGlobaltoLocalConversionMatrix()
        Tmatrix.TransformPoints(ptf)


        ' The name dY is used here for the midpoint of the two local X coordinates, and delY is
        ' half the chord length.
        dY = (ptf(0).X + ptf(1).X) / 2.0
        delY = Math.Abs(ptf(0).X - dY)
        ' A radius shorter than half the chord is raised to that half-length with its sign kept,
        ' which gives a semicircle. For example, R 2 on a chord of 8 becomes 4.
        If Math.Abs(R) < delY Then
            R = Math.Sign(R) * delY
        End If

        Dim newDelY As Single
        ' Example: endpoints at local X 0 and 8 with R 5 give delY 4 and newDelY 3, so the offset
        ' is 2; with R -5 the offset is -2, which bends the arc the other way.
        newDelY = Math.Sign(R) * Math.Sqrt((R ^ 2) - (delY ^ 2))
        SetControlPoint(ctrlPnt, R - newDelY)
    End Sub
End Class
