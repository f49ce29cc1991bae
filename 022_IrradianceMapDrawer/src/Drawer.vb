' Displays a two-dimensional Double array as a colour map inside a user control. It can add dashed
' reference lines, scale labels, axis captions, a crosshair, a rectangular selection, wheel zoom
' and drag panning, and it can read and write the array as comma-separated text or save it as a
' bitmap. Data comes in through _ShowMap or _OpenTextFile, which size the picture box, turn values
' into colours, expand those colours into the off-screen bitmap mBitMap and build the labels. Each
' picture box paint pastes mBitMap at mBitMapLocation and then draws whatever overlay
' mCurrentPaint names, so callers set mCurrentPaint before asking for a refresh. Zoom and pan
' change mZoomRatio and mBitMapLocation and work out the visible scale from the unzoomed copies
' kept in the mNonZoom fields, while the shared overloads save an array passed in without needing
' a loaded control.
Imports System.IO

Partial Public Class Drawer
    Inherits System.Windows.Forms.UserControl
    Public Sub New()
        ' InitializeComponent must run before the SizeMode setter or any method touches
        ' PictureBox1 or the file dialogs.
        MyBase.New()
        InitializeComponent()
    End Sub '基本控件New
    ''' <summary>
    ''' Names what PictureBox1_Paint draws on its next call. After drawing, the paint handler moves
    ''' some states on to others, so one-shot states such as Load decay to Refresh and then to None,
    ''' while overlay states stay set.
    ''' </summary>
    Enum PaintType
        None = 0
        UnLoad = 1
        Load = 2
        Refresh = 3
        MoveProfile = 4
        LockProfile = 5
        SelectingProfile = 6
        SelectedProfile = 7
        Zoom = 8
        DrawRect = 9
    End Enum
    Private mSizeMode As SizeType '控件缩放
    Private mMapColorMode As MapColorType '映照灰度类型
    Private mShowReferenceLineOrNot As Boolean '显示参考线
    Private mReferenceLineNumX As Integer '参考线数目
    Private mReferenceLineNumY As Integer '参考线数目
    Private mMouseAction As MouseActionType '鼠标响应类型
    Private mSelectionLineColor As System.Drawing.Color
    Private mProfileLineColor As System.Drawing.Color '参考线颜色
    Private mProfileLineEnabled As Boolean
    Private mShowScaleLabelOrNot As Boolean '显示坐标
    Private mScaleFormat As String '坐标标签格式,标准方式输入
    Private mScaleStartX, mScaleLengthX As Double '标尺参数
    Private mScaleStartY, mScaleLengthY As Double '标尺参数
    Private mZoomInterval As Double '缩放倍率
    Private mShowLabelMarkOrNot As Boolean '显示标签
    Private mXLabelText, mYLabelText As String '标签字符串
    Private mLabelFont As Font '字体
    Private mRightClickSaveFile As Boolean   '支持鼠标右键弹出菜单
    Private mRightClickOpenFile As Boolean
    Private mSavedFileFormat As String
    Private mLoadOrNot As Boolean '加载数据后为True
    ''' <summary>
    ''' The loaded data is indexed (column, row): the first dimension runs across the image and the
    ''' second runs down it, matching how ColorArrarToBitmap and DrawBitMap lay cells out.
    ''' </summary>
    Private mDataArray(,) As Double
    ''' <summary>
    ''' Off-screen image of the colour map plus its reference lines, sized to the picture box times
    ''' mZoomRatio. Each paint copies it onto the picture box, and the array lookups measure cells
    ''' against its width and height.
    ''' </summary>
    Private mBitMap As Bitmap
    ''' <summary>
    ''' Top-left corner of mBitMap inside the picture box. Panning and zooming clamp it to zero or
    ''' below on each axis, so the bitmap never leaves a gap at the top or left edge.
    ''' </summary>
    Private mBitMapLocation As System.Drawing.Point
    Private mSelectingOrNot As Boolean '正在选取时为True
    Private mSelectedOrNot As Boolean '选取完成
    Private mSelectionStart, mSelectionEnd As System.Drawing.Point '鼠标选取首尾点在Picturebox中位置
    Private mCurrentMousePnt As System.Drawing.Point '鼠标位置
    Private mLockProfileLine As Boolean '锁定截面线
    Private mDoubleClickMousePnt As System.Drawing.Point '锁定时在图片上的位置
    ''' <summary>
    ''' Starting as UnLoad means the picture box paints nothing until data is shown.
    ''' </summary>
    Private mCurrentPaint As Drawer.PaintType = PaintType.UnLoad
    ''' <summary>
    ''' Each list holds ReferenceLineNum + 2 labels, one per reference line plus the two edges. The
    ''' property setters size the lists, and ShowScaleLabelX and ShowScaleLabelY fill them.
    ''' </summary>
    Private mXLabelList() As System.Windows.Forms.Label
    Private mYLabelList() As System.Windows.Forms.Label
    ''' <summary>
    ''' A value of 1 means unzoomed. ZoomIn and ZoomOut step it by mZoomInterval, and it multiplies
    ''' the picture box size to give the bitmap size, so 1.5 on a 400-pixel box gives 600 pixels.
    ''' </summary>
    Private mZoomRatio As Double  '缩放比例
    ''' <summary>
    ''' Scale of the whole unzoomed map. The public scale setters and _OpenTextFile write it;
    ''' ResumeParameters, ResetScaleLength, ResetScaleStart and _SaveTxtFile read it.
    ''' </summary>
    Private mNonZoommScaleStartX As Double, mNonZoommScaleStartY As Double '缩放之前的标尺参数
    Private mNonZoomScaleLengthX As Double, mNonZoomScaleLengthY As Double '缩放之前的标尺参数
    ''' <summary>
    ''' Mouse point and bitmap location at the moment a drag began. DragPicture offsets from these,
    ''' not from the previous move event, so small rounding errors do not build up over a long drag.
    ''' </summary>
    Private mDragPicStartPnt As System.Drawing.Point, mDragStartPictureLocation As System.Drawing.Point '拖动
    Private mDraggingOrNot As Boolean  '拖动
    Private mRectangularStartPnt As System.Drawing.Point, mRectangularEndPnt As System.Drawing.Point '绘制矩形
    ''' <summary>
    ''' Items are added only once, by CreatePopupMenu when the control loads.
    ''' </summary>
    Private mPopupMenu As New ContextMenuStrip
    ''' <summary>
    ''' Raised on each mouse move over the picture box, carrying the scaled X and Y position and the
    ''' cell value under the pointer.
    ''' </summary>
    Public Event MouseMoveOnPicturebox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal RealPosX As Double, ByVal RealPosY As Double, ByVal Value As Double)
    Public Event MouseDownOnPicturebox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseUpOnPicturebox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseDoubleClickOnPicturebox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

#Region "属性"
    Public Property ProfileLineColor() As System.Drawing.Color
        Get
            Return mProfileLineColor
        End Get
        Set(ByVal Color As System.Drawing.Color)
            mProfileLineColor = Color
        End Set
    End Property
    Public Property MouseActiont() As MouseActionType
        Get
            Return mMouseAction
        End Get
        Set(ByVal Action As MouseActionType)
            mMouseAction = Action
        End Set
    End Property
    Public Property ReferenceLineNumX() As Integer
        Get
            Return mReferenceLineNumX
        End Get
        Set(ByVal Value As Integer)
            mReferenceLineNumX = Value
            ' ReDim to Value + 1 gives Value + 2 slots; for example 4 lines give labels 0 to 5,
            ' covering both edges. ReDim without Preserve drops any labels made before, so set
            ' this before the first _ShowMap, whose HideAllLabel reads these arrays.
            ReDim mXLabelList(Value + 1)
        End Set
    End Property
    Public Property ReferenceLineNumY() As Integer
        Get
            Return mReferenceLineNumY
        End Get
        Set(ByVal Value As Integer)
            mReferenceLineNumY = Value
            ' Same sizing rule for the Y labels: Value + 2 slots, allocated here and read by
            ' HideAllLabel, ShowScaleLabelY and ChangeLabelValue.
            ReDim mYLabelList(Value + 1)
        End Set
    End Property
    Public Property SizeMode() As SizeType
        Get
            Return mSizeMode
        End Get
        Set(ByVal NewValue As SizeType)
            mSizeMode = NewValue
            ' Besides the picture box mode set here, mSizeMode also chooses how PictureBoxSetUp
            ' sizes the box and whether _ShowMap and the zoom methods touch the labels.
            Select Case NewValue
                Case SizeType.None '原始尺寸
                    PictureBox1.SizeMode = PictureBoxSizeMode.Normal
                Case SizeType.Stretch '铺放满整个Form
                    PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                Case SizeType.Zoom '尽量充满，等比例
                    PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
            End Select
        End Set
    End Property
    Public Property SelectionLineColor() As System.Drawing.Color
        Get
            Return mSelectionLineColor
        End Get
        Set(ByVal color As System.Drawing.Color)
            mSelectionLineColor = color
        End Set
    End Property
    Public Property MapColorMode() As MapColorType
        Get
            Return mMapColorMode
        End Get
        Set(ByVal NewValue As MapColorType)
            mMapColorMode = NewValue
        End Set
    End Property
    Public Property ShowReferenceLineOrNot() As Boolean
        Get
            Return mShowReferenceLineOrNot
        End Get
        Set(ByVal newValue As Boolean)
            mShowReferenceLineOrNot = newValue
        End Set
    End Property
    Public Property ShowScaleLabelOrNot() As Boolean
        Get
            Return mShowScaleLabelOrNot
        End Get
        Set(ByVal NewValue As Boolean)
            mShowScaleLabelOrNot = NewValue
        End Set
    End Property
    Public Property ScaleFormat() As String
        Get
            Return mScaleFormat
        End Get
        Set(ByVal NewValue As String)
            mScaleFormat = NewValue
        End Set
    End Property
    Public Property _ScaleStartX() As Double
        Get
            Return mScaleStartX
        End Get
        Set(ByVal NewValue As Double)
            ' Each scale setter writes both the current value and its unzoomed copy, so a value
            ' set here survives the reset in ResumeParameters and becomes the base for later
            ' zooming.
            mScaleStartX = NewValue
            mNonZoommScaleStartX = NewValue
        End Set
    End Property
    Public Property _ScaleLengthX() As Double
        Get
            Return mScaleLengthX
        End Get
        Set(ByVal NewValue As Double)
            mScaleLengthX = NewValue
            mNonZoomScaleLengthX = NewValue
        End Set
    End Property
    Public Property _ScaleStartY() As Double
        Get
            Return mScaleStartY
        End Get
        Set(ByVal NewValue As Double)
            mScaleStartY = NewValue
            mNonZoommScaleStartY = NewValue
        End Set
    End Property
    Public Property _ScaleLengthY() As Double
        Get
            Return mScaleLengthY
        End Get
        Set(ByVal NewValue As Double)
            mScaleLengthY = NewValue
            mNonZoomScaleLengthY = NewValue
        End Set
    End Property
    Public Property _ZoomInterval() As Double
        Get
            Return mZoomInterval
        End Get
        Set(ByVal NewValue As Double)
            ' Added to or taken from mZoomRatio per wheel step, and also scales the bitmap shift
            ' in ReLocateBitmapAfterZoomIn and ReLocateBitmapAfterZoomOut.
            mZoomInterval = NewValue
        End Set
    End Property
    Public Property _ShowLabelMarkOrNot() As Boolean
        Get
            Return mShowLabelMarkOrNot
        End Get
        Set(ByVal NewValue As Boolean)
            mShowLabelMarkOrNot = NewValue
        End Set
    End Property
    Public Property _XLabelText() As String
        Get
            Return mXLabelText
        End Get
        Set(ByVal NewValue As String)
            mXLabelText = NewValue
        End Set
    End Property
    Public Property _YLabelText() As String
        Get
            Return mYLabelText
        End Get
        Set(ByVal NewValue As String)
            mYLabelText = NewValue
        End Set
    End Property
    Public Property LabelFont() As Font
        Get
            Return mLabelFont
        End Get
        Set(ByVal NewValue As Font)
            mLabelFont = NewValue
        End Set
    End Property
    Public Function _GetPictureboxSize() As System.Drawing.Point
        Return PictureBox1.Size
    End Function
    Public Property _ShowProfileLine() As Boolean
        Get
            Return mProfileLineEnabled
        End Get
        Set(ByVal NewValue As Boolean)
            mProfileLineEnabled = NewValue
        End Set
    End Property
    ''' <summary>
    ''' CreatePopupMenu reads the two right-click flags only when the control loads, to add menu
    ''' items. Later, MouseDown still checks them to decide whether a right click shows the menu.
    ''' </summary>
    Public Property _RightClickSaveFile() As Boolean
        Get
            Return mRightClickSaveFile
        End Get
        Set(ByVal NewValue As Boolean)
            mRightClickSaveFile = NewValue
        End Set
    End Property
    Public Property _RightClickOpenFile() As Boolean
        Get
            Return mRightClickOpenFile
        End Get
        Set(ByVal NewValue As Boolean)
            mRightClickOpenFile = NewValue
        End Set
    End Property
    Public Property SavedFileFormat() As String
        Get
            Return mSavedFileFormat
        End Get
        Set(ByVal NewValue As String)
            ' Numeric format string for exported values. WriteTxt uses only the part before its
            ' first "E" for values under 10 in magnitude.
            mSavedFileFormat = NewValue
        End Set
    End Property
