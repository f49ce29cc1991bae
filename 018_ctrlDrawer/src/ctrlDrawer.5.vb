' Keeps a pool of optimisation variables tied to segment points and segments, where a point or
' curve and its mirror image across the Y axis (X negated) share one variable.
' GetPositiveSideObject and the mirror-aware matching in GetVariable decide which object a
' variable is stored on, and AddVariable and RemoveVariable build on that lookup before raising
' VariableAdded or VariableDeleted. SetValue writes a value straight into a point, its mirror or a
' curve, then retraces and raises an update. TraceSingleRay follows each pooled ray from surface
' to surface by nearest hit, then against mOBB. ApplyNameSurfaceProperty sends a probe ray over
' DDE to find a face and apply a name and surface property to it.
Option Strict Off
Option Explicit On

Imports MathTool
Imports clsTPBasicClass.clsTPBasicClass
Imports System.Drawing.Drawing2D


Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Declaration"
    '===================================================

#End Region

#Region "Fresnelize & Facetized"
    'Obsolete: still being used by ZamaxRecipe
    Shared Function GetFresnelizingMethodID(ByVal TypeName As String) As Integer
        Dim names() As String, values() As Integer
        Dim i As Integer

        ' GetNames and GetValues list enum members in the same order, so index i pairs a name with
        ' its value; Option Strict Off lets the Array result be assigned to Integer().
        names = System.Enum.GetNames(GetType(cSegment.FresnelizingMethods))
        values = System.Enum.GetValues(GetType(cSegment.FresnelizingMethods))

        For i = 0 To UBound(names)
            ' The match ignores case and returns the first member whose name matches; -1 means no
            ' member matched.
            If LCase(TypeName) = LCase(names(i)) Then Return values(i)
        Next i

        Return -1
    End Function

    'Obsolete: ZamaxRecipe only
    Shared Function GetFacetizingMethodID(ByVal TypeName As String) As Integer
        Dim names() As String, values() As Integer
        Dim i As Integer

        ' Same name-to-value lookup as GetFresnelizingMethodID, over the facetizing enum.
        names = System.Enum.GetNames(GetType(cSegment.FacetizingMethods))
        values = System.Enum.GetValues(GetType(cSegment.FacetizingMethods))

        For i = 0 To UBound(names)
            If LCase(TypeName) = LCase(names(i)) Then Return values(i)
        Next i

        Return -1
    End Function
#End Region

