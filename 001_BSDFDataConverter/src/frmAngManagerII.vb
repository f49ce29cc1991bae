Imports MathTool
Imports D3DGraphChart
Imports ControL_GraphChart2D

Public Class frmAngManagerII
    ''' <summary>
    ''' This is True from this form's Move handler until LocationChanged. Other forms can read it
    ''' while this form repositions the incident ray selector.
    ''' </summary>
    Public FormMoving As Boolean = False ' this variable is used to prevent the re-entry
    Private mTEXTChangeEvent As Boolean = True

    ''' <summary>
    ''' Form angular editor loading procedure here
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmAngManagerII_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' forbid to close it by clicking the middle corner
        DisableCloseButton(Me.Handle)

        ' The title is set only at load and is not refreshed when the azimuth changes. For
        ' example, 45 gives "45.00 deg".
        Me.Text = "Beam shape profile editor (" & Format(gCurrentAzimuth, "0.00") & " deg)"

        ' The designer sets None. Restricted is the only mode whose MouseMove branch edits data,
        ' so dragging works only after Load.
        AngEditor_Chart2D._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.Restricted
        AngEditor_Chart2D._Frame_Color = Me.BackColor
        AngEditor_Chart2D.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.None
        Label3.BackColor = AngEditor_Chart2D._Frame_Color
        RBtn_BSDF.BackColor = AngEditor_Chart2D._Frame_Color
        RBtn_Intensity.BackColor = AngEditor_Chart2D._Frame_Color

    End Sub

