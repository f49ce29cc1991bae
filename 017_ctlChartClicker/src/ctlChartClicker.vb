' Turns a background chart image into editable curve data. A picture is loaded by pasting, by
' SetOriginPicture or by a generated default. Reference points in mCoordinateInfo then map image
' pixels to chart X/Y values. Control points live in mData, a 1-based VB Collection of clsDataPnt.
' Create_Plot redraws them on every paint, either as a spline or as a polyline sorted by X. The
' spline samples in mSplinedPntX/Y are shared by drawing, ExportSplinePntXYArray, GetSplinedY and
' GetMaxValue, and are clamped by boundaries and Y limits. SetCtrlPnt and RecalculateAllData do
' nothing until a background is set and the coordinates are valid.
Imports MathTool.clsFitting

Partial Public Class ctlChartClicker

    ''' <summary>
    ''' One control point. ImgPos is its position in original-image pixels and Value is its chart
    ''' coordinate. Points with FixPoint are drawn smaller and in gray, and GetOnPntID skips them.
    ''' MirrorPnt makes Pop_DeleteSingleCtrlPnt also remove the partner point at the negated X.
    ''' </summary>
    <Serializable()>
    Class clsDataPnt
        Public ImgPos As PointF
        Public Value As PointF
        Public FixPoint As Boolean
        Public MirrorPnt As Boolean

        ''' <summary>
        ''' Every field is a value type (PointF or Boolean), so the memberwise copy shares no state
        ''' with the original. SetCtrlPnt and GetCtrlPntCollection rely on this to keep callers from
        ''' editing mData.
        ''' </summary>
        Function Clone() As clsDataPnt
            Return DirectCast(Me.MemberwiseClone(), clsDataPnt)
        End Function

    End Class

    '--Properties--
    Enum ChartMode
        Polar
        Rect
        Polar360
    End Enum

    ''' <summary>
    ''' Passed to the coordinate info's GetForbidenArea and InForbidenarea. The explicit values make
    ''' Whole 0, Right 1, Left -1 and UpperArea 2.
    ''' </summary>
    Enum EditableAreas
        Whole
        Right
        Left = -1
        UpperArea = 2
    End Enum

    Public Property LowBound As Double
        Get
            Return mLowBound
        End Get
        Set(value As Double)
            mLowBound = value
        End Set
    End Property

    Public Property HiBound As Double
        Get
            Return mHiBound
        End Get
        Set(value As Double)
            mHiBound = value
        End Set
    End Property

    ''' <summary>
    ''' When True, suppresses DataChanged, DataAdded, PasteBitmapDone and SetRefPointCanceled.
    ''' MouseUp and SplineMaxValueUpdated are raised regardless of this flag.
    ''' </summary>
    Public Property HideEvent As Boolean
        Get
            Return mHideEvent
        End Get
        Set(value As Boolean)
            mHideEvent = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the mode swaps in a brand-new coordinate object, which drops any reference points
    ''' already placed. Polar and Polar360 share the polar coordinate type and differ only in the
    ''' wrap-around spline handling. The setter neither touches mData nor repaints.
    ''' </summary>
    Public Property ChartType() As ChartMode
        Get
            Return mChartMode
        End Get
        Set(ByVal value As ChartMode)

            mChartMode = value

            Select Case value
                Case ChartMode.Polar
                    mCoordinateInfo = New clsPolarCoordinateInfo
                Case ChartMode.Rect
                    mCoordinateInfo = New clsLinearCoordinateInfo
                Case ChartMode.Polar360
                    mCoordinateInfo = New clsPolarCoordinateInfo
            End Select

        End Set
    End Property

    Public Property EditableArea() As EditableAreas
        Get
            Return mEditRange
        End Get
        Set(ByVal value As EditableAreas)
            ' A repaint is needed because the gray forbidden-area overlay in Create_Plot is
            ' derived from this value.
            mEditRange = value
            pbChart.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' True draws a fitted spline, which needs at least three points. False draws straight segments
    ''' through the control points after sorting them by X.
    ''' </summary>
    Public Property SplineFitted() As Boolean
        Get
            Return mSplineFitted
        End Get
        Set(ByVal value As Boolean)
            mSplineFitted = value
        End Set
    End Property

    Public Property MirrorInput() As Boolean
        Get
            Return mMirrorInput
        End Get
        Set(ByVal value As Boolean)
            mMirrorInput = value
        End Set
    End Property

    Public Property AutoAddBoundaryPnt() As Boolean
        Get
            Return mAutoAddBoundaryPnt
        End Get
        Set(ByVal value As Boolean)
            mAutoAddBoundaryPnt = value
        End Set
    End Property

    Public Property MaxXValue() As Double
        Get
            Return mMaxXValue
        End Get
        Set(ByVal value As Double)
            mMaxXValue = value
        End Set
    End Property

    Public Property MinXValue() As Double
        Get
            Return mMinXValue
        End Get
        Set(ByVal value As Double)
            mMinXValue = value
        End Set
    End Property

    Public Property SplineEdgeValueAtMinX() As Double
        Get
            Return mSplineEdgeValueAtMinX
        End Get
        Set(ByVal value As Double)
            mSplineEdgeValueAtMinX = value
        End Set
    End Property

    Public Property SplineEdgeValueAtMaxX() As Double
        Get
            Return mSplineEdgeValueAtMaxX
        End Get
        Set(ByVal value As Double)
            mSplineEdgeValueAtMaxX = value
        End Set
    End Property

    ''' <summary>
    ''' Every spline sample is clamped into the range MinYvalue to MaxYvalue inside
    ''' ModifiyDataWithBoundary. The defaults are 0 and 1E+10.
    ''' </summary>
    Public Property MinYvalue() As Double
        Get
            Return mMinYvalue
        End Get
        Set(ByVal value As Double)
            mMinYvalue = value
        End Set
    End Property

    Public Property MaxYvalue() As Double
        Get
            Return mMaxYvalue
        End Get
        Set(ByVal value As Double)
            mMaxYvalue = value
        End Set
    End Property

    Public Property CtrlPntColor() As Color
        Get
            Return mCtrlPntColor
        End Get
        Set(ByVal value As Color)
            mCtrlPntColor = value
        End Set
    End Property

    Public Property SplineColor() As Color
        Get
            Return mSplineColor
        End Get
        Set(ByVal value As Color)
            mSplineColor = value
        End Set
    End Property

    ''' <summary>
    ''' Number of spline samples drawn per paint. It is also the sample count ExportSplinePntXYArray
    ''' uses when no SamplingNum is given.
    ''' </summary>
    Public Property FitPntCount() As Integer
        Get
            Return mFitPntCount
        End Get
        Set(ByVal value As Integer)
            mFitPntCount = value
        End Set
    End Property

    Public Property PopupMenuAllowed As Boolean
        Get
            Return mPopupMenuAllowed
        End Get
        Set(value As Boolean)
            mPopupMenuAllowed = value
        End Set
    End Property

    ''' <summary>
    ''' Each of these setters rebuilds the whole menu so that the new visible or enabled state takes
    ''' effect at once.
    ''' </summary>
    Public Property PopupMenuPasteVisible As Boolean
        Set(value As Boolean)
            mPopupMenuPasteVisible = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuPasteVisible
        End Get
    End Property
    Public Property PopupMenuDeleteVisible As Boolean
        Set(value As Boolean)
            mPopupMenuDeleteVisible = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuDeleteVisible
        End Get
    End Property
    Public Property PopupMenuClearVisible As Boolean
        Set(value As Boolean)
            mPopupMenuClearVisible = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuClearVisible
        End Get
    End Property
    Public Property PopupMenuPasteEnabled As Boolean
        Set(value As Boolean)
            mPopupMenuPasteEnable = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuPasteEnable
        End Get
    End Property
    Public Property PopupMenuDeleteEnabled As Boolean
        Set(value As Boolean)
            mPopupMenuDeleteEnable = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuDeleteEnable
        End Get
    End Property
    Public Property PopupMenuClearEnabled As Boolean
        Set(value As Boolean)
            mPopupMenuClearEnable = value
            CreatePopUpMenu()
        End Set
        Get
            Return mPopupMenuClearEnable
        End Get
    End Property

    Public Property ShowBoundaryLines As Boolean
        Set(value As Boolean)
            mShowBoundaryLines = value
            ' Repaints so that the gray boundary polylines appear or disappear immediately.
            pbChart.Refresh()
        End Set
        Get
            Return mShowBoundaryLines
        End Get
    End Property


#Region "delcarations"

    '--Properties--
    Friend mChartMode As ChartMode = ChartMode.Rect
    Friend mSplineFitted As Boolean = True
    Friend mMirrorInput As Boolean = False
    Friend mAutoAddBoundaryPnt As Boolean = False
    Friend mEditRange As EditableAreas = EditableAreas.Whole
    Friend mBackgroundPicSet As Boolean = False
    Friend mCurveCutoff As Boolean = False

    Friend mMaxXValue As Double = 180
    Friend mMinXValue As Double = 0

    Friend mSplineEdgeValueAtMinX As Double = 0
    Friend mSplineEdgeValueAtMaxX As Double = 0

    Friend mMinYvalue As Double = 0
    Friend mMaxYvalue As Double = 1E+10

    Friend mCtrlPntColor As Color = Color.Red
    Friend mSplineColor As Color = Color.GreenYellow
    Friend mFitPntCount As Integer = 150

    '--Data--
    Protected mCoordinateInfo As clsBaseCoordinateInfo = New clsLinearCoordinateInfo
    ''' <summary>
    ''' 1-based index into mData of the point under the mouse, or -1 when there is none.
    ''' Pop_DeleteSingleCtrlPnt reads it to know which point to remove.
    ''' </summary>
    Protected mMouseOnPntID As Integer = -1

    '--Drawing--
    Friend mOPMode As OperationMode = OperationMode.Normal
    ''' <summary>
    ''' Keeps points in insertion order, not sorted by X. Removing an item shifts the index of every
    ''' later item down by one.
    ''' </summary>
    Protected mData As New Collection
    ''' <summary>
    ''' The result of the most recent spline fit. Each paint with fitting on overwrites it, and so
    ''' does each export. GetSplinedY and GetMaxValue read whichever run came last.
    ''' </summary>
    Friend mSplinedPntX() As Double
    Friend mSplinedPntY() As Double

    '--Popup Menu--
    Protected mPopupMenu As New ContextMenuStrip
    ''' <summary>
    ''' Picture-box pixel position that the paint handler converts into the coordinate readout.
    ''' </summary>
    Protected mCurrentMousePos As Point

    '--Position Info--
    Friend mShowPosInfo As Boolean = False
    '--Boundary--
    Friend mBoundaryX() As Double
    Friend mBoundaryYMin() As Double
    Friend mBoundaryYMax() As Double
    Friend mShowBoundaryLines As Boolean = False

    Friend mPopupMenuAllowed As Boolean = True
    Friend mPopupMenuPasteVisible As Boolean = True
    Friend mPopupMenuPasteEnable As Boolean = True
    Friend mPopupMenuDeleteVisible As Boolean = True
    Friend mPopupMenuDeleteEnable As Boolean = True
    Friend mPopupMenuClearVisible As Boolean = True
    Friend mPopupMenuClearEnable As Boolean = True

    Friend mHideEvent As Boolean = False
    Friend mLowBound As Double = -90
    Friend mHiBound As Double = 90

