Imports Xunit
Imports ctrlGrid

Public Class CtrlGridViewTests
  ''' <summary>Reaches the header editor and the painted map as the window system would.</summary>
  Private Class TestGrid
    Inherits ctrlGridView
    ''' <summary>
    ''' Opens the header editor, writes into its text box and commits, as typing would. A row of -1
    ''' means the column header, and a column of -1 means the row header.
    ''' </summary>
    Public Sub TypeHeader(ByVal col As Integer, ByVal row As Integer, ByVal text As String)
      EditHeader(col, row)
      Controls.OfType(Of TextBox).First.Text = text
      CommitHeaderEdit()
    End Sub
    Public ReadOnly Property Map As Bitmap
      Get
        Return MapBitmap()
      End Get
    End Property
  End Class

  Private Shared Function Grid(ByVal data(,) As Double) As TestGrid
    ' Each cell is 40 by 20 pixels, which the map size checks below depend on.
    Dim g As New TestGrid With {.Size = New Size(300, 200), .CellWidth = 40, .CellHeight = 20}
    g.SetValue(data)
    Return g
  End Function

  <Fact>
  Public Sub ValuesHeadersAndSelectionGoInAndOut()
    ' The first array index is the column, so this is 3 columns by 2 rows, and g(1,1) is 4.
    Dim g = Grid(New Double(,) {{1, 2}, {3, 4}, {5, 6}})
    Assert.Equal(3, g.ColumnCount)
    Assert.Equal(2, g.RowCount)
    Assert.Equal(4.0, g(1, 1))
    g(2, 0) = 9
    ' Expression(0,1) holds 2, so it becomes 20; MaxValue follows that new largest value.
    g.Expression(0, 1) *= 10
    Assert.Equal(9.0, g.Expression(2, 0))
    Assert.Equal(20.0, g.MaxValue)
    g.SetColumnHeaderString(2, "1.5")
    g.SetRowHeaderString(1, "2.5")
    Assert.Equal("1.5", g.GetColumnHeaderString(2))
    Assert.Equal("2.5", g.GetRowHeaderString(1))
    g.ClearSelection()
    Assert.Empty(g.GetSelectedCellIndex())
    g.Rows(1).Cells(2).Selected = True
    ' The selected cell is reported as Point(column, row).
    Assert.Equal(New Point() {New Point(2, 1)}, g.GetSelectedCellIndex())
    ' CellColor without an index sets every cell; the indexed form (1,0) is column 1, row 0.
    g.CellColor = Color.White
    g.CellColor(1, 0) = Color.Blue
    Assert.Equal(Color.Blue, g.Rows(0).Cells(1).Style.BackColor)
    Assert.Equal(Color.White, g.Rows(1).Cells(1).Style.BackColor)
    ' Clear removes the columns and resets MaxValue to 0.
    g.Clear()
    Assert.Equal(0, g.ColumnCount)
    Assert.Equal(0.0, g.MaxValue)
  End Sub

  <Fact>
  Public Sub UnequalDrawnSizesSetTheCellPixels()
    Dim g = Grid(New Double(,) {{1, 2}, {3, 4}})
    g.SetCellDrawnWidth(New Double() {1, 3})
    g.SetCellDrawnHeight(New Double() {2, 2})
    ' Drawn sizes are stored but unused while UnequalCellDrawnSize is off, so the width stays
    ' CellWidth.
    Assert.Equal(40, g.Columns(1).Width)
    g.UnequalCellDrawnSize = True
    ' Worked example: the total 2 × 40 = 80 pixels is split 1:3, giving 20 and 60. Equal heights
    ' keep 20 each.
    Assert.Equal(New Integer() {20, 60}, {g.Columns(0).Width, g.Columns(1).Width})
    Assert.Equal(20, g.Rows(1).Height)
    g.ColumnCount = 3
    ' A column added after drawn widths are set gets drawn width 1.
    Assert.Equal(New Double() {1, 3, 1}, g.GetCellDrawnWidth())
  End Sub

  <Fact>
  Public Sub EditedHeadersAndPopupRaiseTheirEvents()
    Dim g = Grid(New Double(,) {{1, 2}, {3, 4}})
    g.HeaderEditable = True
    g.PopupMenuOn = True
    Dim got As New List(Of String)
    AddHandler g.ColumnHeaderValueChanged, Sub(s, id, v) got.Add("col " & id & " " & v)
    AddHandler g.RowHeaderValueChanged, Sub(s, id, v) got.Add("row " & id & " " & v)
    AddHandler g.RowColumnChanged, Sub(s) got.Add("count " & g.ColumnCount & "x" & g.RowCount)
    ' Setting a header from code raises no ColumnHeaderValueChanged; only typed edits do, as the
    ' expected list shows.
    g.SetColumnHeaderString(0, "7")
    g.TypeHeader(1, -1, "3.5")
    g.TypeHeader(-1, 0, "4")
    ' The first menu item's click gives 3 columns by 2 rows. The fourth then leaves one row, and
    ' each raises RowColumnChanged.
    g.ContextMenuStrip.Items(0).PerformClick()
    g.ContextMenuStrip.Items(3).PerformClick()
    Assert.Equal(New String() {"col 1 3.5", "row 0 4", "count 3x2", "count 3x1"}, got.ToArray)
    Assert.Equal("3.5", g.GetColumnHeaderString(1))
  End Sub

  <Theory>
  <InlineData(2)>
  <InlineData(4)>
  <InlineData(10)>
  Public Sub ContourMapColoursLowBlueAndHighWithoutBlue(ByVal steps As Integer)
    ' Three columns of 0, 5 and 10 make a 120 by 40 map at 40 by 20 pixels per cell.
    Dim g = Grid(New Double(,) {{0, 0}, {5, 5}, {10, 10}})
    g.ContourSteps = steps
    g.ShowContourPlot(0)
    Dim bmp As Bitmap = g.Map
    Assert.Equal(New Size(120, 40), bmp.Size)
    ' (2,20) lies in the column valued 0 and (117,20) in the column valued 10.
    Dim low As Color = bmp.GetPixel(2, 20), high As Color = bmp.GetPixel(117, 20)
    Assert.True(low.B > 200 AndAlso low.R = 0, low.ToString)
    Assert.True(high.B = 0 AndAlso high.R + high.G >= 255, high.ToString)
    ' In native data mode there is no map bitmap.
    g.DisplayType = ctrlGridView.DisplayTypes.NativeData
    Assert.Null(g.Map)
  End Sub

  <Fact>
  Public Sub ContourLinesAndLogScaleFollowTheLevels()
    ' Values 1, 10 and 100 are evenly spaced on a log scale across the three columns.
    Dim g = Grid(New Double(,) {{1, 1}, {10, 10}, {100, 100}})
    g.ContourSteps = 2
    g.DisplayInLogScale = True
    g.DisplayType = ctrlGridView.DisplayTypes.CurrentDensityMap
    Dim bmp As Bitmap = g.Map
    ' Levels 1, 10, 100 on a log scale: the one line crosses where the value passes 10, the
    ' centre of the middle cell; the cells around it stay white.
    Assert.Equal(Color.White.ToArgb, bmp.GetPixel(30, 20).ToArgb)
    Dim marked As Integer = 0
    ' Column 1 spans x 40 to 80, with its centre at 60. Exactly one non-white pixel between 55 and
    ' 65 means a single one-pixel line on row boundary y 20.
    For x As Integer = 55 To 65
      If bmp.GetPixel(x, 20).ToArgb <> Color.White.ToArgb Then marked += 1
    Next
    Assert.Equal(1, marked)
  End Sub

  <Fact>
  Public Sub BitmapImportTakesEachCellsBrightness()
    ' Two columns by one row; each cell covers a 2 by 2 block of the 4 by 2 image.
    Dim g = Grid(New Double(,) {{0}, {0}})
    Using bmp As New Bitmap(4, 2), gr As Graphics = Graphics.FromImage(bmp)
      gr.Clear(Color.White)
      gr.FillRectangle(Brushes.Black, 0, 0, 2, 2)
      ' The dark left block gives 0 and the white right block gives the full 10. The True flag
      ' below swaps them.
      g.ImportByBitmap(bmp, 10, False)
      Assert.Equal(New Double() {0, 10}, {g(0, 0), g(1, 0)})
      g.ImportByBitmap(bmp, 10, True)
      Assert.Equal(New Double() {10, 0}, {g(0, 0), g(1, 0)})
    End Using
  End Sub
End Class

Public Class CtrlDrawingContourTests
  <Fact>
  Public Sub PixelsFollowTheAxisValuesAndAFailedJobUnlocks()
    Dim c As New ctrlGrid.clsDrawingContour
    Dim aborted As Boolean
    AddHandler c.JobAborted, Sub() aborted = True
    c.XAxis = New Double() {10, 20}
    c.YAxis = New Double() {5, 6}
    c.ZValue = New Double(,) {{0, 0}, {1, 1}}
    c.ContourInterval = New Double() {0, 0.5, 1}
    ' No ContourBitmap is set yet, so the job aborts; Locked must be cleared afterwards so it can
    ' run again.
    c.DrawContour()
    Assert.True(aborted)
    Assert.False(c.Locked)
    aborted = False
    ' The 10 by 2 bitmap spans x 10 to 20 and y 5 to 6. ZValue is 0 at the low-x side and 1 at the
    ' high-x side.
    c.ContourBitmap = New Bitmap(10, 2)
    c.DrawContour()
    Assert.False(aborted)
    ' Pixel x 1 lies near z 0 and is pure blue; x 8 lies near z 1 and is pure green.
    Assert.Equal(Color.FromArgb(255, 0, 0, 255), c.ContourBitmap.GetPixel(1, 0))
    Assert.Equal(Color.FromArgb(255, 0, 255, 0), c.ContourBitmap.GetPixel(8, 1))
    ' The line drawing fails the same way, here for want of levels, and can then be run again.
    Dim lines As New ctrlGrid.clsDrawingContour
    AddHandler lines.JobAborted, Sub() aborted = True
    lines.XAxis = New Double() {10, 20}
    lines.YAxis = New Double() {5, 6}
    lines.ZValue = New Double(,) {{0, 0}, {1, 1}}
    lines.ContourBitmap = New Bitmap(10, 2)
    lines.DrawContourLine()
    Assert.True(aborted)
    Assert.False(lines.Locked)
    aborted = False
    lines.ContourInterval = New Double() {0, 0.5, 1}
    lines.DrawContourLine()
    Assert.False(aborted)
    ' Pixel 4 is near where z crosses the middle level 0.5, so the line leaves it opaque.
    Assert.Equal(255, lines.ContourBitmap.GetPixel(4, 0).A)
  End Sub
End Class
