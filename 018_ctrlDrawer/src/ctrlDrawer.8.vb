' Keeps a pool of pickup items that tie segment points or segments to a pickup expression, selects
' the item being edited from its display name, and draws preview fans and arrays of rays. It also
' declares the control's enums and event delegates, and the cVariableItem class, which maps a
' variable type onto one property of its target object and converts itself to and from a
' line-based text form. AddPickup and RemovePickup maintain mPickupPool, and UpdatePickupSegPnts
' then re-evaluates every entry, copying each updated point to its mirror at the negated X. The
' editing methods share mSeg, mSegPnt, mRayPool and mEditingItem, and raise SegmentSelected or
' RaySelected after changing the selection.
#Region "Imports"

Imports MathTool.cMathTool
Imports MathTool.cTriangle
Imports MathTool.cCircle
Imports MathTool.cConic
Imports MathTool.cConicArray
Imports MathTool.cParameter
Imports ctrlDrawer.cSegment
Imports MathTool.cEllipse
Imports MathTool.cSphere
Imports System.Drawing.Drawing2D

#End Region

Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Pickup Management"
    ' It seems that it is simpler to implement the segment pickup system on the drawer
    ' rather than put it in the individual segment.
    ' Because of that, segments now only register a pickup source or destination on the
    ' pickup data unit in the drawer. The drawer checks whether the value is changed
    ' and sets the new value for any destinations.

    Public Enum RotationAxis As Integer
        XAxis = 0
        YAxis = 1
        ZAxis = 2
    End Enum

    ''' <summary>
    ''' Numbered in the order +Y, +X, -Y, -X, so adding 2 modulo 4 gives the opposite direction:
    ''' PosX (1) + 2 = NegX (3).
    ''' </summary>
    Public Enum ScreenDirs As Integer
        PosY = 0
        PosX = 1
        NegY = 2
        NegX = 3
    End Enum

    ''' <summary>
    ''' The pool is indexed from 1. The first existing item with the same target (by reference) and
    ''' type is dropped before the new one is added, so re-registering replaces the pickup rather
    ''' than adding a second one.
    ''' </summary>
    Public Sub AddPickup(ByVal obj As Object, ByVal type As cPickupItem.Types, ByVal pickupeq As String)
        Dim i As Integer
        Dim p As cPickupItem
        For i = 1 To mPickupPool.Count
            p = mPickupPool.Item(i)
            If p.Target Is obj AndAlso p.Type = type Then
                ' Removing while looping is only safe because Exit For follows at once; continuing
                ' would skip an item and run past the shrunken Count.
                mPickupPool.Remove(i)
                Exit For
            End If
        Next
        ' The new item is built over the current segment and point collections and appended at the
        ' end, so a replaced pickup moves to the back of the evaluation order.
        p = New cPickupItem(obj, type, pickupeq, mSeg, mSegPnt)
        mPickupPool.Add(p)
    End Sub

    ''' <summary>
    ''' Removes only the first item matching both target and type; if nothing matches, the pool is
    ''' left unchanged.
    ''' </summary>
    Public Sub RemovePickup(ByVal obj As Object, ByVal type As cPickupItem.Types)
        For i As Integer = 1 To mPickupPool.Count
            With CType(mPickupPool.Item(i), cPickupItem)
                If .Target Is obj AndAlso .Type = type Then
                    mPickupPool.Remove(i)
                    Exit For
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Items are updated in pool order, so a pickup that reads a value written by a later item sees
    ''' the old value until the next call.
    ''' </summary>
    Private Sub UpdatePickupSegPnts()
        Dim p As cPickupItem
        For Each p In mPickupPool
            If TypeOf (p.Target) Is cSegmentPoint Then
                ' The mirror is looked up before Update moves the point, and it is then placed at
                ' the negated X. For example, a target updated to (3, 5) puts its mirror at (-3,
                ' 5).
                Dim TarMpnt As cSegmentPoint = GetMirrorPnt(CType(p.Target, cSegmentPoint))
                p.Update()
                If TarMpnt IsNot Nothing Then
                    TarMpnt.Position = New PointF(-p.Target.Position.X, p.Target.Position.Y)
                End If
            ElseIf TypeOf (p.Target) Is cSegment Then
                ' Segment targets are updated without any mirroring, and targets of any other type
                ' are skipped.
                p.Update()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Test whether a segment point is a pick up point or not.
    ''' </summary>
    Public Function IsPickUpPoint(ByVal pnt As cSegmentPoint) As Boolean
        For Each p As cPickupItem In mPickupPool
            If p.Target Is pnt Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Unlike the overload above, this one also requires the pickup type to match, so a point with
    ''' only a different kind of pickup returns False.
    ''' </summary>
    Public Function IsPickUpPoint(ByVal pnt As cSegmentPoint, ByVal type As cPickupItem.Types) As Boolean
        For Each p As cPickupItem In mPickupPool
            If p.Target Is pnt AndAlso p.Type = type Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A throwaway parser over the current segments and points evaluates the string and discards
    ''' the result. Any exception counts as invalid, so validity means evaluable against the model
    ''' as it is now.
    ''' </summary>
    Public Function IsPickupStringValid(ByVal PickupString As String) As Boolean
        Dim p As New cPickupParser(mSeg, mSegPnt)
        Try
            p.Evaluate(PickupString)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Public Sub ChangeEditingItem(ByVal ItemName As String)
        ' Order of tests matters: "Segment point" and "Control point" names both contain
        ' "Segment", so the plain segment case must come last. Integer.Parse is not guarded, so a
        ' malformed number throws to the caller. If no item matches, the selection is unchanged
        ' and no event is raised.
        If InStr(ItemName, "Segment point") > 0 Then
            ' Mid is 1-based, so starting at 15 skips "Segment point " (14 characters); "Segment
            ' point 7" gives ID 7. Only top-level points (no Parent) are searched.
            Dim segpntID As Integer = Integer.Parse(Mid(ItemName, 15))
            For Each segpnt As cSegmentPoint In mSegPnt
                If segpnt.Parent Is Nothing Then
                    If segpnt.ID = segpntID Then
                        mEditingItem = segpnt
                        picCanvas.Invalidate()
                        RaiseEvent SegmentSelected(segpnt)
                        Exit Sub
                    End If
                End If
            Next
        ElseIf InStr(ItemName, "Control point") > 0 Then
            Dim CurLoc As Integer = InStr(ItemName, "Segment")
            Dim SegID As Integer = Integer.Parse(Mid(ItemName, CurLoc + 8))
            ' The point ID starts at character 15, after "Control point ". Its length CurLoc - 18
            ' assumes exactly three characters between the ID and "Segment". For example, with the
            ' ID "3" at position 15 and "Segment" at 19, the length is 1. The segment ID starts 8
            ' characters after "Segment".
            Dim SegPntID As Integer = Integer.Parse(Mid(ItemName, 15, CurLoc - 18))
            For Each seg As cSegment In mSeg
                For Each segpnt As cSegmentPoint In seg.GetCtrlPnt()
                    If Not segpnt.Parent Is Nothing Then
                        Dim parentSeg As cSegment = segpnt.Parent
                        If parentSeg.ID = SegID AndAlso segpnt.ID = SegPntID Then
                            mEditingItem = segpnt
                            picCanvas.Invalidate()
                            RaiseEvent SegmentSelected(segpnt)
                            Exit Sub
                        End If
                    End If
                Next
            Next
        ElseIf InStr(ItemName, "Segment") > 0 Then
            ' Starting at 9 skips "Segment " (8 characters), so "Segment 12" selects segment 12.
            Dim SegID As Integer = Integer.Parse(Mid(ItemName, 9))
            For Each seg As cSegment In mSeg
                If seg.ID = SegID Then
                    mEditingItem = seg
                    picCanvas.Invalidate()
                    RaiseEvent SegmentSelected(seg)
                    Exit Sub
                End If
            Next


        ElseIf InStr(ItemName, "Ray") > 0 Then
            ' Starting at 5 skips "Ray " (4 characters), and the match is searched in mRayPool
            ' rather than in the segments.
            Dim RayID As Integer = Integer.Parse(Mid(ItemName, 5))
            For Each ray As c2DRay In mRayPool
                If ray.ID = RayID Then
                    mEditingItem = ray
                    picCanvas.Invalidate()
                    RaiseEvent RaySelected(ray)
                    Exit Sub
                End If
            Next

        End If

    End Sub

#End Region

#Region "Child events"

    ''' <summary>
    ''' Reacts only to top-level segment points. For each sphere or ellipse whose start or end is
    ''' that point or its mirror, StartSegPnt is assigned to itself. This re-runs the property
    ''' setter with the same point, which is the only action taken for a matched shape.
    ''' </summary>
    Private Sub ctrlDrawer_ValueChanged(ByVal sender As Object) Handles Me.ValueChanged
        If TypeOf sender Is cSegmentPoint Then
            Dim segpnt As cSegmentPoint = CType(sender, cSegmentPoint)
            If segpnt.Parent Is Nothing Then
                Dim mirrorpnt As cSegmentPoint = GetMirrorPnt(segpnt)
                For Each seg As cSegment In mSeg
                    If TypeOf seg Is cSphere Then
                        If seg.StartSegPnt Is segpnt OrElse seg.EndSegPnt Is segpnt Then
                            seg.StartSegPnt = seg.StartSegPnt
                        ElseIf seg.StartSegPnt Is mirrorpnt OrElse seg.EndSegPnt Is mirrorpnt Then
                            seg.StartSegPnt = seg.StartSegPnt
                        End If
                    ElseIf TypeOf seg Is cEllipse Then
                        If seg.StartSegPnt Is segpnt OrElse seg.EndSegPnt Is segpnt Then
                            seg.StartSegPnt = seg.StartSegPnt
                        ElseIf seg.StartSegPnt Is mirrorpnt OrElse seg.EndSegPnt Is mirrorpnt Then
                            seg.StartSegPnt = seg.StartSegPnt
                        End If
                    End If

                Next
            End If
        End If
    End Sub