#Region "Multi Click Delay"

#End Region

#End Region


    '--Events--
    Public Event DataChanged(ByVal sender As Object, ByVal PntID As Integer)
    Public Event SetRefPointDone(ByVal sender As Object, ByVal RefPntNum As Integer)
    Public Event SetRefPointCanceled(ByVal sender As Object, ByVal RefPntNum As Integer)
    Public Event PasteBitmapDone(ByVal sender As Object)
    Public Event DataCleared(ByVal sender As Object)
    Public Event DataAdded(ByVal sender As Object, ByVal PntID As Integer)
    Public Event MouseUp()
    Public Event SplineMaxValueUpdated()

    ''' <summary>
    ''' Index and value of the largest clamped spline Y, both set by ModifiyDataWithBoundary. The
    ''' stored value is compared on each run to decide whether to raise SplineMaxValueUpdated.
    ''' </summary>
    Protected mSplinedMaxYID As Integer = -1
    Protected mSPlinedMaxYValue As Double = 0

#Region "Initialization "

    ''' <summary>
    ''' The move and down handlers are attached explicitly here instead of through Handles clauses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler pbChart.MouseMove, AddressOf pbChart_MouseMove
        AddHandler pbChart.MouseDown, AddressOf pbChart_MouseDown
    End Sub

    Private Sub ctlChartClicker_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Anchoring is removed before resizing so that the picture box can be set to exactly fill
        ' the control. Restoring all four anchors then makes it follow later resizes.
        pbChart.Anchor = AnchorStyles.None
        pbChart.Size = Me.Size
        pbChart.Location = New Point(0, 0)
        pbChart.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        CreatePopUpMenu()
    End Sub

    ''' <summary>
    ''' Clears and recreates all three items on every call, so the current flags always apply. The
    ''' items are added in the order Paste, Delete, Clear All, and each gets its click handler.
    ''' </summary>
    Protected Overridable Sub CreatePopUpMenu()
        Dim D As ToolStripMenuItem


        mPopupMenu.Items.Clear()
        Dim A As New ToolStripMenuItem
        With A
            .Name = "Paste"
            .Text = "Paste"
            .Checked = False
            .Enabled = mPopupMenuPasteEnable
            .Visible = mPopupMenuPasteVisible
            AddHandler .Click, AddressOf Pop_Paste
        End With
        D = New ToolStripMenuItem
        With D
            .Name = "Delete"
            .Text = "Delete"
            .Checked = False
            .Enabled = mPopupMenuDeleteEnable
            .Visible = mPopupMenuDeleteVisible
            AddHandler .Click, AddressOf Pop_DeleteSingleCtrlPnt
        End With
        Dim B As New ToolStripMenuItem
        With B
            .Name = "Clear All"
            .Text = "Clear All"
            .Checked = False
            .Enabled = mPopupMenuClearEnable
            .Visible = mPopupMenuClearVisible
            AddHandler .Click, AddressOf Pop_ClearAll
        End With
        mPopupMenu.Items.Add(A)
        mPopupMenu.Items.Add(D)
        mPopupMenu.Items.Add(B)
    End Sub


#End Region

#Region "Menu functions"

    ''' <summary>
    ''' PasteImageFromClipboard already raises PasteBitmapDone when events are not hidden. Here it
    ''' is raised again, so a menu paste notifies twice, and it notifies once even when the
    ''' clipboard held no image.
    ''' </summary>
    Private Sub Pop_Paste(sender As Object, e As EventArgs)
        PasteImageFromClipboard()
        Refresh()
        If mHideEvent = False Then
            RaiseEvent PasteBitmapDone(Me)
        End If
    End Sub
    ''' <summary>
    ''' Deletes the point under the mouse. If that point is a mirror point, it also deletes the
    ''' first mirror point whose X is the negation of its X. The higher index is removed first so
    ''' the lower index still refers to the same item. For example, with points 2 and 5, removing 5
    ''' then 2 works; removing 2 first would shift the old 5 to 4.
    ''' </summary>
    Private Sub Pop_DeleteSingleCtrlPnt(sender As Object, e As EventArgs)
        Dim PntID As Integer = mMouseOnPntID
        Dim MirrorPntID As Integer = -1
        Dim DataPnt As clsDataPnt = mData.Item(PntID)

        If DataPnt.MirrorPnt = True Then
            If mData.Count = 0 Then Return
            For i As Integer = 1 To mData.Count
                Dim tmpPnt As clsDataPnt = mData.Item(i)
                If tmpPnt.MirrorPnt And tmpPnt.Value.X = -1 * DataPnt.Value.X Then
                    MirrorPntID = i
                    Exit For
                End If
            Next
        End If
        If MirrorPntID = -1 Then
            DeleteData(PntID)
        Else
            ' A point at X = 0 is its own negation, so the search can return the same index. In
            ' that case this branch deletes nothing.
            If PntID <> MirrorPntID Then
                DeleteData(Math.Max(PntID, MirrorPntID))
                DeleteData(Math.Min(PntID, MirrorPntID))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Passing -1 as PntID tells listeners that every point changed rather than one.
    ''' </summary>
    Private Sub Pop_ClearAll(sender As Object, e As EventArgs)
        mData.Clear()
        pbChart.Refresh()
        If Me.mHideEvent = False Then
            RaiseEvent DataChanged(Me, -1)
        End If
    End Sub