#Region "Variables "

    Public Function GetVariables() As Collection
        ' Returns the pool's own Collection reference, so changes made by the caller act directly
        ' on the pool.
        Return mVariablePool
    End Function

    Public WriteOnly Property Variables() As Collection
        Set(ByVal value As Collection)
            ' Replaces the whole pool reference; no VariableAdded or VariableDeleted events are
            ' raised.
            mVariablePool = value
        End Set
    End Property


    ''' <summary>
    ''' Finds an existing variable for obj and type, treating a point or curve and its X-mirrored
    ''' partner as the same target; returns Nothing when there is no match or obj is neither a point
    ''' nor a segment.
    ''' </summary>
    Public Function GetVariable(ByVal obj As Object, ByVal type As cVariableItem.VariableItem, Optional ByVal desc As String = "") As cVariableItem

        If TypeOf obj Is cSegmentPoint Then
            Dim segpnt As cSegmentPoint = CType(obj, cSegmentPoint)

            ' A point with no parent lies on the axis; any pooled point variable of the same type
            ' at the point or at its mirror (-X, Y) matches, whatever curve that variable's point
            ' belongs to.
            If segpnt.Parent Is Nothing Then
                '	if 'SegPnt.Parent=nothing' then it is the pnt on X-Axis
                For Each var As cVariableItem In mVariablePool

                    If var.TargetObject Is obj And var.VariableType = type Then
                        Return var
                    ElseIf TypeOf (var.TargetObject) Is cSegmentPoint And var.VariableType = type Then
                        ' A variable is skipped only if it is at least 1e-5 from both the point
                        ' and its mirror. E.g. the point (2, 0) matches a variable on (-2, 0),
                        ' because the distance to the mirror (-2, 0) is 0.
                        If dist(CType(var.TargetObject, cSegmentPoint).Position, segpnt.Position) >= 0.00001 Then

                            If dist(CType(var.TargetObject, cSegmentPoint).Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) >= 0.00001 Then GoTo ContinueNextPool
                        End If
                        Return var

                    End If
ContinueNextPool:
                Next
            Else
                Dim efrCrv As cSegment = CType(segpnt.Parent, cSegment)
                ' A curve whose ends mirror each other is its own mirror image, so only variables
                ' on points of this same curve can match.
                If IsMirror(efrCrv.StartSegPnt, efrCrv.EndSegPnt) Then
                    '	if the seg is a mirror => Rotational Surface.
                    For Each var As cVariableItem In mVariablePool
                        If var.TargetObject Is obj And var.VariableType = type Then
                            Return var
                        ElseIf TypeOf (var.TargetObject) Is cSegmentPoint AndAlso var.VariableType = type Then
                            If DirectCast(var.TargetObject, cSegmentPoint).Parent Is efrCrv Then
                                ' The second If is the body of the first, so a variable is skipped
                                ' only when both distances exceed their tolerances; the
                                ' mirrored-position check here uses 1e-4 instead of 1e-5.
                                If (dist(CType(var.TargetObject, cSegmentPoint).Position, segpnt.Position) >= 0.00001) Then _
                                    If (dist(CType(var.TargetObject, cSegmentPoint).Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) >= 0.0001) Then GoTo ContinueNextPool2
                                Return var
                            End If
                        End If
ContinueNextPool2:

                    Next
                Else
                    '	If it is a non-symm curve
                    '; then make sure all member are belonged to the same Curve Object!!
                    '	as the VarPool content

                    Dim efrCrv_Mir As cSegment = GetMirrorCurve(efrCrv)
                    ' For a curve that is not its own mirror, a variable may be on this curve or
                    ' on its mirror partner, because AddVariable moves negative-X points onto the
                    ' partner curve.
                    For Each var As cVariableItem In mVariablePool
                        Dim ctrlpnt As cSegmentPoint = TryCast(var.TargetObject, cSegmentPoint)
                        ' Variables whose target is not a point, such as curve variables, cannot
                        ' match a point.
                        If ctrlpnt Is Nothing Then GoTo continue_nextpool4
                        If (ctrlpnt.Parent Is efrCrv) And var.VariableType = type Then

                            ' On the same curve, a point matches at its own position or at the
                            ' mirrored position.
                            If (dist(ctrlpnt.Position, segpnt.Position) < 0.00001) _
                                OrElse (dist(ctrlpnt.Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) < 0.00001) _
                            Then Return var

                        ElseIf (ctrlpnt.Parent Is efrCrv_Mir) And var.VariableType = type Then

                            ' On the mirror curve the same test runs inverted: skip unless the
                            ' variable sits at one of the two positions.
                            If (dist(ctrlpnt.Position, segpnt.Position) >= 0.00001) _
                                AndAlso (dist(ctrlpnt.Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) >= 0.00001) _
                            Then GoTo continue_nextpool4
                            Return var

                        End If
continue_nextpool4:
                    Next
                End If
            End If

        ElseIf TypeOf obj Is cSegment Then
            Select Case type
                ' Value variables are told apart by their description (case-insensitive), and the
                ' stored variable type is not compared, so one curve can carry several Value
                ' variables.
                Case cVariableItem.VariableItem.Value
                    Dim efrCrv As cSegment = CType(obj, cSegment)
                    If IsMirror(efrCrv.StartSegPnt, efrCrv.EndSegPnt) Then


                        For Each var As cVariableItem In Me.mVariablePool
                            If TypeOf (var.TargetObject) Is cSegment Then
                                Dim effVar As cSegment = CType(var.TargetObject, cSegment)
                                If effVar Is efrCrv Then
                                    If LCase(desc) = LCase(var.Description) Then Return var
                                End If
                            End If
                        Next
                    Else

                        ' For a curve that is not its own mirror, a matching variable may sit on
                        ' the curve itself or on its mirror partner.
                        Dim efrCrv_Mir As cSegment = GetMirrorCurve(efrCrv)
                        For Each var As cVariableItem In Me.mVariablePool
                            If TypeOf (var.TargetObject) Is cSegment Then
                                Dim effVar As cSegment = CType(var.TargetObject, cSegment)
                                If effVar Is efrCrv Or effVar Is efrCrv_Mir Then
                                    If LCase(desc) = LCase(var.Description) Then Return var
                                End If
                            End If
                        Next
                    End If
                Case Else
                    ' AddVariable stores a curve's variable on its positive-side curve.
                    Dim posObj As Object = If(GetPositiveSideObject(obj), obj)
                    For Each var As cVariableItem In Me.mVariablePool
                        ' Matches either the exact object or the positive-side curve that
                        ' AddVariable would have stored it on.
                        If var.VariableType = type AndAlso (var.TargetObject Is obj OrElse var.TargetObject Is posObj) Then Return var
                    Next
            End Select
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Creates a variable when none matches obj, type and desc; otherwise only its limits change,
    ''' keeping its target and description. VariableAdded is raised in both cases.
    ''' </summary>
    Public Sub AddVariable(ByVal obj As Object, ByVal type As cVariableItem.VariableItem, ByVal lowerlimit As Single, ByVal upperlimit As Single, Optional ByVal desc As String = "")
        ' This lookup uses the mirror-aware matching, so adding through a mirrored point updates
        ' the shared variable instead of creating a second one.
        Dim var As cVariableItem = GetVariable(obj, type, desc)
        Dim pnt As cSegmentPoint
        Dim segpnt As cSegmentPoint
        Dim seg As cSegment
        Dim efrSeg As cSegment
        Dim efrCrv_Mir As cSegment


        '   Input type must be a seg pnt or a seg
        If var Is Nothing Then
            '               1. if variable not existing => create
            var = New cVariableItem

            If TypeOf obj Is cSegmentPoint Then
                segpnt = DirectCast(obj, cSegmentPoint)

                ' An axis point with negative X is stored on its mirror point, so the variable
                ' always targets the X >= 0 side.
                If segpnt.Parent Is Nothing Then
                    '   point on X-AXIS
                    If segpnt.Position.X >= 0 Then
                        var.TargetObject = segpnt
                    Else
                        var.TargetObject = GetMirrorPnt(segpnt)
                    End If
                Else
                    '   Normal pnt that have Cvx's parent = seg
                    seg = DirectCast(segpnt.Parent, cSegment)
                    efrSeg = seg
                    efrCrv_Mir = GetMirrorCurve(efrSeg)

                    ' Without a mirror curve, the mirror point returned by GetMirrorPnt is used as
                    ' the target for negative X.
                    If efrCrv_Mir Is Nothing Then
                        If segpnt.Position.X >= 0 Then
                            var.TargetObject = segpnt
                        Else
                            pnt = GetMirrorPnt(segpnt)
                            var.TargetObject = pnt
                        End If
                    Else
                        '   If it is a segment that have its mirror
                        If segpnt.Position.X >= 0 Then
                            var.TargetObject = segpnt
                        Else
                            ' Looks for the control point on the mirror curve at the same or
                            ' mirrored position; if several match the last one wins, and if none
                            ' match the loop assigns no target.
                            For Each segpnts As cSegmentPoint In efrCrv_Mir.GetCtrlPnt
                                If dist(segpnts.Position, segpnt.Position) >= 0.00001 _
                                    AndAlso dist(segpnts.Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) >= 0.00001 _
                                Then GoTo ContinueNextSeg

                                var.TargetObject = segpnts

ContinueNextSeg:
                            Next
                        End If
                    End If
                End If
            ElseIf TypeOf obj Is cSegment Then
                ' Curve variables go on the positive-side curve, or on obj itself when
                ' GetPositiveSideObject finds none.
                var.TargetObject = If(GetPositiveSideObject(obj), obj)
            End If

            var.VariableType = type
            var.Lowerlimit = lowerlimit
            var.Upperlimit = upperlimit
            var.Description = desc
            ' Collection.Add appends, so the pool keeps insertion order.
            mVariablePool.Add(var)

        Else
            '               2. if variable ==exist
            var.Lowerlimit = lowerlimit
            var.Upperlimit = upperlimit
        End If

        RaiseEvent VariableAdded(var)
    End Sub

    ''' <summary>
    ''' Removes at most one variable, the one GetVariable resolves from the same arguments.
    ''' </summary>
    Public Sub RemoveVariable(ByVal obj As Object, ByVal type As cVariableItem.VariableItem, Optional ByVal desc As String = "")
        Dim var As cVariableItem = GetVariable(obj, type, desc)
        Dim var_i As cVariableItem
        Dim i As Integer

        ' Collection indices start at 1; Exit For right after Remove keeps the loop from indexing
        ' past the shortened collection.
        For i = 1 To mVariablePool.Count
            var_i = CType(mVariablePool(i), cVariableItem)

            If var_i Is var Then
                mVariablePool.Remove(i)
                RaiseEvent VariableDeleted(var)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every variable that GetVariables reports for obj, raising VariableDeleted once per
    ''' removed item.
    ''' </summary>
    Public Sub RemoveVariable(ByVal obj As Object)
        Dim vars() As cVariableItem = GetVariables(obj)
        Dim i As Integer
        Dim j As Integer

        ' GetVariables returns Nothing for an empty pool or no match, so there is nothing to
        ' remove.
        If vars Is Nothing Then Exit Sub

        For i = 0 To UBound(vars)
            For j = 1 To Me.mVariablePool.Count
                If vars(i) Is mVariablePool(j) Then
                    mVariablePool.Remove(j)
                    RaiseEvent VariableDeleted(vars(i))
                    ' The For limit was fixed when the loop began, so j is pushed past it to leave
                    ' the inner loop. E.g. pool of 5, match at j=2: the count drops to 4, j
                    ' becomes 5, Next makes it 6 > 5 and the loop ends.
                    j = Me.mVariablePool.Count + 1
                End If
            Next
        Next
    End Sub

    ' Return the variable references of the given object
    Public Function GetVariables(ByVal obj As Object) As cVariableItem()

        ' An empty pool gives Nothing, not an empty array. Matching is done against the
        ' positive-side form of obj, where AddVariable stores variables.
        If Me.mVariablePool.Count = 0 Then Return Nothing

        Dim i As Integer = 0
        Dim tmp As Object

        Dim vars() As cVariableItem = Nothing

        ' get the positive part obj
        tmp = GetPositiveSideObject(obj)

        If TypeOf tmp Is cSegmentPoint Then
            For Each var As cVariableItem In mVariablePool
                If var.TargetObject Is tmp Then
                    ' ReDim Preserve grows the result by one slot per match.
                    ReDim Preserve vars(i)
                    vars(i) = var
                    i = i + 1
                End If
            Next
        ElseIf TypeOf tmp Is cSegment Then
            Dim seg As cSegment = CType(tmp, cSegment)
            ' For a curve, the result also includes variables on any of its points, found through
            ' the point's Parent.
            For Each var As cVariableItem In mVariablePool
                If var.TargetObject Is tmp Then
                    ReDim Preserve vars(i)
                    vars(i) = var
                    i = i + 1
                ElseIf TypeOf var.TargetObject Is cSegmentPoint Then
                    Dim pnt As cSegmentPoint = CType(var.TargetObject, cSegmentPoint)
                    If pnt.Parent Is tmp Then
                        ReDim Preserve vars(i)
                        vars(i) = var
                        i = i + 1
                    End If
                End If
            Next
        End If

        ' Nothing when no variable matched or when no positive-side object was found.
        Return vars
    End Function

    ' Return the converted object with the given object
    Private Function GetPositiveSideObject(ByVal inObj As Object) As Object
        '   Outputs=InObj: inObj mustbe cSegmentPoint or cSegment

        '   find between the inputObj or its mirror
        '       which is the Valid Variable to be optimized.
        If TypeOf inObj Is cSegmentPoint Then
            ' A point at X >= 0 is returned as is; a negative-X point is replaced by its
            ' counterpart at (-X, Y).
            Dim segpnt As cSegmentPoint = CType(inObj, cSegmentPoint)

            '   Must branch into 2 cases

            '   1. pnt on X-axis => Return immdihyly
            If segpnt.Parent Is Nothing Then
                ' An axis point with negative X maps to the point GetMirrorPnt returns.
                If segpnt.Position.X >= 0 Then Return inObj
                '   This Must find the Mirror of the pnt_Input

                Return GetMirrorPnt(CType(inObj, cSegmentPoint))
            End If

            If segpnt.Position.X >= 0 Then Return inObj
            '       If pnt on Other segment
            Dim efrCrv As cSegment = GetMirrorCurve(CType(segpnt.Parent, cSegment))
            ' With no mirror partner the curve is taken as symmetric, so the counterpart is
            ' searched on the curve itself.
            If efrCrv Is Nothing Then efrCrv = CType(segpnt.Parent, cSegment)

            ' Returns the first control point within 1e-5 of (-X, Y). E.g. (-3, 1) looks for (3,
            ' 1); if none is found control falls through to Return Nothing.
            For Each segpnt_i As cSegmentPoint In efrCrv.GetCtrlPnt
                If Me.dist(segpnt_i.Position, New PointF(-segpnt.Position.X, segpnt.Position.Y)) < 0.00001 Then
                    Return segpnt_i
                End If
            Next

        ElseIf TypeOf inObj Is cSegment Then
            Dim seg As cSegment = CType(inObj, cSegment)
            ' A curve that is its own mirror is already the positive side.
            If IsMirror(seg.StartSegPnt, seg.EndSegPnt) Then
                Return inObj
            Else
                ' Only when both ends have X >= 0 is the curve itself returned. E.g. ends (-2, 0)
                ' and (-1, 5) give the mirror curve, which can be Nothing.
                If seg.StartSegPnt.Position.X >= 0 AndAlso
                   seg.EndSegPnt.Position.X >= 0 Then Return inObj
                Return GetMirrorCurve(seg)
            End If
        End If
        Return Nothing
    End Function