#Region "Angular (curve) Editor"
    ''' <summary>
    ''' While this is False, the combo box handler ignores index changes made by code.
    ''' </summary>
    Private mCBOEVENT As Boolean = True
    Private Sub CtrlAngSelector_SelectedAzimuthAngleChanged() Handles CtrlAngSelector.SelectedAzimuthAngleChanged
        ' this function enables to change the current azimuth angle according to mouse click on the angular slector
        ' curve editing result update will be conducted here as well

        If CBox_AziAngle Is Nothing Then
            Exit Sub
        End If

        ' The flag is cleared so that setting SelectedIndex below does not make the combo handler
        ' push the index back into the selector and redraw the 3D view a second time.
        mCBOEVENT = False

        If CBox_AziAngle.Items.Count = 0 Then
            ' The flag must be restored on every exit path. If it stayed False, the combo box
            ' would ignore user selections from then on.
            mCBOEVENT = True
            Exit Sub
        End If

        ' This relies on the combo list holding the selector's angles in the same order.
        ' UpdateCBoxSelector fills it that way from GetAngles.
        CBox_AziAngle.SelectedIndex = CtrlAngSelector.SelectedID
        gCurrentAzimuth = CDbl(CtrlAngSelector.GetSelectAngle())

        mCBOEVENT = True

        ' When the flag is off, this handler changes the selection but does not redraw the editor
        ' or the 3D view.
        If gAngEditorUpdateFlag = True Then
            ' in absolutely addmode, we dont want to call for the angular editor update from here because the add mode require the visiual control 
            ' when the flag is cleared, otherwise no temp point system will be added afterwhile a big ball will be found in the chart.
            If gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC) Is Nothing Then
                Exit Sub
            End If

            UpdateAngularEditor()
            UpdateFrm3DViewer()
        End If

    End Sub

    Private Sub CBox_AziAngle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBox_AziAngle.SelectedIndexChanged
        ' this function is to update the current azimuth angle according to combobox selector
        ' curve editing result update will be conducted here as well

        If mCBOEVENT = False Then
            Exit Sub
        End If

        ' gCurrentAzimuth is not set here; only the selector's own handler sets it.
        CtrlAngSelector.SelectedID = CBox_AziAngle.SelectedIndex
        UpdateFrm3DViewer()

    End Sub

    Public Sub UpdateCBoxSelector()
        ' this routine is to update the combobox selector, however, there are two events are conveniently designed to response for
        ' the development of current azimuth angle, one should be 'controlAngSelector_SelectedAzimuthAngleChanged()', which ensures 
        ' to response to the connected angular selector. The another one should be this routine which ensures to check the azimuth angle 
        ' when the combobox selector lists are changed. All questions should be considered again if any doubt comes up.

        Dim mTempEvent As Boolean
        ' The previous flag value is saved and restored rather than forced back to True. A caller
        ' that already turned the flag off keeps it off after the list is refilled.
        mTempEvent = mCBOEVENT
        mCBOEVENT = False

        Dim i As Integer
        Dim buf As String

        With CBox_AziAngle
            ' Any SelectedIndexChanged raised while clearing or refilling the list is ignored,
            ' because the flag is False.
            .Items.Clear()
            For i = 0 To UBound(CtrlAngSelector.GetAngles())
                buf = CStr(CtrlAngSelector.GetAngles()(i))
                ' Btn_Del_Click parses this text back with CSng to choose the angle to delete, so
                ' the text must keep the angle's value.
                .Items.Add(buf)
            Next
        End With

        mCBOEVENT = mTempEvent

    End Sub

    Public Sub UpdateFrm3DViewer()
        ' This subrotine is to update the data related to 3D viewer, whenever the data bank is changed (ctrl-point moving or switch current angle),
        ' the update subroutine should be called

        Dim temp As clsBSDFDistribute

        If gData_LoadChk = False Then
            Exit Sub
        End If

        ' The candela is rebuilt on every call from the Beta chart's current fitted A, B and g.
        ' For that reason the handlers in this form update the Beta chart before calling this
        ' routine.
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).MakeCandela(frmBetaChart.fittedA, frmBetaChart.fittedB, frmBetaChart.fittedg, 20, 36)

        If frm3DViewer.RB_Origin.Checked = True Then
            UpdateCandelaPreview(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Candela) ' draw the candeals arranged by using the original data (angular distribution table)
        Else
            temp = New clsBSDFDistribute("ABg", gIncAngle_INC, gAziAngle_INC)
            GenBSDFIntensityDistributebyABg(temp, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g, 90, 360)
            UpdateCandelaPreview(temp)
        End If

        ' The integrated value always comes from the sphere's own candela, even when the preview
        ' shows the ABg model.
        UpdateIntegralValue(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Candela)

    End Sub

    Public Sub UpdateFrm3DViewer_ReadOnly()
        ' This subrotine is to update the data related to 3D viewer, 
        ' Read only (only update to view the surface data)


        If gData_LoadChk = False Then
            Exit Sub
        End If

        ' Unlike UpdateFrm3DViewer, this routine never creates a candela that does not exist yet.
        ' With no candela it leaves the preview untouched.
        If gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Candela Is Nothing Then
            Exit Sub
        End If

        ' Only single-slice spheres are rebuilt here; spheres with more slices keep their existing
        ' candela.
        If gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).SliceCount() = 1 Then
            gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).MakeCandela(frmBetaChart.fittedA, frmBetaChart.fittedB, frmBetaChart.fittedg, 20, 36)
        End If

        ' The integrated value is refreshed only in the measured-data branch; in ABg mode the
        ' label keeps its previous text.
        If frm3DViewer.RB_Origin.Checked Then
            UpdateCandelaPreview(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Candela) ' draw the candeals arranged by using the original data (angular distribution table)
            UpdateIntegralValue(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Candela)
        Else
            Dim temp As clsBSDFDistribute
            temp = New clsBSDFDistribute("ABg", gIncAngle_INC, gAziAngle_INC)
            GenBSDFIntensityDistributebyABg(temp, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B, gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g, 90, 360)
            UpdateCandelaPreview(temp)
        End If

    End Sub

    ''' <summary>
    ''' Candela must not be Nothing. The format "0.####" shows 12.345678 as "12.3457" and 3 as "3".
    ''' </summary>
    Private Sub UpdateIntegralValue(ByRef Candela As clsBSDFDistribute)
        frm3DViewer.Label_Integral.Text = "Integrated value: " + Format(Candela.IntegratedVal, "0.####")
    End Sub

    Public Sub UpdateCandelaPreview(ByRef Candela As clsBSDFDistribute)
        Dim theta() As Double, phi() As Double
        Dim value(,) As Double
        Dim mArrow() As clsArrowPlotEngine

        Try

            ' Show the result on the preview control
            With frm3DViewer.D3DCandelaPreview

                ' Device setup and popup menus are done once, on the first call that finds the
                ' preview uninitialized.
                If .isInitialized = False Then
                    .Visible = True
                    .InitializeD3DDevice()
                    .ClearPopupMenu()
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Light, "Light", .Light)
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.AlphaBlend, "AlphaBlend", .AlphaBlend)
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Wired, "Wired/Solid", .Wireframe)
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Line)
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Property)
                    .AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.About)
                    .UserOperation.AllowUserScale = True
                    .RemoveCallbackProc()
                    .SetColorBar(D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, 8)
                    .AspectRatio = New Microsoft.DirectX.Vector3(1, 1, 1)
                    .PlotType = D3DGraphicChart.PlotTypes.Polar
                    .ZeroAxis = D3DGraphicChart.PolarZeroAxis.PositiveYAxis
                    .XTickNum = 4
                    .YTickNum = 4
                End If

                ' With no candela the surface is cleared, but the arrows are still drawn, so the
                ' incident direction stays visible.
                If Candela Is Nothing Then
                    ' if no data contained in the candela distriubtion data bank, then we need to display nothing
                    value = Nothing
                    .SetData(value)

                    ReDim mArrow(1)
                    ' The arrow pair is built the same way in both branches. Keep the two copies
                    ' identical so the arrows do not change when the data disappears.
                    mArrow(0) = New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, gIncAngle_INC, gAziAngle_INC, False, D3DGraphicChart.PolarZeroAxis.PositiveYAxis)
                    mArrow(1) = New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, gIncAngle_INC, 180 + gAziAngle_INC, True, D3DGraphicChart.PolarZeroAxis.PositiveYAxis) ' y axis

                    mArrow(0).SolidOrLineStru = False
                    mArrow(1).SolidOrLineStru = False

                    .Set3DArrowList(mArrow)
                    .DrawArrowOrNot = True

                    .Draw3DMap()

                    Exit Sub
                End If

                ' The axis arrays are cloned, so the preview holds its own copies of theta and
                ' phi.
                theta = Candela.AxisTheta.Clone
                phi = Candela.AxisPhi.Clone

                ' fill the candela distribution table on the 2D plotting engine
                ReDim mArrow(1)
                mArrow(0) = New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, gIncAngle_INC, gAziAngle_INC, False, D3DGraphicChart.PolarZeroAxis.PositiveYAxis)
                mArrow(1) = New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, gIncAngle_INC, 180 + gAziAngle_INC, True, D3DGraphicChart.PolarZeroAxis.PositiveYAxis) ' y axis

                mArrow(0).SolidOrLineStru = False
                mArrow(1).SolidOrLineStru = False

                .Set3DArrowList(mArrow)
                .DrawArrowOrNot = True

                .SetData(theta, phi, Candela.AngularTable)
                .Draw3DMap()

            End With
        Catch ex As Exception
            ' Every exception raised in the block above lands here, not only failures from
            ' InitializeD3DDevice.
            Dim result As Microsoft.VisualBasic.MsgBoxResult
            result = MsgBox("Unable to initiate your Direct3D device, it probably is because your DirectX 9.0 has not been correcly installed.  Do you want to download the DirectX 9.0 redistribution pack from Microsoft Official website?", _
                            MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton1, "Warning")
            If result = MsgBoxResult.Yes Then
                System.Diagnostics.Process.Start("http://www.microsoft.com/downloads/details.aspx?familyid=C1367BC3-4676-481A-BFAA-5C15D1D7199D&displaylang=en")
            End If
        End Try

    End Sub

    Public Sub UpdateCtrlPnt0_IntensityInfo()
        ' Normal intensity is defined by the intensity value at BSDF = 0. Because intensity BSDF curve maybe be changed into B-Spline data structure,
        ' it cannot find the location of control point at any give vertical angle if original point location is changed
        'Therefore, a consistly updated information, normal intensity, has to be calculated and updated at every time after control point pnt0 is updated
        ' normal intensity will also be applied in 3D intensity distribution

        ' This subroutine will be only called after control point 0 is updated in the chart

        '----------------------------------------------------
        Dim Ave_Bck As Double

        ' This routine acts only when the current azimuth is exactly 0; any other azimuth leaves
        ' the sphere untouched.
        If gCurrentAzimuth = 0 Then

            ' By the check below, a return above 1e10 marks an empty chart and is stored as zero
            ' normal intensity.
            Ave_Bck = AngEditor_Chart2D.getYatX("curve0", 0) ' gives value at theta = 0 (Normal), which is the mean backgroudVal in this case

            ' update the normal intensity information
            If Ave_Bck > 10000000000.0 Then ' this situation only happen when the chart is empty, IF no value is detected at theta = 0, zero is return to normal intensity value directly
                gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).NormalIntensity = 0
            Else ' then we get the average value on theta = 0 at the avewidth from each slice
                gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).NormalIntensity = Ave_Bck
            End If

            Dim mAziData() As Double, Slice As clsSliceData, i As Integer, TempPnt As PointF
            mAziData = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth

            ' update the normal intensity information in each slice (control point 0 is updated)
            For i = 0 To UBound(mAziData)

                ' Beginning to process data
                Slice = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Slice(i + 1)
                ' put the data into the temp linklist

                If Slice.Azimuth = 0 Then
                    GoTo NextSlice
                End If

                ' Only slices marked as linked to zero follow the azimuth 0 value.
                If Slice.LinkToZero = False Then
                    GoTo NextSlice
                End If

                ' modify all the control points data information. If linked, then y value should be the aveY value
                Dim j As Integer
                ' Collection items are 1-based.
                For j = 1 To Slice.CtrlPntCollection.Count()
                    TempPnt = Slice.CtrlPntCollection.Item(j)
                    If TempPnt.X = 0 Then
                        TempPnt.Y = Ave_Bck
                        Slice.CtrlPntCollection.Add(TempPnt, , j)
                        Slice.CtrlPntCollection.Remove(j + 1)
                        ' Setting j past Count ends the For loop after this pass, so only the
                        ' first point with X = 0 in each slice is handled.
                        j = Slice.CtrlPntCollection.Count + 1
                    End If
                Next j

