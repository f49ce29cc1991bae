Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports ctrlColorCalculator


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Assign to mEditingItem when click layer bitmapbutton

    'Save Fluorescence data

    'Use to display text in text control after clicking layerbutton
    'Avoid renew to wb control for each textbox changing

#Region "Residue Plot log process"

    ''' <summary>
    ''' Finds the mix OriginCI - q*SubCI whose total integration is TargetRatio times that of
    ''' OriginCI, by Newton-style iteration on q; a TargetRatio above 1 is refused with Nothing.
    ''' </summary>
    Private Function GetAbsorbedColorInfo(ByRef OriginCI As clsColorInfo, ByRef SubCI As clsColorInfo, ByVal TargetRatio As Double) As clsColorInfo

        If TargetRatio > 1 Then
            Return Nothing
        End If

        Dim i As Integer
        Dim tMixInt As Double
        Dim tSrcInt = OriginCI.GetAllIntegrationValue
        Dim tMixInt_1 As Double
        Dim tMixInt_2 As Double
        Dim tIntQI As Double = SubCI.GetAllIntegrationValue

        Dim MixCI As clsColorInfo

        Dim q_1, q_2, tr As Double
        ' The first guess assumes each unit of q removes exactly the integral of SubCI: with a
        ' source integral of 100, a SubCI integral of 50 and TargetRatio 0.6, q_1 = 100*0.4/50 =
        ' 0.8, and if the integral really drops linearly the mix holds 60 and the loop below never
        ' runs.
        q_1 = tSrcInt * (1 - TargetRatio) / tIntQI
        q_2 = q_1 + 0.001
        MixCI = OriginCI - q_1 * SubCI
        tMixInt = MixCI.GetAllIntegrationValue
        i = 0
        ' The loop stops once the ratio is within 0.005 of the target, or after 30 passes; in the
        ' second case the last MixCI is returned even if it is still off target.
        Do While Math.Abs((tMixInt / tSrcInt) - TargetRatio) > 0.005 And i < 30
            q_2 = q_1 + 0.005
            Dim MixCI_2 As clsColorInfo = _
                OriginCI - (q_2 * SubCI)
            tMixInt_2 = MixCI_2.GetAllIntegrationValue

            ' The slope of the ratio against q is estimated from a forward step of 0.005, and the
            ' Newton step tr is taken from it.
            tr = q_1 + (TargetRatio - tMixInt / tSrcInt) / ((tMixInt_2 / tSrcInt - tMixInt / tSrcInt) / 0.005)
            MixCI = OriginCI - (tr * SubCI)
            tMixInt_1 = MixCI.GetAllIntegrationValue
            ' When the Newton point gives a zero integral, it is not taken; instead q_1 moves by
            ' one fixed 0.005 step, in the direction given by the sign of the error times the
            ' slope.
            If (tMixInt_1 = 0) Then
                q_1 = q_1 + Math.Sign((TargetRatio - tMixInt / tSrcInt) * (tMixInt_2 / tSrcInt - tMixInt / tSrcInt)) * 0.005
                MixCI = OriginCI - (q_1 * SubCI)
                tMixInt = MixCI.GetAllIntegrationValue
            Else
                q_1 = tr
                tMixInt = tMixInt_1
            End If
            i = i + 1
        Loop
        Return MixCI
    End Function

#End Region

#Region "control indipendent sub"

    ''' <summary>
    ''' Passing no ItemID, or -1, falls back to mEditingItem; the PlotItems value is used directly
    ''' as the index of the status strip item, so the strip's item order must match the enum.
    ''' </summary>
    Private Function GetStatusPanel(Optional ByVal ItemID As PlotItems = -1) As ToolStripStatusLabel
        'Return the datapointer for mEditingItem
        If ItemID = -1 Then ItemID = mEditingItem
        Dim tLabel As ToolStripStatusLabel = StatusStrip1.Items(CInt(ItemID))

        ' The label text is reset to its prefix only, so any text shown earlier in that panel is
        ' cleared; an ItemID outside these four cases leaves the text as it was.
        Select Case ItemID
            Case frmMain.PlotItems.wbEx
                tLabel.Text = "Ex: "
            Case frmMain.PlotItems.wbA
                tLabel.Text = "Ab: "
            Case frmMain.PlotItems.wbEm
                tLabel.Text = "Em: "
            Case frmMain.PlotItems.wbS
                tLabel.Text = "Src: "
        End Select
        Return tLabel
    End Function

    ''' <summary>
    ''' n is compared with the plot item indexes 0 to 3, and -1 means the item being edited; each of
    ''' the four cases gives black.
    ''' </summary>
    Private Function GetEditingItemColor(Optional ByVal n As Integer = -1) As Color
        If n = -1 Then n = mEditingItem
        Select Case n
            Case 0
                Return Color.Black
            Case 1
                Return Color.Black
            Case 2
                Return Color.Black
            Case 3
                Return Color.Black
        End Select
    End Function

