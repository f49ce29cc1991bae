' Handles mouse presses and painting on the drawing canvas, converts between screen pixels and
' model coordinates, and keeps segment points and control points mirror-symmetric across the Y
' axis while they are edited. mDrawTransformMatrix maps model space to the screen, and its inverse
' maps the screen back to the model. The split, delete and add handlers read mLastPos, which the
' mouse-down handler records, to place new points in model space. Every new point gets a partner
' with its X negated. The partners are linked by MirrorID or found again by matching reflected
' positions, so most edits are made on both sides.
Imports MathTool
Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Maps each recorded origin in the ray's history to pixel coordinates. Pnts is sized by
    ''' UBound, so the array has exactly as many entries as RayHistory.
    ''' </summary>
    Private Function ConvertRaytoDrawPos(ByVal ray As c2DRay) As Point()
        Dim Pnts(UBound(ray.RayHistory)) As Point

        For i As Integer = 0 To Pnts.Length - 1
            Dim rPnt As struPoint
            Dim dPntF As PointF
            Dim dPnt As Point

            rPnt = ray.RayHistory(i).Origin
            dPntF = New PointF(rPnt.X, ray.RayHistory(i).Origin.Y)
            dPnt = ConvertRealPosToMousePos(dPntF)

            Pnts(i) = dPnt
        Next

        Return Pnts
    End Function

    ''' <summary>
    ''' When an item is under the cursor, a right press opens that item's popup menu and any other
    ''' press selects it, and points and object info also start a move. On empty canvas the mode and
    ''' the cursor shape decide whether the press starts a ray, opens the canvas menu, pans or
    ''' zooms.
    ''' </summary>
    Private Sub picCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picCanvas.MouseDown
        If Not mMouseonItem Is Nothing Then
            ' This is recorded before any popup opens, so menu commands such as splitting a
            ' segment or adding a control point later place their new point at this right-click
            ' position.
            mLastPos = e.Location
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If TypeOf mMouseonItem Is cSegment Then
                    With CType(mMouseonItem, cSegment)
                        .ShowPopupMenu(picCanvas, e.Location)
                    End With
                ElseIf TypeOf mMouseonItem Is cSegmentPoint Then
                    With CType(mMouseonItem, cSegmentPoint)
                        .ShowPopupMenu(picCanvas, e.Location)
                    End With
                ElseIf TypeOf mMouseonItem Is cObjectInfo Then
                    With CType(mMouseonItem, cObjectInfo)
                        .ShowPopupMenu(picCanvas, e.Location)
                    End With
                ElseIf TypeOf mMouseonItem Is c2DRay Then
                    mRayPopupMenu.Show(picCanvas, e.Location)
                End If

            Else
                If TypeOf mMouseonItem Is cSegment Then
                    mEditingItem = mMouseonItem
                    RaiseEvent SegmentSelected(mMouseonItem)
                ElseIf TypeOf mMouseonItem Is cSegmentPoint And mInterfaceMode <> InterfaceModes.EditBitmap Then
                    mMoving = True
                    mMovingItem = mMouseonItem
                    mEditingItem = mMouseonItem
                    RaiseEvent SegmentSelected(mMouseonItem)
                ElseIf TypeOf mMouseonItem Is cObjectInfo Then
                    mEditingItem = mMouseonItem
                    ' mMoving is set here but mMovingItem is not, so the object being moved is
                    ' reached through mEditingItem.
                    mMoving = True
                    RaiseEvent ObjectSelected(mEditingItem)
                ElseIf TypeOf mMouseonItem Is c2DRay Then
                    mEditingItem = mMouseonItem
                    RaiseEvent RaySelected(mEditingItem)
                ElseIf TypeOf mMouseonItem Is cSegmentPoint And mInterfaceMode = InterfaceModes.EditBitmap Then
                    mEditingItem = mMouseonItem
                    mMoving = True
                    mMovingItem = mMouseonItem
                    RaiseEvent BMLayerCtrlPointSelected(mMouseonItem)
                End If

            End If

        Else
            ' A left press starts a new ray only in RayAdder mode and only when the Hand (pan) and
            ' Cross (zoom) cursors are inactive. mTransVec keeps the offset between the screen
            ' position and the control-relative position of the press.
            If mInterfaceMode = InterfaceModes.RayAdder And e.Button = Windows.Forms.MouseButtons.Left And Me.picCanvas.Cursor <> Cursors.Cross And Me.picCanvas.Cursor <> Cursors.Hand Then
                mRayStartPos = e.Location
                mTransVec = Control.MousePosition - e.Location
                mRayGenerating = True
                ' Leaving here skips the reset of mMoving and mLastPos below.
                Exit Sub

            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                If mInterfaceMode = InterfaceModes.EditBitmap Then
                    mBitmapPopupMenu.Show(Me, e.Location)
                Else
                    mPopupMenu.Show(Me, e.Location)
                End If
            End If

            ' The cursor shape acts as the mode flag: Hand begins panning, and Cross begins a zoom
            ' rectangle anchored at the press point.
            If Me.picCanvas.Cursor = Cursors.Hand Then
                mPanning = True
            End If

            If Me.picCanvas.Cursor = Cursors.Cross Then
                mZooming = True

                mZoomingStartPos = e.Location
            End If
            ' A press on empty canvas ends any item move and becomes the reference position for
            ' later drag deltas.
            mMoving = False
            mLastPos = e.Location

        End If
    End Sub

    ''' <summary>
    ''' Uses the triangle inequality: L1 + L2 equals L3 only for points on the segment, and grows as
    ''' the point moves away. For ends (0,0) and (4,0) and point (2,1), L1 = L2 ≈ 2.236, so the
    ''' excess is ≈ 0.472, and the result is True only if mScalingFactor exceeds that.
    ''' </summary>
    Private Function IsBetweenLine(ByVal LineEnd1 As struPoint, ByVal LineEnd2 As struPoint, ByVal Pnt As struPoint) As Boolean
        Dim L1 As Single
        Dim L2 As Single
        Dim L3 As Single
        L1 = struPoint.Length(Pnt - LineEnd1)
        L2 = struPoint.Length(Pnt - LineEnd2)
        L3 = struPoint.Length(LineEnd2 - LineEnd1)

        If (L1 + L2 - L3) < mScalingFactor Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the same triangle test as IsBetweenLine but with a fixed 0.00001 tolerance, so only
    ''' points practically on the segment pass.
    ''' </summary>
    Private Function IsOnLine(ByVal LineEnd1 As PointF, ByVal LineEnd2 As PointF, ByVal Pnt As PointF) As Boolean
        Dim L1 As Single
        Dim L2 As Single
        Dim L3 As Single
        Dim rend1 As struPoint
        Dim rend2 As struPoint
        Dim rPnt As struPoint

        rend1 = New struPoint(LineEnd1.X, LineEnd1.Y)
        rend2 = New struPoint(LineEnd2.X, LineEnd2.Y)
        rPnt = New struPoint(Pnt.X, Pnt.Y)
        L1 = struPoint.Length(rPnt - rend1)
        L2 = struPoint.Length(rPnt - rend2)
        L3 = struPoint.Length(rend2 - rend1)

        If (L1 + L2 - L3) < 0.00001 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The off-screen bitmap mCanvas is rebuilt by Draw except during a zoom drag. During the drag
    ''' the cached image is reused, and only the dashed rectangle on top changes.
    ''' </summary>
    Private Sub picCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picCanvas.Paint

        If Not mZooming Then
            Draw()
        End If


        ' Without a canvas bitmap the overlays below are not drawn either.
        If mCanvas Is Nothing Then
            Exit Sub
        Else
            e.Graphics.DrawImageUnscaled(mCanvas, New Point(0, 0))
        End If

        If mZooming Then
            With e.Graphics
                Dim mPen As Pen

                mPen = New Pen(Color.Red)
                mPen.DashStyle = Drawing2D.DashStyle.Dash
                ' The rectangle spans from the press point to mLastPos, so its size follows the
                ' current drag position.
                .DrawRectangle(mPen, mZoomingStartPos.X, mZoomingStartPos.Y, mLastPos.X - mZoomingStartPos.X, mLastPos.Y - mZoomingStartPos.Y)
                mPen.Dispose()
            End With
        End If


        ' Boundaries are drawn only for variables whose target is a segment point. In Optimizing
        ' mode the overload given SPV.InitValue is used instead of the plain one.
        If mInterfaceMode <> InterfaceModes.Optimizing Then
            For Each SPV As cVariableItem In mVariablePool
                If TypeOf SPV.TargetObject Is cSegmentPoint Then
                    SPV.DrawVarBoundary(e.Graphics, AddressOf ConvertRealPosToMousePos)
                End If
            Next
        Else
            For Each SPV As cVariableItem In mVariablePool
                If TypeOf SPV.TargetObject Is cSegmentPoint Then
                    SPV.DrawVarBoundary(e.Graphics, SPV.InitValue, AddressOf ConvertRealPosToMousePos)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inverts a clone so that the shared mDrawTransformMatrix is left untouched, then disposes the
    ''' clone. For example, if the matrix scales by 2 and translates by (100,50), pixel (120,70)
    ''' maps back to (10,10).
    ''' </summary>
    Public Function ConvertMousePosToRealPos(ByVal MousePos As Point) As PointF
        Dim mPnts(0) As PointF
        Dim mDrawTransformMatrix1 As Drawing2D.Matrix

        Dim mPnt As New PointF(MousePos.X, MousePos.Y)

        mPnts(0) = mPnt

        mDrawTransformMatrix1 = mDrawTransformMatrix.Clone
        mDrawTransformMatrix1.Invert()
        mDrawTransformMatrix1.TransformPoints(mPnts)
        mDrawTransformMatrix1.Dispose()

        Return mPnts(0)
    End Function

    Public Function ConvertRealPosToMousePos(ByVal RealPos As PointF) As Point
        Dim mPnts(0) As PointF
        mPnts(0) = RealPos

        mDrawTransformMatrix.TransformPoints(mPnts)


        ' The Single coordinates are converted to Integer by VB rounding, not by truncation.
        Return New Point(mPnts(0).X, mPnts(0).Y)
    End Function

    ''' <summary>
    ''' The new point takes the next ID from mSegPntCnt and the source's position with X negated,
    ''' for example (3,5) becomes (-3,5). MirrorID is set on both points so each can find the other.
    ''' The caller must still add the result to mSegPnt.
    ''' </summary>
    Private Function CreateMirrorPnt(ByVal Pnt As cSegmentPoint) As cSegmentPoint
        Dim MirrorPnt As New cSegmentPoint(mSegPntCnt)

        mSegPntCnt += 1
        MirrorPnt.Position = New PointF(Pnt.Position.X * -1.0!, Pnt.Position.Y)
        AddHandler MirrorPnt.SegPntDeleted, AddressOf SegPntDeleted

        MirrorPnt.ScalingFactor = Pnt.ScalingFactor

        MirrorPnt.MirrorID = Pnt.ID
        Pnt.MirrorID = MirrorPnt.ID
        MirrorPnt.ObjectID = Pnt.ObjectID

        Return MirrorPnt
    End Function

    ''' <summary>
    ''' A point with no Parent is a segment point, found in mSegPnt by the MirrorID link and the
    ''' same ObjectID. A control point is found by position reflected across Y: on the same segment
    ''' when that segment is symmetric, otherwise on its mirror curve. The function returns Nothing
    ''' when no partner matches.
    ''' </summary>
    Public Function GetMirrorPnt(ByVal Pnt As cSegmentPoint) As cSegmentPoint
        Dim TargetPnt As cSegmentPoint
        If Pnt.Parent Is Nothing Then
            ' mSegPnt is indexed from 1 to Count.
            For i As Integer = 1 To mSegPnt.Count
                TargetPnt = mSegPnt(i)
                If (TargetPnt.ID = Pnt.MirrorID) And (TargetPnt.ObjectID = Pnt.ObjectID) Then
                    Return TargetPnt
                End If
            Next
        Else
            Dim Seg As cSegment = Pnt.Parent
            Dim Seg1 As cSegment
            If IsMirror(Seg.StartSegPnt, Seg.EndSegPnt) Then
                If TypeOf Seg Is cSphere Or TypeOf Seg Is cEllipse Then
                    Return Nothing
                Else
                    For Each CtrlPnt As cSegmentPoint In Seg.GetCtrlPnt()
                        ' Positions are compared within a small tolerance, since reflected Single
                        ' coordinates may not match exactly.
                        If dist(CtrlPnt.Position, New PointF(Pnt.Position.X * -1.0!, Pnt.Position.Y)) < 0.00001 And CtrlPnt.ObjectID = Pnt.ObjectID Then
                            TargetPnt = CtrlPnt
                            GoTo Done
                        End If
                    Next
                End If

            Else
                Seg1 = GetMirrorCurve(Seg)
                If Seg1 Is Nothing Then
                    Return Nothing
                Else
                    If TypeOf Seg Is cSphere Or TypeOf Seg Is cEllipse Then

                        ' For a sphere or ellipse the mirror curve's only control point is
                        ' returned directly, without a position match.
                        Return Seg1.GetCtrlPnt.Item(1)
                    Else
                        For Each CtrlPnt As cSegmentPoint In Seg1.GetCtrlPnt()
                            If dist(CtrlPnt.Position, New PointF(Pnt.Position.X * -1.0!, Pnt.Position.Y)) < 0.001 And CtrlPnt.ObjectID = Pnt.ObjectID Then
                                TargetPnt = CtrlPnt
                                GoTo Done
                            End If
                        Next
                    End If
                End If

            End If

        End If

        ' Reached only when no loop found a match. Matches jump straight to Done.
        Return Nothing
Done:
        Return TargetPnt
    End Function

    ''' <summary>
    ''' Splits a segment at the model position of mLastPos and keeps the mirror symmetry. A segment
    ''' that spans its own mirror is cut twice on itself. Any other segment is cut once, and its
    ''' mirror curve is cut once at the reflected point.
    ''' </summary>
    Private Sub Segment_Splited(ByVal sender As cSegment)
        Dim SplitCurve1 As cSegment
        Dim SplitCurve2 As cSegment

        If IsMirror(sender.StartSegPnt, sender.EndSegPnt) Then
            Dim NormalPnt As New cSegmentPoint(mSegPntCnt)
            Dim MirrorPnt As cSegmentPoint
            Dim SplitCurve3 As cSegment
            Dim SplitCurve4 As cSegment
            mSegPntCnt += 1
            AddHandler NormalPnt.SegPntDeleted, AddressOf SegPntDeleted
            NormalPnt.Position = ConvertMousePosToRealPos(mLastPos)
            NormalPnt.ScalingFactor = mScalingFactor
            NormalPnt.ObjectID = sender.ObjectID
            MirrorPnt = CreateMirrorPnt(NormalPnt)
            mSegPnt.Add(NormalPnt)
            mSegPnt.Add(MirrorPnt)
            SplitCurve1 = Nothing
            SplitCurve2 = Nothing
            SplitCurve3 = Nothing
            SplitCurve4 = Nothing
            ' Cutting first at the point nearer StartSegPnt guarantees the second cut point lies
            ' on SplitCurve2. For example, with the start at (-4,0) and a click at (1,0), the
            ' mirror (-1,0) is nearer (3 against 5), so it is cut first.
            If dist(sender.StartSegPnt, NormalPnt) < dist(sender.StartSegPnt, MirrorPnt) Then


                sender.Split(NormalPnt, SplitCurve1, SplitCurve2)

                ' Each piece takes the next value of mSegCnt as its ID.
                SplitCurve1.ID = mSegCnt
                mSegCnt += 1
                SplitCurve2.ID = mSegCnt
                mSegCnt += 1

                SplitCurve2.Split(MirrorPnt, SplitCurve3, SplitCurve4)
                SplitCurve3.ID = mSegCnt
                mSegCnt += 1
                SplitCurve4.ID = mSegCnt
                mSegCnt += 1

                ' SplitCurve2 is only an intermediate piece. SplitCurve3 and SplitCurve4 replace
                ' it, so it is neither equipped nor added.
                EquipSegment(SplitCurve1)
                EquipSegment(SplitCurve3)
                EquipSegment(SplitCurve4)
                ' The original's variables and the segment itself are removed before the pieces
                ' are added to mSeg.
                RemoveVariable(sender)
                RemoveSegment(sender)
                mSeg.Add(SplitCurve1)
                mSeg.Add(SplitCurve3)
                mSeg.Add(SplitCurve4)
                RaiseEvent SegmentPointAdded(NormalPnt)
            Else

                sender.Split(MirrorPnt, SplitCurve1, SplitCurve2)

                SplitCurve1.ID = mSegCnt
                mSegCnt += 1
                SplitCurve2.ID = mSegCnt
                mSegCnt += 1

                SplitCurve2.Split(NormalPnt, SplitCurve3, SplitCurve4)

                SplitCurve3.ID = mSegCnt
                mSegCnt += 1
                SplitCurve4.ID = mSegCnt
                mSegCnt += 1

                EquipSegment(SplitCurve1)
                EquipSegment(SplitCurve3)
                EquipSegment(SplitCurve4)
                RemoveVariable(sender)
                RemoveSegment(sender)
                mSeg.Add(SplitCurve1)
                mSeg.Add(SplitCurve3)
                mSeg.Add(SplitCurve4)
                RaiseEvent SegmentPointAdded(MirrorPnt)
            End If
        Else
            Dim NormalPnt As cSegmentPoint
            Dim MirrorPnt As cSegmentPoint
            Dim MirrorCurve1 As cSegment

            MirrorCurve1 = GetMirrorCurve(sender)
            NormalPnt = New cSegmentPoint(mSegPntCnt)
            AddHandler NormalPnt.SegPntDeleted, AddressOf SegPntDeleted
            mSegPntCnt += 1
            NormalPnt.Position = ConvertMousePosToRealPos(mLastPos)
            NormalPnt.ScalingFactor = mScalingFactor
            NormalPnt.ObjectID = MirrorCurve1.ObjectID
            mSegPnt.Add(NormalPnt)
            SplitCurve1 = Nothing
            SplitCurve2 = Nothing
            sender.Split(NormalPnt, SplitCurve1, SplitCurve2)

            SplitCurve1.ID = mSegCnt
            mSegCnt += 1
            SplitCurve2.ID = mSegCnt
            mSegCnt += 1
            EquipSegment(SplitCurve1)
            EquipSegment(SplitCurve2)
            RemoveVariable(sender)
            RemoveSegment(sender)
            mSeg.Add(SplitCurve1)
            mSeg.Add(SplitCurve2)
            ' The mirror point is created only after the sender is split. It is then used to cut
            ' the mirror curve, reusing SplitCurve1 and SplitCurve2 for the new pieces.
            MirrorPnt = CreateMirrorPnt(NormalPnt)
            mSegPnt.Add(MirrorPnt)

            MirrorCurve1.Split(MirrorPnt, SplitCurve1, SplitCurve2)

            SplitCurve1.ID = mSegCnt
            mSegCnt += 1
            SplitCurve2.ID = mSegCnt
            mSegCnt += 1

            EquipSegment(SplitCurve1)
            EquipSegment(SplitCurve2)
            RemoveVariable(MirrorCurve1)
            RemoveSegment(MirrorCurve1)
            mSeg.Add(SplitCurve1)
            mSeg.Add(SplitCurve2)
            RaiseEvent SegmentPointAdded(NormalPnt)
        End If
        Me.picCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' Refuses the deletion when four or fewer segment points remain. Otherwise it joins the
    ''' segments on either side of the deleted point into one cLine, and it also handles the mirror
    ''' point. TempSeg2 ends at the point and TempSeg5 continues from it.
    ''' </summary>
    Private Sub SegPntDeleted(ByVal sender As cSegmentPoint)
        If mSegPnt.Count <= 4 Then
            MsgBox("The mimimum number of segment point is 4, deletion will be canceled.", MsgBoxStyle.OkOnly, "Error")
        Else
            Dim TempSeg2 As cSegment
            Dim TempSeg1 As cSegment = Nothing
            Dim TempSeg5 As cSegment = Nothing

            TempSeg2 = GetHeadSegment(sender)
            TempSeg5 = GetTailSegment(sender)

            ' Here the point and its mirror are joined directly by TempSeg2. Both points are
            ' removed along with TempSeg2 and TempSeg5, and the segment before the mirror is
            ' extended to TempSeg5's end.
            If TempSeg2.StartSegPnt.ID = sender.MirrorID Then
                Dim StartPnt As cSegmentPoint
                Dim HeadSeg As cSegment
                StartPnt = TempSeg5.EndSegPnt
                HeadSeg = GetHeadSegment(TempSeg2.StartSegPnt)
                RemoveVariable(TempSeg2.StartSegPnt)
                RemoveVariable(TempSeg2.EndSegPnt)
                RemoveSegPnt(TempSeg2.StartSegPnt)
                RemoveSegPnt(TempSeg2.EndSegPnt)
                RemoveVariable(TempSeg2)
                RemoveVariable(TempSeg5)
                RemoveSegment(TempSeg2)
                RemoveSegment(TempSeg5)
                HeadSeg.EndSegPnt = StartPnt
                ' Merged segments are always converted to cLine, so any curve shape of the joined
                ' pieces is discarded.
                TempSeg1 = SegmentTypeConversion(HeadSeg, GetType(cLine))
                RemoveSegment(HeadSeg)
                mSeg.Add(TempSeg1)
                Me.picCanvas.Invalidate()
            ElseIf TempSeg5.EndSegPnt.ID = sender.MirrorID Then
                Dim StartPnt As cSegmentPoint
                Dim HeadSeg As cSegment
                HeadSeg = GetTailSegment(TempSeg5.EndSegPnt)
                StartPnt = HeadSeg.EndSegPnt
                TempSeg2.EndSegPnt = StartPnt
                RemoveVariable(TempSeg5.StartSegPnt)
                RemoveVariable(TempSeg5.EndSegPnt)
                RemoveSegPnt(TempSeg5.StartSegPnt)
                RemoveSegPnt(TempSeg5.EndSegPnt)
                RemoveVariable(TempSeg5)
                RemoveVariable(HeadSeg)
                RemoveSegment(TempSeg5)
                RemoveSegment(HeadSeg)
                TempSeg1 = SegmentTypeConversion(TempSeg2, GetType(cLine))
                RemoveSegment(TempSeg2)
                mSeg.Add(TempSeg1)
                Me.picCanvas.Invalidate()
            Else
                Dim TempSegPnt1 As cSegmentPoint

                TempSeg2.EndSegPnt = TempSeg5.EndSegPnt

                RemoveVariable(TempSeg5)
                RemoveSegment(TempSeg5)
                TempSeg1 = SegmentTypeConversion(TempSeg2, GetType(cLine))
                RemoveSegment(TempSeg2)
                mSeg.Add(TempSeg1)
                ' After the merge around the deleted point, the same merge is repeated around its
                ' mirror, which GetMirrorPnt finds before the points are removed.
                TempSegPnt1 = GetMirrorPnt(sender)
                TempSeg2 = GetHeadSegment(TempSegPnt1)
                TempSeg5 = GetTailSegment(TempSegPnt1)
                TempSeg2.EndSegPnt = TempSeg5.EndSegPnt

                RemoveVariable(TempSeg5)
                RemoveSegment(TempSeg5)
                RemoveVariable(sender)
                RemoveVariable(TempSegPnt1)
                RemoveSegPnt(sender)

                RemoveSegPnt(TempSegPnt1)
                TempSeg1 = SegmentTypeConversion(TempSeg2, GetType(cLine))
                RemoveSegment(TempSeg2)
                mSeg.Add(TempSeg1)
                Me.picCanvas.Invalidate()
            End If
            RaiseEvent SegmentPointDeleted()
        End If
    End Sub

    ''' <summary>
    ''' Adds a control point at mLastPos together with its reflection across Y. Both go on the same
    ''' segment when it is symmetric. Otherwise the reflection goes on the mirror curve. Control
    ''' points are created with ID -1, and their delete events are routed to CtrlPntDeleted.
    ''' </summary>
    Private Sub CtrlPntAdded(ByVal sender As cSegment)
        mEditingItem = sender
        If IsMirror(sender.StartSegPnt, sender.EndSegPnt) Then
            ' In this branch the clicked position is stored in MirrorPnt1, which is also the point
            ' reported by the event.
            Dim MirrorPnt1 As New cSegmentPoint(-1)
            AddHandler MirrorPnt1.SegPntDeleted, AddressOf CtrlPntDeleted
            MirrorPnt1.Position = ConvertMousePosToRealPos(mLastPos)
            MirrorPnt1.ScalingFactor = mScalingFactor
            MirrorPnt1.DrawColor = Color.Gray
            MirrorPnt1.Size = 4
            MirrorPnt1.Parent = sender
            MirrorPnt1.ObjectID = sender.ObjectID

            Dim NormalPnt1 As New cSegmentPoint(-1)
            AddHandler NormalPnt1.SegPntDeleted, AddressOf CtrlPntDeleted
            NormalPnt1.Position = New PointF(MirrorPnt1.Position.X * -1.0!, MirrorPnt1.Position.Y)
            NormalPnt1.ScalingFactor = MirrorPnt1.ScalingFactor
            NormalPnt1.DrawColor = MirrorPnt1.DrawColor
            NormalPnt1.Size = MirrorPnt1.Size
            NormalPnt1.Parent = sender
            NormalPnt1.ObjectID = sender.ObjectID

            sender.AddCtrlPnt(MirrorPnt1)

            sender.AddCtrlPnt(NormalPnt1)
            RaiseEvent ControlPointAdded(MirrorPnt1)
        Else
            Dim MirrorCurve1 As cSegment
            Dim MirrorPnt1 As cSegmentPoint
            Dim NormalPnt1 As cSegmentPoint

            MirrorCurve1 = GetMirrorCurve(sender)
            NormalPnt1 = New cSegmentPoint(-1)
            AddHandler NormalPnt1.SegPntDeleted, AddressOf CtrlPntDeleted
            NormalPnt1.Position = ConvertMousePosToRealPos(mLastPos)
            NormalPnt1.ScalingFactor = mScalingFactor
            NormalPnt1.DrawColor = Color.Gray
            NormalPnt1.Size = 4
            NormalPnt1.Parent = sender
            NormalPnt1.ObjectID = sender.ObjectID

            MirrorPnt1 = New cSegmentPoint(-1)
            AddHandler MirrorPnt1.SegPntDeleted, AddressOf CtrlPntDeleted
            MirrorPnt1.Position = New PointF(NormalPnt1.Position.X * -1.0!, NormalPnt1.Position.Y)
            MirrorPnt1.ScalingFactor = mScalingFactor
            MirrorPnt1.DrawColor = NormalPnt1.DrawColor
            MirrorPnt1.Size = NormalPnt1.Size
            MirrorPnt1.Parent = MirrorCurve1
            MirrorPnt1.ObjectID = MirrorCurve1.ObjectID

            sender.AddCtrlPnt(NormalPnt1)

            MirrorCurve1.AddCtrlPnt(MirrorPnt1)
            RaiseEvent ControlPointAdded(NormalPnt1)
        End If
        Me.picCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' Deletes a control point and its reflection. On a symmetric segment, GetMirrorCtrlPnt finds
    ''' the partner on the same curve. Otherwise the mirror curve is scanned for a control point
    ''' within 0.001 of the reflected position. If none matches, nothing is removed and no event is
    ''' raised.
    ''' </summary>
    Private Sub CtrlPntDeleted(ByVal sender As cSegmentPoint)
        Dim ParentCurve As cSegment
        Dim MirrorCtrlPnt As cSegmentPoint
        Dim TempCtrlPnt As cSegmentPoint
        Dim MirrorCurve As cSegment

        ParentCurve = GetParentCurve(sender)
        If IsMirror(ParentCurve.StartSegPnt, ParentCurve.EndSegPnt) Then
            MirrorCtrlPnt = ParentCurve.GetMirrorCtrlPnt(sender)
            RemoveVariable(sender)
            ParentCurve.RemoveCtrlPnt(sender)
            ParentCurve.RemoveCtrlPnt(MirrorCtrlPnt)
            Me.picCanvas.Invalidate()
            RaiseEvent ControlPointDeleted()
        Else
            MirrorCurve = GetMirrorCurve(ParentCurve)


            ' GetCtrlPnt is indexed from 1. The sub exits right after the removal, so the loop
            ' never continues over a collection that has changed.
            For i As Integer = 1 To MirrorCurve.GetCtrlPnt.Count

                TempCtrlPnt = MirrorCurve.GetCtrlPnt.Item(i)
                If dist(TempCtrlPnt.Position, New PointF(sender.Position.X * -1.0!, sender.Position.Y)) < 0.001 Then
                    RemoveVariable(sender)
                    ParentCurve.RemoveCtrlPnt(sender)
                    MirrorCurve.RemoveCtrlPnt(TempCtrlPnt)
                    Me.picCanvas.Invalidate()
                    RaiseEvent ControlPointDeleted()
                    Exit Sub
                End If
            Next
        End If
    End Sub

End Class