#End Region

#Region "公共方法"
#Region "Load方法"
    '--------加载数据到DataArray
    Public Sub _ShowMap(ByVal Array(,) As Double)
        ' Zoom and pan are reset first, so the picture box is sized and the labels are built for
        ' the unzoomed scale.
        Me.ResumeParameters()
        mLoadOrNot = True
        ' ReDim gives mDataArray a new array before the copy. Passing mDataArray itself, as
        ' Drawer_Resize does, therefore still copies from the old contents held by the Array
        ' parameter.
        ReDim mDataArray(UBound(Array, 1), UBound(Array, 2))
        ' Hides the labels of the previous load; ShowScaleLabelX and ShowScaleLabelY make new
        ' ones. Both label arrays must already exist, allocated by the ReferenceLineNumX and
        ' ReferenceLineNumY setters.
        HideAllLabel()
        For i = 0 To UBound(Array)
            For j = 0 To UBound(Array, 2)
                mDataArray(i, j) = Array(i, j)
            Next
        Next
        ' The box has to be sized before DrawTempBitMap, which builds the bitmap from the box size
        ' and mZoomRatio.
        Me.PictureBoxSetUp()
        Me.DrawTempBitMap()
        ' The lines are drawn into the bitmap itself, so they move and scale with it when the view
        ' is zoomed or panned.
        If mShowReferenceLineOrNot = True Then
            Me.DrawReflerenceLineX()
            Me.DrawReflerenceLineY()
        End If
        ' In Zoom mode labels appear only when asked for. In Stretch mode they appear regardless
        ' of mShowScaleLabelOrNot. Mode None shows no labels.
        Select Case mSizeMode
            Case SizeType.Zoom
                If mShowScaleLabelOrNot = True Then
                    Me.ShowScaleLabelX()
                    Me.ShowScaleLabelY()
                End If
            Case SizeType.Stretch
                Me.ShowScaleLabelX()
                Me.ShowScaleLabelY()
        End Select
        ' Load makes the next paint copy the bitmap. Me.Refresh repaints the control as well, so
        ' Drawer_Paint redraws the captions around the box.
        mCurrentPaint = PaintType.Load
        Me.Refresh()
    End Sub
    '--------Back to the unzoomed, unpanned view and its scale
    Private Sub ResumeParameters()
        mZoomRatio = 1
        mBitMapLocation = New System.Drawing.Point(0, 0)
        mScaleStartX = mNonZoommScaleStartX
        mScaleStartY = mNonZoommScaleStartY
        mScaleLengthX = mNonZoomScaleLengthX
        mScaleLengthY = mNonZoomScaleLengthY
    End Sub
    '--------刷新窗口，显示DataArray内容
    Public Sub _RefreshMap()
        ' Resets the zoom and pan values and repaints from the existing bitmap. Neither the bitmap
        ' nor the labels are rebuilt, so the picture reflects the last _ShowMap or zoom step.
        ResumeParameters()
        mCurrentPaint = PaintType.Refresh
        PictureBox1.Refresh()
    End Sub
#End Region
#Region "获取数据队列"
    '--------获图片上的点在实际数组中的点
    Private Function _GetPntInArrayFromPntOnPicture(ByVal PntOnPicturebox As System.Drawing.Point) As System.Drawing.Point
        Dim LengthXPerPixel As Double, LengthYPerPixel As Double
        ' Cells per pixel of the zoomed bitmap, counted from its panned origin. Example: 200 cells
        ' across a 400-pixel bitmap gives 0.5, so bitmap pixel 399 maps to cell 199.
        LengthXPerPixel = (UBound(mDataArray, 1) + 1) / mBitMap.Width
        LengthYPerPixel = (UBound(mDataArray, 2) + 1) / mBitMap.Height
        ' The pan is removed first. With the bitmap at (-100, 0), picture box point (50, 20) is
        ' bitmap point (150, 20).
        Dim PntOnBitmap As System.Drawing.Point = PntOnPictureToPntZoomPicture(PntOnPicturebox)
        ' Fix truncates, so at 0.5 cells per pixel, bitmap pixels 150 and 151 both map to cell 75.
        Return (New System.Drawing.Point(Fix(PntOnBitmap.X * LengthXPerPixel), Fix(PntOnBitmap.Y * LengthYPerPixel)))
    End Function
    '--------获图片上的框选截取的DataArray
    Public Function _GetMouseSelectedArray() As Double(,)
        ' Uses the corners recorded by the last left press and release in SelectArea mode, in
        ' picture box coordinates.
        Return _GetSelectedArray(mSelectionStart, mSelectionEnd)
    End Function
    '--------获图片上的指定框选截取的DataArray
    '&&&&&&&&&&&图片上的坐标,非载入Array数组中的坐标
    Public Function _GetSelectedArray(ByVal StartPntOnPicturebox As System.Drawing.Point, ByVal EndPntOnPicturebox As System.Drawing.Point) As Double(,)
        Dim StartPntInArray As System.Drawing.Point = New System.Drawing.Point(0, 0)
        Dim EndPntInArray As System.Drawing.Point = New System.Drawing.Point(0, 0)
        StartPntInArray = _GetPntInArrayFromPntOnPicture(StartPntOnPicturebox)
        EndPntInArray = _GetPntInArrayFromPntOnPicture(EndPntOnPicturebox)
        ' Both corners are inclusive, so cells (2, 3) to (5, 4) give a 4 by 2 array. The start
        ' corner is expected to lie above and left of the end corner.
        Dim Array(EndPntInArray.X - StartPntInArray.X, EndPntInArray.Y - StartPntInArray.Y) As Double
        For i As Integer = 0 To UBound(Array)
            For j As Integer = 0 To UBound(Array, 2)
                Array(i, j) = mDataArray(StartPntInArray.X + i, StartPntInArray.Y + j)
            Next
        Next
        Return Array
    End Function
    '--------获截面线上X轴的数据队列
    Public Function _GetProfileArrayX(ByVal PntOnPicturebox As System.Drawing.Point) As Double()
        ' One value per column, taken along the data row under the given point.
        Dim ArrayX(UBound(mDataArray, 1)) As Double
        Dim PosY As Integer = Me._GetPntInArrayFromPntOnPicture(PntOnPicturebox).Y
        Dim i As Integer
        For i = 0 To UBound(mDataArray, 1)
            ArrayX(i) = mDataArray(i, PosY)
        Next
        Return ArrayX
    End Function
    '--------获截面线上Y轴的数据队列
    Public Function _GetProfileArrayY(ByVal PntOnPicturebox As System.Drawing.Point) As Double()
        ' One value per row, taken down the data column under the given point.
        Dim ArrayY(UBound(mDataArray, 2)) As Double
        Dim PosX As Integer = Me._GetPntInArrayFromPntOnPicture(PntOnPicturebox).X
        Dim j As Integer
        For j = 0 To UBound(mDataArray, 2)
            ArrayY(j) = mDataArray(PosX, j)
        Next
        Return ArrayY
    End Function
    Public Function _GetValueOfCurrentPnt() As Double
        Dim PntInArray As System.Drawing.Point
        Dim Value As Double
        PntInArray = _GetPntInArrayFromPntOnPicture(mCurrentMousePnt)
        ' Only the upper bounds are checked here; the MouseMove caller already keeps the pointer
        ' inside the box. When the check fails, the function ends without Return and yields the
        ' Double default of 0.
        If PntInArray.X <= UBound(mDataArray, 1) And PntInArray.Y <= UBound(mDataArray, 2) Then
            Value = mDataArray(PntInArray.X, PntInArray.Y)
            Return Value
        End If
    End Function
    Public Function _GetPosOfCurrentPnt() As MathTool.struPoint
        Dim Pnt As MathTool.struPoint
        ' Linear map over the visible, possibly zoomed, scale: start 0, length 10, box width 400
        ' and mouse X 100 give 2.5. Y subtracts because the Y scale falls downward from StartY.
        Pnt.X = mScaleStartX + mScaleLengthX * (mCurrentMousePnt.X / PictureBox1.Size.Width)
        Pnt.Y = mScaleStartY - mScaleLengthY * (mCurrentMousePnt.Y / PictureBox1.Size.Height)
        Return Pnt
    End Function
    Public Function _GetMouseDoubleClickPnt() As System.Drawing.Point
        Return mDoubleClickMousePnt
    End Function
    Public Sub _DrawRectangle(ByVal StartPos As System.Drawing.Point, ByVal EndPos As System.Drawing.Point)
        ' Corners are in picture box coordinates. The rectangle is redrawn on each paint until
        ' another paint state replaces DrawRect.
        mRectangularStartPnt = StartPos
        mRectangularEndPnt = EndPos
        mCurrentPaint = PaintType.DrawRect
        PictureBox1.Refresh()
    End Sub
