' Holds one chart curve: parallel x and y arrays with a point count, line and marker styling, and
' Deleted and CurveShow flags. Points come in through the array constructor or AddData, which
' grows both arrays together. EditData overwrites a single pair, and RemoveData erases both
' arrays. Clone copies the data and styling into a new instance, and SortAllCurveData reads Data_x
' or Data_y from each curve that is not marked Deleted.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

Public Class cls_Curve

    Private mLineColor As Color = Color.Black
    Private mLineWidth As Integer = 1
    Private mLineStyle As DashStyle = DashStyle.Custom

    Private mMarkColor As Color = Color.Black
    Private mMarkSize As Integer = 6
    Private mMarkWidth As Integer = 6
    Private mMarkType As MarkTypes = MarkTypes.None
    Private mMarkCheck As Boolean = False

    Private mData_X() As Double
    Private mData_Y() As Double
    ''' <summary>
    ''' Counts the points actually stored. After the empty constructor the arrays hold one
    ''' placeholder element while this count stays 0.
    ''' </summary>
    Private mDataNum As Integer = 0

    ''' <summary>
    ''' Starts as True and only the empty constructor clears it. A curve built from arrays therefore
    ''' stays Deleted, with CurveShow False, until the caller changes them.
    ''' </summary>
    Private mDeleted As Boolean = True
    Private mCurveName As String = ""
    Private mCurveShow As Boolean

    Private mSpline_Check As Boolean = False

