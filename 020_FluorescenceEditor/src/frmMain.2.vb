' Keeps the four curve controls wbA, wbS, wbEx and wbEm in step with their stored slices and with
' the colour displays. A tab change picks the item being edited and fills the shared
' reference-point boxes. UpdateWB copies a slice into its control, and the UpdateFluoData methods
' copy a control back into its slice, both using the keys "ab", "ex", "em" and "src". Edits in the
' reference boxes go into the control, then the slice, and Ex's points are mirrored into A. The
' shared mTextManualInput flag is cleared whenever code writes those boxes, so their TextChanged
' handlers do not echo the write back. UpdateCIEMark and UpdateResiduePlot read the exported
' spline arrays to place CIE marks and to draw the residue and mixed curves.
Imports ctrlColorCalculator

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds which control was passed by comparing references. A control that is none of the four
    ''' gives PlotItems cast from -1, the same value the methods below read as "use mEditingItem".
    ''' </summary>
    Private Function GetwbID(ByVal wb As ctrlwbEx) As PlotItems
        If wb Is wbA Then
            Return PlotItems.wbA
        ElseIf wb Is wbS Then
            Return PlotItems.wbS
        ElseIf wb Is wbEx Then
            Return PlotItems.wbEx
        ElseIf wb Is wbEm Then
            Return PlotItems.wbEm
        End If
        Return CType(-1, PlotItems)
    End Function

    ''' <summary>
    ''' Tab index 0 selects Ex, 1 selects Em and 2 selects A. Any other index leaves mEditingItem
    ''' and the boxes unchanged, so this handler never selects wbS. Each case clears
    ''' mTextManualInput before it fills the four reference boxes and sets it again afterwards, so
    ''' the TextChanged handlers skip these writes instead of storing them.
    ''' </summary>
    Private Sub tcFluo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcFluo.SelectedIndexChanged
        '切换编辑不同的曲线

        Select Case tcFluo.SelectedIndex

            Case 2
                mEditingItem = PlotItems.wbA
                '参考点组
                txtWV1.Enabled = False
                txtWV2.Enabled = False
                txtINT1.Enabled = False
                txtINT2.Enabled = False
                cbSetRef1.Enabled = False
                cbSetRef2.Enabled = False

                '用户自定义类型切换
                Label7.Visible = False
                ' The equation box and its checkbox are shown only in case 0, the Ex tab.
                txtExEq.Visible = False
                chkUserDefinedEx.Visible = False

                mTextManualInput = False
                txtWV1.Text = wbA.GetRefPnt1_Angle().ToString()
                txtWV2.Text = wbA.GetRefPnt2_Angle().ToString()
                txtINT1.Text = wbA.GetRefPnt1_Intensity().ToString()
                txtINT2.Text = wbA.GetRefPnt2_Intensity().ToString()
                mTextManualInput = True
            Case 0
                mEditingItem = PlotItems.wbEx
                '参考点组
                txtWV1.Enabled = True
                txtWV2.Enabled = True
                txtINT1.Enabled = True
                txtINT2.Enabled = True
                ' The set-reference checkboxes follow PastedBgOrNotwbEx, so on the Ex tab they are
                ' enabled only when that flag is True; the Em case uses its own flag.
                cbSetRef1.Enabled = PastedBgOrNotwbEx
                cbSetRef2.Enabled = PastedBgOrNotwbEx

                '用户自定义类型切换
                Label7.Visible = True
                txtExEq.Visible = True
                chkUserDefinedEx.Visible = True

                mTextManualInput = False
                txtWV1.Text = wbEx.GetRefPnt1_Angle().ToString()
                txtWV2.Text = wbEx.GetRefPnt2_Angle().ToString()
                txtINT1.Text = wbEx.GetRefPnt1_Intensity().ToString()
                txtINT2.Text = wbEx.GetRefPnt2_Intensity().ToString()
                mTextManualInput = True
            Case 1
                mEditingItem = PlotItems.wbEm
                '参考点组
                txtWV1.Enabled = True
                txtWV2.Enabled = True
                txtINT1.Enabled = True
                txtINT2.Enabled = True
                cbSetRef1.Enabled = PastedBgOrNotwbEm
                cbSetRef2.Enabled = PastedBgOrNotwbEm

                '用户自定义类型切换

                Label7.Visible = False
                txtExEq.Visible = False
                chkUserDefinedEx.Visible = False


                mTextManualInput = False
                txtWV1.Text = wbEm.GetRefPnt1_Angle().ToString()
                txtWV2.Text = wbEm.GetRefPnt2_Angle().ToString()
                txtINT1.Text = wbEm.GetRefPnt1_Intensity().ToString()
                txtINT2.Text = wbEm.GetRefPnt2_Intensity().ToString()
                mTextManualInput = True

        End Select
    End Sub


    ''' <summary>
    ''' Loads one slice into its control, with -1 meaning mEditingItem; the item chooses both the
    ''' slice key and the control. For A, the boundary taken from wbEx is set after the reference
    ''' points and before the control points. HideEvent stays True across all the setters and is
    ''' cleared before Refresh.
    ''' </summary>
    Private Sub UpdateWB(Optional ByVal ItemID As PlotItems = CType(-1, PlotItems))
        If ItemID = CType(-1, PlotItems) Then
            ItemID = mEditingItem
        End If
        '更新某个ItemID的wb
        Dim strID As String = ""
        Dim sliceData As clsSliceData
        Dim wb As ctrlwbEx = Nothing
        Select Case ItemID


            Case PlotItems.wbA
                strID = "ab"
                wb = wbA
            Case PlotItems.wbEx
                strID = "ex"
                wb = wbEx
            Case PlotItems.wbEm
                strID = "em"
                wb = wbEm
            Case PlotItems.wbS
                strID = "src"
                wb = wbS
        End Select
        sliceData = mFluoData.Slice(strID)

        ' The flag stays cleared for the whole load, so filling the boxes near the end does not
        ' trigger the handlers' write-back.
        mTextManualInput = False

        With wb
            .HideEvent = True
            .SetOriginPicture(sliceData.OriginBitmap)
            .SetRefPnt1(sliceData.RefPnt1)
            .SetRefPnt2(sliceData.RefPnt2)
            .SetRefPnt1Value(sliceData.RefPntValue1)
            .SetRefPnt2Value(sliceData.RefPntValue2)
            ' This exports Ex's current spline, so wbEx must already hold its data when A is
            ' loaded. It runs only when A is the curve being loaded.
            If ItemID = PlotItems.wbA Then
                'A的边界来自EX
                Dim PValue() As Double = Nothing, WVValue() As Double = Nothing
                wbEx.ExportSplinePntXYArray(PValue, WVValue, -1)
                ' Ex's exported spline becomes A's boundary: PValue is passed as the first
                ' argument and WVValue as the third, with Nothing between them.
                wb.SetBoundary(PValue, Nothing, WVValue)
            End If
            .SetCtrlPnt(sliceData.CtrlPntCollection)

            ' The shared reference boxes change only when the loaded item is the one on screen;
            ' loading wbS while Ex is being edited leaves them showing Ex's values.
            If ItemID = mEditingItem Then
                txtWV1.Text = .GetRefPnt1_Angle()
                txtWV2.Text = .GetRefPnt2_Angle()
                txtINT1.Text = .GetRefPnt1_Intensity()
                txtINT2.Text = .GetRefPnt2_Intensity()
            End If

            .HideEvent = False
        End With
        wb.Refresh()
        mTextManualInput = True
    End Sub
    ''' <summary>
    ''' Returns the control for an item, with -1 meaning mEditingItem; a value outside the four
    ''' cases returns Nothing. UpdateCIEMark pairs this with GetEditingSlice for the same item.
    ''' </summary>
    Private Function GetEditingWB(Optional ByVal ItemID As PlotItems = CType(-1, PlotItems)) As ctrlwbEx
        Dim wb As ctrlwbEx = Nothing
        '获取正在编辑的曲线对象
        If ItemID = CType(-1, PlotItems) Then
            ItemID = mEditingItem
        End If
        Dim strID As String = ""
        Select Case ItemID


            Case PlotItems.wbA
                strID = "ab"
                wb = wbA
            Case PlotItems.wbEx
                strID = "ex"
                wb = wbEx
            Case PlotItems.wbEm
                strID = "em"
                wb = wbEm
            Case PlotItems.wbS
                strID = "src"
                wb = wbS
        End Select
        Return wb
    End Function
    ''' <summary>
    ''' Maps an item to its slice using the same keys as UpdateWB: wbA to "ab", wbEx to "ex", wbEm
    ''' to "em" and wbS to "src".
    ''' </summary>
    Private Function GetEditingSlice(Optional ByVal ItemID As PlotItems = CType(-1, PlotItems)) As clsSliceData
        '获取正在编辑的数据切片，Null表示当前编辑的数据切片
        Dim strID As String = ""
        If ItemID = CType(-1, PlotItems) Then
            ItemID = mEditingItem
        End If
        Select Case ItemID


            Case PlotItems.wbA
                strID = "ab"

            Case PlotItems.wbEx
                strID = "ex"

            Case PlotItems.wbEm
                strID = "em"

            Case PlotItems.wbS
                strID = "src"

        End Select
        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice(strID)

        Return sliceData

    End Function


    ''' <summary>
    ''' Repaints pbRainbow after the mouse is released over the CIE plot.
    ''' </summary>
    Private Sub CIEPlot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CIEPlot.MouseUp
        '更新颜色图
        pbRainbow.Refresh()
    End Sub

    ''' <summary>
    ''' Replace(",", ".") runs on each coordinate before the separating comma is added, so a locale
    ''' that writes 0.31 as "0,31" still shows "(0.31,0.33)". The "#K" format rounds CCT to a whole
    ''' number with a K suffix, so 6504.6 shows as 6505K.
    ''' </summary>
    Private Sub CIEPlot_UpdateColorInfo(ByVal PICPos As System.Drawing.Point, ByVal CIExy As System.Drawing.PointF, ByVal RGB As System.Drawing.Color, ByVal CCT As Double) Handles CIEPlot.UpdateColorInfo
        lblCCT.Text = "CCT:" & Format(CCT, "#K")
        lblRGB.Text = "R:" & RGB.R & " G:" & RGB.G & " B:" & RGB.B
        lblCIE.Text = "CIExy:(" & Format(CIExy.X, "0.##").Replace(",", ".") & "," & Format(CIExy.Y, "0.##").Replace(",", ".") & ")"
        pbColorBlock.BackColor = RGB
    End Sub

    ''' <summary>
    ''' Copies the edited control's state back into its slice, the reverse of UpdateWB. Reference
    ''' values are stored as PointF(angle, intensity), so the Double readings are narrowed to
    ''' Single.
    ''' </summary>
    Private Sub UpdateFluoData()


        'wbA不能编辑
        Dim wb As ctrlwbEx
        Dim strID As String = ""
        Select Case mEditingItem


            Case PlotItems.wbA
                strID = "ab"

            Case PlotItems.wbEx
                strID = "ex"

            Case PlotItems.wbEm
                strID = "em"

            Case PlotItems.wbS
                strID = "src"

        End Select

        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice(strID)

        ' The slice key and the control both come from mEditingItem, so they refer to the same
        ' item.
        wb = GetEditingWB()

        With sliceData
            .OriginBitmap = wb.GetOriginPicture()

            .RefPnt1 = wb.GetRefPnt1_ImagePos()
            .RefPnt2 = wb.GetRefPnt2_ImagePos()
            .RefPntValue1 = New PointF(wb.GetRefPnt1_Angle(), wb.GetRefPnt1_Intensity())
            .RefPntValue2 = New PointF(wb.GetRefPnt2_Angle(), wb.GetRefPnt2_Intensity())


            .CtrlPntCollection = wb.GetCtrlPntCollection()
        End With


    End Sub

    ''' <summary>
    ''' Writes wbA back to the "ab" slice whatever mEditingItem is. The reference handlers call it
    ''' after they mirror Ex's points into wbA.
    ''' </summary>
    Private Sub UpdateFluoDataA()

        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice("ab")


        With sliceData
            .OriginBitmap = wbA.GetOriginPicture()

            .RefPnt1 = wbA.GetRefPnt1_ImagePos()
            .RefPnt2 = wbA.GetRefPnt2_ImagePos()
            .RefPntValue1 = New PointF(wbA.GetRefPnt1_Angle(), wbA.GetRefPnt1_Intensity())
            .RefPntValue2 = New PointF(wbA.GetRefPnt2_Angle(), wbA.GetRefPnt2_Intensity())


            .CtrlPntCollection = wbA.GetCtrlPntCollection()
        End With
    End Sub


    ''' <summary>
    ''' Same write-back as UpdateFluoData, always for wbEx and the "ex" slice.
    ''' </summary>
    Private Sub UpdateFluoDataEx()


        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice("ex")


        With sliceData
            .OriginBitmap = wbEx.GetOriginPicture()

            .RefPnt1 = wbEx.GetRefPnt1_ImagePos()
            .RefPnt2 = wbEx.GetRefPnt2_ImagePos()
            .RefPntValue1 = New PointF(wbEx.GetRefPnt1_Angle(), wbEx.GetRefPnt1_Intensity())
            .RefPntValue2 = New PointF(wbEx.GetRefPnt2_Angle(), wbEx.GetRefPnt2_Intensity())


            .CtrlPntCollection = wbEx.GetCtrlPntCollection()
        End With


    End Sub

    ''' <summary>
    ''' Same write-back as UpdateFluoData, always for wbEm and the "em" slice.
    ''' </summary>
    Private Sub UpdateFluoDataEm()


        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice("em")


        With sliceData
            .OriginBitmap = wbEm.GetOriginPicture()

            .RefPnt1 = wbEm.GetRefPnt1_ImagePos()
            .RefPnt2 = wbEm.GetRefPnt2_ImagePos()
            .RefPntValue1 = New PointF(wbEm.GetRefPnt1_Angle(), wbEm.GetRefPnt1_Intensity())
            .RefPntValue2 = New PointF(wbEm.GetRefPnt2_Angle(), wbEm.GetRefPnt2_Intensity())


            .CtrlPntCollection = wbEm.GetCtrlPntCollection()
        End With
    End Sub

    ''' <summary>
    ''' Same write-back as UpdateFluoData, always for wbS and the "src" slice.
    ''' </summary>
    Private Sub UpdateFluoDataSrc()


        Dim sliceData As clsSliceData
        sliceData = mFluoData.Slice("src")


        With sliceData
            .OriginBitmap = wbS.GetOriginPicture()

            .RefPnt1 = wbS.GetRefPnt1_ImagePos()
            .RefPnt2 = wbS.GetRefPnt2_ImagePos()
            .RefPntValue1 = New PointF(wbS.GetRefPnt1_Angle(), wbS.GetRefPnt1_Intensity())
            .RefPntValue2 = New PointF(wbS.GetRefPnt2_Angle(), wbS.GetRefPnt2_Intensity())


            .CtrlPntCollection = wbS.GetCtrlPntCollection()
        End With
    End Sub

    ''' <summary>
    ''' Runs on every keystroke. CDbl throws on empty or partly typed text such as "-", and the
    ''' empty Catch ignores the error, so nothing is stored until both boxes of the pair hold
    ''' numbers. txtWV1 and txtINT1 together form reference point 1.
    ''' </summary>
    Private Sub txtWV1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWV1.TextChanged
        '手动修改时
        If Not mTextManualInput Then
            Exit Sub
        End If
        Try

            ' Converting WV1 on its own first means an unreadable value stops the handler before
            ' any control or slice changes.
            Dim WV1 As Double = CDbl(txtWV1.Text)
            Dim pf As New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text))
            Dim wb As ctrlwbEx = GetEditingWB()
            wb.SetRefPnt1Value(pf)
            UpdateFluoData()
            ' A's reference points follow Ex's. An edit made while Ex is on screen also goes into
            ' wbA and the "ab" slice, which is why A's boxes are disabled on its tab.
            If mEditingItem = PlotItems.wbEx Then
                wbA.SetRefPnt1Value(pf)
                UpdateFluoDataA()
            End If
            ' UpdateDefaultBG runs last and reads all four boxes. If a box of the other pair is
            ' not a number, it throws into this Catch after the reference point has already been
            ' stored.
            UpdateDefaultBG()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as txtWV1_TextChanged, for reference point 2 built from txtWV2 and txtINT2.
    ''' </summary>
    Private Sub txtWV2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWV2.TextChanged
        '手动修改时
        If Not mTextManualInput Then
            Exit Sub
        End If
        Try

            Dim WV2 As Double = CDbl(txtWV2.Text)

            Dim pf As New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text))
            Dim wb As ctrlwbEx = GetEditingWB()
            wb.SetRefPnt2Value(pf)
            UpdateFluoData()
            If mEditingItem = PlotItems.wbEx Then
                wbA.SetRefPnt2Value(pf)
                UpdateFluoDataA()
            End If
            UpdateDefaultBG()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Intensity side of reference point 1, paired with txtWV1; the flow matches
    ''' txtWV1_TextChanged.
    ''' </summary>
    Private Sub txtINT1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtINT1.TextChanged
        '手动修改时
        If Not mTextManualInput Then
            Exit Sub
        End If
        Try

            Dim INT1 As Double = CDbl(txtINT1.Text)

            Dim pf As New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text))
            Dim wb As ctrlwbEx = GetEditingWB()
            wb.SetRefPnt1Value(pf)
            UpdateFluoData()
            If mEditingItem = PlotItems.wbEx Then
                wbA.SetRefPnt1Value(pf)
                UpdateFluoDataA()
            End If
            UpdateDefaultBG()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Intensity side of reference point 2, paired with txtWV2; the flow matches
    ''' txtWV2_TextChanged.
    ''' </summary>
    Private Sub txtINT2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtINT2.TextChanged
        '手动修改时
        If Not mTextManualInput Then
            Exit Sub
        End If
        Try

            Dim INT2 As Double = CDbl(txtINT2.Text)

            Dim pf As New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text))
            Dim wb As ctrlwbEx = GetEditingWB()
            wb.SetRefPnt2Value(pf)
            UpdateFluoData()
            If mEditingItem = PlotItems.wbEx Then
                wbA.SetRefPnt2Value(pf)
                UpdateFluoDataA()
            End If
            UpdateDefaultBG()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If the edited item has no pasted background, its curve restarts from the two reference
    ''' points, and control points at the two reference wavelengths with zero intensity are added.
    ''' For example, boxes 300/1 and 600/0.5 give StartWithDefault((300,1),(600,0.5)) and then the
    ''' points (300,0) and (600,0). There is no case for wbA, so nothing happens while A is edited.
    ''' </summary>
    Private Sub UpdateDefaultBG()
        '强制添加背景
        Select Case mEditingItem
            Case PlotItems.wbEx
                If Not PastedBgOrNotwbEx Then
                    wbEx.StartWithDefault(New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text)), _
                                          New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text)))
                    wbEx.AddCtrlPnt(New PointF(CDbl(txtWV1.Text), 0), True)
                    wbEx.AddCtrlPnt(New PointF(CDbl(txtWV2.Text), 0), True)
                End If
            Case PlotItems.wbEm
                If Not PastedBgOrNotwbEm Then
                    wbEm.StartWithDefault(New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text)), _
                                          New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text)))
                    wbEm.AddCtrlPnt(New PointF(CDbl(txtWV1.Text), 0), True)
                    wbEm.AddCtrlPnt(New PointF(CDbl(txtWV2.Text), 0), True)
                End If
            Case PlotItems.wbS
                If Not PastedBgOrNotwbS Then
                    wbS.StartWithDefault(New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text)), _
                                          New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text)))
                    wbS.AddCtrlPnt(New PointF(CDbl(txtWV1.Text), 0), True)
                    wbS.AddCtrlPnt(New PointF(CDbl(txtWV2.Text), 0), True)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds one item's CIE mark from its exported spline, with -1 meaning mEditingItem. An
    ''' empty export exits before any mark or text changes. WVValue passes through ModifyYvalueByEq
    ''' before the colour is computed.
    ''' </summary>
    Private Sub UpdateCIEMark(Optional ByVal ItemID As PlotItems = CType(-1, PlotItems))
        '更新各个CIE图上的CIE点
        If ItemID = CType(-1, PlotItems) Then
            ItemID = mEditingItem
        End If
        Dim CInfo As clsColorInfo
        Dim Pnl As ToolStripStatusLabel
        Dim Slice As clsSliceData
        Dim wb As ctrlwbEx
        Slice = GetEditingSlice(ItemID)
        wb = GetEditingWB(ItemID)


        Dim PValue() As Double = Nothing, WVValue() As Double = Nothing
        wb.ExportSplinePntXYArray(PValue, WVValue, -1)
        If PValue Is Nothing Then
            Exit Sub
        End If

        '通过数学行为得到Y值
        ModifyYvalueByEq(WVValue, ItemID)

        CInfo = New clsColorInfo(PValue, WVValue)
        ' Mid(..., 3) drops the first two characters of the enum name, so wbEx is marked "Ex",
        ' wbEm "Em" and wbS "S". The old mark is deleted first so each item keeps a single mark.
        CIEPlot.DeleteMarkPoint(Mid(ItemID.ToString, 3))
        CIEPlot.AddMarkPoint(Mid(ItemID.ToString, 3), CInfo, GetEditingItemColor(ItemID))
        Pnl = GetStatusPanel(ItemID)
        ' Adds the coordinates to the end of the panel's current text, with up to three decimals
        ' and a dot separator; "0K" rounds CCT to a whole number.
        Pnl.Text = Pnl.Text & "xy=(" & Format(CInfo.CIExy.X, "0.###").Replace(",", ".") & "," & Format(CInfo.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & Format(clsColorInfo.GetCCTbyCIExy(CInfo.CIExy.X, CInfo.CIExy.Y), "0K")

        ' Because wbA's boundary comes from wbEx, an Ex update also rebuilds A's mark and status
        ' text. In this branch A's values go through ModifyYvalueByEq with ItemID, which is wbEx
        ' here.
        If ItemID = PlotItems.wbEx Then
            wbA.ExportSplinePntXYArray(PValue, WVValue, -1)
            If PValue Is Nothing Then
                Exit Sub
            End If

            '通过数学行为得到Y值
            ModifyYvalueByEq(WVValue, ItemID)

            CInfo = New clsColorInfo(PValue, WVValue)
            CIEPlot.DeleteMarkPoint("A")
            CIEPlot.AddMarkPoint("A", CInfo, GetEditingItemColor(PlotItems.wbA))
            Pnl = GetStatusPanel(PlotItems.wbA)
            Pnl.Text = Pnl.Text & "xy=(" & Format(CInfo.CIExy.X, "0.###").Replace(",", ".") & "," & Format(CInfo.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & Format(clsColorInfo.GetCCTbyCIExy(CInfo.CIExy.X, CInfo.CIExy.Y), "0K")


        End If
        ' For wbS, the source reference box gets the whole-number CCT and the source CRI box is
        ' cleared. The mix CRI box is cleared on every call that gets this far.
        If ItemID = PlotItems.wbS Then
            txtSrcRefCT.Text = Format(clsColorInfo.GetCCTbyCIExy(CInfo.CIExy.X, CInfo.CIExy.Y), "0")
            txtSrcCRI.Text = ""
        End If
        txtMixCRI.Text = ""
    End Sub
    ''' <summary>
    ''' Ex is refreshed instead of A because the Ex update also rebuilds A's mark; Em and S follow.
    ''' </summary>
    Private Sub RefreshCIEMarks()
        UpdateCIEMark(PlotItems.wbEx)
        UpdateCIEMark(PlotItems.wbEm)
        UpdateCIEMark(PlotItems.wbS)
    End Sub

    ''' <summary>
    ''' Draws the source, residue and scaled Em curves and shows the mixed colour. Any empty export
    ''' ends the method early, which leaves the curves already drawn in place and skips
    ''' Chart2D.Refresh.
    ''' </summary>
    Private Sub UpdateResiduePlot()
        Dim ColorInfoSrc As clsColorInfo
        Dim ColorInfoAbEx As clsColorInfo
        Dim ColorInfoEx As clsColorInfo
        Dim ColorInfoEm As clsColorInfo
        Dim ColorInfoResidue As clsColorInfo
        Dim ColorInfoMix As clsColorInfo


        Dim Interval As Integer = 60

        '获取Source的起始值
        Dim PValueSrc() As Double = Nothing, WVValueSrc() As Double = Nothing, PValueAb() As Double = Nothing, WVValueAb() As Double = Nothing, PValueEx() As Double = Nothing, _
        WVValueEx() As Double = Nothing, PValueEm() As Double = Nothing, WVValueEm() As Double = Nothing


        wbS.ExportSplinePntXYArray(PValueSrc, WVValueSrc, -1)
        If PValueSrc Is Nothing Then
            Exit Sub
        End If
        ' Element 0 of each PValue is treated as the upper end and the UBound element as the lower
        ' end. The running Max and Min narrow to the range all four curves share: src 780..380, A
        ' 750..400, Ex 700..350 and Em 800..420 give Max 700 and Min 420.
        Dim Max As Double = PValueSrc(0)
        Dim Min As Double = PValueSrc(UBound(PValueSrc))
        ' The named curve is deleted before it is added, so each redraw replaces it instead of
        ' stacking a copy.
        Chart2D._DeleteCurve("src")
        Chart2D._AddCurve(PValueSrc, WVValueSrc, "src")
        Chart2D._EditCurveColor("src", Color.Gray)
        Chart2D._EditMarkSize("src", 0)
        '获取Ab的起始值
        wbA.ExportSplinePntXYArray(PValueAb, WVValueAb, -1)
        If PValueAb Is Nothing Then
            Exit Sub
        End If
        Max = Math.Min(Max, PValueAb(0))
        Min = Math.Max(Min, PValueAb(UBound(PValueAb)))

        '获取EX的起始值
        wbEx.ExportSplinePntXYArray(PValueEx, WVValueEx, -1)
        If PValueEx Is Nothing Then
            Exit Sub
        End If
        Max = Math.Min(Max, PValueEx(0))
        Min = Math.Max(Min, PValueEx(UBound(PValueEx)))

        '获取EM的起始值
        wbEm.ExportSplinePntXYArray(PValueEm, WVValueEm, -1)
        If PValueEm Is Nothing Then
            Exit Sub
        End If
        Max = Math.Min(Max, PValueEm(0))
        Min = Math.Max(Min, PValueEm(UBound(PValueEm)))

        '获取Source的积分面积、颜色
        ColorInfoSrc = New clsColorInfo(PValueSrc, WVValueSrc, Max, Min, Interval)
        ' All four clsColorInfo objects get the same Max, Min and Interval, so their integrals
        ' cover the same range and can be compared.
        Dim AllArea As Double = ColorInfoSrc.GetAllIntegrationValue()

        '获取标准样品Ab 的积分面积、颜色
        ColorInfoAbEx = New clsColorInfo(PValueAb, WVValueAb, Max, Min, Interval)
        Dim AbslSrcArea As Double = ColorInfoAbEx.GetAllIntegrationValue()


        '获取被吸收的比例
        Dim AbslRatio As Double = tbAbRatio.Value * 0.01

        'Ab光谱
        ColorInfoResidue = GetAbsorbedColorInfo(ColorInfoSrc, ColorInfoAbEx, AbslRatio)
        ' The residue comes from GetAbsorbedColorInfo with the slider percentage as a fraction, so
        ' 40 becomes 0.4. ResidueArea is its integral over the shared range.
        Dim ResidueArea As Double = ColorInfoResidue.GetAllIntegrationValue()

        '绘制残谱
        Dim Residue() As Double = Nothing, YValues() As Double = Nothing

        ColorInfoResidue.GetArrayData(Residue, YValues)
        ' If GetArrayData leaves Residue as Nothing, the method stops before it draws the residue
        ' and Em curves.
        If Residue Is Nothing Then
            Exit Sub
        End If

        Chart2D._DeleteCurve("residue")
        Chart2D._AddCurve(Residue, YValues, "residue")
        Chart2D._EditCurveColor("residue", Color.Green)
        Chart2D._EditCurveWidth("residue", 2)
        Chart2D._EditMarkSize("residue", 0)
        lblResidue.Text = "Residue: xy=(" & Format(ColorInfoResidue.CIExy.X, "0.###").Replace(",", ".") & "," & Format(ColorInfoResidue.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & _
            Format(clsColorInfo.GetCCTbyCIExy(ColorInfoResidue.CIExy.X, ColorInfoResidue.CIExy.Y), "0K")
        pbResidue.BackColor = ColorInfoResidue.RGBColor

        '获取Ex的积分面积、颜色
        ColorInfoEx = New clsColorInfo(PValueEx, WVValueEx, Max, Min, Interval)
        Dim ExArea As Double = ColorInfoEx.GetAllIntegrationValue()

        '获取Em的积分面积、颜色
        ColorInfoEm = New clsColorInfo(PValueEm, WVValueEm, Max, Min, Interval)
        Dim EmArea As Double = ColorInfoEm.GetAllIntegrationValue()

        '光谱
        '计算rd
        Dim rd As Double = Math.Max((AllArea - ResidueArea) * (ExArea / AbslSrcArea), 0)
        ' rd is the drop from AllArea to ResidueArea, scaled by ExArea/AbslSrcArea and clamped at
        ' zero. With AllArea 100, ResidueArea 70, ExArea 20 and AbslSrcArea 40, rd = 30 × 0.5 =
        ' 15. With EmArea 50, clsColorInfo's * operator then scales the Em spectrum by 0.3.
        ColorInfoMix = (rd / EmArea) * ColorInfoEm

        '绘制发射光谱
        Dim EmColors() As Double = Nothing, YValues2() As Double = Nothing
        ColorInfoMix.GetArrayData(EmColors, YValues2)
        Chart2D._DeleteCurve("em")
        Chart2D._AddCurve(EmColors, YValues2, "em")
        Chart2D._EditCurveColor("em", Color.Red)
        Chart2D._EditCurveWidth("em", 2)
        Chart2D._EditMarkSize("em", 0)


        '混合后
        Dim ColorInfoAll As clsColorInfo = ColorInfoResidue + ColorInfoMix
        ' The mixed colour is the residue plus the scaled Em, combined with clsColorInfo's +
        ' operator.
        lblMix.Text = "Mix: xy=(" & Format(ColorInfoAll.CIExy.X, "0.###").Replace(",", ".") & "," & Format(ColorInfoAll.CIExy.Y, "0.###").Replace(",", ".") & ")  CCT=" & _
            Format(clsColorInfo.GetCCTbyCIExy(ColorInfoAll.CIExy.X, ColorInfoAll.CIExy.Y), "0K")
        pbMix.BackColor = ColorInfoAll.RGBColor
        CIEPlot.DeleteMarkPoint("Mx*")
        ' The new mark's name includes the slider value, such as "Mx(40%)" for 40, so it changes
        ' with the ratio; the delete call is given "Mx*".
        CIEPlot.AddMarkPoint("Mx(" & tbAbRatio.Value & "%)", ColorInfoAll, Color.Black)
        ' Chart2D is refreshed once, after all the curves have changed.
        Chart2D.Refresh()

    End Sub

End Class