#End Region

#Region "Others"

    Private Sub ctrlDrawer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Repainting the control also invalidates the canvas, so the drawing redraws with it.
        picCanvas.Invalidate()
    End Sub

    ' Set new value from the UI (by traditional setup way instead of variable way)
    Public Sub SetValue(ByVal obj As Object, ByVal type As cVariableItem.VariableItem, ByVal value As Single, Optional ByVal desc As String = "")
        ' Writes the value directly into geometry instead of through the variable pool, keeping
        ' mirrored points in step.
        If TypeOf obj Is cSegmentPoint Then
            Dim segpnt As cSegmentPoint = CType(obj, cSegmentPoint)
            ' An axis point and its mirror move together: X is negated and Y copied. E.g. PosX 2.5
            ' sets the mirror X to -2.5.
            If segpnt.Parent Is Nothing Then
                Dim mirrSeg As cSegmentPoint = GetMirrorPnt(segpnt)

                Select Case type
                    Case cVariableItem.VariableItem.PosX
                        segpnt.Position = New PointF(value, segpnt.Position.Y)
                        mirrSeg.Position = New PointF(-value, mirrSeg.Position.Y)
                    Case cVariableItem.VariableItem.PosY
                        segpnt.Position = New PointF(segpnt.Position.X, value)
                        mirrSeg.Position = New PointF(mirrSeg.Position.X, value)
                    Case Else
                End Select
            Else
                ' Points on curves update their mirror only when GetMirrorPnt returns one.
                Dim mirrCtrlPnt As cSegmentPoint = GetMirrorPnt(segpnt)
                Select Case type
                    Case cVariableItem.VariableItem.PosX
                        segpnt.Position = New PointF(value, segpnt.Position.Y)
                        If (Not mirrCtrlPnt Is Nothing) Then mirrCtrlPnt.Position = New PointF(-value, mirrCtrlPnt.Position.Y)
                    Case cVariableItem.VariableItem.PosY
                        segpnt.Position = New PointF(segpnt.Position.X, value)
                        If (Not mirrCtrlPnt Is Nothing) Then mirrCtrlPnt.Position = New PointF(mirrCtrlPnt.Position.X, value)
                    Case cVariableItem.VariableItem.SphereControlPointDistance
                        ' CType throws InvalidCastException if the parent segment is not a
                        ' cSpline.
                        Dim spline As cSpline = CType(segpnt.Parent, cSpline)
                        spline.SetControlPoint(segpnt, value)
                End Select
            End If

        ElseIf TypeOf obj Is cSegment Then
            ' Curve values are routed by type to cConic or cSphere setters; a cast fails if the
            ' segment is of another class, and other types change nothing.
            Select Case type
                Case cVariableItem.VariableItem.ConicConstant
                    Dim cn As cConic = CType(obj, cConic)
                    ' Setting the conic constant passes the current curvature back in unchanged,
                    ' and the next case does the reverse.
                    cn.SetCCandCV(value, cn.Curvature)
                Case cVariableItem.VariableItem.ConicCurvature
                    Dim cn As cConic = CType(obj, cConic)
                    cn.SetCCandCV(cn.ConicCostant, value)
                Case cVariableItem.VariableItem.SphereRadius
                    Dim sp As cSphere = CType(obj, cSphere)
                    sp.SetRadius(value)
            End Select
        End If

        ' Runs after every call, even when the type matched no case, so rays and listeners always
        ' see the latest geometry.
        ReTrace()
        RaiseObjectUpdateEvent(obj)
    End Sub