#End Region
#Region "画十字交叉线方法"
    '---------画穿过坐标的十字线
    Public Sub _DrawCrossLine(ByVal CneterPos As System.Drawing.Point, ByRef e As System.Windows.Forms.PaintEventArgs)
        ' Both lines reach all four edges of the picture box and cross at the given point, which
        ' is in picture box coordinates.
        e.Graphics.DrawLine(New System.Drawing.Pen(mProfileLineColor), CneterPos.X, 0, CneterPos.X, PictureBox1.Size.Height)
        e.Graphics.DrawLine(New System.Drawing.Pen(mProfileLineColor), 0, CneterPos.Y, PictureBox1.Size.Width, CneterPos.Y)
    End Sub
#End Region
#Region "缩放拖动方法"
    Private Function PntOnPictureToPntZoomPicture(ByVal PntOnPicturebox As System.Drawing.Point) As System.Drawing.Point
        ' Turns a picture box point into a point on the zoomed bitmap by removing the pan offset.
        ' mBitMapLocation is never positive after clamping, so each result coordinate is at least
        ' the input one.
        Return (New System.Drawing.Point(PntOnPicturebox.X - mBitMapLocation.X, PntOnPicturebox.Y - mBitMapLocation.Y))
    End Function
    Private Sub ReLocateBitmapAfterZoomIn()
        ' The bitmap moves up and left by the pointer's bitmap position times the zoom step. For
        ' example, a pointer at bitmap X 200 with a step of 0.5 shifts X by -100.
        mBitMapLocation.X = mBitMapLocation.X - Me.PntOnPictureToPntZoomPicture(mCurrentMousePnt).X * mZoomInterval
        mBitMapLocation.Y = mBitMapLocation.Y - Me.PntOnPictureToPntZoomPicture(mCurrentMousePnt).Y * mZoomInterval
        ' Clamped between zero and minus the amount mBitMap overhangs the box. A 400-pixel box and
        ' a 600-pixel bitmap keep X between -200 and 0.
        If mBitMapLocation.X > 0 Then mBitMapLocation.X = 0
        If mBitMapLocation.Y > 0 Then mBitMapLocation.Y = 0
        If mBitMapLocation.X < -1 * (mBitMap.Width - PictureBox1.Width) Then mBitMapLocation.X = -1 * (mBitMap.Width - PictureBox1.Width)
        If mBitMapLocation.Y < -1 * (mBitMap.Height - PictureBox1.Height) Then mBitMapLocation.Y = -1 * (mBitMap.Height - PictureBox1.Height)
    End Sub
    Private Sub ReLocateBitmapAfterZoomOut()
        ' The opposite shift of ReLocateBitmapAfterZoomIn, followed by the same clamp.
        mBitMapLocation.X = mBitMapLocation.X + Me.PntOnPictureToPntZoomPicture(mCurrentMousePnt).X * mZoomInterval
        mBitMapLocation.Y = mBitMapLocation.Y + Me.PntOnPictureToPntZoomPicture(mCurrentMousePnt).Y * mZoomInterval
        If mBitMapLocation.X > 0 Then mBitMapLocation.X = 0
        If mBitMapLocation.Y > 0 Then mBitMapLocation.Y = 0
        If mBitMapLocation.X < -1 * (mBitMap.Width - PictureBox1.Width) Then mBitMapLocation.X = -1 * (mBitMap.Width - PictureBox1.Width)
        If mBitMapLocation.Y < -1 * (mBitMap.Height - PictureBox1.Height) Then mBitMapLocation.Y = -1 * (mBitMap.Height - PictureBox1.Height)
    End Sub
    Private Sub ResetScaleLength()
        ' The picture box shows 1 / mZoomRatio of the zoomed bitmap, so the current scale length is
        ' the unzoomed length divided by mZoomRatio. Example: 10 at a ratio of 2 gives 5.
        mScaleLengthX = mNonZoomScaleLengthX / mZoomRatio
        mScaleLengthY = mNonZoomScaleLengthY / mZoomRatio
    End Sub
    Private Sub ResetScaleStart()
        ' The start moves by the share of the bitmap hidden left of, or above, the picture box,
        ' taken of the unzoomed length the whole bitmap spans. Example: location X -100, bitmap
        ' width 400 and unzoomed length 10 add 2.5 to StartX. Y subtracts because its scale falls
        ' downward.
        mScaleStartX = mNonZoommScaleStartX + (mBitMapLocation.X * -1) / mBitMap.Width * mNonZoomScaleLengthX
        mScaleStartY = mNonZoommScaleStartY - (mBitMapLocation.Y * -1) / mBitMap.Height * mNonZoomScaleLengthY
    End Sub
    Private Sub ChangeLabelValue()
        Dim XLeng_Interval As Double, YLeng_Interval As Double
        ' Only the text of existing labels changes; their places were set by ShowScaleLabelX and
        ' ShowScaleLabelY. The on-screen tick spacing stays fixed while the values follow the
        ' zoomed scale: a length of 5 with 4 lines gives steps of 1.
        XLeng_Interval = mScaleLengthX / (mReferenceLineNumX + 1)
        YLeng_Interval = mScaleLengthY / (mReferenceLineNumY + 1)
        Dim RealPosX As Double, RealPosY As Double
        Dim i As Integer, j As Integer
        Dim ZeroSimpleFormat
        For i = 0 To UBound(mXLabelList)
            RealPosX = mScaleStartX + i * XLeng_Interval
            ' Values under 10 in magnitude drop the exponent part of the format. For example,
            ' "0.00E+00" becomes "0.00" plus "00", that is "0.0000".
            If Math.Abs(RealPosX) < 10 Then
                ZeroSimpleFormat = CStr(mScaleFormat.Split("E")(0)) & "00"
                mXLabelList(i).Text = Format(RealPosX, ZeroSimpleFormat)
            Else
                mXLabelList(i).Text = Format(RealPosX, mScaleFormat)
            End If
        Next
        For j = 0 To UBound(mYLabelList)
            ' Y labels count down from StartY, from the top label to the bottom one.
            RealPosY = mScaleStartY - j * YLeng_Interval
            If Math.Abs(RealPosY) < 10 Then
                ZeroSimpleFormat = CStr(mScaleFormat.Split("E")(0)) & "00"
                mYLabelList(j).Text = Format(RealPosY, ZeroSimpleFormat)
            Else
                mYLabelList(j).Text = Format(RealPosY, mScaleFormat)
            End If
        Next
    End Sub
    Public Sub ZoomIn()
        ' Example: ratio 1 and step 0.5 give 1.5, so a 400 by 300 box gets a 600 by 450 bitmap
        ' from DrawTempBitMap.
        mZoomRatio = mZoomRatio + mZoomInterval
        Me.ReLocateBitmapAfterZoomIn()
        Me.DrawTempBitMap()
        ' The bitmap is rebuilt at the new ratio, so the reference lines must be drawn into it
        ' again.
        If mShowReferenceLineOrNot = True Then
            Me.DrawReflerenceLineX()
            Me.DrawReflerenceLineY()
        End If
        ' Both sizing modes update scale and labels the same way. With SizeType.None no labels
        ' exist, so nothing is updated.
        Select Case mSizeMode
            Case SizeType.Zoom
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
            Case SizeType.Stretch
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
        End Select
        ' Load rather than Zoom is used, so the paint that follows moves the state on to Refresh.
        mCurrentPaint = PaintType.Load
        Me.Refresh()
    End Sub
    Public Sub ZoomOut()
        ' The ratio is lowered only while it is above 1. At 1, zooming out still repositions and
        ' redraws but keeps the size.
        If mZoomRatio > 1 Then mZoomRatio = mZoomRatio - mZoomInterval
        Me.ReLocateBitmapAfterZoomOut()
        Me.DrawTempBitMap()
        If mShowReferenceLineOrNot = True Then
            Me.DrawReflerenceLineX()
            Me.DrawReflerenceLineY()
        End If
        Select Case mSizeMode
            Case SizeType.Zoom
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
            Case SizeType.Stretch
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
        End Select
        mCurrentPaint = PaintType.Load
        Me.Refresh()
    End Sub
    Private Sub DragPicture(ByVal CurrentMousePnt As System.Drawing.Point)
        ' The new position is an offset from where the drag began. Start location (-50, 0) and a
        ' mouse move from X 200 to X 230 give X -20 before the clamp.
        mBitMapLocation.X = mDragStartPictureLocation.X + CurrentMousePnt.X - mDragPicStartPnt.X
        mBitMapLocation.Y = mDragStartPictureLocation.Y + CurrentMousePnt.Y - mDragPicStartPnt.Y
        ' Same clamp as after zooming, keeping the bitmap over the whole box.
        If mBitMapLocation.X > 0 Then mBitMapLocation.X = 0
        If mBitMapLocation.Y > 0 Then mBitMapLocation.Y = 0
        If mBitMapLocation.X < -1 * (mBitMap.Width - PictureBox1.Width) Then mBitMapLocation.X = -1 * (mBitMap.Width - PictureBox1.Width)
        If mBitMapLocation.Y < -1 * (mBitMap.Height - PictureBox1.Height) Then mBitMapLocation.Y = -1 * (mBitMap.Height - PictureBox1.Height)
        ' Only the scale and labels change here. The bitmap keeps its pixels, and the Zoom paint
        ' draws it at the new location.
        Select Case mSizeMode
            Case SizeType.Zoom
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
            Case SizeType.Stretch
                If mShowScaleLabelOrNot = True Then
                    Me.ResetScaleLength()
                    Me.ResetScaleStart()
                    Me.ChangeLabelValue()
                End If
        End Select
    End Sub
