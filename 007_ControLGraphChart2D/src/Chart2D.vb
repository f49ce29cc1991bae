Imports System.Drawing.Drawing2D

''' <summary>
''' 2-D XY chart: named curves (cls_Curve) on linear or log axes with ticks from ChartTools, legend,
''' drawing objects (clsDrawingObject), zoom rectangle, and mouse events in data coordinates.
''' </summary>
Public Class Chart2D
    Inherits UserControl

#Region "Types"
    ''' <summary>
    ''' A point in data units, the counterpart of a pixel Point in ConvertXYToPBPos and
    ''' ConvertPBPosToXY.
    ''' </summary>
    Public Structure dblPoint
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' OnMouseDown reads this to decide whether a left press picks up a point, and OnMouseMove
    ''' tests only for VerticalMovingOnly, so AllWays, XandYaxes and Unrestricted behave the same.
    ''' </summary>
    Public Enum CtrlPntMovingWays
        None
        Restricted
        Unrestricted
        AllWays
        VerticalMovingOnly
        XandYaxes
    End Enum

    ''' <summary>
    ''' Log_Scale makes an axis map log10 of the value, so FitAxis, AxisRange and DrawCurve drop or
    ''' replace values at or below zero on that axis.
    ''' </summary>
    Public Enum ScaleTypes
        Linear_Scale
        Log_Scale
    End Enum

    ''' <summary>
    ''' ScaleButtonsShown treats UserSelected exactly like Both; OnMouseOver depends on
    ''' mMouseInside, which OnMouseMove sets and OnMouseLeave clears.
    ''' </summary>
    Public Enum ScaleButtonDisplay
        None
        Both
        OnMouseOver
        UserSelected
    End Enum

    ''' <summary>Same values as cls_Curve.MarkTypes.</summary>
    Public Enum MarkTypes
        ''' <summary>
        ''' EditMarkType and DrawCurve convert between this enum and cls_Curve.MarkTypes by numeric
        ''' value, so the members must keep this order.
        ''' </summary>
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

    ''' <summary>
    ''' Wraps a curve with the chart-side settings that cls_Curve does not carry: per-point mark
    ''' colours and whether the legend lists it.
    ''' </summary>
    Private Class CurveEntry
        Public Curve As cls_Curve
        ''' <summary>
        ''' Indexed by the curve's original point index; points past the array's end keep the
        ''' curve's MarkColor.
        ''' </summary>
        Public MarkColors() As Color
        Public InLegend As Boolean = True
    End Class
#End Region

#Region "Events"
    ''' <summary>
    ''' Shadows hides UserControl's own mouse events; these versions add the pointer position
    ''' converted to data units through ConvertPBPosToXY.
    ''' </summary>
    Public Shadows Event MouseDown(ByVal sender As Control, ByVal e As MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double)
    Public Shadows Event MouseUp(ByVal sender As Control, ByVal e As MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double)
    Public Shadows Event MouseMove(ByVal sender As Control, ByVal e As MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double)
    Public Event MouseDblClick(ByVal sender As Control, ByVal e As MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double)
    ''' <summary>
    ''' Raised from OnMouseLeave with a built argument placed at the last pointer position seen.
    ''' </summary>
    Public Shadows Event MouseLeave(ByVal sender As Control, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Raised instead of MouseDown when a press lands outside the plot area and hits neither a
    ''' scale button nor the legend.
    ''' </summary>
    Public Event MouseDownOnBorder(ByVal sender As Control, ByVal e As MouseEventArgs)
    Public Event MouseWheelOnChart(ByVal sender As Control, ByVal e As MouseEventArgs)
    Public Event MouseDoubleClickOnXaxisRegion(ByVal sender As Control, ByVal e As MouseEventArgs)
    Public Event MouseDoubleClickOnYaxisLowerRegion(ByVal sender As Control, ByVal e As MouseEventArgs)
    Public Event MouseDoubleClickOnYaxisUpperRegion(ByVal sender As Control, ByVal e As MouseEventArgs)
#End Region

    ''' <summary>
    ''' Drawn in list order, so later curves paint over earlier ones; duplicate names are allowed
    ''' and name lookups return the first match.
    ''' </summary>
    Private mCurves As New List(Of CurveEntry)
    ''' <summary>
    ''' Drawn after all curves, inside the plot clip, in the order added.
    ''' </summary>
    Private mDrawObjects As New List(Of clsDrawingObject)
    ''' <summary>
    ''' Auto-scale flags: while set, AutoScaleRange overwrites that axis' pair in mRange from the
    ''' data, which DrawChart does on every paint.
    ''' </summary>
    Private mATx As Boolean = True
    Private mATy As Boolean = True
    ''' <summary>
    ''' Layout {xmin, xmax, ymin, ymax}; the Slot argument of the scaling helpers is 0 for X and 2
    ''' for Y, indexing the pair's minimum.
    ''' </summary>
    Private mRange() As Double = {0, 1, 0, 1}
    ''' <summary>
    ''' Layout {top, bottom, left, right}; PlotRect turns these into the plot area.
    ''' </summary>
    Private mBorder() As Integer = {40, 50, 60, 40}
    Private mScaleX As ScaleTypes = ScaleTypes.Linear_Scale
    Private mScaleY As ScaleTypes = ScaleTypes.Linear_Scale
    ''' <summary>
    ''' Requested tick counts passed to the tick generators; the setters keep them at least 1.
    ''' </summary>
    Private mTickX As Integer = 6
    Private mTickY As Integer = 10
    Private mLabelX As String = "X Axis"
    Private mLabelY As String = "Y Axis"
    Private mTitle As String = ""
    ''' <summary>
    ''' Format strings handed to VB's Format for each tick label.
    ''' </summary>
    Private mDigitX As String = "0.000"
    Private mDigitY As String = "0.000"
    Private mFrameColor As Color = Color.Beige
    Private mShowLegend As Boolean = True
    Private mLegendLoc As PointF
    Private mLegendMovable As Boolean = True
    Private mMovingWay As CtrlPntMovingWays = CtrlPntMovingWays.None
    Private mScaleButton As ScaleButtonDisplay = ScaleButtonDisplay.None
    Private mAxisFontSize As Integer = 10
    Private mXTitleFontSize As Integer = 12
    Private mYTitleFontSize As Integer = 12
    Private mSplineCutting As Boolean
    ''' <summary>
    ''' The defaults lie so far out that cutting has no visible effect until they are set.
    ''' </summary>
    Private mSplineYMax As Double = 1.0E+20
    Private mSplineYMin As Double = -1.0E+20
    Private mMarkDiffColor As Boolean
    Private mRectShow As Boolean
    ''' <summary>
    ''' ShowRect keeps this at non-negative size; DrawChart draws it without the plot clip.
    ''' </summary>
    Private mRect As Rectangle
    Private mRectColor As Color = Color.Red
    ' Mouse state: point being dragged (curve, index), legend drag offset, pointer inside.
    Private mDragCurve As cls_Curve
    ''' <summary>
    ''' -1 means nothing picked; HitPoint writes a real index only when it returns a curve, and drag
    ''' code tests mDragCurve rather than this value.
    ''' </summary>
    Private mDragIndex As Integer = -1
    Private mLegendDrag As Boolean
    Private mLegendOffset As PointF
    ''' <summary>
    ''' Where the legend was last drawn, in control pixels; OnMouseDown hit-tests against it, and it
    ''' is empty while no curve is listed.
    ''' </summary>
    Private mLegendRect As RectangleF
    Private mMouseInside As Boolean
    ''' <summary>
    ''' Kept so OnMouseLeave, whose arguments carry no position, can still report one.
    ''' </summary>
    Private mLastPos As Point

    Public Sub New()
        ' Double buffering avoids flicker from the full redraw in DrawChart, and ResizeRedraw
        ' repaints on resize because PlotRect depends on the control size.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

#Region "Properties"
    Public Property _AT_Scale_x() As Boolean
        Get
            Return mATx
        End Get
        Set(ByVal value As Boolean)
            mATx = value
            ' Turning auto-scale on refits that axis at once; turning it off leaves mRange as last
            ' fitted.
            AutoScaleRange()
            Invalidate()
        End Set
    End Property

    Public Property _AT_Scale_y() As Boolean
        Get
            Return mATy
        End Get
        Set(ByVal value As Boolean)
            mATy = value
            AutoScaleRange()
            Invalidate()
        End Set
    End Property

    Public Property _AxisLabel_x() As String
        Get
            Return mLabelX
        End Get
        Set(ByVal value As String)
            mLabelX = value : Invalidate()
        End Set
    End Property

    Public Property _AxisLabel_y() As String
        Get
            Return mLabelY
        End Get
        Set(ByVal value As String)
            mLabelY = value : Invalidate()
        End Set
    End Property

    Public Property _TitleLabel() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value : Invalidate()
        End Set
    End Property

    ''' <summary>Format string of the X tick labels, e.g. "0.000".</summary>
    Public Property _LabelX_Digit() As String
        Get
            Return mDigitX
        End Get
        Set(ByVal value As String)
            mDigitX = value : Invalidate()
        End Set
    End Property

    Public Property _LabelY_Digit() As String
        Get
            Return mDigitY
        End Get
        Set(ByVal value As String)
            mDigitY = value : Invalidate()
        End Set
    End Property

    ''' <summary>{top, bottom, left, right} in pixels.</summary>
    Public Property _SetBorderSize() As Integer()
        Get
            ' Returns a copy, so changing the returned array does not move the borders; use the
            ' setter.
            Return CType(mBorder.Clone, Integer())
        End Get
        Set(ByVal value As Integer())
            ' Copies at most four entries; a shorter array updates only the leading sides, e.g.
            ' {10, 20} sets top and bottom and leaves left and right.
            For i As Integer = 0 To Math.Min(3, UBound(value))
                mBorder(i) = value(i)
            Next
            Invalidate()
        End Set
    End Property

    Public Property _Border_Top() As Integer
        Get
            Return mBorder(0)
        End Get
        Set(ByVal value As Integer)
            mBorder(0) = value : Invalidate()
        End Set
    End Property

    Public Property _Border_Bottom() As Integer
        Get
            Return mBorder(1)
        End Get
        Set(ByVal value As Integer)
            mBorder(1) = value : Invalidate()
        End Set
    End Property

    Public Property _Border_Left() As Integer
        Get
            Return mBorder(2)
        End Get
        Set(ByVal value As Integer)
            mBorder(2) = value : Invalidate()
        End Set
    End Property

    Public Property _Border_Right() As Integer
        Get
            Return mBorder(3)
        End Get
        Set(ByVal value As Integer)
            mBorder(3) = value : Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Plain aliases of the underscore border properties, sharing their repaint.
    ''' </summary>
    Public Property BorderTop() As Integer
        Get
            Return _Border_Top
        End Get
        Set(ByVal value As Integer)
            _Border_Top = value
        End Set
    End Property

    Public Property BorderBottom() As Integer
        Get
            Return _Border_Bottom
        End Get
        Set(ByVal value As Integer)
            _Border_Bottom = value
        End Set
    End Property

    Public Property BorderLeft() As Integer
        Get
            Return _Border_Left
        End Get
        Set(ByVal value As Integer)
            _Border_Left = value
        End Set
    End Property

    Public Property BorderRight() As Integer
        Get
            Return _Border_Right
        End Get
        Set(ByVal value As Integer)
            _Border_Right = value
        End Set
    End Property

    ''' <summary>The shown range {xmin, xmax, ymin, ymax}; under auto-scale it follows the data.</summary>
    Public Property _SetDataRange() As Double()
        Get
            ' Returns a copy; edits to it do not change the range.
            Return CType(mRange.Clone, Double())
        End Get
        Set(ByVal value As Double())
            ' Same partial copy as _SetBorderSize; on an auto-scaled axis the values last only
            ' until the next paint, since DrawChart refits first.
            For i As Integer = 0 To Math.Min(3, UBound(value))
                mRange(i) = value(i)
            Next
            Invalidate()
        End Set
    End Property

    Public Property Xmin() As Double
        Get
            Return mRange(0)
        End Get
        Set(ByVal value As Double)
            ' Like _SetDataRange, replaced on the next paint while _AT_Scale_x is True; the same
            ' holds for the other three limits.
            mRange(0) = value : Invalidate()
        End Set
    End Property

    Public Property Xmax() As Double
        Get
            Return mRange(1)
        End Get
        Set(ByVal value As Double)
            mRange(1) = value : Invalidate()
        End Set
    End Property

    Public Property Ymin() As Double
        Get
            Return mRange(2)
        End Get
        Set(ByVal value As Double)
            mRange(2) = value : Invalidate()
        End Set
    End Property

    Public Property Ymax() As Double
        Get
            Return mRange(3)
        End Get
        Set(ByVal value As Double)
            mRange(3) = value : Invalidate()
        End Set
    End Property

    Public Property _SetTickNum_x() As Integer
        Get
            Return mTickX
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 become 1 so the tick generators always get a positive count.
            mTickX = Math.Max(1, value) : Invalidate()
        End Set
    End Property

    Public Property _SetTickNum_y() As Integer
        Get
            Return mTickY
        End Get
        Set(ByVal value As Integer)
            mTickY = Math.Max(1, value) : Invalidate()
        End Set
    End Property

    Public Property _ScaleType_x() As ScaleTypes
        Get
            Return mScaleX
        End Get
        Set(ByVal value As ScaleTypes)
            mScaleX = value
            ' Refitting is needed because a log axis ignores non-positive data, so the fitted
            ' range changes with the type.
            AutoScaleRange()
            Invalidate()
        End Set
    End Property

    Public Property _ScaleType_y() As ScaleTypes
        Get
            Return mScaleY
        End Get
        Set(ByVal value As ScaleTypes)
            mScaleY = value
            AutoScaleRange()
            Invalidate()
        End Set
    End Property

    Public Property _ShowLegend() As Boolean
        Get
            Return mShowLegend
        End Get
        Set(ByVal value As Boolean)
            mShowLegend = value : Invalidate()
        End Set
    End Property

    ''' <summary>Top-left corner of the legend in control pixels; (0, 0) places it at the plot's top right.</summary>
    Public Property LegendLocation() As PointF
        Get
            Return mLegendLoc
        End Get
        Set(ByVal value As PointF)
            ' (0, 0) counts as empty in DrawLegend, which then falls back to the top-right
            ' placement.
            mLegendLoc = value : Invalidate()
        End Set
    End Property

    ''' <summary>LegendLocation as {x, y}.</summary>
    Public Property _LegendPos() As Double()
        Get
            Return New Double() {mLegendLoc.X, mLegendLoc.Y}
        End Get
        Set(ByVal value As Double())
            ' Needs at least two elements; both values are narrowed to Single.
            LegendLocation = New PointF(CSng(value(0)), CSng(value(1)))
        End Set
    End Property

    Public Property LegendMovable() As Boolean
        Get
            Return mLegendMovable
        End Get
        Set(ByVal value As Boolean)
            ' No repaint: this only governs whether OnMouseDown starts a legend drag.
            mLegendMovable = value
        End Set
    End Property

    ''' <summary>Colour of the frame around the plot area.</summary>
    Public Property _Frame_Color() As Color
        Get
            Return mFrameColor
        End Get
        Set(ByVal value As Color)
            mFrameColor = value : Invalidate()
        End Set
    End Property

    ''' <summary>Which points the user may drag: X and Y (AllWays, XandYaxes, Unrestricted), Y only
    ''' (VerticalMovingOnly); None and Restricted leave the moving to the caller.</summary>
    Public Property _CtrlPntMovingWay() As CtrlPntMovingWays
        Get
            Return mMovingWay
        End Get
        Set(ByVal value As CtrlPntMovingWays)
            ' No repaint; only the mouse handlers read this.
            mMovingWay = value
        End Set
    End Property

    ''' <summary>The Lin/Log toggle buttons of the axes: never, always (Both, UserSelected) or while the pointer is over the chart.</summary>
    Public Property ShowScaleButton() As ScaleButtonDisplay
        Get
            Return mScaleButton
        End Get
        Set(ByVal value As ScaleButtonDisplay)
            mScaleButton = value : Invalidate()
        End Set
    End Property

    ''' <summary>Font size of the tick labels and legend.</summary>
    Public Property AxisLengendFontSize() As Integer
        Get
            Return mAxisFontSize
        End Get
        Set(ByVal value As Integer)
            mAxisFontSize = value : Invalidate()
        End Set
    End Property

    Public Property XTitleFontSize() As Integer
        Get
            Return mXTitleFontSize
        End Get
        Set(ByVal value As Integer)
            mXTitleFontSize = value : Invalidate()
        End Set
    End Property

    Public Property YTitleFontSize() As Integer
        Get
            Return mYTitleFontSize
        End Get
        Set(ByVal value As Integer)
            mYTitleFontSize = value : Invalidate()
        End Set
    End Property

    ''' <summary>When True, spline-fitted curves are cut at SplineCuttingYMin and SplineCuttingYMax.</summary>
    Public Property SplineCutting() As Boolean
        Get
            Return mSplineCutting
        End Get
        Set(ByVal value As Boolean)
            mSplineCutting = value : Invalidate()
        End Set
    End Property

    Public Property SplineCuttingYMax() As Double
        Get
            Return mSplineYMax
        End Get
        Set(ByVal value As Double)
            mSplineYMax = value : Invalidate()
        End Set
    End Property

    Public Property SplineCuttingYMin() As Double
        Get
            Return mSplineYMin
        End Get
        Set(ByVal value As Double)
            mSplineYMin = value : Invalidate()
        End Set
    End Property

    ''' <summary>Draws the marks of curves given an AddMarkColorArray with one colour per point.</summary>
    Public Property MarkUsingDifferentColor() As Boolean
        Get
            Return mMarkDiffColor
        End Get
        Set(ByVal value As Boolean)
            mMarkDiffColor = value : Invalidate()
        End Set
    End Property
#End Region

#Region "Curves"
    ''' <summary>
    ''' Linear search by exact name; with duplicate names only the earliest added is found.
    ''' </summary>
    Private Function FindEntry(ByVal Name As String) As CurveEntry
        For Each c As CurveEntry In mCurves
            If c.Curve.CurveName = Name Then Return c
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing for an out-of-range index, which makes every index-based editor a silent
    ''' no-op.
    ''' </summary>
    Private Function FindEntry(ByVal Index As Integer) As CurveEntry
        If Index < 0 OrElse Index >= mCurves.Count Then Return Nothing
        Return mCurves(Index)
    End Function

    Public Sub _AddCurve(ByVal X() As Double, ByVal Y() As Double, ByVal Name As String)
        Dim crv As New cls_Curve(X, Y)
        ' Defaults give a solid line with width-1 circle marks; line colour, line width and mark
        ' size are left to cls_Curve.
        crv.CurveName = Name
        crv.Deleted = False
        crv.CurveShow = True
        crv.MarkType = cls_Curve.MarkTypes.Circle
        crv.MarkWidth = 1
        crv.LineStyle = DashStyle.Solid
        mCurves.Add(New CurveEntry With {.Curve = crv})
        ' Refits before the repaint so a new curve outside the current range is shown on
        ' auto-scaled axes.
        AutoScaleRange()
        Invalidate()
    End Sub

    Public Sub _AddCurve(ByVal Pts() As PointF, ByVal Name As String)
        ' Splits the points into two parallel Double arrays; an empty PointF array gives two empty
        ' arrays.
        Dim X(UBound(Pts)) As Double, Y(UBound(Pts)) As Double
        For i As Integer = 0 To UBound(Pts)
            X(i) = Pts(i).X
            Y(i) = Pts(i).Y
        Next
        _AddCurve(X, Y, Name)
    End Sub

    ''' <summary>Deletes the first curve of that name; an absent name does nothing.</summary>
    Public Sub _DeleteCurve(ByVal Name As String)
        Dim c As CurveEntry = FindEntry(Name)
        If c Is Nothing Then Exit Sub
        ' Removing a curve may shrink the data extent, hence the refit.
        mCurves.Remove(c)
        AutoScaleRange()
        Invalidate()
    End Sub

    Public Sub _DeleteCurve(ByVal Index As Integer)
        Dim c As CurveEntry = FindEntry(Index)
        If c Is Nothing Then Exit Sub
        mCurves.Remove(c)
        AutoScaleRange()
        Invalidate()
    End Sub

    Public Sub _EditCurveColor(ByVal Name As String, ByVal Value As Color)
        Dim c As CurveEntry = FindEntry(Name)
        ' In the single-line If both the assignment and Invalidate run only when the name is
        ' found; the same holds for the other editors.
        If c IsNot Nothing Then c.Curve.LineColor = Value : Invalidate()
    End Sub

    Public Sub _EditCurveWidth(ByVal Name As String, ByVal Value As Integer)
        Dim c As CurveEntry = FindEntry(Name)
        If c IsNot Nothing Then c.Curve.LineWidth = Value : Invalidate()
    End Sub

    Public Sub _EditCurveStyle(ByVal Name As String, ByVal Value As DashStyle)
        Dim c As CurveEntry = FindEntry(Name)
        If c IsNot Nothing Then c.Curve.LineStyle = Value : Invalidate()
    End Sub

    Public Sub _EditMarkColor(ByVal Name As String, ByVal Value As Color)
        Dim c As CurveEntry = FindEntry(Name)
        If c IsNot Nothing Then c.Curve.MarkColor = Value : Invalidate()
    End Sub

    Public Sub _EditMarkWidth(ByVal Name As String, ByVal Value As Integer)
        Dim c As CurveEntry = FindEntry(Name)
        If c IsNot Nothing Then c.Curve.MarkWidth = Value : Invalidate()
    End Sub

    Public Sub _EditMarkSize(ByVal Name As String, ByVal Value As Integer)
        EditMarkSize(FindEntry(Name), Value)
    End Sub

    Public Sub _EditMarkSize(ByVal Index As Integer, ByVal Value As Integer)
        EditMarkSize(FindEntry(Index), Value)
    End Sub

    ''' <summary>
    ''' Shared by both overloads so name and index lookups behave alike.
    ''' </summary>
    Private Sub EditMarkSize(ByVal c As CurveEntry, ByVal Value As Integer)
        If c IsNot Nothing Then c.Curve.MarkSize = Value : Invalidate()
    End Sub

    Public Sub _EditMarkType(ByVal Name As String, ByVal Value As MarkTypes)
        EditMarkType(FindEntry(Name), Value)
    End Sub

    Public Sub _EditMarkType(ByVal Index As Integer, ByVal Value As MarkTypes)
        EditMarkType(FindEntry(Index), Value)
    End Sub

    Private Sub EditMarkType(ByVal c As CurveEntry, ByVal Value As MarkTypes)
        ' Numeric cast between the two mark enums, relying on their matching order.
        If c IsNot Nothing Then c.Curve.MarkType = CType(Value, cls_Curve.MarkTypes) : Invalidate()
    End Sub

    Public Sub _SetLegendShow(ByVal Name As String, ByVal Value As Boolean)
        Dim c As CurveEntry = FindEntry(Name)
        ' Only DrawLegend reads InLegend; the curve itself is still drawn.
        If c IsNot Nothing Then c.InLegend = Value : Invalidate()
    End Sub

    Public Sub _SetSplineFit(ByVal Name As String, ByVal Value As Boolean)
        Dim c As CurveEntry = FindEntry(Name)
        ' Spline_Check makes DrawCurve draw a cardinal spline through the points instead of
        ' straight segments.
        If c IsNot Nothing Then c.Curve.Spline_Check = Value : Invalidate()
    End Sub

    ''' <summary>One mark colour per point of the curve at Index, used while MarkUsingDifferentColor is True.</summary>
    Public Sub AddMarkColorArray(ByVal Index As Integer, ByVal Colors() As Color)
        Dim c As CurveEntry = FindEntry(Index)
        ' Replaces any earlier array; passing Nothing returns the curve to its single MarkColor.
        If c IsNot Nothing Then c.MarkColors = Colors : Invalidate()
    End Sub

    Public Sub _RePaint()
        Invalidate()
    End Sub

    ''' <summary>Row 0 holds X, row 1 Y; Nothing when no curve has that name.</summary>
    Public Function GetCurveData(ByVal Name As String) As Double(,)
        Dim c As CurveEntry = FindEntry(Name)
        If c Is Nothing Then Return Nothing
        ' For an empty curve this returns a 2-by-0 array, not Nothing.
        Dim n As Integer = c.Curve.DataPntNum
        Dim ret(1, n - 1) As Double
        For i As Integer = 0 To n - 1
            ret(0, i) = c.Curve.Data_x(i)
            ret(1, i) = c.Curve.Data_y(i)
        Next
        Return ret
    End Function

    Public Sub GetCurveData(ByVal Name As String, ByRef X() As Double, ByRef Y() As Double)
        Dim c As CurveEntry = FindEntry(Name)
        ' An unknown name sets both arrays to Nothing.
        If c Is Nothing Then X = Nothing : Y = Nothing : Exit Sub
        Dim n As Integer = c.Curve.DataPntNum
        ReDim X(n - 1)
        ReDim Y(n - 1)
        ' An empty curve leaves both as zero-length arrays.
        If n = 0 Then Exit Sub
        ' The caller gets copies, so changing X and Y does not touch the curve.
        Array.Copy(c.Curve.Data_x, X, n)
        Array.Copy(c.Curve.Data_y, Y, n)
    End Sub

    ''' <summary>Y of the curve at X, linearly interpolated between neighbouring points; 1E+20
    ''' when the curve is absent, empty, or X lies outside its points.</summary>
    Public Function getYatX(ByVal Name As String, ByVal X As Double) As Double
        Dim c As CurveEntry = FindEntry(Name)
        If c Is Nothing Then Return 1.0E+20
        Dim xs() As Double = c.Curve.Data_x, ys() As Double = c.Curve.Data_y
        ' Walks points in stored order and returns the first hit, so X need not be sorted; with xs
        ' = {0, 2}, ys = {10, 20} and X = 0.5, i = 1 brackets X and gives 10 + 10 * 0.5 / 2 =
        ' 12.5.
        For i As Integer = 0 To c.Curve.DataPntNum - 1
            If xs(i) = X Then Return ys(i)
            ' A negative product means X lies strictly between the two neighbours, whichever of
            ' them is larger.
            If i > 0 AndAlso (xs(i - 1) - X) * (xs(i) - X) < 0 Then
                Return ys(i - 1) + (ys(i) - ys(i - 1)) * (X - xs(i - 1)) / (xs(i) - xs(i - 1))
            End If
        Next
        Return 1.0E+20
    End Function
#End Region

#Region "Drawing objects and rectangle"
    ''' <summary>Adds a shape (points in control pixels) drawn over the curves until DeleteDrawObject.</summary>
    Public Sub AddDrawObject(ByVal Obj As clsDrawingObject)
        ' Points stay in control pixels; zoom or scale changes do not move the shape.
        mDrawObjects.Add(Obj)
        Invalidate()
    End Sub

    Public Sub DeleteDrawObject(ByVal Name As String)
        ' Removes every object with that name, not just the first.
        mDrawObjects.RemoveAll(Function(o) o.DrawingObjectName = Name)
        Invalidate()
    End Sub

    ''' <summary>Shows a rectangle from Location by Size (either may be negative) until HideRect.</summary>
    Public Sub ShowRect(ByVal Location As Point, ByVal Size As Size, ByVal Color As Color)
        ' Normalises a negative size: Location (100, 50) with Size (-30, 20) gives a rectangle at
        ' (70, 50) of 30 by 20.
        Dim x As Integer = Math.Min(Location.X, Location.X + Size.Width)
        Dim y As Integer = Math.Min(Location.Y, Location.Y + Size.Height)
        mRect = New Rectangle(x, y, Math.Abs(Size.Width), Math.Abs(Size.Height))
        mRectColor = Color
        mRectShow = True
        Invalidate()
    End Sub

    Public Sub HideRect()
        mRectShow = False
        Invalidate()
    End Sub
#End Region

#Region "Scaling"
    Private Function PlotRect() As Rectangle
        ' Width and height are at least 1 so the pixel mappings never divide by zero; e.g. a
        ' 400-pixel-wide control with left 60 and right 40 borders gives a plot 300 wide starting
        ' at x = 60.
        Return New Rectangle(mBorder(2), mBorder(0), Math.Max(1, Width - mBorder(2) - mBorder(3)), Math.Max(1, Height - mBorder(0) - mBorder(1)))
    End Function

    ''' <summary>Fits the auto-scaled axes to the finite data (positive only on a log axis); an
    ''' equal minimum and maximum is widened so the ticks can be made.</summary>
    Private Sub AutoScaleRange()
        ' Slot 0 holds the X pair of mRange, slot 2 the Y pair.
        If mATx Then FitAxis(True, mScaleX = ScaleTypes.Log_Scale, 0)
        If mATy Then FitAxis(False, mScaleY = ScaleTypes.Log_Scale, 2)
    End Sub

    Private Sub FitAxis(ByVal IsX As Boolean, ByVal IsLog As Boolean, ByVal Slot As Integer)
        ' Starts inverted so that, with no usable value, vmin stays above vmax, which the early
        ' exit below detects.
        Dim vmin As Double = Double.MaxValue, vmax As Double = Double.MinValue
        For Each c As CurveEntry In mCurves
            Dim d() As Double = If(IsX, c.Curve.Data_x, c.Curve.Data_y)
            For i As Integer = 0 To c.Curve.DataPntNum - 1
                Dim v As Double = d(i)
                ' NaN, infinities and, on a log axis, zero and negatives are left out of the
                ' extent.
                If Double.IsNaN(v) OrElse Double.IsInfinity(v) OrElse (IsLog AndAlso v <= 0) Then Continue For
                vmin = Math.Min(vmin, v)
                vmax = Math.Max(vmax, v)
            Next
        Next
        ' No usable data: the previous range stays.
        If vmin > vmax Then Exit Sub
        ' Single-valued data: a log axis widens a decade each way (5 gives 0.5 to 50); a linear
        ' one by 10% of the value (5 gives 4.5 to 5.5), or by 1 around zero (-1 to 1).
        If vmin = vmax Then
            If IsLog Then
                vmin /= 10 : vmax *= 10
            Else
                Dim d As Double = If(vmin = 0, 1, Math.Abs(vmin) * 0.1)
                vmin -= d : vmax += d
            End If
        End If
        mRange(Slot) = vmin
        mRange(Slot + 1) = vmax
    End Sub

    ''' <summary>The range drawn on an axis: a log axis keeps to positive values, and an empty range is widened.</summary>
    Private Sub AxisRange(ByVal Slot As Integer, ByVal IsLog As Boolean, ByRef vmin As Double, ByRef vmax As Double)
        ' Leaves mRange unchanged; only the drawn range is adjusted.
        vmin = mRange(Slot) : vmax = mRange(Slot + 1)
        If IsLog Then
            ' On a log axis a non-positive max becomes 1 and an unusable min becomes three decades
            ' below the max, e.g. {-5, 100} is drawn as 0.1 to 100.
            If vmax <= 0 Then vmax = 1
            If vmin <= 0 OrElse vmin >= vmax Then vmin = vmax / 1000
        ElseIf Not vmax > vmin Then
            vmax = vmin + 1
        End If
    End Sub

    ''' <summary>Position of v along an axis as a fraction of its length.</summary>
    Private Function AxisFraction(ByVal v As Double, ByVal Slot As Integer, ByVal IsLog As Boolean) As Double
        ' Both ends come from AxisRange so positions agree with the drawn ticks; e.g. linear 0..10
        ' maps 2.5 to 0.25, and log 1..1000 maps 10 to 1/3.
        Dim a, b As Double
        AxisRange(Slot, IsLog, a, b)
        If IsLog Then Return (Math.Log10(v) - Math.Log10(a)) / (Math.Log10(b) - Math.Log10(a))
        Return (v - a) / (b - a)
    End Function

    ''' <summary>
    ''' Inverse of AxisFraction: fraction 0.5 on a log 1..100 axis gives 10.
    ''' </summary>
    Private Function AxisValue(ByVal f As Double, ByVal Slot As Integer, ByVal IsLog As Boolean) As Double
        Dim a, b As Double
        AxisRange(Slot, IsLog, a, b)
        If IsLog Then Return Math.Pow(10, Math.Log10(a) + f * (Math.Log10(b) - Math.Log10(a)))
        Return a + f * (b - a)
    End Function

    ''' <summary>
    ''' Y is inverted because pixel rows grow downwards: fraction 0 lands on the plot's bottom edge.
    ''' </summary>
    Private Function ToPixelF(ByVal X As Double, ByVal Y As Double) As PointF
        Dim r As Rectangle = PlotRect()
        Dim fx As Double = AxisFraction(X, 0, mScaleX = ScaleTypes.Log_Scale)
        Dim fy As Double = AxisFraction(Y, 2, mScaleY = ScaleTypes.Log_Scale)
        ' Clamp bounds the result so far-off or undefined values, such as log10 of a non-positive
        ' number, still give finite pixel coordinates.
        Return New PointF(CSng(Clamp(r.Left + fx * r.Width)), CSng(Clamp(r.Bottom - fy * r.Height)))
    End Function

    Private Shared Function Clamp(ByVal v As Double) As Double
        ' Math.Max and Math.Min pass NaN through, so it is mapped explicitly to the lower bound.
        If Double.IsNaN(v) Then Return -100000.0
        Return Math.Max(-100000.0, Math.Min(100000.0, v))
    End Function

    Public Function ConvertXYToPBPos(ByVal Pnt As dblPoint) As Point
        Dim p As PointF = ToPixelF(Pnt.X, Pnt.Y)
        ' Rounds to the nearest pixel.
        Return New Point(CInt(Math.Round(p.X)), CInt(Math.Round(p.Y)))
    End Function

    Public Function ConvertPBPosToXY(ByVal Pnt As Point) As dblPoint
        ' Not clamped: a pixel outside the plot gives a value beyond the axis range, e.g. left of
        ' the plot gives X below the minimum.
        Dim r As Rectangle = PlotRect()
        Dim ret As dblPoint
        ret.X = AxisValue((Pnt.X - r.Left) / r.Width, 0, mScaleX = ScaleTypes.Log_Scale)
        ret.Y = AxisValue((r.Bottom - Pnt.Y) / r.Height, 2, mScaleY = ScaleTypes.Log_Scale)
        Return ret
    End Function

    ''' <summary>
    ''' Uses the adjusted range from AxisRange; if a generator throws OverflowException, only the
    ''' two ends are ticked.
    ''' </summary>
    Private Function Ticks(ByVal Slot As Integer, ByVal IsLog As Boolean, ByVal n As Integer) As Double()
        Dim a, b As Double
        AxisRange(Slot, IsLog, a, b)
        Try
            If IsLog Then Return GenerateLogTick(n, a, b).TickValue
            Return GenerateLinearTick(n, a, b).TickValue
        Catch ex As OverflowException
            Return New Double() {a, b}
        End Try
    End Function
#End Region

#Region "Painting"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Paints before the base call so Paint event handlers draw on top of the chart.
        DrawChart(e.Graphics)
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>The whole chart as it is drawn on screen.</summary>
    Public Function GetWholeBMP() As Bitmap
        ' At least 1 by 1 because a Bitmap cannot have a zero size; the caller receives the bitmap
        ' and should dispose it.
        Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
        Using g As Graphics = Graphics.FromImage(bmp)
            DrawChart(g)
        End Using
        Return bmp
    End Function

    Private Sub DrawChart(ByVal g As Graphics)
        ' Refits on each paint so auto-scaled axes follow data changed by point drags.
        AutoScaleRange()
        Dim r As Rectangle = PlotRect()
        Dim logX As Boolean = mScaleX = ScaleTypes.Log_Scale, logY As Boolean = mScaleY = ScaleTypes.Log_Scale
        ' The frame colour fills the whole control first; the plot area is then whitened.
        g.Clear(mFrameColor)
        g.FillRectangle(Brushes.White, r)
        Using fnt As New Font(Font.FontFamily, Math.Max(1, mAxisFontSize), GraphicsUnit.Pixel), _
              gridPen As New Pen(Color.LightGray) With {.DashStyle = DashStyle.Dot}
            ' A dotted grid line and a label centred under the plot for each X tick.
            For Each v As Double In Ticks(0, logX, mTickX)
                Dim px As Single = CSng(r.Left + AxisFraction(v, 0, logX) * r.Width)
                g.DrawLine(gridPen, px, r.Top, px, r.Bottom)
                Dim s As String = Format(v, mDigitX)
                Dim sz As SizeF = g.MeasureString(s, fnt)
                g.DrawString(s, fnt, Brushes.Black, px - sz.Width / 2, r.Bottom + 3)
            Next
            ' Y labels are right-aligned 3 pixels left of the plot and vertically centred on their
            ' grid line.
            For Each v As Double In Ticks(2, logY, mTickY)
                Dim py As Single = CSng(r.Bottom - AxisFraction(v, 2, logY) * r.Height)
                g.DrawLine(gridPen, r.Left, py, r.Right, py)
                Dim s As String = Format(v, mDigitY)
                Dim sz As SizeF = g.MeasureString(s, fnt)
                g.DrawString(s, fnt, Brushes.Black, r.Left - sz.Width - 3, py - sz.Height / 2)
            Next
            DrawTitles(g, r)
            ' Clips to the plot so curves and shapes beyond the range are cut at its edge; the old
            ' clip is restored before the frame, legend and buttons are drawn.
            Dim oldClip As Region = g.Clip
            g.SetClip(r)
            g.SmoothingMode = SmoothingMode.AntiAlias
            For Each c As CurveEntry In mCurves
                DrawCurve(g, c, r)
            Next
            For Each o As clsDrawingObject In mDrawObjects
                DrawObject(g, o)
            Next
            g.SmoothingMode = SmoothingMode.None
            g.Clip = oldClip
            g.DrawRectangle(Pens.Black, r)
            If mShowLegend Then DrawLegend(g, fnt, r)
            ' Each button shows the scale it switches to, not the current one.
            If ScaleButtonsShown() Then
                g.FillRectangle(Brushes.White, ScaleButtonRect(True))
                g.DrawRectangle(Pens.Gray, ScaleButtonRect(True))
                g.DrawString(If(logX, "Lin", "Log"), fnt, Brushes.Black, ScaleButtonRect(True).Location)
                g.FillRectangle(Brushes.White, ScaleButtonRect(False))
                g.DrawRectangle(Pens.Gray, ScaleButtonRect(False))
                g.DrawString(If(logY, "Lin", "Log"), fnt, Brushes.Black, ScaleButtonRect(False).Location)
            End If
        End Using
        ' Drawn after the font block and outside the clip, so the rectangle can span the borders.
        If mRectShow Then
            Using p As New Pen(mRectColor)
                g.DrawRectangle(p, mRect)
            End Using
        End If
    End Sub

    Private Sub DrawTitles(ByVal g As Graphics, ByVal r As Rectangle)
        Using fx As New Font(Font.FontFamily, Math.Max(1, mXTitleFontSize), GraphicsUnit.Pixel), _
              fy As New Font(Font.FontFamily, Math.Max(1, mYTitleFontSize), GraphicsUnit.Pixel)
            Dim sz As SizeF = g.MeasureString(mLabelX, fx)
            ' The X label sits at the control's bottom edge and the title above the plot, both
            ' centred on the plot width; the title uses the X title font.
            g.DrawString(mLabelX, fx, Brushes.Black, r.Left + (r.Width - sz.Width) / 2, Height - sz.Height - 2)
            sz = g.MeasureString(mTitle, fx)
            g.DrawString(mTitle, fx, Brushes.Black, r.Left + (r.Width - sz.Width) / 2, Math.Max(0, r.Top - sz.Height - 2))
            sz = g.MeasureString(mLabelY, fy)
            Dim st As GraphicsState = g.Save()
            ' Rotating by -90 degrees makes the text run upwards from the origin, so placing the
            ' origin half the text length below the plot's centre centres the label vertically.
            g.TranslateTransform(2, r.Top + (r.Height + sz.Width) / 2)
            g.RotateTransform(-90)
            g.DrawString(mLabelY, fy, Brushes.Black, 0, 0)
            g.Restore(st)
        End Using
    End Sub

    Private Sub DrawCurve(ByVal g As Graphics, ByVal c As CurveEntry, ByVal r As Rectangle)
        Dim crv As cls_Curve = c.Curve
        Dim logX As Boolean = mScaleX = ScaleTypes.Log_Scale, logY As Boolean = mScaleY = ScaleTypes.Log_Scale
        Dim pts As New List(Of PointF), ids As New List(Of Integer)
        For i As Integer = 0 To crv.DataPntNum - 1
            ' Points with non-positive values on a log axis are skipped; ids keeps each kept
            ' point's original index so mark colours still line up.
            If (logX AndAlso crv.Data_x(i) <= 0) OrElse (logY AndAlso crv.Data_y(i) <= 0) Then Continue For
            pts.Add(ToPixelF(crv.Data_x(i), crv.Data_y(i)))
            ids.Add(i)
        Next
        ' A line needs two drawable points; LineWidth 0 or less hides the line but not the marks.
        If crv.LineWidth > 0 AndAlso pts.Count > 1 Then
            Using p As New Pen(crv.LineColor, crv.LineWidth)
                ' A Custom style is not applied, so the pen keeps its default solid style.
                If crv.LineStyle <> DashStyle.Custom Then p.DashStyle = crv.LineStyle
                If crv.Spline_Check Then
                    Dim st As GraphicsState = g.Save()
                    If mSplineCutting Then
                        ' Only the pixel rows of the two cut levels matter, so any X works here;
                        ' the clip becomes the plot-wide band between them.
                        Dim top As Single = ToPixelF(1, mSplineYMax).Y, bottom As Single = ToPixelF(1, mSplineYMin).Y
                        g.IntersectClip(New RectangleF(r.Left, Math.Min(top, bottom), r.Width, Math.Abs(bottom - top)))
                    End If
                    g.DrawCurve(p, pts.ToArray)
                    ' Restoring drops the band clip and leaves the plot clip for the next curve.
                    g.Restore(st)
                Else
                    g.DrawLines(p, pts.ToArray)
                End If
            End Using
        End If
        ' Marks are skipped for type None or a non-positive size.
        If crv.MarkType = cls_Curve.MarkTypes.None OrElse crv.MarkSize <= 0 Then Exit Sub
        Dim useArray As Boolean = mMarkDiffColor AndAlso c.MarkColors IsNot Nothing
        For k As Integer = 0 To pts.Count - 1
            Dim col As Color = crv.MarkColor
            ' Points past the colour array's end keep MarkColor.
            If useArray AndAlso ids(k) <= UBound(c.MarkColors) Then col = c.MarkColors(ids(k))
            ' Pen width is at least 1 so hollow marks stay visible.
            DrawMark(g, CType(crv.MarkType, MarkTypes), pts(k), crv.MarkSize, col, Math.Max(1, crv.MarkWidth))
        Next
    End Sub

    Private Shared Sub DrawMark(ByVal g As Graphics, ByVal Type As MarkTypes, ByVal c As PointF, ByVal Size As Integer, ByVal Col As Color, ByVal PenWidth As Integer)
        ' h is half the size; every mark fits a Size-by-Size box centred on the point.
        Dim h As Single = Size / 2.0F
        Dim shape() As PointF = Nothing
        Select Case Type
            Case MarkTypes.Diamond, MarkTypes.Diamond_Solid
                shape = {New PointF(c.X, c.Y - h), New PointF(c.X + h, c.Y), New PointF(c.X, c.Y + h), New PointF(c.X - h, c.Y)}
            Case MarkTypes.Triangle, MarkTypes.Triangle_Solid
                shape = {New PointF(c.X, c.Y - h), New PointF(c.X + h, c.Y + h), New PointF(c.X - h, c.Y + h)}
            Case MarkTypes.DownTriangle
                ' The downward triangle has no solid variant, so it is always outlined.
                shape = {New PointF(c.X, c.Y + h), New PointF(c.X + h, c.Y - h), New PointF(c.X - h, c.Y - h)}
        End Select
        Dim solid As Boolean = Type = MarkTypes.Circle_Solid OrElse Type = MarkTypes.Square_Solid OrElse Type = MarkTypes.Diamond_Solid OrElse Type = MarkTypes.Triangle_Solid
        Dim box As New RectangleF(c.X - h, c.Y - h, Size, Size)
        Using p As New Pen(Col, PenWidth), b As New SolidBrush(Col)
            Select Case Type
                Case MarkTypes.Circle, MarkTypes.Circle_Solid
                    If solid Then g.FillEllipse(b, box) Else g.DrawEllipse(p, box)
                Case MarkTypes.Square, MarkTypes.Square_Solid
                    If solid Then g.FillRectangle(b, box) Else g.DrawRectangle(p, box.X, box.Y, box.Width, box.Height)
                Case Else
                    ' Diamonds and triangles use the polygon built above.
                    If solid Then g.FillPolygon(b, shape) Else g.DrawPolygon(p, shape)
            End Select
        End Using
    End Sub

    Private Shared Sub DrawObject(ByVal g As Graphics, ByVal o As clsDrawingObject)
        ' Deleted objects and objects without points are skipped.
        If o.DrawingObjectDeleted OrElse o.DrawingPointCollect Is Nothing OrElse o.DrawingPointCollect.Length = 0 Then Exit Sub
        Dim pts() As Point = o.DrawingPointCollect
        ' Falls back to a black pen and, below, a grey brush when none is set.
        Dim pen As Pen = If(o.DrawingPen, Pens.Black)
        Dim brush As Brush = Nothing
        Select Case o.DrawingBrushType
            Case clsDrawingObject.BrushTypes.HatchBrush : brush = o.DrawingHatchBrush
            Case clsDrawingObject.BrushTypes.LinearGradienBrush : brush = o.DrawingLinearGradientBrush
            Case Else : brush = o.DrawingSolidBrush
        End Select
        If brush Is Nothing Then brush = Brushes.Gray
        Dim box As Rectangle
        ' With two or more points the box spans the first two as opposite corners; with one point
        ' it is an ellipse-sized box centred on it.
        If pts.Length > 1 Then
            box = Rectangle.FromLTRB(Math.Min(pts(0).X, pts(1).X), Math.Min(pts(0).Y, pts(1).Y), Math.Max(pts(0).X, pts(1).X), Math.Max(pts(0).Y, pts(1).Y))
        Else
            box = New Rectangle(pts(0).X - o.DrawingEllipseWidth \ 2, pts(0).Y - o.DrawingEllipseHeight \ 2, o.DrawingEllipseWidth, o.DrawingEllipseHeight)
        End If
        Select Case o.DrawingObjectType
            ' Lines and outline polygons need two points and filled polygons three; the other
            ' types use the box.
            Case clsDrawingObject.ObjectTypes.DrawLine : If pts.Length > 1 Then g.DrawLines(pen, pts)
            Case clsDrawingObject.ObjectTypes.DrawRectangle : g.DrawRectangle(pen, box)
            Case clsDrawingObject.ObjectTypes.DrawPolygon : If pts.Length > 1 Then g.DrawPolygon(pen, pts)
            Case clsDrawingObject.ObjectTypes.DrawEllipse : g.DrawEllipse(pen, box)
            Case clsDrawingObject.ObjectTypes.FillRectangle : g.FillRectangle(brush, box)
            Case clsDrawingObject.ObjectTypes.FillPolygon : If pts.Length > 2 Then g.FillPolygon(brush, pts)
            Case clsDrawingObject.ObjectTypes.FillEllipse : g.FillEllipse(brush, box)
        End Select
    End Sub

    Private Sub DrawLegend(ByVal g As Graphics, ByVal fnt As Font, ByVal r As Rectangle)
        ' Only legend-flagged curves are listed, in curve order.
        Dim shown As List(Of CurveEntry) = mCurves.FindAll(Function(c) c.InLegend)
        ' An empty rectangle stops OnMouseDown from starting a legend drag.
        If shown.Count = 0 Then mLegendRect = RectangleF.Empty : Exit Sub
        Dim w As Single = 0, lh As Single = fnt.GetHeight(g) + 2
        For Each c As CurveEntry In shown
            w = Math.Max(w, g.MeasureString(c.Curve.CurveName, fnt).Width)
        Next
        ' 30 pixels cover the 20-pixel sample line and its margins before the name at +26.
        w += 30
        Dim loc As PointF = mLegendLoc
        ' Default placement: top-right of the plot, 5 pixels in.
        If loc.IsEmpty Then loc = New PointF(r.Right - w - 5, r.Top + 5)
        ' Stored for hit-testing; the height is one row per entry plus 4 pixels of padding.
        mLegendRect = New RectangleF(loc.X, loc.Y, w, lh * shown.Count + 4)
        g.FillRectangle(Brushes.White, mLegendRect)
        g.DrawRectangle(Pens.Gray, mLegendRect.X, mLegendRect.Y, mLegendRect.Width, mLegendRect.Height)
        For k As Integer = 0 To shown.Count - 1
            ' Vertical centre of row k, rows starting 2 pixels below the top edge.
            Dim y As Single = loc.Y + 2 + k * lh + lh / 2
            Using p As New Pen(shown(k).Curve.LineColor, Math.Max(1, shown(k).Curve.LineWidth))
                g.DrawLine(p, loc.X + 3, y, loc.X + 23, y)
            End Using
            g.DrawString(shown(k).Curve.CurveName, fnt, Brushes.Black, loc.X + 26, y - lh / 2 + 1)
        Next
    End Sub

    Private Function ScaleButtonsShown() As Boolean
        Return mScaleButton = ScaleButtonDisplay.Both OrElse mScaleButton = ScaleButtonDisplay.UserSelected OrElse (mScaleButton = ScaleButtonDisplay.OnMouseOver AndAlso mMouseInside)
    End Function

    ''' <summary>The X button sits right of the X axis' end, the Y button above the Y axis.</summary>
    Private Function ScaleButtonRect(ByVal IsX As Boolean) As Rectangle
        Dim r As Rectangle = PlotRect()
        ' The X button sits at the control's right edge just under the plot, the Y button at the
        ' left edge just above it; both are 24 by 14.
        If IsX Then Return New Rectangle(Math.Max(0, Width - 26), r.Bottom + 2, 24, 14)
        Return New Rectangle(2, Math.Max(0, r.Top - 16), 24, 14)
    End Function
#End Region

#Region "Mouse"
    ''' <summary>
    ''' Returns the first point within 4 pixels in both directions, searching curves in list order;
    ''' Index is written only on a hit.
    ''' </summary>
    Private Function HitPoint(ByVal Pos As Point, ByRef Index As Integer) As cls_Curve
        For Each c As CurveEntry In mCurves
            For i As Integer = 0 To c.Curve.DataPntNum - 1
                Dim p As PointF = ToPixelF(c.Curve.Data_x(i), c.Curve.Data_y(i))
                If Math.Abs(p.X - Pos.X) <= 4 AndAlso Math.Abs(p.Y - Pos.Y) <= 4 Then
                    Index = i
                    Return c.Curve
                End If
            Next
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        mLastPos = e.Location
        ' Order matters: scale buttons, then legend, then border, then point pickup; each earlier
        ' match ends handling, so a button click or legend grab raises no MouseDown.
        If ScaleButtonsShown() Then
            If ScaleButtonRect(True).Contains(e.Location) Then
                ' Goes through the property so the axis is refitted and repainted.
                _ScaleType_x = If(mScaleX = ScaleTypes.Log_Scale, ScaleTypes.Linear_Scale, ScaleTypes.Log_Scale)
                Exit Sub
            ElseIf ScaleButtonRect(False).Contains(e.Location) Then
                _ScaleType_y = If(mScaleY = ScaleTypes.Log_Scale, ScaleTypes.Linear_Scale, ScaleTypes.Log_Scale)
                Exit Sub
            End If
        End If
        If mShowLegend AndAlso mLegendMovable AndAlso e.Button = MouseButtons.Left AndAlso mLegendRect.Contains(e.Location) Then
            mLegendDrag = True
            ' The offset keeps the grab point under the pointer while OnMouseMove moves the
            ' legend.
            mLegendOffset = New PointF(e.X - mLegendRect.X, e.Y - mLegendRect.Y)
            Exit Sub
        End If
        If Not PlotRect().Contains(e.Location) Then
            RaiseEvent MouseDownOnBorder(Me, e)
            Exit Sub
        End If
        ' Only a left press with dragging allowed picks a point; a miss sets mDragCurve to
        ' Nothing, so no drag starts.
        If e.Button = MouseButtons.Left AndAlso mMovingWay <> CtrlPntMovingWays.None AndAlso mMovingWay <> CtrlPntMovingWays.Restricted Then
            mDragCurve = HitPoint(e.Location, mDragIndex)
        End If
        Dim v As dblPoint = ConvertPBPosToXY(e.Location)
        ' MouseDown fires whether or not a point was picked.
        RaiseEvent MouseDown(Me, e, v.X, v.Y)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        mLastPos = e.Location
        ' The first move after entering repaints so OnMouseOver buttons appear.
        If Not mMouseInside Then
            mMouseInside = True
            If mScaleButton = ScaleButtonDisplay.OnMouseOver Then Invalidate()
        End If
        Dim v As dblPoint = ConvertPBPosToXY(e.Location)
        If mLegendDrag Then
            ' Goes through LegendLocation, which repaints.
            LegendLocation = New PointF(e.X - mLegendOffset.X, e.Y - mLegendOffset.Y)
        ElseIf mDragCurve IsNot Nothing Then
            ' VerticalMovingOnly keeps the point's X; the other allowed modes take both
            ' coordinates from the pointer.
            Dim nx As Double = If(mMovingWay = CtrlPntMovingWays.VerticalMovingOnly, mDragCurve.Data_x(mDragIndex), v.X)
            ' The point is rewritten on every move; with auto-scale on, the next paint refits the
            ' range around it.
            mDragCurve.EditData(mDragIndex, nx, v.Y)
            Invalidate()
        End If
        ' Raised for every move, including during drags.
        RaiseEvent MouseMove(Me, e, v.X, v.Y)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Ends any drag, whichever button was released.
        mLegendDrag = False
        mDragCurve = Nothing
        Dim v As dblPoint = ConvertPBPosToXY(e.Location)
        RaiseEvent MouseUp(Me, e, v.X, v.Y)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim r As Rectangle = PlotRect()
        ' Inside the plot, data coordinates; outside, below the plot from its left edge rightwards
        ' is the X axis region, left of the plot splits at its vertical middle, the bottom-left
        ' corner counts as the lower Y region, and above or right of the plot raises nothing.
        If r.Contains(e.Location) Then
            Dim v As dblPoint = ConvertPBPosToXY(e.Location)
            RaiseEvent MouseDblClick(Me, e, v.X, v.Y)
        ElseIf e.Y >= r.Bottom AndAlso e.X >= r.Left Then
            RaiseEvent MouseDoubleClickOnXaxisRegion(Me, e)
        ElseIf e.X < r.Left AndAlso e.Y < r.Top + r.Height \ 2 Then
            RaiseEvent MouseDoubleClickOnYaxisUpperRegion(Me, e)
        ElseIf e.X < r.Left Then
            RaiseEvent MouseDoubleClickOnYaxisLowerRegion(Me, e)
        End If
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Raised for every wheel turn, with pixel arguments only.
        RaiseEvent MouseWheelOnChart(Me, e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Clearing drag state here ends a drag when the pointer leaves, even with the button held.
        mMouseInside = False
        mLegendDrag = False
        mDragCurve = Nothing
        If mScaleButton = ScaleButtonDisplay.OnMouseOver Then Invalidate()
        ' MouseLeave carries no position, so one is built from the last move or press.
        RaiseEvent MouseLeave(Me, New MouseEventArgs(MouseButtons.None, 0, mLastPos.X, mLastPos.Y, 0))
    End Sub
#End Region

End Class
