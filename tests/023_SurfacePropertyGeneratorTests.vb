Imports System.Reflection
Imports Microsoft.DirectX
Imports Xunit
Imports SurfacePropertyGeneratorII
Imports SSPG = SurfacePropertyGeneratorII.My.MyProject

''' <summary>
''' 023's jobs behind its launch check: the forms frmMain_Load would open, driven as a user does.
''' </summary>
Public Class SurfacePropertyGeneratorTests
    Private Shared Sub NewDesign()
        GlobalVariables.gData = New clsSphereData
        GlobalVariables.gData.AddSlice(New clsSliceData(0))
        GlobalVariables.gCurrentAzimuth = 0
        SSPG.Forms.frmAngularEditor.Show()
        SSPG.Forms.frmAngSelector.Show()
        SSPG.Forms.frmWavelengthList.Show()
        SSPG.Forms.frmAngularEditor.AngEditor.Enabled = True
        SSPG.Forms.frmAngularEditor.AngEditor.StartWithDefault()
    End Sub

    Private Shared Sub AddProfile()
        For Each p As PointF In {New PointF(-90, 0), New PointF(-45, 0.5), New PointF(0, 1), New PointF(45, 0.5), New PointF(90, 0)}
            SSPG.Forms.frmAngularEditor.AngEditor.AddCtrlPnt(p, True)
        Next
    End Sub

    <Fact>
    Public Sub EditedProfileFeedsTheCandelaAndThePresetsReplaceIt()
        NewDesign()
        AddProfile()
        Dim c As MathTool.clsCandelaDistribute = GlobalVariables.gData.Candela
        Assert.NotNull(c)
        Assert.Equal(1.0, GlobalVariables.gData.NormalIntensity, 3)
        Assert.Equal(1.0, c.AngularTable(0, 0), 3)
        Assert.Equal(0.0, c.AngularTable(c.AxisTheta.Length - 1, 0), 2)

        NewDesign()
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Lambertian"
        c = GlobalVariables.gData.Candela
        ' 60 degrees is theta index 12 of the 5-degree table: cos 60 = 0.5.
        Assert.Equal(0.5, c.AngularTable(12, 0), 2)
        Assert.False(SSPG.Forms.frmAngularEditor.AngEditor.Enabled)
        ' Uniform's equal values draw in one colour in the preview.
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Uniform"
        Assert.Equal(1.0, GlobalVariables.gData.Candela.AngularTable(12, 0), 3)
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Table"
        Assert.True(SSPG.Forms.frmAngularEditor.AngEditor.Enabled)
    End Sub

    ''' <summary>The line the 3-D preview shows as its cut profile, or Nothing when none is drawn.</summary>
    Private Shared Function CutProfile() As Vector3()
        Dim eng As D3DGraphChart.c3DGraphicEngine = GetType(D3DGraphChart.D3DGraphicChart).GetField("D3DDev", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(SSPG.Forms.frm3DViewer.D3DCandelaPreview)
        Dim lines() As D3DGraphChart.c3DGraphicEngine.cLine = GetType(D3DGraphChart.c3DGraphicEngine).GetField("_Line", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(eng)
        Return lines.Where(Function(l) l IsNot Nothing AndAlso l.Name = "profile" AndAlso Not l.Deleted).Select(Function(l) l.LineVectors).FirstOrDefault()
    End Function

    <Fact>
    Public Sub AzimuthSlicesAreAddedSelectedAndRemoved()
        NewDesign()
        AddProfile()
        With SSPG.Forms.frmAngSelector
            .txtNewAngle.Text = "60"
            .btnAdd.PerformClick()
            Assert.Equal({0.0, 60.0}, GlobalVariables.gData.GetAzimuth())
            Assert.Equal(60.0, GlobalVariables.gCurrentAzimuth)
            Assert.Equal(5, GlobalVariables.gData.Slice(60.0).CtrlPntCollection.Count)
            ' The preview draws the cut profile of azimuth 60, turned a quarter as phi 0 points along +Y.
            Dim cut() As Vector3 = CutProfile()
            Assert.NotNull(cut)
            Assert.InRange(cut.Max(Function(v) v.Length()), 1.0F, 100.0F)
            Assert.All(cut, Sub(v) Assert.Equal(0, v.X * Math.Sin(150 * Math.PI / 180) - v.Y * Math.Cos(150 * Math.PI / 180), 3))
            .txtNewAngle.Text = "200"
            .btnAdd.PerformClick()
            Assert.Equal(2, GlobalVariables.gData.GetAzimuth().Length)
            .btnDelete.PerformClick()
            Assert.Equal({0.0}, GlobalVariables.gData.GetAzimuth())
            Assert.Equal(0.0, GlobalVariables.gCurrentAzimuth)
        End With
    End Sub

    <Fact>
    Public Sub AzimuthLeftWithoutPointsGivesNoCandela()
        NewDesign()
        AddProfile()
        With SSPG.Forms.frmAngSelector
            .txtNewAngle.Text = "60"
            .btnAdd.PerformClick()
            ' Azimuth 60 is being edited; its points are all cleared, azimuth 0 keeps its profile.
            SSPG.Forms.frmAngularEditor.AngEditor.ClearCtrlPnt()
            Assert.Equal(0, GlobalVariables.gData.Slice(60.0).CtrlPntCollection.Count)
            Assert.Null(GlobalVariables.gData.Candela)
            .btnDelete.PerformClick()
        End With
    End Sub

    <Fact>
    Public Sub SpectrumGivesColourAndCri()
        NewDesign()
        With SSPG.Forms.frmWavelengthList
            .btnClear.PerformClick()
            Assert.Equal(Color.Black, .pbColorBlock.BackColor)
            For Each p As PointF In {New PointF(0.45, 1), New PointF(0.55, 1), New PointF(0.65, 1)}
                .txtWV.Text = CStr(p.X) : .txtWeight.Text = CStr(p.Y)
                .btnAdd.PerformClick()
            Next
            Assert.Equal(3, .dgvWVs.RowCount)
            Assert.Contains("CRI=", .lblCRI.Text)
            ' A flat visible spectrum is near white and renders colours well.
            Assert.InRange(CDbl(.lblCRI.Text.Split("="c).Last()), 80.0, 100.0)
            Assert.InRange(CInt(.pbColorBlock.BackColor.G), 200, 255)
            ' A reference CCT left empty counts as zero, the spectrum's own CCT.
            Dim cri As String = .lblCRI.Text
            GetType(frmWavelengthList).GetMethod("lblCRI_DoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(SSPG.Forms.frmWavelengthList, {.lblCRI, EventArgs.Empty})
            .txtRefCCT.Text = ""
            GetType(frmWavelengthList).GetMethod("txtRefCCT_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(SSPG.Forms.frmWavelengthList, {.txtRefCCT, New KeyEventArgs(Keys.Enter)})
            Assert.Equal("0", .txtRefCCT.Text)
            Assert.Equal(cri, .lblCRI.Text)
            ' A point picked in the helper while a cell is selected joins the spectrum, and the chart
            ' never shows one rebuilt from the half-written grid.
            Dim shown As New List(Of PointF())
            Dim onPaint As PaintEventHandler = Sub(o, e) shown.Add(SSPG.Forms.frmWavelengthList.ctrlSpectrum.GetAllData())
            AddHandler .ctrlSpectrum.Paint, onPaint
            .dgvWVs.CurrentCell = .dgvWVs.Item(0, 1)
            GetType(frmWavelengthList).GetMethod("ctrlSpectrumHelper_DataPickedUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(SSPG.Forms.frmWavelengthList, {New PointF(0.5, 0.3)})
            RemoveHandler .ctrlSpectrum.Paint, onPaint
            Dim picked() As PointF = {New PointF(0.45, 1), New PointF(0.5, 0.3), New PointF(0.55, 1), New PointF(0.65, 1)}
            Assert.NotEmpty(shown)
            Assert.All(shown, Sub(d) Assert.Equal(picked, d))
            Assert.Equal(4, .dgvWVs.RowCount)
            ' A wavelength or weight cell that is no number leaves the spectrum whole, and the cell
            ' shows the spectrum's value again.
            .dgvWVs.CurrentCell = .dgvWVs.Item(0, 2)
            .dgvWVs.Item(0, 2).Value = "abc"
            Assert.Equal(picked, .ctrlSpectrum.GetAllData())
            Assert.Equal(0.55, CDbl(.dgvWVs.Item(0, 2).Value), 6)
            .dgvWVs.CurrentCell = .dgvWVs.Item(1, 1)
            .dgvWVs.Item(1, 1).Value = "x"
            .dgvWVs.CurrentCell = .dgvWVs.Item(0, 0)
            .dgvWVs.Item(0, 0).Value = 0.4
            Assert.Equal({New PointF(0.4, 1), New PointF(0.5, 0.3), New PointF(0.55, 1), New PointF(0.65, 1)}, .ctrlSpectrum.GetAllData())
            Assert.Equal(0.3, CDbl(.dgvWVs.Item(1, 1).Value), 6)
            ' Leaving Table asks before it drops the points; from Rect it switches at once.
            .mSpectralType = ctrlSpectrumDisplay.ctrlSpectrumDisplay.SpectrumType.Rect
            .cboSpectrumType.SelectedIndex = 2
            Assert.Equal(21, .ctrlSpectrum.GetAllData().Length)
            ' Half width 0.05 is the full width at half maximum: half the peak at 0.625, 0.5 ^ 0.8² at 0.62.
            .txtWV.Text = "0.6" : .txtWeight.Text = "0.05"
            .btnAdd.PerformClick()
            Assert.Equal(0.62, .ctrlSpectrum.GetAllData()(12).X, 4)
            Assert.Equal(0.5 ^ (0.8 ^ 2), .ctrlSpectrum.GetAllData()(12).Y, 3)
            ' Set with a centre or a bound that is no number keeps the curve it has.
            Dim gauss() As PointF = .ctrlSpectrum.GetAllData()
            .txtWV.Text = "abc"
            .btnAdd.PerformClick()
            Assert.Equal(gauss, .ctrlSpectrum.GetAllData())
            .cboSpectrumType.SelectedIndex = 1
            Assert.Equal(4, .ctrlSpectrum.GetAllData().Length)
            .txtWeight.Text = "x"
            .btnAdd.PerformClick()
            Assert.Equal(4, .ctrlSpectrum.GetAllData().Length)
            .cboSpectrumType.SelectedIndex = 0
        End With
    End Sub

    <Fact>
    Public Sub SavedDesignReopensEqualAndExportsTheSourceFile()
        NewDesign()
        AddProfile()
        SSPG.Forms.frmWavelengthList.cboSpectrumType.SelectedIndex = 0
        SSPG.Forms.frmWavelengthList.btnClear.PerformClick()
        SSPG.Forms.frmWavelengthList.ctrlSpectrum.AddData(New PointF(0.5, 0.25))
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "sspg023.spg")
        Subroutine.SaveFile(f)
        Dim before As Double(,) = GlobalVariables.gData.Candela.AngularTable

        NewDesign()
        Subroutine.LoadFile(f)
        Assert.Equal(before, GlobalVariables.gData.Candela.AngularTable)
        Assert.Equal({New PointF(0.5, 0.25)}, SSPG.Forms.frmWavelengthList.ctrlSpectrum.GetAllData())
        ' A file that holds any other type is refused, not read.
        Using st As New IO.FileStream(f, IO.FileMode.Create)
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(st, New Version(1, 2))
        End Using
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() Subroutine.LoadFile(f))

        Dim txt As String = IO.Path.Combine(IO.Path.GetTempPath(), "sspg023.txt")
        SSPG.Forms.Dialog_SaveFile.WriteSourceFile(txt, "Cat", "Src", "", SSPG.Forms.frmWavelengthList.ctrlSpectrum.GetAllData())
        Dim rows = IO.File.ReadAllLines(txt).SkipWhile(Function(l) Not l.StartsWith("Temperature")).Skip(1).ToArray()
        Assert.Equal(19 * 73, rows.Length)
        Assert.Equal("300" & vbTab & "0.5" & vbTab & "0" & vbTab & "0" & vbTab & "0.25", rows(0))
    End Sub

    <Fact>
    Public Sub LoadedDesignShowsItsTypes()
        NewDesign()
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Lambertian"
        With SSPG.Forms.frmWavelengthList
            .mSpectralType = ctrlSpectrumDisplay.ctrlSpectrumDisplay.SpectrumType.Rect
            .cboSpectrumType.SelectedIndex = 2
            .txtWV.Text = "0.6" : .txtWeight.Text = "0.05"
            .btnAdd.PerformClick()
        End With
        Dim saved() As PointF = SSPG.Forms.frmWavelengthList.ctrlSpectrum.GetAllData()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "sspg023types.spg")
        Subroutine.SaveFile(f)

        ' A new design in Table types; the load then shows the saved types and keeps the saved data.
        SSPG.Forms.frmWavelengthList.cboSpectrumType.SelectedIndex = 0
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Table"
        NewDesign()
        Subroutine.LoadFile(f)
        Assert.Equal(2, SSPG.Forms.frmWavelengthList.cboSpectrumType.SelectedIndex)
        Assert.False(SSPG.Forms.frmWavelengthList.dgvWVs.Visible)
        Assert.Equal(saved, SSPG.Forms.frmWavelengthList.ctrlSpectrum.GetAllData())
        Assert.Equal("Lambertian", SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem)
        Assert.False(SSPG.Forms.frmAngularEditor.AngEditor.Enabled)
        Assert.False(SSPG.Forms.frmAngSelector.Enabled)
        SSPG.Forms.frmWavelengthList.cboSpectrumType.SelectedIndex = 0
        SSPG.Forms.frmAngularEditor.cboAngularType.SelectedItem = "Table"
    End Sub
End Class
