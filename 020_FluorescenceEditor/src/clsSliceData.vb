' Holds one named slice's data: a background bitmap, two pairs of reference points, and a set of
' control points, all kept as serializable state. The control-point setter stores clones of the
' points it is given. CalculateSpline turns the stored points into x/y arrays, fits them with
' SplineFitting into the caller's arrays, and rejects results with non-finite values.
Imports MathTool.clsFitting
<Serializable()> _
Public Class clsSliceData
    Private mName As String = ""

    ''' <summary>
    ''' One-based VB Collection of clsDataPnt items; CalculateSpline reads it in insertion order,
    ''' and the getter hands out this live collection rather than a copy.
    ''' </summary>
    Private mCtrlPnts As New Collection
    Private mBG As Bitmap
    Private mRefPnt1, mRefPnt2, mRefInput1, mRefInput2 As PointF

    Sub New(ByVal name As String)
        mName = name
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public Property OriginBitmap() As Bitmap
        Set(ByVal value As Bitmap)
            mBG = value
        End Set
        Get
            Return mBG
        End Get
    End Property

    Public Property CtrlPntCollection() As Collection
        Get
            Return mCtrlPnts
        End Get

        Set(ByVal value As Collection)
            ' Replacing rather than clearing means the new collection never shares point objects
            ' with the caller's; an empty input leaves it empty, and a non-clsDataPnt item makes
            ' CType throw partway through.
            mCtrlPnts = New Collection
            If value.Count = 0 Then Exit Property

            For i As Integer = 1 To value.Count
                Dim obj As ctlChartClicker.ctlChartClicker.clsDataPnt = CType(value(i), ctlChartClicker.ctlChartClicker.clsDataPnt)
                mCtrlPnts.Add(obj.Clone())
            Next
        End Set
    End Property

    Public Property RefPnt1() As PointF
        Set(ByVal value As PointF)
            mRefPnt1 = value
        End Set
        Get
            Return mRefPnt1
        End Get
    End Property

    Public Property RefPnt2() As PointF
        Set(ByVal value As PointF)
            mRefPnt2 = value
        End Set
        Get
            Return mRefPnt2
        End Get
    End Property

    Public Property RefPntValue1() As PointF
        Set(ByVal value As PointF)
            mRefInput1 = value
        End Set
        Get
            Return mRefInput1
        End Get
    End Property

    Public Property RefPntValue2() As PointF
        Set(ByVal value As PointF)
            mRefInput2 = value
        End Set
        Get
            Return mRefInput2
        End Get
    End Property

    ''' <summary>
    ''' since the xs is in ambiguity of this sub, it has to be in the outside
    ''' </summary>
    Public Sub CalculateSpline(ByRef xs() As Double, ByRef ys() As Double, ByVal PntNum As Integer)
        ' With no control points, xs and ys are returned unchanged.
        If mCtrlPnts.Count = 0 Then Exit Sub
        ' Arrays are zero-based while the Collection is one-based, so three points fill indices 0
        ' to 2 from items 1 to 3.
        Dim x(mCtrlPnts.Count - 1) As Double, y(mCtrlPnts.Count - 1) As Double

        Dim obj As ctlChartClicker.ctlChartClicker.clsDataPnt
        For i As Integer = 1 To mCtrlPnts.Count
            obj = CType(mCtrlPnts.Item(i), ctlChartClicker.ctlChartClicker.clsDataPnt)
            x(i - 1) = obj.Value.X : y(i - 1) = obj.Value.Y
        Next

        'Spline Fitting can insert enough point in order to calculate the qnt number
        SplineFitting(x, y, PntNum, xs, ys, 0, 0)
        ' The check runs after SplineFitting has written xs and ys, so on NaN or infinity the
        ' caller's arrays already hold the bad output when the exception is raised.
        For i As Integer = 0 To UBound(ys)
            If Double.IsNaN(ys(i)) Then Throw New Exception("NaN")
            If Double.IsInfinity(ys(i)) Then Throw New Exception("inf")
        Next
    End Sub
End Class