#End Region
#Region "保存/读取方法"
    Public Sub _SaveTxtFile(ByVal FilePath As String)
        Dim XStep, YStep As Double
        Dim StartPntX, StartPntY As Double '参数为每一点的坐标，和图片不一样
        ' Coordinates are cell centres: the step is the length divided by the cell count, and the
        ' first value is half a step in. Example: StartX 0, LengthX 10 and UboundX 4 give an XStep
        ' of 2 and X values 1 .. 9. Y runs downward from StartY in the same way. The whole map is
        ' written, so the scale is the unzoomed one whatever the view shows.
        XStep = mNonZoomScaleLengthX / (UBound(mDataArray, 1) + 1)
        YStep = mNonZoomScaleLengthY / (UBound(mDataArray, 2) + 1)
        StartPntX = mNonZoommScaleStartX + XStep / 2
        StartPntY = mNonZoommScaleStartY - YStep / 2
        ' False overwrites any existing file at the path.
        Dim sw As New StreamWriter(FilePath, False) '覆盖文件
        Dim I, J, m, n As Integer
        Dim K, G As Integer
        ' Up to 30 columns (upper bound 29) are written as one block: a row of X coordinates, then
        ' one comma-separated row per Y index. Wider data is split into blocks of 30 columns each.
        If UBound(mDataArray, 1) <= 29 Then
            ' Header of seven "Key =value" lines, which _OpenTextFile reads back in this same
            ' order.
            sw.WriteLine("Format =Un-separated")
            sw.WriteLine("StartX =" & mNonZoommScaleStartX.ToString)
            sw.WriteLine("LengthX =" & mNonZoomScaleLengthX.ToString)
            sw.WriteLine("StartY =" & mNonZoommScaleStartY.ToString)
            sw.WriteLine("LengthY =" & mNonZoomScaleLengthY.ToString)
            sw.WriteLine("UboundX =" & UBound(mDataArray, 1).ToString)
            sw.WriteLine("UboundY =" & UBound(mDataArray, 2).ToString)
            For I = 0 To UBound(mDataArray, 1)
                If I < UBound(mDataArray, 1) Then
                    WriteTxt(sw, StartPntX + XStep * I)
                    sw.Write(",")
                Else
                    WriteTxt(sw, StartPntX + XStep * I)
                    sw.Write(sw.NewLine)
                End If
            Next
            For J = 0 To UBound(mDataArray, 2)
                For I = 0 To UBound(mDataArray, 1)
                    If I < UBound(mDataArray, 1) Then
                        WriteTxt(sw, Me.mDataArray(I, J))
                        sw.Write(",")
                    Else
                        WriteTxt(sw, Me.mDataArray(I, J))
                        sw.Write(sw.NewLine)
                    End If
                Next
            Next
        Else
            sw.WriteLine("Format =Separated")
            sw.WriteLine("StartX =" & mNonZoommScaleStartX.ToString)
            sw.WriteLine("LengthX =" & mNonZoomScaleLengthX.ToString)
            sw.WriteLine("StartY =" & mNonZoommScaleStartY.ToString)
            sw.WriteLine("LengthY =" & mNonZoomScaleLengthY.ToString)
            sw.WriteLine("UboundX =" & UBound(mDataArray, 1).ToString)
            sw.WriteLine("UboundY =" & UBound(mDataArray, 2).ToString)
            ' K is the block count, rounded up: 75 columns give 2 full blocks plus 1, so 3 blocks
            ' covering columns 0-29, 30-59 and 60-74.
            K = Fix((UBound(mDataArray, 1) + 1) / 30)
            If (UBound(mDataArray, 1) + 1) Mod 30 > 0 Then
                K = K + 1
            End If
            m = 0
            n = 0
            For G = 1 To K Step 1
                ' n is the block's last column, cut back to the array's last column for the final,
                ' shorter block.
                If m + 29 <= UBound(mDataArray, 1) Then
                    n = m + 29
                Else
                    n = UBound(mDataArray, 1)
                End If
                ' Each block repeats its own row of X coordinates before its data rows.
                For I = m To n
                    If I < n Then
                        WriteTxt(sw, StartPntX + XStep * I)
                        sw.Write(",")
                    Else
                        WriteTxt(sw, StartPntX + XStep * I)
                        sw.Write(sw.NewLine)
                    End If
                Next
                For J = 0 To UBound(mDataArray, 2)
                    For I = m To n
                        If I < n Then
                            WriteTxt(sw, Me.mDataArray(I, J))
                            sw.Write(",")
                        Else
                            WriteTxt(sw, Me.mDataArray(I, J))
                            sw.Write(sw.NewLine)
                        End If
                    Next
                Next
                ' The next block starts 30 columns on.
                m = m + 30
            Next
        End If
        ' Flush and Close write out the buffered text and release the file.
        sw.Flush()
        sw.Close()
    End Sub
    ''' <summary>
    ''' Same file layout as the instance version, but the data, scale and number format come from
    ''' the arguments, so no loaded control is needed. StartPnt.Y is the top edge, and Size.Y counts
    ''' downward from it.
    ''' </summary>
    Public Shared Sub _SaveTxtFile(ByVal FilePath As String, ByVal DataArray(,) As Double, ByVal StartPnt As MathTool.struPoint, ByVal Size As MathTool.struPoint, ByVal SavedFileFormat As String)
        Dim XStep, YStep As Double
        Dim StartPntX, StartPntY As Double '参数为每一点的坐标，和图片不一样
        XStep = Size.X / (UBound(DataArray, 1) + 1)
        YStep = Size.Y / (UBound(DataArray, 2) + 1)
        StartPntX = StartPnt.X + XStep / 2
        StartPntY = StartPnt.Y - YStep / 2
        Dim sw As New StreamWriter(FilePath, False) '覆盖文件
        Dim I, J, m, n As Integer
        Dim K, G As Integer
        If UBound(DataArray, 1) <= 29 Then
            sw.WriteLine("Format =Un-separated")
            sw.WriteLine("StartX =" & StartPnt.X.ToString)
            sw.WriteLine("LengthX =" & Size.X.ToString)
            sw.WriteLine("StartY =" & StartPnt.Y.ToString)
            sw.WriteLine("LengthY =" & Size.Y.ToString)
            sw.WriteLine("UboundX =" & UBound(DataArray, 1).ToString)
            sw.WriteLine("UboundY =" & UBound(DataArray, 2).ToString)
            For I = 0 To UBound(DataArray, 1)
                If I < UBound(DataArray, 1) Then
                    WriteTxt(sw, StartPntX + XStep * I, SavedFileFormat)
                    sw.Write(",")
                Else
                    WriteTxt(sw, StartPntX + XStep * I, SavedFileFormat)
                    sw.Write(sw.NewLine)
                End If
            Next
            For J = 0 To UBound(DataArray, 2)
                For I = 0 To UBound(DataArray, 1)
                    If I < UBound(DataArray, 1) Then
                        WriteTxt(sw, DataArray(I, J), SavedFileFormat)
                        sw.Write(",")
                    Else
                        WriteTxt(sw, DataArray(I, J), SavedFileFormat)
                        sw.Write(sw.NewLine)
                    End If
                Next
            Next
        Else
            sw.WriteLine("Format =Separated")
            sw.WriteLine("StartX =" & StartPnt.X.ToString)
            sw.WriteLine("LengthX =" & Size.X.ToString)
            sw.WriteLine("StartY =" & StartPnt.Y.ToString)
            sw.WriteLine("LengthY =" & Size.Y.ToString)
            sw.WriteLine("UboundX =" & UBound(DataArray, 1).ToString)
            sw.WriteLine("UboundY =" & UBound(DataArray, 2).ToString)
            K = Fix((UBound(DataArray, 1) + 1) / 30)
            If (UBound(DataArray, 1) + 1) Mod 30 > 0 Then
                K = K + 1
            End If
            m = 0
            n = 0
            For G = 1 To K Step 1
                If m + 29 <= UBound(DataArray, 1) Then
                    n = m + 29
                Else
                    n = UBound(DataArray, 1)
                End If
                For I = m To n
                    If I < n Then
                        WriteTxt(sw, StartPntX + XStep * I, SavedFileFormat)
                        sw.Write(",")
                    Else
                        WriteTxt(sw, StartPntX + XStep * I, SavedFileFormat)
                        sw.Write(sw.NewLine)
                    End If
                Next
                For J = 0 To UBound(DataArray, 2)
                    For I = m To n
                        If I < n Then
                            WriteTxt(sw, DataArray(I, J), SavedFileFormat)
                            sw.Write(",")
                        Else
                            WriteTxt(sw, DataArray(I, J), SavedFileFormat)
                            sw.Write(sw.NewLine)
                        End If
                    Next
                Next
                m = m + 30
            Next
        End If
        sw.Flush()
        sw.Close()
    End Sub
    Private Sub WriteTxt(ByRef sw As StreamWriter, ByVal Number As Double)
        ' Values under 10 in magnitude use the format before its first "E", so "0.000E+0" writes
        ' 3.14159 as "3.142". Larger values use the whole format.
        If Math.Abs(Number) < 10 Then
            Dim ZeroSimpleFormat As String
            ZeroSimpleFormat = CStr(mSavedFileFormat.Split("E")(0))
            sw.Write(Format(Number, ZeroSimpleFormat))
        Else
            sw.Write(Format(Number, mSavedFileFormat))
        End If
    End Sub
    ''' <summary>
    ''' Shared twin of WriteTxt that takes the format as an argument instead of reading
    ''' mSavedFileFormat.
    ''' </summary>
    Private Shared Sub WriteTxt(ByRef sw As StreamWriter, ByVal Number As Double, ByVal SavedFileFormat As String)
        If Math.Abs(Number) < 10 Then
            Dim ZeroSimpleFormat As String
            ZeroSimpleFormat = CStr(SavedFileFormat.Split("E")(0))
            sw.Write(Format(Number, ZeroSimpleFormat))
        Else
            sw.Write(Format(Number, SavedFileFormat))
        End If
    End Sub
    Public Sub _SaveBitmap(ByVal FilePath As String)
        Dim OutPutBitMap As Bitmap
        ' One pixel per cell: 100 x 80 cells give 100 x 80. ColorArrarToBitmap replaces it with a
        ' new bitmap of that size, and the new one is saved.
        OutPutBitMap = New Bitmap(UBound(mDataArray, 1) + 1, UBound(mDataArray, 2) + 1)
        Me.ColorArrarToBitmap(Me.GenerateColorArray(), OutPutBitMap)
        OutPutBitMap.Save(FilePath)
    End Sub
    Public Shared Sub _SaveBitmap(ByVal FilePath As String, ByVal DataArray(,) As Double, ByVal MapColorMode As MapColorType)
        Dim OutPutBitMap As Bitmap
        ' Shared version: colours the passed array with the passed mode, at one pixel per cell.
        OutPutBitMap = New Bitmap(UBound(DataArray, 1) + 1, UBound(DataArray, 2) + 1)
        ColorArrarToBitmap(GenerateColorArray(DataArray, MapColorMode), OutPutBitMap)
        OutPutBitMap.Save(FilePath)
    End Sub
    Public Sub _OpenTextFile(ByVal FilePath As String)
        Dim sr As New StreamReader(FilePath)
        Dim Lineinf, FileFormat As String
        Dim NumSplit() As String
        Dim I, J, Flag As Integer
        Dim m, n, K, G As Integer
        Dim NowLineNum As Integer
        Dim SectionNum As Integer
        Dim SectionCount As Integer
        Dim tmpArray(,) As Double = Nothing
        Flag = 0   '0=FileFormat,1=XStart,2=XLength,3=YStart, 4=YLength, 5=UboundX, 6=UboundY, 7=Array
        ' The first line picks which layout written by _SaveTxtFile to read.
        FileFormat = sr.ReadLine
        If FileFormat = "Format =Un-separated" Then
            Lineinf = sr.ReadLine
            ' Each header line is split on "=" and the text after it is parsed, in the fixed order
            ' StartX, LengthX, StartY, LengthY, UboundX, UboundY.
            NumSplit = Lineinf.Split("=")
            ' The header fills the current scale fields; the non-zoom copies follow at the end.
            mScaleStartX = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleLengthX = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleStartY = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleLengthY = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            ' m and n are upper bounds, not counts, so tmpArray gets m + 1 columns and n + 1 rows.
            m = Integer.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            n = Integer.Parse(NumSplit(1))

            ReDim tmpArray(m, n)
            ' Skips the row of X coordinates, which the data does not need.
            Lineinf = sr.ReadLine
            For J = 0 To n
                Lineinf = sr.ReadLine
                NumSplit = Lineinf.Split(",")
                For I = 0 To m
                    ' Each string item is turned into a Double by implicit conversion on
                    ' assignment.
                    tmpArray(I, J) = NumSplit(I)
                Next
            Next
        ElseIf FileFormat = "Format =Separated" Then
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleStartX = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleLengthX = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleStartY = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            mScaleLengthY = Double.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            ' K and G are the column and row upper bounds, as in the unseparated branch.
            K = Integer.Parse(NumSplit(1))
            Lineinf = sr.ReadLine
            NumSplit = Lineinf.Split("=")
            G = Integer.Parse(NumSplit(1))

            Dim TotalSection As Integer
            ReDim tmpArray(K, G)
            ' Same block count as the writer: the number of columns divided by 30, rounded up.
            TotalSection = Fix((UBound(tmpArray, 1) + 1) / 30)
            If (UBound(tmpArray, 1) + 1) Mod 30 > 0 Then
                TotalSection = TotalSection + 1
            End If
            NowLineNum = 0
            SectionNum = 0
            ' Skips the first block's row of X coordinates.
            Lineinf = sr.ReadLine
            For SectionCount = 0 To TotalSection Step 1
                If NowLineNum + 29 <= UBound(tmpArray, 1) Then
                    SectionNum = NowLineNum + 29
                Else
                    SectionNum = UBound(tmpArray, 1)
                End If
                For J = 0 To UBound(tmpArray, 2)
                    Lineinf = sr.ReadLine
                    For I = NowLineNum To SectionNum
                        ' I - NowLineNum is the position inside the block's row; for example,
                        ' column 32 is item 2 in the second block.
                        tmpArray(I, J) = Double.Parse(Lineinf.Split(",")(I - NowLineNum))
                    Next
                Next
                ' The next block starts 30 columns on.
                NowLineNum = NowLineNum + 30
                Lineinf = sr.ReadLine '以非完整段结尾，多一空行，FortranVB6程序遗漏换行
            Next
        End If
        sr.Close()
        ' The file's scale becomes the unzoomed scale, which _ShowMap resumes.
        mNonZoommScaleStartX = mScaleStartX
        mNonZoomScaleLengthX = mScaleLengthX
        mNonZoommScaleStartY = mScaleStartY
        mNonZoomScaleLengthY = mScaleLengthY
        Me._ShowMap(tmpArray)
    End Sub
#End Region
#End Region

#Region "私有方法---载入数组---设置Drawer参数"
    '--------设置PictureBox大小，位置及生成缓冲BITMAP
    Private Sub PictureBoxSetUp()
        ' Sizing depends on mDataArray's bounds and on the formatted scale strings, so the data
        ' and the scale must be in place first.
        Select Case mSizeMode
            Case SizeType.None
                Me.None()
            Case SizeType.Stretch
                Me.StretchPictureBox()
            Case SizeType.Zoom
                Me.ZoomPictureBox(Me.CalculateAvailableFormSize)
        End Select
        ' The bitmap starts at box size; DrawTempBitMap then replaces it at the zoomed size.
        mBitMap = New Bitmap(PictureBox1.Size.Width, PictureBox1.Size.Height)
    End Sub
    Private Sub ZoomPictureBox(ByVal AvailableFormSize As System.Drawing.Point)
        Dim ArrayRatio As Double, AvailableRatio As Double, LengthPerPixel As Double
        ' Compares the data's aspect (columns over rows) with that of the available space. The box
        ' fills the tighter dimension and is centred in the other.
        ArrayRatio = (UBound(mDataArray, 1) + 1) / (UBound(mDataArray, 2) + 1)
        AvailableRatio = AvailableFormSize.X / AvailableFormSize.Y
        If ArrayRatio = AvailableRatio Then '等比例
            PictureBox1.Size = New System.Drawing.Point(AvailableFormSize.X, AvailableFormSize.Y)
            If mShowScaleLabelOrNot = True Then
                PictureBox1.Location = New System.Drawing.Point(Fix(Me.StringSize(mScaleStartX).X * 0.5), Fix(Me.StringSize(mScaleStartY).Y / 2))
            Else
                PictureBox1.Location = New System.Drawing.Point(0, 0)
            End If
        ElseIf ArrayRatio > AvailableRatio Then '宽>
            ' Example: 200 by 100 cells into 500 by 400 give 2.5 pixels per cell, so the box is
            ' 500 by 250 and, without labels, sits 75 pixels down.
            LengthPerPixel = AvailableFormSize.X / (UBound(mDataArray, 1) + 1)
            PictureBox1.Size = New System.Drawing.Point(AvailableFormSize.X, Fix(LengthPerPixel * (UBound(mDataArray, 2) + 1)))
            If mShowScaleLabelOrNot = True Then
                ' With labels on, the box shifts right by half the width of the StartX label and
                ' down by half a label height, leaving room for the first X label and the top Y
                ' label.
                PictureBox1.Location = New System.Drawing.Point(Fix(StringSize(mScaleStartX).X * 0.5), Fix(AvailableFormSize.Y / 2 - PictureBox1.Height / 2) + Fix(Me.StringSize(mScaleStartY).Y / 2))
            Else
                PictureBox1.Location = New System.Drawing.Point(0, Fix(AvailableFormSize.Y / 2 - PictureBox1.Height / 2))
            End If
        ElseIf ArrayRatio < AvailableRatio Then '高>
            LengthPerPixel = AvailableFormSize.Y / (UBound(mDataArray, 2) + 1)
            PictureBox1.Size = New System.Drawing.Point(Fix(LengthPerPixel * (UBound(mDataArray, 1) + 1)), AvailableFormSize.Y)
            If mShowScaleLabelOrNot = True Then
                PictureBox1.Location = New System.Drawing.Point(Fix(AvailableFormSize.X / 2 - PictureBox1.Size.Width / 2) + Fix(StringSize(mScaleStartX).X * 0.5), Fix(AvailableFormSize.Y / 2 - PictureBox1.Height / 2) + Fix(Me.StringSize(mScaleStartY).Y / 2))
            Else
                PictureBox1.Location = New System.Drawing.Point(Fix(AvailableFormSize.X / 2 - PictureBox1.Size.Width / 2), Fix(AvailableFormSize.Y / 2 - PictureBox1.Height / 2))
            End If
        End If
    End Sub
    Private Sub StretchPictureBox()
        ' Fills all the available space whatever the data's aspect, so cells may be stretched
        ' unevenly.
        Dim AvailableFormSize As System.Drawing.Point = Me.CalculateAvailableFormSize()
        PictureBox1.Size = New System.Drawing.Point(AvailableFormSize.X, AvailableFormSize.Y)
        If mShowScaleLabelOrNot = True Then
            PictureBox1.Location = New System.Drawing.Point(Fix(StringSize(mScaleStartX).X * 0.5), Fix(StringSize(mScaleStartY).Y / 2))
        Else
            PictureBox1.Location = New System.Drawing.Point(0, 0)
        End If
    End Sub
    Private Sub None()
        ' One pixel per cell, placed at the top-left corner.
        PictureBox1.Size = New System.Drawing.Point(UBound(mDataArray, 1) + 1, UBound(mDataArray, 2) + 1)
        PictureBox1.Location = New System.Drawing.Point(0, 0)
    End Sub
    Private Function CalculateAvailableFormSize() As System.Drawing.Point '为填满控件，计算可用空间
        Dim MaxXLabelLength As Integer = 0, YLabelOneLineHeight As Integer = 0
        Dim MarkLabelOneLineHeight As Integer = 0
        Dim g As System.Drawing.Graphics
        ' Room is kept to the right for Y labels (1.5 times the widest, plus 2 pixels) and below
        ' for X labels (1.5 label heights, plus 4); the caption height comes off both. Example:
        ' control 600 by 400, widest label 40, height 16, no captions gives 538 by 372.
        If mShowScaleLabelOrNot = True Then
            MaxXLabelLength = Me.MaxScaleLabelLength()
            YLabelOneLineHeight = Me.StringSize(mScaleStartY).Y
        End If
        If mShowLabelMarkOrNot = True Then
            ' Measures with a Graphics made from mBitMap, so a bitmap must already exist when
            ' captions are on.
            g = System.Drawing.Graphics.FromImage(mBitMap)
            MarkLabelOneLineHeight = CInt(g.MeasureString(mXLabelText, mLabelFont).Height)
        End If
        Return New System.Drawing.Point(Me.Width - Fix(MaxXLabelLength * 1.5) - 2 - MarkLabelOneLineHeight, Me.Height - Fix(YLabelOneLineHeight * 1.5) - 4 - MarkLabelOneLineHeight)
    End Function
    Private Sub PasteTempBitMapToPicturebox(ByRef e As System.Windows.Forms.PaintEventArgs)
        ' Drawing at mBitMapLocation means a negative location crops the left and top of a zoomed
        ' bitmap.
        e.Graphics.DrawImage(mBitMap, mBitMapLocation)
    End Sub
    Private Sub DrawTempBitMap()
        ' Size is the box times mZoomRatio, truncated: 400 times 1.5 gives 600.
        mBitMap = New Bitmap(CInt(Fix(PictureBox1.Size.Width * mZoomRatio)), CInt(Fix(PictureBox1.Size.Height * mZoomRatio)))
        Me.ColorArrarToBitmap(Me.GenerateColorArray, mBitMap)
    End Sub
    Private Shared Sub ColorArrarToBitmap(ByVal ColorArray(,) As System.Drawing.Color, ByRef OutPutBitMap As Bitmap)
        Dim LengthXPerPixel As Double, LengthYPerPixel As Double
        Dim TmpStartLocation As System.Drawing.Point = New System.Drawing.Point(0, 0)
        Dim TmpEndLocation As System.Drawing.Point = New System.Drawing.Point(0, 0)
        ' The bitmap passed in only supplies the size; one colour per output pixel is gathered
        ' here first.
        Dim TmpColorArray(OutPutBitMap.Width - 1, OutPutBitMap.Height - 1) As System.Drawing.Color

        ' Pixels per cell: for example, 10 pixels over 3 cells gives 3.33.
        LengthXPerPixel = OutPutBitMap.Width / (UBound(ColorArray, 1) + 1)
        LengthYPerPixel = OutPutBitMap.Height / (UBound(ColorArray, 2) + 1)
        For J = 0 To UBound(ColorArray, 2)
            For I = 0 To UBound(ColorArray, 1)
                TmpStartLocation = New System.Drawing.Point(Fix(I * LengthXPerPixel), Fix(J * LengthYPerPixel))
                TmpEndLocation = New System.Drawing.Point(Fix((I + 1) * LengthXPerPixel), Fix((J + 1) * LengthYPerPixel))
                FillArray(TmpColorArray, TmpStartLocation, TmpEndLocation, ColorArray(I, J))
            Next
        Next
        ' ByRef replaces the caller's bitmap with the filled one. Callers therefore read their own
        ' variable after this call rather than a reference taken before it.
        OutPutBitMap = DrawBitMap(TmpColorArray)
    End Sub
    Private Shared Function DrawBitMap(ByVal Color(,) As System.Drawing.Color) As System.Drawing.Bitmap
        Dim bmp As System.Drawing.Bitmap
        bmp = New System.Drawing.Bitmap(UBound(Color, 1) + 1, UBound(Color, 2) + 1, Imaging.PixelFormat.Format32bppArgb)
        Dim rect As New System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height)
        ' Locks the pixels for direct access. In 32bpp ARGB each pixel is four bytes, stored as
        ' blue, green, red, alpha.
        Dim bmpData As System.Drawing.Imaging.BitmapData = bmp.LockBits(rect, Imaging.ImageLockMode.ReadWrite, bmp.PixelFormat)
        Dim ptr As IntPtr = bmpData.Scan0
        ' Stride is the byte length of one row, which can be more than width times 4.
        Dim bytes As Integer = bmpData.Height * bmpData.Stride
        Dim rgbValues(bytes - 1) As Byte
        System.Runtime.InteropServices.Marshal.Copy(ptr, rgbValues, 0, bytes)
        Dim I, J, th As Integer
        For J = 0 To UBound(Color, 2)
            For I = 0 To UBound(Color, 1)
                ' Example: pixel (2, 1) with a stride of 1600 starts at byte 8 + 1600 = 1608.
                th = I * 4 + J * (bmpData.Stride)
                rgbValues(th) = Color(I, J).B
                rgbValues(th + 1) = Color(I, J).G
                rgbValues(th + 2) = Color(I, J).R
                ' Full alpha, so every pixel is opaque, including cells left at the default Color.
                rgbValues(th + 3) = &HFF
            Next
        Next
        ' The edited bytes are copied back while the bits are still locked, then UnlockBits
        ' commits them.
        System.Runtime.InteropServices.Marshal.Copy(rgbValues, 0, ptr, bytes)
        bmp.UnlockBits(bmpData)
        Return bmp
    End Function
    Private Sub DrawReflerenceLineX()
        ' With no lines requested nothing is drawn. Otherwise the dashes go straight onto mBitMap,
        ' so it must be the current bitmap.
        If mReferenceLineNumX = 0 Then Exit Sub
        Dim g As System.Drawing.Graphics = Graphics.FromImage(mBitMap)
        Dim Pen As Pen
        Dim I As Integer, Interval As Integer
        ' Example: width 600 with 4 lines gives 120, so lines fall at 120, 240, 360 and 480, with
        ' none at either edge.
        Interval = Fix(mBitMap.Width / (mReferenceLineNumX + 1))
        Pen = New Pen(System.Drawing.Color.Gray)
        Pen.DashStyle = Drawing2D.DashStyle.Dash
        For I = 1 To mReferenceLineNumX
            g.DrawLine(Pen, I * Interval, 0, I * Interval, mBitMap.Height)
        Next
        g.Dispose()
    End Sub
    Private Sub DrawReflerenceLineY()
        If mReferenceLineNumY = 0 Then Exit Sub
        Dim g As System.Drawing.Graphics = Graphics.FromImage(mBitMap)
        Dim Pen As Pen
        Dim I As Integer, Interval As Integer
        ' Same spacing rule, applied down the height.
        Interval = Fix(mBitMap.Height / (mReferenceLineNumY + 1))
        Pen = New Pen(System.Drawing.Color.Gray)
        Pen.DashStyle = Drawing2D.DashStyle.Dash
        For I = 1 To mReferenceLineNumY
            g.DrawLine(Pen, 0, I * Interval, mBitMap.Width, I * Interval)
        Next
    End Sub
    Private Shared Sub FillArray(ByRef Array(,) As System.Drawing.Color, ByVal StartPnt As System.Drawing.Point, ByVal EndPnt As System.Drawing.Point, ByVal Content As System.Drawing.Color)
        ' End points are inclusive and cut to the array's bounds; start points are taken as they
        ' come.
        If EndPnt.X > UBound(Array, 1) Then EndPnt.X = UBound(Array, 1)
        If EndPnt.Y > UBound(Array, 2) Then EndPnt.Y = UBound(Array, 2)
        Dim I, J As Integer
        For J = StartPnt.Y To EndPnt.Y
            For I = StartPnt.X To EndPnt.X
                Array(I, J) = Content
            Next
        Next
    End Sub
    Private Function GenerateColorArray() As System.Drawing.Color(,)
        Dim ColorArray(UBound(mDataArray, 1), UBound(mDataArray, 2)) As System.Drawing.Color
        ' Any mode other than the three listed leaves the default Color in each cell, which
        ' DrawBitMap writes as opaque black.
        Select Case mMapColorMode
            Case MapColorType.GrayScale_Black
                ColorArray = Me.GenerateGrayColorArray()
            Case MapColorType.Color_Black
                ColorArray = Me._GenerateWarmColorArray()
            Case MapColorType.Rainbow_Black
                ColorArray = Me._GenerateRainbowColorArray()
        End Select
        Return ColorArray
    End Function
    Private Shared Function GenerateColorArray(ByVal DataArray(,) As Double, ByVal MapColorMode As MapColorType) As System.Drawing.Color(,)
        Dim ColorArray(UBound(DataArray, 1), UBound(DataArray, 2)) As System.Drawing.Color
        ' Shared counterpart of the dispatch, used by the shared _SaveBitmap.
        Select Case MapColorMode
            Case MapColorType.GrayScale_Black
                ColorArray = GenerateGrayColorArray(DataArray)
            Case MapColorType.Color_Black
                ColorArray = _GenerateWarmColorArray(DataArray)
            Case MapColorType.Rainbow_Black
                ColorArray = _GenerateRainbowColorArray(DataArray)
        End Select
        Return ColorArray
    End Function
    Private Function GenerateGrayColorArray() As System.Drawing.Color(,)
        Dim ColorArray(UBound(mDataArray, 1), UBound(mDataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = Me._GetMaxValue()
        ' Values are scaled to the maximum: with a maximum of 8, a cell of 4 gives grey 127. A
        ' maximum of zero or below paints every cell black, so no division by it happens.
        If MaxValue > 0 Then
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    NoramlizedValue = mDataArray(I, J) / MaxValue
                    ' A negative cell is black.
                    If NoramlizedValue < 0 Then NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        Else
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Shared Function GenerateGrayColorArray(ByVal DataArray(,) As Double) As System.Drawing.Color(,)
        Dim ColorArray(UBound(DataArray, 1), UBound(DataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = _GetMaxValue(DataArray)
        ' Same scaling rule as the instance version, over the passed array.
        If MaxValue > 0 Then
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    NoramlizedValue = DataArray(I, J) / MaxValue
                    ' A negative cell is black.
                    If NoramlizedValue < 0 Then NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        Else
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Function _GenerateWarmColorArray() As System.Drawing.Color(,)
        Dim ColorArray(UBound(mDataArray, 1), UBound(mDataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = Me._GetMaxValue()
        If MaxValue > 0 Then
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    ' Exact zeros are black before any scaling. Other cells go to _CalculateColor
                    ' on a 510-level range, so the maximum cell gives 510.
                    If mDataArray(I, J) = 0 Then
                        NoramlizedValue = 0
                        TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    Else
                        NoramlizedValue = mDataArray(I, J) / MaxValue
                        TmpColor = _CalculateColor(Fix(510 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    End If
                Next
            Next
        Else
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Function _GenerateRainbowColorArray() As System.Drawing.Color(,)
        Dim ColorArray(UBound(mDataArray, 1), UBound(mDataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = Me._GetMaxValue()
        If MaxValue > 0 Then
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    ' Exact zeros are black. Other cells use five bands of 255 levels, so the
                    ' maximum cell gives 1275.
                    If mDataArray(I, J) = 0 Then
                        NoramlizedValue = 0
                        TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    Else
                        NoramlizedValue = mDataArray(I, J) / MaxValue
                        TmpColor = _CalculateColorRainbow(Fix(255 * 5 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    End If
                Next
            Next
        Else
            For I = 0 To UBound(mDataArray, 1)
                For J = 0 To UBound(mDataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Shared Function _GenerateWarmColorArray(ByVal DataArray(,) As Double) As System.Drawing.Color(,)
        Dim ColorArray(UBound(DataArray, 1), UBound(DataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = _GetMaxValue(DataArray)
        ' Same rules as the instance warm version, over the passed array.
        If MaxValue > 0 Then
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    If DataArray(I, J) = 0 Then
                        NoramlizedValue = 0
                        TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    Else
                        NoramlizedValue = DataArray(I, J) / MaxValue
                        TmpColor = _CalculateColor(Fix(510 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    End If
                Next
            Next
        Else
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Shared Function _GenerateRainbowColorArray(ByVal DataArray(,) As Double) As System.Drawing.Color(,)
        Dim ColorArray(UBound(DataArray, 1), UBound(DataArray, 2)) As System.Drawing.Color
        Dim MaxValue, NoramlizedValue As Double
        Dim TmpColor As System.Drawing.Color
        Dim I, J As Integer
        MaxValue = _GetMaxValue(DataArray)
        ' Same rules as the instance rainbow version, over the passed array.
        If MaxValue > 0 Then
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    If DataArray(I, J) = 0 Then
                        NoramlizedValue = 0
                        TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    Else
                        NoramlizedValue = DataArray(I, J) / MaxValue
                        TmpColor = _CalculateColorRainbow(Fix(255 * 5 * NoramlizedValue))
                        ColorArray(I, J) = TmpColor
                    End If
                Next
            Next
        Else
            For I = 0 To UBound(DataArray, 1)
                For J = 0 To UBound(DataArray, 2)
                    NoramlizedValue = 0
                    TmpColor = System.Drawing.Color.FromArgb(Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue), Fix(255 * NoramlizedValue))
                    ColorArray(I, J) = TmpColor
                Next
            Next
        End If
        Return ColorArray
    End Function
    Private Shared Function _CalculateColor(ByVal Level As Integer) As System.Drawing.Color
        ' Below 1, as for negative cells, is black. Levels 1 to 254 run from blue to green as (0,
        ' Level, 255 - Level), and 255 to 510 run from green to red. For example, 255 gives (0,
        ' 255, 0) and 510 gives (255, 0, 0).
        If Level < 1 Then
            Return System.Drawing.Color.FromArgb(0, 0, 0)
        ElseIf Level >= 255 Then
            Return System.Drawing.Color.FromArgb(Level - 255, 510 - Level, 0)
        Else
            Return System.Drawing.Color.FromArgb(Fix(0), Fix(Level), Fix(255 - Level))
        End If
    End Function
    ''' <summary>
    ''' Five bands of 255 levels over 0 to 1275: black through a red tint to blue, blue to cyan,
    ''' cyan to green, green to yellow, and yellow to red. Example: 637 gives (0, 255, 128), and
    ''' 1275 gives red. Below 1, as for a negative cell, is black.
    ''' </summary>
    Private Shared Function _CalculateColorRainbow(ByVal Level As Integer) As System.Drawing.Color
        If Level < 1 Then
            Return System.Drawing.Color.FromArgb(0, 0, 0)
        ElseIf Level <= 255 Then
            ' The first band mixes a red weight that rises then falls with rising blue: level 128
            ' gives (64, 0, 128) once the Double red value is rounded to an Integer.
            Return System.Drawing.Color.FromArgb(Fix(255 - Level) * (Level / 255), 0, Fix(255 * (Level / 255)))
        ElseIf Level >= 256 And Level <= 510 Then
            Return System.Drawing.Color.FromArgb(0, Level - 256, 255)
        ElseIf Level >= 511 And Level <= 765 Then
            Return System.Drawing.Color.FromArgb(0, 255, 765 - Level)
        ElseIf Level >= 766 And Level <= 1020 Then
            Return System.Drawing.Color.FromArgb(Level - 766, 255, 0)
        ElseIf Level >= 1021 And Level <= 1275 Then
            Return System.Drawing.Color.FromArgb(255, 1275 - Level, 0)
        End If
    End Function
    Public Function _GetMaxValue() As Double
        ' Scans every cell starting from (0, 0), so a one-cell array returns that cell. Data must
        ' already be loaded.
        Dim MaxValue As Double = mDataArray(0, 0)
        Dim I, J As Integer
        For I = 0 To UBound(mDataArray, 1)
            For J = 0 To UBound(mDataArray, 2)
                If MaxValue < mDataArray(I, J) Then MaxValue = mDataArray(I, J)
            Next
        Next
        Return MaxValue
    End Function
    Private Shared Function _GetMaxValue(ByVal DataArray(,) As Double) As Double
        Dim MaxValue As Double = DataArray(0, 0)
        Dim I, J As Integer
        For I = 0 To UBound(DataArray, 1)
            For J = 0 To UBound(DataArray, 2)
                If MaxValue < DataArray(I, J) Then MaxValue = DataArray(I, J)
            Next
        Next
        Return MaxValue
    End Function
    Public Function _GetMinValue() As Double
        ' Same scan as _GetMaxValue, keeping the smallest cell.
        Dim MinValue As Double = mDataArray(0, 0)
        Dim I, J As Integer
        For I = 0 To UBound(mDataArray, 1)
            For J = 0 To UBound(mDataArray, 2)
                If MinValue > mDataArray(I, J) Then MinValue = mDataArray(I, J)
            Next
        Next
        Return MinValue
    End Function
