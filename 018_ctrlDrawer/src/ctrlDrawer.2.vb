' Part of the ctrlDrawer user control. It builds the context menus whose handlers add and delete
' optical objects, rays and a clipboard bitmap layer, and it renders the whole scene into the
' mCanvas bitmap. The handlers change the shared 1-based collections mSeg, mSegPnt, mObjData and
' mRayPool, plus the hover and selection references mMouseonItem and mEditingItem. They then set
' the mNeedraytrace or mNeedRefreshBitmap flag and call picCanvas.Invalidate; Draw reads those
' flags and clears them after acting on them. Option Strict Off lets general references be
' assigned straight into typed locals, such as a cSegmentPoint or a cObjectInfo.
Option Strict Off
Imports System.Math
Imports MathTool
Imports MathTool.struVector
Imports System.Drawing.Drawing2D
Imports Zalrotor.Tpa.Utility.Parser
Imports Zalrotor.Tpa.GeoClass


Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Pop-up menu"

    ''' <summary>
    ''' Builds three menus: the general canvas menu, the ray menu and the bitmap menu. mPopupMenu is
    ''' created here, but mRayPopupMenu and mBitmapPopupMenu must already exist before this runs,
    ''' because items are added to them directly. The item order in mPopupMenu is New Object,
    ''' separator, Normal mode, Ray-add mode, Clear all rays; the mode handlers reach the two mode
    ''' entries by the fixed indexes 2 and 3.
    ''' </summary>
    Private Sub InitPopupMenu()
        'Init popupmenu for generic
        mPopupMenu = New ContextMenuStrip()
        Dim PopItem As ToolStripMenuItem = New ToolStripMenuItem()
        Dim PopSeparator As ToolStripSeparator
        PopItem.Name = "New Object"
        PopItem.Text = "New Object"
        PopItem.Checked = False
        PopItem.Enabled = True
        PopItem.Visible = True
        PopItem.CheckOnClick = False
        ' The new object is placed at the last recorded mouse position, so the menu must open
        ' where the user right-clicked.
        AddHandler PopItem.Click, AddressOf Pop_Addnewobject
        mPopupMenu.Items.Add(PopItem)
        PopSeparator = New ToolStripSeparator()
        mPopupMenu.Items.Add(PopSeparator)
        'Init Normal mode entry
        Dim PopItemNormal As ToolStripMenuItem = New ToolStripMenuItem()
        PopItemNormal.Name = "Normal mode"
        PopItemNormal.Text = "Normal mode"
        PopItemNormal.Checked = True
        PopItemNormal.Enabled = True
        ' Both mode entries are created hidden, so mode switching through this menu is inactive
        ' unless other code makes them visible.
        PopItemNormal.Visible = False
        AddHandler PopItemNormal.Click, AddressOf Pop_ChangeNormalMode
        mPopupMenu.Items.Add(PopItemNormal)
        'Init ray-add mode entry
        Dim PopItemShowRay As ToolStripMenuItem = New ToolStripMenuItem()
        PopItemShowRay.Name = "Ray-add mode"
        PopItemShowRay.Text = "Ray-add mode"
        PopItemShowRay.Checked = False
        PopItemShowRay.Enabled = True
        PopItemShowRay.Visible = False
        AddHandler PopItemShowRay.Click, AddressOf Pop_ChangeRayAddMode
        mPopupMenu.Items.Add(PopItemShowRay)
        'Init clear all rays entry
        Dim PopClearRays As ToolStripMenuItem = New ToolStripMenuItem()
        PopClearRays.Name = "Clear all rays"
        PopClearRays.Text = "Clear all rays"
        PopClearRays.Checked = False
        PopClearRays.Enabled = True
        PopClearRays.Visible = True
        AddHandler PopClearRays.Click, AddressOf Pop_ClearAllRays
        mPopupMenu.Items.Add(PopClearRays)
        'Init popup menu for ray
        'Init delete ray entry for ray
        Dim RayPopItem As ToolStripMenuItem = New ToolStripMenuItem()
        RayPopItem.Name = "Delete ray"
        RayPopItem.Text = "Delete Ray"
        RayPopItem.CheckOnClick = False
        AddHandler RayPopItem.Click, AddressOf Pop_DeleteRay
        ' Clear all rays appears in both the canvas menu and the ray menu, and both entries share
        ' the Pop_ClearAllRays handler.
        mRayPopupMenu.Items.Add(RayPopItem)
        'Init clear all rays entry for ray
        RayPopItem = New ToolStripMenuItem()
        RayPopItem.Name = "Clear all rays"
        RayPopItem.Text = "Clear all rays"
        RayPopItem.CheckOnClick = False
        AddHandler RayPopItem.Click, AddressOf Pop_ClearAllRays
        mRayPopupMenu.Items.Add(RayPopItem)
        'Init add bitmap entry for bitmap
        Dim BMPopupItem As New ToolStripMenuItem()
        BMPopupItem.Name = "Add bitmap from clipboard"
        BMPopupItem.Text = "Add bitmap from clipboard"
        BMPopupItem.CheckOnClick = False
        ' The add-bitmap entry is re-checked each time the bitmap menu's visibility changes, so it
        ' reflects the clipboard contents at the moment the menu opens.
        AddHandler mBitmapPopupMenu.VisibleChanged, AddressOf BMPopupMenuShown
        AddHandler BMPopupItem.Click, AddressOf Pop_AddNewBitmap
        mBitmapPopupMenu.Items.Add(BMPopupItem)
    End Sub

    ''' <summary>
    ''' Places the clipboard image as a new bitmap layer, replacing any existing layer, anchored at
    ''' the real-world point under the last mouse position.
    ''' </summary>
    Private Sub Pop_AddNewBitmap(ByVal sender As Object, ByVal e As EventArgs)
        Dim BM As Bitmap = Clipboard.GetImage()
        Dim w, h As Single
        ' The layer width is 70% of mSize.Width, and the height keeps the image's aspect ratio.
        ' For example, if mSize.Width is 100 and the image is 400x200, then w = 70 and h =
        ' 70*200/400 = 35.
        w = CSng(mSize.Width * 0.7)
        h = w * BM.Height / BM.Width
        mBMLayer = New cBitmapLayer(ConvertMousePosToRealPos(mLastPos), w, h, mScalingFactor)
        mBMLayer.Picture = BM
        ' Forces the next Draw to rebuild the cached background mBG so that it includes the new
        ' picture.
        mNeedRefreshBitmap = True
        AddHandler mBMLayer.DeleteBitmap, AddressOf DeleteBitmap
        RaiseEvent BMLayerAdded(mBMLayer)
    End Sub

    ''' <summary>
    ''' Called when the layer raises DeleteBitmap. Once mBMLayer is Nothing, Draw takes its
    ''' plain-background branch; the refresh flag is still set so a later layer starts from a
    ''' rebuilt background.
    ''' </summary>
    Private Sub DeleteBitmap(ByVal sender As cBitmapLayer)
        mBMLayer = Nothing
        mNeedRefreshBitmap = True
    End Sub

    ''' <summary>
    ''' Runs on both show and hide. The add-bitmap entry is at index 0 and is enabled only when the
    ''' clipboard currently holds an image.
    ''' </summary>
    Private Sub BMPopupMenuShown(ByVal sender As Object, ByVal e As System.EventArgs)
        If Clipboard.ContainsImage = False Then
            mBitmapPopupMenu.Items(0).Enabled = False
        Else
            mBitmapPopupMenu.Items(0).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Removes the ray currently under the mouse, which is the one the ray menu was opened over. If
    ''' no ray matches, nothing changes and no event is raised.
    ''' </summary>
    Private Sub Pop_DeleteRay(ByVal sender As Object, ByVal e As System.EventArgs)

        For i As Integer = 1 To mRayPool.Count
            Dim ray As c2DRay = mRayPool(i)
            If ray Is mMouseonItem Then
                ' The editing reference to the removed ray is cleared, so the next Draw never
                ' styles a ray that is no longer in the pool.
                mRayPool.Remove(i)
                If mEditingItem Is ray Then
                    mEditingItem = Nothing
                End If
                mMouseonItem = Nothing
                picCanvas.Invalidate()
                RaiseEvent RayDeleted()
                ' The loop must stop immediately after the removal, because the bound
                ' mRayPool.Count was fixed at loop start and the later indexes have shifted down
                ' by one.
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Creates a new closed four-sided object with default refractive index 1.5. Points 0 and 1 sit
    ''' at x = -7.5; points 2 and 3 come from CreateMirrorPnt applied to points 1 and 0, in that
    ''' order.
    ''' </summary>
    Private Sub Pop_Addnewobject(ByVal sender As Object, ByVal e As EventArgs)
        Dim Pos As PointF
        Dim SegPntTemp() As cSegmentPoint
        Dim SegTemp() As cLine
        Dim ObjectTmp As cObjectInfo

        ' mObjCnt is incremented before use, so it serves as the new object's ID and tags every
        ' point and segment created below.
        mObjCnt += 1
        Pos = ConvertMousePosToRealPos(mLastPos)
        ReDim SegPntTemp(3)
        SegPntTemp(0) = New cSegmentPoint(mSegPntCnt)
        AddHandler SegPntTemp(0).SegPntDeleted, AddressOf SegPntDeleted
        ' Only the Y of the click is used; X is fixed. For a click at real Y = 10, point 0 lands
        ' at (-7.5, 7) and point 1 at (-7.5, 13).
        SegPntTemp(0).Position = New PointF(-7.5, Pos.Y - 3.0)
        SegPntTemp(0).ScalingFactor = mScalingFactor
        SegPntTemp(0).ObjectID = mObjCnt
        mSegPntCnt += 1
        ' The mirror of point 0 is stored in slot 3 and the mirror of point 1 in slot 2. Walking
        ' the slots 0→1→2→3 therefore goes around the outline without crossing.
        SegPntTemp(3) = CreateMirrorPnt(SegPntTemp(0))
        SegPntTemp(1) = New cSegmentPoint(mSegPntCnt)
        AddHandler SegPntTemp(1).SegPntDeleted, AddressOf SegPntDeleted
        SegPntTemp(1).Position = New PointF(-7.5, Pos.Y + 3.0)
        SegPntTemp(1).ScalingFactor = mScalingFactor
        SegPntTemp(1).ObjectID = mObjCnt
        mSegPntCnt += 1
        SegPntTemp(2) = CreateMirrorPnt(SegPntTemp(1))
        SegPntTemp(2).ObjectID = mObjCnt
        For i As Integer = 0 To SegPntTemp.Length - 1
            mSegPnt.Add(SegPntTemp(i))
        Next
        ReDim SegTemp(3)
        ' Each segment gets the next mSegCnt ID and joins point i to point (i+1) Mod 4. This gives
        ' the edges 0→1, 1→2, 2→3 and 3→0, which close the loop.
        For i As Integer = 0 To 3
            SegTemp(i) = New cLine(mDrawTransformMatrix)
            EquipSegment(SegTemp(i))
            SegTemp(i).ID = mSegCnt
            mSegCnt += 1
            SegTemp(i).StartSegPnt = SegPntTemp(i)
            SegTemp(i).EndSegPnt = SegPntTemp((i + 1) Mod 4)
            SegTemp(i).ObjectID = mObjCnt
        Next
        For i As Integer = 0 To 3
            mSeg.Add(SegTemp(i))
        Next
        ObjectTmp = New cObjectInfo()
        ObjectTmp.ID = mObjCnt
        ' The cObjectInfo is wired to DeleteObject and ObjectRIChanged, so deleting the object or
        ' editing its index later flows back into this control's collections.
        ObjectTmp.RefractiveIndex = 1.5
        AddHandler ObjectTmp.DeleteObject, AddressOf DeleteObject
        AddHandler ObjectTmp.ObjectRIChanged, AddressOf ObjectRIChanged
        mObjData.Add(ObjectTmp)
        ' A new surface changes every ray path, so the next Draw retraces them if rays are shown.
        mNeedraytrace = True
        picCanvas.Invalidate()
        RaiseEvent ObjectAdded()
    End Sub

    ''' <summary>
    ''' Handles an object's own delete request. It removes the cObjectInfo together with every
    ''' segment and segment point that carries the object's ID.
    ''' </summary>
    Private Sub DeleteObject(ByVal sender As cObjectInfo)

        For i As Integer = 1 To mObjData.Count
            Dim obj As cObjectInfo = mObjData(i)
            If obj Is sender Then
                'delete segments and corresponding segment point
                For j As Integer = mSeg.Count To 1 Step -1
                    Dim seg As cSegment = mSeg(j)
                    If seg.ObjectID = sender.ID Then
                        RemoveVariable(seg)
                        mSeg.Remove(j)
                    End If
                Next
                ' Points are removed after the segments that reference them, and RemoveVariable is
                ' called on each one before it leaves mSegPnt.
                For j As Integer = mSegPnt.Count To 1 Step -1
                    Dim pnt As cSegmentPoint = mSegPnt(j)
                    If pnt.ObjectID = sender.ID Then
                        RemoveVariable(pnt)
                        mSegPnt.Remove(j)
                    End If
                Next
                ' Removing index i is safe here only because the method exits at once; the outer
                ' loop's bound would otherwise be stale.
                mObjData.Remove(i)
                mNeedraytrace = True
                RaiseEvent ObjectDeleted()
                picCanvas.Invalidate()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the object's new refractive index onto each segment that carries the object's ID,
    ''' because segments hold their own copy of the value.
    ''' </summary>
    Private Sub ObjectRIChanged(ByVal sender As cObjectInfo)

        For Each seg As cSegment In mSeg
            If seg.ObjectID = sender.ID Then
                seg.RefractiveIndex = sender.RefractiveIndex
            End If
        Next
    End Sub
    ''' <summary>
    ''' Switches to segment editing and turns ray display off. The check marks follow the fixed menu
    ''' layout: index 2 is Normal mode and index 3 is Ray-add mode.
    ''' </summary>
    Private Sub Pop_ChangeNormalMode(ByVal sender As Object, ByVal e As EventArgs)
        mInterfaceMode = InterfaceModes.EditSeg
        Dim NormalItem As ToolStripMenuItem = mPopupMenu.Items(2)
        NormalItem.Checked = True
        NormalItem = mPopupMenu.Items(3)
        NormalItem.Checked = False
        ' Turning mShowRays off also stops Draw from retracing, so mNeedraytrace stays pending
        ' until rays are shown again.
        mShowRays = False
    End Sub

    Private Sub Pop_ChangeRayAddMode(ByVal sender As Object, ByVal e As EventArgs)
        mInterfaceMode = InterfaceModes.RayAdder
        Dim NormalItem As ToolStripMenuItem = mPopupMenu.Items(2)
        NormalItem.Checked = False
        NormalItem = mPopupMenu.Items(3)
        NormalItem.Checked = True
        mShowRays = True
    End Sub

    ''' <summary>
    ''' Resets the ray counter together with the pool, so later rays are numbered from zero again.
    ''' </summary>
    Private Sub Pop_ClearAllRays(ByVal sender As Object, ByVal e As EventArgs)
        mRayCnt = 0
        mRayPool.Clear()
        RaiseEvent RayDeleted()
        picCanvas.Invalidate()
    End Sub