NextSlice:
            Next i

        End If

    End Sub

#End Region

#Region "Form operation and update"

    '------------------------------------------------------------------
    Private Sub frmAngularEditor_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        frmIncRaySelector.BringToFront()
        AngEditor_Chart2D.Focus() 'always let us to keep using the mouse wheel to zoom in/out the screen display
    End Sub

    Private Sub frmAngularEditor_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        AngEditor_Chart2D.Focus() ' always let us to keep using the mouse wheel to zoom in/out the screen display
    End Sub

    Private Sub BtnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnApply_Fbd.Click
        ' This sub is to apply the radius to all the current drawn data

        If gData_LoadChk = False Then
            Exit Sub
        End If

        ' The subtract set is used when that view is chosen. A missing subtract sphere makes the
        ' code fall back to the origin set and switch the menu checks to match.
        If frmMain.SubtractToolStripMenuItem1.Checked = True Then
            If Not gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC) Is Nothing Then
                ' CDbl raises an exception for empty or non-numeric text in either box, and it
                ' parses with the current culture.
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd = CDbl(TxtFbdAng_Fwd.Text) ' update the forbidden angular radius
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck = CDbl(TxtFbdAng_Bck.Text) ' update the forbidden angular radius

                If RBtn_Intensity.Checked = True Then
                    ' gData_Drawn is rebuilt from the source sphere in the display type chosen by
                    ' the radio buttons.
                    gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY) ' update the surface data
                Else
                    gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF) ' update the surface data
                End If
            Else
                MsgBox("Error in loading the subtract profile, original profile is shown in this case!", , "Error")
                frmMain.SubtractToolStripMenuItem1.Checked = False
                frmMain.OriginToolStripMenuItem1.Checked = True

                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd = CDbl(TxtFbdAng_Fwd.Text) ' update the forbidden angular radius
                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck = CDbl(TxtFbdAng_Bck.Text) ' update the forbidden angular radius
                If RBtn_Intensity.Checked = True Then
                    gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY) ' update the surface data
                Else
                    gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF) ' update the surface data
                End If
            End If
        ElseIf frmMain.OriginToolStripMenuItem1.Checked Then
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd = CDbl(TxtFbdAng_Fwd.Text) ' update the forbidden angular radius
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck = CDbl(TxtFbdAng_Bck.Text) ' update the forbidden angular radius

            If RBtn_Intensity.Checked = True Then
                gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY) ' update the surface data
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd(gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC), CDbl(TxtFbdAng_Fwd.Text), CDbl(TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF) ' update the surface data
            End If
        End If

        ' The order matters: the editor first, then the Beta chart refit, then the 3D view, which
        ' reads the fitted A, B and g.
        UpdateAngularEditor()

        UpdateBetaChart()
        UpdateFrm3DViewer()

        ' we also need to save the result in, we have to reload the ABg again.
        If Dialog_SaveFile_Table Is Nothing = False Then
            Dialog_SaveFile_Table.Close()
        End If

        If Dialog_SaveFile_ABg Is Nothing = False Then
            Dialog_SaveFile_ABg.Close()
        End If


        gDialogSave_ABg_Chk = False
        gDialogSave_Table_Chk = False

    End Sub
    Private Sub AngEditor_Chart2D_MouseDoubleClickOnXaxisRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AngEditor_Chart2D.MouseDoubleClickOnXaxisRegion
        ' EMPTY
    End Sub
    Private Sub AngEditor_Chart2D_MouseDoubleClickOnYaxisLowerRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AngEditor_Chart2D.MouseDoubleClickOnYaxisLowerRegion
        If GroupBox_Y.Visible Then : GroupBox_Y.Visible = False : Else : GroupBox_Y.Visible = True : End If
    End Sub

    ' This window is to operate the angular data in polar format