#End Region


#Region "Public interface"


    ''' <summary>
    ''' Linear scan that returns the first segment with the ID, or Nothing if there is none.
    ''' </summary>
    Public Function GetSegByID(ByVal segID As Integer) As cSegment
        For Each seg As cSegment In mSeg
            If seg.ID = segID Then Return seg
        Next
        Return Nothing
    End Function

    Public Enum InterfaceModes As Integer
        EditSeg = 0
        EditObj = 1
        RayAdder = 2
        Optimizing = 3
        EditBitmap = 4
    End Enum

    ''' <summary>
    ''' With MirrorCheck on and a mirror found, the mirror is set from the point's stored position
    ''' after assignment, so it follows whatever the setter kept. A new position of (2, 4) puts the
    ''' mirror at (-2, 4). Top-level points and control points are handled the same way.
    ''' </summary>
    Public Sub ChangeSegmentPointPosition(ByVal segpnt As cSegmentPoint, ByVal newpos As PointF, Optional ByVal MirrorCheck As Boolean = True)
        If segpnt.Parent Is Nothing Then
            If MirrorCheck Then
                Dim MirrorPnt As cSegmentPoint = GetMirrorPnt(segpnt)
                If MirrorPnt IsNot Nothing Then
                    segpnt.Position = newpos
                    MirrorPnt.Position = New PointF(segpnt.Position.X * -1, segpnt.Position.Y)
                Else
                    segpnt.Position = newpos
                End If
            Else
                segpnt.Position = newpos
            End If
        Else

            Dim seg As cSegment = CType(segpnt.Parent, cSegment)
            If MirrorCheck Then
                'Try double-adding mirrorpoints of control points
                Dim MirrorPnt As cSegmentPoint = GetMirrorPnt(segpnt)
                If MirrorPnt IsNot Nothing Then
                    segpnt.Position = newpos
                    MirrorPnt.Position = New PointF(segpnt.Position.X * -1, segpnt.Position.Y)
                Else
                    segpnt.Position = newpos
                End If

            Else
                segpnt.Position = newpos
            End If
        End If
    End Sub

    ''' <summary>
    ''' The upper bound is Count + 1, which gives Count + 2 slots: start at 0, end at 1, and control
    ''' points from 2 on, read from the 1-based control point collection. With 3 control points the
    ''' array has 5 entries, and control point 3 lands at index 4.
    ''' </summary>
    Private Function GetAllPntInSegment(ByVal seg As cSegment) As cSegmentPoint()
        Dim parray(1 + seg.GetCtrlPnt.Count + 1 - 1) As cSegmentPoint
        parray(0) = seg.StartSegPnt
        parray(1) = seg.EndSegPnt
        For i As Integer = 1 To seg.GetCtrlPnt.Count
            parray(i + 1) = seg.GetCtrlPnt.Item(i)
        Next
        Return parray
    End Function

    ''' <summary>
    ''' Matches by reference against the current editing item and re-raises SegmentSelected so
    ''' listeners refresh it. Changes to any other object raise nothing.
    ''' </summary>
    Public Sub RaiseObjectUpdateEvent(ByVal ChangedOBJ As Object)
        If ChangedOBJ Is mEditingItem Then
            RaiseEvent SegmentSelected(mEditingItem)
        End If
    End Sub


#End Region

#Region "Ray drawing"

    ''' <summary>
    ''' SetRayFan fills mRayFanEndPoint, and a False result means nothing is drawn. Each ray runs
    ''' from OriginalPnt to its end point and gets an arrow head of size 5. Every exception is
    ''' swallowed, so a bad preview leaves painting to carry on.
    ''' </summary>
    Private Sub DrawRayFan(ByVal g As Graphics, ByVal StartPnt As Point, ByVal LastPnt As Point, ByVal OriginalPnt As Point)
        Dim i As Integer
        Try
            If Not SetRayFan(StartPnt, LastPnt, OriginalPnt) Then
                Exit Sub
            End If
            For i = 0 To UBound(mRayFanEndPoint)
                Using fanPen As New Pen(mRayFanColor)
                    g.DrawLine(fanPen, OriginalPnt, mRayFanEndPoint(i))
                    DrawArrow(g, OriginalPnt, mRayFanEndPoint(i), fanPen, 5)
                End Using
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The start and end arrays are read with the same index up to the start array's bound, so
    ''' mRayArrayEndPoint must hold at least as many points as mRayArrayStartPoint.
    ''' </summary>
    Private Sub DrawRayArray(ByVal g As Graphics, ByVal StartPnt As Point, ByVal LastPnt As Point, ByVal OriginalPnt As Point)
        Dim i As Integer
        Try
            If Not SetRayArray(StartPnt, LastPnt, OriginalPnt) Then
                Exit Sub
            End If
            For i = 0 To UBound(mRayArrayStartPoint)
                Using arrayPen As New Pen(mRayArrayColor)
                    g.DrawLine(arrayPen, mRayArrayStartPoint(i), mRayArrayEndPoint(i))
                    DrawArrow(g, mRayArrayStartPoint(i), mRayArrayEndPoint(i), arrayPen, 5)
                End Using
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Delegates / Events"

    Public Delegate Sub ObjectSelectedEventHandler(ByVal sender As cObjectInfo)

    Public Delegate Sub SegmentSelectedEventHandler(ByVal sender As Object)

    Public Delegate Sub SegmentPointAddedEventHandler(ByVal sender As cSegmentPoint)

    Public Delegate Sub SegmentPointDeletedEventHandler()

    Public Delegate Sub ControlPointAddedEventHandler(ByVal sender As cSegmentPoint)

    Public Delegate Sub ControlPointDeletedEventHandler()

    Public Delegate Sub ObjectAddedEventHandler()

    Public Delegate Sub ObjectDeletedEventHandler()

    Public Delegate Sub VariableAddedEventHandler(ByVal sender As cVariableItem)

    Public Delegate Sub VariableDeletedEventHandler(ByVal sender As cVariableItem)

    Public Delegate Sub ValueChangedEventHandler(ByVal sender As Object)

    Public Delegate Sub RayAddedEventHandler(ByVal sender As Object, ByVal newray As c2DRay)

    Public Delegate Sub RayDeletedEventHandler()

    Public Delegate Sub RaySelectedEventHandler(ByVal sender As c2DRay)

    Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal Xpos As Single, ByVal Ypos As Single)

    Public Delegate Sub MouseDblClickOnObjectEventHandler(ByVal sender As Object, ByVal Xpos As Single, ByVal Ypos As Single)

    Public Delegate Sub BMLayerAddedEventHandler(ByVal sender As cBitmapLayer)

    Public Delegate Sub BMLayerValueChangedEventHandler(ByVal sender As cSegmentPoint)

    Public Delegate Sub BMLayerCtrlPointSelectedEventHandler(ByVal sender As cSegmentPoint)


