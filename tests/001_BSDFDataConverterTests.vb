Imports Xunit
Imports BSDF_DataConverter
Imports App = BSDF_DataConverter.My.MyProject

''' <summary>
''' Tests that load data in each supported format through the menu and dialogs, then check the
''' shared globals gData_Origin and gData_Drawn and the open forms.
''' </summary>
Public Class BSDFConverterImportTests
    ''' <summary>
    ''' Generated numbers use "." decimals, so the file text does not depend on the machine's
    ''' culture.
    ''' </summary>
    Private Shared ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture

    ' ABg model A/(B + beta^g), beta = |sin(theta) - sin(theta_i)| in the plane of incidence.
    Friend Shared Function ABg(ByVal theta As Double, ByVal inc As Double, Optional ByVal scale As Double = 1) As String
        ' When theta equals inc, beta is 0 and the peak is 0.02 / 0.002 = 10; at theta 60 and inc
        ' 0, beta is 0.866, beta^2 is 0.75 and the value is 0.02 / 0.752 ≈ 0.026596.
        Dim beta As Double = Math.Abs(Math.Sin(theta * Math.PI / 180) - Math.Sin(inc * Math.PI / 180))
        ' At most six decimals and none for a whole value, so the peak prints as "10".
        Return (scale * 0.02 / (0.002 + beta ^ 2)).ToString("0.######", Inv)
    End Function

    ''' <summary>An LTW file: one block per incident ray (inc, azi[, scale]), BSDF over theta -90..90 at each scatter azimuth.</summary>
    Friend Shared Function Ltw(ByVal ParamArray rays()() As Double) As String
        Dim s As New Text.StringBuilder("DataFormat: ltw" & vbLf & "DataType: BSDF" & vbLf)
        For Each r In rays
            ' Each block names its ray, then has one free text line and the azimuth header 0 45 90
            ' 135 that the four value columns follow.
            s.Append("IncAngle_Inc: " & r(0) & vbLf & "AziAngle_Inc: " & r(1) & vbLf & "theta then one value per azimuth" & vbLf & "0 45 90 135" & vbLf)
            ' -90 to 90 in steps of 2 gives 91 rows per block, the 91 points the editor curve
            ' shows after a load.
            For t = -90 To 90 Step 2
                ' Column k (1 to 4) holds the ABg value times k times the optional scale, so the
                ' 45, 90 and 135 columns hold 2, 3 and 4 times the 0 column; with scale 0.02 the 0
                ' column peaks at 0.2.
                s.Append(t & String.Concat({1, 2, 3, 4}.Select(Function(k) " " & ABg(t, r(0), k * If(r.Length > 2, r(2), 1)))) & vbLf)
            Next
            s.Append("END" & vbLf)
        Next
        Return s.ToString()
    End Function

    Friend Shared Sub LoadLtw(ByVal ParamArray rays()() As Double)
        ' Always the same file m.ltw, overwritten by each call and loaded with Load and filter 3
        ' at the default typed angles "0"; the asserts find each ray at the angles of its
        ' IncAngle_Inc and AziAngle_Inc lines.
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("m.ltw", Ltw(rays)), 3)
    End Sub

    <Fact>
    Public Sub LoadLtwFitsABgAndShowsTheData()
        ' One ray at normal incidence, with the ABg peak of 10 at theta 0 in the 0 column.
        LoadLtw({0, 0})
        Assert.Empty(BSDFRig.Messages)
        Dim s = gData_Drawn.SphereData(0, 0)
        ' Each azimuth column of the file becomes one slice of the sphere data.
        Assert.Equal({0.0, 45.0, 90.0, 135.0}, s.GetAzimuth())
        Assert.True(s.Value_A > 0 AndAlso s.Value_B > 0)
        Assert.NotNull(App.Forms.frmBetaChart.BSDFChart.GetCurveData("ABg"))
        Assert.Equal(1, App.Forms.frmIncRaySelector.DGV_IncRay.RowCount)
        ' After a load the menu offers Add instead of Load, and the ABg export item is enabled.
        Assert.True(App.Forms.frmMain.AddToolStripMenuItem.Available)
        Assert.False(App.Forms.frmMain.LoadToolStripMenuItem.Available)
        Assert.True(App.Forms.frmMain.TableToolStripMenuItem.Enabled)
        ' GetCurveData returns a 2 x n array; dimension 1 counts the 91 theta rows.
        Assert.Equal(91, App.Forms.frmAngManagerII.AngEditor_Chart2D.GetCurveData("curve0").GetLength(1))
    End Sub

    <Fact>
    Public Sub TwoAzimuthsOfOneIncidenceAreAnisotropic()
        ' Same incidence with azimuths 0 and 90 gives two incident rays, hence two grid rows.
        LoadLtw({30, 0}, {30, 90})
        Assert.Equal(2, App.Forms.frmIncRaySelector.DGV_IncRay.RowCount)
        ' Every incident ray gets its own ABg pre-fit.
        Assert.True(gData_Drawn.SphereData(30, 90).Value_A > 0 AndAlso gData_Drawn.SphereData(30, 0).Value_A > 0)
        ' With two azimuths the data set is anisotropic: the anisotropic table export is enabled
        ' and the plain table export is disabled.
        Assert.True(gAnisotropicFlag)
        Assert.True(App.Forms.frmMain.AnisotropicToolStripMenuItem1.Enabled)
        Assert.False(App.Forms.frmMain.TableToolStripMenuItem1.Enabled)
    End Sub

    ''' <summary>A/(B + sin(zenith)^2.2): the peak 8 at the normal, whatever the scale k.</summary>
    Private Shared Function SlopedABg(ByVal z As Integer, ByVal k As Double) As Double
        ' At z = 30, 0.5^2.2 ≈ 0.2176, giving 0.012 / 0.2191 ≈ 0.0548 for k = 1 and 0.024 / 0.2206
        ' ≈ 0.1088 for k = 2.
        Return 0.012 * k / (0.0015 * k + Math.Sin(z * Math.PI / 180) ^ 2.2)
    End Function

    <Fact>
    Public Sub ScattermasterFileIsLoadedAtTheTypedAngles()
        ' Two slices meeting at the normal: slice 0 (azimuths 90/270 of the file) and slice 90 (0/180) with A and B doubled.
        Dim s As New Text.StringBuilder("Coordinate System: Specular" & vbLf & "Zenith,Azimuth,BSDF" & vbLf)
        ' Azimuths 0 and 180 get k = 2 and 90 and 270 get k = 1, so opposite azimuths of the file
        ' carry one curve.
        For Each a In {0, 90, 180, 270}
            ' Zenith 0 to 89 at each azimuth: 360 rows in all.
            For z = 0 To 89
                s.Append(z & "," & a & "," & SlopedABg(z, If(a Mod 180 = 0, 2, 1)).ToString("0.########", Inv) & vbLf)
            Next
        Next
        ' TrimEnd drops the last line break, so the file ends on a data row.
        Dim sm = BSDFRig.Write("sm.csv", s.ToString().TrimEnd())
        ' The format check leaves the file free to be written again.
        Assert.True(subroutine.CHKType_SM(sm))
        BSDFRig.Write("sm.csv", s.ToString().TrimEnd())
        ' Filter 1 with typed incidence 20 and azimuth 0; the asserts find the ray under those
        ' angles.
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, sm, 1, "20", "0")
        Assert.Empty(BSDFRig.Messages)
        Assert.NotNull(gData_Origin.SphereData(20, 0))
        Assert.True(gData_Drawn.SphereData(20, 0).Value_A > 0)
        ' Each slice gives back its own values, in the editor and in the beta chart (at |beta - beta0| from the 20 deg ray).
        For Each sl In {New Double() {0, 1}, New Double() {90, 2}}
            ' Combo items are azimuth texts, so each slice is found by its text "0" or "90".
            Dim i = App.Forms.frmAngManagerII.CBox_AziAngle.Items.IndexOf(sl(0).ToString())
            App.Forms.frmAngManagerII.CBox_AziAngle.SelectedIndex = i
            ' At zenith 30 each slice's curve must match SlopedABg with that slice's k to four
            ' decimals.
            Assert.Equal(SlopedABg(30, sl(1)), App.Forms.frmAngManagerII.AngEditor_Chart2D.getYatX("curve0", 30), 4)
            Dim d = App.Forms.frmBetaChart.BSDFChart.GetCurveData("data")
            ' beta is the distance, in the plane of direction sines, between the 30 deg scatter
            ' point (0.5 cos phi, 0.5 sin phi) and the 20 deg ray (sin 20, 0): about 0.158 for phi
            ' 0 and 0.606 for phi 90.
            Dim beta = Math.Sqrt((0.5 * Math.Cos(sl(0) * Math.PI / 180) - Math.Sin(20 * Math.PI / 180)) ^ 2 + (0.5 * Math.Sin(sl(0) * Math.PI / 180)) ^ 2)
            ' Row 0 of the chart data holds beta and row 1 the value; some column must match both
            ' within 0.0001.
            Assert.Contains(Enumerable.Range(0, d.GetLength(1)), Function(j) Math.Abs(d(0, j) - beta) < 0.0001 AndAlso Math.Abs(d(1, j) - SlopedABg(30, sl(1))) < 0.0001)
        Next
        ' The 3-D integral of the measured data is the mean of the two slices' ABg integrals.
        Dim abg As Double = (MathTool.clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(0, 0.012, 0.0015, 2.2) + MathTool.clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(0, 0.024, 0.003, 2.2)) / 2
        ' The number after the label's colon must lie within 3 % of that mean.
        Assert.InRange(CDbl(App.Forms.frm3DViewer.Label_Integral.Text.Split(":"c)(1)), 0.97 * abg, 1.03 * abg)
    End Sub

    <Fact>
    Public Sub AddAppendsAnotherIncidentRayInTheChosenFormat()
        LoadLtw({0, 0})
        ' Semicolon-separated table: one title line, the azimuth header 0;90;180;270 and one more
        ' header line before the data.
        Dim s As New Text.StringBuilder("OxyTech measurement;sample" & vbLf & "Azimuth;0;90;180;270;" & vbLf & "Theta/BSDF;" & vbLf)
        ' Theta 0 to 90 in steps of 10: ten rows, each holding all four azimuths.
        For t = 0 To 90 Step 10
            ' Every azimuth gets the same ABg values for incidence 0.
            s.Append(t & ";" & String.Join(";", Enumerable.Repeat(ABg(t, 0), 4)) & vbLf)
        Next
        ' Add with filter 2 and typed incidence 40, so a second ray joins the LTW ray.
        BSDFRig.Open(App.Forms.frmMain.AddToolStripMenuItem, BSDFRig.Write("oxy.CSV", s.ToString()), 2, "40", "0")
        Assert.Empty(BSDFRig.Messages)
        Assert.Equal(2, App.Forms.frmIncRaySelector.DGV_IncRay.RowCount)
        ' Opposite azimuths join, 0 with 180 and 90 with 270, into the two slices 0 and 90.
        Assert.Equal({0.0, 90.0}, gData_Origin.SphereData(40, 0).GetAzimuth())
        ' Two halves of ten points share theta 0, so -90 to 90 in steps of 10 gives 19 points.
        Assert.Equal(19, gData_Origin.SphereData(40, 0).Slice(0.0).CtrlPntCollection.Count)
    End Sub
    <Fact>
    Public Sub CandelaFileIsReadAsIntensity()
        ' Twelve azimuth columns, 0 to 330 in steps of 30, pair into six slices, 0 to 150.
        Dim s As New Text.StringBuilder("SollaTor candela file" & vbLf & "0 30 60 90 120 150 180 210 240 270 300 330" & vbLf)
        For v = 0 To 90 Step 10
            ' Each row holds 100 cos(v) at every azimuth, with at most three decimals.
            s.Append(v & " " & String.Join(" ", Enumerable.Repeat((100 * Math.Cos(v * Math.PI / 180)).ToString("0.###", Inv), 12)) & vbLf)
        Next
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("cd.txt", s.ToString()), 4, "10", "0")
        Dim sp = gData_Origin.SphereData(10, 0)
        ' The candela filter (4) stores the ray as intensity rather than BSDF data.
        Assert.Equal(clsSphereData.DataTypes.INTENSITY, sp.RawDataType)
        Assert.Equal({0.0, 30.0, 60.0, 90.0, 120.0, 150.0}, sp.GetAzimuth())
        ' Ten rows per half sharing theta 0 again give 19 points per slice.
        Assert.Equal(19, sp.Slice(0.0).CtrlPntCollection.Count)
    End Sub

    <Fact>
    Public Sub SpeosHalfRangeTableIsMirroredToFullCircle()
        ' The first line holds counts matching the ten rows and seven columns below; the second
        ' holds half-range azimuths, 0 to 180 in steps of 30.
        Dim s As New Text.StringBuilder("10 7" & vbLf & "0 30 60 90 120 150 180" & vbLf)
        For v = 0 To 90 Step 10
            ' Row v, column h holds 100 - v + h, so every cell's value tells its row and column.
            s.Append(v & " " & String.Join(" ", Enumerable.Range(0, 7).Select(Function(h) (100 - v + h).ToString())) & vbLf)
        Next
        ' Filter 7 at incidence 0.
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("sp.bsdf", s.ToString()), 7, "0", "0")
        Assert.Empty(BSDFRig.Messages)
        Dim sl = gData_Origin.SphereData(0, 0).Slice(30.0).CtrlPntCollection.Cast(Of PointF).ToList()
        ' Slice 30 runs from 210 deg (mirror of 150: column 5) at -90 to 30 deg (column 1) at +90.
        Assert.Equal(New PointF(-90, 15), sl.First())
        ' At theta 90 the row holds 100 - 90 + h: h = 5 gives the 15 at -90 and h = 1 the 11 at
        ' +90.
        Assert.Equal(New PointF(90, 11), sl.Last())
    End Sub

    <Fact>
    Public Sub AlanodTextAndIndFilesGiveOneRayEach()
        ' Tab-separated, with the incidence on its own header line and azimuth columns 0 and 90.
        Dim s As New Text.StringBuilder("ALANOD goniophotometer" & vbLf & "Incident angle: 20" & vbLf & "C/gamma" & vbTab & "0" & vbTab & "90" & vbLf)
        ' Theta -90 to 90 in steps of 10: 19 rows, so each slice keeps 19 points without pairing.
        For t = -90 To 90 Step 10
            s.Append(t & vbTab & ABg(t, 20) & vbTab & ABg(t, 20) & vbLf)
        Next
        ' Open passes the default typed angles "0", yet the asserts find the ray at 20, the angle
        ' of the header.
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("al.txt", s.ToString()), 6)
        Assert.Equal({0.0, 90.0}, gData_Origin.SphereData(20, 0).GetAzimuth())
        Assert.Equal(19, gData_Origin.SphereData(20, 0).Slice(90.0).CtrlPntCollection.Count)
        ' The same table with the header angle changed to 50, saved with the .ind extension and
        ' added as a second ray.
        BSDFRig.Open(App.Forms.frmMain.AddToolStripMenuItem, BSDFRig.Write("al.ind", s.ToString().Replace(": 20", ": 50")), 6)
        Assert.Empty(BSDFRig.Messages)
        ' The .ind file is stored as intensity data.
        Assert.Equal(clsSphereData.DataTypes.INTENSITY, gData_Origin.SphereData(50, 0).RawDataType)
        Assert.Equal(2, App.Forms.frmIncRaySelector.DGV_IncRay.RowCount)
    End Sub