#Region "Chart mouse event handler"
    Private Sub AngEditor_Chart2D_MouseDoubleClickOnYaxisUpperRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AngEditor_Chart2D.MouseDoubleClickOnYaxisUpperRegion
        If GroupBox_Y.Visible Then : GroupBox_Y.Visible = False : Else : GroupBox_Y.Visible = True : End If
    End Sub


    ''' <summary>
    ''' The right button never starts a drag. A drag starts only when MouseMove has already found a
    ''' point under the cursor.
    ''' </summary>
    Private Sub AngEditor_Chart2D_MouseDown(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As System.Double, ByVal yvalue As System.Double) Handles AngEditor_Chart2D.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Right Then
            Select Case mOPMode
                Case OperationMode.Normal
                    If mMouseOnPntID <> -1 Then
                        mOPMode = OperationMode.MovingCtrlPnt
                    End If
            End Select
        End If
    End Sub

    Private Sub AngEditor_Chart2D_MouseUp(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As System.Double, ByVal yvalue As System.Double) Handles AngEditor_Chart2D.MouseUp
        If mOPMode = OperationMode.MovingCtrlPnt Then
            mOPMode = OperationMode.Normal
        End If
    End Sub

    Private Sub AngEditor_Chart2D_MouseMove(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As System.Double, ByVal yvalue As System.Double) Handles AngEditor_Chart2D.MouseMove
        mCurrentMousePos = e.Location
        Select Case mOPMode
            Case OperationMode.Normal
                ' Hit testing runs on every move while idle. The ID found here stays fixed for the
                ' whole drag that MouseDown starts.
                mMouseOnPntID = GetOnPntID(e.Location)
                If (mMouseOnPntID <> -1) Then
                    AngEditor_Chart2D.Cursor = Cursors.Hand
                Else
                    AngEditor_Chart2D.Cursor = Cursors.Cross
                End If
                AngEditor_Chart2D.Refresh()
            Case OperationMode.MovingCtrlPnt

                ' curve name uses default "curve0"
                ' do the movement
                If AngEditor_Chart2D.GetCurveData("curve0") Is Nothing Then Exit Sub

                Dim tmpPtX() As Double, tmpPtY() As Double
                ' The indices of tmpPtX match those returned by GetOnPntID, since both read
                ' "curve0".
                AngEditor_Chart2D.GetCurveData("curve0", tmpPtX, tmpPtY)
                Dim newVal As Chart2D.dblPoint

                ' get the point value in curve coordinates
                newVal = AngEditor_Chart2D.ConvertPBPosToXY(e.Location)
                ' new coordinate val

                Dim InvFlag As Boolean

                Select Case AngEditor_Chart2D._CtrlPntMovingWay
                    Case Chart2D.CtrlPntMovingWays.None
                        '#########################################################################################################################################
                        '############### Fixed in the exclusion zone, no value is allowed to change        ###########################################################
                        '#########################################################################################################################################
                    Case Chart2D.CtrlPntMovingWays.Restricted '#########################################################################################
                        '############### 1) Fixed in the exclusion zone                                   ###########################################################
                        '############### 2) begin not equal or less than zero in any conditions at middle ###########################################################
                        '############### 3) end not grater than zero at endpoint                          ###########################################################
                        '#########################################################################################################################################

                        ' (1) Update the curve editor
                        InvFlag = gData_Drawn.ChkSingleData_FbdZone(gIncAngle_INC, gAziAngle_INC, gCurrentAzimuth, tmpPtX(mMouseOnPntID))
                        If InvFlag = True Then
                        Else
                            ' gData_Drawn takes the value in the displayed type, BSDF or
                            ' intensity. The source data set takes it converted to the raw type
                            ' below.
                            gData_Drawn.UpdateSingleData(gIncAngle_INC, gAziAngle_INC, gCurrentAzimuth, tmpPtX(mMouseOnPntID), newVal.Y)

                            Dim tempDataType As clsSphereData.DataTypes
                            If RBtn_BSDF.Checked Then
                                tempDataType = clsSphereData.DataTypes.BSDF
                            Else
                                tempDataType = clsSphereData.DataTypes.INTENSITY
                            End If
                            Dim tempVal As PointF = New PointF(tmpPtX(mMouseOnPntID), newVal.Y)

                            ' convert from the tempDataType to original hemispherical dataype
                            Dim tempConv As PointF = clsSurfaceScatterData.DataTypeConvertion(tempVal, tempDataType, gData_RawDataType)


                            ' Edits go to the subtract set when that view is chosen. If the
                            ' subtract sphere is missing, both menu checks are switched, so later
                            ' edits go to the origin set.
                            If frmMain.SubtractToolStripMenuItem1.Checked = True Then


                                ' (2) We need to update the original data
                                If Not gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC) Is Nothing Then
                                    gData_Subtract.UpdateSingleData(gIncAngle_INC, gAziAngle_INC, gCurrentAzimuth, tmpPtX(mMouseOnPntID), tempConv.Y)
                                Else
                                    MsgBox("Error in loading the subtract profile, original profile is shown in this case!", , "Error")
                                    frmMain.SubtractToolStripMenuItem1.Checked = False
                                    frmMain.OriginToolStripMenuItem1.Checked = True

                                    gData_Origin.UpdateSingleData(gIncAngle_INC, gAziAngle_INC, gCurrentAzimuth, tmpPtX(mMouseOnPntID), tempConv.Y)
                                End If
                            ElseIf frmMain.OriginToolStripMenuItem1.Checked Then
                                ' (2) We need to update the original data
                                gData_Origin.UpdateSingleData(gIncAngle_INC, gAziAngle_INC, gCurrentAzimuth, tmpPtX(mMouseOnPntID), tempConv.Y)
                            End If

                            ' (2) Update gdata_drawn point
                            UpdateAngularEditor()
                            ' Each mouse-move event during a drag runs this whole chain: the
                            ' editor redraw, the Beta chart fit and the 3D redraw.
                            UpdateBetaChart()

                            ' (3) Update the 3D viewer if it is visible.
                            UpdateFrm3DViewer()    ' re-plot the candela distribution after the data is updated

                            ' (4) we also need to save the result in, we have to reload the ABg/Table again.
                            If Dialog_SaveFile_Table Is Nothing = False Then
                                Dialog_SaveFile_Table.Close()
                            End If

                            If Dialog_SaveFile_ABg Is Nothing = False Then
                                Dialog_SaveFile_ABg.Close()
                            End If

                            gDialogSave_ABg_Chk = False
                            gDialogSave_Table_Chk = False
                        End If

                    Case Chart2D.CtrlPntMovingWays.Unrestricted ' #######################################################################################

                End Select
            Case Else
                AngEditor_Chart2D.Refresh()
        End Select
    End Sub

    Friend Enum OperationMode
        Normal
        MovingCtrlPnt
    End Enum

    Dim mOPMode As OperationMode = OperationMode.Normal
    Dim mMouseOnPntID As Integer = -1
    Dim mCurrentMousePos As Point

