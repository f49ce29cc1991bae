''' <summary>
''' Hosts the beam-shape profile editor: the AngEditor chart control, text boxes for two reference
''' points, a polar/rectangular toggle and an angular-type selector, all kept in step with the
''' current slice of GlobalVariables.gData chosen by gCurrentAzimuth. Data moves both ways:
''' UpdateAngEditor loads a slice into the editor, while UpdategDataCoordinateInfo and the AngEditor
''' event handlers write edits back into that slice. After each edit to control points, the value at
''' angle 0 is pushed to linked slices and the 3D candela preview is rebuilt. Choosing Lambertian or
''' Uniform replaces gData with a single generated slice and locks editing until Table is chosen
''' again.
''' </summary>
Public Class frmAngularEditor


#Region " Private variables "

    ''' <summary>
    ''' Guard flag for the four reference TextChanged handlers. It is set False while code fills the
    ''' boxes itself, so those writes are not sent back into AngEditor as user edits.
    ''' </summary>
    Private mTEXTChangeEvent As Boolean = True
    ''' <summary>
    ''' Current angular mode. cboAngularType_SelectedIndexChanged compares against it to decide
    ''' whether a change needs confirmation, a regeneration or nothing.
    ''' </summary>
    Public mAngularType As AngularType = AngularType.Table
    Public Enum AngularType
        Table
        Lambertian
        Uniform
    End Enum
#End Region

