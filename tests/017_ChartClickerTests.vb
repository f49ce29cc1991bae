Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ctlChartClicker

Public Class ChartClickerTests
  ''' <summary>
  ''' Makes the protected popup menu readable, so a test can check and click its Delete item.
  ''' </summary>
  Public Class ClickerWithMenu
    Inherits ctlChartClicker.ctlChartClicker
    Public ReadOnly Property Menu As ContextMenuStrip
      Get
        Return mPopupMenu
      End Get
    End Property
  End Class

  ''' <summary>
  ''' The same reflection call as a mouse event, with a selectable button; MouseButtons.None is used
  ''' for a hover.
  ''' </summary>
  Private Shared Sub Fire(c As Control, name As String, x As Integer, y As Integer, Optional b As MouseButtons = MouseButtons.Left)
    GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {New MouseEventArgs(b, 1, x, y, 0)})
  End Sub

  ''' <summary>
  ''' A shown clicker whose picture box is 500 x 300, the size of the default pictures, so picture
  ''' box pixels are image pixels. Rect default: x = 25 + 2.5 (X + 90), y = 255 - 230 Y.
  ''' </summary>
  Private Shared Function Shown(c As ctlChartClicker.ctlChartClicker, mode As ctlChartClicker.ctlChartClicker.ChartMode, ByRef f As Form) As Control
    ' The form's client area and the control are both 500 × 300, so with the default pictures one
    ' picture box pixel is one image pixel and the formula above holds.
    f = New Form With {.ClientSize = New Size(500, 300)}
    c.Size = New Size(500, 300)
    f.Controls.Add(c)
    f.Show()
    c.ChartType = mode
    c.StartWithDefault()
    ' Mouse events are fired on this first child control, the picture box, not on the clicker
    ' itself.
    Return c.Controls(0)
  End Function

  <Fact>
  Public Sub ClicksAddPointsWithBoundariesAndTheSplineIsExported()
    Dim f As Form = Nothing
    Dim c As New ctlChartClicker.ctlChartClicker With {.AutoAddBoundaryPnt = True, .SplineColor = Color.Magenta}
    Dim pb = Shown(c, ctlChartClicker.ctlChartClicker.ChartMode.Rect, f)
    Try
      Assert.Null(c.GetBoundaryX())
      Dim added As New List(Of Integer)
      AddHandler c.DataAdded, Sub(s, id) added.Add(id)
      ' By the rect formula, (250, 140) is X = (250 − 25) / 2.5 − 90 = 0 and Y = (255 − 140) / 230
      ' = 0.5.
      Fire(pb, "OnMouseDown", 250, 140)
      ' Only the clicked point raises DataAdded, with ID 3; the two boundary points added with it
      ' raise none.
      Assert.Equal({3}, added)
      Dim pnts = c.GetCtrlPnt()
      ' Boundary points come first, at the X ends −90 and 90 with Y 0, and the clicked point
      ' follows.
      Assert.Equal(New PointF(-90, 0), pnts(0))
      Assert.Equal(New PointF(90, 0), pnts(1))
      Assert.Equal(0.0, pnts(2).X, 3)
      Assert.Equal(0.5, pnts(2).Y, 3)
      Dim xs() As Double = Nothing, ys() As Double = Nothing
      c.ExportSplinePntXYArray(xs, ys)
      ' The exported spline has 150 samples and passes through the clicked point, whose pixel is
      ' drawn in the spline colour.
      Assert.Equal(150, xs.Length)
      Assert.Equal(0.5, c.GetSplinedY(0), 2)
      Using bmp As New Bitmap(500, 300)
        pb.DrawToBitmap(bmp, New Rectangle(0, 0, 500, 300))
        Assert.Equal(Color.Magenta.ToArgb(), bmp.GetPixel(250, 140).ToArgb())
      End Using
    Finally
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub ReferencePointPickedByMouseRecalibrates()
    Dim f As Form = Nothing
    Dim c As New ctlChartClicker.ctlChartClicker
    Dim pb = Shown(c, ctlChartClicker.ctlChartClicker.ChartMode.Rect, f)
    Try
      Fire(pb, "OnMouseDown", 250, 140)
      Dim done As New List(Of Integer)
      AddHandler c.SetRefPointDone, Sub(s, n) done.Add(n)
      ' After MouseSetRefPnt2 the next click sets reference point 2 instead of adding a point, so
      ' only one control point remains.
      c.MouseSetRefPnt2()
      Fire(pb, "OnMouseDown", 400, 25)
      Assert.Equal({2}, done)
      Assert.Equal(New PointF(400, 25), c.GetRefPnt2_ImagePos())
      ' Reference 2 moves from x = 475 to 400 while its input stays X = 90, so 180 units now span
      ' 375 pixels from x = 25; the point at x = 250 becomes −90 + 225 × 180 / 375 = 18.
      Assert.Equal(18.0, c.GetCtrlPnt()(0).X, 3)
      Assert.Equal(1, c.GetCtrlPnt().Length)
    Finally
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub DraggedPointMovesItsMirrorAndRaisesEvents()
    Dim f As Form = Nothing
    Dim c As New ctlChartClicker.ctlChartClicker With {.MirrorInput = True}
    Dim pb = Shown(c, ctlChartClicker.ctlChartClicker.ChartMode.Rect, f)
    Try
      ' The click adds X = 20, Y = 0.5 and, with MirrorInput, its mirror at X = −20.
      Fire(pb, "OnMouseDown", 300, 140)
      Fire(pb, "OnMouseUp", 300, 140)
      Dim changed As New List(Of Integer), ups As Integer = 0
      AddHandler c.DataChanged, Sub(s, id) changed.Add(id)
      AddHandler c.MouseUp, Sub() ups += 1
      ' A buttonless move over the point, a press one pixel off it, then a drag to (325, 117),
      ' which is X = 30, Y = (255 − 117) / 230 = 0.6.
      Fire(pb, "OnMouseMove", 301, 141, MouseButtons.None)
      Fire(pb, "OnMouseDown", 301, 141)
      Fire(pb, "OnMouseMove", 325, 117)
      Fire(pb, "OnMouseUp", 325, 117)
      ' The drag raises DataChanged once, for point 1, and the control's own MouseUp once; the
      ' mirror follows to X = −30.
      Assert.Equal({1}, changed)
      Assert.Equal(1, ups)
      Dim p = c.GetCtrlPnt()
      Assert.Equal(30.0, p(0).X, 3)
      Assert.Equal(0.6, p(0).Y, 3)
      Assert.Equal(-30.0, p(1).X, 3)
      Assert.Equal(0.6, p(1).Y, 3)
      Assert.True(c.IsAllMirrorPnt())
    Finally
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub PolarPointsAt45DegreesAndTheUpperAreaRule()
    Dim f As Form = Nothing
    Dim c As New ctlChartClicker.ctlChartClicker With {.EditableArea = ctlChartClicker.ctlChartClicker.EditableAreas.UpperArea}
    Dim pb = Shown(c, ctlChartClicker.ctlChartClicker.ChartMode.Polar, f)
    Try
      ' Points added with True are fixed; with the polar centre at (250, 250), value 0.5 lies 100
      ' pixels out, so 45° is 70.71 pixels right and up.
      c.AddCtrlPnt(New PointF(45, 0.5), True)
      c.AddCtrlPnt(New PointF(-45, 0.5), True)
      Dim col = c.GetCtrlPntCollection()
      Dim p1 As ctlChartClicker.ctlChartClicker.clsDataPnt = col(1), p2 As ctlChartClicker.ctlChartClicker.clsDataPnt = col(2)
      Assert.True(p1.FixPoint)
      Assert.Equal(250 + 70.71, p1.ImgPos.X, 0)
      Assert.Equal(250 - 70.71, p1.ImgPos.Y, 0)
      Assert.Equal(250 - 70.71, p2.ImgPos.X, 0)
      ' (200, 280) is below the centre, outside the upper editable area, so no point is added.
      Fire(pb, "OnMouseDown", 200, 280)
      Assert.Equal(2, c.GetCtrlPnt().Length)
      ' (250, 150) is straight above the centre, 100 pixels out: angle 0, value 0.5.
      Fire(pb, "OnMouseDown", 250, 150)
      Assert.Equal(3, c.GetCtrlPnt().Length)
      Assert.Equal(0.0, c.GetCtrlPnt()(2).X, 1)
      Assert.Equal(0.5, c.GetCtrlPnt()(2).Y, 2)
    Finally
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub PopupDeletesThePointUnderTheMouse()
    Dim f As Form = Nothing
    Dim c As New ClickerWithMenu
    Dim pb = Shown(c, ctlChartClicker.ctlChartClicker.ChartMode.Rect, f)
    Try
      ' The second point, at x = 100, is X = 75 / 2.5 − 90 = −60, the one left after the delete.
      Fire(pb, "OnMouseDown", 250, 140)
      Fire(pb, "OnMouseDown", 100, 200)
      ' A right click on empty chart leaves Delete disabled; on a point it enables it.
      Fire(pb, "OnMouseDown", 30, 30, MouseButtons.Right)
      Assert.False(c.Menu.Items("Delete").Enabled)
      c.Menu.Close()
      Fire(pb, "OnMouseDown", 250, 140, MouseButtons.Right)
      Assert.True(c.Menu.Items("Delete").Enabled)
      c.Menu.Items("Delete").PerformClick()
      c.Menu.Close()
      Assert.Equal(1, c.GetCtrlPnt().Length)
      Assert.Equal(-60.0, c.GetCtrlPnt()(0).X, 3)
    Finally
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub WithoutARestrictionTheTopLeftPixelIsAllowed()
    Dim ci As New clsLinearCoordinateInfo
    Using pb As New PictureBox With {.Size = New Size(500, 300)}
      ' With no restriction set, the corner pixel is not forbidden.
      Assert.False(ci.InForbidenarea(pb, New Point(0, 0), 0))
    End Using
  End Sub

  <Fact>
  Public Sub PolarLogScaleValueZeroHasNoPixel()
    Dim ci As New clsPolarCoordinateInfo With {.OriginalImageWidth = 500, .OriginalImageHeight = 300, .YLogScale = True,
      .OriginPoint = New PointF(250, 250), .RefPoint1 = New PointF(250, 50), .RefPoint2 = New PointF(350, 250),
      .RefInput1 = New PointF(0, 10), .RefInput2 = New PointF(90, 1)}
    Using pb As New PictureBox With {.Size = New Size(500, 300)}
      ' The logarithm of 0 is undefined; the conversion is expected to give Point(0, 0) instead of
      ' throwing.
      Assert.Equal(New Point(0, 0), ci.ConvertXYToPBPos(pb, New PointF(0, 0)))
    End Using
  End Sub
End Class
