Imports Xunit
Imports mapcalculate
Imports MathTool

Public Class MapCalculateTests
  ' 20 x 20 map, 10 x 10 cells of 2 mm, centred on the origin in z = 0; cell (i, j) holds
  ' (1 + i) * (10 - j), so columns rise to the right and rows rise toward the bottom edge's opposite.
  Private Shared Function Irr(ByVal i As Integer, ByVal j As Integer) As Double
    Return (1 + i) * (10 - j)
  End Function

  Private Shared Function WriteMap(ByVal kind As String, ByVal extra As String, ByVal cell As Func(Of Integer, Integer, String)) As String
    Dim f = IO.Path.GetTempFileName()
    Dim rows = From j In Enumerable.Range(0, 10) Select String.Join(vbTab, Enumerable.Range(0, 10).Select(Function(i) cell(i, j)))
    IO.File.WriteAllText(f, String.Join(vbCrLf, {"SollaTor release: 7 0 2", kind & " for C:\models\lamp.opt", "Map of the projected plane",
      "Top left: (-10,10,0)", "Top right: (10,10,0)", "Bottom left: (-10,-10,0)", "Bottom right: (10,-10,0)",
      "Total rays: 5000", "Min:?1?Max:?100?Ave:?30.25", "Total Flux: 0.0121 W", "Data smoothing is on", "The map grid size is 10",
      "Map count: 1", extra, "Data cells are 2 mm square", "(values follow)"}.Concat(rows)) & vbCrLf)
    Return f
  End Function

  Private Shared Function Rect(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As struPoint()
    Return {New struPoint(x0, y0), New struPoint(x1, y0), New struPoint(x1, y1), New struPoint(x0, y1)}
  End Function

  <Fact>
  Public Sub LoadsAnIrradianceMapAndComputesRegions()
    Dim f = WriteMap("Irradiance Map Data", "", Function(i, j) Irr(i, j).ToString())
    Dim m As New clsMapcalculate(f)
    IO.File.Delete(f)
    Assert.Equal(clsMapcalculate.MapTypes.IrradianceMap, m.MapType)
    Assert.Equal(10, m.GridSize) : Assert.Equal(100.0, m.FiledMaxValue) : Assert.Equal(0.0121, m.FiledTotalFlux)
    Assert.Equal("C:\models\lamp.opt", m.ModelPath) : Assert.Equal(20.0, m.MapWidth)
    Assert.Equal(Irr(3, 7), m.GetRelativeXYIrradianceData(7, 15))
    m.StartCal()
    Assert.Equal(400.0, m.Area, 6) : Assert.Equal(1.0, m.MinValue * 250000, 6) : Assert.Equal(3025 * 0.000004, m.TotalFlux, 9)
    ' Left half of the map, first as a relative polygon, then as 3-D points on the map plane.
    m.StartCalRelPolygon(Rect(0, 0, 10, 20))
    Assert.Equal(200.0, m.Area, 6) : Assert.Equal(825 * 0.000004, m.TotalFlux, 9)
    m.Resolution = 4
    m.StartCal({New struVector(-10, 10, 0), New struVector(0, 10, 0), New struVector(0, -10, 0), New struVector(-10, -10, 0)})
    Assert.Equal(200.0, m.Area, 6) : Assert.Equal(825 * 0.000004, m.TotalFlux, 9)
    ' A file that ends before its projected plane or before its data cells line is refused.
    For Each keep As Integer In {2, 8}
      Dim cut = WriteMap("Irradiance Map Data", "", Function(i, j) "1")
      IO.File.WriteAllLines(cut, IO.File.ReadAllLines(cut).Take(keep))
      Assert.ThrowsAny(Of Exception)(Function() New clsMapcalculate(cut))
      IO.File.Delete(cut)
    Next
  End Sub

  <Fact>
  Public Sub AveragesCieColoursInARegion()
    Dim colour = Function(i As Integer, j As Integer) If(i < 5, "(0.3,0.3)", "(0.5,0.4)")
    Dim xyFile = WriteMap("CIE Color Map Data", "CIE data is in xy coordinates", colour)
    Dim uvFile = WriteMap("CIE Color Map Data", "CIE data is in u'v' coordinates", colour)
    Dim xy As New clsMapcalculate(xyFile), uv As New clsMapcalculate(uvFile)
    IO.File.Delete(xyFile) : IO.File.Delete(uvFile)
    Assert.Equal(clsMapcalculate.MapTypes.CIEuv, uv.MapType)
    xy.StartCal()
    Assert.Equal(0.4, xy.AveragedCIExy.X, 6) : Assert.Equal(0.35, xy.AveragedCIExy.Y, 6) : Assert.Equal(400.0, xy.Area, 6)
    uv.StartCalRelPolygon(Rect(0, 0, 10, 20))
    Assert.Equal(0.3, uv.AveragedCIEuv.X, 6) : Assert.Equal(0.3, uv.AveragedCIEuv.Y, 6) : Assert.Equal(200.0, uv.Area, 6)
  End Sub

  ' Horizontal profile along row 3 (y = 3) and vertical profile along column 4 (x = -1), sampled
  ' at ratios 0, 0.1 .. 0.9 from the left or from the bottom; "shape" gives the value at sample k.
  ' Automatic places the profile in map units normalised to -0.5 .. 0.5 from the bottom left.
  Private Shared Function Compare(ByVal mode As ProfileCompareModes, ByVal view As ViewModes, ByVal shape As Func(Of Integer, Double), Optional ByVal factor As Double = 1) As Double
    Dim data(9, 9) As Double
    For i = 0 To 9 : For j = 0 To 9 : data(i, j) = Irr(i, j) : Next : Next
    Dim m As New clsMapcalculate(20, 20, data)
    Dim p As New Profile(9)
    Dim auto = mode = ProfileCompareModes.Automatic
    p.SetValue(If(auto, -0.05, -1), If(auto, 0.15, 3), view, Enumerable.Range(0, 10).Select(Function(k) k / 10).ToArray(), Enumerable.Range(0, 10).Select(shape).ToArray())
    m.AddTargetProfiles(p)
    m.CompareMode = mode : m.CompareFactor = factor
    m.Clone().ProfilesCompare()
    m.ProfilesCompare()
    Return m.ErrValue
  End Function

  <Fact>
  Public Sub ComparesProfilesInEveryMode()
    ' Along row 3 the map is 7 * (1 + k); along column 4, from the bottom up, 5 * (1 + k). The last
    ' sample only closes the profile, so 9 cells are compared.
    Assert.Equal(0.0, Compare(ProfileCompareModes.FixedScaling, ViewModes.Horizontal, Function(k) 1 + k, 7), 9)
    Assert.Equal(0.0, Compare(ProfileCompareModes.FixedScaling, ViewModes.Vertical, Function(k) 1 + k, 5), 9)
    Assert.Equal(Math.Sqrt(285.0), Compare(ProfileCompareModes.FixedScaling, ViewModes.Vertical, Function(k) 1 + k, 4), 9)
    For Each mode In {ProfileCompareModes.MaxValue, ProfileCompareModes.MinValue, ProfileCompareModes.CentralValue, ProfileCompareModes.TotalArea, ProfileCompareModes.Automatic}
      For Each view In {ViewModes.Horizontal, ViewModes.Vertical}
        Assert.Equal(0.0, Compare(mode, view, Function(k) 2 + 2 * k), 6)
        Assert.True(Compare(mode, view, Function(k) 10 - k) > 1)
      Next
    Next
  End Sub

  <Fact>
  Public Sub AProfileWithoutSamplesClones()
    Dim p(1) As Profile
    p(0).X = 2
    Assert.Equal(2.0, p(0).Clone().X)
  End Sub
End Class