#End Region

#Region "Ray Tracing"
    Private Sub TraceAllRays()
        ' Each ray's RayHistory is replaced by a fresh trace of the current segments.
        For Each ray As c2DRay In mRayPool
            ray.RayHistory = TraceSingleRay(ray)
        Next
    End Sub

    ''' <summary>
    ''' Repeatedly traces the current ray against every segment, continues from the nearest hit's
    ''' outgoing ray, and stops when nothing further is hit or after more than 50 steps; a final
    ''' trace against mOBB may append one last ray.
    ''' </summary>
    Private Function TraceSingleRay(ByVal ray As c2DRay) As c2DRay()
        Dim TraceResult As Boolean = False
        Dim NoOfResult As Integer
        Dim RayResult() As c2DRay
        Dim RayDist() As Single
        Dim MinDistance As Single
        Dim MinIndex As Integer
        Dim CurrentRay As c2DRay = ray.Clone
        Dim CurrentSeg As cSegment
        Dim TraceCounter As Integer = 0

        Dim rayHis(0) As c2DRay
        rayHis(0) = ray.Clone

        '   Prepare raytrace object
        Dim tr As New c2DRaytrace
        tr.EnvironmentRI = mEnvRI
        While TraceResult = False
            RayResult = Nothing
            RayDist = Nothing
            ' 10^20 serves as a start value larger than any real hit distance.
            MinDistance = 10 ^ 20

            MinIndex = -1
            NoOfResult = 0
            For Each CurrentSeg In Me.mSeg
                tr.TargetObject = CurrentSeg
                tr.IncidentRay = CurrentRay
                tr.Trace()

                If tr.Result <> c2DRaytrace.TraceResults.NoIntersection Then
                    ReDim Preserve RayResult(NoOfResult)
                    ReDim Preserve RayDist(NoOfResult)
                    RayResult(NoOfResult) = tr.OutgoingRay.Clone

                    ' The distance runs from the current ray's origin to the outgoing ray's
                    ' origin, which is the hit point.
                    RayDist(NoOfResult) = Math.Sqrt((RayResult(NoOfResult).Origin.X - CurrentRay.Origin.X) ^ 2 + (RayResult(NoOfResult).Origin.Y - CurrentRay.Origin.Y) ^ 2)

                    ' Hits within 1e-5 are ignored so a ray leaving a surface is not caught again
                    ' at its own start point.
                    If RayDist(NoOfResult) < MinDistance And RayDist(NoOfResult) > (0.00001)
                        MinIndex = NoOfResult
                        MinDistance = RayDist(NoOfResult)
                    End If
                    NoOfResult += 1
                End If
            Next

            '	if have inter-pnt => set the shortest raypnt => Ray_in
            If NoOfResult > 0 AndAlso MinIndex >= 0 Then
                ' The nearest valid hit becomes the next incident ray and is appended to the
                ' history.
                CurrentRay = RayResult(MinIndex).Clone

                TraceCounter = TraceCounter + 1
                ReDim Preserve rayHis(TraceCounter)
                rayHis(TraceCounter) = CurrentRay.Clone
            Else
                TraceResult = True
            End If

            ' At most 51 bounces are recorded, so rayHis holds up to 52 rays before the
            ' bounding-box step.
            If TraceCounter > 50 Then TraceResult = True
        End While

        tr = New c2DRaytrace(mOBB, rayHis(UBound(rayHis)))
        tr.TargetObject = mOBB
        tr.IncidentRay = rayHis(UBound(rayHis))
        tr.Trace()

        If (tr.Result <> c2DRaytrace.TraceResults.NoIntersection) Then
            ' ReDim to Length grows the array by one. E.g. length 4 becomes indices 0..4, and
            ' Length - 1 = 4 is the new slot.
            ReDim Preserve rayHis(rayHis.Length)
            rayHis(rayHis.Length - 1) = tr.OutgoingRay.Clone
        End If

        Return rayHis
    End Function
#End Region

    ''' <summary>
    ''' Probes for the face of objnm under a ray aimed at the Ref1–Ref2 chord, then names it and
    ''' applies the curve's surface property; returns True only when a suffixed name was applied.
    ''' </summary>
    Private Function ApplyNameSurfaceProperty(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal Ref1 As PointF, ByVal Ref2 As PointF, ByRef Crv As cSegment, ByVal Name_Cnt As Integer, ByVal objnm As String, ByVal phi As Double, ByVal TotalSteps As Integer, Optional ByVal NeedLocal2GlobalT As Boolean = True) As Boolean
        '-----------
        'Using: This is only a subroutine for ApplyNameSurfaceProperty2Origin & ApplyNameSurfaceProperty2OPTRefPoint
        '		and these two subroutines make sure the ApplyNameSurfaceProperty() will be excuted 2 time at most
        'For more information: read the above two subroutines
        '-----------



        'Declaration

        'First we need to found a ray, and the ray source point might
        'be Ref1 or Ref2 or something between them.

        'Also the ray angle must be consider, and we have tried that if the ray direction is
        '	perpendicular to the seg norm that it will be failure in finding the ray direction
        '	so we modify the ray angle 

        'To simplify the initial guess of the surface posture, we always make the ray position
        '	close to Ref1/2 (try modify the diff parmt within this region)

        Dim Ray As New c2DRay
        Dim V1V2 As String = ""
        Dim bName_Changed As Boolean = False

        ' The probe offset doubles on each retry: 0.05, 0.1, then 0.2, giving three attempts at
        ' most.
        Dim Diff As Double = 0.05
        Dim StepResult As String

        Dim V1_V2 As MathTool.struPoint
        Dim V As MathTool.struPoint
        Dim j As Integer = 1

        Dim GlobalShift As Double

        If TotalSteps = 0 Then
            GlobalShift = 1
        Else
            ' Scales only the ray origin's X. E.g. TotalSteps = 4 gives sin(2π/8) ≈ 0.707;
            ' TotalSteps = 0 leaves X unscaled.
            GlobalShift = Math.Sin((TotalSteps - 2) * Math.PI / 2 / TotalSteps)
        End If


        '   Control expanded loop

        While (True)
            V1_V2 = New struPoint(Ref2.X - Ref1.X, Ref2.Y - Ref1.Y)
            V = V1_V2.Rotate(90)
            ' The origin is the chord midpoint pushed out along V, the chord direction rotated by
            ' 90°, and the ray points back along -V so it crosses the chord.
            Ray.Origin = New struPoint((Ref1.X + Ref2.X) / 2, (Ref1.Y + Ref2.Y) / 2) + Diff * V
            Ray.Direction = -1.0 * V
            Dim Ray2 As c2DRay = Ray
            ' Without conversion Ray2 is the local ray object itself.
            If NeedLocal2GlobalT Then Ray2 = Crv.ConvertLocalRayToGlobalRay(Ray)

            Dim Origin As MathTool.struVector
            Dim Direction As MathTool.struVector

            ' The 2D ray is lifted into 3D with drawing X as X, drawing Y as Z and Y = 0; for
            ' nonzero phi the origin and origin+direction are rotated about Z and their difference
            ' is the new direction.
            If phi <> 0 Then
                Origin = New MathTool.struVector(Ray2.Origin.X * GlobalShift, 0, Ray2.Origin.Y)

                Direction = New MathTool.struVector(Ray2.Direction.X, 0, Ray2.Direction.Y)

                Dim PT2 As MathTool.struVector = Origin + Direction
                Dim t As New MathTool.cTransformMatrix

                t.Rotate(phi, New struVector(0, 0, 1))
                Origin = Origin.Transform(t)
                PT2 = PT2.Transform(t)
                Direction = PT2 - Origin

                ' Positions are scaled by 10^mUnit, while the direction is sent unscaled.
                V1V2 = "(define ref (ray:get-ents (position " & Subroutines._CStr(Origin.X * (10 ^ mUnit)) & " " & Subroutines._CStr(Origin.Y * (10 ^ mUnit)) & " " & Subroutines._CStr(Origin.Z * (10 ^ mUnit)) & ") (gvector " & Subroutines._CStr(Direction.X) & " " & Subroutines._CStr(Direction.Y) & " " & Subroutines._CStr(Direction.Z) & ") 0.01 /FACE/ (entity:get-by-name /" & objnm & "/)))"
            Else
                V1V2 = "(define ref (ray:get-ents (position " & Subroutines._CStr(Ray2.Origin.X * GlobalShift * (10 ^ mUnit)) & " " & "0 " & Subroutines._CStr(Ray2.Origin.Y * (10 ^ mUnit)) & ") (gvector " & Subroutines._CStr(Ray2.Direction.X) & " 0 " & Subroutines._CStr(Ray2.Direction.Y) & ") 0.01 /FACE/ (entity:get-by-name /" & objnm & "/)))"
            End If

            ' Each '/' becomes a double quote before the command is sent.
            V1V2 = Replace(V1V2, "/", """")
            DDE.SendCommand(V1V2)

            V1V2 = "(length ref)"
            ' The reply is parsed as the number of faces hit; a non-numeric reply makes
            ' Int32.Parse throw.
            StepResult = DDE.SendCommand(V1V2)


            If Int32.Parse(StepResult) <> 0 Then
                'Set this name to this surface, Beware the intersection surface
                '   may changed

                If Crv.Name <> "" Then
                    '   We must be more careful in change setpting:
                    '   Because, when we apply the name surface ~ change the current object name
                    '   Zamition will create new trace connect and therefore delete the current connect
                    '   this will make the seg-connect between Code & zemax mismatch!!!
                    If Name_Cnt = -1 Then
                        ' With Name_Cnt = -1 the curve's name is applied to the first face hit
                        ' without checking its current name.
                        V1V2 = "(property:apply-name (car ref) /" & Crv.Name & "/)"
                    Else
                        V1V2 = "(entity:get-name (car ref))"
                        StepResult = DDE.SendCommand(V1V2)
                        ' InStr returns 0 when the current name does not contain Crv.Name. E.g.
                        ' curve "Lens1" with Name_Cnt 2 is applied as "Lens1-2".
                        If InStr(StepResult, Crv.Name) = 0 Then
                            V1V2 = "(property:apply-name (car ref) /" & Crv.Name & "-" & Name_Cnt.ToString & "/)"
                            bName_Changed = True
                        End If
                    End If
                    V1V2 = Replace(V1V2, "/", """")
                    DDE.SendCommand(V1V2)
                End If

                ' With no surface property set, the loop ends once the name is handled.
                If Crv.SurfPropProperty = "" OrElse Crv.SurfPropProperty = "<None>" Then Exit While

                V1V2 = "(property:apply-surface (car ref) (list /" & Crv.SurfPropProperty & "/ /" & Crv.SurfPropCatalog & "/))"
                V1V2 = Replace(V1V2, "/", """")
                DDE.SendCommand(V1V2)
                Exit While
            End If

            ' After the third attempt the loop gives up, leaving the face unnamed and unchanged.
            If (j >= 3) Then Exit While

            '   Prepare Next step
            Diff *= 2
            j = j + 1
        End While

        ' False when no face was hit, when Name_Cnt is -1, or when the face already carried the
        ' curve's name.
        Return bName_Changed
    End Function

End Class