#End Region

#Region "CtrlPnt Click Deletion function (temporialy ban)"
    ''' <summary>
    ''' A point counts as hit when its squared pixel distance is 10 or less, about 3.16 px. For
    ''' example, dx = 3 and dy = 1 gives 10, a hit; dx = 3 and dy = 2 gives 13, a miss. When points
    ''' overlap, the lowest index wins.
    ''' </summary>
    Public Function GetOnPntID(ByVal PBPos As Point) As Integer
        ' return value: 
        ' -1, no Pnt 
        ' other controlpnt # ID started from 0

        If AngEditor_Chart2D.GetCurveData("curve0") Is Nothing Then Return -1

        Dim tmpPtX() As Double, tmpPtY() As Double
        AngEditor_Chart2D.GetCurveData("curve0", tmpPtX, tmpPtY)

        Dim distance As Double
        Dim i As Integer

        Dim checkPt As Point
        Dim tmpPt As Chart2D.dblPoint

        For i = 0 To UBound(tmpPtX)
            tmpPt.X = tmpPtX(i)
            tmpPt.Y = tmpPtY(i)
            checkPt = AngEditor_Chart2D.ConvertXYToPBPos(tmpPt)
            distance = (checkPt.X - PBPos.X) ^ 2 + (checkPt.Y - PBPos.Y) ^ 2
            If distance <= 10 Then Return i
        Next
        Return -1
    End Function

#End Region

#End Region

#Region "Angular editor data type modification"
    ''' <summary>
    ''' CheckedChanged fires both when this button becomes checked and when it becomes unchecked.
    ''' Clicking either radio button therefore runs this once.
    ''' </summary>
    Private Sub RBtn_Intensity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBtn_Intensity.CheckedChanged
        'remember do not update the original subtraction data, if the subtraction zone is changed, we need to 
        'reload everything. The current result would be lost. The difference come only cause of zero to convert


        ' reset the BSDF is not allowed
        If gData_LoadChk = False Then
            Exit Sub
        End If


        ' reset the BSDF is not allowed
        Dim t As Integer, data As clsSphereData
        If frmMain.SubtractToolStripMenuItem1.Checked = True Then
            ' should reload every data to reset the fbd angle
            If Not gData_Subtract.SphereData(1) Is Nothing Then
                ' Every sphere is rebuilt, not only the current one, with each sphere's own stored
                ' forward and backward radii.
                For t = 1 To gData_Subtract.NumOfSphereData
                    data = gData_Subtract.SphereData(t)
                    If RBtn_Intensity.Checked = True Then
                        ' The origin and boost value is always BSDF structure, 
                        ' in this case, we need use the original data soruce to 
                        gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Subtract.SphereData(t).ForbiddenRadius_Fwd, gData_Subtract.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY) ' update the surface data
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Subtract.SphereData(t).ForbiddenRadius_Fwd, gData_Subtract.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF) ' update the surface data
                    End If
                Next

                ' because the order will major affect the forbidden angle setting
                ' so we have to make a align for the ordering of the original data
                ' sometime the original import one sphere unless is not the same!
                ' so the ordering should be corrected according to the original data
                TxtFbdAng_Fwd.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString()
                ' The text boxes are reloaded from the current sphere, so they show its radii
                ' after the rebuild.
                TxtFbdAng_Bck.Text = gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString()

            Else
                MsgBox("Error in loading the subtract profile, original profile is shown in this case!", , "Error")
                frmMain.SubtractToolStripMenuItem1.Checked = False
                frmMain.OriginToolStripMenuItem1.Checked = True

                ' should reload every data to reset the fbd angle
                For t = 1 To gData_Origin.NumOfSphereData
                    data = gData_Origin.SphereData(t)
                    If RBtn_Intensity.Checked = True Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Origin.SphereData(t).ForbiddenRadius_Fwd, gData_Origin.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY) ' update the surface data
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Origin.SphereData(t).ForbiddenRadius_Fwd, gData_Origin.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF) ' update the surface data
                    End If
                Next

                ' because the order will major affect the forbidden angle setting
                ' so we have to make a align for the ordering of the original data
                ' sometime the original import one sphere unless is not the same!
                ' so the ordering should be corrected according to the original data
                TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString()
                TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString()

            End If
        ElseIf frmMain.OriginToolStripMenuItem1.Checked = True Then
            ' should reload every data to reset the fbd angle
            For t = 1 To gData_Origin.NumOfSphereData
                data = gData_Origin.SphereData(t)
                If RBtn_Intensity.Checked = True Then
                    gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Origin.SphereData(t).ForbiddenRadius_Fwd, gData_Origin.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.INTENSITY) ' update the surface data
                Else
                    gData_Drawn.AddSphereWithDataProcess_Fbd(data, gData_Origin.SphereData(t).ForbiddenRadius_Fwd, gData_Origin.SphereData(t).ForbiddenRadius_Bck, clsSphereData.DataTypes.BSDF) ' update the surface data
                End If
            Next

            ' because the order will major affect the forbidden angle setting
            ' so we have to make a align for the ordering of the original data
            ' sometime the original import one sphere unless is not the same!
            ' so the ordering should be corrected according to the original data
            TxtFbdAng_Fwd.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString()
            TxtFbdAng_Bck.Text = gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString()

        End If

        UpdateAngularEditor()
        ' False redraws the Beta chart without a new fit. The 3D update that follows therefore
        ' uses the previous fitted values.
        UpdateBetaChart(False)
        UpdateFrm3DViewer()

    End Sub

    Private Sub Btn_Del_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Del.Click
        ' The first angle in the list, index 0, is never deleted.
        If CtrlAngSelector.SelectedID = 0 Then
            Exit Sub
        End If

        Dim tempID As Integer = CBox_AziAngle.SelectedIndex
        ' The angle to delete is taken from the combo text, not from the selector index.
        CtrlAngSelector.DeleteAngle(CSng(CBox_AziAngle.Text))
        ' The combo list must be rebuilt from the selector's remaining angles before the new index
        ' is chosen. Otherwise the index would point into the old, longer list.
        UpdateCBoxSelector() ' update the angleSelector first then we can choose the latest poistion, let us see what is the problems if I put it at the before of UpdateCBoxSelector()
        ' The list has just been rebuilt one item shorter, so the old index can be one past the
        ' end. For example, 5 items and deleting index 4 leaves 4 items; 4 > 3, so index 3 is
        ' selected. With no items left, -1 is selected.
        If tempID > CBox_AziAngle.Items.Count - 1 Then
            CBox_AziAngle.SelectedIndex = CBox_AziAngle.Items.Count - 1
        Else
            CBox_AziAngle.SelectedIndex = tempID
        End If

    End Sub

    Private Sub ctrlAngSelector_AngleRemoved(ByVal angle As Single) Handles CtrlAngSelector.AngleRemoved
        ' Only gData_Drawn is changed here; gData_Origin and gData_Subtract are not changed by
        ' this handler.
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).RemoveSlice(angle) ' Delete the corresponding part
        UpdateFrm3DViewer()
    End Sub
#End Region

#Region "Angular Editor form adjusted"
    Private Sub frmAngManagerII_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' If the incident ray selector is moving itself, it is not moved back. This stops the two
        ' forms from moving each other in a loop.
        If frmIncRaySelector.FormMoving = True Then
            Exit Sub
        End If

        FormMoving = True
        ' if we change the location of this window, so also the incident ray selector
        frmIncRaySelector.BringToFront() ' bring the incident ray selector window to the top
        ' The selector is docked to this form's right edge. For example, Left 100 and Width 768
        ' place it at Left 868, with the same Top.
        frmIncRaySelector.Left = Me.Left + Me.Width
        frmIncRaySelector.Top = Me.Top
    End Sub

    Private Sub frmAngManagerII_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' This clears the flag set in the Move handler once the location change has been raised.
        FormMoving = False
    End Sub

    ''' <summary>
    ''' This sub is to generate the Beta chart if the Beta chart is opened
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateBetaChart(Optional ByVal OptimizeChk As Boolean = True)

        ' Beta chart update routine
        'Integegr array will be returned to indicate the OrderNum regarding azimuth angles. Single value array will be returned for the BSDFValues
        ' LinkList is used to pass the temp vlaue.
        'While we draw the chart, I double think which data should be used to plot chart, BSDFVal or Ctrlpnt
        'MAY BE BOTH. As sometimes we will not initate a control point and there is no ctrlpnt. BSDF value will be required.
        'AS long as the radius is modified and BSDF value will be the only place to modify

        Dim totalCtrlPnt As Integer
        Dim BSDFDataArr() As PointF

        If gData_LoadChk = False Then
            Exit Sub
        End If

        ' The name links this sphere to the signature set below, and it is used by
        ' Generate_BetaChart_DataArray to read incident and azimuth indices.
        Dim SphereName As String = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Name
        Dim ChkInitailChk As Boolean = False

        '###########################################################################################################################################
        '########### First of all, we will process the current shown from the current data set #####################################################
        '###########################################################################################################################################

        ' Calculate the total ctrl point number.  (Set as form level)
        totalCtrlPnt = GetTotalCtrlPntNum(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC))

        ' get the total number of control point
        Call Generate_BetaChart_DataArray(gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC), SphereName, BSDFDataArr, 1)

        frmBetaChart.UpdateGeneralInfo(gIncAngle_INC, gAziAngle_INC, True, 1, 1)

        ' True runs the fit again. False only redraws with the current fitted parameters.
        If OptimizeChk = True Then  ' if we change the curve display style only, we dont need to process the fitting parameter
            ' false if we only change the curve style detail without update fitting parameter
            Call frmBetaChart.UpdateBetaChart(BSDFDataArr)
        Else
            ' if the data is changed via the angular editor chart, we need to update the Beta chart, and also, as the curve will not be optimzed again
            ' we can
            Call frmBetaChart.UpdateBetaChart2(BSDFDataArr)
        End If
        '################################ BETA CHART for the original data is finished ################################################################


        '###########################################################################################################################################
        '##################################  Generate the signature data ###########################################################################
        '###########################################################################################################################################
        Dim BSDFDataArr_Sig() As PointF
        ' The signature curve is drawn only when a signature sphere with the same name exists.
        ' When the menu item is off, the curve is removed.
        If Not gData_Signature.SphereData(SphereName) Is Nothing Then
            If frmMain.SignatureToolStripMenuItem1.Checked = True Then
                Call Generate_BetaChart_DataArray(gData_Signature.SphereData(SphereName), SphereName, BSDFDataArr_Sig, 2)
                frmBetaChart.UpdateBetaChart_Signature(BSDFDataArr_Sig)
            Else
                frmBetaChart.BSDFChart._DeleteCurve("data-sig")
                frmBetaChart.BSDFChart.Refresh()
            End If
        End If
        '###########################################################################################################################################
        '##################################  Generate the signature data is finished ###############################################################
        '###########################################################################################################################################

        ' All the update is finished for the Beta chart (2D) screen!
    End Sub

    ''' <summary>
    ''' This subroutine gives the number/amount of total control points availibel in the current data
    ''' </summary>
    ''' <param name="tempSphere"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetTotalCtrlPntNum(ByRef tempSphere As clsSphereData) As Integer

        ' we know that the n-1 control points will be available for each slice, as the controll point amount is
        ' less than totpnt will produce a link list solution to save the memory space. But because in amount case
        ' we normally have about 100 point in one case, this solution is not ideal, I have to go back to solution
        ' of without link list!!!

        Dim totalctrlPnt As Integer : totalctrlPnt = 0

        Dim mAziData() As Double
        mAziData = tempSphere.GetAzimuth

        Dim i As Integer
        For i = 0 To UBound(mAziData) ' for all slice with Azimuth id

            ' Slices are looked up by azimuth value here.
            Dim tempSliceData As clsSliceData = tempSphere.Slice(mAziData(i))
            Dim tempCollection As Collection = tempSliceData.CtrlPntCollection

            ' Each slice adds one less than its point count. For example, slices with 5, 5 and 4
            ' points give 4 + 4 + 3 = 11; an empty slice adds -1.
            totalctrlPnt = totalctrlPnt + (tempCollection.Count - 1)

        Next

        Return totalctrlPnt

    End Function

    ''' <summary>
    ''' This subroutine is to generate the total data (BSDF or Intensity value) as a one dimensional array
    ''' expressed as PointF format (x -> theta, y -> value. Value may be BSDF, Intensity (hemishperical))
    ''' </summary>
    ''' <param name="pSphere">Data sphere</param>
    ''' <param name="SphereName"></param>
    ''' <param name="BSDFDataArr">If the point 0 is normalized, therefore, we need the NomralValH data too</param>
    ''' <param name="DataType">0 for original, 1 for subtraction, 2 for signature, 3 for candela data</param>
    ''' <remarks></remarks>
    Private Sub Generate_BetaChart_DataArray(ByRef pSphere As clsSphereData, ByVal SphereName As String, ByRef BSDFDataArr() As PointF, ByVal DataType As Integer)
        ' This subroutine will cover all the origin data, subtraction and signature data processing. In any data, 
        ' the default curve0 is always the upper point for the original data and also signature point, while the subtraction data
        ' will cover all the lower curve

        ' In the one case, the normal intensity value will be calculated and estimated. However, as the curve point 0 is also a subject
        ' to be modified, a seperate subroutine may be required to properly work the problem out.

        ' This subroutine will follow the current setting.


        Dim mAziData() As Double = pSphere.GetAzimuth

        ' I have to rewrite this subroutine because I have to find a compromised solution between speed/memory/fitting method

        ' 1) normally we can get all the data out at one time and then use a point capacity controllable method such as fitting method to
        ' fit it in. This is tends to be the best structure because it is very time efficient and the structure is not required to extra reaarangement

        ' 2) If we are facing a huge database, one-by-one process with seperate/transitiable data structure will be more helpfull because this method is memory efficient and 
        ' as long as the data is transitable and nomally does not need to require a large amount space to load/save the data!
        ' However, the problems is that 1) they are quite time consuming 2) Rearrangement of the point data distribution is required, point location is difinite and cannot be changed easily 
        ' 3) The calculation result may will not be pefect as the fitting method will require the globally information. For example, ABg factor will be acurrately calculated unless
        ' all globle data is availabel; Ctrlpoint amount. As we cannot go seperately determine if a ctrl point amount is less than half of total data point amount because its destaince
        ' may be larger or smaller than the other one (for specific global data value, its depending on the sampleing direction. User may prefer choose one of half is unreduancy of 
        ' the data is small enough, while normally it will not happen if absolutely random sampling of data is conducted) 

        ' ANyway, the development has been done in my side. Extra data rearranged will be done in the way of returning a new data strucutre in class DLL file, not gurantee that the memory
        ' will be release immediatly. Normally the memory space will be released at the end of the sub routine

        '*****************************************************************************************************************
        '******************************** Mark - processing the data move *****************************************
        '*********************************************************************************************************************

        ' starting from the upper region at azimuth = 0 (upper part). All data move there should be no reduction requirment
        ' In direct way, all data in ctrlpoint will be loaded out size by size. However after the process we can simply take out the 
        ' data that is different than the previoud data

        '##############################################################################################################################################
        '############################## Processing the hemispherical data and candela data ############################################################
        '##############################################################################################################################################
        If DataType = 3 Then

            ' For candela data, a missing candela is built first from the current fitted A, B and
            ' g.
            If pSphere.Candela Is Nothing Then
                pSphere.MakeCandela(frmBetaChart.fittedA, frmBetaChart.fittedB, frmBetaChart.fittedg, 20, 36)
            End If

            Dim i As Integer, j As Integer
            For i = 0 To UBound(pSphere.Candela.AxisPhi)
                For j = 0 To UBound(pSphere.Candela.AxisTheta)
                    Dim pnt(0) As PointF
                    pnt(0).X = pSphere.Candela.AxisTheta(j)
                    ' AngularTable is indexed (theta, phi). Each table cell is passed as a single
                    ' point.
                    pnt(0).Y = pSphere.Candela.AngularTable(j, i)
                    Call ConvertAngDatatoBSDF(BSDFDataArr, gIncAngle_INC, gAziAngle_INC, pSphere.Candela.AxisPhi(i), pnt, True)
                Next j
            Next i
        End If
        ' Now we have got the candela value
        '##############################################################################################################################################
        '############################## completed the advance of hemispherical data and candela data ##################################################
        '##############################################################################################################################################

        '###########################################################################################################################################
        '############## Normal data processing ok ##################################################################################################
        '###########################################################################################################################################
        ' start processing the data
        Dim i3 As Integer, tempSliceData As clsSliceData, tempCollection As Collection, tempP() As PointF
        For i3 = 0 To UBound(mAziData)

            tempSliceData = pSphere.Slice(mAziData(i3))
            tempCollection = tempSliceData.CtrlPntCollection
            ' A slice with no points gives ReDim tempP(-1), an empty array.
            ReDim tempP(tempCollection.Count - 1)

            Dim i As Integer

            ' DataType 3 matches none of these branches, so for candela data only the cells added
            ' above are produced.
            If DataType = 0 Then
                ' original data processing
                For i = 0 To UBound(tempP)
                    ' Collection items start at 1, hence i + 1. Values are converted from the
                    ' sphere's raw type to BSDF.
                    tempP(i) = clsSurfaceScatterData.DataTypeConvertion(tempCollection.Item(i + 1), pSphere.RawDataType, clsSphereData.DataTypes.BSDF)
                Next i
                Call ConvertAngDatatoBSDF(BSDFDataArr, gData_Subtract.SphereData(SphereName).IncidentAngle_Inc, gData_Subtract.SphereData(SphereName).AzimuthAngle_Inc, tempSliceData.Azimuth, tempP, False)
            ElseIf DataType = 1 Then
                ' subtraction data processing
                ' Form drawn
                For i = 0 To UBound(tempP)
                    tempP(i) = clsSurfaceScatterData.DataTypeConvertion(tempCollection.Item(i + 1), pSphere.RawDataType, clsSphereData.DataTypes.BSDF)
                Next i
                ' SphereName must exist in gData_Drawn for this lookup.
                Call ConvertAngDatatoBSDF(BSDFDataArr, gData_Drawn.SphereData(SphereName).IncidentAngle_Inc, gData_Drawn.SphereData(SphereName).AzimuthAngle_Inc, tempSliceData.Azimuth, tempP, False)
            ElseIf DataType = 2 Then
                ' signature data processing
                For i = 0 To UBound(tempP)
                    tempP(i) = clsSurfaceScatterData.DataTypeConvertion(tempCollection.Item(i + 1), pSphere.RawDataType, clsSphereData.DataTypes.BSDF)
                Next i
                Call ConvertAngDatatoBSDF(BSDFDataArr, gData_Signature.SphereData(SphereName).IncidentAngle_Inc, gData_Signature.SphereData(SphereName).AzimuthAngle_Inc, tempSliceData.Azimuth, tempP, False)
            End If
        Next i3
        '###########################################################################################################################################
        '############## Normal data processing is finished   ########################################################################################
        '###########################################################################################################################################

    End Sub

    Public Sub UpdateTextbox_YaxisMaxMin_AngEditor_Chart2D()
        ' The text boxes only mirror the chart limits while auto scale is on. For example,
        ' 0.000012345 shows as "0.000012".
        If CheckBox_AutoScale_Y.Checked = True Then
            ' the default setting for the min max after loading the data
            TextBox_YAxis_Max.Text = Format(AngEditor_Chart2D.Ymax, "0.######")
            TextBox_YAxis_Min.Text = Format(AngEditor_Chart2D.Ymin, "0.######")
        End If
    End Sub