#End Region
#Region "PictureBox上的鼠标事件"
    Private Sub PictureBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDoubleClick
        Select Case e.Button
            Case MouseButtons.Left '更改锁定功能，输出参数
                ' A left double-click toggles the lock. Locking records the point and unlocking
                ' leaves it as it was. While locked, MouseMove stops moving the crosshair.
                If mLockProfileLine = False Then
                    mDoubleClickMousePnt = e.Location
                    mLockProfileLine = True
                Else
                    mLockProfileLine = False
                End If
        End Select
        ' Raised for every button, after the lock state has changed.
        RaiseEvent MouseDoubleClickOnPicturebox(sender, e)
    End Sub
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        Select Case e.Button             '开始选取首点
            Case MouseButtons.Left
                Select Case mMouseAction
                    Case MouseActionType.SelectArea
                        mSelectingOrNot = True
                        ' Start of a selection; MouseUp supplies the end corner.
                        mSelectionStart = e.Location
                    Case MouseActionType.DragPicture
                        PictureBox1.Cursor = Cursors.Hand
                        mDraggingOrNot = True
                        mDragPicStartPnt = e.Location
                        ' The bitmap location is saved so DragPicture can work from the drag's
                        ' start.
                        mDragStartPictureLocation = mBitMapLocation
                End Select
            Case MouseButtons.Right
                ' The menu shows if either option is on, though its items were fixed when the
                ' control loaded.
                If mRightClickSaveFile = True Or mRightClickOpenFile = True Then mPopupMenu.Show(PictureBox1, e.Location)
        End Select
        RaiseEvent MouseDownOnPicturebox(sender, e)
    End Sub
    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Select Case mMouseAction
            Case MouseActionType.None
            Case MouseActionType.CatchProfile
                If mLockProfileLine = False Then '没锁定时更新坐标，重画十字交叉线
                    mCurrentMousePnt = e.Location
                    ' MoveProfile draws the crosshair only while _ShowProfileLine is on.
                    mCurrentPaint = PaintType.MoveProfile
                    PictureBox1.Refresh()
                End If
            Case MouseActionType.SelectArea
                If mSelectingOrNot = True Then '正在选取，显示选取范围
                    mCurrentMousePnt = e.Location
                    ' The live rectangle runs from the press point to the current pointer.
                    mCurrentPaint = PaintType.SelectingProfile
                    PictureBox1.Refresh()
                End If
            Case MouseActionType.DragPicture
                If mDraggingOrNot = True Then
                    mCurrentMousePnt = e.Location
                    Me.DragPicture(e.Location)
                    mCurrentPaint = PaintType.Zoom
                    ' Me.Refresh repaints the whole control, so the captions drawn by Drawer_Paint
                    ' follow as well.
                    Me.Refresh()
                End If
        End Select
        Dim CurrentValue As Double
        ' The value is read only while the pointer is inside the box; otherwise CurrentValue keeps
        ' its default of 0. Both the value and the position come from mCurrentMousePnt as set by
        ' the branch above.
        If e.X < PictureBox1.Size.Width And e.X >= 0 And e.Y >= 0 And e.Y < PictureBox1.Size.Height Then CurrentValue = _GetValueOfCurrentPnt()
        RaiseEvent MouseMoveOnPicturebox(sender, e, _GetPosOfCurrentPnt.X, _GetPosOfCurrentPnt.Y, CurrentValue)
    End Sub '在PictureBox上移动，画出十字交叉线
    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Select Case e.Button             '开始选取Drawer
            Case MouseButtons.Left
                Select Case mMouseAction
                    Case MouseActionType.SelectArea
                        ' Ends the selection. SelectedProfile keeps its rectangle on screen until
                        ' another paint state replaces it.
                        mSelectingOrNot = False
                        mSelectionEnd = e.Location
                        mCurrentPaint = PaintType.SelectedProfile
                        PictureBox1.Refresh()
                    Case MouseActionType.DragPicture
                        PictureBox1.Cursor = Cursors.Default
                        mDraggingOrNot = False
                End Select
        End Select
        RaiseEvent MouseUpOnPicturebox(sender, e)
    End Sub
    Private Sub Drawer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs once, so the right-click options must be set before the control loads for their
        ' items to exist.
        Me.CreatePopupMenu()
    End Sub
    Private Sub Drawer_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' Each wheel event zooms by one step, whatever the size of the delta.
        If e.Delta > 0 Then
            Me.ZoomIn()
        Else
            Me.ZoomOut()
        End If
    End Sub
    Public Function _GetSelectionPntStart() As System.Drawing.Point
        Return mSelectionStart
    End Function
    Public Function _GetSelectionPntEnd() As System.Drawing.Point
        Return mSelectionEnd
    End Function
    Public Function _GetDoubleClickPnt() As System.Drawing.Point
        Return mDoubleClickMousePnt
    End Function
    Public Function _GetCurrentMousePnt() As System.Drawing.Point
        Return mCurrentMousePnt
    End Function
