Imports Xunit
Imports clsCandelaOptimization
Imports MathTool

''' <summary>
''' Each test writes a temporary candela file built from the cosine lobe, imports it into
''' clsCandelaOptimization and deletes the file at once, so every later check reads data already
''' held in memory.
''' </summary>
Public Class CandelaOptimizationTests
  ' A lambertian lobe, 100 cos(theta) up to 90 degrees and dark beyond; its flux is 100 pi.
  Private Shared Function Lobe(ByVal theta As Double, Optional ByVal peak As Double = 100) As Double
    ' Theta is in degrees and converted to radians, so Lobe(60) is 100 × 0.5 = 50, and every theta
    ' past 90 gives 0.
    Return If(theta <= 90, peak * Math.Cos(theta * Math.PI / 180), 0)
  End Function

  ''' <summary>
  ''' Nineteen angles from 0 to 180 in steps of 10; every import and target in this class passes 19
  ''' along with them, and the rows from 100 on hold 0.
  ''' </summary>
  Private Shared ReadOnly Thetas As Double() = Enumerable.Range(0, 19).Select(Function(k) 10.0 * k).ToArray()

  ' Polar layout: marker and format lines, "Data generated at", a phi header, then rows of theta,
  ' one value per phi and a closing 0.
  Private Shared Function PolarFile(ByVal formatLine As String) As String
    Dim f = IO.Path.GetTempFileName()
    Dim phis = Enumerable.Range(0, 8).Select(Function(k) 45 * k)
    ' Each row repeats one value across all eight phi columns, 0 to 315, and "R" writes it so that
    ' it parses back to the same Double.
    Dim rows = Thetas.Select(Function(t) t & " " & String.Join(" ", phis.Select(Function(p) Lobe(t).ToString("R"))) & " 0")
    ' The format line sits between two markers, and the second marker is followed by the polar
    ' format line and a blank line, so an unrecognised first format line still leaves a polar
    ' header further down.
    IO.File.WriteAllLines(f, {"SollaTor", formatLine, "SollaTor", "Polar Candela Distribution", "", "Data generated at 12:00", String.Join(" ", phis)}.Concat(rows))
    Return f
  End Function

  Private Shared Function Target(ByVal phis As Double(), Optional ByVal peak As Double = 100) As Double(,)
    ' One row per entry of Thetas and one column per given phi, every column holding the same
    ' lobe, just as the imported data does not vary with phi.
    Dim t(18, phis.Length - 1) As Double
    For i = 0 To 18 : For j = 0 To phis.Length - 1 : t(i, j) = Lobe(Thetas(i), peak) : Next : Next
    Return t
  End Function

  <Fact>
  Public Sub ImportsAPolarCandelaFileAndIntegratesIt()
    ' An unknown format line after the first marker is skipped and the scan goes on.
    Dim f = PolarFile("Spherical Lumens")
    Dim c As New clsCandelaOptimization.clsCandelaOptimization
    c.ImportTPCandelaFile(f, 19, 6)
    IO.File.Delete(f)
    Assert.Equal(DataFormats.Polar_CandelaDistribution, c.GetDataFormat)
    ' Phi 120 lies between the file's columns at 90 and 135; all columns of a row are equal, so
    ' Lobe(40) is expected there.
    Assert.Equal(Lobe(40), c.Get_DataPntValue_Origin(40, 120), 6)
    Assert.InRange(c.Get_Integral_Origin(), 0.995 * 100 * Math.PI, 1.005 * 100 * Math.PI)
  End Sub

  <Fact>
  Public Sub ImportsARectangularCandelaFile()
    Dim f = IO.Path.GetTempFileName()
    Dim phis = Enumerable.Range(0, 8).Select(Function(k) 45 * k)
    ' Each column is scaled by 1 + phi/360, from 1 at phi 0 to 1.875 at phi 315, so phi 180 reads
    ' 1.5 × Lobe; this layout has no closing 0 and no blank line.
    Dim rows = Thetas.Select(Function(t) t & " " & String.Join(" ", phis.Select(Function(p) (Lobe(t) * (1 + p / 360)).ToString("R"))))
    IO.File.WriteAllLines(f, {"SollaTor", "Rectangular Candela Distribution", "Data generated at 12:00", String.Join(" ", phis)}.Concat(rows))
    Dim c As New clsCandelaOptimization.clsCandelaOptimization
    c.ImportTPCandelaFile(f, 19, 6)
    IO.File.Delete(f)
    Assert.Equal(DataFormats.Rectangular_CandelaDistribution, c.GetDataFormat)
    Assert.Equal(Lobe(40) * 1.5, c.Get_DataPntValue_Origin(40, 180), 6)
  End Sub

  <Fact>
  Public Sub ErrorAgainstTheTargetInEachMode()
    Dim f = PolarFile("Polar Candela Distribution")
    Dim c As New clsCandelaOptimization.clsCandelaOptimization
    c.ImportTPCandelaFile(f, 19, 6)
    IO.File.Delete(f)
    ' Read as theta, phi, value: the first target equals the imported Lobe(30), and the second is
    ' 2 above Lobe(60) = 50, so only the second differs.
    c.SpecifiedTargetPoints = New Collection From {New struVector(30, 60, Lobe(30)), New struVector(60, 240, Lobe(60) + 2)}
    Assert.Equal(4.0, c.GetErrorValue(ErrorTypes.SpecifiedPoints_Difference), 6)
    Dim full = {0.0, 60, 120, 180, 240, 300}, slice = {0.0, 90}
    Dim tableModes = {ErrorTypes.IntegratedValue_Difference, ErrorTypes.ThetaPhiTable_Difference, ErrorTypes.Normalized_Integral_Profile_Difference, ErrorTypes.Normalized_MaxValue_Profile_Difference}
    Dim sliceModes = {ErrorTypes.Normalized_Integral_SingleSlice_Difference, ErrorTypes.Normalized_MaxValue_SingleSlice_Difference, ErrorTypes.Normalized_MaxValue_SingleSlice_PearsonCorrelation}
    For Each mode In tableModes.Concat(sliceModes)
      Dim phis = If(sliceModes.Contains(mode), slice, full)
      c.Set_ThetaPhiTable_Target(Thetas, phis, Target(phis), 19, 6)
      Assert.Equal(0.0, c.GetErrorValue(mode), 6)
      ' A narrower lobe of the same peak differs in every mode.
      Dim narrow = Target(phis)
      ' Squaring and dividing by 100 keeps the peak of 100 at theta 0 but turns the 50 at theta 60
      ' into 25.
      For i = 0 To 18 : For j = 0 To phis.Length - 1 : narrow(i, j) = narrow(i, j) ^ 2 / 100 : Next : Next
      c.Set_ThetaPhiTable_Target(Thetas, phis, narrow, 19, 6)
      Assert.True(c.GetErrorValue(mode) > 0.000000001, mode.ToString())
    Next
  End Sub

  <Fact>
  Public Sub ASingleSliceErrorLeavesTheStoredTablesAsImported()
    Dim f = PolarFile("Polar Candela Distribution")
    Dim c As New clsCandelaOptimization.clsCandelaOptimization
    c.ImportTPCandelaFile(f, 19, 6)
    IO.File.Delete(f)
    c.Set_ThetaPhiTable_Target(Thetas, {0.0, 90}, Target({0.0, 90}), 19, 6)
    ' The single-slice error is taken first; the point read next lies at phi 180, outside the
    ' target's slice, and must still hold the imported value.
    Assert.Equal(0.0, c.GetErrorValue(ErrorTypes.Normalized_MaxValue_SingleSlice_Difference), 6)
    Assert.Equal(Lobe(40), c.Get_DataPntValue_Origin(40, 180), 6)
  End Sub

  <Fact>
  Public Sub AFileEndingBeforeItsDataDoesNotHangTheImport()
    ' Both files stop before their data is complete: the polar one right after its "Data generated
    ' at" line, the rectangular one after a header and one row while 19 thetas are requested.
    Dim polar = {"SollaTor", "Polar Candela Distribution", "Data generated at 12:00"}
    Dim rectangular = {"SollaTor", "Rectangular Candela Distribution", "0 45 90", "0 1 1 1"}
    For Each lines In {polar, rectangular}
      Dim f = IO.Path.GetTempFileName()
      IO.File.WriteAllLines(f, lines)
      Dim c As New clsCandelaOptimization.clsCandelaOptimization
      Dim t = Threading.Tasks.Task.Run(Sub() c.ImportTPCandelaFile(f, 19, 6))
      ' WaitAny returns 0 once the import task ends within 20 seconds and -1 on timeout; a task
      ' that ends by throwing also counts as ended.
      Assert.Equal(0, Threading.Tasks.Task.WaitAny({t}, 20000))
      IO.File.Delete(f)
    Next
  End Sub
End Class
