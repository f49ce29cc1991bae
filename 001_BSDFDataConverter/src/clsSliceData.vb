''' <summary>
''' Holds one slice of scatter data at a fixed azimuth: a list of PointF control points, a
''' LinkToZero flag (True by default) and four forward/backward bound values. Each Calculate method
''' copies the control points into zero-based X and Y arrays and passes them to a MathTool fitting
''' routine. After the fit, any NaN or infinite value in ys raises an exception, so a caller never
''' receives a broken curve. Clone gives a copy whose point list is separate from this one.
''' </summary>
<Serializable()> _
Public Class clsSliceData
    Private mAzimuth As Double = 0
    ''' <summary>
    ''' One-based Collection whose items are read back as PointF by the setter and by every
    ''' Calculate method.
    ''' </summary>
    Private mCtrlPnts As New Collection
    Private mLinkToZero As Boolean = True
    Public Sub New(ByVal AziAngle As Double)
        mAzimuth = AziAngle
    End Sub

    Public ReadOnly Property Azimuth() As Double
        Get
            Return mAzimuth
        End Get
    End Property

    Public Property LinkToZero() As Boolean
        Get
            Return mLinkToZero
        End Get
        Set(ByVal value As Boolean)
            mLinkToZero = value
        End Set
    End Property

    Public Property CtrlPntCollection() As Collection
        Get
            Return mCtrlPnts
        End Get
        Set(ByVal value As Collection)
            ' The old collection is dropped and each point is copied into a new one. Later changes
            ' to the caller's collection therefore don't reach this slice.
            mCtrlPnts = New Collection
            Dim Pnt As PointF
            ' For an empty input, the slice keeps the fresh empty collection.
            If value.Count = 0 Then Exit Property
            For i = 1 To value.Count
                Pnt = value.Item(i)
                mCtrlPnts.Add(Pnt)
            Next
        End Set
    End Property

    Private mFbdLbound_Fwd As Double
    Public Property FbdLBound_Fwd() As Double
        Get
            Return mFbdLbound_Fwd
        End Get
        Set(ByVal value As Double)
            mFbdLbound_Fwd = value
        End Set
    End Property

    Private mFbdUbound_Fwd As Double
    Public Property FbdUBound_Fwd() As Double
        Get
            Return mFbdUbound_Fwd
        End Get
        Set(ByVal value As Double)
            mFbdUbound_Fwd = value
        End Set
    End Property

    Private mFbdLbound_Bck As Double
    Public Property FbdLBound_Bck() As Double
        Get
            Return mFbdLbound_Bck
        End Get
        Set(ByVal value As Double)
            mFbdLbound_Bck = value
        End Set
    End Property

    Private mFbdUbound_Bck As Double
    Public Property FbdUBound_Bck() As Double
        Get
            Return mFbdUbound_Bck
        End Get
        Set(ByVal value As Double)
            mFbdUbound_Bck = value
        End Set
    End Property

    Public Sub CalculateSpline(ByRef xs() As Double, ByRef ys() As Double, ByVal PntNum As Integer)
        ' With no control points, the method returns and leaves xs and ys as the caller passed
        ' them.
        If mCtrlPnts.Count = 0 Then Exit Sub

        Dim xx(mCtrlPnts.Count - 1) As Double
        Dim yy(mCtrlPnts.Count - 1) As Double
        Dim Pnt As PointF
        ' Collection item i goes to array index i-1. For example, 3 points fill indices 0 to 2.
        For i = 1 To mCtrlPnts.Count
            Pnt = mCtrlPnts.Item(i)

            xx(i - 1) = Pnt.X
            yy(i - 1) = Pnt.Y
        Next
        MathTool.clsFitting.SplineFitting(xx, yy, PntNum, xs, ys, 0, 0)
        ' The whole output is scanned, and the first NaN or infinite value aborts with an
        ' exception.
        For i = 0 To UBound(ys)
            If Double.IsNaN(ys(i)) Then
                Throw New Exception("NaN")
            End If
            If Double.IsInfinity(ys(i)) Then
                Throw New Exception("inf")
            End If
        Next
    End Sub

    Public Sub CalculateLinear(ByRef xs() As Double, ByRef ys() As Double, ByVal PntNum As Integer, ByVal OriginDataType As clsSphereData.DataTypes, ByVal TargetDataType As clsSphereData.DataTypes)
        If mCtrlPnts.Count = 0 Then Exit Sub

        Dim xx(mCtrlPnts.Count - 1) As Double
        Dim yy(mCtrlPnts.Count - 1) As Double
        Dim Pnt As PointF
        Dim NewPnt As PointF
        For i = 1 To mCtrlPnts.Count
            Pnt = mCtrlPnts.Item(i)
            NewPnt = New PointF(Pnt.X, Pnt.Y)
            ' Only the Y value is converted, from OriginDataType to BSDF. X is taken unchanged
            ' from the stored point, so the fit is done on BSDF values.
            NewPnt = clsSurfaceScatterData.DataTypeConvertion(NewPnt, OriginDataType, clsSphereData.DataTypes.BSDF)
            xx(i - 1) = Pnt.X
            yy(i - 1) = NewPnt.Y
        Next
        ' Unlike the spline fit, this call passes PntNum together with the fixed values -90 and
        ' 90.
        MathTool.clsFitting.LinearFitting(xx, yy, PntNum, xs, ys, -90, 90)
        For i = 0 To UBound(ys)
            If Double.IsNaN(ys(i)) Then
                Throw New Exception("NaN")
            End If
            If Double.IsInfinity(ys(i)) Then
                Throw New Exception("inf")
            End If
        Next
    End Sub

    ''' <summary>
    ''' xs is passed in by value as the X positions to evaluate at. Stored Y values are used without
    ''' any data-type conversion.
    ''' </summary>
    Public Sub CalculateLinear2(ByVal xs() As Double, ByRef ys() As Double)
        If mCtrlPnts.Count = 0 Then Exit Sub

        Dim xx(mCtrlPnts.Count - 1) As Double
        Dim yy(mCtrlPnts.Count - 1) As Double
        Dim Pnt As PointF
        For i = 1 To mCtrlPnts.Count
            Pnt = mCtrlPnts.Item(i)

            xx(i - 1) = Pnt.X
            yy(i - 1) = Pnt.Y
        Next
        MathTool.clsFitting.LinearFitting2(xx, yy, xs, ys)
        For i = 0 To UBound(ys)
            If Double.IsNaN(ys(i)) Then
                Throw New Exception("NaN")
            End If
            If Double.IsInfinity(ys(i)) Then
                Throw New Exception("inf")
            End If
        Next
    End Sub

    Public Function Clone() As clsSliceData
        Dim NewSlice As New clsSliceData(mAzimuth)
        NewSlice.mLinkToZero = mLinkToZero
        ' The new slice gets its own collection. PointF is a structure, so its points are value
        ' copies, and adding or removing points on either slice leaves the other unchanged.
        NewSlice.mCtrlPnts = New Collection
        Dim Item As Object
        For Each Item In mCtrlPnts
            NewSlice.mCtrlPnts.Add(Item)
        Next
        NewSlice.mFbdLbound_Fwd = mFbdLbound_Fwd
        NewSlice.mFbdUbound_Fwd = mFbdUbound_Fwd
        NewSlice.mFbdLbound_Bck = mFbdLbound_Bck
        NewSlice.mFbdUbound_Bck = mFbdUbound_Bck
        Return NewSlice
    End Function
End Class