End Class

''' <summary>
''' Measured files that name a signature file, and the subtracted and signature views built from the
''' pair.
''' </summary>
Public Class BSDFConverterSignatureTests
    Private Shared Function Casi(ByVal header As String, ByVal value As Func(Of Integer, Double)) As String
        ' Header lines, the "Angle Data Follows" marker, then one row per angle from -60 to 60 in
        ' steps of 5: 25 rows of angle and value.
        Dim s As New Text.StringBuilder(header & "Angle Data Follows [angle (deg), BSDF]:" & vbLf)
        For a = -60 To 60 Step 5
            s.Append(a & " " & value(a).ToString(Globalization.CultureInfo.InvariantCulture) & vbLf)
        Next
        Return s.ToString()
    End Function

    <Fact>
    Public Sub CasiFileWithSignatureCanBeShownSubtracted()
        ' The signature file goes into the same folder as the measured file, which names it only
        ' by file name.
        BSDFRig.Write("sig.txt", Casi("Incident angle (deg): 30" & vbLf, Function(a) 0.5))
        ' The measured value 2 + 10 / (1 + a^2) peaks at 12 where a = 0; the header also gives the
        ' wavelength 0.6328, and the signature is a constant 0.5.
        Dim path = BSDFRig.Write("casi.dat", Casi("Incident angle (deg): 30" & vbLf & "Wave length (um): 0.6328" & vbLf & "Signature file: sig.txt" & vbLf, Function(a) 2 + 10 / (1 + a * a)))
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, path, 5)
        Assert.Empty(BSDFRig.Messages)
        ' The header wavelength becomes the first entry of the wavelength list.
        Assert.Equal(0.6328, gWvList(0).X, 6)
        Dim name = gData_Drawn.SphereData(30, 0).Name
        ' Loading fills the signature and subtracted data sets under the measured ray's name.
        Assert.NotNull(gData_Signature.SphereData(name))
        Assert.NotNull(gData_Subtract.SphereData(name))
        ' Tool > Subtract draws measured minus signature: 2 + 10 - 0.5 at the specular angle (30 deg).
        BSDFRig.Run(Sub() App.Forms.frmMain.SubtractToolStripMenuItem1.PerformClick())
        ' The views are exclusive: checking Subtract unchecks Origin.
        Assert.False(App.Forms.frmMain.OriginToolStripMenuItem1.Checked)
        Dim spec As PointF = gData_Subtract.SphereData(name).Slice(0.0).CtrlPntCollection.Cast(Of PointF).First(Function(p) p.X = 30)
        Assert.Equal(11.5, spec.Y, 3)
        ' The stored subtracted slice and the editor curve show the same value.
        Assert.Equal(11.5, App.Forms.frmAngManagerII.AngEditor_Chart2D.getYatX("curve0", 30), 3)
        ' Tool > Signature adds the signature curve to the beta chart.
        BSDFRig.Run(Sub() App.Forms.frmMain.SignatureToolStripMenuItem1.PerformClick())
        Assert.NotNull(App.Forms.frmBetaChart.BSDFChart.GetCurveData("data-sig"))
        ' Back to Origin, which unchecks Subtract.
        BSDFRig.Run(Sub() App.Forms.frmMain.OriginToolStripMenuItem1.PerformClick())
        Assert.False(App.Forms.frmMain.SubtractToolStripMenuItem1.Checked)
    End Sub

    <Fact>
    Public Sub SignatureIsSubtractedAtTheAngleRelativeToIncidence()
        ' Measured 2 + 10 / (1 + a^2) and signature 0.5 + a / 100 over the angle a from the 30 deg specular direction.
        Dim path = BSDFRig.Write("casi2.dat", Casi("", Function(a) 2 + 10 / (1 + a * a)))
        ' A three-column signature whose middle column is the polar angle a + 30; both layouts
        ' must give the same result.
        Dim three As New Text.StringBuilder("Angle Data Follows [angle (deg), polar angle, BSDF]:" & vbLf)
        For a = -60 To 60 Step 5
            three.Append(a & " " & (a + 30) & " " & (0.5 + a / 100).ToString(Globalization.CultureInfo.InvariantCulture) & vbLf)
        Next
        ' Both layouts carry the signature 0.5 + a / 100.
        For Each sig In {Casi("", Function(a) 0.5 + a / 100), three.ToString()}
            ' Close first, so each pass inserts into empty data.
            BSDFRig.Run(Sub() App.Forms.frmMain.CloseToolStripMenuItem.PerformClick())
            ' The text length in the name keeps the two signature files apart.
            Dim sigPath = BSDFRig.Write("sig" & sig.Length & ".txt", sig)
            ' Run answers any dialog the insert opens.
            BSDFRig.Run(Sub() subroutine.Insert_BSDFWizardFormatFile(path, 30, sigPath, True))
            Dim pts = gData_Origin.SphereData(30, 0).Slice(0.0).CtrlPntCollection.Cast(Of PointF)()
            Assert.Equal(11.5, pts.First(Function(p) p.X = 30).Y, 3)
            ' X = 0 is a = -30: measured 2 + 10 / 901 ≈ 2.011 minus signature 0.5 - 0.3 = 0.2
            ' leaves about 1.811, so the signature is read at the same relative angle.
            Assert.Equal(2 + 10 / 901 - 0.2, pts.First(Function(p) p.X = 0).Y, 3)
        Next
    End Sub

    <Fact>
    Public Sub CloseEmptiesEveryDataSet()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Run answers any question Close asks.
        BSDFRig.Run(Sub() App.Forms.frmMain.CloseToolStripMenuItem.PerformClick())
        Assert.Equal(0, gData_Drawn.NumOfSphereData)
        Assert.Equal(0, App.Forms.frmIncRaySelector.DGV_IncRay.RowCount)
        Assert.Null(App.Forms.frmAngManagerII.AngEditor_Chart2D.GetCurveData("curve0"))
        Assert.True(App.Forms.frmMain.LoadToolStripMenuItem.Available)
    End Sub