#End Region
#Region "显示坐标方法"
    Private Function StringSize(ByVal number As Double) As System.Drawing.Point
        ' Measures a value as it would look in a scale label: a temporary auto-sized label on this
        ' control uses the same formatting, and it is disposed after reading its size.
        Dim SizeOfLabel As New System.Drawing.Point(0, 0)
        Dim TmpLabel As New Label
        TmpLabel.AutoSize = True
        TmpLabel.Parent = Me
        Dim ZeroSimpleFormat
        If Math.Abs(number) < 10 Then
            ZeroSimpleFormat = CStr(mScaleFormat.Split("E")(0)) & "00"
            TmpLabel.Text = Format(number, ZeroSimpleFormat)
        Else
            TmpLabel.Text = Format(number, mScaleFormat)
        End If
        SizeOfLabel.X = TmpLabel.Width
        SizeOfLabel.Y = TmpLabel.Height
        TmpLabel.Dispose()
        Return SizeOfLabel
    End Function
    Private Function MaxStringLength(ByVal NumberArray() As Double) As Integer
        ' Widest of the measured widths, 0 for an empty input.
        Dim MaxXLabelLength As Integer = 0
        Dim i As Integer
        For i = 0 To NumberArray.Length - 1
            If MaxXLabelLength < StringSize(NumberArray(i)).X Then
                MaxXLabelLength = StringSize(NumberArray(i)).X
            End If
        Next
        Return MaxXLabelLength
    End Function
    Private Function MaxScaleLabelLength() As Integer
        ' Widest of the Y labels, from StartY downward in ReferenceLineNumY + 2 values; this is
        ' the room kept to the right of the box.
        Dim YNumber(mReferenceLineNumY + 1) As Double
        Dim YInterval
        Dim i As Integer
        YInterval = mScaleLengthY / (mReferenceLineNumY + 1)
        For i = 0 To YNumber.Length - 1
            YNumber(i) = mScaleStartY - (YInterval * i)
        Next
        Return MaxStringLength(YNumber)
    End Function
    Private Sub ShowScaleLabelX()
        Dim XOnPictureBoxInterval As Double
        Dim XOnPictureInterval As Double
        ' Example: a box 500 wide with 4 lines puts labels every 100 pixels, and label 2 is
        ' centred on box X + 200, below the box.
        XOnPictureBoxInterval = PictureBox1.Width / (mReferenceLineNumX + 1)
        XOnPictureInterval = mScaleLengthX / (mReferenceLineNumX + 1)
        Dim RealPosX As Double
        Dim i As Integer
        For i = 0 To mXLabelList.Length - 1
            RealPosX = mScaleStartX + (i * XOnPictureInterval)
            ' SetLabel later takes half the label height off Y, so the top of each X label sits
            ' just below the box.
            SetLabel(mXLabelList(i), RealPosX, New System.Drawing.Point(PictureBox1.Location.X + Fix(XOnPictureBoxInterval * i) - Fix(Me.StringSize(RealPosX).X / 2), PictureBox1.Location.Y + PictureBox1.Height + Fix(Me.StringSize(RealPosX).Y / 2) + 1))
        Next
    End Sub
    Private Sub ShowScaleLabelY()
        Dim YOnPictureBoxInterval As Double
        Dim YOnPictureInterval As Double
        YOnPictureBoxInterval = PictureBox1.Height / (mReferenceLineNumY + 1)
        YOnPictureInterval = mScaleLengthY / (mReferenceLineNumY + 1)
        Dim RealPosY As Double
        Dim j As Integer
        For j = 0 To mYLabelList.Length - 1
            RealPosY = mScaleStartY - (j * YOnPictureInterval)
            ' Y labels sit one pixel right of the box, and SetLabel centres each one on its
            ' division.
            SetLabel(mYLabelList(j), RealPosY, New System.Drawing.Point(PictureBox1.Location.X + PictureBox1.Width + 1, PictureBox1.Location.Y + Fix(YOnPictureBoxInterval * j)))
        Next
    End Sub
    Private Sub HideAllLabel()
        Dim I, J As Integer
        ' Slots that were never filled are skipped.
        For I = 0 To mXLabelList.Length - 1
            If Not mXLabelList(I) Is Nothing Then
                mXLabelList(I).Hide()
            End If
        Next
        For J = 0 To mYLabelList.Length - 1
            If Not mYLabelList(J) Is Nothing Then
                mYLabelList(J).Hide()
            End If
        Next
    End Sub
    Private Sub SetLabel(ByRef ALabel As Label, ByVal number As Double, ByVal FrontCentralPosition As System.Drawing.Point)
        ' ByRef lets the new Label replace the one in the caller's array slot. A new Label is made
        ' on every call.
        ALabel = New Label
        ALabel.Visible = True
        ALabel.Parent = Me
        ALabel.AutoSize = True
        Dim ZeroSimpleFormat
        If Math.Abs(number) < 10 Then
            ZeroSimpleFormat = CStr(mScaleFormat.Split("E")(0)) & "00"
            ALabel.Text = Format(number, ZeroSimpleFormat)
        Else
            ALabel.Text = Format(number, mScaleFormat)
        End If
        ALabel.Location = New System.Drawing.Point(FrontCentralPosition.X, FrontCentralPosition.Y - Fix(ALabel.Height / 2))
        '设置Label的方向始终为Label的真实中心按钮在原中心
    End Sub
