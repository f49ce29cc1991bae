Imports Xunit

Public Class CtrlGridMapTests
  ''' <summary>
  ''' Subclass that exposes the protected click handler so cells can be clicked at pixel positions.
  ''' </summary>
  Private Class TestMap
    Inherits ctrlGridMap.ctrlGridMap
    Public Sub Click(ByVal x As Integer, ByVal y As Integer)
      OnMouseClick(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
  End Class

  <Fact>
  Public Sub FlagsAreSetToggledAndKeptOnResize()
    ' 90 by 60 pixels over 3 columns and 2 rows gives 30-pixel square cells.
    Dim m As New TestMap With {.Size = New Size(90, 60), .ColumnCount = 3, .RowCount = 2}
    ' Arrays are indexed (column, row); this marks the last cell.
    Dim t(2, 1) As Integer
    t(2, 1) = 1
    m.SetArrayData(t)
    ' (5,5) toggles cell (0,0) from 0 to 1, and (85,55) toggles cell (2,1) from 1 back to 0.
    m.Click(5, 5)
    m.Click(85, 55)
    Assert.Equal(New Integer(,) {{1, 0}, {0, 0}, {0, 0}}, m.GetArrayData())
    ' Growing the rows keeps the flags and fills the new row with 0.
    m.RowCount = 3
    Assert.Equal(New Integer(,) {{1, 0, 0}, {0, 0, 0}, {0, 0, 0}}, m.GetArrayData())
    ' Shrinking to one column drops columns 1 and 2 with their flags.
    m.ColumnCount = 1
    Assert.Equal(New Integer(,) {{1, 0, 0}}, m.GetArrayData())
  End Sub
End Class

Public Class CtrlZoomPictureBoxTests
  ''' <summary>
  ''' Subclass that drives the protected wheel, mouse and paint handlers directly. Shot paints over
  ''' white, so uncovered areas read as white.
  ''' </summary>
  Private Class TestBox
    Inherits ctrlZoomPictureBox.ctrlZoomPictureBox
    Public Sub Wheel(ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer)
      OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, x, y, delta))
    End Sub
    Public Sub Drag(ByVal x0 As Integer, ByVal y0 As Integer, ByVal x1 As Integer, ByVal y1 As Integer)
      OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x0, y0, 0))
      OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x1, y1, 0))
      OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
    End Sub
    Public Function Shot() As Bitmap
      Dim b As New Bitmap(ClientSize.Width, ClientSize.Height)
      Using g As Graphics = Graphics.FromImage(b)
        g.Clear(Color.White)
        OnPaint(New PaintEventArgs(g, ClientRectangle))
      End Using
      Return b
    End Function
  End Class

  <Fact>
  Public Sub ZoomAllFitsAndWheelAndDragMoveTheImage()
    Dim img As New Bitmap(20, 10)
    Using g As Graphics = Graphics.FromImage(img)
      g.Clear(Color.Blue)
      g.FillRectangle(Brushes.Red, 10, 0, 10, 10)
    End Using
    ' With no border, the client area is the full 100 by 100.
    Dim z As New TestBox With {.Size = New Size(100, 100), .BorderStyle = BorderStyle.None}
    z.Image = img
    z.ZoomAll()
    ' Worked example: a 20 by 10 image fits at min(100/20, 100/10) = 5. It is drawn 100 by 50 and
    ' centred at y 25 to 75, so (50,20) is white and x 45 and 55 fall in image columns 9 and 11.
    Assert.Equal(5.0F, z.ScalingRatio)
    Dim shot As Bitmap = z.Shot()
    Assert.Equal(Color.White.ToArgb, shot.GetPixel(50, 20).ToArgb)
    Assert.Equal(Color.Blue.ToArgb, shot.GetPixel(45, 30).ToArgb)
    Assert.Equal(Color.Red.ToArgb, shot.GetPixel(55, 30).ToArgb)
    ' Zooming in at (45, 50) keeps image column 9 under the pointer; the red half now starts at 51.
    z.Wheel(45, 50, 120)
    ' One wheel notch multiplies the ratio by 1.25.
    Assert.Equal(6.25F, z.ScalingRatio)
    shot = z.Shot()
    Assert.Equal(Color.Blue.ToArgb, shot.GetPixel(45, 50).ToArgb)
    Assert.Equal(Color.Blue.ToArgb, shot.GetPixel(50, 50).ToArgb)
    Assert.Equal(Color.Red.ToArgb, shot.GetPixel(55, 50).ToArgb)
    ' Dragging 20 pixels left moves the image with the pointer. Pixel 45 now shows image column
    ' 12, which is red.
    z.Drag(60, 50, 40, 50)
    Assert.Equal(Color.Red.ToArgb, z.Shot().GetPixel(45, 50).ToArgb)
    ' With no image, the paint leaves the white background.
    z.Image = Nothing
    Assert.Equal(Color.White.ToArgb, z.Shot().GetPixel(45, 50).ToArgb)
  End Sub
End Class
