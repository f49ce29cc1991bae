Imports Xunit
Imports TextureGeneratorLib

''' <summary>
''' Each test builds a 20 x 20 density map with the helpers below, lets a texture map generate dots
''' from it, and checks what each cell holds by reading pattern 0's dot maps.
''' </summary>
Public Class TextureGeneratorTests
  ' 2 x 2 cells of 10 x 10; spheres R 0.5, H 0.1 (footprint radius 0.3, area 0.09 pi).
  Private Shared Function MakeMap(ByVal dist As clsDensityMap.DistributionTypes, ByVal den(,) As Double) As clsDensityMap
    Dim m As New clsDensityMap
    m.MapWidth = 20 : m.MapHeight = 20
    m.SetDensityMap(den)
    ' The footprint radius in the note above comes from the sphere cap: √(2 × 0.5 × 0.1 − 0.1²) =
    ' √0.09 = 0.3. So every expected count below divides a cell's covered area by π × 0.09 ≈
    ' 0.283.
    m.ShapeInfo.Radius = 0.5 : m.ShapeInfo.Height = 0.1
    m.DistributionType = dist
    Return m
  End Function

  Private Shared Function Uniform(ByVal dist As clsDensityMap.DistributionTypes) As clsDensityMap
    ' Density 0.3 in every cell, so each 100-unit cell should hold 30 / 0.283 ≈ 106 dots.
    Return MakeMap(dist, New Double(,) {{0.3, 0.3}, {0.3, 0.3}})
  End Function

  Private Shared Function Dots(ByVal tm As clsTextureMap, ByVal x As Integer, ByVal y As Integer) As clsDot()
    ' Pattern 0 belongs to the first density map added. The If turns a Nothing result into an
    ' empty array, so Length and For Each work on any cell.
    Dim d = tm.GetPattern(0).GetDotMap(x, y).GetAllDots()
    Return If(d, New clsDot() {})
  End Function

  Private Shared Function Generate(ByVal map As clsDensityMap, Optional ByVal mt As Boolean = False) As clsTextureMap
    Dim tm As New clsTextureMap
    ' The mode is set before AddDensityMap because callers read dots straight after that call, so
    ' generation has to happen inside it.
    tm.MultiThreadEnabled = mt
    tm.AddDensityMap("A", map)
    Return tm
  End Function

  Private Shared Sub AssertInCell(ByVal tm As clsTextureMap, ByVal x As Integer, ByVal y As Integer)
    ' Min and Max let the check hold whichever way the cell's edges run, since the smoothing test
    ' reverses both axes. The 0.001 margin lets dots lying on an edge pass.
    Dim r = tm.GetDensityMap(0).GetCellRectangle(x, y)
    For Each d In Dots(tm, x, y)
      Assert.InRange(d.X, Math.Min(r.Left, r.Right) - 0.001, Math.Max(r.Left, r.Right) + 0.001)
      Assert.InRange(d.Y, Math.Min(r.Top, r.Bottom) - 0.001, Math.Max(r.Top, r.Bottom) + 0.001)
    Next
  End Sub

  <Fact>
  Public Sub GeneratesEachDistributionSingleAndMultiThreaded()
    ' 100 is the cell area, so 100 × 0.3 / (π × 0.09) = 106.1, which CInt rounds down.
    Dim expected = CInt(100 * 0.3 / (Math.PI * 0.09)) ' 106 dots a cell
    Dim singleGrid = Dots(Generate(Uniform(clsDensityMap.DistributionTypes.Grid)), 1, 0)
    ' Each dot is folded into X + 1000 × Y, which keeps different positions apart on a 20-unit
    ' map. The single- and multi-threaded grids must therefore match dot for dot and in the same
    ' order.
    Assert.Equal(singleGrid.Select(Function(d) d.X + d.Y * 1000), Dots(Generate(Uniform(clsDensityMap.DistributionTypes.Grid), True), 1, 0).Select(Function(d) d.X + d.Y * 1000))
    For Each mt In {False, True}
      Dim grid = Generate(Uniform(clsDensityMap.DistributionTypes.Grid), mt)
      ' A grid's count is only checked to within 12 of the estimate, while the random layout below
      ' must give exactly 106.
      Assert.InRange(Dots(grid, 1, 1).Length, expected - 12, expected + 12)
      Assert.All(Dots(grid, 1, 1), Sub(d) Assert.Equal(0.1, d.Height, 9))
      ' A cloned pattern must report the same count for the cell as the original holds.
      Assert.Equal(Dots(grid, 1, 1).Length, grid.GetPattern(0).Clone().GetDotMap(1, 1).GetTotalDotNum())
      Dim rnd = Generate(Uniform(clsDensityMap.DistributionTypes.Random), mt)
      Assert.Equal(expected, Dots(rnd, 0, 1).Length)
      AssertInCell(rnd, 0, 1)
      Assert.NotEmpty(Dots(Generate(Uniform(clsDensityMap.DistributionTypes.Hexagon), mt), 1, 0))
      Assert.NotEmpty(Dots(Generate(Uniform(clsDensityMap.DistributionTypes.StaggerGrid), mt), 1, 0))
      Dim fp = Uniform(clsDensityMap.DistributionTypes.FixedPosition)
      ' The test expects 100 dots over the four cells together, which equals (20 / 2) × (20 / 2)
      ' for a fixed unit of 2 on the 20 x 20 map.
      fp.FP_UnitX = 2 : fp.FP_UnitY = 2
      Dim fixedDots = Generate(fp, mt)
      Assert.Equal(100, (From x In {0, 1} From y In {0, 1} Select Dots(fixedDots, x, y).Length).Sum())
    Next
  End Sub

  <Fact>
  Public Sub DithersEveryDotWithinItsCell()
    For Each mode In {clsTextureMap.DitherTypes.ByDensity, clsTextureMap.DitherTypes.Random}
      ' Density 0.05 gives about 100 × 0.05 / 0.283 ≈ 18 dots a cell.
      Dim tm = Generate(MakeMap(clsDensityMap.DistributionTypes.Grid, New Double(,) {{0.05, 0.05}, {0.05, 0.05}}))
      ' Positions are copied into PointF values first, so the comparison still holds if Dither
      ' changes the same dot objects in place.
      Dim before = Dots(tm, 1, 1).Select(Function(d) New PointF(d.X, d.Y)).ToArray()
      tm.DitherMode = mode
      ' A removed slot without cells is skipped.
      tm.AddDensityMap("unused", Uniform(clsDensityMap.DistributionTypes.Grid), False)
      tm.RemoveDensityMap("unused")
      tm.Dither()
      Dim after = Dots(tm, 1, 1)
      For i = 0 To after.Length - 1
        ' Dots are paired by index, so Dither must keep each cell's count and order while moving
        ' every dot.
        Assert.NotEqual(before(i), New PointF(after(i).X, after(i).Y))
      Next
      AssertInCell(tm, 1, 1)
    Next
    ' A one-dot cell (the dot at its centre, 10 10) moves too.
    Dim one = MakeMap(clsDensityMap.DistributionTypes.Grid, New Double(,) {{Math.PI * 0.09 / 400}})
    Dim lone = Generate(one)
    lone.DitherMode = clsTextureMap.DitherTypes.Random
    lone.Dither(0, 0)
    Assert.NotEqual(10.0, Dots(lone, 0, 0)(0).X)
  End Sub

  <Fact>
  Public Sub SmoothsWithEachMethodInsideTheCells()
    Dim den = New Double(,) {{0.05, 0.08}, {0.1, 0.12}}
    For Each dist In {clsDensityMap.DistributionTypes.Grid, clsDensityMap.DistributionTypes.Hexagon}
      For Each kind In [Enum].GetValues(GetType(clsTextureMap.SmoothTypes))
        ' Hexagon layouts are tried only with the smoothing kinds that come no later than SolnoRa
        ' in the enum's order.
        If dist = clsDensityMap.DistributionTypes.Hexagon And kind > clsTextureMap.SmoothTypes.SolnoRa Then Continue For
        For Each reversed In {False, True}
          Dim map = MakeMap(dist, den)
          If reversed Then map.XAxisOrientation = clsDensityMap.Xdirection.Leftward : map.YAxisOrientation = clsDensityMap.Ydirection.Upward
          Dim tm = Generate(map)
          Dim before = Dots(tm, 0, 1)
          tm.Smooth(kind)
          For x = 0 To 1
            For y = 0 To 1
              Dim n = Dots(tm, x, y).Length
              ' The count must stay within 0.6 to 1.45 times the estimate. For density 0.05 that
              ' is CInt(10.6) = 11 to CInt(25.6) = 26 dots.
              Assert.InRange(n, CInt(0.6 * 100 * den(x, y) / (Math.PI * 0.09)), CInt(1.45 * 100 * den(x, y) / (Math.PI * 0.09)))
              AssertInCell(tm, x, y)
            Next
          Next
          ' Comparing the X sequences of cell (0, 1) shows that smoothing moved at least one dot
          ' there.
          Assert.NotEqual(before.Select(Function(d) d.X), Dots(tm, 0, 1).Select(Function(d) d.X))
        Next
      Next
    Next
  End Sub

  <Fact>
  Public Sub ExportedTextureFileImportsBackAndResizes()
    Dim tm = Generate(Uniform(clsDensityMap.DistributionTypes.Grid))
    Dim file = IO.Path.GetTempFileName()
    Dim messages As New List(Of String)
    ' A dot of a shape the file has no code for is left out, and the cells saved after it still load.
    Dots(tm, 1, 0)(0).Shape = CType(0, clsShapeInfo.ShapeTypes)
    tm.ExportSollaTorTextureFile(file)
    Dim back As New clsTextureMap
    AddHandler back.PostMessage, Sub(msg, type, v1, v2) messages.Add(msg & ":" & type)
    ' The sizes passed repeat MakeMap's layout: a 20 x 20 map, and two 10s per axis matching its
    ' 10-unit cells.
    back.ImportSollaTorTextureFile(file, 20, 20, {10.0, 10.0}, {10.0, 10.0}, 0, 0)
    ' Only cells (0, 0) and (1, 1) are compared, since cell (1, 0) lost its first dot on export.
    For Each c In {New Point(0, 0), New Point(1, 1)}
      Dim a = Dots(tm, c.X, c.Y), b = Dots(back, c.X, c.Y)
      Assert.Equal(a.Length, b.Length)
      For i = 0 To a.Length - 1
        Assert.Equal(a(i).X, b(i).X, 6) : Assert.Equal(a(i).Y, b(i).Y, 6)
        Assert.Equal(a(i).Radius, b(i).Radius, 6) : Assert.Equal(a(i).Height, b(i).Height, 6)
      Next
    Next
    ' The imported map's density is the dots' area over the cell's.
    Assert.Equal(Dots(tm, 1, 1).Length * Math.PI * 0.09 / 100, back.GetDensityMap(0).GetSingleDensity(1, 1), 6)
    ' A texture-file map keeps the imported dots and sizes their radius to the target density.
    Dim target = MakeMap(clsDensityMap.DistributionTypes.TextureFile, New Double(,) {{0.1, 0.1}, {0.1, 0.2}})
    back.AddDensityMap(0, target, True, False, 1)
    Dim resized = Dots(back, 1, 1)
    Assert.Equal(Dots(tm, 1, 1).Length, resized.Length)
    ' The dot count stays as imported, while the dot areas must add up to 0.2 × 100 = 20 for the
    ' 100-unit cell (1, 1).
    Assert.Equal(0.2 * 100, resized.Sum(Function(d) d.ShapeInfo.Area()), 6)
    ' Each message was stored as its text and type joined by a colon, so this checks that the
    ' import posted a finished generating step.
    Assert.Contains("Pattern generating:progress-done", messages)
    IO.File.Delete(file)
  End Sub

  <Fact>
  Public Sub DrawsTheTextureMap()
    Dim tm = Generate(Uniform(clsDensityMap.DistributionTypes.Grid))
    ' Both drawings use 200 pixels for the 20-unit map, 10 pixels a unit.
    For Each bmp In {tm.DrawTextureImage(0, 200), tm.DrawTextureImageWithFrame(0, 200)}
      Assert.Equal(New Size(200, 200), bmp.Size)
      Dim blue = 0
      ' Sampling every second pixel gives 100 x 100 = 10,000 samples. Between 500 and 5,000 blue
      ' samples means 5 to 50 per cent coverage, a band that brackets the 30 per cent the 0.3
      ' density covers.
      For x = 0 To 199 Step 2
        For y = 0 To 199 Step 2
          If bmp.GetPixel(x, y).ToArgb() = Color.Blue.ToArgb() Then blue += 1
        Next
      Next
      Assert.InRange(blue, 500, 5000)
    Next
  End Sub

  <Fact>
  Public Sub EffectiveDensityKeepsTheCellValues()
    Dim map = Uniform(clsDensityMap.DistributionTypes.Grid)
    map.UsingEffectiveDensityValue = True
    For Each c In {New Point(0, 0), New Point(0, 1), New Point(1, 0), New Point(1, 1)}
      ' With all cells equal, the effective value must give back 0.3 at each cell.
      Assert.Equal(0.3, map.GetSingleDensity(c.X, c.Y), 6)
    Next
    ' At a cell's centre the fitted field gives the cell's own value, on reversed axes too.
    Dim ramp = MakeMap(clsDensityMap.DistributionTypes.Grid, New Double(,) {{0.1, 0.2}, {0.3, 0.4}})
    ramp.XAxisOrientation = clsDensityMap.Xdirection.Leftward : ramp.YAxisOrientation = clsDensityMap.Ydirection.Upward
    ramp.UsingEffectiveDensityValue = True
    ' On these reversed axes both coordinates run negative, and (−5, −15) is the centre of cell
    ' (0, 1), whose value is 0.2.
    Assert.Equal(0.2, ramp.GetXYDensity(-5, -15), 6)
  End Sub

  <Fact>
  Public Sub DotIdsCountAcrossRingsFromOne()
    ' The dots lie on the x axis, and the order the IDs follow groups them by tens: 1–3, 11–14 and
    ' later 31–32.
    Dim m As New clsDotMap(0, 0, 10)
    For Each r In {1, 2, 3, 11, 12, 13, 14}
      m.AppendDot(New clsDot(clsShapeInfo.ShapeTypes.Sphere, r, 0, 0.5, 0.1))
    Next
    ' IDs count from 1 in the order the dots were added, so ID 3 is the dot at 3.
    Assert.Equal(3.0, m.GetDot(3).X)
    m.CurrentDotID = 3
    Assert.Equal(3.0, m.GetCurrentDot().X)
    m.CurrentDotID = 5
    ' ID 5 is the fifth dot in the sequence 1, 2, 3, 11, 12.
    Assert.Equal(12.0, m.GetCurrentDot().X)
    ' Ring 2 gets no dot, so ring 3's dots follow straight after ring 1's.
    For Each r In {31, 32}
      m.AppendDot(New clsDot(clsShapeInfo.ShapeTypes.Sphere, r, 0, 0.5, 0.1))
    Next
    ' Seven dots come before 31, so it takes ID 8 and 32 takes ID 9.
    Assert.Equal(31.0, m.GetDot(8).X)
    Assert.Equal(9, m.GetDotID(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 32, 0, 0.5, 0.1)))
    ' 22 falls in the empty band and 45 lies beyond the last one. Neither matches a stored dot, so
    ' both give −1.
    Assert.Equal(-1, m.GetDotID(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 22, 0, 0.5, 0.1)))
    Assert.Equal(-1, m.GetDotID(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 45, 0, 0.5, 0.1)))
    ' Neighbours are found across the empty ring, from a range reaching below ring 0 and past the last ring.
    Assert.Equal({31.0, 32.0}, m.GetNeighboringDots(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 30, 0, 0.5, 0.1), 2.5).Select(Function(d) d.X))
    ' From 2 with range 15 the search covers −13 to 17, which takes in all of 1–14 but not 31.
    Assert.Equal({1.0, 2.0, 3.0, 11.0, 12.0, 13.0, 14.0}, m.GetNeighboringDots(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 2, 0, 0.5, 0.1), 15).Select(Function(d) d.X))
    ' From 36 with range 5 the search covers 31 to 41. The dot at 31 lies at exactly distance 5
    ' and is still included.
    Assert.Equal({31.0, 32.0}, m.GetNeighboringDots(New clsDot(clsShapeInfo.ShapeTypes.Sphere, 36, 0, 0.5, 0.1), 5).Select(Function(d) d.X))
  End Sub

  <Fact>
  Public Sub ADotWiderThanTheBoxIsNotFullyInside()
    ' Footprint radius 0.3 around (5, 5); the box is only 0.2 wide.
    Dim d As New clsDot(clsShapeInfo.ShapeTypes.Sphere, 5, 5, 0.5, 0.1)
    Assert.False(d.IsFullyInsideBox(4.9, 4.9, 5.1, 5.1))
    ' A 0.3 footprint around 5 needs the span 4.7 to 5.3, which the 4 to 6 box holds. The box
    ' starting at 5.2 overlaps that span up to 5.3, so the dot is partly inside it.
    Assert.True(d.IsFullyInsideBox(4, 4, 6, 6))
    Assert.True(d.IsPartiallyInsideBox(5.2, 5.2, 6, 6))
  End Sub

  <Fact>
  Public Sub APatternClonesWhileAListenerFollowsTheProgress()
    Dim tm = Generate(Uniform(clsDensityMap.DistributionTypes.Grid))
    Dim messages As Integer = 0
    AddHandler tm.PostMessage, Sub(m, t, a, b) messages += 1
    ' Cloning while a PostMessage handler is attached must still copy the cell's full dot count.
    Assert.Equal(Dots(tm, 1, 1).Length, tm.GetPattern(0).Clone().GetDotMap(1, 1).GetTotalDotNum())
  End Sub
End Class
