Imports System.IO
Imports MathTool

Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Construction and view"
    ''' <summary>
    ''' Gives the fields that drawing, hit testing and tracing read their starting values, then
    ''' builds the child controls and derives the scale from the canvas size.
    ''' </summary>
    Public Sub New()
        ' The view and the collections exist before InitializeComponent, whose resize already
        ' reaches ctrlDrawer_Resize.
        mDrawTransformMatrix = New Drawing2D.Matrix
        mObjData = New Collection
        mRayPool = New Collection
        mPickupPool = New Collection
        mVariablePool = New Collection
        mRayPopupMenu = New ContextMenuStrip
        mBitmapPopupMenu = New ContextMenuStrip
        mOBB = New cOBB
        ' A 5 pixel arrow head pointing up, tip at (0, 0); DrawArrow turns it along the ray.
        mArrow = New Point() {New Point(-3, 5), New Point(0, 0), New Point(3, 5)}
        ' The visible data area starts at 40 by 40 units. On a 400 by 200 pixel canvas,
        ' CalculateScalingFactor gives max(40/400, 40/200) = 0.2 units per pixel, so the height is
        ' filled exactly and 80 units show across.
        mSize = New SizeF(40, 40)
        ' The data point drawn at the canvas centre. Panning, box zoom and LoadFile move it, and
        ' CalculateScalingFactor then rebuilds the matrix around it.
        mCenterPos = New PointF(0, 5)
        ' The profile is drawn in the XZ plane: Z (the symmetry axis) points up, X to the right.
        mRotationAxis = struVector.UnitZ
        ' Used as the default Dir of CalculateScalingFactor, which turns the view by Dir * 90
        ' degrees.
        mRotationAxisDir = ScreenDirs.PosY
        mUp = struVector.UnitZ
        ' With Z up, the profile plane's normal starts as -Y. LoadFile can replace both this and
        ' mUp from the [NormalAxis] and [UpAxis] header lines.
        mNorm = -1 * struVector.UnitY
        ' Starts at 1 and is read back from the [EnvRI] header line by LoadFile.
        mEnvRI = 1
        mUnit = 0
        mShowRays = True
        mInterfaceMode = InterfaceModes.EditSeg

        mCurveColor = Color.White
        mSelectedCurveColor = Color.Red
        mMouseOnCurveColor = Color.Yellow
        mSegPntColor = Color.DodgerBlue
        mSelectedSegPntColor = Color.Red
        mMouseOnSegPntColor = Color.Yellow
        mCtrlPntColor = Color.Gray
        mSelectedCtrlPntColor = Color.Red
        mMouseOnCtrlPntColor = Color.Yellow
        mMouseOnObjectColor = Color.Yellow
        mSelectedObjectColor = Color.Red
        mUnSelectedObjectColor = Color.White
        mRayColor = Color.Lime
        mSelectedRayColor = Color.Red
        mMouseOnRayColor = Color.Yellow
        mPickupColor = Color.Magenta
        mRayFanColor = Color.Orange
        mRayArrayColor = Color.Cyan
        ' Both spacings must be positive: SetRayFan and SetRayArray return False otherwise, and
        ' MouseUp then adds a single ray.
        mRayFanIntervalDeg = 5
        mRayArrayIntervalLength = 10

        mCurveWidth = 1
        mHighLightCurveWidth = 3
        mSelectedCurveWidth = 2
        mRayWidth = 1
        mHighLightRayWidth = 3
        mSelectedRayWidth = 2

        InitializeComponent()
        Me.BackColor = Color.Black
        ' Only takes effect once picCanvas exists; any earlier call leaves at the first check of
        ' CalculateScalingFactor.
        CalculateScalingFactor()
    End Sub

    ''' <summary>
    ''' Sets mScalingFactor (data units per pixel, so that mSize fits the canvas) and rebuilds the
    ''' shared drawing matrix in place: the centre of the canvas shows mCenterPos, data Y points up
    ''' and the symmetry axis is turned clockwise by Dir * 90 degrees (ScreenDirs). Fractional
    ''' directions give the frames of the rotation animation.
    ''' </summary>
    Private Sub CalculateScalingFactor(Optional ByVal Dir As Single = -1)
        ' Resize can arrive during InitializeComponent, before the canvas or the matrix exists.
        If picCanvas Is Nothing OrElse mDrawTransformMatrix Is Nothing Then Exit Sub
        Dim w As Integer = picCanvas.ClientSize.Width
        Dim h As Integer = picCanvas.ClientSize.Height
        ' A minimised canvas has a zero client size, and mSize / w would divide by zero.
        If w <= 0 OrElse h <= 0 OrElse mSize.Width <= 0 OrElse mSize.Height <= 0 Then Exit Sub
        ' The default of -1 means the stored direction. The rotation animation passes fractional
        ' values instead.
        If Dir < 0 Then Dir = mRotationAxisDir

        ' The larger ratio is the axis that needs more units per pixel, so all of mSize stays
        ' visible on either canvas shape.
        mScalingFactor = Math.Max(mSize.Width / w, mSize.Height / h)
        ' The segments hold this same Matrix object, so it is changed in place.
        With mDrawTransformMatrix
            ' Matrix calls prepend by default, so a data point is transformed in reverse order of
            ' these lines: shifted by -mCenterPos, scaled with Y flipped, rotated, then moved to
            ' the canvas centre. mCenterPos therefore lands at (w/2, h/2).
            .Reset()
            .Translate(w / 2.0F, h / 2.0F)
            .Rotate(Dir * 90.0F)
            .Scale(1 / mScalingFactor, -1 / mScalingFactor)
            .Translate(-mCenterPos.X, -mCenterPos.Y)
        End With
        mLocation = LeftTopCorner

        ' Rays end on a box well outside the view.
        Dim r As Single = (w + h) * mScalingFactor
        ' The negative height puts the rectangle's top edge at centre.Y + r, matching data Y
        ' pointing up. The box spans centre.Y - r to centre.Y + r.
        mOBB.OBB = New RectangleF(mCenterPos.X - r, mCenterPos.Y + r, 2 * r, -2 * r)

        ' Hit radii of the points stay the same in pixels.
        If mSegPnt IsNot Nothing Then
            For Each pnt As cSegmentPoint In mSegPnt
                pnt.ScalingFactor = mScalingFactor
            Next
            For Each seg As cSegment In mSeg
                For Each pnt As cSegmentPoint In seg.GetCtrlPnt()
                    pnt.ScalingFactor = mScalingFactor
                Next
            Next
        End If
        ' The ray end box and the scale have changed, so the rays are flagged for tracing again.
        mNeedraytrace = True
    End Sub
