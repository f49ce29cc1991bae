' A Windows Forms user control that draws and edits closed outlines made of segment points and
' connecting lines, with rays and a bitmap layer drawn on a picCanvas surface. Segment points,
' lines, rays and object records are kept in VB Collections that the public properties hand out
' directly. Two counters give new points and lines distinct IDs. The view is described by a
' location, a center and a scaling factor. Shift and Ctrl keys switch ray-array and ray-fan
' generation on and off. Load must run first: it creates the point, line and variable collections,
' builds a default four-point outline with refractive index 1.5, raises ObjectAdded and then
' builds the popup menus.
Imports MathTool

Partial Public Class ctrlDrawer
#Region "Declare Events of User Interface"
    ''' <summary>
    ''' Shadows hides the inherited Control.MouseMove, so handlers attached through this control get
    ''' the custom MouseMoveEventHandler signature and not the base MouseEventArgs event.
    ''' </summary>
    Public Shadows Event MouseMove As MouseMoveEventHandler

    Public Event SegmentSelected As SegmentSelectedEventHandler
    Public Event ValueChanged As ValueChangedEventHandler
    Public Event RayAdded As RayAddedEventHandler
    Public Event RayDeleted As RayDeletedEventHandler
    Public Event ObjectAdded As ObjectAddedEventHandler
    Public Event ObjectDeleted As ObjectDeletedEventHandler
    Public Event ObjectSelected As ObjectSelectedEventHandler
    Public Event RaySelected As RaySelectedEventHandler
    Public Event BMLayerCtrlPointSelected As BMLayerCtrlPointSelectedEventHandler
    Public Event BMLayerValueChanged As BMLayerValueChangedEventHandler

    Public Event BMLayerAdded As BMLayerAddedEventHandler
    Public Event VariableAdded As VariableAddedEventHandler
    Public Event VariableDeleted As VariableDeletedEventHandler
    Public Event SegmentPointAdded As SegmentPointAddedEventHandler
    Public Event SegmentPointDeleted As SegmentPointDeletedEventHandler
    Public Event ControlPointAdded As ControlPointAddedEventHandler
    Public Event ControlPointDeleted As ControlPointDeletedEventHandler
    Public Event MouseDblClickOnObject As MouseDblClickOnObjectEventHandler
#End Region