#End Region

#Region "Handles"
    ''' <summary>
    ''' The mouse pick of reference point 1 is started on the plot being edited only when the click
    ''' leaves the box checked.
    ''' </summary>
    Private Sub cbSetRef1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSetRef1.Click
        Dim wb As ctrlwbEx
        wb = GetEditingWB(-1)
        If cbSetRef1.Checked = True Then
            wb.MouseSetRefPnt1()

        End If
    End Sub
    ''' <summary>
    ''' The same as cbSetRef1_Click, but for reference point 2.
    ''' </summary>
    Private Sub cbSetRef2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSetRef2.Click
        Dim wb As ctrlwbEx
        wb = GetEditingWB(-1)
        If cbSetRef2.Checked = True Then
            wb.MouseSetRefPnt2()

        End If
    End Sub
    ''' <summary>
    ''' The "input" and "fluo" layers are kept mutually exclusive: turning one on turns the other
    ''' off, and turning one off turns the other on; each branch then sets mEditingItem and shows
    ''' the matching plot.
    ''' </summary>
    Private Sub ctrlBMP_ClickOnLayer(ByVal LayerName As String) Handles ctrlBMP.ClickOnLayer
        If LayerName = "input" Then
            If ctrlBMP.GetLayerStatus("input") = True Then
                'Source plot layer on
                mEditingItem = PlotItems.wbS
                ctrlBMP.SetLayerStatus("fluo", False)
                tcFluo.Visible = False
                wbS.Visible = True

                'Update the textbox input information here
                txtWV1.Enabled = True
                txtWV2.Enabled = True
                txtINT1.Enabled = True
                txtINT2.Enabled = True
                Label7.Visible = False
                txtExEq.Visible = False
                chkUserDefinedEx.Visible = False


                ' mTextManualInput is cleared while the boxes are filled from the plot's reference
                ' points and set again afterwards, so these writes are not handled as typed input.
                mTextManualInput = False
                txtWV1.Text = wbS.GetRefPnt1_Angle.ToString
                txtWV2.Text = wbS.GetRefPnt2_Angle.ToString
                txtINT1.Text = wbS.GetRefPnt1_Intensity.ToString
                txtINT2.Text = wbS.GetRefPnt2_Intensity.ToString
                mTextManualInput = True

            Else
                'Source plot layer off
                wbS.Visible = False
                tcFluo.Visible = True

                'Update the textbox input information here
                Select Case tcFluo.SelectedIndex

                    Case 2
                        mEditingItem = PlotItems.wbA
                        'Disable coord edit
                        txtWV1.Enabled = False
                        txtWV2.Enabled = False
                        txtINT1.Enabled = False
                        txtINT2.Enabled = False

                        Label7.Visible = False
                        txtExEq.Visible = False
                        chkUserDefinedEx.Visible = False

                        mTextManualInput = False
                        txtWV1.Text = wbA.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbA.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbA.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbA.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True


                    Case 0
                        mEditingItem = PlotItems.wbEx
                        txtWV1.Enabled = True
                        txtWV2.Enabled = True
                        txtINT1.Enabled = True
                        txtINT2.Enabled = True
                        ' The excitation-equation controls are shown only for the excitation plot.
                        Label7.Visible = True
                        txtExEq.Visible = True
                        chkUserDefinedEx.Visible = True


                        mTextManualInput = False
                        txtWV1.Text = wbEx.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbEx.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbEx.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbEx.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True

                    Case 1
                        mEditingItem = PlotItems.wbEm
                        txtWV1.Enabled = True
                        txtWV2.Enabled = True
                        txtINT1.Enabled = True
                        txtINT2.Enabled = True
                        Label7.Visible = False
                        txtExEq.Visible = False
                        chkUserDefinedEx.Visible = False

                        mTextManualInput = False
                        txtWV1.Text = wbEm.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbEm.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbEm.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbEm.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True

                End Select

                ' Turning the input layer off turns the fluo layer on, which keeps the two layers
                ' mutually exclusive.
                ctrlBMP.SetLayerStatus("fluo", True)
            End If

        ElseIf LayerName = "fluo" Then
            If ctrlBMP.GetLayerStatus("fluo") = True Then
                'dataplot layer on
                wbS.Visible = False
                tcFluo.Visible = True

                'Update the textbox input information here
                Select Case tcFluo.SelectedIndex

                    Case 2
                        mEditingItem = PlotItems.wbA
                        'Disable coord edit
                        txtWV1.Enabled = False
                        txtWV2.Enabled = False
                        txtINT1.Enabled = False
                        txtINT2.Enabled = False
                        Label7.Visible = False
                        txtExEq.Visible = False
                        chkUserDefinedEx.Visible = False

                        mTextManualInput = False
                        txtWV1.Text = wbA.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbA.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbA.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbA.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True


                    Case 0
                        mEditingItem = PlotItems.wbEx

                        txtWV1.Enabled = True
                        txtWV2.Enabled = True
                        txtINT1.Enabled = True
                        txtINT2.Enabled = True
                        Label7.Visible = True
                        txtExEq.Visible = True

                        chkUserDefinedEx.Visible = True

                        mTextManualInput = False
                        txtWV1.Text = wbEx.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbEx.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbEx.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbEx.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True

                    Case 1

                        mEditingItem = PlotItems.wbEm
                        txtWV1.Enabled = True
                        txtWV2.Enabled = True
                        txtINT1.Enabled = True
                        txtINT2.Enabled = True
                        Label7.Visible = False
                        txtExEq.Visible = False
                        chkUserDefinedEx.Visible = False

                        mTextManualInput = False
                        txtWV1.Text = wbEm.GetRefPnt1_Angle.ToString
                        txtWV2.Text = wbEm.GetRefPnt2_Angle.ToString
                        txtINT1.Text = wbEm.GetRefPnt1_Intensity.ToString
                        txtINT2.Text = wbEm.GetRefPnt2_Intensity.ToString
                        mTextManualInput = True

                End Select
                ' Turning the fluo layer on turns the input layer off.
                ctrlBMP.SetLayerStatus("input", False)


            Else
                'dataplot layer off
                mEditingItem = PlotItems.wbS
                ctrlBMP.SetLayerStatus("input", True)
                tcFluo.Visible = False
                wbS.Visible = True

                'Update the textbox input information here
                txtWV1.Enabled = True
                txtWV2.Enabled = True
                txtINT1.Enabled = True
                txtINT2.Enabled = True
                Label7.Visible = False
                txtExEq.Visible = False
                chkUserDefinedEx.Visible = False

                mTextManualInput = False
                txtWV1.Text = wbS.GetRefPnt1_Angle.ToString
                txtWV2.Text = wbS.GetRefPnt2_Angle.ToString
                txtINT1.Text = wbS.GetRefPnt1_Intensity.ToString
                txtINT2.Text = wbS.GetRefPnt2_Intensity.ToString
                mTextManualInput = True
            End If

        End If
        ' The reference-point buttons are enabled only when the plot has a pasted background; for
        ' the absorption plot there is no case, so the buttons keep their previous state.
        Select Case mEditingItem
            Case PlotItems.wbEx
                cbSetRef1.Enabled = PastedBgOrNotwbEx
                cbSetRef2.Enabled = PastedBgOrNotwbEx
            Case PlotItems.wbEm
                cbSetRef1.Enabled = PastedBgOrNotwbEm
                cbSetRef2.Enabled = PastedBgOrNotwbEm
            Case PlotItems.wbS
                cbSetRef1.Enabled = PastedBgOrNotwbS
                cbSetRef2.Enabled = PastedBgOrNotwbS

        End Select
    End Sub

    ''' <summary>
    ''' Turning the absorption plot on or off only changes whether that control is enabled, then
    ''' redraws it.
    ''' </summary>
    Private Sub chkA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkA.Click
        If chkA.Checked = True Then
            wbA.Enabled = True
            wbA.Refresh()
        Else
            wbA.Enabled = False
            wbA.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Slider release: the slider percentage becomes the residue flux, and all solver inputs are
    ''' then pushed to ResiduePlotCal before it recalculates.
    ''' </summary>
    Private Sub tbAbRatio_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbAbRatio.MouseUp
        txtResidueFlux.Text = tbAbRatio.Value

        ' Because the slider fixes the residue flux, a residue solve selection is moved to
        ' thickness before the mode is read.
        If rbSolveResidue.Checked Then rbSolveThickness.Checked = True
        If rbSolveResidue.Checked Then
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.ResidueFlux
        ElseIf rbSolveConcentration.Checked Then
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.Concentration
        Else
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.Thickness
        End If
        ' The box holds a percentage, so a slider value of 35 gives tr = 0.35.
        ResiduePlotCal.tr = txtResidueFlux.Text / 100
        ' A cleared or non-numeric box keeps the value last applied.
        If IsNumeric(txtConcentration.Text) Then ResiduePlotCal.Concentration = txtConcentration.Text
        If IsNumeric(txtThickness.Text) Then ResiduePlotCal.Thickness = txtThickness.Text


        ' An equation is passed on only when the user-defined box is checked and the equation
        ' passes IsValidEq; otherwise an empty equation is set.
        If chkUserDefinedEx.Checked Then
            If IsValidEq(txtExEq.Text) Then
                ResiduePlotCal.ExEquation = txtExEq.Text
            Else
                ResiduePlotCal.ExEquation = ""
            End If
        Else
            ResiduePlotCal.ExEquation = ""
        End If
        ' The new results are shown later by UpdateRediduePlotInfo, when ResiduePlotCal raises
        ' Success.
        UpdateResiduePlot_new()
        lblARatio.Text = tbAbRatio.Value & "%"
    End Sub