#End Region

#Region "Mouse"
    ''' <summary>
    ''' The states are checked in priority order: dragging a point, dragging an object, panning, a
    ''' pending zoom box or ray, a hand or cross cursor, and otherwise hovering. mLastPos is updated
    ''' only after the branches, because they need the previous position.
    ''' </summary>
    Private Sub picCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCanvas.MouseMove
        ' Without a design nothing reacts, not even the MouseMove event.
        If mSegPnt Is Nothing Then Exit Sub
        Dim RealPos As PointF = ConvertMousePosToRealPos(e.Location)

        If mMoving AndAlso TypeOf mMovingItem Is cSegmentPoint Then
            Dim pnt As cSegmentPoint = CType(mMovingItem, cSegmentPoint)
            ' In bitmap mode the dragged item is a handle of the bitmap layer, so the layer
            ' changes and the profile does not.
            If mInterfaceMode = InterfaceModes.EditBitmap Then
                MoveBitmapHandle(pnt, RealPos)
            ElseIf pnt.MovingMode <> cSegmentPoint.MovingModes.Fixed Then
                ChangeSegmentPointPosition(pnt, ConstrainedPosition(pnt, RealPos))
                RaiseEvent ValueChanged(pnt)
                ' Rays are traced again on every move step, so the rays follow the drag live.
                ReTrace()
            End If
        ElseIf mMoving AndAlso TypeOf mEditingItem Is cObjectInfo Then
            ' An object is dragged up and down the symmetry axis.
            MoveObject(CType(mEditingItem, cObjectInfo), RealPos.Y - ConvertMousePosToRealPos(mLastPos).Y)
        ElseIf mPanning Then
            Dim LastReal As PointF = ConvertMousePosToRealPos(mLastPos)
            ' The centre moves opposite to the mouse, which keeps the data point under the cursor
            ' in place. A move of +2 units in X shifts the centre by -2.
            mCenterPos = New PointF(mCenterPos.X - (RealPos.X - LastReal.X), mCenterPos.Y - (RealPos.Y - LastReal.Y))
            CalculateScalingFactor()
            mNeedRefreshBitmap = True
        ElseIf mZooming OrElse mRayGenerating Then
            ' mLastPos below drives the zoom box and the ray rubber band.
        ElseIf picCanvas.Cursor = Cursors.Hand OrElse picCanvas.Cursor = Cursors.Cross Then
            ' Clearing it also stops a double click from reporting a stale item.
            mMouseonItem = Nothing
        Else
            mMouseonItem = HitTest(RealPos, e.Location)
        End If

        mLastPos = e.Location
        RaiseEvent MouseMove(Me, e, RealPos.X, RealPos.Y)
        picCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' The item under the mouse for the current mode: bitmap handles (EditBitmap), rays
    ''' (RayAdder), objects by their curves (EditObj), or the control points of the segment being
    ''' edited, segment points and segments (EditSeg).
    ''' </summary>
    Private Function HitTest(ByVal RealPos As PointF, ByVal MousePos As Point) As Object
        ' The first match wins. In EditSeg mode, control points therefore beat segment points, and
        ' segment points beat curves.
        Select Case mInterfaceMode
            Case InterfaceModes.EditBitmap
                If mBMLayer IsNot Nothing Then Return mBMLayer.IsOnPoint(RealPos)
            Case InterfaceModes.RayAdder
                For Each ray As c2DRay In mRayPool
                    If IsOnRay(ray, MousePos) Then Return ray
                Next
            Case InterfaceModes.EditObj
                For Each seg As cSegment In mSeg
                    If seg.IsOnCurve(RealPos) Then Return GetObject(seg.ObjectID)
                Next
            Case InterfaceModes.EditSeg
                For Each seg As cSegment In mSeg
                    ' Control points can only be hit on the segment being edited, or on the parent
                    ' of the point being edited, unless mAlwaysShowCtrlPnt is set.
                    Dim editing As Boolean = mAlwaysShowCtrlPnt OrElse seg Is mEditingItem
                    If TypeOf mEditingItem Is cSegmentPoint Then editing = editing OrElse CType(mEditingItem, cSegmentPoint).Parent Is seg
                    If editing Then
                        Dim k As Integer = seg.IsOnCtrlPnt(RealPos)
                        ' A positive k is taken as a hit and used directly as the index into
                        ' GetCtrlPnt().
                        If k > 0 Then Return seg.GetCtrlPnt()(k)
                    End If
                Next
                For Each pnt As cSegmentPoint In mSegPnt
                    If pnt.IsOnPoint(RealPos) Then Return pnt
                Next
                For Each seg As cSegment In mSeg
                    If seg.IsOnCurve(RealPos) Then Return seg
                Next
        End Select
        ' Also reached in any mode when nothing lies under the mouse.
        Return Nothing
    End Function

    ''' <summary>
    ''' Works in pixels on the drawn polyline, so the 4 pixel tolerance does not change with zoom.
    ''' </summary>
    Private Function IsOnRay(ByVal ray As c2DRay, ByVal MousePos As Point) As Boolean
        ' A ray that has not been traced has no drawn path and cannot be hit.
        If ray.RayHistory Is Nothing Then Return False
        Dim pts() As Point = ConvertRaytoDrawPos(ray)
        For i As Integer = 0 To UBound(pts) - 1
            Dim dx As Double = pts(i + 1).X - pts(i).X, dy As Double = pts(i + 1).Y - pts(i).Y
            Dim l2 As Double = dx * dx + dy * dy
            Dim t As Double = 0
            ' t is the mouse's projection onto the piece, clamped to its ends. Piece (0,0) to
            ' (10,0) with the mouse at (5,3): t = 0.5 and the distance is 3, which is a hit. At
            ' (14,0): t = 1 and the distance is 4, which is not a hit. A zero-length piece keeps t
            ' = 0 and measures to its point.
            If l2 > 0 Then t = Math.Min(1, Math.Max(0, ((MousePos.X - pts(i).X) * dx + (MousePos.Y - pts(i).Y) * dy) / l2))
            If Math.Sqrt((pts(i).X + t * dx - MousePos.X) ^ 2 + (pts(i).Y + t * dy - MousePos.Y) ^ 2) < 4 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Applies the point's MovingMode: for a control point along its segment's local axes, for a
    ''' segment point along the global axes.
    ''' </summary>
    Private Function ConstrainedPosition(ByVal pnt As cSegmentPoint, ByVal RealPos As PointF) As PointF
        ' Only control points have a cSegment parent. Segment points are constrained in data
        ' coordinates.
        If Not TypeOf pnt.Parent Is cSegment Then
            Select Case pnt.MovingMode
                Case cSegmentPoint.MovingModes.Xonly : Return New PointF(RealPos.X, pnt.Position.Y)
                Case cSegmentPoint.MovingModes.Yonly : Return New PointF(pnt.Position.X, RealPos.Y)
            End Select
            Return RealPos
        End If
        Dim m As Drawing2D.Matrix = CType(pnt.Parent, cSegment).GetGlobaltoLocalConversionMatrix()
        ' The old and new positions go into the segment's frame together, so the coordinate being
        ' held can be copied from the old one.
        Dim p() As PointF = {pnt.Position, RealPos}
        m.TransformPoints(p)
        Select Case pnt.MovingMode
            Case cSegmentPoint.MovingModes.Xonly : p(1).Y = p(0).Y
            Case cSegmentPoint.MovingModes.Yonly : p(1).X = p(0).X
        End Select
        ' Inverting the same matrix brings the constrained point back to data coordinates.
        m.Invert()
        m.TransformPoints(p)
        Return p(1)
    End Function

    Private Sub MoveObject(ByVal obj As cObjectInfo, ByVal dY As Single)
        ' A zero move raises no event and starts no retrace.
        If obj Is Nothing OrElse dY = 0 Then Exit Sub
        ' Moves the object's segment points first, then the control points of its segments, each
        ' by the same dY.
        For Each pnt As cSegmentPoint In mSegPnt
            If pnt.ObjectID = obj.ID Then pnt.Position = New PointF(pnt.Position.X, pnt.Position.Y + dY)
        Next
        For Each seg As cSegment In mSeg
            If seg.ObjectID = obj.ID Then
                For Each pnt As cSegmentPoint In seg.GetCtrlPnt()
                    pnt.Position = New PointF(pnt.Position.X, pnt.Position.Y + dY)
                Next
            End If
        Next
        RaiseEvent ValueChanged(obj)
        ReTrace()
    End Sub

    ''' <summary>
    ''' Origin handle moves the picture, the up handle turns it, a corner handle sizes it.
    ''' </summary>
    Private Sub MoveBitmapHandle(ByVal pnt As cSegmentPoint, ByVal RealPos As PointF)
        If mBMLayer Is Nothing Then Exit Sub
        ' Handle 0 is the origin, handle 1 turns the picture, and every other ID is a corner.
        Select Case pnt.ID
            Case 0
                mBMLayer.Origin = RealPos
            Case 1
                pnt.Position = RealPos
                ' Setting the origin again rebuilds the layer's matrix with the new Theta.
                mBMLayer.Origin = mBMLayer.Origin
            Case Else
                ' The offset from the origin is turned by -Theta into the picture's own axes. Each
                ' half-extent is then doubled. With Theta 0 and the origin at (0,0), dragging a
                ' corner to (3,-2) gives a size of 6 by 4.
                Dim m As New Drawing2D.Matrix
                m.Rotate(CSng(-mBMLayer.Theta))
                Dim p() As PointF = {New PointF(RealPos.X - mBMLayer.Origin.X, RealPos.Y - mBMLayer.Origin.Y)}
                m.TransformPoints(p)
                mBMLayer.Size = New SizeF(2 * Math.Abs(p(0).X), 2 * Math.Abs(p(0).Y))
        End Select
        mNeedRefreshBitmap = True
        RaiseEvent BMLayerValueChanged(pnt)
    End Sub

    Private Sub picCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCanvas.MouseUp
        If mRayGenerating Then
            ' A release at the press point adds no ray.
            If e.Location <> mRayStartPos Then
                ' A fan is used when fan mode is on and SetRayFan succeeds. Otherwise an array is
                ' used when array mode is on and SetRayArray succeeds. Otherwise one plain ray is
                ' added.
                If mGeneratingRayFan AndAlso SetRayFan(mRayFanArrayRefPos, e.Location, mRayStartPos) Then
                    For Each p As Point In mRayFanEndPoint
                        AddRay(mRayStartPos, p)
                    Next
                ElseIf mGeneratingRayArray AndAlso SetRayArray(mRayFanArrayRefPos, e.Location, mRayStartPos) Then
                    For i As Integer = 0 To UBound(mRayArrayStartPoint)
                        AddRay(mRayArrayStartPoint(i), mRayArrayEndPoint(i))
                    Next
                Else
                    AddRay(mRayStartPos, e.Location)
                End If
            End If
            mRayGenerating = False
            mRefRayGenerated = False
            mNeedraytrace = True
        End If

        If mZooming Then
            Dim w As Integer = Math.Abs(e.X - mZoomingStartPos.X)
            Dim h As Integer = Math.Abs(e.Y - mZoomingStartPos.Y)
            ' A box of 2 pixels or less on either side counts as a click and does not zoom.
            If w > 2 AndAlso h > 2 Then
                ' The box centre is converted before the scale changes, since the conversion uses
                ' the current matrix.
                Dim c As PointF = ConvertMousePosToRealPos(New Point((e.X + mZoomingStartPos.X) \ 2, (e.Y + mZoomingStartPos.Y) \ 2))
                ' f is the share of the canvas that the box covers, taking the larger side so that
                ' the whole box stays in view. A 200 by 100 box on an 800 by 600 canvas gives f =
                ' max(0.25, 0.167) = 0.25, so 40 by 40 units become 10 by 10.
                Dim f As Single = Math.Max(w / CSng(picCanvas.ClientSize.Width), h / CSng(picCanvas.ClientSize.Height))
                mSize = New SizeF(mSize.Width * f, mSize.Height * f)
                CalculateScalingFactor()
                CenterAt(c)
                mNeedRefreshBitmap = True
            End If
        End If

        ' Every drag, pan and zoom state ends on release, whichever one was active.
        mMoving = False
        mMovingItem = Nothing
        mPanning = False
        mZooming = False
        mLastPos = e.Location
        picCanvas.Invalidate()
    End Sub

    Private Sub picCanvas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCanvas.DoubleClick
        ' Reports the item from the last hover test, at the position of the last mouse move.
        If mMouseonItem Is Nothing Then Exit Sub
        Dim RealPos As PointF = ConvertMousePosToRealPos(mLastPos)
        RaiseEvent MouseDblClickOnObject(mMouseonItem, RealPos.X, RealPos.Y)
    End Sub

    ''' <summary>
    ''' A new ray from one canvas point toward another; it gets the next ray ID.
    ''' </summary>
    Private Sub AddRay(ByVal StartPos As Point, ByVal EndPos As Point)
        Dim p1 As PointF = ConvertMousePosToRealPos(StartPos)
        Dim p2 As PointF = ConvertMousePosToRealPos(EndPos)
        ' Identical points give no direction to normalise.
        If p1 = p2 Then Exit Sub
        Dim ray As New c2DRay
        ray.Origin = New struPoint(p1.X, p1.Y)
        ray.Direction = struPoint.Normalize(New struPoint(p2.X - p1.X, p2.Y - p1.Y))
        ray.Flux = 1
        ' IDs count upward. LoadFile sets mRayCnt past the highest ID it reads.
        ray.ID = mRayCnt
        mRayCnt += 1
        mRayPool.Add(ray)
        RaiseEvent RayAdded(Me, ray)
    End Sub

    ''' <summary>
    ''' Fan around OriginPnt: from the reference ray (toward StartPnt) to the direction of LastPnt,
    ''' one ray every RayFanIntervalDeg, all as long as the reference ray.
    ''' </summary>
    Private Function SetRayFan(ByVal StartPnt As Point, ByVal LastPnt As Point, ByVal OriginPnt As Point) As Boolean
        Dim r As Double = Math.Sqrt((StartPnt.X - OriginPnt.X) ^ 2 + (StartPnt.Y - OriginPnt.Y) ^ 2)
        ' Fails for a zero-length reference ray, for a non-positive interval, or when LastPnt is
        ' at the origin and so has no direction.
        If r = 0 OrElse mRayFanIntervalDeg <= 0 OrElse LastPnt = OriginPnt Then Return False
        Dim a0 As Double = Math.Atan2(StartPnt.Y - OriginPnt.Y, StartPnt.X - OriginPnt.X)
        Dim sweep As Double = Math.Atan2(LastPnt.Y - OriginPnt.Y, LastPnt.X - OriginPnt.X) - a0
        ' The sweep is wrapped into (-pi, pi], so the fan goes the short way round. With a0 at 170
        ' degrees and the end at -170 degrees, the raw sweep of -340 becomes +20.
        If sweep > Math.PI Then sweep -= 2 * Math.PI
        If sweep <= -Math.PI Then sweep += 2 * Math.PI
        Dim stepRad As Double = mRayFanIntervalDeg * Math.PI / 180
        ' Counts whole steps only. A 23 degree sweep at 5 degrees gives n = 4, so rays go at 0, 5,
        ' 10, 15 and 20 degrees and the last 3 degrees stay empty.
        Dim n As Integer = CInt(Fix(Math.Abs(sweep) / stepRad))
        ReDim mRayFanEndPoint(n)
        For i As Integer = 0 To n
            Dim a As Double = a0 + Math.Sign(sweep) * i * stepRad
            mRayFanEndPoint(i) = New Point(CInt(OriginPnt.X + r * Math.Cos(a)), CInt(OriginPnt.Y + r * Math.Sin(a)))
        Next
        Return True
    End Function

    ''' <summary>
    ''' Parallel copies of the reference ray (OriginPnt to StartPnt), one every
    ''' RayArrayIntervalLength pixels across it, out to where LastPnt lies.
    ''' </summary>
    Private Function SetRayArray(ByVal StartPnt As Point, ByVal LastPnt As Point, ByVal OriginPnt As Point) As Boolean
        Dim dx As Double = StartPnt.X - OriginPnt.X, dy As Double = StartPnt.Y - OriginPnt.Y
        Dim l As Double = Math.Sqrt(dx * dx + dy * dy)
        If l = 0 OrElse mRayArrayIntervalLength <= 0 Then Return False
        ' The unit normal of the reference ray, found by turning it a quarter turn.
        Dim nx As Double = -dy / l, ny As Double = dx / l
        ' The signed distance of LastPnt from the reference line, measured across it.
        Dim offset As Double = (LastPnt.X - StartPnt.X) * nx + (LastPnt.Y - StartPnt.Y) * ny
        ' With an interval of 10 and an offset of -35, n = 3. Four rays are made, shifted by 0,
        ' 10, 20 and 30 pixels along the negative normal.
        Dim n As Integer = CInt(Fix(Math.Abs(offset) / mRayArrayIntervalLength))
        ReDim mRayArrayStartPoint(n)
        ReDim mRayArrayEndPoint(n)
        For i As Integer = 0 To n
            Dim sx As Double = Math.Sign(offset) * i * mRayArrayIntervalLength * nx
            Dim sy As Double = Math.Sign(offset) * i * mRayArrayIntervalLength * ny
            mRayArrayStartPoint(i) = New Point(CInt(OriginPnt.X + sx), CInt(OriginPnt.Y + sy))
            mRayArrayEndPoint(i) = New Point(CInt(StartPnt.X + sx), CInt(StartPnt.Y + sy))
        Next
        Return True
    End Function
#End Region

#Region "Radial symmetry export"
    ''' <summary>
    ''' Builds object objID in the host as a radially symmetric solid about the symmetry axis: the
    ''' half profile (X &gt;= 0, closed on the axis) is revolved a full turn, or, for Steps of 3 or
    ''' more, skinned through Steps copies turned by 360/Steps (a polygonal body). Faces are named
    ''' and given their surface properties, and the body is turned to the current axis. An empty
    ''' objnm becomes "Object " &amp; objID; the name used is returned.
    ''' </summary>
    Public Function GenerateObjectInTP(ByVal objID As Integer, ByVal objnm As String, ByVal Steps As Integer) As String
        ' q is the double quote character that wraps names inside the command strings.
        Dim DDE As New clsTPBasicClass.clsTPBasicClass(True, True)
        Dim q As String = Chr(34)
        If objnm = "" Then objnm = "Object " & objID

        ' Any existing entity with this name is deleted first, so a rebuild replaces it.
        DDE.SendCommand("(entity:delete (entity:get-by-name " & q & objnm & q & "))")
        ' The later commands refer to the profile wire by the name sheet0.
        BuildObjectSheet_Wirebody(DDE, objID, "sheet0", False, True, -1)
        If Steps < 3 Then
            ' Steps = 0 also marks the revolved case for the face naming loop further on.
            Steps = 0
            DDE.SendCommand("(define sheet (sheet:planar-wire sheet0))")
            DDE.SendCommand("(define op (sweep:options " & q & "sweep_angle" & q & " 360.000))")
            DDE.SendCommand("(define body (sweep:law (tools:face-in-body 0 sheet) (position 0 0 0) (gvector 0 0 1) op))")
        Else
            Dim wires As String = "sheet0"
            ' Copy k is turned by 360k/Steps, so the last copy sits at 360 degrees and closes the
            ' skin. With Steps = 4, the wires are sheet0 to sheet4 at 0, 90, 180, 270 and 360
            ' degrees.
            For k As Integer = 1 To Steps
                DDE.SendCommand("(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) " & _CStr(360.0 * k / Steps, 5) & "))")
                DDE.SendCommand("(define sheet" & k & " (entity:transform (entity:copy sheet0) trans))")
                wires &= " sheet" & k
            Next
            DDE.SendCommand("(define myWires (list " & wires & "))")
            DDE.SendCommand("(define myInterface (slinterface:skinning myWires))")
            DDE.SendCommand("(define body (slinterface:build-body myInterface))")
            DDE.SendCommand("(slinterface:delete-interface myInterface)")
            ' Once the body is built, the Steps + 1 wires are removed.
            For k As Integer = 0 To Steps
                DDE.SendCommand("(entity:delete sheet" & k & ")")
            Next
        End If
        DDE.SendCommand("(property:apply-name body " & q & objnm & q & ")")

        For Each p As cSegment In mSeg
            If p.ObjectID <> objID Then Continue For
            ' A segment with neither a surface property nor a name has nothing to apply.
            If (p.SurfPropProperty = "" OrElse p.SurfPropProperty = "<None>") AndAlso p.Name = "" Then Continue For
            Dim pts() As PointF
            If TypeOf p Is cSpline AndAlso p.GetCtrlPnt().Count > 0 Then
                pts = p.EvaluateCurve(20)
            Else
                Dim s As PointF = p.StartSegPnt.Position, e As PointF = p.EndSegPnt.Position
                ' A straight segment is probed at five points: its ends and its quarter points.
                pts = New PointF(4) {}
                For k As Integer = 0 To 4
                    pts(k) = New PointF(s.X + (e.X - s.X) * k / 4, s.Y + (e.Y - s.Y) * k / 4)
                Next
            End If
            ' A central segment crosses the axis; it is probed on its X > 0 part.
            Dim idx As Integer = UBound(pts) \ 2
            ' With five points, idx would be 2. A mirrored segment uses 3 instead; if the piece
            ' from 3 to 4 lies at X < 0, it uses 4 - 1 - 3 = 0, the same piece at the other end.
            If IsMirror(p.StartSegPnt, p.EndSegPnt) Then
                idx = (UBound(pts) * 3) \ 4
                If pts(idx).X + pts(idx + 1).X < 0 Then idx = UBound(pts) - 1 - idx
            End If
            Dim ref() As PointF = {pts(idx), pts(idx + 1)}
            ' Two neighbouring probe points, in the segment's local frame, are passed on as the
            ' reference for locating the face.
            p.GetGlobaltoLocalConversionMatrix().TransformPoints(ref)
            If Steps = 0 Then
                ApplyNameSurfaceProperty(DDE, ref(0), ref(1), p, -1, objnm, 0, 0, True)
            Else
                For k As Integer = 0 To Steps - 1
                    ' Each facet is addressed at its middle angle. With Steps = 6, these are 30,
                    ' 90, 150, 210, 270 and 330 degrees.
                    ApplyNameSurfaceProperty(DDE, ref(0), ref(1), p, -1, objnm, (k + 0.5) * 360.0 / Steps, Steps, True)
                Next
            End If
        Next

        ' The body is built around Z. A +90 degree turn about Y carries Z onto X, and a -90 degree
        ' turn about X carries Z onto Y.
        If mRotationAxis = struVector.UnitX Then
            DDE.SendCommand("(define trans (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))")
            DDE.SendCommand("(entity:transform (entity:get-by-name " & q & objnm & q & ") trans)")
        ElseIf mRotationAxis = struVector.UnitY Then
            DDE.SendCommand("(define trans (transform:rotation (position 0 0 0) (gvector 1 0 0) -90))")
            DDE.SendCommand("(entity:transform (entity:get-by-name " & q & objnm & q & ") trans)")
        End If
        DDE.SendCommand("(view:reload-system-tree)")
        DDE.CloseDDE()
        Return objnm
    End Function
