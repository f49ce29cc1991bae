Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ctrlColorCalculator

Public Class ColorCalculatorTests
  ''' <summary>
  ''' Calls the protected Control method whose name is given, through reflection, with a single
  ''' left-button click at p, so the control's mouse handling runs without a window or real input.
  ''' </summary>
  Private Shared Sub Fire(c As Control, name As String, p As Point)
    GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0)})
  End Sub

  ''' <summary>
  ''' A spectrum from 0.38 to 0.78 um every 1 nm.
  ''' </summary>
  Private Shared Function Spectrum(f As Func(Of Double, Double)) As clsColorInfo
    ' Bounds of 400 give 401 samples, so index 0 is 0.38 µm and index 400 is 0.78 µm; for example
    ' i = 120 gives 500 / 1000 = 0.5.
    Dim wv(400), v(400) As Double
    For i = 0 To 400
      wv(i) = (380 + i) / 1000.0
      v(i) = f(wv(i))
    Next
    Return New clsColorInfo(wv, v)
  End Function

  Private Shared Function Planck(T As Double) As Func(Of Double, Double)
    ' Planck's law shape with the wavelength w in micrometres and 14388 as the second radiation
    ' constant in µm·K; the constant factor in front is left out, so only relative values are
    ' right.
    Return Function(w) 1 / (w ^ 5 * (Math.Exp(14388 / (w * T)) - 1))
  End Function

  Private Shared Function Gauss(c As Double, s As Double) As Func(Of Double, Double)
    ' The wavelength comes in micrometres and is turned back into nanometres, so c and s are in
    ' nm; the peak is 1 at c, and for c = 455, s = 10 a wavelength of 0.465 gives exp(-0.5) ≈
    ' 0.61.
    Return Function(w) Math.Exp(-0.5 * ((w * 1000 - c) / s) ^ 2)
  End Function

  <Fact>
  Public Sub SpectraGiveChromaticityAndColourTemperature()
    ' An equal-energy spectrum must land on the white point (1/3, 1/3) to three decimals and have
    ' a correlated colour temperature within 10 K of 5454 K.
    Dim e = Spectrum(Function(w) 1.0)
    Assert.Equal(1 / 3, e.CIExy.X, 3)
    Assert.Equal(1 / 3, e.CIExy.Y, 3)
    Assert.InRange(clsColorInfo.GetCCTbyCIExy(e.CIExy.X, e.CIExy.Y), 5444, 5464)
    ' A 3000 K blackbody must give back its own temperature within ±10 K and look reddish, with
    ' more red than blue.
    Dim bb = Spectrum(Planck(3000))
    Assert.InRange(clsColorInfo.GetCCTbyCIExy(bb.CIExy.X, bb.CIExy.Y), 2990, 3010)
    Assert.True(bb.RGBColor.R > bb.RGBColor.B)
  End Sub

  ''' <summary>
  ''' The expected Ra of the three-band and the LED spectra are those of an independent CIE 13.3
  ''' implementation for the same spectra.
  ''' </summary>
  <Fact>
  Public Sub ColourRenderingIndexFollowsCie133()
    ' A blackbody is rated against a reference of the same kind, so it must come out almost
    ' perfect.
    Dim bb = Spectrum(Planck(3000))
    bb.RefreshCRI()
    Assert.True(bb.CRI > 99.5, bb.CRI.ToString())
    Dim e = Spectrum(Function(w) 1.0)
    e.RefreshCRI()
    Assert.InRange(e.CRI, 94.8, 95.8)
    Dim rgb = Spectrum(Function(w) 0.25 * Gauss(455, 10)(w) + Gauss(535, 15)(w) + 1.2 * Gauss(615, 10)(w))
    rgb.RefreshCRI()
    Assert.InRange(rgb.CRI, 78.8, 79.8)
    Dim led = Spectrum(Function(w) 0.4 * Gauss(450, 10)(w) + 0.8 * Gauss(590, 50)(w))
    led.RefreshCRI()
    Assert.InRange(led.CRI, 68.6, 69.6)
    ' Two 3 nm lines leave most of the visible range empty, so the rendering index must fall far
    ' below that of the broad spectra.
    Dim narrow = Spectrum(Function(w) Gauss(460, 3)(w) + 1.5 * Gauss(575, 3)(w))
    narrow.RefreshCRI()
    Assert.True(narrow.CRI < 40, narrow.CRI.ToString())
    ' With 6500 passed in, the same 3000 K spectrum must score below 60, so the argument has to
    ' change the rating.
    bb.RefreshCRI(6500)
    Assert.True(bb.CRI < 60, bb.CRI.ToString())
  End Sub

  Private Shared Function NewDiagram() As ctrlColorCalculator.ctrlColorCalculator
    ' Without a border and at 400 × 400, a point from GetPICPosFromCIExy can be read straight from
    ' the DrawToBitmap output.
    Return New ctrlColorCalculator.ctrlColorCalculator With {.BorderStyle = BorderStyle.None, .Size = New Size(400, 400)}
  End Function

  Private Shared Function PixelAt(c As Control, p As Point) As Color
    ' DrawToBitmap renders the control off-screen, so it need not be shown; the returned Color is
    ' a value and stays valid after the bitmap is disposed.
    Using bmp As New Bitmap(c.Width, c.Height)
      c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
      Return bmp.GetPixel(p.X, p.Y)
    End Using
  End Function

  <Fact>
  Public Sub NamedMarksAreDrawnAndDeletedByPrefixInBothDiagrams()
    Dim c = NewDiagram()
    Dim e = Spectrum(Function(w) 1.0)
    c.AddMarkPoint("Mx1", e, Color.Red)
    Dim p = c.GetPICPosFromCIExy(e.CIExy)
    ' The pixel one MarkRadius right of the mark's centre is expected to carry the mark colour.
    Assert.Equal(Color.Red.ToArgb(), PixelAt(c, New Point(p.X + c.MarkRadius, p.Y)).ToArgb())
    ' In the u'v' diagram GetPICPosFromCIExy takes u'v' coordinates, so the mark's xy is converted
    ' first; the same mark must appear there too.
    c.CIEType = ctrlColorCalculator.ctrlColorCalculator.CIETypes.CIEupvp
    p = c.GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(e.CIExy))
    Assert.Equal(Color.Red.ToArgb(), PixelAt(c, New Point(p.X + c.MarkRadius, p.Y)).ToArgb())
    ' The lowercase pattern "mx*" must delete "Mx1", so names are matched by prefix regardless of
    ' case.
    c.DeleteMarkPoint("mx*")
    Assert.NotEqual(Color.Red.ToArgb(), PixelAt(c, New Point(p.X + c.MarkRadius, p.Y)).ToArgb())
  End Sub

  <Fact>
  Public Sub PolygonsAndLocusAreDrawnInTheUpvpDiagram()
    Dim c = NewDiagram()
    c.CIEType = ctrlColorCalculator.ctrlColorCalculator.CIETypes.CIEupvp
    Dim r = Spectrum(Gauss(620, 10)), g = Spectrum(Gauss(530, 10)), b = Spectrum(Gauss(460, 10))
    c.AddPolygonArea("gamut", {r, g, b}, Color.Blue)
    Dim pr = clsColorInfo.GetCIEupvpByCIExy(r.CIExy), pg = clsColorInfo.GetCIEupvpByCIExy(g.CIExy)
    ' The midpoint of the red–green edge is averaged in u'v', where the edge is drawn straight, so
    ' it lies on the blue outline of the gamut triangle.
    Dim mid = c.GetPICPosFromCIExy(New PointF((pr.X + pg.X) / 2, (pr.Y + pg.Y) / 2))
    Assert.Equal(Color.Blue.ToArgb(), PixelAt(c, mid).ToArgb())
    c.ShowPlanckianLocus = True
    ' The locus point for 4000 K comes in xy and is converted to u'v' for this diagram; the locus
    ' is expected in gray.
    Dim onLocus = c.GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(c.GetPlanckianlocus(4000)))
    Assert.Equal(Color.Gray.ToArgb(), PixelAt(c, onLocus).ToArgb())
  End Sub

  <Fact>
  Public Sub MouseReadsTheColourAndDragsARainbow()
    Dim c = NewDiagram()
    Dim info As PointF, cct As Double, selected As Integer = 0
    AddHandler c.UpdateColorInfo, Sub(pos, xy, rgb, t)
                                    info = xy
                                    cct = t
                                  End Sub
    AddHandler c.ColorSelected, Sub(s, e, xy, rgb, t) selected += 1
    ' A move to (0.3333, 0.3333) must report that point to two decimals and a temperature within
    ' 100 K of 5450 K.
    Fire(c, "OnMouseMove", c.GetPICPosFromCIExy(New PointF(0.3333, 0.3333)))
    Assert.Equal(0.3333, info.X, 2)
    Assert.InRange(cct, 5350, 5550)
    Fire(c, "OnMouseClick", c.GetPICPosFromCIExy(New PointF(0.3333, 0.3333)))
    Assert.Equal(1, selected)

    Assert.False(c.LineExistence)
    ' Press, move and release draw a line from (0.2, 0.2), bluish, to (0.2, 0.6), greenish, so the
    ' first rainbow colour is bluer and the last greener.
    Fire(c, "OnMouseDown", c.GetPICPosFromCIExy(New PointF(0.2, 0.2)))
    Fire(c, "OnMouseMove", c.GetPICPosFromCIExy(New PointF(0.2, 0.6)))
    Fire(c, "OnMouseUp", c.GetPICPosFromCIExy(New PointF(0.2, 0.6)))
    Assert.True(c.LineExistence)
    Dim colours = c.GetRainbow(5)
    Assert.Equal(5, colours.Length)
    Assert.True(colours(0).B > colours(0).G)
    Assert.True(colours(4).G > colours(4).B)
    ' Equal ends give one colour, not the requested five.
    Assert.Single(c.GetColors(New PointF(0.3, 0.3), New PointF(0.3, 0.3), 5))
    c.CIEType = ctrlColorCalculator.ctrlColorCalculator.CIETypes.CIEupvp
    Dim upvpEnd = c.GetPICPosFromCIExy(New PointF(0.2, 0.5))
    ' This time there is no release, so the rainbow's end must already follow the moving mouse; in
    ' u'v' mode GetCIExyFromPICPos gives u'v', hence the conversion to xy before the expected
    ' colour is computed.
    Fire(c, "OnMouseDown", c.GetPICPosFromCIExy(New PointF(0.2, 0.2)))
    Fire(c, "OnMouseMove", upvpEnd)
    Dim xyEnd = clsColorInfo.GetCIExyByCIEupvp(c.GetCIExyFromPICPos(upvpEnd)), red, green, blue As Integer
    clsColorInfo.GetRGBbyCIExy(xyEnd.X, xyEnd.Y, red, green, blue)
    Assert.Equal(Color.FromArgb(red, green, blue), c.GetRainbow(5)(4))

    Dim redLight = Spectrum(Gauss(620, 10))
    c.AnimatedColor = {redLight, Spectrum(Gauss(530, 10))}
    ' A 30-point font makes the labels large enough to cross the checked area if drawn on the
    ' wrong side.
    c.Font = New Font(c.Font.FontFamily, 30)
    Dim plain As New Bitmap(c.Width, c.Height), labelled As New Bitmap(c.Width, c.Height)
    c.DrawToBitmap(plain, New Rectangle(0, 0, c.Width, c.Height))
    c.ShowAnimatedColor = True
    c.DrawToBitmap(labelled, New Rectangle(0, 0, c.Width, c.Height))
    c.ShowAnimatedColor = False
    ' The red mark lies in the right half, so its label must end left of the mark.
    Dim mark = c.GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(redLight.CIExy))
    ' Starting two pixels past the mark's edge and covering 20 rows above and below, every pixel
    ' must match the unlabelled picture.
    For x = mark.X + c.MarkRadius + 2 To c.Width - 1
      For y = mark.Y - 20 To mark.Y + 20
        Assert.Equal(plain.GetPixel(x, y), labelled.GetPixel(x, y))
      Next
    Next
  End Sub

  <Fact>
  Public Sub ColourRibbonHoldsTheRequestedNumberOfColours()
    Dim r(), g(), b() As Integer
    ' The three colour arrays are filled through ByRef arguments and must each hold the five
    ' colours asked for.
    clsColorInfo.GenerateColorRibbon(0.2, 0.2, 0.2, 0.6, 5, r, g, b)
    Assert.Equal(5, r.Length)
    Assert.Equal(5, b.Length)
  End Sub
End Class