#End Region

#Region "draw"




    ''' <summary>
    ''' Renders one frame into mCanvas. The layers go from bottom to top: background or cached
    ''' bitmap layer, axis lines, bitmap layer in edit mode, segments, segment points, rays,
    ''' ray-generation preview, and the coordinate gizmo. The frame is built on a fresh Bitmap each
    ''' call, and the previous one is disposed.
    ''' </summary>
    Private Sub Draw()
        ' A minimised or collapsed canvas has a zero client dimension, and a Bitmap cannot be
        ' created with zero width or height. Both buffers are therefore dropped and nothing is
        ' drawn.
        If picCanvas.ClientSize.Width = 0 OrElse _
               picCanvas.ClientSize.Height = 0 Then
            'the position is invalid
            mBG = Nothing
            mCanvas = Nothing
            Exit Sub
        End If

        Dim g As Graphics
        If mCanvas IsNot Nothing Then
            mCanvas.Dispose()
        End If
        ' Three ways to start the frame. With no visible bitmap layer, a blank canvas is filled
        ' with BackColor. When a refresh is pending, mBG is rebuilt first and then cloned.
        ' Otherwise the cached mBG is cloned, so the picture is not redrawn every frame.
        If mBMLayer Is Nothing = True Or mShowBitmap = False Then
            mCanvas = New Bitmap(picCanvas.ClientSize.Width, picCanvas.ClientSize.Height, Imaging.PixelFormat.Format32bppArgb)
            g = Graphics.FromImage(mCanvas)
            g.Clear(BackColor)
        ElseIf mNeedRefreshBitmap = True Then
            'need to re-draw everything include the bitmap
            RefreshBitmapLayer()
            ' The flag is cleared only after mBG has been rebuilt, so one rebuild serves all later
            ' frames until something sets the flag again.
            mNeedRefreshBitmap = False
            mCanvas = CType(mBG.Clone(), Bitmap)
            g = Graphics.FromImage(mCanvas)
        Else
            mCanvas = CType(mBG.Clone(), Bitmap)
            g = Graphics.FromImage(mCanvas)
        End If

        With Me
            ' The real-world origin is converted to pixels. Each dash-dot centre line is drawn
            ' only when that coordinate falls inside the canvas.
            Dim ZeroIniPos As Point = .ConvertRealPosToMousePos(New PointF(0, 0))
            If ZeroIniPos.X >= 0 AndAlso ZeroIniPos.X < picCanvas.ClientSize.Width Then
                'draw vertical center line
                Dim DrawPen As New Pen(Color.Gray)
                Dim DrawStartPos, DrawEndPos As Point
                DrawPen.DashStyle = Drawing2D.DashStyle.DashDot
                DrawStartPos = New Point(ZeroIniPos.X, 0)
                DrawEndPos = New Point(ZeroIniPos.X, picCanvas.ClientSize.Height)
                g.DrawLine(DrawPen, DrawStartPos, DrawEndPos)
                DrawPen.Dispose()
            End If
            If ZeroIniPos.Y >= 0 AndAlso ZeroIniPos.Y < picCanvas.ClientSize.Height Then
                'draw horizontal center line
                Dim DrawPen As New Pen(Color.Gray)
                Dim DrawStartPos, DrawEndPos As Point
                DrawPen.DashStyle = Drawing2D.DashStyle.DashDot
                DrawStartPos = New Point(0, ZeroIniPos.Y)
                DrawEndPos = New Point(picCanvas.ClientSize.Width, ZeroIniPos.Y)
                g.DrawLine(DrawPen, DrawStartPos, DrawEndPos)
                DrawPen.Dispose()
            End If
            'draw the bitmap first because it is the lowerest object
            If mInterfaceMode = InterfaceModes.EditBitmap AndAlso mBMLayer IsNot Nothing Then
                ' In bitmap edit mode the layer is also drawn through its editable Draw routine,
                ' and the hovered item is highlighted as a cSegmentPoint.
                mBMLayer.Draw(g, ConvertRealPosToMousePos(mBMLayer.Origin))
                If mInterfaceMode = InterfaceModes.EditBitmap AndAlso mMouseonItem IsNot Nothing Then
                    Dim pnt As cSegmentPoint = mMouseonItem
                    pnt.DrawHightLight(g, ConvertRealPosToMousePos(pnt.Position))
                End If
            End If
            'For first, we draw the segment
            For i As Integer = 1 To mSeg.Count
                ' Each segment takes the style of the first matching case. The cases, in order,
                ' are: hovered in EditSeg, hovered object in EditObj, selected object in EditObj,
                ' selected segment in EditSeg, its control point selected in EditSeg, and then a
                ' plain style for each mode.
                Dim segTemp As cSegment = mSeg(i)
                Dim spntS, spntE As Point
                spntS = ConvertRealPosToMousePos(segTemp.StartSegPnt.Position)
                spntE = ConvertRealPosToMousePos(segTemp.EndSegPnt.Position)
                ' For a hovered segment that is also being edited, control points are drawn here
                ' only when mAlwaysShowCtrlPnt is off, because otherwise the end of the loop draws
                ' them.
                If segTemp Is mMouseonItem And mInterfaceMode = InterfaceModes.EditSeg Then
                    'this is what we want to draw when we are hovering on edit mode
                    segTemp.HighlightColor = mMouseOnCurveColor
                    segTemp.HighlightDrawWidth = mHighLightCurveWidth
                    segTemp.DrawHighlightCurve(g, spntS, spntE) ' cause highlightcurve has been set before
                    If segTemp Is mEditingItem = True And mAlwaysShowCtrlPnt = False Then
                        segTemp.DrawControlPnt(g)
                    End If
                ElseIf TypeOf mMouseonItem Is cObjectInfo And mInterfaceMode = InterfaceModes.EditObj Then
                    Dim objectinfoTemp As cObjectInfo = mMouseonItem
                    If segTemp.ObjectID = objectinfoTemp.ID Then
                        segTemp.HighlightColor = mMouseOnObjectColor
                        segTemp.DrawHighlightCurve(g, spntS, spntE)
                    Else
                        If TypeOf mEditingItem Is cObjectInfo Then
                            Dim sltObjinfo As cObjectInfo = mEditingItem
                            If segTemp.ObjectID = sltObjinfo.ID Then
                                segTemp.DrawColor = mSelectedObjectColor
                            Else
                                segTemp.DrawColor = mUnSelectedObjectColor
                            End If
                        Else
                            segTemp.DrawColor = mUnSelectedObjectColor
                        End If
                        segTemp.DrawCurve(g, spntS, spntE)
                    End If
                ElseIf TypeOf mEditingItem Is cObjectInfo And mInterfaceMode = InterfaceModes.EditObj Then
                    ' This case is reached when nothing relevant is hovered in EditObj. Only the
                    ' selected object's segments use the selected colour.
                    Dim objectinfoTemp As cObjectInfo = mEditingItem
                    If segTemp.ObjectID = objectinfoTemp.ID Then
                        segTemp.DrawColor = mSelectedObjectColor
                        segTemp.DrawCurve(g, spntS, spntE)
                    Else
                        segTemp.DrawColor = mUnSelectedObjectColor
                        segTemp.DrawCurve(g, spntS, spntE)

                    End If
                ElseIf segTemp Is mEditingItem = True And mInterfaceMode = InterfaceModes.EditSeg Then
                    'this is what we want to draw when we are dragging on edit mode
                    segTemp.DrawColor = mSelectedCurveColor
                    ' The segment being edited is drawn with the selected colour and width, and
                    ' its control points are shown.
                    segTemp.DrawWidth = mSelectedCurveWidth
                    segTemp.DrawCurve(g, spntS, spntE)
                    segTemp.DrawControlPnt(g)
                    'here if we are hovering on control point, we also need redraw it
                    'cause we do not always draw control point
                    For j As Integer = 1 To segTemp.GetCtrlPnt.Count
                        ' Control points are not part of mSegPnt, so a hovered control point has
                        ' to be highlighted here or it would get no hover feedback.
                        Dim Cntrp As cSegmentPoint = segTemp.GetCtrlPnt(j)
                        If Cntrp Is mMouseonItem = True Then
                            spntS = ConvertRealPosToMousePos(Cntrp.Position)
                            Cntrp.DrawHightLight(g, spntS)
                        End If
                    Next

                ElseIf TypeOf mEditingItem Is cSegmentPoint And mInterfaceMode = InterfaceModes.EditSeg Then
                    ' When a control point is the item being edited, its parent segment is drawn
                    ' as selected, so the user keeps seeing which curve the point bends.
                    Dim Pnt As cSegmentPoint = mEditingItem
                    If Pnt.Parent Is segTemp Then
                        'this is what we want to edit the control points
                        segTemp.DrawColor = mSelectedCurveColor
                        segTemp.DrawWidth = mSelectedCurveWidth
                        segTemp.DrawCurve(g, spntS, spntE)
                        segTemp.DrawControlPnt(g)
                        For j As Integer = 1 To segTemp.GetCtrlPnt.Count
                            Dim Cntrp As cSegmentPoint = segTemp.GetCtrlPnt(j)
                            If Cntrp Is mMouseonItem = True Then
                                spntS = ConvertRealPosToMousePos(Cntrp.Position)
                                Cntrp.DrawHightLight(g, spntS)
                            End If
                        Next
                    Else
                        'this is what we want to draw when do not be edited
                        segTemp.DrawColor = mCurveColor
                        segTemp.DrawWidth = mCurveWidth
                        segTemp.DrawCurve(g, spntS, spntE)
                    End If
                ElseIf (mInterfaceMode = InterfaceModes.EditSeg Or mInterfaceMode = InterfaceModes.RayAdder) Then
                    'this is what we want to draw when do not be edited
                    segTemp.DrawColor = mCurveColor
                    segTemp.DrawWidth = mCurveWidth
                    segTemp.DrawCurve(g, spntS, spntE)
                ElseIf mInterfaceMode = InterfaceModes.EditObj Then
                    'this is what we want to draw when do not be edited
                    segTemp.DrawColor = mUnSelectedObjectColor
                    segTemp.DrawCurve(g, spntS, spntE)
                ElseIf mInterfaceMode = InterfaceModes.Optimizing Then
                    ' Optimizing mode uses the normal curve style for all segments; selection and
                    ' hover do not change it.
                    segTemp.DrawColor = mCurveColor
                    segTemp.DrawWidth = mCurveWidth
                    segTemp.DrawCurve(g, spntS, spntE)
                ElseIf mInterfaceMode = InterfaceModes.EditBitmap Then
                    ' In bitmap edit mode the curves are drawn white, on the assumption that they
                    ' need to show up over the picture beneath them.
                    segTemp.DrawColor = Color.White
                    segTemp.DrawWidth = mCurveWidth
                    segTemp.DrawCurve(g, spntS, spntE)
                End If
                ' With mAlwaysShowCtrlPnt on, every segment's control points are drawn, whatever
                ' case styled the segment.
                If mAlwaysShowCtrlPnt = True Then
                    segTemp.DrawControlPnt(g)
                End If
            Next
            'then we draw the segment point
            For i As Integer = 1 To mSegPnt.Count
                ' Segment points are drawn after all the segments so they sit on top of the
                ' curves. The priority is hover highlight, then selected colour, then pick-up
                ' colour, then the normal colour.
                Dim Pnt As cSegmentPoint = mSegPnt(i)
                Dim spnt As Point
                spnt = ConvertRealPosToMousePos(Pnt.Position)
                If Pnt Is mMouseonItem Then
                    Pnt.DrawHightLight(g, spnt)
                ElseIf Pnt Is mEditingItem Then
                    Pnt.DrawColor = mSelectedSegPntColor
                    Pnt.DrawPoint(g, spnt)
                ElseIf IsPickUpPoint(Pnt) Then
                    Pnt.DrawColor = mPickupColor
                    Pnt.DrawPoint(g, spnt)
                Else
                    Pnt.DrawColor = mSegPntColor
                    Pnt.DrawPoint(g, spnt)
                End If
            Next

            If mShowRays = True Then
                ' Rays are retraced lazily, and only when they are displayed. The flag is cleared
                ' afterwards, so repaints without scene changes reuse the existing paths.
                If mNeedraytrace = True Then
                    TraceAllRays()
                    mNeedraytrace = False
                End If
                Dim raytrace As New c2DRaytrace()

                For Each raypath As c2DRay In mRayPool
                    Dim draypath() As Point
                    draypath = ConvertRaytoDrawPos(raypath)
                    ' A path needs at least two pixel points to form a line; shorter paths are
                    ' skipped entirely.
                    If draypath.Length > 1 Then
                        Dim DrawPen As Pen
                        If mMouseonItem Is raypath Then
                            'draw Highlight ray
                            DrawPen = New Pen(mMouseOnRayColor, 3)
                            ' The width 3 given to the pen's constructor is overridden here by
                            ' mHighLightRayWidth.
                            DrawPen.Width = mHighLightRayWidth
                        ElseIf mEditingItem Is raypath Then
                            'draw selected ray
                            DrawPen = New Pen(mSelectedRayColor)
                            DrawPen.Width = mSelectedRayWidth
                        Else
                            'draw normal ray
                            DrawPen = New Pen(mRayColor)
                            DrawPen.Width = mRayWidth
                        End If
                        ' If drawing one ray fails, only that polyline is skipped. The rest of the
                        ' frame is still drawn, and the pen is disposed either way.
                        Try
                            g.DrawLines(DrawPen, draypath)
                        Catch ex As Exception
                            'just do not draw this ray
                        End Try
                        DrawPen.Dispose()
                        'draw arrows
                        For i As Integer = 0 To UBound(draypath) - 1
                            ' One arrow is drawn per leg of the path: a path of 4 points gets 3
                            ' arrows, each pointing from point i to point i+1.
                            DrawRayArrow(g, draypath(i), draypath(i + 1))
                        Next
                    End If

                Next
            End If
            If mRayGenerating = True Then
                ' Preview of a ray being dragged out. A fan or an array is drawn from the
                ' reference position to the current mouse position; otherwise a single red line is
                ' drawn from the start point to the mouse.
                If mGeneratingRayFan = True Then
                    DrawRayFan(g, mRayFanArrayRefPos, mLastPos, mRayStartPos)
                ElseIf mGeneratingRayArray = True Then
                    DrawRayArray(g, mRayFanArrayRefPos, mLastPos, mRayStartPos)
                Else
                    Dim StartPos As Point = mRayStartPos
                    Using RedPen As New Pen(Color.Red)
                        g.DrawLine(RedPen, StartPos, mLastPos)
                    End Using
                    ' Records that a single-ray preview has been drawn at least once during this
                    ' generation.
                    mRefRayGenerated = True
                End If
            End If

            ' The gizmo is drawn last so no scene element covers it. The Graphics is then
            ' disposed, but mCanvas is kept as the finished frame.
            If mShowCoordinate Then
                DrawCoordinate(g)
            End If
            g.Dispose()
        End With

    End Sub


    ''' <summary>
    ''' Draws the axis gizmo in the lower-left corner. A 9x9 origin marker sits at (65, Height-65),
    ''' with a vertical arrow for the view-up vector mUp and a horizontal arrow for Cross(mUp,
    ''' mNorm). Each arrow is labelled with the world axis it matches. The arrow image is RAxis when
    ''' that direction lies along mRotationAxis, and NAxis otherwise.
    ''' </summary>
    Private Sub DrawCoordinate(ByVal g As Graphics)
        Dim bm As Bitmap
        Dim XAxisCenter, YAxisCenter As Point

        g.Transform.Reset()
        bm = My.Resources.Origin
        ' picCanvas.Height is used here rather than the ClientSize used elsewhere, so the gizmo's
        ' position depends on the control's outer height.
        YAxisCenter = New Point(65, picCanvas.Height - 65)
        Dim attribute As New Imaging.ImageAttributes()
        ' Black pixels in the resource images are made transparent, so only the marker and arrow
        ' shapes cover the scene.
        attribute.SetColorKey(Color.Black, Color.Black)
        g.DrawImage(bm, New Rectangle(YAxisCenter.X - 4, YAxisCenter.Y - 4, 9, 9), 0, 0, 9, 9, GraphicsUnit.Pixel, attribute)
        bm.Dispose()
        Dim NewZAxis As Bitmap
        Dim NewYAxis As Bitmap
        Dim TextFont As New Font("Arial", 19, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim strText As String = ""
        ' mUp is tested against +X, -X, +Y, -Y, +Z and -Z in that order, and the first match sets
        ' the label. If nothing matches, the label stays empty and the non-negative layout is
        ' used.
        If IsParallel(mUp, UnitX) = True Then strText = "X" : GoTo JMP1
        If IsAntiParallel(mUp, UnitX) = True Then strText = "-X" : GoTo JMP1
        If IsParallel(mUp, UnitY) = True Then strText = "Y" : GoTo JMP1
        If IsAntiParallel(mUp, UnitY) = True Then strText = "-Y" : GoTo JMP1
        If IsParallel(mUp, UnitZ) = True Then strText = "Z" : GoTo JMP1
        If IsAntiParallel(mUp, UnitZ) = True Then strText = "-Z" : GoTo JMP1
JMP1:
        ' A two-character label means a negative axis. For example, if mUp is antiparallel to
        ' UnitY, the text is "-Y": the arrow is drawn 23 pixels below the marker, rotated 180
        ' degrees, and labelled "Y" without the minus sign.
        If Len(strText) = 2 Then
            XAxisCenter = New Point(YAxisCenter.X, YAxisCenter.Y + 23)
            Dim Matrix As New Drawing2D.Matrix()
            ' The transform moves to the arrow's centre, rotates, and then shifts by half the
            ' 39-pixel image. This makes the image turn about its own centre instead of its
            ' corner.
            Matrix.Translate(XAxisCenter.X, XAxisCenter.Y)
            Matrix.Rotate(180)
            Matrix.Translate(-19, -19)
            g.Transform = Matrix
            ' RAxis is chosen when mUp lies along the rotation axis in either direction, and NAxis
            ' otherwise.
            If IsParallel(mUp, mRotationAxis) = True OrElse IsAntiParallel(mUp, mRotationAxis) = True Then
                NewZAxis = My.Resources.RAxis
            Else
                NewZAxis = My.Resources.NAxis
            End If
            g.DrawImage(NewZAxis, New Rectangle(0, 0, 39, 39), 0, 0, 39, 39, GraphicsUnit.Pixel, attribute)
            g.Transform = New Drawing2D.Matrix()
            Dim Brush As New SolidBrush(Color.Yellow)
            ' The minus sign is dropped from the label because the reversed arrow already shows
            ' the negative direction.
            g.DrawString(Mid(strText, 2), TextFont, Brush, XAxisCenter.X - 8, XAxisCenter.Y + 19)
            Brush.Dispose()
        Else
            XAxisCenter = New Point(YAxisCenter.X, YAxisCenter.Y - 23)
            Dim Matrix As New Drawing2D.Matrix()
            ' In the unrotated case, only the half-size offset is applied, and the destination
            ' rectangle carries the position 23 pixels above the marker.
            Matrix.Translate(-19, -19)
            g.Transform = Matrix
            If IsParallel(mUp, mRotationAxis) = True OrElse IsAntiParallel(mUp, mRotationAxis) = True Then
                NewZAxis = My.Resources.RAxis
            Else
                NewZAxis = My.Resources.NAxis
            End If
            g.DrawImage(NewZAxis, New Rectangle(XAxisCenter.X, XAxisCenter.Y, 39, 39), 0, 0, 39, 39, GraphicsUnit.Pixel, attribute)
            g.Transform = New Drawing2D.Matrix()
            Dim Brush As New SolidBrush(Color.Yellow)
            g.DrawString(strText, TextFont, Brush, XAxisCenter.X - 8, XAxisCenter.Y - 38)
            Brush.Dispose()
        End If
        g.Transform = New Drawing2D.Matrix()
        ' The cross product of the up vector and the view normal gives the on-screen horizontal
        ' direction. It is labelled by the same first-match test as mUp.
        Dim xyplane As struVector = struVector.Cross(mUp, mNorm)
        strText = ""
        If IsParallel(xyplane, UnitX) = True Then strText = "X" : GoTo JMP2
        If IsAntiParallel(xyplane, UnitX) = True Then strText = "-X" : GoTo JMP2
        If IsParallel(xyplane, UnitY) = True Then strText = "Y" : GoTo JMP2
        If IsAntiParallel(xyplane, UnitY) = True Then strText = "-Y" : GoTo JMP2
        If IsParallel(xyplane, UnitZ) = True Then strText = "Z" : GoTo JMP2
        If IsAntiParallel(xyplane, UnitZ) = True Then strText = "-Z" : GoTo JMP2
JMP2:
        ' A negative horizontal axis puts the arrow 23 pixels left of the marker, turned -90
        ' degrees, with the bare letter on the left. A positive one goes 22 pixels right, turned
        ' +90 degrees, with the letter on the right.
        If Len(strText) = 2 Then
            XAxisCenter = New Point(YAxisCenter.X - 23, YAxisCenter.Y)
            Dim Matrix As New Drawing2D.Matrix()
            Matrix.Translate(XAxisCenter.X, XAxisCenter.Y)
            Matrix.Rotate(-90)
            Matrix.Translate(-19, -19)
            g.Transform = Matrix

            If IsParallel(xyplane, mRotationAxis) = True OrElse IsAntiParallel(xyplane, mRotationAxis) = True Then
                NewYAxis = My.Resources.RAxis
            Else
                NewYAxis = My.Resources.NAxis
            End If
            g.DrawImage(NewYAxis, New Rectangle(0, 0, 39, 39), 0, 0, 39, 39, GraphicsUnit.Pixel, attribute)
            g.Transform = New Drawing2D.Matrix()
            Dim Brush As New SolidBrush(Color.Yellow)
            g.DrawString(Mid(strText, 2), TextFont, Brush, XAxisCenter.X - 34, XAxisCenter.Y - 11)
            Brush.Dispose()
        Else
            ' The positive case uses the same centre-rotate-offset pattern as above, but turns the
            ' arrow by +90 degrees.
            XAxisCenter = New Point(YAxisCenter.X + 22, YAxisCenter.Y)
            Dim Matrix As New Drawing2D.Matrix()
            Matrix.Translate(XAxisCenter.X, XAxisCenter.Y)
            Matrix.Rotate(90)
            Matrix.Translate(-19, -19)
            g.Transform = Matrix
            If IsParallel(xyplane, mRotationAxis) = True OrElse IsAntiParallel(xyplane, mRotationAxis) = True Then
                NewYAxis = My.Resources.RAxis
            Else
                NewYAxis = My.Resources.NAxis
            End If
            g.DrawImage(NewYAxis, New Rectangle(0, 0, 39, 39), 0, 0, 39, 39, GraphicsUnit.Pixel, attribute)
            g.Transform = New Drawing2D.Matrix()
            Dim Brush As New SolidBrush(Color.Yellow)
            g.DrawString(strText, TextFont, Brush, XAxisCenter.X + 18, XAxisCenter.Y - 11)
            Brush.Dispose()
        End If
        g.Transform.Reset()
        ' Each My.Resources access returns a new Bitmap, so both arrow images, the font and the
        ' image attributes are disposed here.
        NewZAxis.Dispose()
        NewYAxis.Dispose()
        TextFont.Dispose()
        attribute.Dispose()

    End Sub

    ''' <summary>
    ''' Rebuilds the cached background mBG at the canvas's current client size. The only thing drawn
    ''' into it is the picture of the bitmap layer, and Draw clones this bitmap as the base of each
    ''' frame until the layer changes.
    ''' </summary>
    Private Sub RefreshBitmapLayer()
        If mBG IsNot Nothing Then
            mBG.Dispose()
        End If
        ' Any previous background is disposed before being replaced, so repeated refreshes do not
        ' accumulate bitmaps.
        mBG = New System.Drawing.Bitmap(picCanvas.ClientSize.Width, picCanvas.ClientSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(mBG)
        ' If the layer is hidden or absent, mBG stays as a blank bitmap of the right size.
        If mShowBitmap = True AndAlso mBMLayer IsNot Nothing Then
            mBMLayer.DrawBitmap(g, ConvertRealPosToMousePos(mBMLayer.Origin))
        End If
        g.Dispose()
    End Sub

#End Region

End Class
