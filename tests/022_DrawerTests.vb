Imports Xunit
Imports IrradianceMapDrawer

Public Class IrradianceDrawerTests
  ''' <summary>A drawer set up the way 024's result viewer sets it.</summary>
  Private Shared Function NewDrawer(ByVal sizeMode As SizeType) As Drawer
    ' Scale X runs from -10 over a length of 20, and scale Y from 100 over a length of 200;
    ' ProfilesFollowZoom and SavedTextOpensWithItsScaleAndValues check their values against these
    ' four numbers.
    Dim d As New Drawer With {.Size = New Size(258, 176), .SizeMode = sizeMode, .MapColorMode = MapColorType.Rainbow_Black,
      .MouseActiont = MouseActionType.CatchProfile, .ReferenceLineNumX = 3, .ReferenceLineNumY = 3,
      .ScaleFormat = "0.00E+00", .SavedFileFormat = "0.000E+00", .ShowReferenceLineOrNot = True,
      .ShowScaleLabelOrNot = False, ._ZoomInterval = 1, ._RightClickSaveFile = True, ._RightClickOpenFile = True,
      ._ScaleStartX = -10, ._ScaleLengthX = 20, ._ScaleStartY = 100, ._ScaleLengthY = 200}
    Return d
  End Function

  Private Shared Function Ramp(ByVal nx As Integer, ByVal ny As Integer) As Double(,)
    Dim a(nx - 1, ny - 1) As Double
    For i As Integer = 0 To nx - 1
      For j As Integer = 0 To ny - 1
        ' The first index adds 1 and the second adds 10, so Ramp(4, 3) runs from 0 at (0, 0) to 3
        ' + 20 = 23 at (3, 2).
        a(i, j) = i + 10 * j
      Next
    Next
    Return a
  End Function

  <Fact>
  Public Sub LoadsPaintsAndShowsAMapOnAForm()
    Dim d = NewDrawer(SizeType.Stretch)
    Dim errors As New List(Of Exception)
    ' Windows Forms sends exceptions from paint handlers to Application.ThreadException rather
    ' than to the test, so they are collected here and checked once the form is closed.
    Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
    AddHandler Application.ThreadException, onError
    Using f As New Form
      f.Controls.Add(d)
      f.Show()
      ' Pumping messages lets the form and the drawer handle their pending paint messages before
      ' the map is loaded and read back.
      Application.DoEvents()
      d._ShowMap(Ramp(4, 3))
      Application.DoEvents()
      ' The map is painted with no mouse move over it, as in 024's status form.
      Dim box As Control = d.Controls.OfType(Of PictureBox)().Single()
      Using bmp As New Bitmap(box.Width, box.Height)
        box.DrawToBitmap(bmp, New Rectangle(0, 0, box.Width, box.Height))
        ' In Stretch mode the map should cover the whole box, so a pixel near the bottom-right
        ' corner must differ from the box's background colour.
        Assert.NotEqual(box.BackColor.ToArgb(), bmp.GetPixel(box.Width - 5, box.Height - 5).ToArgb())
      End Using
    End Using
    RemoveHandler Application.ThreadException, onError
    Assert.Empty(errors)
    Assert.Equal(23.0, d._GetMaxValue())
    Assert.Equal(0.0, d._GetMinValue())
  End Sub

  <Fact>
  Public Sub ProfilesFollowZoom()
    Dim d = NewDrawer(SizeType.Stretch)
    d._ShowMap(Ramp(4, 3))
    ' The last pixel column falls in the last of the 4 columns, so the profile holds 3, 13 and 23.
    Dim right As New Point(d._GetPictureboxSize().X - 1, 0)
    Assert.Equal(New Double() {3, 13, 23}, d._GetProfileArrayY(right))
    d.ZoomIn()
    ' Zoomed twice, only columns 0 and 1 fill the box, so the same pixel now falls in column 1.
    Assert.Equal(New Double() {1, 11, 21}, d._GetProfileArrayY(right))
    ' Loading a map again must reset the zoom, which is why the first profile comes back.
    d._ShowMap(Ramp(4, 3))
    Assert.Equal(New Double() {3, 13, 23}, d._GetProfileArrayY(right))
    ' With scale labels the scale follows the zoom: twice the zoom shows half of each length, and
    ' three times with the mouse at the far corner shows the middle third.
    d.ShowScaleLabelOrNot = True
    d.ZoomIn()
    Assert.Equal(New Double() {-10, 10, 100, 100}, {d._ScaleStartX, d._ScaleLengthX, d._ScaleStartY, d._ScaleLengthY})
    Dim box As PictureBox = d.Controls.OfType(Of PictureBox)().Single()
    ' OnMouseMove is protected, so it is called through reflection to place the mouse at the box's
    ' far corner without real input.
    GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {New MouseEventArgs(MouseButtons.None, 0, box.Width, box.Height, 0)})
    d.ZoomIn()
    ' At zoom 3, X starts at -10 + 20/3 ≈ -3.33 with a length of 6.67, while Y starts lower, at
    ' 100 - 66.67 = 33.33.
    Assert.Equal(-10 + 20 / 3, d._ScaleStartX, 6)
    Assert.Equal(20 / 3, d._ScaleLengthX, 6)
    Assert.Equal(100 - 200 / 3, d._ScaleStartY, 6)
  End Sub

  <Fact>
  Public Sub SavedTextOpensWithItsScaleAndValues()
    Dim path As String = IO.Path.GetTempFileName()
    Try
      Dim src = NewDrawer(SizeType.Stretch)
      src._ShowMap(Ramp(40, 2))
      src._SaveTxtFile(path)
      ' X rows hold cell centres: 40 cells over -10..10 run from -9.75 to 9.75.
      Dim lines() As String = IO.File.ReadAllLines(path)
      ' Each cell is 20/40 = 0.5 wide, so the first centre is -10 + 0.25.
      Assert.Equal(-9.75, Double.Parse(lines(7).Split(","c).First()), 3)
      Assert.Equal(9.75, Double.Parse(lines(10).Split(","c).Last()), 3)
      ' A zoomed view saves the whole map with its whole scale.
      src.ShowScaleLabelOrNot = True
      src.ZoomIn()
      src._SaveTxtFile(path)
      Assert.Equal(lines, IO.File.ReadAllLines(path))
      Dim dst = NewDrawer(SizeType.Stretch)
      ' Start is changed first so that the assertion shows the value was read from the file.
      dst._ScaleStartX = 0
      dst._OpenTextFile(path)
      Assert.Equal(-10.0, dst._ScaleStartX)
      Assert.Equal(20.0, dst._ScaleLengthX)
      ' Pixel (0, 0) lies in column 0, whose two cells are 0 and 10; the maximum is 39 + 10 = 49.
      Assert.Equal(New Double() {0, 10}, dst._GetProfileArrayY(New Point(0, 0)))
      Assert.Equal(39.0 + 10, dst._GetMaxValue())
    Finally
      IO.File.Delete(path)
    End Try
  End Sub

  <Fact>
  Public Sub BitmapHasOnePixelPerCellEvenForOneCell()
    Dim path As String = IO.Path.GetTempFileName() & ".bmp"
    Try
      Dim d = NewDrawer(SizeType.Zoom)
      ' A single cell has its maximum equal to its minimum, and saving it must still succeed.
      d._ShowMap(New Double(,) {{0}})
      d._SaveBitmap(path)
      d._ShowMap(Ramp(3, 2))
      d._SaveBitmap(path)
      Using b As New Bitmap(path)
        Assert.Equal(New Size(3, 2), b.Size)
      End Using
      ' This shared overload takes the array and colour mode directly instead of reading them from
      ' a drawer.
      Drawer._SaveBitmap(path, Ramp(1, 1), MapColorType.GrayScale_Black)
      ' A negative cell below a positive maximum is drawn black.
      For Each mode As MapColorType In {MapColorType.GrayScale_Black, MapColorType.Rainbow_Black}
        Drawer._SaveBitmap(path, New Double(,) {{-1, 2}}, mode)
        Using b As New Bitmap(path)
          ' The array has one row of two cells, so the bitmap is 1 pixel wide and 2 pixels tall,
          ' and either pixel may hold the black.
          Assert.Contains(Color.Black.ToArgb(), {b.GetPixel(0, 0).ToArgb(), b.GetPixel(0, 1).ToArgb()})
        End Using
      Next
    Finally
      IO.File.Delete(path)
    End Try
  End Sub
End Class