#End Region

End Class

#Region "Variable Control"
    Partial Public Class cVariableItem

        ''' <summary>
        ''' Names from this enum are the text accepted by GetVarTypeID and returned by GetTypeName,
        ''' so renaming a member changes those strings. ToString writes the numeric value instead.
        ''' </summary>
        Public Enum VariableItem As Integer
            None = 0
            PosX = 1
            PosY = 2
            Value = 3
            CurveType = 4
            Reflector = 5
            Fresnelized = 6
            FresnelType = 7
            Fringe = 8
            PrismNum = 9
            MinorSegNum = 10
            FresnelizingMethod = 11
            FresnelHeight = 12
            Name = 13
            SurfPropCatalog = 14
            SurfProperty = 15
            UserDefinedVariable = 16
            SphereControlPointDistance = 17
            Faceted = 18
            FacetizingMethod = 19
            FacetSegNum = 20
            SphereRadius = 21
            EllipseRadiusX = 22
            EllipseRadiusY = 23
            ConicConstant = 24
            ConicCurvature = 25
        End Enum

        ''' <summary>
        ''' Holds a segment point, segment, sphere or conic depending on the type. After
        ''' StringToObject it holds the raw text of the Target line, for example "4/2", and the
        ''' position getters then return 0.
        ''' </summary>
        Private mObj As Object
        Private mVariableType As VariableItem = VariableItem.None
        ''' <summary>
        ''' When both limits are 0, the Value setter skips clamping entirely.
        ''' </summary>
        Private mUpperlimit As Single = 0.0F
        Private mLowerlimit As Single = 0.0F
        Private mDescription As String = ""
        Private mInitValue As Object

        Public Property InitValue() As Object
            Get
                Return mInitValue
            End Get
            Set(ByVal value As Object)
                mInitValue = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Property TargetObject() As Object
            Get
                Return mObj
            End Get
            Set(ByVal value As Object)
                mObj = value
            End Set
        End Property

        Public Property VariableType() As VariableItem
            Get
                Return mVariableType
            End Get
            Set(ByVal value As VariableItem)
                mVariableType = value
            End Set
        End Property


        Public Delegate Function ProcRealPosToDrawPos(ByVal realPos As PointF) As Point
        Private ConvertRealPostoDrawPos As ProcRealPosToDrawPos


        ''' <summary>
        ''' Types without a case here, such as CurveType or Fresnelized, fall out of the Select and
        ''' return the Single default of 0. The same happens when a radius or conic target has the
        ''' wrong type.
        ''' </summary>
        Public Property Value() As Single
            Get
                Select Case mVariableType
                    Case VariableItem.None
                        Return 0.0!

                    Case VariableItem.PosX
                        If TypeOf (mObj) Is cSegmentPoint Then
                            Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                            Return segPnt.Position.X
                        Else
                            Return 0.0F
                        End If

                    Case VariableItem.PosY
                        If TypeOf (mObj) Is cSegmentPoint Then
                            Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                            Return segPnt.Position.Y
                        Else
                            Return 0.0F
                        End If

                    Case VariableItem.Value
                        Return 0.0F

                    Case VariableItem.UserDefinedVariable
                        Return CType(mdblValue, Single)

                    Case VariableItem.SphereControlPointDistance
                        ' Cast without a type check: the target must be a segment point whose
                        ' parent is a cSpline, or an InvalidCastException is thrown.
                        Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                        Dim seg As cSpline = CType(segPnt.Parent, cSpline)
                        Return CType(seg.GetControlPointDistance(segPnt), Single)

                    Case VariableItem.SphereRadius
                        If TypeOf (mObj) Is cSphere Then
                            Dim sphere As cSphere = CType(mObj, cSphere)
                            Dim para As cParameter
                            ' The radius is the parameter at Item(2 - 1) of the sphere's parameter
                            ' list, while the conic constant and curvature use Item(2 - 1) and
                            ' Item(3 - 1).
                            para = CType(sphere.GetParameters().Item(2 - 1), cParameter)
                            Return para.GetValue
                        End If

                    Case VariableItem.ConicConstant
                        If TypeOf (mObj) Is cConic Then
                            Dim MathConic As cConic = CType(mObj, cConic)
                            Dim CC As cParameter
                            CC = MathConic.GetParameters().Item(2 - 1)
                            Return CC.GetValue
                        End If


                    Case VariableItem.ConicCurvature
                        If TypeOf (mObj) Is cConic Then
                            Dim MathConic As cConic = CType(mObj, cConic)
                            Dim CV As cParameter
                            CV = MathConic.GetParameters().Item(3 - 1)
                            Return CV.GetValue
                        End If

                End Select
            End Get
            Set(ByVal value As Single)
                Select Case mVariableType
                    Case VariableItem.None

                    Case VariableItem.PosX

                        ' Clamping applies as soon as either limit is nonzero. With upper 10 and
                        ' lower -10, a value of 12 becomes 10. With upper 5 and lower left at 0, a
                        ' value of -3 becomes 0.
                        If mUpperlimit = 0 And mLowerlimit = 0 Then
                            'Don't check up and lower limit
                        Else
                            If value > mUpperlimit Then
                                value = mUpperlimit
                            ElseIf value < mLowerlimit Then
                                value = mLowerlimit
                            End If
                        End If

                        ' If the target is not a segment point, the clamped value is dropped.
                        If TypeOf (mObj) Is cSegmentPoint Then
                            Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                            segPnt.Position = New PointF(value, segPnt.Position.Y)
                        Else

                        End If

                    Case VariableItem.PosY
                        If mUpperlimit = 0 And mLowerlimit = 0 Then
                            'Don't check up and lower limit
                        Else
                            If value > mUpperlimit Then
                                value = mUpperlimit
                            ElseIf value < mLowerlimit Then
                                value = mLowerlimit
                            End If
                        End If

                        If TypeOf (mObj) Is cSegmentPoint Then
                            Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                            segPnt.Position = New PointF(segPnt.Position.X, value)
                        Else

                        End If

                    Case VariableItem.Value

                    Case VariableItem.UserDefinedVariable
                        mdblValue = value

                    Case VariableItem.SphereControlPointDistance
                        Dim segPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                        Dim seg As cSpline = CType(segPnt.Parent, cSpline)
                        ' The distance is handed to the parent spline, which positions the control
                        ' point; the limits are not applied here.
                        seg.SetControlPoint(segPnt, value)

                    Case VariableItem.SphereRadius
                        Dim sphere As cSphere = CType(mObj, cSphere)
                        ' Unlike the getter, this has no type check, so a non-sphere target
                        ' throws.
                        sphere.SetRadius(value)


                    Case VariableItem.ConicConstant
                        Dim MathConic As cConic = CType(mObj, cConic)
                        ' Constant and curvature are always set together, so each case passes the
                        ' other's current value to keep it unchanged.
                        MathConic.SetCCandCV(value, MathConic.Curvature)


                    Case VariableItem.ConicCurvature
                        Dim MathConic As cConic = CType(mObj, cConic)
                        MathConic.SetCCandCV(MathConic.ConicCostant, value)
                End Select
            End Set
        End Property

        Public Property Upperlimit() As Single
            Get
                Return mUpperlimit
            End Get
            Set(ByVal Value As Single)
                mUpperlimit = Value
            End Set
        End Property

        Public Property Lowerlimit() As Single
            Get
                Return mLowerlimit
            End Get
            Set(ByVal Value As Single)
                mLowerlimit = Value
            End Set
        End Property

        ''' <summary>
        ''' Backing store for UserDefinedVariable only. It is held as Double but read back through
        ''' Value as Single, so precision beyond Single is lost there, while ToString writes the
        ''' Double.
        ''' </summary>
        Private mdblValue As Double = 0
        ''' <summary>
        ''' Enum.GetNames orders names by value, which here matches declaration order from None (0)
        ''' to ConicCurvature (25).
        ''' </summary>
        Public Shared Function GetAllVarTypes() As String()
            Return System.Enum.GetNames(GetType(VariableItem))
        End Function

        ''' <summary>
        ''' Case-insensitive lookup that relies on GetNames and GetValues listing members in the
        ''' same order. "sphereradius" gives 21, and an unknown name gives -1.
        ''' </summary>
        Public Shared Function GetVarTypeID(ByVal TypeName As String) As Int32
            Dim strNames() As String = GetAllVarTypes()
            Dim intIDs() As Int32 = CType([Enum].GetValues(GetType(VariableItem)), Int32())
            For i As Integer = 0 To strNames.Length - 1
                If LCase(TypeName) = LCase(strNames(i)) Then
                    Return intIDs(i)
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Reverse of GetVarTypeID: an ID outside 0 to 25, such as 99, gives an empty string.
        ''' </summary>
        Public Shared Function GetTypeName(ByVal ID As Int32) As String
            Dim strNames() As String = GetAllVarTypes()
            Dim intIDs() As Int32 = CType([Enum].GetValues(GetType(VariableItem)), Int32())
            For i As Integer = 0 To strNames.Length - 1
                If ID = intIDs(i) Then
                    Return strNames(i)
                End If
            Next
            Return ""
        End Function

        Public Function ToString() As String
            Dim str As String = ""
            Dim LineFeed As String = vbNewLine

            str = "[cVariable]" & LineFeed

            ' Target is written as the point ID for a top-level point, as "segmentID/pointID" for
            ' a control point, and as "(segment)" plus the ID for a segment. Any other target gets
            ' no Target line.
            If TypeOf (mObj) Is cSegmentPoint Then
                Dim SegPnt As cSegmentPoint = CType(mObj, cSegmentPoint)
                str = str & "Target:"
                If SegPnt.Parent Is Nothing Then
                    str = str & SegPnt.ID.ToString & LineFeed
                Else
                    Dim seg As cSegment = CType(SegPnt.Parent, cSegment)
                    str = str & seg.ID.ToString & "/" & SegPnt.ID.ToString & LineFeed
                End If

            ElseIf TypeOf (mObj) Is cSegment Then
                Dim seg As cSegment = CType(mObj, cSegment)
                str = str & "Target:(segment)" & seg.ID.ToString & LineFeed

            End If

            ' Concatenating the enum writes its number, for example "Type:21", which is the form
            ' StringToObject can convert back.
            str = str & "Type:" & mVariableType & LineFeed
            If mVariableType = VariableItem.UserDefinedVariable Then
                str = str & "Value:" & _CStr(mdblValue) & LineFeed
            End If
            str = str & "UpperLimit:" & _CStr(mUpperlimit) & LineFeed
            str = str & "LowerLimit:" & _CStr(mLowerlimit) & LineFeed
            str = str & "Description:" & mDescription & LineFeed

            Return str
        End Function

        ''' <summary>
        ''' Carriage returns are removed and the text is split on line feeds, and the first line
        ''' must be exactly "[cVariable]". The trailing newline from ToString leaves an empty last
        ''' line, which matches no key and is ignored.
        ''' </summary>
        Public Shared Function StringToObject(ByVal str As String) As cVariableItem
            str = str.Replace(vbCr, "")
            Dim lines() As String = str.Split(vbLf)
            If lines Is Nothing Then Return Nothing
            If lines(0) <> "[cVariable]" Then Return Nothing

            Dim vari As New cVariableItem
            Dim words() As String

            For lineID As Integer = 1 To UBound(lines)
                ' Splitting at the first colon only keeps later colons in the value, so
                ' "Description:a:b" restores "a:b". Keys are compared case-insensitively, and
                ' unknown keys are ignored.
                words = lines(lineID).Split(New Char() {":"c}, 2)
                Select Case LCase(words(0))
                    Case "target"
                        vari.TargetObject = words(1)
                    Case "type"
                        ' The text is converted as a number, so the Type line must hold the
                        ' numeric value rather than the member name.
                        vari.VariableType = CType(words(1), cVariableItem.VariableItem)
                    Case "upperlimit"
                        vari.Upperlimit = _CSng(words(1))
                    Case "lowerlimit"
                        vari.Lowerlimit = _CSng(words(1))
                    Case "description"
                        vari.Description = words(1)
                    Case "value"
                        ' Applied through the Value setter, so it only takes effect when a Type
                        ' line of UserDefinedVariable came earlier. ToString writes Type before
                        ' Value for this reason.
                        vari.Value = CType(_CDbl(words(1)), Single)
                End Select
            Next

            Return vari

        End Function
    End Class

#End Region