#End Region
#Region "显示标签方法"
    Private Sub WriteLabelMark(ByRef e As System.Windows.Forms.PaintEventArgs)
        Dim SizeLabelMark As System.Drawing.Point
        SizeLabelMark = e.Graphics.MeasureString(mXLabelText, mLabelFont).ToSize
        ' The X caption is drawn on the control below the box and its X labels.
        e.Graphics.DrawString(mXLabelText, mLabelFont, Brushes.Black, Fix((PictureBox1.Size.Width + MaxScaleLabelLength()) / 2), PictureBox1.Location.Y + PictureBox1.Size.Height + StringSize(mScaleStartY).Y + 1)
        Dim LocationOfXLabel, LocationOfYLabel As Integer
        LocationOfXLabel = PictureBox1.Location.X + PictureBox1.Width + MaxScaleLabelLength() + SizeLabelMark.Y
        LocationOfYLabel = Fix(PictureBox1.Location.Y + PictureBox1.Height / 2 - SizeLabelMark.X) '留出间距
        ' The Y caption is rotated 90 degrees and translated beside the Y labels. ResetTransform
        ' then clears the rotation so later drawing on this Graphics is upright.
        e.Graphics.RotateTransform(90)
        e.Graphics.TranslateTransform(Fix(PictureBox1.Location.Y + (PictureBox1.Height + StringSize(mScaleStartY).Y) / 2 - SizeLabelMark.X), (PictureBox1.Location.X + PictureBox1.Width + MaxScaleLabelLength() + SizeLabelMark.Y + 2) * -1)
        e.Graphics.DrawString(mYLabelText, mLabelFont, Brushes.Black, 0, 0)
        e.Graphics.ResetTransform()
    End Sub