#End Region

#Region "Open a design"
    ''' <summary>
    ''' Opens a design written by SaveFile: the view settings, then the segment points, segments
    ''' (with their control points), objects, variables, pickups and rays. IDs read back are joined
    ''' to the objects they name, and the ID counters continue after the highest ones read.
    ''' </summary>
    Public Sub LoadFile(ByVal fName As String)
        ' Dropping carriage returns lets files with either line ending split the same way.
        Dim lines() As String = File.ReadAllText(fName).Replace(vbCr, "").Split(CChar(vbLf))
        Dim tags() As String = {"[cSegmentPoint]", "[cSegment]", "[cObjectInfo]", "[cVariable]", "[cPickup]", "[cRay]"}
        Dim header As New Dictionary(Of String, String)
        Dim blocks As New List(Of String)
        Dim cur As System.Text.StringBuilder = Nothing
        Dim section As String = Nothing
        Dim ctrlLeft As Integer = 0

        ' A segment's control points follow its "CtrlPnt:n" line as n point records of its own.
        For Each l As String In lines
            ' Before the first record, a bracketed line names a header entry and the next line is
            ' its value.
            If section IsNot Nothing Then
                header(section) = l
                section = Nothing
            ElseIf l = "[cSegmentPoint]" AndAlso ctrlLeft > 0 Then
                ctrlLeft -= 1
                cur.Append(l).Append(vbLf)
            ElseIf Array.IndexOf(tags, l) >= 0 Then
                ' Trailing line feeds are trimmed so that each block ends on its last field.
                If cur IsNot Nothing Then blocks.Add(cur.ToString().TrimEnd(CChar(vbLf)))
                cur = New System.Text.StringBuilder(l & vbLf)
                ctrlLeft = 0
            ElseIf cur Is Nothing Then
                If l.StartsWith("[") Then section = l
            Else
                cur.Append(l).Append(vbLf)
                ' The count follows the 8 characters of "CtrlPnt:".
                If l.StartsWith("CtrlPnt:") AndAlso cur.ToString().StartsWith("[cSegment]") Then ctrlLeft = CInt(l.Substring(8))
            End If
        Next
        If cur IsNot Nothing Then blocks.Add(cur.ToString().TrimEnd(CChar(vbLf)))

        NewDesign()
        ' The counter is reset here and then raised past each ray ID that is read.
        mRayCnt = 0
        mEditingItem = Nothing
        mMouseonItem = Nothing

        If header.ContainsKey("[ScreenSize]") Then
            Dim v() As String = header("[ScreenSize]").Split(","c)
            mSize = New SizeF(_CSng(v(0)), _CSng(v(1)))
        End If
        If header.ContainsKey("[EnvRI]") Then mEnvRI = _CSng(header("[EnvRI]"))
        If header.ContainsKey("[Unit]") Then mUnit = CInt(header("[Unit]"))
        If header.ContainsKey("[RotationAxis]") Then
            ' Any value other than the X and Y entries selects Z.
            Select Case CInt(header("[RotationAxis]"))
                Case RotationAxis.XAxis : mRotationAxis = struVector.UnitX
                Case RotationAxis.YAxis : mRotationAxis = struVector.UnitY
                Case Else : mRotationAxis = struVector.UnitZ
            End Select
        End If
        If header.ContainsKey("[NormalAxis]") Then mNorm = ParseVector(header("[NormalAxis]"), mNorm)
        If header.ContainsKey("[UpAxis]") Then mUp = ParseVector(header("[UpAxis]"), mUp)
        If header.ContainsKey("[RotationAxisDirection]") Then mRotationAxisDir = CType(CInt(header("[RotationAxisDirection]")), ScreenDirs)
        ' The new size is applied first, so the corner read below belongs to the loaded scale.
        CalculateScalingFactor()
        If header.ContainsKey("[ScreenLocation]") Then
            ' Shifting the centre shifts the top-left corner by the same amount.
            Dim v() As String = header("[ScreenLocation]").Split(","c)
            Dim lt As PointF = LeftTopCorner
            ' If the current corner is (-20, 25) and the saved one is (-10, 25), the centre moves
            ' by +10 in X.
            mCenterPos = New PointF(mCenterPos.X + _CSng(v(0)) - lt.X, mCenterPos.Y + _CSng(v(1)) - lt.Y)
            CalculateScalingFactor()
        End If

        ' Segment points are loaded before segments, because segments look up their end points by
        ' ID.
        For Each b As String In blocks
            If b.StartsWith("[cSegmentPoint]") Then
                Dim p As cSegmentPoint = cSegmentPoint.StringToObject(b)
                p.Parent = Nothing
                p.ScalingFactor = mScalingFactor
                AddHandler p.SegPntDeleted, AddressOf SegPntDeleted
                mSegPnt.Add(p)
                mSegPntCnt = Math.Max(mSegPntCnt, p.ID + 1)
            End If
        Next
        For Each b As String In blocks
            If b.StartsWith("[cSegment]") Then
                Dim s As cSegment = cSegment.StringToObject(b, mDrawTransformMatrix)
                If s Is Nothing Then Continue For
                ' The ends read with the segment are swapped for the loaded points with the same
                ' ID, so neighbouring segments share one point object.
                s.StartSegPnt = FindSegPnt(s.StartSegPnt.ID)
                s.EndSegPnt = FindSegPnt(s.EndSegPnt.ID)
                For Each cp As cSegmentPoint In s.GetCtrlPnt()
                    cp.ScalingFactor = mScalingFactor
                    ' Only spline control points keep a delete handler; the menus of the others
                    ' are emptied.
                    If s.Type = "Spline" Then
                        AddHandler cp.SegPntDeleted, AddressOf CtrlPntDeleted
                    Else
                        cp.PopupMenu.Items.Clear()
                    End If
                Next
                EquipSegment(s)
                mSeg.Add(s)
                mSegCnt = Math.Max(mSegCnt, s.ID + 1)
            End If
        Next
        ' Objects, variables, pickups and rays come after the segments, because their targets name
        ' segments and points.
        For Each b As String In blocks
            If b.StartsWith("[cObjectInfo]") Then
                Dim o As cObjectInfo = cObjectInfo.StringToObject(b)
                AddHandler o.DeleteObject, AddressOf DeleteObject
                AddHandler o.ObjectRIChanged, AddressOf ObjectRIChanged
                mObjData.Add(o)
                ' Setting the index again hands it on to the object's segments.
                o.RefractiveIndex = o.RefractiveIndex
                mObjCnt = Math.Max(mObjCnt, o.ID)
            ElseIf b.StartsWith("[cVariable]") Then
                Dim v As cVariableItem = cVariableItem.StringToObject(b)
                ' Until it is resolved here, the target holds the text saved in the file.
                If v.TargetObject IsNot Nothing Then v.TargetObject = FindTarget(CStr(v.TargetObject))
                mVariablePool.Add(v)
            ElseIf b.StartsWith("[cPickup]") Then
                Dim pk As cPickupItem = cPickupItem.StringToObject(b)
                If pk.Target IsNot Nothing Then pk.Target = FindTarget(CStr(pk.Target))
                pk.CreateParser(mSeg, mSegPnt)
                ' A pickup whose target cannot be found is dropped.
                If pk.Target IsNot Nothing Then mPickupPool.Add(pk)
            ElseIf b.StartsWith("[cRay]") Then
                Dim r As c2DRay = c2DRay.StringToObject(b)
                If r Is Nothing Then Continue For
                mRayPool.Add(r)
                mRayCnt = Math.Max(mRayCnt, r.ID + 1)
            End If
        Next
        ' This call also gives every loaded point and control point the current hit scale and
        ' flags the trace, before ReTrace runs.
        CalculateScalingFactor()
        ReTrace()
        RaiseEvent ObjectAdded()
    End Sub

    ''' <summary>
    ''' A linear search that returns the first match, or Nothing when no point has the ID.
    ''' </summary>
    Private Function FindSegPnt(ByVal ID As Integer) As cSegmentPoint
        For Each p As cSegmentPoint In mSegPnt
            If p.ID = ID Then Return p
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The object a saved Target names: "N" a segment point, "S/C" control point C of segment S,
    ''' "(segment)N" or "[Segment]N" a segment.
    ''' </summary>
    Private Function FindTarget(ByVal text As String) As Object
        If text Is Nothing OrElse text = "" Then Return Nothing
        ' Both prefixes are 9 characters long, so "(segment)5" and "[Segment]5" both name segment
        ' 5.
        If text.StartsWith("(segment)") Then Return GetSegByID(CInt(text.Substring(9)))
        If text.StartsWith("[Segment]") Then Return GetSegByID(CInt(text.Substring(9)))
        ' "3/2" names control point 2 of segment 3. A missing segment gives Nothing.
        If text.Contains("/") Then
            Dim v() As String = text.Split("/"c)
            Dim s As cSegment = GetSegByID(CInt(v(0)))
            If s Is Nothing Then Return Nothing
            Return s.GetCtrlPntbyID(CInt(v(1)))
        End If
        Return FindSegPnt(CInt(text))
    End Function

    Private Shared Function ParseVector(ByVal text As String, ByVal Fallback As struVector) As struVector
        ' Takes the first three numbers found in any layout: "(0, -1, 0)" gives 0, -1 and 0. Fewer
        ' than three keeps the current vector.
        Dim m As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(text, "[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?")
        If m.Count < 3 Then Return Fallback
        Return New struVector(_CDbl(m(0).Value), _CDbl(m(1).Value), _CDbl(m(2).Value))
    End Function
#End Region
End Class