#Region "Public Variables"
    Public Property Spline_Check() As Boolean
        Get
            Return mSpline_Check
        End Get
        Set(ByVal Value As Boolean)
            mSpline_Check = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the internal array rather than a copy, so writes through it change the curve; after
    ''' RemoveData it returns Nothing.
    ''' </summary>
    Public ReadOnly Property Data_x() As Double()
        Get
            Return mData_X
        End Get
    End Property

    Public ReadOnly Property Data_y() As Double()
        Get
            Return mData_Y
        End Get
    End Property

    Public Enum MarkTypes
        None
        Circle
        Square
        Diamond
        Triangle
        Circle_Solid
        Square_Solid
        Diamond_Solid
        Triangle_Solid
        DownTriangle
    End Enum
    Public Property LineStyle() As DashStyle
        Get
            Return mLineStyle
        End Get
        Set(ByVal Value As DashStyle)
            mLineStyle = Value
        End Set
    End Property

    Public Property LineWidth() As Integer
        Get
            Return mLineWidth
        End Get
        Set(ByVal Value As Integer)
            mLineWidth = Value
        End Set
    End Property

    Public Property LineColor() As Color
        Get
            Return mLineColor
        End Get
        Set(ByVal Value As Color)
            mLineColor = Value
        End Set
    End Property

    Public Property MarkType() As MarkTypes
        Get
            Return mMarkType
        End Get
        Set(ByVal Value As MarkTypes)
            mMarkType = Value
        End Set
    End Property

    Public Property MarkCheck() As Boolean
        Get
            Return mMarkCheck
        End Get
        Set(ByVal Value As Boolean)
            mMarkCheck = Value
        End Set
    End Property

    Public Property MarkSize() As Integer
        Get
            Return mMarkSize
        End Get
        Set(ByVal Value As Integer)
            mMarkSize = Value
        End Set
    End Property

    Public Property MarkColor() As Color
        Get
            Return mMarkColor
        End Get
        Set(ByVal Value As Color)
            mMarkColor = Value
        End Set
    End Property

    Public Property MarkWidth() As Integer
        Get
            Return mMarkWidth
        End Get
        Set(ByVal Value As Integer)
            mMarkWidth = Value
        End Set
    End Property

    Public Property CurveName() As String
        Get
            Return mCurveName
        End Get
        Set(ByVal Value As String)
            mCurveName = Value
        End Set
    End Property

    Public Property CurveShow() As Boolean
        Get
            Return mCurveShow
        End Get
        Set(ByVal Value As Boolean)
            mCurveShow = Value
        End Set
    End Property

    Public ReadOnly Property DataPntNum() As Integer
        Get
            Return mDataNum
        End Get
    End Property

    Public Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal Value As Boolean)
            mDeleted = Value
        End Set
    End Property
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Starts with one-element arrays and a count of 0, and is the only constructor that clears
    ''' Deleted and sets CurveShow.
    ''' </summary>
    Public Sub New()
        mDataNum = 0
        mDeleted = False
        ReDim mData_X(0)
        ReDim mData_Y(0)
        mCurveShow = True
    End Sub

    ''' <summary>
    ''' When the two arrays have different bounds the constructor returns at once, leaving both
    ''' arrays Nothing and the count at 0. Otherwise the values are copied, so the curve shares no
    ''' array with the caller.
    ''' </summary>
    Public Sub New(ByVal Data_X() As Double, ByVal Data_Y() As Double)
        If UBound(Data_X) <> UBound(Data_Y) Then Exit Sub

        ReDim mData_X(UBound(Data_X))
        ReDim mData_Y(UBound(Data_Y))

        Dim intCnt0 As Integer
        For intCnt0 = 0 To UBound(Data_X)
            mData_X(intCnt0) = Data_X(intCnt0)
            mData_Y(intCnt0) = Data_Y(intCnt0)
        Next
        mDataNum = UBound(Data_X) + 1
    End Sub

    ''' <summary>
    ''' ReDim Preserve grows both arrays to the new count. On the first call after the empty
    ''' constructor it overwrites the placeholder slot, and after RemoveData it creates new arrays.
    ''' Example: a count of 0 becomes 1 and the pair is stored at index 0.
    ''' </summary>
    Public Sub AddData(ByVal Xvalue As Double, ByVal Yvalue As Double)
        mDataNum += 1
        ReDim Preserve mData_X(mDataNum - 1)
        ReDim Preserve mData_Y(mDataNum - 1)
        mData_X(mDataNum - 1) = Xvalue
        mData_Y(mDataNum - 1) = Yvalue
    End Sub

    Public Sub EditData(ByVal index As Integer, ByVal Xvalue As Double, ByVal Yvalue As Double)
        ' Calls on an empty curve or with a negative index are ignored.
        If index < 0 Or index > mDataNum Or mDataNum = 0 Then Exit Sub
        mData_X(index) = Xvalue
        mData_Y(index) = Yvalue
    End Sub

    ''' <summary>
    ''' Erase sets both arrays to Nothing rather than emptying them, so Data_x and Data_y return
    ''' Nothing until AddData runs again.
    ''' </summary>
    Public Sub RemoveData()
        mDataNum = 0
        Erase mData_X
        Erase mData_Y
    End Sub

    ''' <summary>
    ''' The data goes through the array constructor, so the clone shares no array with this curve;
    ''' a curve whose arrays RemoveData erased is cloned through the empty constructor instead.
    ''' The style values set afterwards also replace the Deleted and CurveShow values that
    ''' constructor leaves.
    ''' </summary>
    Public Function Clone() As cls_Curve
        Dim newCls_Curve As cls_Curve = If(mData_X Is Nothing, New cls_Curve(), New cls_Curve(mData_X, mData_Y))
        newCls_Curve.CurveName = CurveName
        newCls_Curve.CurveShow = CurveShow
        newCls_Curve.Deleted = Deleted
        newCls_Curve.LineColor = LineColor
        newCls_Curve.LineStyle = LineStyle
        newCls_Curve.LineWidth = LineWidth
        newCls_Curve.MarkCheck = MarkCheck
        newCls_Curve.MarkColor = MarkColor
        newCls_Curve.MarkSize = MarkSize
        newCls_Curve.MarkType = MarkType
        newCls_Curve.MarkWidth = MarkWidth
        newCls_Curve.Spline_Check = Spline_Check
        Return newCls_Curve
    End Function

#End Region
End Class