#End Region

#Region "Set Reference Points"

    ''' <summary>
    ''' Gives callers the same path as the menu item, including the DataChanged event.
    ''' </summary>
    Public Sub ClickPopupClearAll()
        Pop_ClearAll(Me, Nothing)
    End Sub

    ''' <summary>
    ''' These getters return reference positions in original-image pixels. The _Angle and _Intensity
    ''' getters return the X and Y of the chart value assigned to each reference.
    ''' </summary>
    Public Function GetRefPntO_ImagePos() As PointF
        Return mCoordinateInfo.OriginPoint
    End Function
    Public Function GetRefPnt1_ImagePos() As PointF
        Return mCoordinateInfo.RefPoint1
    End Function
    Public Function GetRefPnt2_ImagePos() As PointF
        Return mCoordinateInfo.RefPoint2
    End Function
    Public Function GetRefPnt1_Angle() As Double
        Return mCoordinateInfo.RefInput1.X
    End Function
    Public Function GetRefPnt2_Angle() As Double
        Return mCoordinateInfo.RefInput2.X
    End Function
    Public Function GetRefPnt1_Intensity() As Double
        Return mCoordinateInfo.RefInput1.Y
    End Function
    Public Function GetRefPnt2_Intensity() As Double
        Return mCoordinateInfo.RefInput2.Y
    End Function
    ''' <summary>
    ''' Every reference setter is followed by RecalculateAllData. That re-derives each control
    ''' point's Value from its stored ImgPos, so moving a reference rescales existing points instead
    ''' of moving them on screen.
    ''' </summary>
    Public Sub SetRefPnt0(ByVal Pos0 As PointF)
        mCoordinateInfo.OriginPoint = Pos0
        RecalculateAllData()
        Me.Refresh()
    End Sub
    Public Sub SetRefPnt1(ByVal Pos1 As PointF)
        mCoordinateInfo.RefPoint1 = Pos1
        RecalculateAllData()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' This overload sets both where the reference sits in the image and which chart value it
    ''' stands for.
    ''' </summary>
    Public Sub SetRefPnt1(ByVal Pos1 As PointF, ByVal Xvalue As Double, ByVal Yvalue As Double)
        mCoordinateInfo.RefPoint1 = Pos1
        mCoordinateInfo.RefInput1 = New PointF(Xvalue, Yvalue)
        RecalculateAllData()
        Me.Refresh()
    End Sub
    Public Sub SetRefPnt2(ByVal Pos2 As PointF)
        mCoordinateInfo.RefPoint2 = Pos2
        RecalculateAllData()
        Me.Refresh()
    End Sub
    Public Sub SetRefPnt2(ByVal Pos2 As PointF, ByVal Xvalue As Double, ByVal Yvalue As Double)
        mCoordinateInfo.RefPoint2 = Pos2
        mCoordinateInfo.RefInput2 = New PointF(Xvalue, Yvalue)
        RecalculateAllData()
        Me.Refresh()
    End Sub

    Public Sub SetRefPnt1Value(ByVal value As PointF)
        mCoordinateInfo.RefInput1 = value
        RecalculateAllData()
        Me.Refresh()
    End Sub
    Public Sub SetRefPnt2Value(ByVal value As PointF)
        mCoordinateInfo.RefInput2 = value
        RecalculateAllData()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' These only switch mOPMode. Escape in PreviewKeyDown or AbortRefPntSetting cancels the mode
    ''' and reports which reference was pending.
    ''' </summary>
    Public Sub MouseSetRefPntO()
        mOPMode = OperationMode.MouseSetRef0
    End Sub
    Public Sub MouseSetRefPnt1()
        mOPMode = OperationMode.MouseSetRef1
    End Sub
    Public Sub MouseSetRefPnt2()
        mOPMode = OperationMode.MouseSetRef2
    End Sub

    ''' <summary>
    ''' The order carries meaning. MouseSetRef0 to MouseSetRef2 are 1 to 3, so subtracting 1 gives
    ''' reference number 0, 1 or 2. The test "&lt;= MouseSetRef2" leaves out MovingCtrlPnt, which is
    ''' 4.
    ''' </summary>
    Friend Enum OperationMode
        Normal
        MouseSetRef0
        MouseSetRef1
        MouseSetRef2
        MovingCtrlPnt
    End Enum


#End Region

#Region "Control Point handling"

    ''' <summary>
    ''' ID is 1-based, and IDs above Count are ignored. The event reports the removed ID, which now
    ''' names whichever item slid into that slot.
    ''' </summary>
    Public Sub DeleteData(ByVal ID As Integer)

        If ID > mData.Count Then Return

        mData.Remove(ID)
        Me.Refresh()
        If mHideEvent = False Then
            RaiseEvent DataChanged(Me, ID)
        End If

    End Sub

    ''' <summary>
    ''' Drops every control point and replaces the coordinate info with a fresh one for the current
    ''' mode, which loses the reference points. The background image and mBackgroundPicSet are kept,
    ''' and no event is raised.
    ''' </summary>
    Public Sub ResetAll()

        mData.Clear()

        Select Case mChartMode
            Case ChartMode.Polar
                mCoordinateInfo = New clsPolarCoordinateInfo
            Case ChartMode.Rect
                mCoordinateInfo = New clsLinearCoordinateInfo
            Case ChartMode.Polar360
                mCoordinateInfo = New clsPolarCoordinateInfo
        End Select

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Ignored silently unless a background exists and the coordinates are valid. Existing points
    ''' are replaced by clones of the caller's points, with their Value and ImgPos taken as given.
    ''' DataAdded reports -1 because the whole set changed.
    ''' </summary>
    Public Sub SetCtrlPnt(ByVal CtrlPntCollection As Collection)

        If mBackgroundPicSet = False Then Return

        If mCoordinateInfo.IsOK = False Then Return

        mData.Clear()

        For i As Integer = 1 To CtrlPntCollection.Count
            Dim DataPnt As clsDataPnt = CtrlPntCollection.Item(i)
            mData.Add(DataPnt.Clone)
        Next

        pbChart.Refresh()
        If Me.mHideEvent = False Then
            RaiseEvent DataAdded(Me, -1)
        End If
    End Sub

    Public Sub ClearCtrlPnt()
        mData.Clear()
        pbChart.Refresh()
        If mHideEvent = False Then
            RaiseEvent DataChanged(Me, -1)
        End If
    End Sub


#End Region

#Region " Chart Interaction "

    ''' <summary>
    ''' Drawing order is forbidden overlay, boundary lines, reference marks, then control points,
    ''' then the curve. The last two are skipped while the coordinates are invalid or there is no
    ''' data. Reference marks still show while the user is placing them.
    ''' </summary>
    Private Sub Create_Plot(ByVal g As Graphics)

        Dim SplinedPnts() As Point
        Dim Axespen As New Pen(Color.Green, 2)
        Dim SplinePen As New Pen(Color.Blue, 2)
        Dim mSplinePen As Pen
        Dim tmpPoint As PointF
        Dim PBOPos As Point = mCoordinateInfo.ConvertImagePosToPBPos(pbChart, mCoordinateInfo.OriginPoint)
        Dim PBRefPos1 As Point = mCoordinateInfo.ConvertImagePosToPBPos(pbChart, mCoordinateInfo.RefPoint1)
        Dim PBRefPos2 As Point = mCoordinateInfo.ConvertImagePosToPBPos(pbChart, mCoordinateInfo.RefPoint2)
        Dim BG12 As SolidBrush

        '--Draw forbidden Area--
        If mCoordinateInfo.IsOK Then
            ' The fill is gray at alpha 128, so the image stays visible under the shaded area.
            Dim ForbiddenArea As Rectangle = mCoordinateInfo.GetForbidenArea(pbChart, mEditRange)
            BG12 = New SolidBrush(Color.FromArgb(128, 128, 128, 128))
            g.FillRectangle(BG12, ForbiddenArea)
        End If

        '--Draw Boundary--
        If (mShowBoundaryLines And mCoordinateInfo.IsOK) Then
            If mBoundaryX IsNot Nothing Then
                '--MaxBoundary--
                If mBoundaryYMax IsNot Nothing Then
                    ' Ymax and Ymin are walked with mBoundaryX's upper bound, so they must be at
                    ' least as long as mBoundaryX.
                    Dim BoundaryPntMax(UBound(mBoundaryX)) As Point
                    For i = 0 To UBound(mBoundaryX)
                        Try
                            ' If a conversion throws, the whole paint ends here: no marks, points
                            ' or curve are drawn this time.
                            BoundaryPntMax(i) = mCoordinateInfo.ConvertXYToPBPos(pbChart, New PointF(mBoundaryX(i), mBoundaryYMax(i)))
                        Catch ex As Exception
                            g.Dispose()
                            Return
                        End Try
                    Next
                    g.DrawLines(Pens.Gray, BoundaryPntMax)
                End If

                '--MinBoundary--
                If mBoundaryYMin IsNot Nothing Then
                    Dim BoundaryPntMin(UBound(mBoundaryX)) As Point
                    For i = 0 To UBound(mBoundaryX)
                        BoundaryPntMin(i) = mCoordinateInfo.ConvertXYToPBPos(pbChart, New PointF(mBoundaryX(i), mBoundaryYMin(i)))
                    Next
                    g.DrawLines(Pens.Gray, BoundaryPntMin)
                End If
            End If
        End If

        '--Draw Ref Marks--
        If mCoordinateInfo.OriginPoint.X >= 0 OrElse mCoordinateInfo.OriginPoint.Y >= 0 Then
            g.DrawEllipse(SplinePen, PBOPos.X - 4, PBOPos.Y - 4, 9, 9)
        End If
        If mCoordinateInfo.RefPoint1.X >= 0 OrElse mCoordinateInfo.RefPoint1.Y >= 0 Then
            g.DrawEllipse(SplinePen, PBRefPos1.X - 4, PBRefPos1.Y - 4, 9, 9)
        End If
        If mCoordinateInfo.RefPoint2.X >= 0 OrElse mCoordinateInfo.RefPoint2.Y >= 0 Then
            g.DrawEllipse(SplinePen, PBRefPos2.X - 4, PBRefPos2.Y - 4, 9, 9)
        End If

        If mCoordinateInfo.IsOK = False Then Return
        If mData Is Nothing Then Return
        If mData.Count = 0 Then Return

        '--Draw control Points--
        mSplinePen = New Pen(mCtrlPntColor)
        mSplinePen.Width = 2S
        For i = 1 To mData.Count
            Dim tmpData As clsDataPnt = mData.Item(i)
            Dim tmpPBPos As Point = mCoordinateInfo.ConvertXYToPBPos(pbChart, tmpData.Value)
            ' Fixed points get a 7-pixel gray circle, and editable ones get a 9-pixel circle in
            ' CtrlPntColor with a 2-pixel pen.
            If tmpData.FixPoint Then
                g.DrawEllipse(New Pen(Color.Gray), tmpPBPos.X - 3, tmpPBPos.Y - 3, 7, 7)
            Else
                g.DrawEllipse(mSplinePen, tmpPBPos.X - 4, tmpPBPos.Y - 4, 9, 9)
            End If
        Next
        If mSplineFitted Then
            If mData.Count <= 2 Then Return

            ' SplineFitting fills these arrays, and the two trailing arguments differ by mode: 0,0
            ' here and -180,180 for Polar360.
            ReDim mSplinedPntX(mFitPntCount - 1)
            ReDim mSplinedPntY(mFitPntCount - 1)

            Dim tmpDataX(mData.Count - 1), tmpDataY(mData.Count - 1) As Double
            For i = 0 To mData.Count - 1
                Dim tmpData As clsDataPnt = mData.Item(i + 1)
                tmpDataX(i) = tmpData.Value.X
                tmpDataY(i) = tmpData.Value.Y
            Next

            ' For Polar360 the points are sorted by X, and each Y follows its X through an index
            ' array. Two points are then copied from each end to the other side, shifted by 360,
            ' so the curve stays smooth across ±180. Only samples with |x| <= 180 are kept
            ' afterwards.
            If ChartType <> ChartMode.Polar360 Then
                MathTool.clsFitting.SplineFitting(tmpDataX, tmpDataY, mFitPntCount, mSplinedPntX, mSplinedPntY, 0, 0)
            Else
                '--Treat Cross 180 solo--
                Dim Xext(UBound(tmpDataX) + 4), YExt(UBound(tmpDataY) + 4) As Double
                Dim tmpIDs(UBound(tmpDataX)) As Integer, tmpYs(UBound(tmpDataX)) As Double
                For i = 0 To UBound(tmpDataX)
                    tmpIDs(i) = i
                    tmpYs(i) = tmpDataY(i)
                Next
                Array.Sort(tmpDataX, tmpIDs)
                For i = 0 To UBound(tmpDataX)
                    tmpDataY(i) = tmpYs(tmpIDs(i))
                Next

                For i = 1 To UBound(tmpDataX)
                    ' Adjacent equal X values are split by 1e-6, so a spline is never given two
                    ' knots at the same X. For example, 10 and 10 become 10 and 10.000001.
                    If tmpDataX(i) = tmpDataX(i - 1) Then tmpDataX(i) += 0.000001
                Next

                ' Worked example with sorted X = -150, -30, 60, 170. The leading pads are Xext(0)
                ' = -30-360 = -390 and Xext(1) = 60-360 = -300. The trailing pads are 360-150 =
                ' 210... no: Xext(6) = 360+tmpDataX(1) = 330 and Xext(7) = 360+tmpDataX(2) = 420.
                ' Read from the code: the pads use the second- and third-from-last points at the
                ' front and points 1 and 2 at the back.
                Xext(1) = -180 + (tmpDataX(UBound(tmpDataX) - 1) - 180)
                YExt(1) = tmpDataY(UBound(tmpDataY) - 1)
                Xext(0) = -180 + (tmpDataX(UBound(tmpDataX) - 2) - 180)
                YExt(0) = tmpDataY(UBound(tmpDataY) - 2)
                Xext(Xext.Count - 1) = 180 + (180 + tmpDataX(2))
                YExt(Xext.Count - 1) = tmpDataY(2)
                Xext(Xext.Count - 2) = 180 + (180 + tmpDataX(1))
                YExt(Xext.Count - 2) = tmpDataY(1)
                For i = 0 To UBound(tmpDataX)
                    Xext(i + 2) = tmpDataX(i)
                    YExt(i + 2) = tmpDataY(i)
                Next
                MathTool.clsFitting.SplineFitting(Xext, YExt, mFitPntCount, mSplinedPntX, mSplinedPntY, -180, 180)

                ' The kept samples are copied out one at a time with ReDim Preserve. The result
                ' can be shorter than the number of samples that were fitted.
                Dim tmpX(0), tmpY(0) As Double
                Dim SZ As Integer = 0
                For i = 0 To UBound(mSplinedPntX)
                    If Math.Abs(mSplinedPntX(i)) <= 180 Then
                        ReDim Preserve tmpX(SZ), tmpY(SZ)
                        tmpX(SZ) = mSplinedPntX(i)
                        tmpY(SZ) = mSplinedPntY(i)
                        SZ = SZ + 1
                    End If
                Next
                ReDim mSplinedPntX(UBound(tmpX)), mSplinedPntY(UBound(tmpY))
                For i = 0 To UBound(tmpX)
                    mSplinedPntX(i) = tmpX(i)
                    mSplinedPntY(i) = tmpY(i)
                Next
            End If


            Try
                ' A NaN or infinite sample makes ModifiyDataWithBoundary throw. Catching it here
                ' means the curve is simply not drawn on this paint.
                ModifiyDataWithBoundary(mSplinedPntX, mSplinedPntY)
            Catch ex As Exception
                Return
            End Try

            ReDim SplinedPnts(mFitPntCount - 1)

            For i As Integer = 0 To mFitPntCount - 1 Step 1
                SplinedPnts(i) = mCoordinateInfo.ConvertXYToPBPos(pbChart, New PointF(mSplinedPntX(i), mSplinedPntY(i)))
            Next
        Else
            ' This is the unfitted path. Points are sorted by X, with each Y carried along, so the
            ' polyline runs left to right whatever order the points were clicked in.
            ReDim SplinedPnts(mData.Count - 1)
            Dim tmpDataX(mData.Count - 1), tmpDataY(mData.Count - 1) As Double
            For i = 0 To mData.Count - 1
                Dim tmpData As clsDataPnt = mData.Item(i + 1)
                tmpDataX(i) = tmpData.Value.X
                tmpDataY(i) = tmpData.Value.Y
            Next
            Dim tmpID(mData.Count - 1) As Integer
            Dim tmpY(mData.Count - 1) As Double
            For i = 0 To mData.Count - 1
                tmpID(i) = i
                tmpY(i) = tmpDataY(i)
            Next
            Array.Sort(tmpDataX, tmpID)
            For i = 0 To mData.Count - 1
                tmpDataY(i) = tmpY(tmpID(i))
            Next

            For i = 0 To mData.Count - 1
                SplinedPnts(i) = mCoordinateInfo.ConvertXYToPBPos(pbChart, New PointF(tmpDataX(i), tmpDataY(i)))
            Next
        End If

        If SplinedPnts Is Nothing Then Return

        mSplinePen = New Pen(mSplineColor)
        mSplinePen.Width = 2S
        g.DrawLines(mSplinePen, SplinedPnts)
    End Sub

    ''' <summary>
    ''' Clamps each spline Y in place, in this order: first down to the upper boundary interpolated
    ''' at its X, then up to the lower boundary, then into MinYvalue to MaxYvalue. For example, y =
    ''' 1.3 under a boundary of 1.0 becomes 1.0. It then records the largest Y, keeping the first
    ''' index on ties. It throws on NaN or infinity, and a throw can leave the array only partly
    ''' clamped.
    ''' </summary>
    Private Sub ModifiyDataWithBoundary(ByVal x() As Double, ByRef y() As Double)
        If y Is Nothing = False Then
            If mBoundaryX Is Nothing = False Then
                '--Max--
                If mBoundaryYMax Is Nothing = False Then
                    For i = 0 To UBound(y)
                        If Double.IsNaN(y(i)) Then
                            Throw New Exception("NaN")
                        ElseIf Double.IsInfinity(y(i)) Then
                            Throw New Exception("Inf")
                        Else
                            y(i) = Math.Min(y(i), MathTool.clsFitting.Interpolation(mBoundaryX, mBoundaryYMax, x(i)))
                        End If
                    Next
                End If
                '--Min--
                If mBoundaryYMin Is Nothing = False Then
                    For i = 0 To UBound(y)
                        y(i) = Math.Max(y(i), MathTool.clsFitting.Interpolation(mBoundaryX, mBoundaryYMin, x(i)))
                    Next
                End If
            End If
            Dim maxY As Double = y(0)
            mSplinedMaxYID = 0
            For i = 0 To UBound(y)
                If Double.IsNaN(y(i)) Then
                    Throw New Exception("NaN")
                ElseIf Double.IsInfinity(y(i)) Then
                    Throw New Exception("Inf")
                Else

                    y(i) = Math.Max(Math.Min(y(i), mMaxYvalue), mMinYvalue)
                    If y(i) > maxY Then
                        maxY = y(i)
                        mSplinedMaxYID = i
                    End If
                End If
            Next
            If maxY <> mSPlinedMaxYValue Then
                mSPlinedMaxYValue = maxY
                ' This event is raised whenever the maximum changes, even when HideEvent is set.
                RaiseEvent SplineMaxValueUpdated()
            End If

        Else
            Throw New Exception("Empty array")
        End If
    End Sub

    Private Sub pbChart_DragEnter(sender As Object, e As DragEventArgs) Handles pbChart.DragEnter
        'if file drop from windows
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then

            ' File drops are accepted with every effect. Nothing else is handled in this handler.
            e.Effect = DragDropEffects.All
            Return
        End If

    End Sub

    ''' <summary>
    ''' The plot is drawn only once a background exists. The readout sits at 1% of the width and 90%
    ''' of the height. It shows chart coordinates to three decimals when they are valid and image
    ''' pixels to one decimal otherwise. A disabled control gets a translucent gray cover.
    ''' </summary>
    Private Sub pbChart_Paint(sender As Object, e As PaintEventArgs) Handles pbChart.Paint
        If mBackgroundPicSet Then
            Create_Plot(e.Graphics)
            If mShowPosInfo Then
                Dim font = New System.Drawing.Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim location As New Point(pbChart.Size.Width * 0.01, pbChart.Size.Height * 0.9)
                Dim Str As String = ""
                If mBackgroundPicSet Then
                    If mCoordinateInfo.IsOK Then
                        Dim tmpPos As PointF = mCoordinateInfo.CalculateXYByPBPos(pbChart, mCurrentMousePos)
                        Str = "(" & Format(tmpPos.X, "0.###") & "," & Format(tmpPos.Y, "0.###") & ")"
                    Else
                        Dim tmpPos As PointF = mCoordinateInfo.ConvertPBPosToImagePos(pbChart, mCurrentMousePos)
                        Str = "(" & Format(tmpPos.X, "0.#") & "," & Format(tmpPos.Y, "0.#") & ")"
                    End If

                Else
                    Str = "(" & mCurrentMousePos.X & "," & mCurrentMousePos.Y & ")"
                End If
                e.Graphics.DrawString(Str, font, System.Drawing.Brushes.Green, location)
            End If
        Else
            If mShowPosInfo Then

                Dim font = New System.Drawing.Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim location As New Point(pbChart.Size.Width * 0.01, pbChart.Size.Height * 0.9)
                Dim Str As String = ""
                Str = "(" & mCurrentMousePos.X & "," & mCurrentMousePos.Y & ")"
                e.Graphics.DrawString(Str, font, System.Drawing.Brushes.Green, location)
            End If
        End If

        If Enabled = False Then
            Dim BG12 As New SolidBrush(Color.FromArgb(128, 150, 150, 150))
            e.Graphics.FillRectangle(BG12, pbChart.ClientRectangle)

        End If
    End Sub

    ''' <summary>
    ''' Only a point drag ends here. The MouseUp event fires only in that case, and it does so even
    ''' when HideEvent is set.
    ''' </summary>
    Private Sub pbChart_MouseUp(sender As Object, e As MouseEventArgs) Handles pbChart.MouseUp
        If mOPMode = OperationMode.MovingCtrlPnt Then
            mOPMode = OperationMode.Normal
            RaiseEvent MouseUp()
        End If
    End Sub

    Private Sub pbChart_MouseLeave(sender As Object, e As EventArgs) Handles pbChart.MouseLeave

        ' Only clears the flag. The readout disappears on the next paint.
        mShowPosInfo = False
    End Sub
