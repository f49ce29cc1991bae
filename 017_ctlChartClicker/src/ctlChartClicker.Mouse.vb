Partial Public Class ctlChartClicker

    ''' <summary>
    ''' Keeps the pointer position for the read-out and the popup. While a control point is being
    ''' moved it follows the pointer (its mirror partner follows at -X); otherwise the point under
    ''' the pointer is tracked for moving and for the popup's Delete.
    ''' </summary>
    Private Sub pbChart_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        mCurrentMousePos = e.Location
        If mOPMode = OperationMode.MovingCtrlPnt Then
            If mMouseOnPntID > 0 AndAlso mMouseOnPntID <= mData.Count AndAlso mCoordinateInfo.InForbidenarea(pbChart, e.Location, mEditRange) = False Then
                Dim CP As clsDataPnt = mData.Item(mMouseOnPntID)
                Dim MirrorID As Integer = GetMirrorPntID(mMouseOnPntID)
                CP.ImgPos = mCoordinateInfo.ConvertPBPosToImagePos(pbChart, e.Location)
                CP.Value = mCoordinateInfo.CalculateXYByPBPos(pbChart, e.Location)
                If MirrorID <> -1 Then
                    Dim MP As clsDataPnt = mData.Item(MirrorID)
                    MP.Value = New PointF(-CP.Value.X, CP.Value.Y)
                    MP.ImgPos = mCoordinateInfo.ConvertXYToImgPos(MP.Value)
                End If
                If mHideEvent = False Then RaiseEvent DataChanged(Me, mMouseOnPntID)
            End If
        ElseIf mOPMode = OperationMode.Normal Then
            mMouseOnPntID = GetOnPntID(e.Location)
            pbChart.Cursor = If(mMouseOnPntID = -1, Cursors.Default, Cursors.Hand)
        End If
        pbChart.Refresh()
    End Sub

    ''' <summary>
    ''' Left button: places a pending reference point, starts moving the point under the pointer,
    ''' or adds a control point (with its mirror and the boundary points when those are on). Right
    ''' button: the popup menu.
    ''' </summary>
    Private Sub pbChart_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        mCurrentMousePos = e.Location
        If e.Button = MouseButtons.Right Then
            If mPopupMenuAllowed = False Then Return
            mMouseOnPntID = GetOnPntID(e.Location)
            If mPopupMenu.Items.ContainsKey("Delete") Then mPopupMenu.Items("Delete").Enabled = mPopupMenuDeleteEnable AndAlso mMouseOnPntID <> -1
            mPopupMenu.Show(pbChart, e.Location)
            Return
        End If
        If e.Button <> MouseButtons.Left Then Return

        Select Case mOPMode
            Case OperationMode.MouseSetRef0, OperationMode.MouseSetRef1, OperationMode.MouseSetRef2
                Dim ImgPos As PointF = mCoordinateInfo.ConvertPBPosToImagePos(pbChart, e.Location)
                Dim RefNum As Integer = mOPMode - 1
                Select Case mOPMode
                    Case OperationMode.MouseSetRef0
                        mCoordinateInfo.OriginPoint = ImgPos
                    Case OperationMode.MouseSetRef1
                        mCoordinateInfo.RefPoint1 = ImgPos
                    Case OperationMode.MouseSetRef2
                        mCoordinateInfo.RefPoint2 = ImgPos
                End Select
                mOPMode = OperationMode.Normal
                RecalculateAllData()
                pbChart.Refresh()
                If mHideEvent = False Then RaiseEvent SetRefPointDone(Me, RefNum)
            Case OperationMode.Normal
                mMouseOnPntID = GetOnPntID(e.Location)
                If mMouseOnPntID <> -1 Then
                    mOPMode = OperationMode.MovingCtrlPnt
                ElseIf mBackgroundPicSet AndAlso mCoordinateInfo.IsOK AndAlso mCoordinateInfo.InForbidenarea(pbChart, e.Location, mEditRange) = False Then
                    Dim Value As PointF = mCoordinateInfo.CalculateXYByPBPos(pbChart, e.Location)
                    If mAutoAddBoundaryPnt Then
                        AddBoundaryPnt(New PointF(mLowBound, mSplineEdgeValueAtMinX))
                        AddBoundaryPnt(New PointF(mHiBound, mSplineEdgeValueAtMaxX))
                    End If
                    Dim P As New clsDataPnt
                    P.ImgPos = mCoordinateInfo.ConvertPBPosToImagePos(pbChart, e.Location)
                    P.Value = Value
                    P.MirrorPnt = mMirrorInput
                    mData.Add(P)
                    Dim ID As Integer = mData.Count
                    ' A point on X = 0 is its own mirror.
                    If mMirrorInput AndAlso Value.X <> 0 Then
                        Dim M As New clsDataPnt
                        M.Value = New PointF(-Value.X, Value.Y)
                        M.ImgPos = mCoordinateInfo.ConvertXYToImgPos(M.Value)
                        M.MirrorPnt = True
                        mData.Add(M)
                    End If
                    pbChart.Refresh()
                    If mHideEvent = False Then RaiseEvent DataAdded(Me, ID)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Adds a fixed control point at Value, by code. Its image position is computed from the
    ''' current calibration.
    ''' </summary>
    Public Sub AddCtrlPnt(ByVal Value As PointF, ByVal FixPoint As Boolean)
        Dim P As New clsDataPnt
        P.Value = Value
        P.ImgPos = mCoordinateInfo.ConvertXYToImgPos(Value)
        P.FixPoint = FixPoint
        mData.Add(P)
        pbChart.Refresh()
        If mHideEvent = False Then RaiseEvent DataAdded(Me, mData.Count)
    End Sub

    ''' <summary>
    ''' A fixed point at a boundary X, added once: nothing is added when a point already has that X.
    ''' </summary>
    Private Sub AddBoundaryPnt(ByVal Value As PointF)
        For i As Integer = 1 To mData.Count
            Dim tmpPnt As clsDataPnt = mData.Item(i)
            If tmpPnt.Value.X = Value.X Then Return
        Next
        Dim P As New clsDataPnt
        P.Value = Value
        P.ImgPos = mCoordinateInfo.ConvertXYToImgPos(Value)
        P.FixPoint = True
        P.MirrorPnt = mMirrorInput
        mData.Add(P)
    End Sub

    ''' <summary>
    ''' The other mirror point at -X of point ID (1-based), or -1.
    ''' </summary>
    Private Function GetMirrorPntID(ByVal ID As Integer) As Integer
        Dim DataPnt As clsDataPnt = mData.Item(ID)
        If DataPnt.MirrorPnt = False Then Return -1
        For i As Integer = 1 To mData.Count
            Dim tmpPnt As clsDataPnt = mData.Item(i)
            If i <> ID AndAlso tmpPnt.MirrorPnt AndAlso tmpPnt.Value.X = -1 * DataPnt.Value.X Then Return i
        Next
        Return -1
    End Function

End Class
