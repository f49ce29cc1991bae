Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports FluorescenceEditor
Imports ctrlColorCalculator

' Drives 020's main window as the program starts it (its My.Forms default instance).
Friend Module FluoKit
    ''' <summary>
    ''' Clearing the default instance first makes the next read build a new frmMain, even if a
    ''' previous test left one. Show runs its loading, and DoEvents lets pending messages finish
    ''' before the test touches the form.
    ''' </summary>
    Function FluoMain() As frmMain
        FluorescenceEditor.My.MyProject.Forms.frmMain = Nothing
        Dim f As frmMain = FluorescenceEditor.My.MyProject.Forms.frmMain
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ' A protected OnXxx of a control, as the user's action raises it.
    Sub FluoRaise(ByVal c As Control, ByVal OnName As String, ByVal e As EventArgs)
        ' The method is looked up on the control's runtime type, where protected members inherited
        ' from Control are found. An unknown name gives Nothing and a NullReferenceException on
        ' Invoke.
        c.GetType().GetMethod(OnName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
    End Sub

    Function FluoField(ByVal o As Object, ByVal name As String) As Object
        ' Only fields visible on the runtime type are found, not private fields declared in a base
        ' class. That is why ctlChartClicker's popup menu is read through that type further down.
        Return o.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    ''' <summary>
    ''' Arguments come in x, y pairs, and an odd count runs past the array's end. The old points are
    ''' cleared first, so the call replaces the whole curve.
    ''' </summary>
    Sub FluoCurve(ByVal wb As ctrlwbEx, ByVal ParamArray xy() As Single)
        wb.ClearCtrlPnt()
        For i As Integer = 0 To UBound(xy) Step 2
            wb.AddCtrlPnt(New PointF(xy(i), xy(i + 1)), False)
        Next
    End Sub

    ' S flat 1, A flat 0.01, Ex flat 0.005 over 0.4..0.75 um, Em a peak at 0.6 um.
    Sub FluoDye(ByVal f As frmMain)
        ' S is given four points, so the later tests see a flat spline over exactly 0.4 to 0.75.
        FluoCurve(f.wbS, 0.4, 1, 0.5, 1, 0.6, 1, 0.75, 1)
        FluoCurve(f.wbEx, 0.4, 0.005, 0.5, 0.005, 0.6, 0.005, 0.75, 0.005)
        FluoCurve(f.wbA, 0.4, 0.01, 0.5, 0.01, 0.6, 0.01, 0.75, 0.01)
        FluoCurve(f.wbEm, 0.4, 0, 0.55, 0, 0.6, 1, 0.65, 0, 0.75, 0)
    End Sub

    Sub FluoWait(ByVal cond As Func(Of Boolean))
        ' Gives up after 15 seconds, and the Assert after the loop turns a timeout into a failure.
        ' Messages are pumped between checks so work posted to the UI thread can finish.
        Dim t As Date = Now.AddSeconds(15)
        Do Until cond() OrElse Now > t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.True(cond())
    End Sub

    Function FluoColor(ByVal wb As ctrlwbEx) As clsColorInfo
        Dim x() As Double = Nothing, y() As Double = Nothing
        ' The spline, not just its control points, is turned into x and y arrays and then into a
        ' colour.
        wb.ExportSplinePntXYArray(x, y, -1)
        Return New clsColorInfo(x, y)
    End Function

    ' The "xy=(x,y)" of a status or residue label, checked against a colour.
    Sub FluoXy(ByVal ci As clsColorInfo, ByVal text As String)
        ' Only digits and dots are matched, so a negative or exponent form fails the Success
        ' assert, which shows the text. Both coordinates are compared to two decimals.
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(text, "xy=\(([\d.]+),([\d.]+)\)")
        Assert.True(m.Success, text)
        Assert.Equal(ci.CIExy.X, Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 2)
        Assert.Equal(ci.CIExy.Y, Double.Parse(m.Groups(2).Value, Globalization.CultureInfo.InvariantCulture), 2)
    End Sub
End Module

Public Class FluorescenceEditorTests
    Implements IDisposable

    ''' <summary>
    ''' Built in the field initializer, so every test, running on its own class instance, gets a new
    ''' main window.
    ''' </summary>
    Private F As frmMain = FluoMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        FluorescenceEditor.My.MyProject.Forms.frmMain = Nothing
    End Sub

    <Fact>
    Public Sub Start_BuildsCurveTabsDefaultGridsAndLayerSwitch()
        Dim tc As TabControl = CType(F.wbEx.Parent.Parent, TabControl)
        ' The three curve editors sit on pages of one TabControl, in the order Ex, Em, A.
        Assert.Equal(New Object() {F.wbEx.Parent, F.wbEm.Parent, F.wbA.Parent}, tc.TabPages.Cast(Of Object).ToArray())
        Assert.False(F.Chart2DBG.Visible)
        ' At start, the second reference point of Ex is at 0.75.
        Assert.Equal(0.75, F.wbEx.GetRefPnt2_Angle(), 5)
        Assert.Equal(2, F.wbS.GetCtrlPnt().Length)
        ' Clicking the "input" layer (the upper half) switches to the source editor S.
        FluoRaise(F.ctrlBMP, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 10, 10, 0))
        FluoRaise(F.ctrlBMP, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
        Assert.True(F.wbS.Visible)
        Assert.False(tc.Visible)
        Assert.False(F.ctrlBMP.GetLayerStatus("fluo"))
        Assert.False(F.chkUserDefinedEx.Visible)
    End Sub

    <Fact>
    Public Sub EditedCurves_AreMarkedOnCie_WithXyAndCct()
        FluoDye(F)
        ' The four status labels belong to Ex, A, Em and S in that order, each showing the colour
        ' of its spline.
        FluoXy(FluoColor(F.wbEx), F.ToolStripStatusLabel1.Text)
        FluoXy(FluoColor(F.wbA), F.ToolStripStatusLabel2.Text)
        FluoXy(FluoColor(F.wbEm), F.ToolStripStatusLabel3.Text)
        FluoXy(FluoColor(F.wbS), F.ToolStripStatusLabel4.Text)
        Dim s As clsColorInfo = FluoColor(F.wbS)
        ' The CCT is rounded to whole kelvin, as the label shows it.
        Dim cct As String = Format(clsColorInfo.GetCCTbyCIExy(s.CIExy.X, s.CIExy.Y), "0")
        Assert.EndsWith("CCT=" & cct & "K", F.ToolStripStatusLabel4.Text)
        ' The source CCT is the reference of the CRI tab.
        Assert.Equal(cct, F.txtSrcRefCT.Text)
    End Sub

    <Fact>
    Public Sub ReferenceBoxes_SetTheAxes_ExMirroredToA_AndRebuildTheDefaultGrid()
        ' Setting Text runs the box's change handling at once, with no separate commit step.
        F.txtWV2.Text = "0.8"
        F.txtINT2.Text = "2"
        Assert.Equal(0.8, F.wbEx.GetRefPnt2_Angle(), 5)
        Assert.Equal(2.0, F.wbEx.GetRefPnt2_Intensity(), 5)
        Assert.Equal(0.8, F.wbA.GetRefPnt2_Angle(), 5)
        ' The default grid is rebuilt over the new range, from 0.4 to 0.8 at zero intensity.
        Assert.Equal({New PointF(0.4, 0), New PointF(0.8, 0)}, F.wbEx.GetCtrlPnt())
        ' Half-typed input leaves the axis as it was.
        F.txtWV2.Text = "-"
        Assert.Equal(0.8, F.wbEx.GetRefPnt2_Angle(), 5)
    End Sub

    <Fact>
    Public Sub SetRef1_PicksTheReferencePointOnThePicture_ThenReleasesTheButton()
        ' A blank 500 by 300 picture gives the editor something to pick reference points on, which
        ' is what enables cbSetRef1.
        F.wbEx.SetOriginPicture(New Bitmap(500, 300))
        F.AutoGenerateFluoBG()
        Assert.True(F.cbSetRef1.Enabled)
        FluoRaise(F.cbSetRef1, "OnClick", EventArgs.Empty)
        Assert.True(F.cbSetRef1.Checked)
        Dim pb As PictureBox = F.wbEx.Controls.OfType(Of PictureBox)().First()
        Dim before As PointF = F.wbEx.GetRefPnt1_ImagePos()
        ' A left press a third of the way across and halfway down moves reference point 1 and
        ' unchecks the button, so each check picks one point.
        FluoRaise(pb, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, pb.Width \ 3, pb.Height \ 2, 0))
        Assert.False(F.cbSetRef1.Checked)
        Assert.NotEqual(before, F.wbEx.GetRefPnt1_ImagePos())
        ' The popup's Clear All forgets the picture: no more picking.
        Dim menu As ContextMenuStrip = CType(GetType(ctlChartClicker.ctlChartClicker).GetField("mPopupMenu", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F.wbEx), ContextMenuStrip)
        menu.Items("Clear All").PerformClick()
        Assert.False(F.cbSetRef1.Enabled)
        ' Clear All removes the control points, so GetCtrlPnt then gives Nothing.
        Assert.Null(F.wbEx.GetCtrlPnt())
    End Sub

    <Fact>
    Public Sub EditA_CheckBoxTurnsTheAEditorOnAndOff()
        ' The check box is reached through its field by name, and every click toggles the A
        ' editor.
        Dim chkA As CheckBox = CType(FluoField(F, "_chkA"), CheckBox)
        Assert.False(F.wbA.Enabled)
        FluoRaise(chkA, "OnClick", EventArgs.Empty)
        Assert.True(F.wbA.Enabled)
        FluoRaise(chkA, "OnClick", EventArgs.Empty)
        Assert.False(F.wbA.Enabled)
    End Sub

    <Fact>
    Public Sub CieHover_ShowsCctRgbAndXy()
        ' The pointer goes to the plot's centre, and both labels take their text from the colour
        ' at that point.
        FluoRaise(F.CIEPlot, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, F.CIEPlot.Width \ 2, F.CIEPlot.Height \ 2, 0))
        Assert.Matches("^CCT:\d+K$", F.lblCCT.Text)
        Assert.Matches("^CIExy:\(0\.\d+,0\.\d+\)$", F.lblCIE.Text)
    End Sub

    <Fact>
    Public Sub ResidueTab_TrackBarRatio_SolvesThickness_ByBeerLambert()
        FluoDye(F)
        ' Index 1 is the residue tab; selecting it starts the calculation that FluoWait then waits
        ' for.
        F.tcCIE.SelectedIndex = 1
        ' 50 % left of a flat source through extinction 0.01 per (mole cm): log10(2) / 0.01 cm.
        FluoWait(Function() F.lblMix.Text.StartsWith("Mix: xy="))
        ' log10(2) = 0.30103, and divided by 0.01 it gives 30.103.
        Assert.Equal(30.103, CDbl(F.txtThickness.Text), 2)
        Dim x() As Double = Nothing, r() As Double = Nothing, em() As Double = Nothing
        F.Chart2D.GetCurveData("residue", x, r)
        ' S and A are both flat, so the residue curve is 0.5 at every wavelength, including the
        ' sample checked.
        Assert.Equal(0.5, r(30), 3)
        ' Emission = absorbed flux * Ex/A area, spread as Em.
        F.Chart2D.GetCurveData("em", x, em)
        ' S is 1 over 0.4 to 0.75, a flux of 0.35. Half of it, 0.175, is absorbed, and Ex/A =
        ' 0.005/0.01 = 0.5 of that comes back, giving 0.0875.
        Assert.Equal(0.35 * 0.5 * (0.005 / 0.01), New clsColorInfo(x, em).GetAllIntegrationValue(), 4)
        ' A flat absorption takes the same share of every wavelength, so the residue keeps the
        ' source's colour.
        FluoXy(FluoColor(F.wbS), F.lblResidue.Text)
    End Sub

    <Fact>
    Public Sub Solve_ResidueFluxFromConcentrationAndThickness_AndUserExtinctionEquation()
        FluoDye(F)
        F.tcCIE.SelectedIndex = 1
        FluoWait(Function() F.lblMix.Text.StartsWith("Mix: xy="))
        ' Concentration 1 and thickness 10 with extinction 0.01 give an absorbance of 0.1, so the
        ' residue is 10^-0.1 = 0.794 of 100, about 79.43. The 150 typed into the flux box does not
        ' change that result.
        F.rbSolveResidue.Checked = True
        F.txtConcentration.Text = "1"
        F.txtThickness.Text = "10"
        F.txtResidueFlux.Text = "150"
        F.btnSolve.PerformClick()
        Assert.Equal(100, F.tbAbRatio.Value)
        ' The result arrives later, so the wait is for the box to change from what was typed.
        FluoWait(Function() F.txtResidueFlux.Text <> "150")
        Assert.Equal(100 * 10 ^ -0.1, CDbl(F.txtResidueFlux.Text), 2)
        ' The flux being solved for may be left empty.
        F.txtResidueFlux.Text = ""
        F.btnSolve.PerformClick()
        FluoWait(Function() F.txtResidueFlux.Text <> "")
        Assert.Equal(100 * 10 ^ -0.1, CDbl(F.txtResidueFlux.Text), 2)
        ' With a user extinction of 0 in y nothing is absorbed.
        Assert.True(F.IsValidEq(F.txtExEq.Text))
        ' With the user equation switched on, extinction comes from txtExEq. 0*y makes it zero, so
        ' the residue is the full 100, within 0.01.
        F.chkUserDefinedEx.Checked = True
        F.txtExEq.Text = "0*y"
        F.btnSolve.PerformClick()
        FluoWait(Function() CDbl(F.txtResidueFlux.Text) > 99.99)
        F.txtExEq.Text = "x*y"
        ' An equation in both x and y is not accepted.
        Assert.False(F.IsValidEq(F.txtExEq.Text))
    End Sub

    <Fact>
    Public Sub CriTab_CalculatesSourceAndMixCri()
        FluoDye(F)
        F.tcCIE.SelectedIndex = 2
        ' The tab fills the mix reference temperature first, and Calculate is only pressed once it
        ' is there.
        FluoWait(Function() F.txtMixRefCT.Text <> "")
        F.btnCRI.PerformClick()
        FluoWait(Function() F.txtSrcCRI.Text <> "" AndAlso F.txtMixCRI.Text <> "")
        ' A flat source rates between 90 and 99.9; the mix only has to give a valid index.
        Assert.InRange(CDbl(F.txtSrcCRI.Text), 90, 99.9)
        Assert.InRange(CDbl(F.txtMixCRI.Text), 0, 99.9)
        ' Still on the tab, S becomes two narrow bands: Calculate rates the new source.
        FluoCurve(F.wbS, 0.4, 0, 0.44, 0, 0.45, 1, 0.46, 0, 0.57, 0, 0.58, 1, 0.59, 0, 0.75, 0)
        ' Editing S clears the source CRI at once, so no old value stays shown on the tab.
        Assert.Equal("", F.txtSrcCRI.Text)
        F.btnCRI.PerformClick()
        FluoWait(Function() F.txtSrcCRI.Text <> "" AndAlso F.txtMixCRI.Text <> "")
        ' Two narrow bands at 0.45 and 0.58 render colours poorly, at most 50.
        Assert.InRange(CDbl(F.txtSrcCRI.Text), 0, 50)
    End Sub

    <Fact>
    Public Sub AbsorbedColorInfo_LeavesTheTargetRatio_WhenTheAbsorptionClipsTheSource()
        ' A's first half clips a flat S to 0, so the first guess leaves 0.496 of S, not 0.2.
        Dim wv() As Double = {0.4, 0.5, 0.6, 0.7}
        Dim src As New clsColorInfo(wv, New Double() {1, 1, 1, 1})
        Dim ab As New clsColorInfo(wv, New Double() {20, 20, 0.1, 0.1})
        ' The private method is reached by reflection and takes the source, the absorption and the
        ' share of the source to leave.
        Dim m As MethodInfo = GetType(frmMain).GetMethod("GetAbsorbedColorInfo", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim r As clsColorInfo = m.Invoke(F, New Object() {src, ab, 0.2})
        ' The returned spectrum's integral over the source's must come to 0.2, even though the
        ' clipped half makes the first guess land elsewhere.
        Assert.Equal(0.2, r.GetAllIntegrationValue() / src.GetAllIntegrationValue(), 2)
    End Sub

    <Fact>
    Public Sub EvaluateButton_ShowsTheMixColoursFromAllResidueToNone()
        FluoDye(F)
        ' One click starts the animation with eleven colours, from 100 % residue down to 0 % in
        ' steps of 10 %. The progress bar is hidden by the time the click returns.
        F.btnEvaluation.PerformClick()
        Assert.True(F.CIEPlot.ShowAnimatedColor)
        Dim c() As clsColorInfo = F.CIEPlot.AnimatedColor
        Assert.Equal(11, c.Length)
        ' 100 % residue is the source alone, 0 % the emission alone.
        FluoXy(c(0), F.ToolStripStatusLabel4.Text)
        FluoXy(c(10), F.ToolStripStatusLabel3.Text)
        Assert.False(F.progEvaluation.Visible)
        ' A second click turns the animation off.
        F.btnEvaluation.PerformClick()
        Assert.False(F.CIEPlot.ShowAnimatedColor)
    End Sub

    <Fact>
    Public Sub FluFile_SavedAndReopened_GivesTheSameCurves()
        FluoDye(F)
        Dim fn As String = Path.GetTempFileName()
        ' Saved first; then Ex and S are changed so that LoadFile has something to put back.
        F.SaveFile(fn)
        Dim ex() As PointF = F.wbEx.GetCtrlPnt(), em() As PointF = F.wbEm.GetCtrlPnt(), s() As PointF = F.wbS.GetCtrlPnt()
        FluoCurve(F.wbEx, 0.4, 0, 0.5, 0.3, 0.7, 0)
        FluoCurve(F.wbS, 0.4, 0, 0.5, 0.3, 0.7, 0)
        F.LoadFile(fn)
        Assert.Equal(ex, F.wbEx.GetCtrlPnt())
        ' A is bounded below by the reopened Ex, not by the Ex it replaced.
        Dim exX() As Double = Nothing, exY() As Double = Nothing
        F.wbEx.ExportSplinePntXYArray(exX, exY, -1)
        ' GetBoundaryYMin of A equals the reopened Ex spline, point for point.
        Assert.Equal(exY, F.wbA.GetBoundaryYMin())
        Assert.Equal(em, F.wbEm.GetCtrlPnt())
        Assert.Equal(s, F.wbS.GetCtrlPnt())
        FluoXy(FluoColor(F.wbS), F.ToolStripStatusLabel4.Text)
        ' A file that holds any other type is refused, not read.
        Using st As New FileStream(fn, FileMode.Create)
            Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' A valid BinaryFormatter stream whose content is an ArrayList of a string and a
            ' System.Version; LoadFile must end with a SerializationException on it.
            bf.Serialize(st, New ArrayList From {"fluodata", New Version(1, 2)})
        End Using
        Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() F.LoadFile(fn))
        File.Delete(fn)
    End Sub

    <Fact>
    Public Sub SourceFile_IsIntegratedOverItsAngles_ToTheSpectrumOfS()
        Dim fn As String = Path.GetTempFileName()
        ' The header gives the name and the spectral and angular types. Data rows follow the
        ' column title line, one per temperature, wavelength, polar and azimuth angle.
        Dim rows As New List(Of String) From {"SollaTor Surface Source Property Data", "Name" & vbTab & "LED", "Spectral Type 3", "Angular Type   4", "", "Temperature" & vbTab & "Wavelength" & vbTab & "Polar" & vbTab & "Azimuth" & vbTab & "Value"}
        For Each wl As String In {"0.4", "0.5", "0.6"}
            For Each polar As Integer In {0, 90}
                For Each azi As Integer In {0, 90, 180, 270, 360}
                    ' 0.5 um shines only at azimuth 0: an eighth of the all-round 0.4 um.
                    Dim v As Integer = If(wl = "0.4", 1, If(wl = "0.6", 2, If(azi = 0, 1, 0)))
                    rows.Add(String.Join(vbTab, "25", wl, polar, azi, v))
                Next
            Next
        Next
        ' Each wavelength has ten rows: 0.4 all 1, 0.6 all 2, and 0.5 only 1 at azimuth 0.
        File.WriteAllLines(fn, rows)
        Assert.True(F.ApplySourceFile(fn))
        ' The curve is scaled to its peak: 0.6 with value 2 becomes 1, 0.4 with 1 becomes 0.5, and
        ' 0.5, an eighth of 0.4, becomes 0.0625.
        Assert.Equal({New PointF(0.4, 0.5), New PointF(0.5, 0.0625), New PointF(0.6, 1)}, F.wbS.GetCtrlPnt())
        Assert.StartsWith("Src: xy=", F.ToolStripStatusLabel4.Text)
        ' Wavelengths in nm with a fraction a Single cannot hold exactly still find their own column.
        File.WriteAllLines(fn, rows.Select(Function(l) l.Replace(vbTab & "0.4" & vbTab, vbTab & "400.3" & vbTab).Replace(vbTab & "0.5" & vbTab, vbTab & "500.3" & vbTab).Replace(vbTab & "0.6" & vbTab, vbTab & "600.3" & vbTab)))
        Assert.True(F.ApplySourceFile(fn))
        Assert.Equal({New PointF(400.3, 0.5), New PointF(500.3, 0.0625), New PointF(600.3, 1)}, F.wbS.GetCtrlPnt())
        ' A file declaring spectral type 2 is refused with False.
        File.WriteAllLines(fn, rows.Select(Function(l) l.Replace("Spectral Type 3", "Spectral Type 2")))
        Assert.False(F.ApplySourceFile(fn))
        File.Delete(fn)
    End Sub

    <Fact>
    Public Sub AboutBox_AndLayoutOnResize()
        F.AboutToolStripMenuItem.PerformClick()
        Assert.True(FluorescenceEditor.My.MyProject.Forms.AboutBox.Visible)
        Assert.StartsWith("About ", FluorescenceEditor.My.MyProject.Forms.AboutBox.Text)
        FluorescenceEditor.My.MyProject.Forms.AboutBox.Close()
        ' After the resize, both plots fill their tab pages, each 12 pixels narrower than its
        ' page.
        F.Size = New Size(1200, 900)
        Application.DoEvents()
        Assert.Equal(F.tbCIE.Width - 12, F.CIEPlot.Width)
        Assert.Equal(F.tbResidue.Width - 12, F.Chart2D.Width)
    End Sub
End Class