#Region " TextBox Numeric Input Event Handlers "

    ''' <summary>
    ''' Applies a typed intensity for reference point 1. When the old intensity is nonzero,
    ''' reference point 2 is rescaled to keep the ratio between the two points; for example, ref1
    ''' 1.0 and ref2 0.5 with a new ref1 of 2 gives ref2 = 0.5 * 2 / 1 = 1.0.
    ''' </summary>
    Private Sub R_Ref1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles R_Ref1.TextChanged
        If mTEXTChangeEvent = False Then Exit Sub
        Dim mRefPntY As Double
        Dim mRefPnt As PointF

        Try

            ' Text that CDbl cannot parse throws here, and the empty Catch leaves the editor
            ' unchanged. Negative values are ignored, but zero is accepted for this point.
            mRefPntY = CDbl(R_Ref1.Text)
            If mRefPntY < 0 Then Exit Sub
            Dim mR_Ref1 As Double = AngEditor.GetRefPnt1_Intensity
            If mR_Ref1 <> 0 Then
                Dim mR_Ref2 As Double = AngEditor.GetRefPnt2_Intensity * mRefPntY / mR_Ref1
                Dim mAng_Ref2 As Double = AngEditor.GetRefPnt2_Angle
                AngEditor.SetRefPnt2Value(New PointF(mAng_Ref2, mR_Ref2))
            End If

            ' The point is built from both text boxes, so the angle box must also parse for the
            ' change to take effect.
            mRefPnt = New PointF(CDbl(Angle_Ref1.Text), CDbl(R_Ref1.Text))
            AngEditor.SetRefPnt1Value(mRefPnt)

            UpdategDataCoordinateInfo()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies a typed angle for reference point 1, paired with the intensity currently in R_Ref1;
    ''' no range check is made on the angle.
    ''' </summary>
    Private Sub Angle_Ref1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Angle_Ref1.TextChanged
        If mTEXTChangeEvent = False Then Exit Sub
        Try
            Dim mRefPntY As Double = CDbl(Angle_Ref1.Text)
            Dim mRefPnt As PointF = New PointF(CDbl(Angle_Ref1.Text), CDbl(R_Ref1.Text))
            AngEditor.SetRefPnt1Value(mRefPnt)

            UpdategDataCoordinateInfo()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies a typed intensity for reference point 2. Unlike reference point 1, zero is rejected
    ''' as well as negatives. In polar mode this box is disabled and filled by
    ''' AngEditor_SetRefPointDone.
    ''' </summary>
    Private Sub R_Ref2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles R_Ref2.TextChanged
        If mTEXTChangeEvent = False Then Exit Sub
        Try
            Dim mRefPntY As Double = CDbl(R_Ref2.Text)
            If mRefPntY <= 0 Then Exit Sub

            Dim mRefPnt As PointF = New PointF(CDbl(Angle_Ref2.Text), CDbl(R_Ref2.Text))
            AngEditor.SetRefPnt2Value(mRefPnt)

            UpdategDataCoordinateInfo()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies a typed angle for reference point 2, paired with the intensity currently in R_Ref2.
    ''' </summary>
    Private Sub Angle_Ref2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Angle_Ref2.TextChanged
        If mTEXTChangeEvent = False Then Exit Sub
        Try
            Dim mRefPntY As Double = CDbl(Angle_Ref2.Text)
            Dim mRefPnt As PointF = New PointF(CDbl(Angle_Ref2.Text), CDbl(R_Ref2.Text))
            AngEditor.SetRefPnt2Value(mRefPnt)

            UpdategDataCoordinateInfo()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the candela table from the whole gData model, then redraws the 3D preview from
    ''' it; the calls run in this order so the preview never shows an out-of-date table.
    ''' </summary>
    Public Sub UpdateFrm3DViewer()
        GlobalVariables.gData.MakeCandela()
        Me.UpdateCandelaPreview(GlobalVariables.gData.Candela)
    End Sub

    ''' <summary>
    ''' Draws the candela table in the frm3DViewer polar chart. The device and popup menu are set up
    ''' only on the first call, when isInitialized is False, and nothing happens when 3D is
    ''' disabled.
    ''' </summary>
    Private Sub UpdateCandelaPreview(ByRef Candela As clsCandelaDistribute)
        If GlobalVariables.g3DEnabled = False Then Exit Sub
        With frm3DViewer.D3DCandelaPreview
            If .isInitialized = False Then
                .Visible = True
                .InitializeD3DDevice()
                .ClearPopupMenu()
                .AddNewPopupMenuItem(D3DGraphChart.D3DGraphicChart.cOperation.PopupMenuItems.Light, "Light", .Light)
                .AddNewPopupMenuItem(D3DGraphChart.D3DGraphicChart.cOperation.PopupMenuItems.AlphaBlend, "AlphaBlend", .AlphaBlend)
                .AddNewPopupMenuItem(D3DGraphChart.D3DGraphicChart.cOperation.PopupMenuItems.Wired, "Wired/Solid", .Wireframe)
                .AddNewPopupMenuItem(D3DGraphChart.D3DGraphicChart.cOperation.PopupMenuItems.N_A)
                .AddNewPopupMenuItem(D3DGraphChart.D3DGraphicChart.cOperation.PopupMenuItems.Help)
                .UserOperation.AllowUserScale = True

                .RemoveCallbackProc()
                .SetColorBar(D3DGraphChart.D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0.0, 8.0)
                .AspectRatio = New Microsoft.DirectX.Vector3(1, 1, 1)
                .PlotType = D3DGraphChart.D3DGraphicChart.PlotTypes.Polar

                .ZeroAxis = D3DGraphChart.D3DGraphicChart.PolarZeroAxis.PositiveYAxis
                .XTickNum = 4
                .YTickNum = 4
            End If

            ' A missing table clears the chart instead of leaving the previous plot in place.
            If Candela Is Nothing Then
                .SetData(CType(Nothing, Double(,)))
                .Draw3DMap()
                Exit Sub
            End If
            ' The axes are cloned so the conversion to degrees below does not change the radian
            ' arrays held by Candela; for example, PI/2 becomes 90.
            Dim mTheta() As Double = CType(Candela.AxisTheta.Clone(), Double())
            Dim mPhi() As Double = CType(Candela.AxisPhi.Clone(), Double())

            Dim i As Integer
            For i = 0 To mTheta.Length - 1
                mTheta(i) *= (180.0 / Math.PI)
            Next

            For i = 0 To mPhi.Length - 1
                mPhi(i) *= (180.0 / Math.PI)
            Next

            .SetData(mTheta, mPhi, Candela.AngularTable)
            .Draw3DMap()
        End With
    End Sub

    ''' <summary>
    ''' Runs only while the 0-degree slice is being edited. Its splined value at angle 0 becomes the
    ''' model's NormalIntensity; any value above 1E+10 is stored as 0 instead.
    ''' </summary>
    Public Sub UpdateCtrlPnt0_IntensityInfo()
        If GlobalVariables.gCurrentAzimuth = 0 Then
            Dim mZeroValue As Double = AngEditor.GetSplinedY(0)

            If mZeroValue > 1.0E+10 Then GlobalVariables.gData.NormalIntensity = 0 Else GlobalVariables.gData.NormalIntensity = mZeroValue
            Dim mAzimuth() As Double = GlobalVariables.gData.GetAzimuth()
            ' Walks slices through Slice(i + 1) for each index in the azimuth list. Every nonzero
            ' slice flagged LinkToZero gets its control point at angle 0 set to the same value, so
            ' all linked slices meet at the axis.
            For i As Integer = 0 To UBound(mAzimuth)
                Dim mSliceData As clsSliceData = GlobalVariables.gData.Slice(i + 1)
                If mSliceData.Azimuth <> 0 AndAlso mSliceData.LinkToZero = True Then
                    For j As Integer = 1 To mSliceData.CtrlPntCollection.Count
                        Dim pDataPnt As ctlChartClicker.ctlChartClicker.clsDataPnt
                        pDataPnt = mSliceData.CtrlPntCollection.Item(j)
                        If pDataPnt.Value.X = 0.0 Then
                            pDataPnt.Value.Y = mZeroValue
                            ' Pushing j past Count ends the inner loop after the first point found
                            ' at X = 0.
                            j = mSliceData.CtrlPntCollection.Count + 1
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Turning mirroring off first clears any mirror flags AngEditor holds, then disables mirrored
    ''' input.
    ''' </summary>
    Private Sub chkSymInput_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSymInput.CheckedChanged
        If chkSymInput.Checked Then
            AngEditor.MirrorInput = True
        Else
            AngEditor.ClearAllMirrorFlag()
            AngEditor.MirrorInput = False
        End If
    End Sub