#End Region
#Region "PictureBox事件"
    Private Sub PictureBox1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseWheel
    End Sub
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        ' Each paint pastes the bitmap, then draws the overlay for mCurrentPaint. Overlay states
        ' stay set, so a repaint from elsewhere redraws the crosshair or rectangle. Load, Refresh
        ' and Zoom move on, so later repaints only paste.
        Select Case mCurrentPaint
            Case PaintType.UnLoad '黑色框
            Case PaintType.None
                Me.PasteTempBitMapToPicturebox(e)
                mCurrentPaint = PaintType.None
            Case PaintType.Refresh
                Me.PasteTempBitMapToPicturebox(e)
                mCurrentPaint = PaintType.None
            Case PaintType.Load
                Me.PasteTempBitMapToPicturebox(e)
                mCurrentPaint = PaintType.Refresh
            Case PaintType.MoveProfile
                Me.PasteTempBitMapToPicturebox(e)
                If mProfileLineEnabled = True Then Me._DrawCrossLine(mCurrentMousePnt, e)
            Case PaintType.LockProfile
                Me.PasteTempBitMapToPicturebox(e)
                Me._DrawCrossLine(mDoubleClickMousePnt, e)
            Case PaintType.SelectingProfile
                Me.PasteTempBitMapToPicturebox(e)
                ' Width and height run from the press point to the current pointer.
                Dim rect As System.Drawing.Rectangle = New System.Drawing.Rectangle(mSelectionStart.X, mSelectionStart.Y, mCurrentMousePnt.X - mSelectionStart.X, mCurrentMousePnt.Y - mSelectionStart.Y)
                e.Graphics.DrawRectangle(New Pen(mSelectionLineColor), rect)
            Case PaintType.SelectedProfile
                Me.PasteTempBitMapToPicturebox(e)
                Dim rect As System.Drawing.Rectangle = New System.Drawing.Rectangle(mSelectionStart.X, mSelectionStart.Y, mSelectionEnd.X - mSelectionStart.X, mSelectionEnd.Y - mSelectionStart.Y)
                e.Graphics.DrawRectangle(New Pen(mSelectionLineColor), rect)
            Case PaintType.Zoom
                Me.PasteTempBitMapToPicturebox(e)
                mCurrentPaint = PaintType.None
            Case PaintType.DrawRect
                Me.PasteTempBitMapToPicturebox(e)
                Dim rect As System.Drawing.Rectangle = New System.Drawing.Rectangle(mRectangularStartPnt.X, mRectangularStartPnt.Y, mRectangularEndPnt.X - mRectangularStartPnt.X, mRectangularEndPnt.Y - mRectangularStartPnt.Y)
                e.Graphics.DrawRectangle(New Pen(mSelectionLineColor), rect)
        End Select
    End Sub

#End Region
#Region "右键菜单"
    Private Sub CreatePopupMenu()
        ' Adds a Save item, an Open item, both or neither, wired to SaveClick and OpenClick.
        If mRightClickSaveFile = True Then
            Dim MenuItemSaveFile As System.Windows.Forms.ToolStripMenuItem
            MenuItemSaveFile = New System.Windows.Forms.ToolStripMenuItem
            MenuItemSaveFile.Name = "Save"
            MenuItemSaveFile.Text = "Save As..."
            MenuItemSaveFile.Checked = False
            AddHandler MenuItemSaveFile.Click, AddressOf SaveClick
            mPopupMenu.Items.Add(MenuItemSaveFile)
        End If
        If mRightClickOpenFile = True Then
            Dim MenuItemOpenFile As System.Windows.Forms.ToolStripMenuItem
            MenuItemOpenFile = New System.Windows.Forms.ToolStripMenuItem
            MenuItemOpenFile.Name = "Open"
            MenuItemOpenFile.Text = "Open..."
            MenuItemOpenFile.Checked = False
            AddHandler MenuItemOpenFile.Click, AddressOf OpenClick
            mPopupMenu.Items.Add(MenuItemOpenFile)
        End If
    End Sub
#End Region
#Region "Form事件"
    Private Sub Drawer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Captions are drawn on the control's surface outside the picture box, on each control
        ' paint.
        If mShowLabelMarkOrNot Then Me.WriteLabelMark(e)
    End Sub
    Private Sub Drawer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Before any data is loaded, the box fills the control. Afterwards the map is rebuilt for
        ' the new size, which also resets zoom and pan.
        If Not mLoadOrNot Then
            PictureBox1.Location = New System.Drawing.Point(0, 0)
            PictureBox1.Size = Me.Size
        Else
            _ShowMap(mDataArray)
        End If
    End Sub
#End Region
#Region "菜单项方法"
    Private Sub SaveClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Return
        ' The text after the last dot picks the format: "csv" writes the text layout and "bmp"
        ' writes a one-pixel-per-cell bitmap. Other extensions write nothing.
        Select Case SaveFileDialog1.FileName.Split(".")(SaveFileDialog1.FileName.Split(".").Length - 1)
            Case "csv"
                _SaveTxtFile(SaveFileDialog1.FileName)
            Case "bmp"
                _SaveBitmap(SaveFileDialog1.FileName)
        End Select
    End Sub
    Private Sub OpenClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Return
        ' _OpenTextFile replaces the data and the scale and then shows the new map.
        Me._OpenTextFile(OpenFileDialog1.FileName)
    End Sub
#End Region
End Class