#End Region

    Private Sub pbLogo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbLogo.Click
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

#Region "Save and load"

    ''' <summary>
    ''' The file is an ArrayList of pairs, each a string tag followed by its object; LoadFile
    ''' depends on this order, so a new entry must add both a tag and an object.
    ''' </summary>
    Public Sub SaveFile(ByVal fName As String)
        Dim stream As FileStream = _
            New FileStream(fName, FileMode.Create, FileAccess.Write)

        Dim objs As New ArrayList

        objs.Add("fluodata")
        objs.Add(mFluoData)

        ' BinaryFormatter writes the whole object graph of mFluoData, so every type it reaches
        ' must be serializable and must also be listed in FluBinder.
        Dim formatter As New BinaryFormatter
        formatter.Serialize(stream, objs)

        stream.Close()

    End Sub


    ''' <summary>
    ''' Reads the tag/object pairs written by SaveFile; a "fluodata" entry replaces mFluoData, then
    ''' redraws all four plots and the CIE marks.
    ''' </summary>
    Public Sub LoadFile(ByVal fName As String)
        Dim i As Integer
        Dim tStr As String
        Dim tData As clsData

        Dim stream As FileStream = New FileStream(fName, FileMode.OpenOrCreate)
        Dim objs As New ArrayList
        Dim formatter As New BinaryFormatter
        ' FluBinder limits which types the file may create; any other type stops the load with a
        ' SerializationException.
        formatter.Binder = New FluBinder

        objs = CType(formatter.Deserialize(stream), ArrayList)

        stream.Close()

        '(3)add new curves
        For i = 1 To objs.Count Step 2
            tStr = CStr(objs.Item(i - 1))

            Select Case tStr
                Case "fluodata"
                    tData = CType(objs.Item(i), clsData)
                    mFluoData = tData

                    UpdateWB(PlotItems.wbEx)
                    UpdateWB(PlotItems.wbEm)
                    UpdateWB(PlotItems.wbA)
                    UpdateWB(PlotItems.wbS)


                    RefreshCIEMarks()


            End Select
        Next
    End Sub

    ''' <summary>
    ''' Lets LoadFile read only the types a saved .flu holds: the list, the curve data with its
    ''' points, pictures and reference points, and the culture that a VB Collection keeps with its
    ''' items. A file holding any other type is refused with a SerializationException.
    ''' </summary>
    Private Class FluBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Types are matched by full name only, so the assembly named in the file is not checked.
        ''' </summary>
        Private Shared ReadOnly Allowed() As Type = {GetType(ArrayList), GetType(clsData), GetType(clsSliceData), _
            GetType(Microsoft.VisualBasic.Collection), GetType(ctlChartClicker.ctlChartClicker.clsDataPnt), GetType(Bitmap), GetType(PointF)}

        ''' <summary>
        ''' A type is returned only when it is in Allowed or is a System.Globalization type; any
        ''' other name throws.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each t As Type In Allowed
                If t.FullName = typeName Then Return t
            Next
            If typeName.StartsWith("System.Globalization.") Then
                ' Globalization types are looked up in the assembly that holds CultureInfo; a name
                ' not found there gives Nothing and falls through to the exception.
                Dim g As Type = GetType(Globalization.CultureInfo).Assembly.GetType(typeName)
                If g IsNot Nothing Then Return g
            End If
            Throw New SerializationException("A .flu file does not hold " & typeName)
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Tabs 1 and 2 each rerun the slider handler with a synthetic mouse event, so the residue plot
    ''' is rebuilt from the current inputs.
    ''' </summary>
    Private Sub tcCIE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcCIE.SelectedIndexChanged
        '(1)Actice the residue plot tab
        If tcCIE.SelectedIndex = 1 Then
            tbAbRatio_MouseUp(tbAbRatio, _
                         New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 0, 0, 0, 0))
        End If
        '(2)Actively select dataplot
        If tcCIE.SelectedIndex = 2 Then
            Dim SrcCI As clsColorInfo
            Try
                tbAbRatio_MouseUp(tbAbRatio, _
                              New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.None, 0, 0, 0, 0))
                ' Tab 2 also computes the source colour temperature from the source plot's spline,
                ' after applying its Y equation.
                Dim wb As ctrlwbEx = GetEditingWB(PlotItems.wbS)
                Dim xs() As Double = Nothing
                Dim ys() As Double = Nothing
                wb.ExportSplinePntXYArray(xs, ys, -1)
                ' With no spline points, the method returns here, so RelocateItem is not called
                ' for this change.
                If xs Is Nothing Then Exit Sub
                ModifyYvalueByEq(ys, PlotItems.wbS)
                SrcCI = New clsColorInfo(xs, ys)

                txtSrcRefCT.Text = Format(clsColorInfo.GetCCTbyCIExy(SrcCI.CIExy.X, SrcCI.CIExy.Y), "0")
                txtSrcCRI.Text = ""
                txtMixCRI.Text = ""
            Catch ex As Exception
            End Try

        End If
        RelocateItem()
    End Sub
    Private Sub Tool_File_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool_File_Save.Click

        SaveFileDialog1.Filter = "FluoEditor File(*.flu)|*.flu"
        ' Cancelling the dialog writes nothing.
        If SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then Exit Sub

        SaveFile(SaveFileDialog1.FileName)
    End Sub

    Private Sub Tool_File_Load_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool_File_Load.Click

        OpenFileDialog1.Filter = "FluoEditor File(*.flu)|*.flu"
        If OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        LoadFile(OpenFileDialog1.FileName)
    End Sub

    ''' <summary>
    ''' End stops the application at once.
    ''' </summary>
    Private Sub Tool_File_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool_File_Exit.Click

        End
    End Sub

    ''' <summary>
    ''' Export requires that the excitation, absorption and emission plots each have spline points;
    ''' tX and tY are only reused to test for that, and the first empty plot is reported.
    ''' </summary>
    Private Sub Tool_File_Export_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool_File_Export.Click

        Dim tX() As Double = Nothing
        Dim tY() As Double = Nothing

        wbEx.ExportSplinePntXYArray(tX, tY, -1)
        If tX Is Nothing Or tY Is Nothing Then
            MsgBox("The excitation spectrum information is empty, please input", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If


        wbA.ExportSplinePntXYArray(tX, tY, -1)
        If tX Is Nothing Or tY Is Nothing Then
            MsgBox("The absorption spectrum information is empty, please input", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If

        wbEm.ExportSplinePntXYArray(tX, tY, -1)
        If tX Is Nothing Or tY Is Nothing Then
            MsgBox("The emission spectrum information is empty, please input", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If

        frmFluExport.Show()

    End Sub

    Private Sub Tool_About_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Collects every Label in the control tree, depth first; only controls with no children are
    ''' tested, and Nothing is returned when none is found.
    ''' </summary>
    Private Function GetAllLabels(ByVal ParentControl As Control) As Label()
        Dim pLabels() As Label = Nothing
        Dim cnt As Integer = 0
        Dim ctr As Control
        Dim tLabels() As Label
        Dim i As Integer

        ' A control with children is not itself checked, so a Label with child controls would not
        ' be collected.
        If ParentControl.Controls.Count = 0 Then
            If TypeOf ParentControl Is Label Then
                ReDim Preserve pLabels(cnt)
                pLabels(cnt) = ParentControl
            End If
        Else
            For Each ctr In ParentControl.Controls
                tLabels = GetAllLabels(ctr)
                If tLabels IsNot Nothing Then
                    ' The array grows by the size of the child's result, and cnt tracks the next
                    ' free slot.
                    ReDim Preserve pLabels(cnt + tLabels.Length - 1)
                    For i = 1 To tLabels.Length
                        pLabels(cnt) = tLabels(i - 1)
                        cnt = cnt + 1
                    Next
                End If
            Next
        End If
        Return pLabels
    End Function
    ''' <summary>
    ''' When the screen is not at 96 DPI, every label gets the first label's size scaled by 96/DPI.
    ''' </summary>
    Public Sub InitLabel(ByVal frm As Form)
        '字体要使用Font类型的标签
        Dim g As System.Drawing.Graphics
        Dim MaxDpi As Single

        g = frm.CreateGraphics
        MaxDpi = Math.Max(g.DpiX, g.DpiY)
        g.Dispose()

        If MaxDpi <> 96 Then
            Dim Labels As Label() = GetAllLabels(frm)
            Dim baseFontSize As Single

            If Labels Is Nothing Then Exit Sub

            ' At 120 DPI, a first label of size 9 gives 9*96/120 = 7.2, and all labels take that
            ' size while keeping their own font name, style and unit.
            baseFontSize = Labels(0).Font.Size * 96 / MaxDpi
            For i As Integer = 0 To UBound(Labels)
                Labels(i).Font = New System.Drawing.Font(Labels(i).Font.Name, baseFontSize, Labels(i).Font.Style, Labels(i).Font.Unit)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Success may be raised off the UI thread, so the display update is queued on the form's
    ''' thread with BeginInvoke; errors from queuing it are ignored.
    ''' </summary>
    Private Sub ResiduePlotCal_Success() Handles ResiduePlotCal.Success
        Try
            Dim tM As New System.Windows.Forms.MethodInvoker(AddressOf UpdateRediduePlotInfo)
            Me.BeginInvoke(tM)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each curve is deleted by name before it is added again, so repeated results replace the old
    ''' curves instead of piling up.
    ''' </summary>
    Private Sub UpdateRediduePlotInfo()
        Chart2D._DeleteCurve("src")
        Chart2D._AddCurve(ResiduePlotCal.xS, ResiduePlotCal.yS, "src")
        Chart2D._EditCurveColor("src", Color.Gray)
        Chart2D._EditMarkSize("src", 0)

        Chart2D._DeleteCurve("residue")
        Chart2D._AddCurve(ResiduePlotCal.xResidue, ResiduePlotCal.yResidue, "residue")
        Chart2D._EditCurveColor("residue", Color.Green)
        Chart2D._EditCurveWidth("residue", 2)
        Chart2D._EditMarkSize("residue", 0)

        ' Commas are replaced by dots so the coordinates read the same under cultures with a comma
        ' decimal separator; in "0K" the K is a literal, giving text such as 6500K.
        lblResidue.Text = "Residue: xy=(" & Format(ResiduePlotCal.ResidueColorInfo.CIExy.X, "0.###").Replace(",", ".") & "," & Format(ResiduePlotCal.ResidueColorInfo.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & Format(clsColorInfo.GetCCTbyCIExy(ResiduePlotCal.ResidueColorInfo.CIExy.X, ResiduePlotCal.ResidueColorInfo.CIExy.Y), "0K")
        pbResidue.BackColor = ResiduePlotCal.ResidueColorInfo.RGBColor

        Chart2D._DeleteCurve("em")
        Chart2D._AddCurve(ResiduePlotCal.xRealEmission, ResiduePlotCal.yRealEmission, "em")
        Chart2D._EditCurveColor("em", Color.Red)
        Chart2D._EditCurveWidth("em", 2)
        Chart2D._EditMarkSize("em", 0)


        lblMix.Text = "Mix: xy=(" & Format(ResiduePlotCal.MixColorInfo.CIExy.X, "0.###").Replace(",", ".") & "," & Format(ResiduePlotCal.MixColorInfo.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & Format(clsColorInfo.GetCCTbyCIExy(ResiduePlotCal.MixColorInfo.CIExy.X, ResiduePlotCal.MixColorInfo.CIExy.Y), "0K")
        pbMix.BackColor = ResiduePlotCal.MixColorInfo.RGBColor

        ' The mark removed is named Mx*, while the one added is named Mx(n%) with the current
        ' slider percentage.
        CIEPlot.DeleteMarkPoint("Mx*")
        CIEPlot.AddMarkPoint("Mx(" & tbAbRatio.Value & "%)", ResiduePlotCal.MixColorInfo, Color.Black)
        Chart2D.Refresh()


        txtMixRefCT.Text = Format(clsColorInfo.GetCCTbyCIExy(ResiduePlotCal.MixColorInfo.CIExy.X, ResiduePlotCal.MixColorInfo.CIExy.Y), "0")
        ' The solved or applied values are written back to the boxes, so the value that was solved
        ' for appears in its field.
        txtResidueFlux.Text = ResiduePlotCal.tr * 100
        txtConcentration.Text = ResiduePlotCal.Concentration
        txtThickness.Text = ResiduePlotCal.Thickness

    End Sub

#Region "Add residue solving code"
    ''' <summary>
    ''' Pushes the selected solve mode, the equation and the numeric inputs to ResiduePlotCal and
    ''' recalculates, as the slider handler does, but with the flux read from its text box.
    ''' </summary>
    Private Sub btnSolve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSolve.Click
        If rbSolveResidue.Checked Then
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.ResidueFlux
        ElseIf rbSolveConcentration.Checked Then
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.Concentration
        Else
            ResiduePlotCal.SolveMode = clsResiduePlotUpdater.SolveModes.Thickness
        End If

        If chkUserDefinedEx.Checked Then
            If IsValidEq(txtExEq.Text) Then
                ResiduePlotCal.ExEquation = txtExEq.Text
            Else
                ResiduePlotCal.ExEquation = ""
            End If
        Else
            ResiduePlotCal.ExEquation = ""
        End If
        ' A cleared or non-numeric box keeps the value last applied.
        If IsNumeric(txtResidueFlux.Text) Then
            ResiduePlotCal.tr = txtResidueFlux.Text / 100
            ' The slider only reaches 0 to 100, so a typed flux of 120 sets tr to 1.2 while the
            ' slider shows 100.
            tbAbRatio.Value = Math.Max(0, Math.Min(100, CDbl(txtResidueFlux.Text)))
        End If
        lblARatio.Text = tbAbRatio.Value & "%"
        If IsNumeric(txtConcentration.Text) Then ResiduePlotCal.Concentration = txtConcentration.Text
        If IsNumeric(txtThickness.Text) Then ResiduePlotCal.Thickness = txtThickness.Text

        UpdateResiduePlot_new()

        txtMixCRI.Text = ""
    End Sub

    ''' <summary>
    ''' The equation box and its label are enabled only while the user-defined excitation option is
    ''' checked.
    ''' </summary>
    Private Sub chkUserDefinedEx_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUserDefinedEx.CheckedChanged
        If chkUserDefinedEx.Checked Then
            Label7.Enabled = True
            txtExEq.Enabled = True
        Else
            Label7.Enabled = False
            txtExEq.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The variable names are taken from txtExEq.Text; an equation with no variables is accepted,
    ''' and one with variables is accepted only when every name is y in either case.
    ''' </summary>
    Public Function IsValidEq(ByVal eq As String) As Boolean
        Dim tParser As New clsParser.clsParser
        Dim tVaribles() As String = tParser.GetVariableNames(txtExEq.Text)
        Dim i As Integer

        If tVaribles Is Nothing Then
            Return True
        End If

        Dim tr As Boolean = False

        For i = 0 To tVaribles.Length - 1
            ' The first name other than y ends the loop with False.
            If LCase(tVaribles(i)) <> "y" Then
                tr = False
                Exit For
            End If
            If LCase(tVaribles(i)) = "y" Then
                tr = True
            End If
        Next
        Return tr
    End Function

#End Region

End Class