End Class

''' <summary>
''' Edits made in the editor, the incident-ray grid and the beta chart, each checked against the
''' stored data.
''' </summary>
Public Class BSDFConverterEditorTests

    Private Shared Function Chart() As ControL_GraphChart2D.Chart2D
        Return App.Forms.frmAngManagerII.AngEditor_Chart2D
    End Function

    ''' <summary>Mouse input as the chart control receives it.</summary>
    Friend Shared Sub Mouse(ByVal c As Control, ByVal what As String, ByVal p As Point)
        ' Calls the control's protected OnMouseMove, OnMouseDown or OnMouseUp by name, with a
        ' single left-button click at p.
        c.GetType().GetMethod("OnMouse" & what, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0)})
    End Sub

    <Fact>
    Public Sub ChoosingAnAzimuthShowsThatSlice()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Items follow the file's azimuths 0, 45, 90, 135, so index 2 is 90.
        App.Forms.frmAngManagerII.CBox_AziAngle.SelectedIndex = 2
        Assert.Equal(90.0, gCurrentAzimuth)
        ' The 90 deg column of the file holds three times the 0 deg one.
        Assert.Equal(30.0, Chart().getYatX("curve0", 0), 3)
    End Sub

    <Fact>
    Public Sub DraggingAPointChangesTheMeasuredData()
        BSDFConverterImportTests.LoadLtw({0, 0})
        Dim x() As Double = Nothing, y() As Double = Nothing
        Chart().GetCurveData("curve0", x, y)
        ' Theta 30 is one of the file's even rows, so IndexOf finds it.
        Dim i As Integer = Array.IndexOf(x, 30.0)
        Dim p As Point = Chart().ConvertXYToPBPos(New ControL_GraphChart2D.Chart2D.dblPoint With {.X = 30, .Y = y(i)})
        ' Hover, press, drag 40 pixels up and release; pixel y grows downward, so the value rises.
        Mouse(Chart(), "Move", p)
        Mouse(Chart(), "Down", p)
        Mouse(Chart(), "Move", p - New Size(0, 40))
        Mouse(Chart(), "Up", p - New Size(0, 40))
        ' The expected new value is the data Y under the release pixel.
        Dim moved As Double = Chart().ConvertPBPosToXY(p - New Size(0, 40)).Y
        Assert.True(moved > y(i))
        ' The drag writes through to the original data, not only to the curve.
        Dim pt As PointF = gData_Origin.SphereData(0, 0).Slice(0.0).CtrlPntCollection.Cast(Of PointF).First(Function(q) q.X = 30)
        Assert.Equal(moved, pt.Y, 3)
        Assert.Equal(moved, Chart().getYatX("curve0", 30), 3)
    End Sub

    <Fact>
    Public Sub ExclusionAngleDropsPointsAroundTheSpecularDirection()
        BSDFConverterImportTests.LoadLtw({30, 0})
        ' Forward exclusion angle 10, applied with its button.
        App.Forms.frmAngManagerII.TxtFbdAng_Fwd.Text = "10"
        App.Forms.frmAngManagerII.BtnApply_Fbd.PerformClick()
        ' Inside the 10 deg cone around the specular direction (30 deg) the peak is bridged over.
        Dim v = Function(t As Double) Double.Parse(BSDFConverterImportTests.ABg(t, 30), Globalization.CultureInfo.InvariantCulture)
        ' v(40) ≈ 0.02 / (0.002 + (0.643 - 0.5)^2) ≈ 0.89, far below the peak 10 at 30, so the
        ' bridged value must not exceed it.
        Assert.InRange(Chart().getYatX("curve0", 30), 0, v(40))
        ' At 50 deg, outside 30 ± 10, the point is untouched: about 0.02 / 0.0728 ≈ 0.275.
        Assert.Equal(v(50), Chart().getYatX("curve0", 50), 3)
        Assert.Equal(10.0, gData_Origin.SphereData(30, 0).ForbiddenRadius_Fwd)
        ' The zone is shaded on the editor as "object0" (the backward one, "object1", is not set); File > Close removes it.
        Dim objects = Function() CType(GetType(ControL_GraphChart2D.Chart2D).GetField("mDrawObjects", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Chart()), List(Of ControL_GraphChart2D.clsDrawingObject))
        Dim zone = objects().Single()
        Assert.Equal("object0", zone.DrawingObjectName)
        Dim sl = gData_Drawn.SphereData(30, 0).Slice(0.0)
        ' The bounds are 30 - 10 and 30 + 10, within a degree.
        Assert.InRange(sl.FbdLBound_Fwd, 19, 21)
        Assert.InRange(sl.FbdUBound_Fwd, 39, 41)
        Dim px = Function(x As Double) Chart().ConvertXYToPBPos(New ControL_GraphChart2D.Chart2D.dblPoint With {.X = x}).X
        ' The shaded zone's two pixel X positions are exactly those of the two bounds.
        Assert.Equal({px(sl.FbdLBound_Fwd), px(sl.FbdUBound_Fwd)}, zone.DrawingPointCollect.Select(Function(p) p.X))
        BSDFRig.Run(Sub() App.Forms.frmMain.CloseToolStripMenuItem.PerformClick())
        ' Close clears the drawing objects too.
        Assert.Empty(objects())
    End Sub

    <Fact>
    Public Sub IntensityDisplayWeighsTheBSDFByCosine()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' The Finally puts the display back to BSDF, since the form is shared by later tests.
        Try
            App.Forms.frmAngManagerII.RBtn_Intensity.Checked = True
            Assert.Equal(clsSphereData.DataTypes.INTENSITY, gData_Drawn.SphereData(0, 0).RawDataType)
            Dim bsdf As Double = Double.Parse(BSDFConverterImportTests.ABg(60, 0), Globalization.CultureInfo.InvariantCulture)
            ' cos 60 is 0.5, so the intensity curve is half the BSDF, about 0.0133.
            Assert.Equal(bsdf / 2, Chart().getYatX("curve0", 60), 3)
        Finally
            App.Forms.frmAngManagerII.RBtn_BSDF.Checked = True
        End Try
    End Sub

    <Fact>
    Public Sub DeletingASliceRemovesItFromTheDrawnData()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Index 1 is the 45 slice; Delete removes it from both the drawn data and the combo.
        App.Forms.frmAngManagerII.CBox_AziAngle.SelectedIndex = 1
        App.Forms.frmAngManagerII.Btn_Del.PerformClick()
        Assert.Equal({0.0, 90.0, 135.0}, gData_Drawn.SphereData(0, 0).GetAzimuth())
        Assert.Equal(3, App.Forms.frmAngManagerII.CBox_AziAngle.Items.Count)
    End Sub

    <Fact>
    Public Sub TypedYLimitsSetTheEditorAxis()
        BSDFConverterImportTests.LoadLtw({0, 0})
        With App.Forms.frmAngManagerII
            ' Auto scale goes off first, so the typed maximum sets Ymax; it is turned back on for
            ' later tests.
            .CheckBox_AutoScale_Y.Checked = False
            .TextBox_YAxis_Max.Text = "50"
            Assert.Equal(50.0, Chart().Ymax)
            .CheckBox_AutoScale_Y.Checked = True
        End With
    End Sub

    <Fact>
    Public Sub SelectingAndRenamingAnIncidentRay()
        BSDFConverterImportTests.LoadLtw({0, 0}, {40, 0})
        Dim g = App.Forms.frmIncRaySelector.DGV_IncRay
        ' Column 0 of row 1 selects the ray at 40.
        g.CurrentCell = g(0, 1)
        Assert.Equal(40.0, gIncAngle_INC)
        ' Typing 45 into that cell moves the ray from key 40 to 45 and rebuilds its name from the
        ' new angle.
        g.BeginEdit(False)
        g.EditingControl.Text = "45"
        g.EndEdit()
        Assert.NotNull(gData_Origin.SphereData(45, 0))
        Assert.Null(gData_Drawn.SphereData(40, 0))
        Assert.Equal("IncAngle_Inc:45AziAngle_Inc:0", gData_Drawn.SphereData(45, 0).Name)
    End Sub

    <Fact>
    Public Sub DeletingAnIncidentRayRowRemovesItsData()
        BSDFConverterImportTests.LoadLtw({0, 0}, {40, 0})
        Dim g = App.Forms.frmIncRaySelector.DGV_IncRay
        g.CurrentCell = g(0, 1)
        ' What the Delete key does in .NET's grid (Mono's removes the row without the event).
        Dim e As New DataGridViewRowCancelEventArgs(g.Rows(1))
        ' Raises the deleting event as the grid would; a handler that sets Cancel keeps the row.
        GetType(DataGridView).GetMethod("OnUserDeletingRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {e})
        If Not e.Cancel Then g.Rows.RemoveAt(1)
        Assert.Equal(1, g.RowCount)
        Assert.Null(gData_Origin.SphereData(40, 0))
        Assert.Null(gData_Drawn.SphereData(40, 0))
        Assert.NotNull(gData_Drawn.SphereData(0, 0))
    End Sub

    <Fact>
    Public Sub TypedABgIsKeptAndReFitReplacesIt()
        BSDFConverterImportTests.LoadLtw({0, 0})
        With App.Forms.frmBetaChart
            ' Typed A, B and g applied with Update switch automatic fitting off and are stored on
            ' the ray.
            .txtA.Text = "0.5" : .txtB.Text = "0.01" : .txtg.Text = "2"
            .btnUpdate.PerformClick()
            Assert.False(.chkAutoFitting.Checked)
            Assert.Equal(0.5, gData_Drawn.SphereData(0, 0).Value_A)
            Assert.Equal(0.01, gData_Drawn.SphereData(0, 0).Value_B)
            ' Re-fit replaces the typed values with a new fit; automatic fitting is turned back on
            ' afterwards for later tests.
            .Btn_Refit.PerformClick()
            Assert.NotEqual(0.5, .fittedA)
            .chkAutoFitting.Checked = True
        End With
    End Sub

    <Fact>
    Public Sub PreFitAndReFitRecoverTheABgTheDataWasMadeFrom()
        ' One ray at incidence 0 whose four columns all hold the exact ABg curve with A 0.012, B
        ' 0.0015 and g 2.2, where beta = |sin t|.
        Dim s As New Text.StringBuilder("DataFormat: ltw" & vbLf & "DataType: BSDF" & vbLf & "IncAngle_Inc: 0" & vbLf & "AziAngle_Inc: 0" & vbLf & "x" & vbLf & "0 45 90 135" & vbLf)
        ' One-degree steps: 181 rows.
        For t = -90 To 90
            s.Append(t & String.Concat(Enumerable.Repeat(" " & (0.012 / (0.0015 + Math.Abs(Math.Sin(t * Math.PI / 180)) ^ 2.2)).ToString("0.########", Globalization.CultureInfo.InvariantCulture), 4)) & vbLf)
        Next
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("abg.ltw", s.ToString() & "END" & vbLf), 3)
        Dim sp = gData_Drawn.SphereData(0, 0)
        Dim check = Sub(A As Double, B As Double, g As Double)
                        ' A and B within 5 % (0.012 ± 0.0006 and 0.0015 ± 0.000075), g within 2.2
                        ' ± 0.04.
                        Assert.InRange(A, 0.0114, 0.0126)
                        Assert.InRange(B, 0.001425, 0.001575)
                        Assert.InRange(g, 2.16, 2.24)
                    End Sub
        ' First the fit made at load time.
        check(sp.Value_A, sp.Value_B, sp.Value_g)
        ' The simplex starts from random vertices, so each Re-fit is another try.
        For k = 1 To 3
            App.Forms.frmBetaChart.Btn_Refit.PerformClick()
            check(App.Forms.frmBetaChart.fittedA, App.Forms.frmBetaChart.fittedB, App.Forms.frmBetaChart.fittedg)
        Next
    End Sub

    <Fact>
    Public Sub DraggingTheKneePointRefitsABg()
        BSDFConverterImportTests.LoadLtw({0, 0})
        With App.Forms.frmBetaChart
            ' Column 1 of the Ctrl curve is its second point, the knee dragged below.
            Dim c = .BSDFChart.GetCurveData("Ctrl")
            Dim p As Point = .BSDFChart.ConvertXYToPBPos(New ControL_GraphChart2D.Chart2D.dblPoint With {.X = c(0, 1), .Y = c(1, 1)})
            Dim B As Double = .fittedB
            Mouse(.BSDFChart, "Down", p)
            ' Dragging 20 pixels to the right must raise B.
            Mouse(.BSDFChart, "Move", p + New Size(20, 0))
            Mouse(.BSDFChart, "Up", p + New Size(20, 0))
            Assert.True(.fittedB > B)
            ' The stored B is fittedB rounded by Format to five significant digits: 0.00123456
            ' would become 1.2346E-03.
            Assert.Equal(CDbl(Format(.fittedB, "0.####E-00")), gData_Drawn.SphereData(0, 0).Value_B)
            .chkAutoFitting.Checked = True
        End With
    End Sub

    <Fact>
    Public Sub ThreeDViewerShowsMeasuredOrModelAndTheIntegral()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' With the model shown, the number after the label's colon equals the ray's candela
        ' integral to three decimals; the measured view is restored afterwards.
        App.Forms.frm3DViewer.RB_ABg.Checked = True
        Assert.StartsWith("Integrated value: ", App.Forms.frm3DViewer.Label_Integral.Text)
        Assert.Equal(gData_Drawn.SphereData(0, 0).Candela.IntegratedVal, CDbl(App.Forms.frm3DViewer.Label_Integral.Text.Split(":"c)(1)), 3)
        App.Forms.frm3DViewer.RB_Origin.Checked = True
    End Sub
End Class

''' <summary>
''' Export paths: the menu item opens an export dialog, OnDialog fills it and clicks Save, BSDFRig
''' answers the save file dialog with SaveTo, and Back closes the export dialog so Run can return.
''' </summary>
Public Class BSDFConverterExportTests

    Private Shared Function Export(ByVal item As ToolStripMenuItem, ByVal act As Action(Of Form)) As String
        ' A new GUID name for each export, so a file left by earlier tests cannot satisfy the
        ' asserts.
        BSDFRig.SaveTo = IO.Path.Combine(BSDFRig.Dir(), Guid.NewGuid().ToString("N") & ".txt")
        BSDFRig.OnDialog = act
        Try
            BSDFRig.Run(Sub() item.PerformClick())
        Finally
            ' Reset even when the export throws, so the callback cannot answer a later test's
            ' dialog.
            BSDFRig.OnDialog = Nothing
        End Try
        ' The path typed into the save dialog; it exists only if the program wrote it.
        Return BSDFRig.SaveTo
    End Function

    Private Shared Sub SolveForAbsorptance(ByVal d As Form)
        ' Find searches nested controls too; index 1 is the choice written as "Solve ABSORP".
        CType(d.Controls.Find("ComboBox_SolveFor", True)(0), ComboBox).SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Opens the wavelength editor and types value into column col of row 0.
    ''' </summary>
    Private Shared Sub EditWavelengthList(ByVal col As String, ByVal value As String)
        BSDFRig.Run(Sub() App.Forms.frmMain.WavelengthEditorToolStripMenuItem.PerformClick())
        Dim g = App.Forms.frmWvLEditor.dgvWVs
        g.CurrentCell = g(col, 0)
        g.BeginEdit(False)
        g.EditingControl.Text = value
        g.EndEdit()
    End Sub

    <Fact>
    Public Sub AbgModelIsSavedAtTheEditedWavelength()
        BSDFConverterImportTests.LoadLtw({0, 0}, {30, 0})
        EditWavelengthList("Wavelength", "0.55")
        Dim out = Export(App.Forms.frmMain.TableToolStripMenuItem, Sub(f)
                                                                        Dim d As Dialog_SaveFile_ABg = f
                                                                        SolveForAbsorptance(d)
                                                                        d.ToolStripButtonSave.PerformClick()
                                                                        d.Btn_Back.PerformClick()
                                                                    End Sub)
        Dim lines = IO.File.ReadAllLines(out)
        Assert.Contains("Scatter    1", lines)
        Assert.Contains("Solve" & vbTab & "ABSORP", lines)
        Assert.Equal("SAVE-DATA", lines.Last())
        ' The row whose second field carries the edited 0.55.
        Dim row = lines.First(Function(l) l.StartsWith("300" & vbTab & "0.55" & vbTab & "0" & vbTab)).Split(vbTab(0))
        Dim s = gData_Drawn.SphereData(0, 0)
        ' Fields 12 and 15 carry A and g of the ray at 0, and field 4 is 1 minus its expected ABg
        ' integral.
        Assert.Equal(s.Value_A, Double.Parse(row(12), Globalization.CultureInfo.InvariantCulture), 0.0001)
        Assert.Equal(s.Value_g, Double.Parse(row(15), Globalization.CultureInfo.InvariantCulture), 0.0001)
        Assert.Equal(1 - Double.Parse(s.IntegrateValue_Expect_ABg.ToString()), Double.Parse(row(4), Globalization.CultureInfo.InvariantCulture), 0.0001)
        ' One such row per ray.
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("300" & vbTab)))
    End Sub

    <Fact>
    Public Sub WavelengthListSortsWithATextCell()
        BSDFRig.Run(Sub() App.Forms.frmMain.WavelengthEditorToolStripMenuItem.PerformClick())
        Dim g = App.Forms.frmWvLEditor.dgvWVs
        ' What a header click raises for each pair of cells it sorts (Mono's grid raises none of its own).
        Dim e As New DataGridViewSortCompareEventArgs(g.Columns("Weight"), "x", 0.5, 0, 1)
        ' The call raises SortCompare to the form's handler, and Handled shows that the handler
        ' chose the order.
        GetType(DataGridView).GetMethod("OnSortCompare", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {e})
        ' A typed text sorts below every number, so after them in the largest-first order.
        Assert.True(e.Handled)
        Assert.Equal(1, e.SortResult)
    End Sub

    <Fact>
    Public Sub TableIsSavedWithScaledAndSetCells()
        ' Scale 0.02 makes the measured peak 0.2.
        BSDFConverterImportTests.LoadLtw({0, 0, 0.02})
        Dim cell As Double
        Dim out = Export(App.Forms.frmMain.TableToolStripMenuItem1, Sub(f)
                                                                         Dim d As Dialog_SaveFile_Table = f
                                                                         ' The callback runs while the export dialog is open;
                                                                         ' cell is set there and read after Export returns.
                                                                         Dim integrated = CDbl(d.DGV_Table("Export BRDF", 0).Value)
                                                                         d.DGV_Table.ClearSelection()
                                                                         d.DGV_Table("Export BRDF", 0).Selected = True
                                                                         d.txt_ScaleSet.Text = "0.5"
                                                                         ' Scale multiplies only the selected cell, so its
                                                                         ' value over the original is 0.5.
                                                                         d.btn_Scale.PerformClick()
                                                                         cell = CDbl(d.DGV_Table("Export BRDF", 0).Value) / integrated
                                                                         d.DGV_Table.ClearSelection()
                                                                         d.DGV_Table("Specular Refl.", 0).Selected = True
                                                                         d.txt_ScaleSet.Text = "0.1"
                                                                         ' Set to writes 0.1 into the selected Specular Refl.
                                                                         ' cell, which field 6 of the saved row shows.
                                                                         d.btn_SetTo.PerformClick()
                                                                         SolveForAbsorptance(d)
                                                                         d.ToolStripButtonSave.PerformClick()
                                                                         d.Btn_Back.PerformClick()
                                                                     End Sub)
        Assert.Equal(0.5, cell, 5)
        Dim lines = IO.File.ReadAllLines(out)
        Assert.Contains("Scatter    5", lines)
        Assert.Contains("Coating    1", lines)
        Dim row = lines.First(Function(l) l.StartsWith("300" & vbTab & "0.5" & vbTab & "0" & vbTab & "0" & vbTab)).Split(vbTab(0))
        Assert.Equal("0.1", row(6))
        ' The table rows start two lines after the Table_BSDF_Data marker and end before
        ' SAVE-DATA.
        Dim table = lines.SkipWhile(Function(l) l <> "Table_BSDF_Data").Skip(2).TakeWhile(Function(l) l <> "SAVE-DATA").ToList()
        ' Beta 0 holds the measured peak, 0.02 * 10 1/sr, scaled like the exported integral (0.5).
        Assert.Equal("300" & vbTab & "0.5" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0.1" & vbTab & "0", table(0))
        ' As a BTDF, unscaled, the peak fills the BTDF column.
        out = Export(App.Forms.frmMain.TableToolStripMenuItem1, Sub(f)
                                                                     Dim d As Dialog_SaveFile_Table = f
                                                                     d.CheckBox_BTDF.Checked = True
                                                                     CType(d.Controls.Find("ComboBox_SolveFor", True)(0), ComboBox).SelectedIndex = 0
                                                                     SolveForAbsorptance(d)
                                                                     d.ToolStripButtonSave.PerformClick()
                                                                     ' BRDF is checked again only after the save, so the
                                                                     ' file already written is a BTDF table.
                                                                     d.CheckBox_BRDF.Checked = True
                                                                     d.Btn_Back.PerformClick()
                                                                 End Sub)
        table = IO.File.ReadAllLines(out).SkipWhile(Function(l) l <> "Table_BSDF_Data").Skip(2).ToList()
        ' Unscaled, 0.02 * 10 = 0.2 now sits in the last field.
        Assert.Equal("300" & vbTab & "0.5" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0.2", table(0))
    End Sub

    <Fact>
    Public Sub SwitchingSamplingKeepsAnAnisotropicTableAnisotropic()
        ' Two rays with azimuths 0 and 90 make the data anisotropic.
        BSDFConverterImportTests.LoadLtw({0, 0, 0.02}, {0, 90, 0.02})
        Dim out = Export(App.Forms.frmMain.AnisotropicToolStripMenuItem1, Sub(f)
                                                                               Dim d As Dialog_SaveFile_Table = f
                                                                               ' Intelligent sampling for the save, equal spacing
                                                                               ' chosen again afterwards.
                                                                               d.RB_Intelligent.Checked = True
                                                                               SolveForAbsorptance(d)
                                                                               d.ToolStripButtonSave.PerformClick()
                                                                               d.RB_EqSpace.Checked = True
                                                                               d.Btn_Back.PerformClick()
                                                                           End Sub)
        Dim lines = IO.File.ReadAllLines(out)
        Assert.Contains("Coating    4", lines)
        ' Two rows of 22 tab fields, one per ray.
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("300" & vbTab & "0.5" & vbTab & "0" & vbTab) AndAlso l.Split(vbTab(0)).Length = 22))
    End Sub

    <Fact>
    Public Sub AWriteStoppedByANegativeTermLeavesNoFile()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Weight 2 doubles the BRDF term of the balance.
        EditWavelengthList("Weight", "2")
        Dim out = Export(App.Forms.frmMain.TableToolStripMenuItem1, Sub(f)
                                                                         Dim d As Dialog_SaveFile_Table = f
                                                                         d.DGV_Table("Specular Refl.", 0).Value = "0.3"
                                                                         SolveForAbsorptance(d)
                                                                         d.ToolStripButtonSave.PerformClick()
                                                                         d.Btn_Back.PerformClick()
                                                                     End Sub)
        ' 1 - 2 * 0.41 (the integrated BRDF, weighted no higher than 1) - 0.3 is negative: the write stops and removes its partial file.
        Assert.Contains(BSDFRig.Messages, Function(m) m.Contains("Negative Solved Absorptance"))
        Assert.False(IO.File.Exists(out))
    End Sub

    <Fact>
    Public Sub RenormalisedAbgExportScalesBTDFLikeTheOtherTerms()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Weight 5 lifts the weighted BRDF above 1.
        EditWavelengthList("Weight", "5")
        Dim btdfA, abso As Double
        Dim out = Export(App.Forms.frmMain.TableToolStripMenuItem, Sub(f)
                                                                        Dim d As Dialog_SaveFile_ABg = f
                                                                        d.DGV_ABg.ClearSelection()
                                                                        ' Export BTDF on row 0 is set to 0.1.
                                                                        d.DGV_ABg("Export BTDF", 0).Selected = True
                                                                        d.txt_ScaleSet.Text = "0.1"
                                                                        d.btn_SetTo.PerformClick()
                                                                        SolveForAbsorptance(d)
                                                                        d.ToolStripButtonSave.PerformClick()
                                                                        ' Read after Save, when the grid shows the
                                                                        ' renormalised terms.
                                                                        btdfA = CDbl(d.DGV_ABg("BTDF A", 0).Value)
                                                                        abso = CDbl(d.DGV_ABg("Absorptance", 0).Value)
                                                                        d.Btn_Back.PerformClick()
                                                                    End Sub)
        ' The weighted BRDF exceeds 1, so every term is divided by the same total, BTDF A too.
        Dim row = IO.File.ReadAllLines(out).First(Function(l) l.StartsWith("300" & vbTab)).Split(vbTab(0))
        Dim inv = Globalization.CultureInfo.InvariantCulture
        ' Fields 4 and 17 of the file: a common divisor cancels, so their ratio must equal the
        ' grid's Absorptance over BTDF A to four decimals.
        Assert.Equal(abso / btdfA, Double.Parse(row(4), inv) / Double.Parse(row(17), inv), 4)
    End Sub

    <Fact>
    Public Sub SavingAfterFileCloseStopsQuietly()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' After Close there is no data to export.
        BSDFRig.Run(Sub() App.Forms.frmMain.CloseToolStripMenuItem.PerformClick())
        Dim errors As New List(Of Exception)
        ' Any exception from Save is collected and Back is always clicked, so the modal dialog
        ' closes and Run returns.
        Dim save = Sub(btn As ToolStripButton, back As Button)
                       Try
                           btn.PerformClick()
                       Catch ex As Exception
                           errors.Add(ex)
                       Finally
                           back.PerformClick()
                       End Try
                   End Sub
        Dim out1 = Export(App.Forms.frmMain.TableToolStripMenuItem, Sub(f) save(CType(f, Dialog_SaveFile_ABg).ToolStripButtonSave, CType(f, Dialog_SaveFile_ABg).Btn_Back))
        Dim out2 = Export(App.Forms.frmMain.TableToolStripMenuItem1, Sub(f) save(CType(f, Dialog_SaveFile_Table).ToolStripButtonSave, CType(f, Dialog_SaveFile_Table).Btn_Back))
        Assert.Empty(errors)
        ' Neither export wrote its file.
        Assert.False(IO.File.Exists(out1) OrElse IO.File.Exists(out2))
    End Sub