#End Region

#Region "Image Functions"

    ''' <summary>
    ''' Returns without doing anything when the clipboard has no image. Any other pixel format is
    ''' redrawn onto a new 32bpp ARGB bitmap. ResetAll clears the points and references. Clearing
    ''' mBoundaryX hides the boundaries but keeps Ymax and Ymin. The image size is stored for pixel
    ''' conversion, and the picture box gets its own clone.
    ''' </summary>
    Public Sub PasteImageFromClipboard()

        If Clipboard.ContainsImage() = False Then
            Return
        End If
        pbChart.SizeMode = PictureBoxSizeMode.Zoom
        Dim CanvasBMP As Bitmap
        Dim tmpImage As Image = My.Computer.Clipboard.GetImage()
        If tmpImage.PixelFormat <> System.Drawing.Imaging.PixelFormat.Format32bppArgb Then
            CanvasBMP = New Bitmap(tmpImage.Width, tmpImage.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim CanvasG As Graphics = Graphics.FromImage(CanvasBMP)
            CanvasG.DrawImage(tmpImage, New Point(0, 0))
            CanvasG.Dispose()
        Else
            CanvasBMP = tmpImage
        End If
        ResetAll()
        mBoundaryX = Nothing
        mCoordinateInfo.OriginalImageWidth = CanvasBMP.Width
        mCoordinateInfo.OriginalImageHeight = CanvasBMP.Height
        pbChart.Image = CanvasBMP.Clone
        mBackgroundPicSet = True
        If mHideEvent = False Then
            RaiseEvent PasteBitmapDone(Me)
        End If
    End Sub
    ''' <summary>
    ''' Follows the same steps as pasting, except that it does not set Zoom mode and raises no
    ''' event. A Nothing image is ignored.
    ''' </summary>
    Public Sub SetOriginPicture(Img As Bitmap)
        If Img Is Nothing Then Return

        Dim CanvasBMP As Bitmap

        If Img.PixelFormat <> System.Drawing.Imaging.PixelFormat.Format32bppArgb Then
            CanvasBMP = New Bitmap(Img.Width, Img.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim CanvasG As Graphics = Graphics.FromImage(CanvasBMP)
            CanvasG.DrawImage(Img, New Point(0, 0))
            CanvasG.Dispose()
        Else
            CanvasBMP = Img
        End If

        ResetAll()

        mBoundaryX = Nothing
        mCoordinateInfo.OriginalImageWidth = CanvasBMP.Width
        mCoordinateInfo.OriginalImageHeight = CanvasBMP.Height
        pbChart.Image = CanvasBMP.Clone
        mBackgroundPicSet = True
    End Sub
    Public Function GetOriginPicture() As Bitmap
        If pbChart.Image Is Nothing Then Return Nothing
        ' Returns a copy, so the caller cannot change the displayed image through the result.
        Return pbChart.Image.Clone
    End Function

#End Region

#Region "Control point data handling"
    ''' <summary>
    ''' Repeats Create_Plot's fitting, clamping included, with its own sample count. A SamplingNum
    ''' of -1 means FitPntCount. It works whether or not SplineFitted is set. With two or fewer
    ''' points it returns and leaves xs and ys untouched. If a NaN or infinite value appears, both
    ''' come back as Nothing.
    ''' </summary>
    Public Sub ExportSplinePntXYArray(ByRef xs() As Double, ByRef ys() As Double, Optional SamplingNum As Integer = -1)

        If SamplingNum = -1 Then SamplingNum = mFitPntCount

        If mData.Count <= 2 Then Return

        ' These shared arrays are overwritten here, so GetSplinedY and GetMaxValue afterwards
        ' reflect this export and not the last paint.
        ReDim mSplinedPntX(SamplingNum - 1)
        ReDim mSplinedPntY(SamplingNum - 1)

        Dim tmpDataX(mData.Count - 1), tmpDataY(mData.Count - 1) As Double
        For i = 0 To mData.Count - 1
            Dim tmpData As clsDataPnt = mData.Item(i + 1)
            tmpDataX(i) = tmpData.Value.X
            tmpDataY(i) = tmpData.Value.Y
        Next


        If ChartType <> ChartMode.Polar360 Then
            MathTool.clsFitting.SplineFitting(tmpDataX, tmpDataY, SamplingNum, mSplinedPntX, mSplinedPntY, 0, 0)
        Else
            '--Treat Cross 180 solo--
            Dim Xext(UBound(tmpDataX) + 4), YExt(UBound(tmpDataY) + 4) As Double
            Dim tmpIDs(UBound(tmpDataX)) As Integer, tmpYs(UBound(tmpDataX)) As Double
            For i = 0 To UBound(tmpDataX)
                tmpIDs(i) = i
                tmpYs(i) = tmpDataY(i)
            Next
            Array.Sort(tmpDataX, tmpIDs)
            For i = 0 To UBound(tmpDataX)
                tmpDataY(i) = tmpYs(tmpIDs(i))
            Next

            For i = 1 To UBound(tmpDataX)
                If tmpDataX(i) = tmpDataX(i - 1) Then tmpDataX(i) += 0.000001
            Next

            Xext(1) = -180 + (tmpDataX(UBound(tmpDataX) - 1) - 180)
            YExt(1) = tmpDataY(UBound(tmpDataY) - 1)
            Xext(0) = -180 + (tmpDataX(UBound(tmpDataX) - 2) - 180)
            YExt(0) = tmpDataY(UBound(tmpDataY) - 2)
            Xext(Xext.Count - 1) = 180 + (180 + tmpDataX(2))
            YExt(Xext.Count - 1) = tmpDataY(2)
            Xext(Xext.Count - 2) = 180 + (180 + tmpDataX(1))
            YExt(Xext.Count - 2) = tmpDataY(1)
            For i = 0 To UBound(tmpDataX)
                Xext(i + 2) = tmpDataX(i)
                YExt(i + 2) = tmpDataY(i)
            Next
            MathTool.clsFitting.SplineFitting(Xext, YExt, SamplingNum, mSplinedPntX, mSplinedPntY, -180, 180)

            Dim tmpX(0), tmpY(0) As Double
            Dim SZ As Integer = 0
            For i = 0 To UBound(mSplinedPntX)
                If Math.Abs(mSplinedPntX(i)) <= 180 Then
                    ReDim Preserve tmpX(SZ), tmpY(SZ)
                    tmpX(SZ) = mSplinedPntX(i)
                    tmpY(SZ) = mSplinedPntY(i)
                    SZ = SZ + 1
                End If
            Next
            ReDim mSplinedPntX(UBound(tmpX)), mSplinedPntY(UBound(tmpY))
            For i = 0 To UBound(tmpX)
                mSplinedPntX(i) = tmpX(i)
                mSplinedPntY(i) = tmpY(i)
            Next
        End If


        Try
            ModifiyDataWithBoundary(mSplinedPntX, mSplinedPntY)
        Catch ex As Exception
            xs = Nothing
            ys = Nothing
            Return
        End Try

        ' Returning clones keeps callers from changing the shared spline arrays.
        xs = mSplinedPntX.Clone
        ys = mSplinedPntY.Clone


        Return
    End Sub

    ''' <summary>
    ''' Returns 1E+20 when there is no spline or when X lies outside the sampled range. Otherwise it
    ''' interpolates linearly between the two samples found by bisection2. For example, samples
    ''' (0,1) and (10,3) at X = 2.5 give 1 + 2.5*2/10 = 1.5.
    ''' </summary>
    Public Function GetSplinedY(ByVal Xvalue As Double) As Double
        If mSplinedPntX Is Nothing Then Return 1.0E+20
        If Xvalue < mSplinedPntX(0) Then Return 1.0E+20
        If Xvalue > mSplinedPntX(UBound(mSplinedPntX)) Then Return 1.0E+20
        Dim Idinf As Integer, IdSup As Integer
        MathTool.clsFitting.bisection2(mSplinedPntX, Xvalue, Idinf, IdSup)
        Return mSplinedPntY(Idinf) + (Xvalue - mSplinedPntX(Idinf)) * (mSplinedPntY(IdSup) - mSplinedPntY(Idinf)) / (mSplinedPntX(IdSup) - mSplinedPntX(Idinf))
    End Function

    ''' <summary>
    ''' Returns each point's Value in collection order. When there are no points it returns Nothing,
    ''' whereas GetCtrlPntCollection returns an empty collection.
    ''' </summary>
    Public Function GetCtrlPnt() As PointF()
        Dim tmpPnts() As PointF
        Dim dTmp As clsDataPnt
        Dim i As Integer

        If mData.Count = 0 Then Return Nothing
        ReDim tmpPnts(mData.Count - 1)
        For i = 1 To mData.Count
            dTmp = mData.Item(i)
            tmpPnts(i - 1) = dTmp.Value
        Next
        Return tmpPnts
    End Function
    Public Function GetCtrlPntCollection() As Collection
        Dim tmpCol As New Collection
        Dim dTmp As clsDataPnt
        Dim i As Integer

        If mData.Count = 0 Then Return tmpCol
        For i = 1 To mData.Count
            dTmp = mData.Item(i)
            ' Each item is cloned, so edits to the returned collection do not reach mData.
            tmpCol.Add(dTmp.Clone)
        Next
        Return tmpCol
    End Function

    ''' <summary>
    ''' Returns the 1-based index of the first editable point whose picture-box position, converted
    ''' from ImgPos, lies within squared distance 10 of PBPos. That is a radius of about 3.2 pixels.
    ''' It returns -1 inside the forbidden area or when no point is that close.
    ''' </summary>
    Public Function GetOnPntID(ByVal PBPos As Point) As Integer
        If mData.Count = 0 Then Return -1
        If mCoordinateInfo.InForbidenarea(pbChart, PBPos, mEditRange) = True Then Return -1

        For i = 1 To mData.Count
            Dim tmpPnt As clsDataPnt = mData.Item(i)
            If tmpPnt.FixPoint = False Then
                Dim tmpPBPos As Point = mCoordinateInfo.ConvertImagePosToPBPos(pbChart, tmpPnt.ImgPos)
                Dim Dx As Double = (tmpPBPos.X - PBPos.X) ^ 2 + (tmpPBPos.Y - PBPos.Y) ^ 2
                If Dx <= 10 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
#End Region

    Private Sub ctlChartClicker_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        mShowPosInfo = True
    End Sub

    Private Sub ctlChartClicker_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        mShowPosInfo = False
    End Sub

    Private Sub ctlChartClicker_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Any repaint of the control also forces the picture box, and therefore the plot, to
        ' redraw.
        pbChart.Refresh()
    End Sub

    Private Sub ctlChartClicker_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

        ' In VB "=" binds tighter than "And", so this reads as Control held and the key is V.
        ' Pasting this way raises PasteBitmapDone only once.
        If e.Control And e.KeyCode = Keys.V Then
            PasteImageFromClipboard()
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape cancels only the three reference-placing modes. Subtracting 1 turns
            ' MouseSetRef1 (2) into reference number 1.
            If mOPMode <> OperationMode.Normal And mOPMode <= OperationMode.MouseSetRef2 Then
                Dim TmpMD As OperationMode = Me.mOPMode
                mOPMode = OperationMode.Normal
                If mHideEvent = False Then
                    RaiseEvent SetRefPointCanceled(Me, TmpMD - 1)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Performs the same cancellation as Escape, for callers without key input.
    ''' </summary>
    Public Sub AbortRefPntSetting()
        If mOPMode > OperationMode.Normal And mOPMode <= OperationMode.MouseSetRef2 Then
            Dim TmpMD As OperationMode = Me.mOPMode
            mOPMode = OperationMode.Normal
            If mHideEvent = False Then
                RaiseEvent SetRefPointCanceled(Me, TmpMD - 1)
            End If
        End If

    End Sub

    Private Sub pbChart_MouseEnter(sender As Object, e As EventArgs) Handles pbChart.MouseEnter
        mShowPosInfo = True
    End Sub


    ''' <summary>
    ''' Changes the stored objects in place. It neither repaints nor raises an event.
    ''' </summary>
    Public Sub ClearAllMirrorFlag()
        If mData.Count = 0 Then Return
        For i = 1 To mData.Count
            Dim tmpPnt As clsDataPnt = mData.Item(i)
            tmpPnt.MirrorPnt = False
        Next
    End Sub

    ''' <summary>
    ''' With no points, it reports the MirrorInput setting instead of True.
    ''' </summary>
    Public Function IsAllMirrorPnt() As Boolean
        If mData.Count = 0 Then Return mMirrorInput
        For i = 1 To mData.Count
            Dim tmpPnt As clsDataPnt = mData.Item(i)
            If tmpPnt.MirrorPnt = False Then Return False
        Next
        Return True
    End Function

    Public Function IsCoordinateOK() As Boolean
        Return mCoordinateInfo.IsOK
    End Function

    ''' <summary>
    ''' Re-derives each point's Value from its ImgPos using the current references. Points whose
    ''' Value is exactly (±90, 0) keep their Value whatever their ImgPos is.
    ''' </summary>
    Private Sub RecalculateAllData()
        If mBackgroundPicSet = False Then Return
        If mCoordinateInfo.IsOK = False Then Return
        If mData.Count = 0 Then Return

        For i = 1 To mData.Count
            Dim CP As clsDataPnt = mData.Item(i)

            If Math.Abs(CP.Value.X) = 90 AndAlso CP.Value.Y = 0 Then Continue For

            CP.Value = mCoordinateInfo.CalculateXYByImgPos(CP.ImgPos)
        Next

    End Sub

    ''' <summary>
    ''' When the coordinates are invalid, execution falls off the end and VB returns the default
    ''' PointF, (0,0).
    ''' </summary>
    Public Function CalculateXY(ByVal PBPos As Point) As PointF
        If mCoordinateInfo.IsOK Then
            Return mCoordinateInfo.CalculateXYByPBPos(pbChart, PBPos)
        End If
    End Function

    ''' <summary>
    ''' Draws a 500×300 white sketch for the current mode. Its pixel positions match the references
    ''' StartWithDefault sets. For Polar, the origin is at (250,250) and the 1.0 arc top is at
    ''' (250,50), 200 pixels above it.
    ''' </summary>
    Private Function CreateDefaultBG() As Bitmap
        Dim pic As New Bitmap(500, 300)
        Dim G As Graphics = Graphics.FromImage(pic)
        G.Clear(Color.White)
        Dim P As New Pen(Color.Black)
        P.Width = 3
        Dim Font As System.Drawing.Font

        Font = New System.Drawing.Font("arial", 20, FontStyle.Regular, GraphicsUnit.Pixel)
        Select Case mChartMode
            Case ChartMode.Polar
                G.DrawLine(P, 50, 250, 450, 250)
                G.DrawLine(P, 250, 50, 250, 250)
                P.Width = 1
                ' The 45° and 135° guides are 200 pixels long. CInt(200*cos(pi/4)) = 141, so the
                ' first ends at (391,109).
                G.DrawLine(P, 250, 250, 250 + CInt(200 * Math.Cos(Math.PI / 4)), 250 - CInt(200 * Math.Sin(Math.PI / 4)))
                G.DrawLine(P, 250, 250, 250 + CInt(200 * Math.Cos(3 * Math.PI / 4)), 250 - CInt(200 * Math.Sin(3 * Math.PI / 4)))
                P.Width = 3
                G.DrawArc(P, 50, 50, 400, 400, 180, 180)
                P.Color = Color.Gray
                G.DrawArc(P, 150, 150, 200, 200, 180, 180)

                G.DrawString("-90", Font, Brushes.Black, 10, 238)
                G.DrawString("90", Font, Brushes.Black, 455, 238)
                G.DrawString("0.0", Font, Brushes.Black, 250, 250)
                G.DrawString("0.5", Font, Brushes.Black, 250, 150)
                G.DrawString("1.0", Font, Brushes.Black, 250, 50)

                Font = New System.Drawing.Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
                G.DrawString("o", Font, Brushes.Black, 40, 238)
                G.DrawString("o", Font, Brushes.Black, 478, 238)
            Case ChartMode.Rect
                G.DrawRectangle(P, 25, 25, 450, 230)
                G.DrawLine(P, 250, 25, 250, 255)
                P.Color = Color.Gray
                G.DrawLine(P, 25, 140, 475, 140)

                G.DrawString("-90", Font, Brushes.Black, 8, 260)
                G.DrawString("90", Font, Brushes.Black, 455, 260)
                G.DrawString("0.0", Font, Brushes.Black, 250, 256)
                G.DrawString("0.5", Font, Brushes.Black, 250, 140)
                G.DrawString("1.0", Font, Brushes.Black, 250, 27)

                Font = New System.Drawing.Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
                G.DrawString("o", Font, Brushes.Black, 38, 260)
                G.DrawString("o", Font, Brushes.Black, 480, 260)

            Case ChartMode.Polar360
                G.DrawLine(P, 125, 150, 375, 150)
                G.DrawLine(P, 250, 25, 250, 275)
                P.Width = 1
                G.DrawLine(P, 250, 150, 250 + CInt(125 * Math.Cos(Math.PI / 4)), 150 - CInt(125 * Math.Sin(Math.PI / 4)))
                G.DrawLine(P, 250, 150, 250 + CInt(125 * Math.Cos(3 * Math.PI / 4)), 150 - CInt(125 * Math.Sin(3 * Math.PI / 4)))
                G.DrawLine(P, 250, 150, 250 + CInt(125 * Math.Cos(5 * Math.PI / 4)), 150 - CInt(125 * Math.Sin(5 * Math.PI / 4)))
                G.DrawLine(P, 250, 150, 250 + CInt(125 * Math.Cos(7 * Math.PI / 4)), 150 - CInt(125 * Math.Sin(7 * Math.PI / 4)))
                P.Width = 3
                G.DrawArc(P, 125, 25, 250, 250, 180, 360)
                P.Color = Color.Gray
                G.DrawArc(P, 188, 88, 125, 125, 180, 360)

                G.DrawString("-90", Font, Brushes.Black, 85, 138)
                G.DrawString("90", Font, Brushes.Black, 375, 138)
                G.DrawString("180", Font, Brushes.Black, 230, 275)
                G.DrawString("0.0", Font, Brushes.Black, 250, 150)
                G.DrawString("0.5", Font, Brushes.Black, 250, 80)
                G.DrawString("1.0", Font, Brushes.Black, 250, 25)
        End Select
        G.Dispose()
        Return pic
    End Function
    ''' <summary>
    ''' Draws a grid in the box from x 50 to 475 and y 25 to 255. It has six columns of 425/6 ≈ 70.8
    ''' pixels and rows of 57.5 pixels. X labels are MinX + i*(MaxX-MinX)/6, centred on each line;
    ''' MinX -90 and MaxX 90 give -90, -60 up to 90. Y labels are right-aligned left of x = 48 and
    ''' rise from the bottom.
    ''' </summary>
    Private Function CreateDefaultBG(MinX As Double, MaxX As Double, MinY As Double, MaxY As Double) As Bitmap
        Dim pic As New Bitmap(500, 300)
        Dim G As Graphics = Graphics.FromImage(pic)
        G.Clear(Color.White)
        Dim P As New Pen(Color.Black)
        P.Width = 3
        Dim Font As System.Drawing.Font

        Font = New System.Drawing.Font("arial", 16, FontStyle.Regular, GraphicsUnit.Pixel)
        G.DrawRectangle(P, 50, 25, 425, 230)
        P.Color = Color.Gray

        Dim Gradient As Double = 425 / 6
        Dim DX As Double

        For i = 1 To 5
            G.DrawLine(P, CInt(50 + i * Gradient), 25, CInt(50 + i * Gradient), 255)
        Next

        DX = (MaxX - MinX) / 6
        For i = 0 To 6
            Dim tmpStrSz As SizeF = G.MeasureString(Format(MinX + i * DX, "0.0##"), Font)
            G.DrawString(Format(MinX + i * DX, "0.0##"), Font, Brushes.Black, 50 + i * Gradient - tmpStrSz.Width / 2, 260)
        Next

        Gradient = 230 / 4
        For i = 1 To 5
            G.DrawLine(P, 50, CInt(25 + i * Gradient), 475, CInt(25 + i * Gradient))
        Next

        DX = (MaxY - MinY) / 4
        For i = 0 To 4
            Dim tmpStrSz As SizeF = G.MeasureString(Format(MinY + i * DX, "0.0##"), Font)
            G.DrawString(Format(MinY + i * DX, "0.0##"), Font, Brushes.Black, 48 - tmpStrSz.Width, 255 - i * Gradient - tmpStrSz.Height / 2)
        Next


        G.Dispose()
        Return pic
    End Function

    ''' <summary>
    ''' The order matters. SetOriginPicture runs ResetAll, which creates a fresh coordinate object,
    ''' before any reference is set. Each SetRef call then recalculates and repaints. Rect mode sets
    ''' no origin.
    ''' </summary>
    Public Sub StartWithDefault()
        ' A restart drops the old control points; 023 adds its presets right after.
        mData.Clear()
        Dim pic As Bitmap = CreateDefaultBG()
        SetOriginPicture(pic)
        Select Case mChartMode
            Case ChartMode.Polar
                SetRefPnt0(New PointF(250, 250))
                SetRefPnt1(New PointF(250, 50))
                SetRefPnt2(New PointF(350, 250))
                SetRefPnt1Value(New PointF(0.0, 1.0))
                SetRefPnt2Value(New PointF(90.0, 0.5))
            Case ChartMode.Rect
                SetRefPnt1(New PointF(25, 255))
                SetRefPnt2(New PointF(475, 25))
                SetRefPnt1Value(New PointF(-90.0, 0.0))
                SetRefPnt2Value(New PointF(90.0, 1.0))
            Case ChartMode.Polar360
                SetRefPnt0(New PointF(250, 150))
                SetRefPnt1(New PointF(250, 25))
                SetRefPnt2(New PointF(320, 150))
                SetRefPnt1Value(New PointF(0.0, 1.0))
                SetRefPnt2Value(New PointF(90.0, 0.6))
        End Select

    End Sub

    ''' <summary>
    ''' Maps the grid's bottom-left corner (50,255) to (MinX,MinY) and its top-right corner (475,25)
    ''' to (MaxX,MaxY). Taking the min and max means the argument order does not matter: (90,0) and
    ''' (-90,1) give -90 to 90 and 0 to 1.
    ''' </summary>
    Public Sub StartWithDefault(Ref1Value As PointF, Ref2Value As PointF)

        Dim MinX As Double = Math.Min(Ref1Value.X, Ref2Value.X)
        Dim MaxX As Double = Math.Max(Ref1Value.X, Ref2Value.X)
        Dim MinY As Double = Math.Min(Ref1Value.Y, Ref2Value.Y)
        Dim MaxY As Double = Math.Max(Ref1Value.Y, Ref2Value.Y)
        Dim pic As Bitmap = CreateDefaultBG(MinX, MaxX, MinY, MaxY)

        SetOriginPicture(pic)
        SetRefPnt1(New PointF(50, 255))
        SetRefPnt2(New PointF(475, 25))
        SetRefPnt1Value(New PointF(MinX, MinY))
        SetRefPnt2Value(New PointF(MaxX, MaxY))

    End Sub


    ''' <summary>
    ''' Stores the caller's arrays by reference, so later changes to them show up in drawing and
    ''' clamping. Nothing is repainted here.
    ''' </summary>
    Public Sub SetBoundary(ByVal X() As Double, ByVal Ymax() As Double, Optional Ymin() As Double = Nothing)
        mBoundaryX = X
        mBoundaryYMax = Ymax
        mBoundaryYMin = Ymin
    End Sub

    ''' <summary>
    ''' Each boundary getter returns a copy, so callers cannot alter the stored boundary.
    ''' </summary>
    Public Function GetBoundaryX() As Double()
        If mBoundaryX Is Nothing Then Return Nothing
        Return mBoundaryX.Clone
    End Function
    Public Function GetBoundaryYMax() As Double()
        If mBoundaryYMax Is Nothing Then Return Nothing
        Return mBoundaryYMax.Clone
    End Function
    Public Function GetBoundaryYMin() As Double()
        If mBoundaryYMin Is Nothing Then Return Nothing
        Return mBoundaryYMin.Clone
    End Function

    ''' <summary>
    ''' Reads the maximum found by the last ModifiyDataWithBoundary run. "Return Nothing" on this
    ''' structure yields the default PointF, (0,0).
    ''' </summary>
    Public Function GetMaxValue() As PointF
        If mSplinedPntX Is Nothing Then Return Nothing
        Dim retPoint As New PointF(mSplinedPntX(mSplinedMaxYID), mSplinedPntY(mSplinedMaxYID))
        Return retPoint
    End Function
End Class