#Region "Declare Structure"
    Dim mSegPnt As Collection '儲存所有線段端點資訊
    Dim mSegPntCnt As Integer '線段端點計數器(確保不會產生出兩個ID號一樣的Point索引值)
    Dim mSeg As Collection '儲存所有線段資訊
    Dim mSegCnt As Integer '線段計數器(確保不會產生出兩個ID號一樣的Curve索引值)
    ''' <summary>
    ''' Written by the LeftTopCorner setter and by CenterAt; the LeftTopCorner getter does not read
    ''' it but converts client pixel (0,0) on each call.
    ''' </summary>
    Private mLocation As PointF '畫面的位置
    Private mSize As SizeF '畫面的大小
    ''' <summary>
    ''' Overwritten on every CenterPos call with the current canvas center and assigned directly by
    ''' CenterAt.
    ''' </summary>
    Private mCenterPos As PointF '畫面的中心位置
    Private mScalingFactor As Single '畫面的restore size
    Private mBG As Bitmap '背景圖片
    Private mCanvas As Bitmap '畫布
    '註:因為背景圖片要處理放大縮小的問題，所以再多宣告另一個變數mBG記錄背景圖片，避免放大縮小時的影響
    Private mMouseonItem As Object
    Private mMoving As Boolean
    Private mLastPos As Point
    Private mEditingItem As Object
    Private mMovingItem As Object
    Private mPanning As Boolean
    Private mZooming As Boolean
    Private mZoomingStartPos As Point
    Private mVariablePool As Collection '放參數的地方

    Private mPopupMenu As ContextMenuStrip '建立一個popup menu顯示工具列
    Private mEditSegPopupMenu As ContextMenuStrip
    Private mEditObjPopupMenu As ContextMenuStrip
    Private mRayPopupMenu As ContextMenuStrip
    Private mBitmapPopupMenu As ContextMenuStrip

    Private mAlwaysShowCtrlPnt As Boolean
    Private mPickupPool As Collection '放畫point時會碰到的線段

    'Bounding box相關
    Private mOBB As cOBB

    '選到的Object量物相關資料
    '將在繪圖區設計選到的片體等立體物件
    Private mRayPool As Collection
    Private mRayCnt As Integer
    Private mShowRays As Boolean

    Private mInterfaceMode As InterfaceModes '繪圖區的工具選項
    Private mRayStartPos As Point
    Private mRayGenerating As Boolean
    Private mNeedraytrace As Boolean
    Private mEnvRI As Single '液態介質的折射率
    Private mArrow As Point() '畫Ray image角的小箭頭

    '繪圖尺規單位
    Private mUnit As Integer

    '目前編號所到第幾序位
    Private mObjCnt As Integer
    '物體資訊
    Private mObjData As Collection

    '放各物件的點與線的ID值
    Private mBMLayer As cBitmapLayer
    Private mShowBitmap As Boolean
    Private mNeedRefreshBitmap As Boolean
    Private mBitmaplayerchanged As Boolean

    '決定顏色
    Dim mCurveColor As Color '曲線顏色
    Dim mSelectedCurveColor As Color
    Dim mMouseOnCurveColor As Color
    Dim mSegPntColor As Color  '線段端點
    Dim mSelectedSegPntColor As Color
    Dim mMouseOnSegPntColor As Color
    Dim mCtrlPntColor As Color  '控制點
    Dim mSelectedCtrlPntColor As Color
    Dim mMouseOnCtrlPntColor As Color
    Dim mMouseOnObjectColor As Color  '全部都讓他是random color(起始色)
    Dim mSelectedObjectColor As Color  '顏色增減的漸層程度也是random(dcolor num)
    Dim mUnSelectedObjectColor As Color
    Dim mRayColor As Color
    Dim mSelectedRayColor As Color
    Dim mMouseOnRayColor As Color
    Dim mPickupColor As Color  'PickupLine

    '決定線寬
    Dim mCurveWidth As Integer
    Dim mHighLightCurveWidth As Integer
    Dim mSelectedCurveWidth As Integer
    Dim mRayWidth As Integer
    Dim mHighLightRayWidth As Integer
    Dim mSelectedRayWidth As Integer

    '鏡像旋轉的軸向
    Private mRotationAxis As struVector
    Private mRotationAxisDir As ScreenDirs
    Private mDrawTransformMatrix As Drawing2D.Matrix

    '視角所基於的座標軸
    Private mNorm As struVector, mUp As struVector

    '顯示座標
    Private mShowCoordinate As Boolean

    '指定輔助線的參考點並決定他的相對位置
    Private mRefRayGenerated As Boolean  '決定參考線是否已經先產生出來了
    Private mTransVec As Point  '決定參考線與所要產生出來的角度或是陣列發散線以一開始的參考點為幾點來推算
    Private mRayFanArrayRefPos As Point  '線的終點為參考點，作為計算角度或是線數等用途

    '產生輔助線以得知其折射或是反射線的角度
    Private mRayFanColor As Color
    Private mRayFanIntervalDeg As Integer
    Private mRayFanEndPoint() As Point '決定的是包括參考點的線所決定的扇面的長度
    ''' <summary>
    ''' Set in KeyDown only while a ray is being generated and a reference ray exists; KeyUp clears
    ''' it together with mGeneratingRayArray.
    ''' </summary>
    Private mGeneratingRayFan As Boolean  ' 產生輔助線

    '在xy平面上製造出來的一串的參考線
    '將現在透鏡整個變成一塊片體讓它可以刪除
    Private mRayArrayColor As Color
    Private mRayArrayIntervalLength As Integer
    Private mRayArrayStartPoint() As Point '決定的是包括參考點的所平行的一束光的長度
    Private mRayArrayEndPoint() As Point
    Private mGeneratingRayArray As Boolean ' 產生輔助線
#End Region