End Class

''' <summary>
''' The Preference dialog and files written with decimal commas.
''' </summary>
Public Class BSDFConverterSettingsTests

    <Fact>
    Public Sub PreferenceScalesLtwDataAndSetsTheFitOptions()
        BSDFRig.OnDialog = Sub(f)
                               Dim d As frmPreference = f
                               ' Beta sample number 50, log error on, scaling 2.
                               d.NUD_BetaSample.Value = 50
                               d.CB_LogError.Checked = True
                               d.NUD_Scaling.Value = 2
                               d.OK_Button.PerformClick()
                           End Sub
        Try
            BSDFRig.Run(Sub() App.Forms.frmMain.PreferenceToolStripMenuItem.PerformClick())
            Assert.Equal(50, gPrefBetaSampleNumber)
            ' The log error box sets the error scale global to 1.
            Assert.Equal(1, gPrefABgErrorScale)
            BSDFConverterImportTests.LoadLtw({0, 0})
            Dim peak As PointF = gData_Origin.SphereData(0, 0).Slice(0.0).CtrlPntCollection.Cast(Of PointF).First(Function(p) p.X = 0)
            ' Scaling 2 divides the loaded values: the peak 10 at theta 0 reads 5.
            Assert.Equal(5.0F, peak.Y)
        Finally
            BSDFRig.OnDialog = Nothing
            ' The globals are set to 1000, 0 and 1 for the tests that follow.
            gPrefBetaSampleNumber = 1000 : gPrefABgErrorScale = 0 : gData_ScalingFactor = 1
        End Try
    End Sub

    <Fact>
    Public Sub EuropeanScattermasterFileUsesSemicolonsAndDecimalCommas()
        ' The form's private file dialog, whose decimal comma flag this test sets.
        Dim dlg As ctrlFileDialogEx = GetType(frmMain).GetField("_mFileDialogEx", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(App.Forms.frmMain)
        Dim s As New Text.StringBuilder("Zenith;Azimuth;BSDF" & vbLf)
        For Each a In {0, 90, 180, 270}
            ' Zenith 0 to 85 in steps of 5: 18 rows per azimuth.
            For z = 0 To 85 Step 5
                ' Points become commas, so 0.026596 at zenith 60 is written 0,026596; a whole
                ' value such as the peak "10" has none.
                s.Append(z & ";" & a & ";" & BSDFConverterImportTests.ABg(z, 0).Replace(".", ",") & vbLf)
            Next
        Next
        dlg.SavedinEuropeanDecimal = True
        Try
            BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, BSDFRig.Write("eu.csv", s.ToString().TrimEnd()), 1, "0", "0")
        Finally
            ' The flag is reset even when Open throws.
            dlg.SavedinEuropeanDecimal = False
        End Try
        Assert.Empty(BSDFRig.Messages)
        Assert.True(LoadedFileInEuropeanDecimalFormat)
        ' The peak 10 at zenith 0 reads back through the comma decimals.
        Assert.Equal(10.0, App.Forms.frmAngManagerII.AngEditor_Chart2D.getYatX("curve0", 0), 3)
    End Sub
End Class

''' <summary>
''' Export handed to a separate host process.
''' </summary>
Public Class BSDFConverterHostExportTests

    <Fact>
    Public Sub ExportWritesTheTempFileAndHandsItToTheHost()
        BSDFConverterImportTests.LoadLtw({0, 0})
        ' Set in this process before the start, so the child started below inherits it.
        Environment.SetEnvironmentVariable("DDE_PORT", "47131")
        ' Without the shell the child gets this process's environment; its output is redirected.
        Dim host = Process.Start(New ProcessStartInfo(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(BSDFRig).Assembly.Location), "SollaTor.exe")) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            HostStandIn.WaitUntilListening(host, "47131")
            ' The file this export writes in the working path; deleting it first makes the assert
            ' read a fresh write.
            Dim temp As String = gWorkingPath + "\tempProp.txt"
            If IO.File.Exists(temp) Then IO.File.Delete(temp)
            BSDFRig.OnDialog = Sub(f)
                                   Dim d As Dialog_SaveFile_ABg = f
                                   CType(d.Controls.Find("ComboBox_SolveFor", True)(0), ComboBox).SelectedIndex = 1
                                   ' ToolStripButton1 rather than Save is the action that writes
                                   ' the temp file.
                                   d.ToolStripButton1.PerformClick()
                                   d.Btn_Back.PerformClick()
                               End Sub
            BSDFRig.Run(Sub() App.Forms.frmMain.TableToolStripMenuItem.PerformClick())
            Assert.Empty(BSDFRig.Messages)
            Assert.Contains("Solve" & vbTab & "ABSORP", IO.File.ReadAllLines(temp))
        Finally
            BSDFRig.OnDialog = Nothing
            ' The host is killed if it is still running, even when an assert fails.
            If Not host.HasExited Then host.Kill()
        End Try
    End Sub
