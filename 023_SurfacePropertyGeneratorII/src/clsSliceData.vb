' Holds one azimuth slice of an intensity curve: the azimuth, the clicked control points, a
' background bitmap with reference points and input values, and chart settings. CalculateSpline
' copies the control points into plain arrays for SplineFitting, imported here. It hands the
' fitted curve back through its ByRef arguments and rejects NaN or infinite results. The class is
' serializable so slices can be stored with their parent data. The control-point setter keeps
' Clone copies rather than the caller's collection.
Imports MathTool.clsFitting

<Serializable()> Public Class clsSliceData
    Private mAzimuth As Double = 0
    Private mCtrlPnts As New Collection
    Private mBG As Bitmap
    Private mRefPnt0, mRefPnt1, mRefPnt2 As PointF
    Private mRefInput1, mRefInput2 As PointF
    Private mChartType As ctlChartClicker.ctlChartClicker.ChartMode = 0
    Private mLinkToZero As Boolean = True

    ''' <summary>
    ''' The azimuth is set only here; clsSphereData finds, replaces and removes slices by this
    ''' value, so it has no setter.
    ''' </summary>
    Sub New(ByVal AziAngle As Double)
        mAzimuth = AziAngle
    End Sub

    ReadOnly Property Azimuth() As Double
        Get
            Azimuth = mAzimuth
        End Get
    End Property

    Property LinkToZero() As Boolean
        Get
            LinkToZero = mLinkToZero
        End Get
        Set(ByVal value As Boolean)
            mLinkToZero = value
        End Set
    End Property

    Property ChartType() As ctlChartClicker.ctlChartClicker.ChartMode
        Get
            ChartType = mChartType
        End Get
        Set(ByVal value As ctlChartClicker.ctlChartClicker.ChartMode)
            mChartType = value
        End Set
    End Property

    Property OriginBitmap() As Bitmap
        Get
            Return mBG
        End Get
        Set(ByVal value As Bitmap)
            mBG = value
        End Set
    End Property

    Property CtrlPntCollection() As Collection
        Get
            Return mCtrlPnts
        End Get

        Set(ByVal value As Collection)
            Dim i As Integer
            Dim pnt As ctlChartClicker.ctlChartClicker.clsDataPnt
            ' A new collection, so assigning the slice's own collection back keeps its points, and
            ' an empty one leaves the slice with no control points.
            mCtrlPnts = New Collection
            If value.Count = 0 Then Exit Property
            For i = 1 To value.Count
                ' Items must be clsDataPnt; an item of any other type makes this assignment throw.
                pnt = value.Item(i)
                mCtrlPnts.Add(pnt.Clone)
            Next
        End Set
    End Property

    Property RefPnt0() As PointF
        Get
            RefPnt0 = mRefPnt0
        End Get
        Set(ByVal value As PointF)
            mRefPnt0 = value
        End Set
    End Property

    Property RefPnt1() As PointF
        Get
            RefPnt1 = mRefPnt1
        End Get
        Set(ByVal value As PointF)
            mRefPnt1 = value
        End Set
    End Property

    Property RefPnt2() As PointF
        Get
            RefPnt2 = mRefPnt2
        End Get
        Set(ByVal value As PointF)
            mRefPnt2 = value
        End Set
    End Property

    ' 40% and 80% Intensity data
    Property RefPntValue1() As PointF
        Get
            Return mRefInput1
        End Get
        Set(ByVal value As PointF)
            mRefInput1 = value
        End Set
    End Property

    Property RefPntValue2() As PointF
        Get
            Return mRefInput2
        End Get
        Set(ByVal value As PointF)
            mRefInput2 = value
        End Set
    End Property

    ' get Spline data for this slice
    Sub CalculateSpline(ByRef xs() As Double, ByRef ys() As Double, _
                                                ByVal PntNum As Integer)
        Dim i As Integer
        Dim PtnX(), PtnY() As Double
        Dim TempPnt As ctlChartClicker.ctlChartClicker.clsDataPnt

        ' With no control points the method returns at once, and xs and ys are left exactly as the
        ' caller passed them.
        If mCtrlPnts.Count = 0 Then Exit Sub

        ReDim PtnX(mCtrlPnts.Count - 1)
        ReDim PtnY(mCtrlPnts.Count - 1)
        ' write the pnt values from ctrl points in collection to PtnX & PtnY
        For i = 1 To mCtrlPnts.Count
            TempPnt = mCtrlPnts.Item(i)
            PtnX(i - 1) = TempPnt.Value.X()
            PtnY(i - 1) = TempPnt.Value.Y()
        Next
        ' SplineFitting receives the point arrays and PntNum and writes its result into xs and ys,
        ' which reach the caller because they are ByRef.
        SplineFitting(PtnX, PtnY, PntNum, xs, ys, 0, 0)

        ' check if there's NaN or inf value
        For i = 0 To UBound(ys)
            If Double.IsNaN(ys(i)) Then Throw New Exception("NaN")
            If Double.IsInfinity(ys(i)) Then Throw New Exception("inf")
        Next
    End Sub
End Class