#Region " Base form functions - updated on 19 May 2008"
    Private Sub Button_Hide_Y_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Hide_Y.Click
        GroupBox_Y.Visible = False
    End Sub

    Private Sub CheckBox_AutoScale_Y_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_AutoScale_Y.CheckedChanged
        If CheckBox_AutoScale_Y.Checked = True Then
            TextBox_YAxis_Max.Enabled = False
            TextBox_YAxis_Min.Enabled = False

            ' When auto scale is switched back on, the text written next raises TextChanged. Those
            ' handlers ignore it, because Checked is already True.
            AngEditor_Chart2D._AT_Scale_y = True

        Else
            ' When auto scale is turned off, the boxes keep the last automatic limits until the
            ' user edits them.
            TextBox_YAxis_Max.Enabled = True
            TextBox_YAxis_Min.Enabled = True

            AngEditor_Chart2D._AT_Scale_y = False
        End If

        Call UpdateTextbox_YaxisMaxMin_AngEditor_Chart2D()
    End Sub

    Private Sub TextBox_YAxis_Max_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_YAxis_Max.TextChanged

        ' Text that cannot be parsed, such as a half-typed "1e", is ignored, and the chart keeps
        ' its previous limit.
        If CheckBox_AutoScale_Y.Checked = False Then
            Try
                Dim tempY As Double
                tempY = CDbl(TextBox_YAxis_Max.Text)
                AngEditor_Chart2D.Ymax = tempY
                AngEditor_Chart2D.Refresh()

            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub TextBox_YAxis_Min_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_YAxis_Min.TextChanged
        If CheckBox_AutoScale_Y.Checked = False Then
            Try
                Dim tempY As Double
                tempY = CDbl(TextBox_YAxis_Min.Text)
                AngEditor_Chart2D.Ymin = tempY
                AngEditor_Chart2D.Refresh()

            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub AngEditor_Chart2D_MouseLeave(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AngEditor_Chart2D.MouseLeave
        ' The cursor is reset so that the Hand or Cross cursor set during hit testing does not
        ' stay after the mouse leaves.
        AngEditor_Chart2D.Cursor = Cursors.Arrow
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Draws the current slice (gCurrentAzimuth) of the current incident ray as "curve0", X being
    ''' the signed polar angle.
    ''' </summary>
    Public Sub UpdateAngularEditor()
        If gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC) Is Nothing Then Exit Sub
        Dim Slice As clsSliceData = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Slice(gCurrentAzimuth)
        If Slice Is Nothing Then Exit Sub
        Dim n As Integer = Slice.CtrlPntCollection.Count
        Dim X(n - 1), Y(n - 1) As Double
        For i As Integer = 1 To n
            Dim Pnt As PointF = Slice.CtrlPntCollection.Item(i)
            X(i - 1) = Pnt.X
            Y(i - 1) = Pnt.Y
        Next
        AngEditor_Chart2D._DeleteCurve("curve0")
        AngEditor_Chart2D._AddCurve(X, Y, "curve0")
        ' The slice's forbidden zones, forward as "object0" and backward as "object1", are shaded
        ' over the full plot height. Bounds outside -90..90 mean no zone, as ChkPntData_FbdZone
        ' reads them.
        Dim Bounds(,) As Double = {{Slice.FbdLBound_Fwd, Slice.FbdUBound_Fwd}, {Slice.FbdLBound_Bck, Slice.FbdUBound_Bck}}
        For z As Integer = 0 To 1
            AngEditor_Chart2D.DeleteDrawObject("object" & z)
            If Bounds(z, 0) >= -90.0 And Bounds(z, 1) <= 90.0 Then
                Dim Zone As New clsDrawingObject
                Zone.DrawingObjectName = "object" & z
                Zone.DrawingObjectType = clsDrawingObject.ObjectTypes.FillRectangle
                Zone.DrawingBrushType = clsDrawingObject.BrushTypes.SolidBrush
                Zone.DrawingSolidBrush = New SolidBrush(Color.FromArgb(64, Color.Red))
                Dim x0 As Integer = AngEditor_Chart2D.ConvertXYToPBPos(New Chart2D.dblPoint With {.X = Bounds(z, 0)}).X
                Dim x1 As Integer = AngEditor_Chart2D.ConvertXYToPBPos(New Chart2D.dblPoint With {.X = Bounds(z, 1)}).X
                Zone.DrawingPointCollect = New Point() {New Point(x0, 0), New Point(x1, AngEditor_Chart2D.Height)}
                AngEditor_Chart2D.AddDrawObject(Zone)
            End If
        Next
        AngEditor_Chart2D.Refresh()
        UpdateTextbox_YaxisMaxMin_AngEditor_Chart2D()
    End Sub
End Class