End Class

''' <summary>
''' Workbook import through filter 8, with each test workbook written as a minimal Office Open XML
''' package.
''' </summary>
Public Class BSDFConverterPidcTests

    ''' <summary>A minimal .xlsx: each sheet is a list of (row, column, value) cells.</summary>
    Private Shared Sub WriteXlsx(ByVal path As String, ByVal sheets As List(Of KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))))
        Const main As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Const rel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        ' Create mode needs a new file, so any earlier workbook is deleted.
        If IO.File.Exists(path) Then IO.File.Delete(path)
        Using z = IO.Compression.ZipFile.Open(path, IO.Compression.ZipArchiveMode.Create)
            Dim put = Sub(name As String, xml As String)
                          ' Each entry is written and closed before the next is created, since an
                          ' archive in Create mode allows one open entry at a time.
                          Using w As New IO.StreamWriter(z.CreateEntry(name).Open())
                              w.Write("<?xml version=""1.0"" encoding=""UTF-8""?>" & xml)
                          End Using
                      End Sub
            Dim n = sheets.Count
            ' The content types name the workbook part and one override per sheet.
            put("[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/>" &
                String.Concat(Enumerable.Range(1, n).Select(Function(i) "<Override PartName=""/xl/worksheets/sheet" & i & ".xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/>")) & "</Types>")
            put("_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""" & rel & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            ' Sheet i gets relationship id rIdi, which workbook.xml.rels maps to
            ' worksheets/sheeti.xml.
            put("xl/workbook.xml", "<workbook xmlns=""" & main & """ xmlns:r=""" & rel & """><sheets>" & String.Concat(Enumerable.Range(1, n).Select(Function(i) "<sheet name=""" & sheets(i - 1).Key & """ sheetId=""" & i & """ r:id=""rId" & i & """/>")) & "</sheets></workbook>")
            put("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" & String.Concat(Enumerable.Range(1, n).Select(Function(i) "<Relationship Id=""rId" & i & """ Type=""" & rel & "/worksheet"" Target=""worksheets/sheet" & i & ".xml""/>")) & "</Relationships>")
            For i = 1 To n
                ' Cells are grouped into rows sorted by row number, then sorted by column within
                ' each row, so the sheet XML lists both in ascending order.
                Dim rows = sheets(i - 1).Value.GroupBy(Function(c) c.Item1).OrderBy(Function(g) g.Key)
                put("xl/worksheets/sheet" & i & ".xml", "<worksheet xmlns=""" & main & """><sheetData>" & String.Concat(rows.Select(Function(g) "<row r=""" & g.Key & """>" & String.Concat(g.OrderBy(Function(c) c.Item2).Select(Function(c) Cell(c))) & "</row>")) & "</sheetData></worksheet>")
            Next
        End Using
    End Sub

    Private Shared Function Cell(ByVal c As Tuple(Of Integer, Integer, Object)) As String
        ' Column 1 gives "A" and 13 gives "M", so row 37, column 4 is "D37".
        Dim ref = ChrW(AscW("A"c) + c.Item2 - 1) & c.Item1
        ' Strings are written inline, so no shared string part is needed; numbers use invariant
        ' culture.
        If TypeOf c.Item3 Is String Then Return "<c r=""" & ref & """ t=""inlineStr""><is><t>" & CStr(c.Item3) & "</t></is></c>"
        Return "<c r=""" & ref & """><v>" & CDbl(c.Item3).ToString(Globalization.CultureInfo.InvariantCulture) & "</v></c>"
    End Function

    ''' <summary>A PIDC sheet: 30 deg polar and 90 deg azimuth steps, rows (zenith, azimuth, BSDF) from row 39.</summary>
    Private Shared Function Sheet(ByVal data As IEnumerable(Of Double())) As List(Of Tuple(Of Integer, Integer, Object))
        Dim cells As New List(Of Tuple(Of Integer, Integer, Object)) From {
            Tuple.Create(21, 1, CObj("30deg polar step")), Tuple.Create(25, 1, CObj("90deg azimuth step")), Tuple.Create(32, 1, CObj(data.Count() & ": samples"))}
        For c = 1 To 13
            ' Columns 1 to 4 get the four names; past them ElementAtOrDefault gives Nothing, so
            ' columns 5 to 13 read "x".
            cells.Add(Tuple.Create(37, c, CObj({"No", "ZenitScatter", "AzimutScatter", "BSDF(Abs)"}.ElementAtOrDefault(c - 1) & If(c > 4, "x", ""))))
        Next
        Dim r = 39
        For Each d In data
            ' Column 1 numbers the samples from 1, since row 39 gives 39 - 38.
            cells.AddRange({Tuple.Create(r, 1, CObj(r - 38)), Tuple.Create(r, 2, CObj(d(0))), Tuple.Create(r, 3, CObj(d(1))), Tuple.Create(r, 4, CObj(d(2)))})
            r += 1
        Next
        Return cells
    End Function

    <Fact>
    Public Sub PidcWorkbookPairGivesOneMirroredRay()
        ' Reflection sheet: value 10*zenith + azimuth/90; transmission sheet: one sample at the normal.
        Dim refl = From z In {0.0, 30, 60, 90} From a In {90.0, 180, 270, 360} Select New Double() {z, a, If(z = 0, 1, 10 * z + a / 90)}
        Dim path = IO.Path.Combine(BSDFRig.Dir(), "pidc.xlsx")
        ' Reflection and transmission sheets of one ray; the asserts find it at incidence 30.
        WriteXlsx(path, New List(Of KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))) From {
            New KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))("M_R_P0_L30_L", Sheet(refl)),
            New KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))("M_T_P0_L30_L", Sheet({New Double() {0, 0, 2}}))})
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, path, 8)
        Assert.Empty(BSDFRig.Messages)
        Dim s = gData_Origin.SphereData(30, 0)
        Assert.Equal({0.0, 90.0}, s.GetAzimuth())
        Dim pts = s.Slice(0.0).CtrlPntCollection.Cast(Of PointF).ToList()
        ' Azimuths are mirrored (360 - az): slice 0 runs from the 180 deg samples (left) to the 360 deg ones (right).
        Assert.Equal(New PointF(-90, 902), pts.First())
        ' Zenith 30 at azimuth 360: 300 + 4 = 304.
        Assert.Equal(New PointF(30, 304), pts.First(Function(p) p.X = 30))
        ' The normal is the mean of the four reflection and one transmission samples there.
        Assert.Equal(1.2F, pts.First(Function(p) p.X = 0).Y, 4)
    End Sub

    <Fact>
    Public Sub PidcSamplesAtAzimuthZeroFillTheZeroSlice()
        ' The same data with azimuth 0 in place of 360.
        Dim refl = From z In {0.0, 30, 60, 90} From a In {0.0, 90, 180, 270} Select New Double() {z, a, If(z = 0, 1, 10 * z + a / 90)}
        Dim path = IO.Path.Combine(BSDFRig.Dir(), "pidc0.xlsx")
        WriteXlsx(path, New List(Of KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))) From {
            New KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))("M_R_P0_L30_L", Sheet(refl)),
            New KeyValuePair(Of String, List(Of Tuple(Of Integer, Integer, Object)))("M_T_P0_L30_L", Sheet({New Double() {0, 0, 2}}))})
        BSDFRig.Open(App.Forms.frmMain.LoadToolStripMenuItem, path, 8)
        Assert.Empty(BSDFRig.Messages)
        ' Azimuth 0 mirrors to 360 deg, the column of 0 deg: the right half of slice 0.
        Dim pts = gData_Origin.SphereData(30, 0).Slice(0.0).CtrlPntCollection.Cast(Of PointF).ToList()
        ' Zenith 30 at azimuth 0: 300 + 0 = 300.
        Assert.Equal(New PointF(30, 300), pts.First(Function(p) p.X = 30))
    End Sub
End Class