#Region "Properties"
    ''' <summary>
    ''' Unlike ShowBitmapLayer, which invalidates only picCanvas, this setter invalidates the whole
    ''' control so the change shows on the next paint.
    ''' </summary>
    Public Property ShowCoordinate() As Boolean
        Get
            Return mShowCoordinate
        End Get
        Set(ByVal value As Boolean)
            mShowCoordinate = value
            Me.Invalidate()
        End Set
    End Property

    Public ReadOnly Property MouseOnObject() As Object
        Get
            Return mMouseonItem
        End Get
    End Property

    ''' <summary>
    ''' Compares against the unit X and Y vectors with struVector's equality; any other value, not
    ''' only the unit Z vector, is reported as ZAxis.
    ''' </summary>
    Public ReadOnly Property SymmetricAxis() As RotationAxis
        Get
            If mRotationAxis = New struVector(1, 0, 0) Then
                Return RotationAxis.XAxis
            ElseIf mRotationAxis = New struVector(0, 1, 0) Then
                Return RotationAxis.YAxis
            Else
                Return RotationAxis.ZAxis
            End If
        End Get
    End Property
    Public ReadOnly Property UpAxis() As struVector
        Get
            Return mUp
        End Get
    End Property

    Public ReadOnly Property NormAxis() As struVector
        Get
            Return mNorm
        End Get
    End Property

    ''' <summary>
    ''' The width and color setters below only store the value and trigger no repaint, so a change
    ''' shows up the next time the canvas is drawn.
    ''' </summary>
    Public Property RayWidth() As Integer
        Get
            Return mRayWidth
        End Get
        Set(ByVal value As Integer)
            mRayWidth = value
        End Set
    End Property
    Public Property HighlightRayWidth() As Integer
        Get
            Return mHighLightRayWidth
        End Get
        Set(ByVal value As Integer)
            mHighLightRayWidth = value
        End Set
    End Property
    Public Property SelectedRayWidth() As Integer
        Get
            Return mSelectedRayWidth
        End Get
        Set(ByVal value As Integer)
            mSelectedRayWidth = value
        End Set
    End Property

    Public Property CurveWidth() As Integer
        Get
            Return mCurveWidth
        End Get
        Set(ByVal value As Integer)
            mCurveWidth = value
        End Set
    End Property
    Public Property HighlightCurveWidth() As Integer
        Get
            Return mHighLightCurveWidth
        End Get
        Set(ByVal value As Integer)
            mHighLightCurveWidth = value
        End Set
    End Property
    Public Property SelectedCurveWidth() As Integer
        Get
            Return mSelectedCurveWidth
        End Get
        Set(ByVal value As Integer)
            mSelectedCurveWidth = value
        End Set
    End Property

    Public Property RayColor() As Color
        Get
            Return mRayColor
        End Get
        Set(ByVal Value As Color)
            mRayColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The "Highlight" properties are stored in the mMouseOn* fields, i.e. the color used while the
    ''' mouse is over a ray or curve.
    ''' </summary>
    Public Property HighlightRayColor() As Color
        Get
            Return mMouseOnRayColor
        End Get
        Set(ByVal value As Color)
            mMouseOnRayColor = value
        End Set
    End Property
    Public Property SelectedRayColor() As Color
        Get
            Return mSelectedRayColor
        End Get
        Set(ByVal value As Color)
            mSelectedRayColor = value
        End Set
    End Property

    Public Property CurveColor() As Color
        Get
            Return mCurveColor
        End Get
        Set(ByVal value As Color)
            mCurveColor = value
        End Set
    End Property
    Public Property HighlightCurveColor() As Color
        Get
            Return mMouseOnCurveColor
        End Get
        Set(ByVal value As Color)
            mMouseOnCurveColor = value
        End Set
    End Property
    Public Property SelectedCurveColor() As Color
        Get
            Return mSelectedCurveColor
        End Get
        Set(ByVal value As Color)
            mSelectedCurveColor = value
        End Set
    End Property


    ''' <summary>
    ''' Codes are 0 = "mm", 1 = "cm", 3 = "m", and the getter returns "" for anything else. The
    ''' setter lower-cases its input, so "CM" stores 1 and reads back as "cm". An unrecognised
    ''' string leaves mUnit unchanged, and an unset mUnit (0) reads as "mm".
    ''' </summary>
    Public Property Unit() As String
        Get
            Select Case mUnit
                Case 0 : Return "mm"
                Case 1 : Return "cm"
                Case 3 : Return "m"
                Case Else : Return ""
            End Select
        End Get
        Set(ByVal value As String)
            Select Case LCase(value)
                Case "mm" : mUnit = 0
                Case "cm" : mUnit = 1
                Case "m" : mUnit = 3
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Get and Set pass the Collection reference itself, so callers that add or remove items change
    ''' the control's own object list.
    ''' </summary>
    Public Property ObjectInfo() As Microsoft.VisualBasic.Collection
        Get
            Return mObjData
        End Get
        Set(ByVal value As Microsoft.VisualBasic.Collection)
            mObjData = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live point collection that Load fills; items added or removed through it act on
    ''' the same points the lines refer to.
    ''' </summary>
    Public ReadOnly Property SegmentPoint() As Microsoft.VisualBasic.Collection
        Get
            Return mSegPnt
        End Get
    End Property

    Public ReadOnly Property Segment() As Microsoft.VisualBasic.Collection
        Get
            Return mSeg
        End Get
    End Property

    Public Property EnvironmentRI() As Single
        Get
            Return mEnvRI
        End Get
        Set(ByVal value As Single)
            mEnvRI = value
        End Set
    End Property

    Public Property Raypool() As Microsoft.VisualBasic.Collection
        Get
            Return mRayPool
        End Get
        Set(ByVal value As Microsoft.VisualBasic.Collection)
            mRayPool = value
        End Set
    End Property
    Public Property ShowRays() As Boolean
        Get
            Return mShowRays
        End Get
        Set(ByVal value As Boolean)
            mShowRays = value
        End Set
    End Property

    ''' <summary>
    ''' Sets mNeedRefreshBitmap together with the flag so the next picCanvas paint rebuilds the
    ''' bitmap layer and does not reuse a stale one.
    ''' </summary>
    Public Property ShowBitmapLayer() As Boolean
        Get
            Return mShowBitmap
        End Get
        Set(ByVal value As Boolean)
            mShowBitmap = value

            mNeedRefreshBitmap = True
            Me.picCanvas.Invalidate()
        End Set
    End Property
    Public Property InterfaceMode() As InterfaceModes
        Get
            Return mInterfaceMode
        End Get
        Set(ByVal value As InterfaceModes)
            mInterfaceMode = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter are not symmetric: Get converts client pixel (0,0) to real coordinates
    ''' with the current view state, while Set only stores into mLocation.
    ''' </summary>
    Public Property LeftTopCorner() As PointF
        Get
            Return ConvertMousePosToRealPos(New Point(0, 0))
        End Get
        Set(ByVal value As PointF)
            mLocation = value
        End Set
    End Property

    Public Property RayFanColor() As Color
        Get
            Return mRayFanColor
        End Get
        Set(ByVal value As Color)
            mRayFanColor = value
        End Set
    End Property
    Public Property RayFanIntervalDeg() As Integer
        Get
            Return mRayFanIntervalDeg
        End Get
        Set(ByVal value As Integer)
            mRayFanIntervalDeg = value
        End Set
    End Property

    Public Property RayArrayColor() As Color
        Get
            Return mRayArrayColor
        End Get
        Set(ByVal value As Color)
            mRayArrayColor = value
        End Set
    End Property
    Public Property RayArrayIntervalLength() As Integer
        Get
            Return mRayArrayIntervalLength
        End Get
        Set(ByVal value As Integer)
            mRayArrayIntervalLength = value
        End Set
    End Property

    Public ReadOnly Property DataRange() As SizeF
        Get
            Return mSize
        End Get
    End Property

    Public Function CenterPos() As PointF
        ' Half the client size is rounded by CInt, which rounds halves to even: a 801-pixel-wide
        ' canvas gives 400.5, which becomes 400. The result is also cached in mCenterPos.
        mCenterPos = ConvertMousePosToRealPos(New Point(CInt(Me.picCanvas.ClientSize.Width / 2), CInt(Me.picCanvas.ClientSize.Height / 2)))
        Return mCenterPos
    End Function

    Public Sub CenterAt(ByVal CPos As PointF)
        Dim DX As Single
        Dim DY As Single
        ' Each CenterPos call here also overwrites mCenterPos with the current canvas center,
        ' before the target is stored below.
        DX = CPos.X - CenterPos.X
        DY = CPos.Y - CenterPos.Y
        DX = Fix(DX / (mScalingFactor) / 2) * mScalingFactor
        DY = Fix(DY / (mScalingFactor) / 2) * mScalingFactor
        mCenterPos = CPos
        ' The scaling factor is recalculated after the new center is stored and before
        ' LeftTopCorner is read back into mLocation, so the corner conversion sees the updated
        ' state; picCanvas is then invalidated to repaint.
        CalculateScalingFactor()
        mLocation = LeftTopCorner
        Me.picCanvas.Invalidate()
    End Sub

#End Region

    Private Sub ctrlDrawer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Shift Then
            ' Shift is tested before Ctrl, so Shift+Ctrl always takes this branch. Array mode
            ' starts only during ray generation once the reference ray exists and array mode is
            ' not already on. The reference position is the screen mouse position
            ' (Control.MousePosition) minus mTransVec.
            If mRayGenerating = True AndAlso mGeneratingRayArray = False And mRefRayGenerated = True Then
                Me.mGeneratingRayArray = True
                '一開始決定Mouse的起始移動的位置
                mRayFanArrayRefPos = New Point(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y) - CType(mTransVec, Size)
            Else
                ' Outside ray generation, or when the conditions above fail, Shift only changes
                ' the cursor to a hand.
                picCanvas.Cursor = Cursors.Hand
            End If
        ElseIf e.Control Then
            ' Same conditions as the Shift branch, but these start fan mode and record the same
            ' kind of mouse-minus-mTransVec reference position.
            If Me.mRayGenerating = True AndAlso mGeneratingRayFan = False And mRefRayGenerated = True Then
                Me.mGeneratingRayFan = True
                mRayFanArrayRefPos = New Point(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y) - CType(mTransVec, Size)  '一開始決定Mouse的起始移動的位置
            Else
                picCanvas.Cursor = Cursors.Cross
            End If
        End If
    End Sub

    Private Sub ctrlDrawer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Releasing any key, not only Shift or Ctrl, resets the cursor and ends both fan and array
        ' generation.
        picCanvas.Cursor = Cursors.Default
        mGeneratingRayFan = False
        mGeneratingRayArray = False
    End Sub


#Region "Initialization"
    Private Sub ctrlDrawer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The collections must exist before anything below adds to them; mObjData is not created
        ' here, so it must already be set, for example through ObjectInfo, before Load runs.
        mSegPnt = New Collection
        mSeg = New Collection
        mVariablePool = New Collection

        CalculateScalingFactor()

        ' The four corners are filled out of index order. seg(0) at (-7.5, 0) and seg(1) at (-7.5,
        ' 7.5) are created directly, and seg(3) and seg(2) are their mirror images. The array
        ' order 0-1-2-3 then walks around the outline.
        Dim seg(3) As cSegmentPoint
        seg(0) = New cSegmentPoint(mSegPntCnt)
        AddHandler seg(0).SegPntDeleted, AddressOf SegPntDeleted
        seg(0).Position = New PointF(-7.5F, 0F)

        seg(0).ScalingFactor = mScalingFactor
        seg(0).ObjectID = mObjCnt
        mSegPntCnt += 1
        ' The counter is advanced before CreateMirrorPnt is called, so the next directly created
        ' point, seg(1), takes the following ID.
        seg(3) = CreateMirrorPnt(seg(0))

        seg(1) = New cSegmentPoint(mSegPntCnt)

        AddHandler seg(1).SegPntDeleted, AddressOf SegPntDeleted
        seg(1).Position = New PointF(-7.5F, 7.5F)
        seg(1).ScalingFactor = mScalingFactor
        seg(1).ObjectID = mObjCnt
        mSegPntCnt += 1
        seg(2) = CreateMirrorPnt(seg(1))

        seg(2).ObjectID = mObjCnt

        Dim i As Integer
        ' Points go into mSegPnt in array order, not creation order, so the collection lists them
        ' in the same order the lines connect them.
        For i = 0 To seg.Length - 1
            mSegPnt.Add(seg(i))
        Next
        Dim l(3) As cLine
        ' Each line is built with mDrawTransformMatrix, given the next line ID from mSegCnt and
        ' joined from seg(i) to seg((i + 1) Mod 4). For i = 3 that gives seg(0), which closes the
        ' outline into four edges.
        For i = 0 To 3
            l(i) = New cLine(mDrawTransformMatrix)
            EquipSegment(l(i))
            l(i).ID = mSegCnt
            mSegCnt += 1
            l(i).StartSegPnt = seg(i)
            l(i).EndSegPnt = seg((i + 1) Mod 4)
            l(i).ObjectID = mObjCnt
        Next
        For i = 0 To 3
            mSeg.Add(l(i))
        Next
        '設定物體資訊與初始透鏡
        Dim obj As New cObjectInfo
        ' The object record takes the same mObjCnt value that was stamped on the points and lines,
        ' which ties the outline to its refractive index of 1.5.
        obj.ID = mObjCnt
        obj.RefractiveIndex = 1.5F
        AddHandler obj.DeleteObject, AddressOf DeleteObject
        AddHandler obj.ObjectRIChanged, AddressOf ObjectRIChanged
        mObjData.Add(obj)


        ' ObjectAdded is raised after the points, lines and object record are all in their
        ' collections, so handlers see a complete object; the popup menus are built last.
        RaiseEvent ObjectAdded()
        InitPopupMenu()
    End Sub
#End Region


End Class