#End Region

    Private Sub frmAngularEditor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        AngEditor.Focus()
    End Sub

    ''' <summary>
    ''' Ctrl+V pastes an image from the clipboard into AngEditor as the trace background. Escape
    ''' cancels a reference-point placement in progress, which raises SetRefPointCanceled.
    ''' </summary>
    Private Sub frmAngularEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control And e.KeyCode = Keys.V Then
            AngEditor.PasteImageFromClipboard()
        ElseIf e.KeyCode = Keys.Escape Then
            AngEditor.AbortRefPntSetting()
        End If
    End Sub

#Region " Initialized Events "

    ''' <summary>
    ''' Setting Angle_Ref1 and R_Ref2 here runs their TextChanged handlers, because mTEXTChangeEvent
    ''' is still True. Setting SelectedIndex also runs the angular-type handler, and the form
    ''' finishes by drawing the first preview.
    ''' </summary>
    Private Sub frmAngularEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Subroutine.DisableCloseButton(Me.Handle)
        Angle_Ref1.Text = CStr(0.0)
        R_Ref2.Text = CStr(0.5)
        AngEditor.AutoAddBoundaryPnt = True
        AngEditor.MirrorInput = chkSymInput.Checked
        Me.Text = "Beam shape profile editor (" & Format(gCurrentAzimuth, "0.00") & " deg)"
        AngEditor.StartWithDefault()
        UpdategDataCoordinateInfo()
        cboAngularType.SelectedIndex = 0

        Call UpdateFrm3DViewer()
    End Sub

#End Region

#Region " AngEditor EventHandlers "

    ''' <summary>
    ''' Copies AngEditor's control points into the current slice. An empty result clears the slice's
    ''' existing collection instead of replacing it; the linked zero value and the 3D preview are
    ''' then refreshed.
    ''' </summary>
    Private Sub AngEditor_DataAdded(ByVal sender As Object, ByVal PntID As Integer) Handles AngEditor.DataAdded
        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            Dim mCtrlPntCollection As Collection = AngEditor.GetCtrlPntCollection()
            If mCtrlPntCollection.Count = 0 Then
                .CtrlPntCollection.Clear()
            Else
                .CtrlPntCollection = mCtrlPntCollection
            End If
        End With
        UpdateCtrlPnt0_IntensityInfo()
        UpdateFrm3DViewer()
    End Sub

    ''' <summary>
    ''' Same synchronisation as AngEditor_DataAdded, run when an existing point is moved or edited.
    ''' </summary>
    Private Sub AngEditor_DataChanged(ByVal sender As Object, ByVal PntID As Integer) Handles AngEditor.DataChanged
        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            Dim mCtrlPntCollection As Collection = AngEditor.GetCtrlPntCollection
            If mCtrlPntCollection.Count = 0 Then
                .CtrlPntCollection.Clear()
            Else
                .CtrlPntCollection = mCtrlPntCollection
            End If
        End With
        UpdateCtrlPnt0_IntensityInfo()
        UpdateFrm3DViewer()

    End Sub

    ''' <summary>
    ''' Stores the pasted image on the current slice and sets LinkToZero to False, so
    ''' UpdateCtrlPnt0_IntensityInfo no longer overwrites this slice's angle-0 point.
    ''' </summary>
    Private Sub AngEditor_PasteBitmapDone(ByVal sender As Object) Handles AngEditor.PasteBitmapDone
        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            .OriginBitmap = AngEditor.GetOriginPicture()
            .LinkToZero = False
        End With

    End Sub

    ''' <summary>
    ''' Unchecks the button that started placement, so the same reference point can be armed again.
    ''' Numbers 0, 1 and 2 map to chkSetRef0, chkSetRef1 and chkSetRef2.
    ''' </summary>
    Private Sub AngEditor_SetRefPointCanceled(ByVal sender As Object, ByVal RefPntNum As System.Int32) Handles AngEditor.SetRefPointCanceled
        Select Case RefPntNum
            Case 0
                chkSetRef0.Checked = False
            Case 1
                chkSetRef1.Checked = False
            Case 2
                chkSetRef2.Checked = False
        End Select
    End Sub

    ''' <summary>
    ''' Runs after a reference point has been placed with the mouse. Its typed values are attached,
    ''' the arming button is unchecked, and the result is copied into the current slice. Any
    ''' exception only unchecks the button.
    ''' </summary>
    Private Sub AngEditor_SetRefPointDone(ByVal sender As Object, ByVal RefPntNum As System.Int32) Handles AngEditor.SetRefPointDone
        Select Case RefPntNum
            Case 0
                chkSetRef0.Checked = False
            Case 1
                Try
                    Dim mAngle As Double = CDbl(Angle_Ref1.Text)
                    Dim mIntensity As Double = CDbl(R_Ref1.Text)
                    Dim mValue As PointF = New PointF(mAngle, mIntensity)
                    AngEditor.SetRefPnt1Value(mValue)
                    chkSetRef1.Checked = False

                    ' Unchecked means polar mode. Here the intensity of reference point 2 comes
                    ' from the ratio of pixel distances to the origin; for example, ref1 = 1.0 at
                    ' 200 px and ref2 at 100 px gives 1.0 * 100 / 200 = 0.5. Writing R_Ref2.Text
                    ' then passes the value on through R_Ref2_TextChanged.
                    If chkChartType.Checked = False Then
                        Dim dY1 As Double = Subroutine.Distance(AngEditor.GetRefPntO_ImagePos, AngEditor.GetRefPnt1_ImagePos)
                        Dim dY2 As Double = Subroutine.Distance(AngEditor.GetRefPntO_ImagePos, AngEditor.GetRefPnt2_ImagePos)
                        R_Ref2.Text = CStr(AngEditor.GetRefPnt1_Intensity * dY2 / dY1)

                    End If

                Catch ex As Exception
                    chkSetRef1.Checked = False
                End Try
            Case 2
                Try
                    ' The polar intensity is derived before the boxes are read, so point 2
                    ' receives the computed value and not the old text.
                    If chkChartType.Checked = False Then
                        Dim dY1 As Double = Subroutine.Distance(AngEditor.GetRefPntO_ImagePos, AngEditor.GetRefPnt1_ImagePos)
                        Dim dY2 As Double = Subroutine.Distance(AngEditor.GetRefPntO_ImagePos, AngEditor.GetRefPnt2_ImagePos)
                        R_Ref2.Text = CStr(AngEditor.GetRefPnt1_Intensity * dY2 / dY1)
                    End If
                    Dim mAngle As Double = CDbl(Angle_Ref2.Text)
                    Dim mIntensity As Double = CDbl(R_Ref2.Text)
                    Dim mValue As PointF = New PointF(mAngle, mIntensity)
                    AngEditor.SetRefPnt2Value(mValue)
                    chkSetRef2.Checked = False
                Catch ex As Exception
                    chkSetRef2.Checked = False
                End Try
        End Select
        UpdategDataCoordinateInfo()
    End Sub

    ''' <summary>
    ''' Checking a button puts AngEditor into placement mode for that point. Unchecking does nothing
    ''' here; the Done and Canceled handlers uncheck the button once placement ends.
    ''' </summary>
    Private Sub chkSetRef0_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetRef0.CheckedChanged
        If chkSetRef0.Checked Then
            AngEditor.MouseSetRefPntO()
        End If
    End Sub

    Private Sub chkSetRef1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetRef1.CheckedChanged
        If chkSetRef1.Checked Then
            AngEditor.MouseSetRefPnt1()
        End If
    End Sub

    Private Sub chkSetRef2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSetRef2.CheckedChanged
        If chkSetRef2.Checked Then
            AngEditor.MouseSetRefPnt2()
        End If
    End Sub

