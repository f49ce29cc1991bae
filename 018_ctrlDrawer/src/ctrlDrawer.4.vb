' Edits the curve segments held by the drawing control. It converts a segment to another curve
' kind, passes Fresnel and facet settings on to a segment's mirror partner, finds segments by
' their end points or control points, removes segments and points, measures distances, zooms on
' the mouse wheel, and lists segment and Fresnel type names. Segments live in the 1-based
' collection mSeg. Mirror partners are found by IsMirror, which checks that two points name each
' other through ID and MirrorID and share an ObjectID. EquipSegment wires each new segment's
' events back to the handlers here, so a ChangeType event runs SegmentChangeType, which rebuilds
' segments through SegmentTypeConversion. The handlers end by raising ValueChanged and
' invalidating picCanvas so the canvas repaints.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports MathTool
Imports clsTPBasicClass
Imports clsParser
Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Event Declaration"
#End Region

#Region "private member"
#End Region

#Region "private proc"
    ''' <summary>
    ''' Handles a segment's ChangeType event, which EquipSegment subscribes. It builds a new segment
    ''' of the requested kind on the sender's own end points and swaps it into mSeg. When the sender
    ''' has a mirror partner, that partner is rebuilt and swapped the same way. An unchanged type
    ''' returns at once, so existing control points are not thrown away.
    ''' </summary>
    Public Sub SegmentChangeType(ByVal sender As cSegment, ByVal NewType As String)
        If sender.Type = NewType Then Exit Sub
        If IsMirror(sender.StartSegPnt, sender.EndSegPnt) Then
            'self mirror curve, i.e. the mirror line
            Dim NewSelf As cSegment = Nothing
            ' The case labels must match the type strings exactly. Spline and Line need only their
            ' two end points, so they get no extra control points.
            Select Case NewType
                Case "Spline"
                    NewSelf = DirectCast(SegmentTypeConversion(sender, GetType(cSpline)), cSegment)
                Case "Line"
                    NewSelf = DirectCast(SegmentTypeConversion(sender, GetType(cLine)), cSegment)
                Case "Sphere"
                    NewSelf = DirectCast(SegmentTypeConversion(sender, GetType(cSphere)), cSegment)
                    ' Sphere, Ellipse and Conic get a helper control point at the middle of the
                    ' chord, and it may move only along Y. For example, start (0,0) and end (10,4)
                    ' put it at (5,2). Copying the segment's ObjectID lets the ID-based lookups
                    ' below match it. Its popup menu is emptied, so right-clicking the helper
                    ' offers no actions.
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSelf
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSelf.StartSegPnt.Position.X + NewSelf.EndSegPnt.Position.X) / 2, (NewSelf.StartSegPnt.Position.Y + NewSelf.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewSelf.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSelf.AddCtrlPnt(OffAximPnt)
                Case "Ellipse"
                    NewSelf = DirectCast(SegmentTypeConversion(sender, GetType(cEllipse)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSelf
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSelf.StartSegPnt.Position.X + NewSelf.EndSegPnt.Position.X) / 2, (NewSelf.StartSegPnt.Position.Y + NewSelf.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewSelf.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSelf.AddCtrlPnt(OffAximPnt)
                Case "Conic"
                    NewSelf = DirectCast(SegmentTypeConversion(sender, GetType(cConic)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSelf
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSelf.StartSegPnt.Position.X + NewSelf.EndSegPnt.Position.X) / 2, (NewSelf.StartSegPnt.Position.Y + NewSelf.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewSelf.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSelf.AddCtrlPnt(OffAximPnt)

                    ' A conic gets a second helper halfway between its start point and the
                    ' off-axis helper, so start (0,0) and helper (5,2) give (2.5,1). No MovingMode
                    ' is set here, so this helper keeps its default mode.
                    Dim FocusPnt As New cSegmentPoint(1)
                    FocusPnt.Parent = NewSelf
                    FocusPnt.ScalingFactor = mScalingFactor
                    FocusPnt.Position = New PointF((NewSelf.StartSegPnt.Position.X + OffAximPnt.Position.X) / 2, (NewSelf.StartSegPnt.Position.Y + OffAximPnt.Position.Y) / 2)
                    FocusPnt.Size = 4
                    FocusPnt.DrawColor = Color.Gray
                    FocusPnt.ObjectID = NewSelf.ObjectID
                    RcMenu = FocusPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSelf.AddCtrlPnt(FocusPnt)
            End Select
            ' The variables that target the old segment are read before RemoveSegment runs,
            ' because RemoveSegment clears the variables of the control points. They are then
            ' pointed at the replacement so they follow it.
            Dim SelfVars() As cVariableItem = GetVariables(sender)
            RemoveSegment(sender)
            If Not SelfVars Is Nothing Then
                For i As Integer = 0 To UBound(SelfVars)
                    SelfVars(i).TargetObject = NewSelf
                Next
            End If
            ' The replacement goes to the end of mSeg, not to the old segment's index. Setting
            ' mMouseonItem makes the ValueChanged event below report it.
            mSeg.Add(NewSelf)
            mMouseonItem = NewSelf
        Else
            'non-mirror curve
            Dim NewSegment As cSegment = Nothing
            Select Case NewType
                Case "Spline"
                    NewSegment = DirectCast(SegmentTypeConversion(sender, GetType(cSpline)), cSegment)
                Case "Line"
                    NewSegment = DirectCast(SegmentTypeConversion(sender, GetType(cLine)), cSegment)
                Case "Sphere"
                    NewSegment = DirectCast(SegmentTypeConversion(sender, GetType(cSphere)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSegment.StartSegPnt.Position.X + NewSegment.EndSegPnt.Position.X) / 2, (NewSegment.StartSegPnt.Position.Y + NewSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSegment.AddCtrlPnt(OffAximPnt)
                Case "Ellipse"
                    NewSegment = DirectCast(SegmentTypeConversion(sender, GetType(cEllipse)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSegment.StartSegPnt.Position.X + NewSegment.EndSegPnt.Position.X) / 2, (NewSegment.StartSegPnt.Position.Y + NewSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSegment.AddCtrlPnt(OffAximPnt)
                Case "Conic"
                    NewSegment = DirectCast(SegmentTypeConversion(sender, GetType(cConic)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewSegment.StartSegPnt.Position.X + NewSegment.EndSegPnt.Position.X) / 2, (NewSegment.StartSegPnt.Position.Y + NewSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewSegment.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSegment.AddCtrlPnt(OffAximPnt)

                    Dim FocusPnt As New cSegmentPoint(1)
                    FocusPnt.Parent = NewSegment
                    FocusPnt.ScalingFactor = mScalingFactor
                    FocusPnt.Position = New PointF((NewSegment.StartSegPnt.Position.X + OffAximPnt.Position.X) / 2, (NewSegment.StartSegPnt.Position.Y + OffAximPnt.Position.Y) / 2)
                    FocusPnt.Size = 4
                    FocusPnt.DrawColor = Color.Gray
                    FocusPnt.ObjectID = NewSegment.ObjectID
                    RcMenu = FocusPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewSegment.AddCtrlPnt(FocusPnt)
            End Select

            ' The partner is the segment whose end points mirror the sender's, in the same or
            ' reversed order. Each branch below converts the partner to the same kind as the
            ' sender, adding the same helper points.
            Dim MirrorCurve As cSegment = GetMirrorCurve(sender)
            Dim NewMirrorSegment As cSegment = Nothing
            Select Case NewType
                Case "Spline"
                    NewMirrorSegment = DirectCast(SegmentTypeConversion(MirrorCurve, GetType(cSpline)), cSegment)
                Case "Line"
                    NewMirrorSegment = DirectCast(SegmentTypeConversion(MirrorCurve, GetType(cLine)), cSegment)
                Case "Sphere"
                    NewMirrorSegment = DirectCast(SegmentTypeConversion(MirrorCurve, GetType(cSphere)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewMirrorSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewMirrorSegment.StartSegPnt.Position.X + NewMirrorSegment.EndSegPnt.Position.X) / 2, (NewMirrorSegment.StartSegPnt.Position.Y + NewMirrorSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    ' IsMirror requires mirrored points to share an ObjectID, so the original's
                    ' ObjectID is also the partner's.
                    OffAximPnt.ObjectID = NewSegment.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewMirrorSegment.AddCtrlPnt(OffAximPnt)
                Case "Ellipse"
                    NewMirrorSegment = DirectCast(SegmentTypeConversion(MirrorCurve, GetType(cEllipse)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewMirrorSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewMirrorSegment.StartSegPnt.Position.X + NewMirrorSegment.EndSegPnt.Position.X) / 2, (NewMirrorSegment.StartSegPnt.Position.Y + NewMirrorSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewSegment.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewMirrorSegment.AddCtrlPnt(OffAximPnt)
                Case "Conic"
                    NewMirrorSegment = DirectCast(SegmentTypeConversion(MirrorCurve, GetType(cConic)), cSegment)
                    Dim OffAximPnt As New cSegmentPoint(1)
                    OffAximPnt.Parent = NewMirrorSegment
                    OffAximPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
                    OffAximPnt.ScalingFactor = mScalingFactor
                    OffAximPnt.Position = New PointF((NewMirrorSegment.StartSegPnt.Position.X + NewMirrorSegment.EndSegPnt.Position.X) / 2, (NewMirrorSegment.StartSegPnt.Position.Y + NewMirrorSegment.EndSegPnt.Position.Y) / 2)
                    OffAximPnt.Size = 4
                    OffAximPnt.DrawColor = Color.Gray
                    OffAximPnt.ObjectID = NewMirrorSegment.ObjectID
                    Dim RcMenu As ContextMenuStrip = OffAximPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewMirrorSegment.AddCtrlPnt(OffAximPnt)

                    Dim FocusPnt As New cSegmentPoint(1)
                    FocusPnt.Parent = NewMirrorSegment
                    FocusPnt.ScalingFactor = mScalingFactor
                    ' For the partner, the focus helper sits between the partner's end point and
                    ' its off-axis helper, unlike the original's branch, which uses the start
                    ' point.
                    FocusPnt.Position = New PointF((NewMirrorSegment.EndSegPnt.Position.X + OffAximPnt.Position.X) / 2, (NewMirrorSegment.EndSegPnt.Position.Y + OffAximPnt.Position.Y) / 2)
                    FocusPnt.Size = 4
                    FocusPnt.DrawColor = Color.Gray
                    FocusPnt.ObjectID = NewMirrorSegment.ObjectID
                    RcMenu = FocusPnt.PopupMenu()
                    RcMenu.Items.Clear()
                    NewMirrorSegment.AddCtrlPnt(FocusPnt)
            End Select

            ' As in the self-mirror branch, the variables are captured before removal and then
            ' retargeted to the new segment.
            Dim SelfVars() As cVariableItem = GetVariables(sender)
            RemoveSegment(sender)
            If Not SelfVars Is Nothing Then
                For i As Integer = 0 To UBound(SelfVars)
                    SelfVars(i).TargetObject = NewSegment
                Next
            End If
            mSeg.Add(NewSegment)
            ' The partner is replaced after the original, and the selection ends on the new
            ' partner.
            RemoveSegment(MirrorCurve)
            mSeg.Add(NewMirrorSegment)
            mMouseonItem = NewMirrorSegment
        End If
        ' mNeedraytrace marks the rays for recomputation, and Invalidate schedules the repaint
        ' that uses the new geometry.
        RaiseEvent ValueChanged(mMouseonItem)
        mNeedraytrace = True
        Me.picCanvas.Invalidate()
    End Sub
    ''' <summary>
    ''' Handles a segment's Fresnelized event by copying its Fringe and PrismNumber to the mirror
    ''' partner. The partner is also set to Fresnel and cleared of faceting. The cast requires the
    ''' partner to be a cSpline or Nothing. A self-mirror curve has no partner, so only the event
    ''' and the repaint happen.
    ''' </summary>
    Private Sub Fresnelized(ByVal sender As cSegment)
        Dim Mirror As cSpline = CType(GetMirrorCurve(sender), cSpline)
        If Not Mirror Is Nothing Then
            Mirror.IsFresnel = True
            Mirror.IsFaceted = False
            Mirror.Fringe = sender.Fringe
            Mirror.PrismNumber = sender.PrismNumber
        End If
        RaiseEvent ValueChanged(sender)
        Me.picCanvas.Invalidate()
    End Sub
    ''' <summary>
    ''' Clears the Fresnel flag on the mirror partner, if there is one. The partner's Fringe and
    ''' PrismNumber are left as they are.
    ''' </summary>
    Private Sub UnFresnelized(ByVal sender As cSegment)
        Dim Mirror As cSpline = CType(GetMirrorCurve(sender), cSpline)
        If Not Mirror Is Nothing Then
            Mirror.IsFresnel = False
        End If
        RaiseEvent ValueChanged(sender)
        Me.picCanvas.Invalidate()
    End Sub
    ''' <summary>
    ''' Faceting and Fresnel are set as exclusive on the partner, so turning faceting on also clears
    ''' IsFresnel.
    ''' </summary>
    Private Sub Facetized(ByVal sender As cSegment)
        Dim Mirror As cSpline = CType(GetMirrorCurve(sender), cSpline)
        If Not Mirror Is Nothing Then
            Mirror.IsFaceted = True
            Mirror.IsFresnel = False
        End If
        RaiseEvent ValueChanged(sender)
        Me.picCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' Clears only the partner's facet flag and does not turn Fresnel back on.
    ''' </summary>
    Private Sub Unfacetized(ByVal sender As cSegment)
        Dim Mirror As cSpline = CType(GetMirrorCurve(sender), cSpline)
        If Not Mirror Is Nothing Then
            Mirror.IsFaceted = False
        End If
        RaiseEvent ValueChanged(sender)
        Me.picCanvas.Invalidate()
    End Sub
    ''' <summary>
    ''' Returns the first segment whose end point has the same ID and ObjectID as Pnt, which is the
    ''' segment arriving at that point. The match is by ID, not by reference. It returns Nothing
    ''' when no segment ends there.
    ''' </summary>
    Private Function GetHeadSegment(ByVal Pnt As cSegmentPoint) As cSegment
        Dim Seg As cSegment
        Dim i As Integer
        For i = 1 To mSeg.Count
            Seg = CType(mSeg(i), cSegment)
            If (Seg.EndSegPnt.ID = Pnt.ID) And (Seg.ObjectID = Pnt.ObjectID) Then
                Return Seg
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first segment whose start point matches Pnt by ID and ObjectID, which is the
    ''' segment leaving that point. It returns Nothing if none matches.
    ''' </summary>
    Private Function GetTailSegment(ByVal Pnt As cSegmentPoint) As cSegment
        Dim Seg As cSegment
        Dim i As Integer
        For i = 1 To mSeg.Count
            Seg = CType(mSeg(i), cSegment)
            If (Seg.StartSegPnt.ID = Pnt.ID) And (Seg.ObjectID = Pnt.ObjectID) Then
                Return Seg
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the curve in mSeg by reference, removes the variables of each of its control points,
    ''' and then removes the curve. It stops at the first match, so the index shift caused by Remove
    ''' does no harm. A curve that is not in mSeg is ignored. Its end points stay in mSegPnt.
    ''' </summary>
    Private Sub RemoveSegment(ByVal curve As cSegment)
        Dim i As Integer
        Dim k As Integer
        Dim CtrlPnts As Collection
        Dim CtrlPnt As cSegmentPoint

        For i = 1 To mSeg.Count
            If mSeg(i) Is curve Then
                CtrlPnts = curve.GetCtrlPnt()
                For k = 1 To CtrlPnts.Count
                    CtrlPnt = CType(CtrlPnts(k), cSegmentPoint)
                    RemoveVariable(CtrlPnt)
                Next
                mSeg.Remove(i)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes the first entry that is this exact point object. It does nothing if the point is
    ''' absent.
    ''' </summary>
    Private Sub RemoveSegPnt(ByVal Pnt As cSegmentPoint)
        Dim i As Integer
        For i = 1 To mSegPnt.Count
            If mSegPnt(i) Is Pnt Then
                mSegPnt.Remove(i)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Two points mirror each other when each one's MirrorID is the other's ID and their ObjectIDs
    ''' are equal. For example, IDs 3 and 7 with MirrorIDs 7 and 3 and the same ObjectID give True.
    ''' </summary>
    Private Function IsMirror(ByVal Pnt1 As cSegmentPoint, ByVal Pnt2 As cSegmentPoint) As Boolean
        If (Pnt1.ID = Pnt2.MirrorID) And (Pnt1.MirrorID = Pnt2.ID) And (Pnt1.ObjectID = Pnt2.ObjectID) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Euclidean distance between point positions. Math.Pow and Math.Sqrt work in Double, and the
    ''' result is narrowed to Single.
    ''' </summary>
    Private Function dist(ByVal Pnt1 As cSegmentPoint, ByVal Pnt2 As cSegmentPoint) As Single
        Dim temp As Single
        temp = CType(Math.Pow(Pnt1.Position.X - Pnt2.Position.X, 2) + Math.Pow(Pnt1.Position.Y - Pnt2.Position.Y, 2), Single)
        Return CType(Math.Sqrt(temp), Single)
    End Function
    Private Function dist(ByVal pnt1 As Point, ByVal pnt2 As Point) As Double
        Dim temp As Double = 0
        temp = Math.Sqrt(Math.Pow(pnt1.X - pnt2.X, 2) + Math.Pow(pnt1.Y - pnt2.Y, 2))
        Return temp
    End Function
    Private Function dist(ByVal pnt1 As PointF, ByVal pnt2 As PointF) As Double
        Dim temp As Double = 0
        temp = Math.Sqrt(Math.Pow(pnt1.X - pnt2.X, 2) + Math.Pow(pnt1.Y - pnt2.Y, 2))
        Return temp
    End Function
    ''' <summary>
    ''' The one-dimensional distance, which is the absolute difference. For example, 2.5 and 7 give
    ''' 4.5.
    ''' </summary>
    Private Function dist(ByVal value1 As Double, ByVal value2 As Double) As Double
        Return Math.Abs(value1 - value2)
    End Function

    ''' <summary>
    ''' A self-mirror curve, meaning the mirror line, returns Nothing. Otherwise the first segment
    ''' whose end points mirror Curve's is returned, accepting either orientation. It returns
    ''' Nothing if none is found.
    ''' </summary>
    Public Function GetMirrorCurve(ByVal Curve As cSegment) As cSegment
        If IsMirror(Curve.StartSegPnt, Curve.EndSegPnt) Then
            Return Nothing
        End If
        Dim Seg As cSegment
        For i As Integer = 1 To mSeg.Count
            Seg = CType(mSeg(i), cSegment)
            If IsMirror(Seg.StartSegPnt, Curve.StartSegPnt) And IsMirror(Seg.EndSegPnt, Curve.EndSegPnt) Then
                Return Seg
            ElseIf IsMirror(Seg.StartSegPnt, Curve.EndSegPnt) And IsMirror(Seg.EndSegPnt, Curve.StartSegPnt) Then
                Return Seg
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' NewType must be one of the five segment classes. The properties are copied through late
    ''' binding on Object. Only the end points, reflector flag, IDs, name and surface properties
    ''' carry over, so callers add any control points that the new kind needs. The result is already
    ''' wired to this control's handlers.
    ''' </summary>
    Private Function SegmentTypeConversion(ByVal Origin As Object, ByVal NewType As Type) As Object
        Dim NewSegment As Object = Nothing
        If NewType Is GetType(cLine) Then
            NewSegment = New cLine(mDrawTransformMatrix)
        ElseIf NewType Is GetType(cSpline) Then
            NewSegment = New cSpline(mDrawTransformMatrix)
        ElseIf NewType Is GetType(cSphere) Then
            NewSegment = New cSphere(mDrawTransformMatrix)
        ElseIf NewType Is GetType(cEllipse) Then
            NewSegment = New cEllipse(mDrawTransformMatrix)
        ElseIf NewType Is GetType(cConic) Then
            NewSegment = New cConic(mDrawTransformMatrix)
        End If

        NewSegment.StartSegPnt = Origin.StartSegPnt
        NewSegment.EndSegPnt = Origin.EndSegPnt
        NewSegment.IsReflector = Origin.IsReflector
        NewSegment.ObjectID = Origin.ObjectID
        NewSegment.ID = Origin.ID
        NewSegment.Name = Origin.Name
        NewSegment.SurfPropCatalog = Origin.SurfPropCatalog
        NewSegment.SurfPropProperty = Origin.SurfPropProperty


        EquipSegment(NewSegment)
        Return NewSegment
    End Function

    ''' <summary>
    ''' Subscribes this control's handlers to every segment event that it reacts to. Calling it
    ''' twice on one segment subscribes each handler twice, so each event would then be handled
    ''' twice.
    ''' </summary>
    Private Sub EquipSegment(ByRef Seg As cSegment)
        AddHandler Seg.SegmentSplited, AddressOf Segment_Splited
        AddHandler Seg.ControlPointAdded, AddressOf CtrlPntAdded
        AddHandler Seg.ChangeType, AddressOf SegmentChangeType
        AddHandler Seg.Fresnelized, AddressOf Fresnelized
        AddHandler Seg.UnFresnelized, AddressOf UnFresnelized
        AddHandler Seg.Facetized, AddressOf Facetized
        AddHandler Seg.UnFacetized, AddressOf Unfacetized

    End Sub
    ''' <summary>
    ''' Scans each segment's control points for this exact object and returns the first segment that
    ''' holds it. It returns Nothing if none does. Segments whose control-point collection is
    ''' Nothing are skipped.
    ''' </summary>
    Private Function GetParentCurve(ByVal CtrlPnt As cSegmentPoint) As cSegment
        Dim Seg As cSegment
        Dim i As Integer, k As Integer
        Dim SegPntObj As cSegmentPoint
        For i = 1 To mSeg.Count
            Seg = CType(mSeg(i), cSegment)

            If Not (Seg.GetCtrlPnt Is Nothing) Then
                For k = 1 To (Seg.GetCtrlPnt.Count)
                    SegPntObj = CType(Seg.GetCtrlPnt()(k), cSegmentPoint)
                    If SegPntObj Is CtrlPnt Then
                        Return Seg
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Merges only when both segments are cSpline instances whose Type is "Spline". In that case
    ''' the guest's control points are appended to the base's collection. The guest keeps its own
    ''' references, and the points' Parent is not changed here. All other kinds leave the base
    ''' untouched.
    ''' </summary>
    Private Sub MergeCtrlPnt(ByRef BaseSegment As cSegment, ByRef GuestSegment As cSegment)
        If TypeOf (BaseSegment) Is cLine Then
            Exit Sub
        ElseIf TypeOf (BaseSegment) Is cSphere Then
            Exit Sub
        ElseIf TypeOf (BaseSegment) Is cEllipse Then
            Exit Sub
        ElseIf TypeOf (BaseSegment) Is cConic Then
            Exit Sub
        ElseIf TypeOf (BaseSegment) Is cSpline Then
            If BaseSegment.Type = "Spline" Then
                If TypeOf (GuestSegment) Is cSpline AndAlso (GuestSegment).Type = "Spline" Then
                    Dim CtrlPnt As cSegmentPoint
                    For i As Integer = 1 To (GuestSegment.GetCtrlPnt.Count)
                        CtrlPnt = CType(GuestSegment.GetCtrlPnt()(i), cSegmentPoint)
                        BaseSegment.GetCtrlPnt().Add(CtrlPnt)
                    Next
                Else
                    Exit Sub
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Zooms by scaling mSize by 1.1 for each wheel event. A Delta above 11 enlarges, and anything
    ''' else, including zero, shrinks. For example, a width of 100 becomes 110, or about 90.91. The
    ''' view centre is read before resizing and restored afterwards, so the zoom keeps the same
    ''' centre. The two flags force a new ray trace and a new bitmap on the next paint.
    ''' </summary>
    Private Sub ctrlDrawer_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        Dim Pos As PointF = ConvertMousePosToRealPos(e.Location)

        Dim CenterLoc As PointF

        CenterLoc = CenterPos()
        If e.Delta > 11 Then
            mSize.Width = CSng(mSize.Width * 1.1)
            mSize.Height = CSng(mSize.Height * 1.1)
        Else
            mSize.Width = CSng(mSize.Width / 1.1)
            mSize.Height = CSng(mSize.Height / 1.1)
        End If
        CalculateScalingFactor()
        CenterAt(CenterLoc)
        mNeedraytrace = True
        mNeedRefreshBitmap = True
        picCanvas.Invalidate()
    End Sub
#End Region

#Region "Public proc"
    ''' <summary>
    ''' Passes on cSegment's list of segment type names, which can be offered as choices for
    ''' NewType.
    ''' </summary>
    Public Shared Function GetAllAvaliableSegmentTypes() As String()
        Return cSegment.GetAllAvaliableSegmentTypes
    End Function
    ''' <summary>
    ''' The names of the cSegment.FresnelTypes members.
    ''' </summary>
    Public Shared Function GetAllAvaliableFresnelTypes() As String()
        Return System.Enum.GetNames(GetType(cSegment.FresnelTypes))
    End Function
    Public Shared Function GetAllAvaliableFresnelizingMethods() As String()
        Return System.Enum.GetNames(GetType(cSegment.FresnelizingMethods))
    End Function
    Public Shared Function GetAllAvaliableFacetizingMethods() As String()
        Return System.Enum.GetNames(GetType(cSegment.FacetizingMethods))
    End Function
    ''' <summary>
    ''' Passes the name on to cSegment's own lookup of a segment type ID.
    ''' </summary>
    Public Shared Function GetTypeID(ByVal TypeName As String) As Integer
        Return cSegment.GetSegmentTypeID(TypeName)
    End Function

    ''' <summary>
    ''' Compares names without regard to case through LCase. Enum.GetNames and Enum.GetValues return
    ''' members in the same order, so index i pairs each name with its value. The cast to Integer()
    ''' requires an Int32 enum. An unknown name returns -1.
    ''' </summary>
    Public Shared Function GetFresnelTypeID(ByVal TypeName As String) As Integer
        Dim TypeNames() As String = System.Enum.GetNames(GetType(cSegment.FresnelTypes))
        Dim TypeIDs() As Integer = CType(System.Enum.GetValues(GetType(cSegment.FresnelTypes)), Integer())

        For i As Integer = 0 To UBound(TypeNames)
            If LCase(TypeName) = LCase(TypeNames(i)) Then
                Return TypeIDs(i)
            End If
        Next
        Return -1
    End Function
#End Region

End Class
