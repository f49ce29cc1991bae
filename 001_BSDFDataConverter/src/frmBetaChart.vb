' Plots one β-profile of BSDF against |β-β0| on log–log axes and fits or hand-edits an ABg curve
' through it. The profile is loaded through one of the three UpdateBetaChart methods. Each method
' keeps a raw copy for plotting and a copy scaled by its peak for fitting, and records that peak
' in maxBSDF. The fitted A, B and g come from FitABg, from the text boxes, or from dragging the
' "Ctrl" points. They are drawn as the "ABg" curve and written back into the sphere data at the
' current gIncAngle_INC and gAziAngle_INC indices. Axis group boxes and text boxes mirror the
' chart's scale settings and switch it between auto and manual scaling.
Imports MathTool

Public Class frmBetaChart

    ''' <summary>
    ''' Drag state set in MouseDown and cleared in MouseUp: mMovingPntID 0 means the knee point
    ''' (index 1 of "Ctrl") is being dragged, and 1 means the end point at x = 2 (index 2).
    ''' </summary>
    Dim mMovingRefPnt As Boolean = False
    Dim mMovingPntID As Integer = 0

    ''' <summary>
    ''' arrBetaData holds the points as plotted, with tiny values lifted to a floor.
    ''' arrNormalizedBetaData holds the same X values with Y divided by maxBSDF and is the input to
    ''' FitABg.
    ''' </summary>
    Public arrBetaData() As Drawing.PointF
    Public arrNormalizedBetaData() As Drawing.PointF

    Public IncDirection As struVector
    Public SpeDirection As struVector
    Public Beta0 As struVector

    ''' <summary>
    ''' Current ABg parameters on the unnormalized BSDF scale. They are shared by the text boxes,
    ''' the control points, the red curve and the sphere data.
    ''' </summary>
    Public fittedA As Double

    Public fittedB As Double

    Public fittedg As Double

    ''' <summary>
    ''' Peak Y of the loaded profile. It is the divisor for arrNormalizedBetaData and the scale
    ''' between normalized and real A in the error display.
    ''' </summary>
    Public maxBSDF As Double

    ''' <summary>
    ''' Both axes are logarithmic. X is fixed to 0.01–2 with autoscale off, while Y autoscales.
    ''' </summary>
    Private Sub frmBetaChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With BSDFChart
            ._Frame_Color = Me.BackColor
            ._AxisLabel_x = "| β-β0 |"
            ._AxisLabel_y = "BSDF (1/sr)"
            ._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
            .Xmin = 0.01
            .Xmax = 2
            ._AT_Scale_x = False
            ._AT_Scale_y = True
            ._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
            ._ShowLegend = False
        End With
        GroupBox1.BackColor = Me.BackColor
    End Sub

    ''' <summary>
    ''' Overlays a second profile as green triangles under the name "data-sig". It relies on maxBSDF
    ''' already set by a previous UpdateBetaChart call, because it does not recompute the peak.
    ''' </summary>
    Public Sub UpdateBetaChart_Signature(ByVal Data() As Drawing.PointF)

        arrBetaData = Data.Clone

        Dim i As Integer = 0
        While (i <= arrBetaData.Length - 1)
            ' Any Y below maxBSDF/1e10 is raised to that floor so zero or negative samples stay
            ' plottable on the log Y axis; with maxBSDF = 0.5 the floor is 5e-11.
            If arrBetaData(i).Y < (maxBSDF / (10 ^ 10)) Then
                arrBetaData(i).Y = maxBSDF / (10 ^ 10)
            End If
            i += 1
        End While

        With BSDFChart
            ._DeleteCurve("data-sig")
            ._AddCurve(arrBetaData, "data-sig")
            ._EditMarkType("data-sig", ControL_GraphChart2D.Chart2D.MarkTypes.DownTriangle)
            ._EditMarkWidth("data-sig", 2)
            ._SetSplineFit("data-sig", False)
            ._EditCurveWidth("data-sig", 0)
            ._EditCurveColor("data-sig", Drawing.Color.Green)
            .Refresh()
        End With

        Me.UpdateTextbox_YaxisMaxMin()
        Me.UpdateTextbox_XaxisMaxMin()

    End Sub

    ''' <summary>
    ''' Loads the main profile. If gPrefBetaSampleNumber is nonzero and smaller than the point
    ''' count, every floatSR-th point is kept. It then derives the normalized copy and draws the
    ''' circles, and it refits only when auto fitting is checked.
    ''' </summary>
    Public Sub UpdateBetaChart(ByVal Data() As Drawing.PointF)

        Dim i As Integer
        Dim k As Integer
        Dim n As Integer
        Dim m As Integer
        Dim floatSR As Integer
        Dim floatNum As Integer

        If gPrefBetaSampleNumber = 0 Then
            arrBetaData = Data.Clone
            maxBSDF = Data(0).Y
            For i = 1 To Data.Length - 1
                If Data(i).Y > maxBSDF Then maxBSDF = Data(i).Y
            Next
            ReDim arrNormalizedBetaData(UBound(Data))
            For i = 0 To Data.Length - 1
                arrNormalizedBetaData(i).X = Data(i).X
                arrNormalizedBetaData(i).Y = Data(i).Y / maxBSDF
            Next
        ElseIf Data.Length > gPrefBetaSampleNumber Then
            ' Assigning the quotient to an Integer rounds it. With 1000 points and a target of
            ' 300, floatSR = 3 and floatNum = Fix(999/3) = 333, so 334 slots are filled by m = 0,
            ' 3, …, 999. With a target of 400, 2.5 rounds to 2 and floatNum = 499, which gives 500
            ' slots for m = 0…998.
            floatSR = 1
            floatSR = Data.Length / gPrefBetaSampleNumber
            floatNum = Fix((Data.Length - 1) / floatSR)
            ReDim arrBetaData(floatNum)
            ReDim arrNormalizedBetaData(floatNum)
            maxBSDF = -1.0E+20
            n = 0
            ' n advances once per sampled index, so it ends at floatNum + 1. That exact count is
            ' why the arrays were sized to floatNum above.
            For m = 0 To Data.Length - 1 Step floatSR
                arrBetaData(n) = Data(m)
                ' This branch clamps low values to 1e-5 before normalization. The peak is taken
                ' from the unclamped Data values.
                If arrBetaData(n).Y < 0.00001 Then arrBetaData(n).Y = 0.00001
                maxBSDF = Math.Max(maxBSDF, Data(m).Y)
                n = n + 1
            Next
            For k = 0 To UBound(arrBetaData)
                arrNormalizedBetaData(k).X = arrBetaData(k).X
                arrNormalizedBetaData(k).Y = arrBetaData(k).Y / maxBSDF
            Next
        Else
            ' Same as the gPrefBetaSampleNumber = 0 path. All points are used when there are no
            ' more of them than the target count.
            arrBetaData = Data.Clone
            maxBSDF = Data(0).Y
            For i = 1 To Data.Length - 1
                If Data(i).Y > maxBSDF Then
                    maxBSDF = Data(i).Y
                End If
            Next
            ReDim arrNormalizedBetaData(UBound(Data))
            For i = 0 To Data.Length - 1
                arrNormalizedBetaData(i).X = Data(i).X
                arrNormalizedBetaData(i).Y = Data(i).Y / maxBSDF
            Next
        End If

        Dim l As Integer = 0
        While (l <= arrBetaData.Length - 1)
            ' The same log-axis floor is applied after normalization, so arrNormalizedBetaData
            ' keeps the unfloored values.
            If arrBetaData(l).Y < maxBSDF / (10 ^ 10) Then
                arrBetaData(l).Y = maxBSDF / (10 ^ 10)
            End If
            l += 1
        End While

        With BSDFChart
            ._DeleteCurve("data")
            ._AddCurve(arrBetaData, "data")
            ._EditMarkType("data", ControL_GraphChart2D.Chart2D.MarkTypes.Circle)
            ._EditMarkWidth("data", 2)
            ._SetSplineFit("data", False)
            ._EditCurveWidth("data", 0)
            ._ShowLegend = True

            ' FitABg receives peak-normalized data. Fitting happens before Refresh so the new
            ' curve appears in the same redraw.
            If chkAutoFitting.Checked Then FitABg(arrNormalizedBetaData)

            .Refresh()
        End With

        Me.UpdateTextbox_YaxisMaxMin()
        Me.UpdateTextbox_XaxisMaxMin()

    End Sub

    ''' <summary>
    ''' Loads a profile like UpdateBetaChart but never samples or fits. Instead it shows the A, B
    ''' and g already stored in gData_Drawn for the current angle indices.
    ''' </summary>
    Public Sub UpdateBetaChart2(ByVal Data() As Drawing.PointF)

        Dim i As Integer
        Dim j As Integer

        arrBetaData = Data.Clone

        maxBSDF = Data(0).Y
        For i = 1 To Data.Length - 1
            If Data(i).Y > maxBSDF Then
                maxBSDF = Data(i).Y
            End If
        Next
        ReDim arrNormalizedBetaData(UBound(Data))
        For i = 0 To Data.Length - 1
            arrNormalizedBetaData(i).X = Data(i).X
            arrNormalizedBetaData(i).Y = Data(i).Y / maxBSDF
        Next

        j = 0
        While (j <= arrBetaData.Length - 1)
            If arrBetaData(j).Y < maxBSDF / (10 ^ 10) Then
                arrBetaData(j).Y = maxBSDF / (10 ^ 10)
            End If
            j += 1
        End While

        With BSDFChart
            ._DeleteCurve("data")
            ._AddCurve(arrBetaData, "data")
            ._EditMarkType("data", ControL_GraphChart2D.Chart2D.MarkTypes.Circle)
            ._EditMarkWidth("data", 2)
            ._SetSplineFit("data", False)
            ._EditCurveWidth("data", 0)
            ._ShowLegend = True

            ' Reads the stored parameters first, because UpdateCtrlPnts and
            ' Update_TextBox_FrmBetaChart both read from fittedA, fittedB and fittedg.
            fittedA = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A
            fittedB = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B
            fittedg = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g

            Me.UpdateABgCurve(fittedA, fittedB, fittedg)
            Me.UpdateCtrlPnts(fittedA, fittedB, fittedg)
            Me.Update_TextBox_FrmBetaChart()

            Me.BSDFChart.Refresh()
            .Refresh()
        End With
        Me.UpdateTextbox_YaxisMaxMin()
        Me.UpdateTextbox_XaxisMaxMin()

    End Sub

    ''' <summary>
    ''' Applies A, B and g typed by the user. It redraws, stores them into the sphere data and
    ''' refreshes the 3D view. A non-positive A or text that cannot be parsed makes it return with
    ''' nothing changed.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim A As Double
        Dim B As Double
        Dim g As Double
        Dim Params(2) As Double
        Try
            A = CDbl(txtA.Text)
            If A <= 0 Then
                Return
            End If
            B = CDbl(txtB.Text)
            g = CDbl(txtg.Text)
        Catch ex As Exception
            Return
        End Try
        fittedA = A
        fittedB = B
        fittedg = g
        ' A is divided by maxBSDF to match the peak-normalized data, since scaling A scales the
        ' whole ABg curve. The returned error is multiplied back by maxBSDF for display.
        Params(0) = A / maxBSDF
        Params(1) = B
        Params(2) = g
        lblErr.Text = "Error:" & Format(maxBSDF * CalErr(Params), "0.####")
        Txt_ExpIntegral.Text = clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(gIncAngle_INC, fittedA, fittedB, fittedg, 90, 359).ToString

        Me.UpdateABgCurve(A, B, g)
        UpdateCtrlPnts(A, B, g)
        Me.Update_gData_ByFittedABg()

        BSDFChart.Refresh()

        ' Unchecking stops a later load from overwriting the typed values with a fresh fit. The
        ' CheckedChanged handler this fires only refreshes the axis text.
        chkAutoFitting.Checked = False

        UpdateTextbox_YaxisMaxMin()
        UpdateTextbox_XaxisMaxMin()

        frmAngManagerII.UpdateFrm3DViewer()
        ' The parameters just changed, so any open save dialogs are closed and their check flags
        ' cleared.
        If Not Dialog_SaveFile_Table Is Nothing Then
            Dialog_SaveFile_Table.Close()
        End If
        If Not Dialog_SaveFile_ABg Is Nothing Then
            Dialog_SaveFile_ABg.Close()
        End If
        gDialogSave_ABg_Chk = False
        gDialogSave_Table_Chk = False
    End Sub

    ''' <summary>
    ''' Checking the box refits at once when data is present. Unchecking leaves the current
    ''' parameters in place.
    ''' </summary>
    Private Sub chkAutoFitting_CheckedChanged(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles chkAutoFitting.CheckedChanged
        If chkAutoFitting.Checked Then
            If arrNormalizedBetaData Is Nothing Then Return
            FitABg(arrNormalizedBetaData)
            BSDFChart.Refresh()
        End If

        UpdateTextbox_YaxisMaxMin()
        UpdateTextbox_XaxisMaxMin()
    End Sub

    ''' <summary>
    ''' Double-clicking the X axis toggles the X-scale box (GroupBox2) and always hides the Y-scale
    ''' box, so at most one is open.
    ''' </summary>
    Private Sub BSDFChart_MouseDoubleClickOnXaxisRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BSDFChart.MouseDoubleClickOnXaxisRegion
        GroupBox1.Visible = False
        If GroupBox2.Visible Then
            GroupBox2.Visible = False
        Else
            GroupBox2.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Both Y-axis regions toggle the Y-scale box (GroupBox1) and hide the X one.
    ''' </summary>
    Private Sub BSDFChart_MouseDoubleClickOnYaxisLowerRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BSDFChart.MouseDoubleClickOnYaxisLowerRegion
        GroupBox2.Visible = False

        If GroupBox1.Visible Then
            GroupBox1.Visible = False
        Else
            GroupBox1.Visible = True
        End If
    End Sub

    Private Sub BSDFChart_MouseDoubleClickOnYaxisUpperRegion(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BSDFChart.MouseDoubleClickOnYaxisUpperRegion
        GroupBox2.Visible = False

        If GroupBox1.Visible Then
            GroupBox1.Visible = False
        Else
            GroupBox1.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Starts a drag when the press lands within 5 pixels of control point 1 (the knee) or control
    ''' point 2 (the end point). Point 0 at x = 1e-4 cannot be grabbed. Nothing happens until data
    ''' has been loaded.
    ''' </summary>
    Private Sub BSDFChart_MouseDown(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double) Handles BSDFChart.MouseDown

        If Not gData_LoadChk Then
            Return
        Else
            Dim CtrlPntInPB As Point
            Dim CtrlPnt As ControL_GraphChart2D.Chart2D.dblPoint
            Dim draggedCtrlpnts(,) As Double
            ' Row 0 of the returned array holds X values and row 1 holds Y values, with one column
            ' per control point.
            draggedCtrlpnts = BSDFChart.GetCurveData("Ctrl")

            CtrlPnt.X = draggedCtrlpnts(0, 1)
            CtrlPnt.Y = draggedCtrlpnts(1, 1)
            CtrlPntInPB = BSDFChart.ConvertXYToPBPos(CtrlPnt)
            If Math.Abs(e.X - CtrlPntInPB.X) < 5 AndAlso Math.Abs(e.Y - CtrlPntInPB.Y) < 5 Then
                mMovingRefPnt = True
                mMovingPntID = 0
                Return
            End If

            CtrlPnt.X = draggedCtrlpnts(0, 2)
            CtrlPnt.Y = draggedCtrlpnts(1, 2)
            CtrlPntInPB = BSDFChart.ConvertXYToPBPos(CtrlPnt)
            If Math.Abs(e.X - CtrlPntInPB.X) < 5 AndAlso Math.Abs(e.Y - CtrlPntInPB.Y) < 5 Then
                mMovingRefPnt = True
                mMovingPntID = 1
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' The drag ends on any mouse release. The 3D view gets a full update here, while it is only
    ''' refreshed read-only during the drag.
    ''' </summary>
    Private Sub BSDFChart_MouseUp(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double) Handles BSDFChart.MouseUp
        mMovingRefPnt = False
        frmAngManagerII.UpdateFrm3DViewer()
    End Sub

    ''' <summary>
    ''' While a drag is active, each move recomputes A, B and g from the moved control points and
    ''' pushes them everywhere. Any exception is swallowed, which only abandons that move step.
    ''' </summary>
    Private Sub BSDFChart_MouseMove(ByVal sender As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal xvalue As Double, ByVal yvalue As Double) Handles BSDFChart.MouseMove

        Try
            If mMovingRefPnt Then

                Dim draggedCtrlpnts(,) As Double = BSDFChart.GetCurveData("Ctrl")
                Dim draggedSignaturePnt As Drawing.PointF = New PointF(draggedCtrlpnts(0, 0), draggedCtrlpnts(1, 0))
                Dim draggedRefPnt As Drawing.PointF = New PointF(draggedCtrlpnts(0, 1), draggedCtrlpnts(1, 1))
                Dim draggedPnt As Drawing.PointF = New PointF(draggedCtrlpnts(0, 2), draggedCtrlpnts(1, 2))

                ' Manual dragging turns auto fitting off so the dragged parameters are not
                ' replaced.
                chkAutoFitting.Checked = False

                ' The knee must stay left of the end point (x < 2) and above it in Y. Its Y also
                ' sets the plateau height of point 0. These limits keep sp.Y/rp.Y - 1 positive and
                ' log(2) - log(rfp.X) nonzero in the fit.
                If mMovingPntID = 0 Then

                    If xvalue >= draggedPnt.X Then
                        Exit Sub
                    Else
                        draggedRefPnt.X = xvalue
                        ' A Y at or below the end point exits without redrawing, so the chart
                        ' keeps its previous points.
                        If yvalue > draggedPnt.Y Then
                            draggedRefPnt.Y = yvalue
                            draggedSignaturePnt.Y = yvalue
                        Else
                            draggedRefPnt.Y = draggedPnt.Y
                            draggedSignaturePnt.Y = draggedPnt.Y
                            Exit Sub
                        End If
                    End If

                Else
                    ' The end point moves only vertically and must stay below the plateau.
                    ' Otherwise the move is ignored.
                    If yvalue < draggedSignaturePnt.Y Then
                        draggedPnt.Y = yvalue
                    Else
                        draggedPnt.Y = draggedSignaturePnt.Y
                        Exit Sub
                    End If
                End If
                ' The order matters: the fit reads the new points, the text boxes and the stored
                ' data read the new fitted values, and the curve is redrawn from them.
                UpdateCtrlPnts(draggedSignaturePnt, draggedRefPnt, draggedPnt)
                CalculateFittedABg_ByCtrlPoints(draggedSignaturePnt, draggedRefPnt, draggedPnt)
                Update_TextBox_FrmBetaChart()
                Update_gData_ByFittedABg()
                UpdateABgCurve(fittedA, fittedB, fittedg)
                BSDFChart.Refresh()
                frmAngManagerII.UpdateFrm3DViewer_ReadOnly()
            End If

            UpdateTextbox_YaxisMaxMin()
            UpdateTextbox_XaxisMaxMin()

            ' This runs on every mouse move over the chart, whether or not a drag is active.
            If Not Dialog_SaveFile_Table Is Nothing Then
                Dialog_SaveFile_Table.Close()
            End If
            If Not Dialog_SaveFile_ABg Is Nothing Then
                Dialog_SaveFile_ABg.Close()
            End If
            gDialogSave_ABg_Chk = False
            gDialogSave_Table_Chk = False

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Shows the fitted values and refreshes the error and expected-integral boxes. Values at or
    ''' below 1e-6 (including zero and negatives) use scientific format because six fixed decimals
    ''' would drop their digits.
    ''' </summary>
    Sub Update_TextBox_FrmBetaChart()
        If fittedA > 0.000001 Then
            txtA.Text = Format(fittedA, "0.######")
        Else
            txtA.Text = Format(fittedA, "0.###E-00")
        End If
        If fittedB > 0.000001 Then
            txtB.Text = Format(fittedB, "0.######")
        Else
            txtB.Text = Format(fittedB, "0.###E-00")
        End If
        If fittedg > 0.000001 Then
            txtg.Text = Format(fittedg, "0.######")
        Else
            txtg.Text = Format(fittedg, "0.###E-00")
        End If

        ' Uses the same normalized-A scaling as btnUpdate_Click, so both paths report the same
        ' error for the same parameters.
        Dim Params(2) As Double
        Params(0) = fittedA / maxBSDF
        Params(1) = fittedB
        Params(2) = fittedg
        lblErr.Text = "Error:" & Format(maxBSDF * CalErr(Params), "0.####")
        Txt_ExpIntegral.Text = clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(gIncAngle_INC, fittedA, fittedB, fittedg, 90, 359).ToString
    End Sub

    ''' <summary>
    ''' Stores the current parameters into gData_Drawn and into whichever profile the main menu
    ''' selects, Subtract or Origin, at the current angle indices.
    ''' </summary>
    Sub Update_gData_ByFittedABg()
        ' Values pass through a four-decimal scientific string, so the stored value is rounded.
        ' For example, 0.0123456 becomes 1.2346E-02.
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A = Format(fittedA, "0.####E-00")
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B = Format(fittedB, "0.####E-00")
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g = Format(fittedg, "0.####E-00")
        gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).IntegrateValue_Expect_ABg = Txt_ExpIntegral.Text

        ' If the subtract profile has no entry at this angle, the user is told, the menu switches
        ' to Origin, and the values go there instead.
        If frmMain.SubtractToolStripMenuItem1.Checked Then
            If gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC) IsNot Nothing Then
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A = Format(fittedA, "0.####E-00")
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B = Format(fittedB, "0.####E-00")
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g = Format(fittedg, "0.####E-00")
                gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC).IntegrateValue_Expect_ABg = Txt_ExpIntegral.Text
            Else
                MsgBox("Error in loading the subtract profile, original profile is shown in this case!", , "Error")
                frmMain.SubtractToolStripMenuItem1.Checked = False
                frmMain.OriginToolStripMenuItem1.Checked = True
                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A = Format(fittedA, "0.####E-00")
                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B = Format(fittedB, "0.####E-00")
                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g = Format(fittedg, "0.####E-00")
                gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).IntegrateValue_Expect_ABg = Txt_ExpIntegral.Text
            End If
        ElseIf frmMain.OriginToolStripMenuItem1.Checked Then
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_A = Format(fittedA, "0.####E-00")
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_B = Format(fittedB, "0.####E-00")
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).Value_g = Format(fittedg, "0.####E-00")
            gData_Origin.SphereData(gIncAngle_INC, gAziAngle_INC).IntegrateValue_Expect_ABg = Txt_ExpIntegral.Text
        End If
    End Sub

    ''' <summary>
    ''' Samples the ABg model at 101 log-spaced angles from 1e-4 to 2 and draws the result as the
    ''' red "ABg" curve.
    ''' </summary>
    Public Sub UpdateABgCurve(ByVal A As Double, ByVal B As Double, ByVal g As Double)
        Dim theta As Double
        Dim bsdfvalue As Double
        ' These locals hide the fields of the same name, so drawing the curve never changes the
        ' field maxBSDF.
        Dim maxBSDF As Double
        Dim minBSDF As Double
        Const maxTheta As Double = 2
        Const minTheta As Double = 0.0001

        Dim n As Integer = 101
        ' The log10 step is (log10 2 + 4)/100 ≈ 0.04301, so theta runs 1e-4, about 1.104e-4, and
        ' so on up to exactly 2 at i = 101.
        Dim spacing As Double = (Math.Log10(maxTheta) - Math.Log10(minTheta)) / (n - 1)

        Dim theta1(n - 1) As Double
        Dim bsdf1(n - 1) As Double

        maxBSDF = -1.0E+20
        minBSDF = 1.0E+20

        For i As Integer = 1 To n
            theta = Math.Pow(10, Math.Log10(minTheta) + spacing * (i - 1))
            bsdfvalue = BSDF_ABg(A, B, g, theta)
            theta1(i - 1) = theta
            bsdf1(i - 1) = bsdfvalue
            maxBSDF = Math.Max(maxBSDF, bsdfvalue)
            minBSDF = Math.Min(minBSDF, bsdfvalue)
            ' Once a value falls below 1e-5, the arrays are cut to end at that sample and sampling
            ' stops, which keeps the curve from running far down the log axis.
            If bsdfvalue < 0.00001 Then
                ReDim Preserve theta1(i - 1)
                ReDim Preserve bsdf1(i - 1)
                Exit For
            End If
        Next

        BSDFChart._DeleteCurve("ABg")
        BSDFChart._AddCurve(theta1, bsdf1, "ABg")
        BSDFChart._EditCurveWidth("ABg", 2)
        BSDFChart._EditCurveColor("ABg", Drawing.Color.Red)
        BSDFChart._SetLegendShow("ABg", False)

    End Sub

    ''' <summary>
    ''' Places the three "Ctrl" points that represent A, B and g: a plateau point, the knee and the
    ''' value at x = 2.
    ''' </summary>
    Sub UpdateCtrlPnts(ByVal A As Double, ByVal B As Double, ByVal g As Double)
        Dim SP As Drawing.PointF
        Dim FP As Drawing.PointF
        Dim RP As Drawing.PointF

        CalculateRefPointsByABg(A, B, g, SP, FP, RP)

        BSDFChart._DeleteCurve("Ctrl")
        Dim XTempArray(2) As Double
        Dim YTempArray(2) As Double

        XTempArray(0) = SP.X
        YTempArray(0) = SP.Y
        XTempArray(1) = FP.X
        YTempArray(1) = FP.Y
        XTempArray(2) = RP.X
        YTempArray(2) = RP.Y

        BSDFChart._AddCurve(XTempArray, YTempArray, "Ctrl")
        BSDFChart._EditMarkType("Ctrl", ControL_GraphChart2D.Chart2D.MarkTypes.Circle)
        BSDFChart._SetSplineFit("Ctrl", False)
        BSDFChart._EditMarkColor("Ctrl", Drawing.Color.Red)
        BSDFChart._EditCurveColor("Ctrl", Drawing.Color.Red)
        BSDFChart._SetLegendShow("Ctrl", False)

        BSDFChart.Refresh()
        UpdateTextbox_YaxisMaxMin()
        UpdateTextbox_XaxisMaxMin()
    End Sub

    ''' <summary>
    ''' Redraws the "Ctrl" points at given positions during a drag without recomputing them. The
    ''' ByRef arguments are only read.
    ''' </summary>
    Sub UpdateCtrlPnts(ByRef sp As Drawing.PointF, ByRef rfp As Drawing.PointF, ByRef rp As Drawing.PointF)

        BSDFChart._DeleteCurve("Ctrl")
        Dim XTempArray(2) As Double
        Dim YTempArray(2) As Double

        XTempArray(0) = sp.X
        YTempArray(0) = sp.Y
        XTempArray(1) = rfp.X
        YTempArray(1) = rfp.Y
        XTempArray(2) = rp.X
        YTempArray(2) = rp.Y

        BSDFChart._AddCurve(XTempArray, YTempArray, "Ctrl")
        BSDFChart._EditMarkType("Ctrl", ControL_GraphChart2D.Chart2D.MarkTypes.Circle)
        BSDFChart._SetSplineFit("Ctrl", False)
        BSDFChart._EditMarkColor("Ctrl", Drawing.Color.Red)
        BSDFChart._EditCurveColor("Ctrl", Drawing.Color.Red)
        BSDFChart._SetLegendShow("Ctrl", False)

        BSDFChart.Refresh()

        UpdateTextbox_YaxisMaxMin()
        UpdateTextbox_XaxisMaxMin()

    End Sub

    ''' <summary>
    ''' Maps A, B and g to control points on the A/(B + x^g) form. sp is the plateau A/B at x =
    ''' 1e-4, rfp is the knee at x = B^(1/g) drawn at plateau height, and rp is the value at x = 2.
    ''' CalculateFittedABg_ByCtrlPoints inverts this mapping.
    ''' </summary>
    Sub CalculateRefPointsByABg(ByVal A As Double, ByVal B As Double, ByVal g As Double, ByRef sp As Drawing.PointF, ByRef rfp As Drawing.PointF, ByRef rp As Drawing.PointF)
        ' Invalid parameters are replaced by defaults taken from the chart limits, which are then
        ' fitted, stored and drawn before returning the points. With Xmin = 0.01 the knee sits at
        ' x = 0.1.
        If A <= 0 Or B <= 0 Or g < 0 Then
            sp.X = 1 * 0.0001
            sp.Y = BSDFChart.Ymax / 10
            rfp.X = BSDFChart.Xmin * 10
            rfp.Y = BSDFChart.Ymax / 10
            rp.X = 2
            rp.Y = BSDFChart.Ymin * 2
            CalculateFittedABg_ByCtrlPoints(sp, rfp, rp)
            Me.Update_TextBox_FrmBetaChart()
            Me.Update_gData_ByFittedABg()
            UpdateABgCurve(fittedA, fittedB, fittedg)
            Me.BSDFChart.Refresh()
            frmAngManagerII.UpdateFrm3DViewer()
            Exit Sub
        End If
        ' For g > 0, 0 ^ g is 0, giving A/B. With g = 0 it is 1, giving A/(B + 1).
        sp.X = 1 * 0.0001
        sp.Y = A / (B + (0 ^ g))
        ' With g = 0, 1/g is infinite, so rfp.X becomes 0 for B < 1 or infinity for B > 1. The
        ' clamp below catches the second case.
        rfp.X = B ^ (1 / g)
        rfp.Y = A / (B + (0 ^ g))
        rp.X = 2
        rp.Y = A / (B + (2 ^ g))

        ' A knee at or beyond x = 2 would make log(2) - log(rfp.X) zero or negative in the inverse
        ' fit, so it is moved to x = 1.
        If rfp.X >= rp.X Then
            rfp.X = rp.X / 2
        End If
    End Sub

    ''' <summary>
    ''' Inverts the control points: sp.Y/rp.Y - 1 = 2^g/B and B = rfp.X^g, so (2/rfp.X)^g gives g,
    ''' then B = rfp.X^g and A = sp.Y·B. For example, A = 0.01, B = 0.001 and g = 2 give sp.Y = 10,
    ''' rfp.X ≈ 0.0316 and rp.Y ≈ 0.0025. That yields ln(4000)/(ln 2 - ln 0.0316) ≈ 8.294/4.147 = 2.
    ''' </summary>
    Sub CalculateFittedABg_ByCtrlPoints(ByVal sp As Drawing.PointF, ByVal rfp As Drawing.PointF, ByVal rp As Drawing.PointF)

        Dim g As Double
        g = Math.Log(sp.Y / rp.Y - 1) / (Math.Log(2) - Math.Log(rfp.X))

        ' A g that is infinite, NaN or negative leaves the previous fitted values untouched.
        If Double.IsInfinity(g) Or Double.IsNaN(g) Or g < 0 Then
            Exit Sub
        End If
        fittedg = (Math.Log(sp.Y / rp.Y - 1)) / (Math.Log(2) - Math.Log(rfp.X))
        fittedB = rfp.X ^ fittedg
        fittedA = sp.Y * fittedB
    End Sub

    ''' <summary>
    ''' Auto mode disables the manual limit boxes and hands Y scaling to the chart. Manual mode
    ''' takes later limits from the text boxes.
    ''' </summary>
    Private Sub CheckBox_AutoScale_Y_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_AutoScale_Y.CheckedChanged
        If CheckBox_AutoScale_Y.Checked Then
            TextBox_YAxis_Max.Enabled = False
            TextBox_YAxis_Min.Enabled = False
            BSDFChart._AT_Scale_y = True

        Else
            TextBox_YAxis_Max.Enabled = True
            TextBox_YAxis_Min.Enabled = True
            BSDFChart._AT_Scale_y = False
        End If

        UpdateTextbox_YaxisMaxMin()
    End Sub

    ''' <summary>
    ''' Works only in manual mode. Text that does not convert to Double throws and is ignored, so
    ''' the chart keeps its last limit while the user is mid-typing.
    ''' </summary>
    Private Sub TextBox_YAxis_Max_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_YAxis_Max.TextChanged
        If CheckBox_AutoScale_Y.Checked Then Exit Sub
        Try
            Dim ymax As Double = TextBox_YAxis_Max.Text
            BSDFChart.Ymax = ymax
            Me.BSDFChart.Refresh()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub TextBox_YAxis_Min_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_YAxis_Min.TextChanged
        If CheckBox_AutoScale_Y.Checked Then Exit Sub
        Try
            Dim ymin As Double = TextBox_YAxis_Min.Text
            BSDFChart.Ymin = ymin
            Me.BSDFChart.Refresh()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub Button_Hide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Hide_Y.Click
        GroupBox1.Visible = False
    End Sub

    Private Sub CheckBox_AutoScale_X_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_AutoScale_X.CheckedChanged
        If CheckBox_AutoScale_X.Checked Then
            TextBox_XAxis_Max.Enabled = False
            TextBox_XAxis_Min.Enabled = False
            BSDFChart._AT_Scale_x = True

        Else
            TextBox_XAxis_Max.Enabled = True
            TextBox_XAxis_Min.Enabled = True
            BSDFChart._AT_Scale_x = False
        End If

        UpdateTextbox_XaxisMaxMin()
    End Sub

    Private Sub TextBox_XAxis_Max_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_XAxis_Max.TextChanged
        If CheckBox_AutoScale_X.Checked Then Exit Sub
        Try
            Dim xmax As Double = TextBox_XAxis_Max.Text
            BSDFChart.Xmax = xmax
            Me.BSDFChart.Refresh()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub TextBox_XAxis_Min_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_XAxis_Min.TextChanged
        If CheckBox_AutoScale_X.Checked Then Exit Sub
        Try
            Dim xmin As Double = TextBox_XAxis_Min.Text
            BSDFChart.Xmin = xmin
            Me.BSDFChart.Refresh()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub Button_Hide_X_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Hide_X.Click
        GroupBox2.Visible = False
    End Sub

    ''' <summary>
    ''' Mirrors the chart's X limits into the boxes only in auto mode. The TextChanged handlers then
    ''' exit at once, so nothing is written back.
    ''' </summary>
    Sub UpdateTextbox_XaxisMaxMin()
        If CheckBox_AutoScale_X.Checked Then
            TextBox_XAxis_Max.Text = Format(BSDFChart.Xmax, "0.######")
            TextBox_XAxis_Min.Text = Format(BSDFChart.Xmin, "0.######")
        End If
    End Sub


    Sub UpdateTextbox_YaxisMaxMin()
        If CheckBox_AutoScale_Y.Checked Then
            TextBox_YAxis_Max.Text = Format(BSDFChart.Ymax, "0.######")
            TextBox_YAxis_Min.Text = Format(BSDFChart.Ymin, "0.######")
        End If

    End Sub

    ''' <summary>
    ''' Refits on request without touching the auto-fit checkbox.
    ''' </summary>
    Private Sub Btn_Refit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Refit.Click
        If arrNormalizedBetaData Is Nothing Then Return
        FitABg(arrNormalizedBetaData)
        BSDFChart.Refresh()

        UpdateTextbox_YaxisMaxMin()
        UpdateTextbox_XaxisMaxMin()
    End Sub

    ''' <summary>
    ''' Opening the box syncs its checkbox and limits from the chart. Setting the checkbox fires its
    ''' handler with the chart's own state, so the scaling mode is unchanged.
    ''' </summary>
    Private Sub GroupBox2_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.VisibleChanged
        If GroupBox2.Visible Then
            CheckBox_AutoScale_X.Checked = BSDFChart._AT_Scale_x
            TextBox_XAxis_Max.Text = BSDFChart.Xmax.ToString
            TextBox_XAxis_Min.Text = BSDFChart.Xmin.ToString
        End If
    End Sub

    Private Sub GroupBox1_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.VisibleChanged
        If GroupBox1.Visible Then
            CheckBox_AutoScale_Y.Checked = BSDFChart._AT_Scale_y
            TextBox_YAxis_Max.Text = BSDFChart.Ymax.ToString
            TextBox_YAxis_Min.Text = BSDFChart.Ymin.ToString
        End If
    End Sub


    ''' <summary>
    ''' Sets the incident, specular and beta0 directions of the ray shown (degrees), the specular
    ''' one reflected, or refracted from index n1 into n2.
    ''' </summary>
    Public Sub UpdateGeneralInfo(ByVal IncAngle As Double, ByVal AziAngle As Double, ByVal Reflection As Boolean, ByVal n1 As Double, ByVal n2 As Double)
        ' Both angles are converted from degrees to radians before use.
        Dim t As Double = IncAngle * Math.PI / 180, p As Double = AziAngle * Math.PI / 180
        ' This is Snell's law, sin ts = n1/n2·sin t. For n1 = 1, n2 = 1.5 and 30°, ts ≈ 19.47°. If
        ' n1/n2·sin t exceeds 1, Math.Asin returns NaN and the vectors below become NaN.
        Dim ts As Double = If(Reflection, t, Math.Asin(n1 / n2 * Math.Sin(t)))
        IncDirection = New struVector(-Math.Sin(t) * Math.Cos(p), -Math.Sin(t) * Math.Sin(p), -Math.Cos(t))
        ' The incident vector points down into the surface (negative z). The outgoing one has
        ' positive z when reflected and negative z when transmitted. At 30° reflection with φ = 0,
        ' these are (-0.5, 0, -0.866) and (0.5, 0, 0.866).
        SpeDirection = New struVector(Math.Sin(ts) * Math.Cos(p), Math.Sin(ts) * Math.Sin(p), If(Reflection, 1, -1) * Math.Cos(ts))
        ' Beta0 is the specular direction projected onto the surface plane (z = 0), giving (0.5,
        ' 0, 0) in the example above.
        Beta0 = New struVector(SpeDirection.X, SpeDirection.Y, 0)
    End Sub
End Class