#End Region

#Region " Coordinate information "

    ''' <summary>
    ''' Loads the current slice into AngEditor and the text boxes, then points the 3D preview's
    ''' polar cut at the same azimuth. The text-change guard stays off throughout so the loaded
    ''' values are not echoed back.
    ''' </summary>
    Public Sub UpdateAngEditor()
        With AngEditor
            Dim mSliceData As clsSliceData
            mTEXTChangeEvent = False
            mSliceData = GlobalVariables.gData.Slice(gCurrentAzimuth)
            If mSliceData.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Polar Then
                AngEditor.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Polar
                ' Setting Checked in code does not reach chkChartType_CheckedChanged, which
                ' handles Click, so loading a slice does not reset the editor to defaults.
                chkChartType.Checked = False
                chkChartType.Text = "Polar"
                chkSetRef0.Enabled = True
                ' In polar mode the ref-2 intensity is derived from distances, so its box is
                ' locked and only the origin button, chkSetRef0, is usable.
                R_Ref2.Enabled = False
            Else
                AngEditor.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Rect
                chkChartType.Checked = True
                chkChartType.Text = "Rectangular"
                chkSetRef0.Enabled = False
                R_Ref2.Enabled = True
            End If
            .SetOriginPicture(mSliceData.OriginBitmap)
            .SetRefPnt0(mSliceData.RefPnt0)
            .SetRefPnt1(mSliceData.RefPnt1)
            .SetRefPnt1Value(mSliceData.RefPntValue1)
            .SetRefPnt2(mSliceData.RefPnt2)
            .SetRefPnt2Value(mSliceData.RefPntValue2)
            .SetCtrlPnt(mSliceData.CtrlPntCollection)

            .MirrorInput = chkSymInput.Checked

            Angle_Ref1.Text = CStr(.GetRefPnt1_Angle)
            Angle_Ref2.Text = CStr(.GetRefPnt2_Angle)
            R_Ref1.Text = CStr(.GetRefPnt1_Intensity)
            R_Ref2.Text = CStr(.GetRefPnt2_Intensity)

        End With
        Me.Text = "Beam shape profile editor (" & Format(gCurrentAzimuth, "0.00") & " deg)"
        frm3DViewer.D3DCandelaPreview.PolarCutProfileAngle = gCurrentAzimuth
        frm3DViewer.D3DCandelaPreview.Draw3DMap()
        mTEXTChangeEvent = True
    End Sub

    ''' <summary>
    ''' Copies the editor's chart mode, reference pixel positions, reference values and background
    ''' image into the current slice. It is the reverse of UpdateAngEditor.
    ''' </summary>
    Public Sub UpdategDataCoordinateInfo()
        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            .ChartType = AngEditor.ChartType
            .RefPnt0 = AngEditor.GetRefPntO_ImagePos
            .RefPnt1 = AngEditor.GetRefPnt1_ImagePos
            .RefPnt2 = AngEditor.GetRefPnt2_ImagePos
            .RefPntValue1 = New PointF(AngEditor.GetRefPnt1_Angle, AngEditor.GetRefPnt1_Intensity)
            .RefPntValue2 = New PointF(AngEditor.GetRefPnt2_Angle, AngEditor.GetRefPnt2_Intensity)
            .OriginBitmap = AngEditor.GetOriginPicture()
        End With

    End Sub

#End Region

    Private Sub frmAngularEditor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        AngEditor.Focus()
    End Sub

    ''' <summary>
    ''' Handles clicks on the mode toggle; unchecked means Polar and checked means Rectangular.
    ''' Switching resets AngEditor with StartWithDefault, writes the defaults into the slice and
    ''' shows them in the text boxes with the guard off.
    ''' </summary>
    Private Sub chkChartType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkChartType.Click
        Dim ChkModePolar As Boolean = False
        Dim ChkModeRect As Boolean = True

        mTEXTChangeEvent = False
        Select Case chkChartType.Checked
            Case ChkModePolar
                chkChartType.Text = "Polar"
                AngEditor.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Polar

                chkSetRef0.Enabled = True

                R_Ref2.Enabled = False
            Case ChkModeRect
                chkChartType.Text = "Rectangular"
                AngEditor.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Rect
                chkSetRef0.Enabled = False

                R_Ref2.Enabled = True
        End Select
        AngEditor.MirrorInput = chkSymInput.Checked

        AngEditor.StartWithDefault()

        UpdategDataCoordinateInfo()
        With AngEditor
            Angle_Ref1.Text = CStr(.GetRefPnt1_Angle)
            Angle_Ref2.Text = CStr(.GetRefPnt2_Angle)
            R_Ref1.Text = CStr(.GetRefPnt1_Intensity)
            R_Ref2.Text = CStr(.GetRefPnt2_Intensity)
        End With
        mTEXTChangeEvent = True
    End Sub

    ''' <summary>
    ''' Replaces the control points at -90 and 90 degrees with new intensities. DeleteData takes a
    ''' 1-based position, hence idx + 1, and the points are re-read between the two passes because
    ''' the first pass changes their positions.
    ''' </summary>
    Public Sub AngEditor_FixedPntDataChanged(ByVal ValueAt90 As Double, ByVal ValueAtN90 As Double)

        Dim pPnts() As System.Drawing.PointF = AngEditor.GetCtrlPnt()
        If pPnts Is Nothing Then Exit Sub

        Dim index, idx As Integer
        For idx = 0 To UBound(pPnts)
            If pPnts(idx).X = -90.0! Then
                AngEditor.DeleteData(idx + 1)
                AngEditor.AddCtrlPnt(New PointF(-90, ValueAtN90), True)
            End If
        Next

        pPnts = AngEditor.GetCtrlPnt()
        For index = 0 To UBound(pPnts)
            If pPnts(index).X = 90.0! Then
                AngEditor.DeleteData(index + 1)
                AngEditor.AddCtrlPnt(New PointF(90, ValueAt90), True)
            End If
        Next

        ' Afterwards the points are copied into the slice and the zero-linked value and the
        ' preview are refreshed, as in the DataAdded handler.
        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            Dim mCtrlPntCollection As Collection = AngEditor.GetCtrlPntCollection
            If mCtrlPntCollection.Count = 0 Then
                .CtrlPntCollection.Clear()
            Else
                .CtrlPntCollection = mCtrlPntCollection
            End If
        End With
        UpdateCtrlPnt0_IntensityInfo()
        UpdateFrm3DViewer()
    End Sub

    Private Sub btnMoveBoundarPnt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveBoundarPnt.Click
        frmMoveFixPnt.Show()
    End Sub

    ''' <summary>
    ''' Moves between modes. Leaving Table when a candela table exists asks first, because gData is
    ''' replaced. On refusal the combo returns to "Table", which runs this handler again; since
    ''' mAngularType is still Table, that call exits at once. Lambertian and Uniform switch
    ''' directly, and picking the current mode does nothing.
    ''' </summary>
    Private Sub cboAngularType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAngularType.SelectedIndexChanged
        Dim AupType As Object = cboAngularType.SelectedItem
        Select Case AupType
            Case "Lambertian"

                Select Case mAngularType
                    Case AngularType.Table
                        If GlobalVariables.gData.Candela Is Nothing Then
                            Call AngularType2LambertianMode()
                            mAngularType = AngularType.Lambertian
                        Else
                            If MsgBox("Angular data will be deleted. Continue?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
                                Call AngularType2LambertianMode()
                                mAngularType = AngularType.Lambertian
                            Else
                                cboAngularType.SelectedItem = "Table"
                            End If
                        End If

                    Case AngularType.Lambertian
                    Case AngularType.Uniform
                        Call AngularType2LambertianMode()
                        mAngularType = AngularType.Lambertian
                End Select


            Case "Uniform"
                Select Case mAngularType
                    Case AngularType.Table
                        If GlobalVariables.gData.Candela Is Nothing Then
                            Call AngularType2UniformMode()
                            mAngularType = AngularType.Uniform
                        Else
                            If MsgBox("Angular data will be deleted. Continue?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.Yes Then
                                Call AngularType2UniformMode()
                                mAngularType = AngularType.Uniform
                            Else
                                cboAngularType.SelectedItem = "Table"
                            End If
                        End If
                    Case AngularType.Lambertian
                        Call AngularType2UniformMode()
                        mAngularType = AngularType.Uniform
                    Case AngularType.Uniform
                End Select
            Case "Table"
                If mAngularType = AngularType.Table Then Exit Sub
                Call AngularType2TableMode()
                mAngularType = AngularType.Table
        End Select
    End Sub

    ''' <summary>
    ''' Replaces gData with a single empty slice at azimuth 0. gData is swapped before
    ''' UpdategDataCoordinateInfo so the editor state is written into the new slice, and the azimuth
    ''' selector is reset to show only 0.
    ''' </summary>
    Private Sub AngularType2LambertianMode()

        Dim newData As New clsSphereData
        Dim newSlice As New clsSliceData(0)
        newData.AddSlice(newSlice)

        GlobalVariables.gData = newData

        GlobalVariables.gCurrentAzimuth = 0
        AngEditor.StartWithDefault()

        UpdategDataCoordinateInfo()

        frmAngSelector.ctrlAngSelector.ClearAngles()
        frmAngSelector.ctrlAngSelector.AddAngle(0.0)
        frmAngSelector.UpdateCBoxSelector()

        ' Adds 19 points from -90 to 90 in 10-degree steps with intensity cos(angle); for example,
        ' 0 gives 1, 60 gives 0.5, and both ends come out at a near-zero floating value.
        For di As Integer = 0 To 18
            AngEditor.AddCtrlPnt(New PointF(-90 + 10 * di, Math.Cos(Math.PI / 180.0 * (-90 + 10 * di))), True)
        Next

        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            Dim mCtrlPntCollection As Collection = AngEditor.GetCtrlPntCollection
            If mCtrlPntCollection.Count = 0 Then
                .CtrlPntCollection.Clear()
            Else
                .CtrlPntCollection = mCtrlPntCollection
            End If
        End With
        ' The generated profile is then locked: the editor, GroupBox1 and the azimuth selector are
        ' all disabled until Table mode re-enables them.
        AngEditor.Enabled = False
        Me.GroupBox1.Enabled = False
        frmAngSelector.Enabled = False
        UpdateCtrlPnt0_IntensityInfo()
        Call UpdateFrm3DViewer()
    End Sub

    ''' <summary>
    ''' Builds a single-slice model as in Lambertian mode, but gives all 19 points, from -90 to 90,
    ''' an intensity of 1.0.
    ''' </summary>
    Private Sub AngularType2UniformMode()

        Dim newData As New clsSphereData
        Dim newSlice As New clsSliceData(0)
        newData.AddSlice(newSlice)

        GlobalVariables.gData = newData

        GlobalVariables.gCurrentAzimuth = 0
        AngEditor.StartWithDefault()

        UpdategDataCoordinateInfo()

        frmAngSelector.ctrlAngSelector.ClearAngles()
        frmAngSelector.ctrlAngSelector.AddAngle(0.0)
        frmAngSelector.UpdateCBoxSelector()

        For di As Integer = 0 To 18
            AngEditor.AddCtrlPnt(New PointF(-90 + 10 * di, 1.0), True)
        Next


        With GlobalVariables.gData.Slice(gCurrentAzimuth)
            Dim mCtrlPntCollection As Collection = AngEditor.GetCtrlPntCollection
            If mCtrlPntCollection.Count = 0 Then
                .CtrlPntCollection.Clear()
            Else
                .CtrlPntCollection = mCtrlPntCollection
            End If
        End With
        AngEditor.Enabled = False
        Me.GroupBox1.Enabled = False
        frmAngSelector.Enabled = False
        UpdateCtrlPnt0_IntensityInfo()

        Call UpdateFrm3DViewer()
    End Sub

    ''' <summary>
    ''' Returns to editable Table mode by re-enabling the controls and starting from a fresh single
    ''' empty slice at azimuth 0, with no control points added. It repeats the caller's own check
    ''' and exits early if already in Table mode.
    ''' </summary>
    Private Sub AngularType2TableMode()

        If mAngularType = AngularType.Table Then Exit Sub

        AngEditor.Enabled = True
        Me.GroupBox1.Enabled = True
        frmAngSelector.Enabled = True

        GlobalVariables.gData = New clsSphereData
        Dim newSlice As New clsSliceData(0)

        GlobalVariables.gData.AddSlice(newSlice)

        GlobalVariables.gCurrentAzimuth = 0
        AngEditor.StartWithDefault()
        UpdategDataCoordinateInfo()
        frmAngSelector.ctrlAngSelector.ClearAngles()
        frmAngSelector.ctrlAngSelector.AddAngle(0.0)
        frmAngSelector.UpdateCBoxSelector()

        Call UpdateFrm3DViewer()

    End Sub

End Class
