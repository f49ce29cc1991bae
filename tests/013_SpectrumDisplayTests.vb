Imports System.Drawing
Imports Xunit
Imports ctrlSpectrumDisplay

Public Class SpectrumDisplayTests
  <Fact>
  Public Sub PlotsASpectrumSetUpAsTheDesignerDoes()
    Dim c As New ctrlSpectrumDisplay.ctrlSpectrumDisplay
    ' The properties are set in the order the designer writes them.
    c.DisplaySamplingBarOrNot = True
    c.MaxIntensity = 1.1
    c.MaxWavelength = 0.85
    c.MinIntensity = 0.0
    c.MinWavelength = 0.3
    c.Size = New Size(218, 168)
    c.AddData(New PointF(0.547, 1.0))
    Using bmp As New Bitmap(218, 168)
      c.DrawToBitmap(bmp, New Rectangle(0, 0, 218, 168))
      Dim red As Integer = 0
      For y = 0 To 167
        ' Worked example: 218 × (0.15 + 0.78 × 0.247/0.55) ≈ 109, the column checked for strongly
        ' red pixels.
        Dim p = bmp.GetPixel(CInt(218 * (0.15 + 0.78 * (0.547 - 0.3) / 0.55)), y)
        If p.R > 200 AndAlso p.G < 60 Then red += 1
      Next
      ' More than 50 of the 168 rows in that column must be red.
      Assert.True(red > 50, "sampling bar drawn: " & red)
    End Using
  End Sub

  <Fact>
  Public Sub DataIsKeptSortedReplacedDeletedAndTheRangeFollowsIt()
    Dim c As New ctrlSpectrumDisplay.ctrlSpectrumDisplay
    c.AddData(New PointF(0.6, 0.5))
    c.AddData(New PointF(0.4, 0.2))
    ' Points stay sorted by wavelength. From the array, (0.4,0.9) is dropped because 0.4 is
    ' already present.
    c.AddData(New PointF() {New PointF(0.9, 0.1), New PointF(0.5, 0.3), New PointF(0.4, 0.9)})
    ' A single point with an existing wavelength replaces it, so (0.6,0.5) becomes (0.6,0.7).
    c.AddData(New PointF(0.6, 0.7))
    Assert.Equal(New PointF() {New PointF(0.4, 0.2), New PointF(0.5, 0.3), New PointF(0.6, 0.7), New PointF(0.9, 0.1)}, c.GetAllData())
    ' The wavelength range widens to cover the data.
    Assert.Equal(0.95, c.MaxWavelength, 5)
    Assert.Equal(0.3, c.MinWavelength, 5)
    ' DeleteData takes a wavelength; the range then shrinks with the data.
    c.DeleteData(0.9)
    Assert.Equal(0.85, c.MaxWavelength, 5)
    Assert.Equal(3, c.GetAllData().Length)
    c.ClearData()
    ' After ClearData, GetAllData gives Nothing, not an empty array.
    Assert.Null(c.GetAllData())
  End Sub

  <Fact>
  Public Sub AnEmptyArrayAddsNothing()
    Dim c As New ctrlSpectrumDisplay.ctrlSpectrumDisplay
    c.AddData(New PointF() {})
    ' An empty array leaves the data Nothing as well.
    Assert.Null(c.GetAllData())
  End Sub
End Class
