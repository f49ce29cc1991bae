Imports System.Threading
Imports ctrlColorCalculator

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds what the designer leaves out: the curve tabs (0 = Ex, 1 = Em, 2 = A, the order the
    ''' handlers index), the source editor wbS in their place, the two layer buttons that switch
    ''' between them, the data of the four curves and their default grids.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Pages() As String = {"Excitation (Ex)", "Emission (Em)", "Absorption (A)"}
        Dim Editors() As ctrlwbEx = {wbEx, wbEm, wbA}
        For i As Integer = 0 To 2
            Dim tp As New TabPage(Pages(i))
            Editors(i).Dock = DockStyle.Fill
            tp.Controls.Add(Editors(i))
            tcFluo.TabPages.Add(tp)
        Next
        chkA.Text = "Edit A"
        chkA.Dock = DockStyle.Top
        tcFluo.TabPages(2).Controls.Add(chkA)
        wbA.Enabled = False

        For Each c As Control In New Control() {tcFluo, wbS}
            c.Location = New Point(8, 8)
            c.Size = New Size(SplitContainer1.Panel1.Width - 16, SplitContainer1.Panel1.Height - 100)
            c.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            SplitContainer1.Panel1.Controls.Add(c)
        Next
        wbS.Visible = False
        Chart2DBG.Visible = False

        mFluoData = New clsData
        AddHandler wbA.DataChanged, AddressOf wb_DataChanged
        AddHandler wbA.DataAdded, AddressOf wb_DataChanged

        For Each Layer As String In New String() {"input", "fluo"}
            Dim bm As Bitmap = If(Layer = "input", My.Resources.input, My.Resources.fluo)
            ctrlBMP.AddLayer(Layer, New Point(0, If(Layer = "input", 0, 100)))
            ctrlBMP.SetLayerOnBitmapLow(Layer, bm)
            ctrlBMP.SetLayerOnBitmapHigh(Layer, bm)
            ctrlBMP.SetLayerOffBitmapLow(Layer, bm)
            ctrlBMP.SetLayerOffBitmapHigh(Layer, bm)
            ctrlBMP.SetLayerDisabledBitmap(Layer, bm)
            ctrlBMP.SetLayerControlMask(Layer, bm)
            ctrlBMP.SetLayerEnabled(Layer)
            ctrlBMP.SetLayerToggleMode(Layer, True)
        Next
        ctrlBMP.SetLayerStatus("fluo", True)
        ctrlBMP.Activate()

        FormatChk()
        InitLabel(Me)

        For Each Item As PlotItems In New PlotItems() {PlotItems.wbS, PlotItems.wbEm, PlotItems.wbEx}
            mEditingItem = Item
            UpdateDefaultBG()
        Next
        wbA.StartWithDefault(New PointF(CDbl(txtWV1.Text), CDbl(txtINT1.Text)), New PointF(CDbl(txtWV2.Text), CDbl(txtINT2.Text)))
        UpdateFluoDataA()

        HelpProvider1.HelpNamespace = IO.Path.Combine(Application.StartupPath, "FluorescenceEditor.html")
        RelocateItem()
    End Sub

#Region "Curve editor events"
    ''' <summary>
    ''' A curve was edited: it is kept in mFluoData and its CIE mark is renewed. A new Ex curve is
    ''' also the lower bound of A.
    ''' </summary>
    Private Sub wb_DataChanged(ByVal sender As Object, ByVal PntID As Integer) Handles wbEx.DataChanged, wbEx.DataAdded, wbEm.DataChanged, wbEm.DataAdded, wbS.DataChanged, wbS.DataAdded
        Select Case GetwbID(sender)
            Case PlotItems.wbEx
                UpdateFluoDataEx()
                Dim x() As Double = Nothing, y() As Double = Nothing
                wbEx.ExportSplinePntXYArray(x, y, -1)
                If x IsNot Nothing Then wbA.SetBoundary(x, Nothing, y)
            Case PlotItems.wbEm
                UpdateFluoDataEm()
            Case PlotItems.wbS
                UpdateFluoDataSrc()
            Case PlotItems.wbA
                UpdateFluoDataA()
        End Select
        UpdateCIEMark(GetwbID(sender))
    End Sub

    ''' <summary>
    ''' A pasted picture resets the editor's calibration, so the reference values in the boxes are
    ''' applied again; the reference points can now be picked on it.
    ''' </summary>
    Private Sub wb_PasteBitmapDone(ByVal sender As Object) Handles wbEx.PasteBitmapDone, wbEm.PasteBitmapDone, wbS.PasteBitmapDone
        Select Case GetwbID(sender)
            Case PlotItems.wbEx : PastedBgOrNotwbEx = True
            Case PlotItems.wbEm : PastedBgOrNotwbEm = True
            Case PlotItems.wbS : PastedBgOrNotwbS = True
        End Select
        cbSetRef1.Enabled = True
        cbSetRef2.Enabled = True
        txtWV1_TextChanged(sender, EventArgs.Empty)
        txtWV2_TextChanged(sender, EventArgs.Empty)
    End Sub

    Private Sub wb_SetRefPointDone(ByVal sender As Object, ByVal RefPntNum As Integer) Handles wbEx.SetRefPointDone, wbEx.SetRefPointCanceled, wbEm.SetRefPointDone, wbEm.SetRefPointCanceled, wbS.SetRefPointDone, wbS.SetRefPointCanceled
        cbSetRef1.Checked = False
        cbSetRef2.Checked = False
        wb_DataChanged(sender, -1)
    End Sub
#End Region

#Region "Residue, evaluation and CRI"
    ''' <summary>
    ''' Hands the four curves to c; False when one of them has fewer than three points.
    ''' </summary>
    Private Function ExportCurves(ByVal c As clsResiduePlotUpdater) As Boolean
        c.xS = Nothing : c.xAb = Nothing : c.xEx = Nothing : c.xEm = Nothing
        wbS.ExportSplinePntXYArray(c.xS, c.yS, -1)
        wbA.ExportSplinePntXYArray(c.xAb, c.yAb, -1)
        wbEx.ExportSplinePntXYArray(c.xEx, c.yEx, -1)
        wbEm.ExportSplinePntXYArray(c.xEm, c.yEm, -1)
        Return c.xS IsNot Nothing AndAlso c.xAb IsNot Nothing AndAlso c.xEx IsNot Nothing AndAlso c.xEm IsNot Nothing
    End Function

    ''' <summary>
    ''' Runs ResiduePlotCal on RunningThread; its Success updates the residue tab.
    ''' </summary>
    Private Sub UpdateResiduePlot_new()
        If RunningThread IsNot Nothing Then RunningThread.Join()
        If Not ExportCurves(ResiduePlotCal) Then Exit Sub
        RunningThread = New Thread(AddressOf ResiduePlotCal.Calculate)
        RunningThread.IsBackground = True
        RunningThread.Start()
    End Sub

    ''' <summary>
    ''' Hands ResiduePlotCal the curves on screen, then runs its Calculate and CalCRI on
    ''' RunningThread, so the CRI rates the current source and mix.
    ''' </summary>
    Private Sub CalCRI()
        If RunningThread IsNot Nothing Then RunningThread.Join()
        ExportCurves(ResiduePlotCal)
        RunningThread = New Thread(Sub()
                                       ResiduePlotCal.Calculate()
                                       ResiduePlotCal.CalCRI()
                                   End Sub)
        RunningThread.IsBackground = True
        RunningThread.Start()
    End Sub

    ''' <summary>
    ''' The mix colours for residue flux ratios from 100 % down to 0 % in steps of 10 %, shown in
    ''' turn on the CIE plot (whose tag reads the ratio). A second click stops the show.
    ''' </summary>
    Private Sub btnEvaluation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEvaluation.Click
        If CIEPlot.ShowAnimatedColor Then
            CIEPlot.ShowAnimatedColor = False
            CIEPlot.Refresh()
            Exit Sub
        End If
        Dim c As New clsResiduePlotUpdater
        If Not ExportCurves(c) Then Exit Sub
        If chkUserDefinedEx.Checked AndAlso IsValidEq(txtExEq.Text) Then c.ExEquation = txtExEq.Text
        Dim Colors(10) As clsColorInfo
        progEvaluation.Maximum = 10
        progEvaluation.Visible = True
        For i As Integer = 0 To 10
            c.tr = 1 - i / 10
            c.MixColorInfo = Nothing
            c.Calculate()
            Colors(i) = c.MixColorInfo
            progEvaluation.Value = i
            progEvaluation.Refresh()
            If Colors(i) Is Nothing Then Exit For
        Next
        progEvaluation.Visible = False
        If Colors(10) Is Nothing Then Exit Sub
        CIEPlot.AnimatedColor = Colors
        CIEPlot.ShowAnimatedColor = True
    End Sub
#End Region

#Region "Source file"
    Private Sub Tool_File_LoadSourceFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tool_File_LoadSourceFile.Click
        OpenFileDialog1.Filter = "Surface Source File(*.txt)|*.txt|All Files(*.*)|*.*"
        If OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then Exit Sub
        If Not ApplySourceFile(OpenFileDialog1.FileName) Then
            MsgBox("This is not a surface source file with spectral type 3 and angular type 4", MsgBoxStyle.OkOnly, "Warning")
        End If
    End Sub

    ''' <summary>
    ''' Puts the spectrum of a surface-source file into the source editor S, one control point a
    ''' wavelength, on a default grid that spans it.
    ''' </summary>
    Friend Function ApplySourceFile(ByVal fName As String) As Boolean
        Dim wl() As Double = Nothing, int() As Double = Nothing
        If Not LoadSourceFile(fName, wl, int) Then Return False
        wbS.HideEvent = True
        wbS.StartWithDefault(New PointF(wl(0), 0), New PointF(wl(UBound(wl)), 1))
        For i As Integer = 0 To UBound(wl)
            wbS.AddCtrlPnt(New PointF(wl(i), int(i)), False)
        Next
        wbS.HideEvent = False
        wbS.Refresh()
        PastedBgOrNotwbS = False
        If mEditingItem = PlotItems.wbS Then
            mTextManualInput = False
            txtWV1.Text = wbS.GetRefPnt1_Angle.ToString
            txtWV2.Text = wbS.GetRefPnt2_Angle.ToString
            txtINT1.Text = wbS.GetRefPnt1_Intensity.ToString
            txtINT2.Text = wbS.GetRefPnt2_Intensity.ToString
            mTextManualInput = True
        End If
        UpdateFluoDataSrc()
        UpdateCIEMark(PlotItems.wbS)
        Return True
    End Function
#End Region

End Class
