Imports Xunit
Imports ControL_GraphChart2D

''' <summary>
''' Each test builds a 200 x 190 chart and sets its data or axis ranges through the underscore
''' members. It then checks the data, pixel positions, raised events or drawn pixels.
''' </summary>
Public Class Chart2DTests
  ''' <summary>Exposes the mouse entry points the window system calls.</summary>
  Private Class TestChart
    Inherits Chart2D
    ''' <summary>
    ''' Whatever arguments are given, wheel events always carry a delta of 120 and no clicks, and
    ''' leave carries no position.
    ''' </summary>
    Public Sub Fire(ByVal kind As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal b As MouseButtons = MouseButtons.Left)
      Dim e As New MouseEventArgs(b, 1, x, y, 0)
      Select Case kind
        Case "down" : OnMouseDown(e)
        Case "move" : OnMouseMove(e)
        Case "up" : OnMouseUp(e)
        Case "dbl" : OnMouseDoubleClick(e)
        Case "wheel" : OnMouseWheel(New MouseEventArgs(b, 0, x, y, 120))
        Case "leave" : OnMouseLeave(EventArgs.Empty)
      End Select
    End Sub
  End Class

  Private Function NewChart() As TestChart
    ' Plot area 100 x 100 pixels from (60, 40).
    Dim c As New TestChart With {.Size = New Size(200, 190)}
    ' The four entries share the 100 px of horizontal border (60 + 40) and the 90 px of vertical
    ' border (40 + 50) left around the 100 x 100 plot.
    c._SetBorderSize = New Integer() {40, 50, 60, 40}
    Return c
  End Function

  <Fact>
  Public Sub CurvesGoInAndComeBack()
    Dim c = NewChart()
    c._AddCurve(New Double() {0, 1, 2}, New Double() {0, 10, 30}, "a")
    c._AddCurve(New PointF() {New PointF(5, 6)}, "b")
    ' Row 0 holds the x values and row 1 the y values.
    Dim d(,) As Double = c.GetCurveData("a")
    Assert.Equal(New Double(,) {{0, 1, 2}, {0, 10, 30}}, d)
    Dim x() As Double = Nothing, y() As Double = Nothing
    c.GetCurveData("b", x, y)
    Assert.Equal(New Double() {5}, x)
    Assert.Equal(New Double() {6}, y)
    ' 1.5 is halfway between 1 and 2, so linear interpolation gives the midpoint of 10 and 30,
    ' which is 20.
    Assert.Equal(20.0, c.getYatX("a", 1.5), 9)
    ' Outside the curve's x range the result is a very large value rather than an error.
    Assert.True(c.getYatX("a", 5) > 10000000000.0)
    c._DeleteCurve(0)
    Assert.Null(c.GetCurveData("a"))
    c._DeleteCurve("b")
    ' The list is already empty here, so deleting index 0 again must not throw. An unknown curve
    ' name also gives the large value.
    c._DeleteCurve(0)
    Assert.True(c.getYatX("b", 5) > 10000000000.0)
  End Sub

  <Fact>
  Public Sub AutoScaleFollowsDataAndStaysWhenTurnedOff()
    Dim c = NewChart()
    c._AddCurve(New Double() {1, 3}, New Double() {2, 8}, "a")
    ' The range order is x min, x max, y min, y max.
    Assert.Equal(New Double() {1, 3, 2, 8}, c._SetDataRange)
    c._AT_Scale_y = False
    c.Ymin = 0
    c._DeleteCurve("a")
    c._AddCurve(New Double() {1, 3}, New Double() {5, 5}, "a")
    ' With y autoscaling off, the new curve at y = 5 leaves Ymin at the 0 set by hand and Ymax at
    ' the 8 from the earlier curve.
    Assert.Equal(0.0, c.Ymin)
    Assert.Equal(8.0, c.Ymax)
    ' An equal range is widened, so ticks and the bitmap can be made.
    c._AT_Scale_y = True
    ' All y values equal 5, so autoscaling must widen the range around 5.
    Assert.True(c.Ymin < 5 AndAlso c.Ymax > 5)
    c._AT_Scale_x = False
    c._SetDataRange = New Double() {2, 2, 5, 5}
    ' The x range 2 to 2 is set by hand with autoscaling off, and the bitmap must still be made.
    Assert.NotNull(c.GetWholeBMP())
  End Sub

  <Fact>
  Public Sub PixelsAndDataConvertOnLinearAndLogAxes()
    Dim c = NewChart()
    c._AT_Scale_x = False : c._AT_Scale_y = False
    c._SetDataRange = New Double() {0, 10, 0, 100}
    Dim p As New Chart2D.dblPoint With {.X = 5, .Y = 25}
    ' X = 5 of 0–10 is halfway across: 60 + 50 = 110. Y = 25 of 0–100 is a quarter of the way up
    ' from the bottom edge at 140: 140 − 25 = 115.
    Assert.Equal(New Point(110, 115), c.ConvertXYToPBPos(p))
    c._ScaleType_y = Chart2D.ScaleTypes.Log_Scale
    c._SetDataRange = New Double() {0, 10, 1, 100}
    p.Y = 10
    ' On a log axis from 1 to 100, 10 is halfway (log 1 of 2), so the pixel row is 140 − 50 = 90.
    Assert.Equal(New Point(110, 90), c.ConvertXYToPBPos(p))
    Dim back As Chart2D.dblPoint = c.ConvertPBPosToXY(New Point(110, 90))
    Assert.Equal(5.0, back.X, 9)
    Assert.Equal(10.0, back.Y, 9)
  End Sub

  <Fact>
  Public Sub MouseEventsCarryDataCoordinatesAndRegions()
    Dim c = NewChart()
    c._AT_Scale_x = False : c._AT_Scale_y = False
    c._SetDataRange = New Double() {0, 10, 0, 100}
    Dim got As New List(Of String)
    AddHandler c.MouseDown, Sub(s, e, x, y) got.Add("down " & x & " " & y)
    AddHandler c.MouseUp, Sub(s, e, x, y) got.Add("up " & x & " " & y)
    AddHandler c.MouseDblClick, Sub(s, e, x, y) got.Add("dbl " & x & " " & y)
    AddHandler c.MouseDownOnBorder, Sub(s, e) got.Add("border")
    AddHandler c.MouseDoubleClickOnXaxisRegion, Sub(s, e) got.Add("xaxis")
    AddHandler c.MouseDoubleClickOnYaxisLowerRegion, Sub(s, e) got.Add("ylow")
    AddHandler c.MouseDoubleClickOnYaxisUpperRegion, Sub(s, e) got.Add("yup")
    AddHandler c.MouseWheelOnChart, Sub(s, e) got.Add("wheel " & e.Delta)
    AddHandler c.MouseLeave, Sub(s, e) got.Add("leave " & e.X)
    ' (110, 115) maps to (5, 25), (60, 140) is the plot's lower left (0, 0), and (60, 40) is its
    ' upper left (0, 100). (10, 10) lies in the border and (100, 160) below the plot. (30, 120)
    ' and (30, 50) lie left of the plot, below and above its middle.
    c.Fire("down", 110, 115)
    c.Fire("up", 60, 140)
    c.Fire("dbl", 60, 40)
    c.Fire("down", 10, 10)
    c.Fire("dbl", 100, 160)
    c.Fire("dbl", 30, 120)
    c.Fire("dbl", 30, 50)
    c.Fire("wheel", 100, 100)
    c.Fire("leave", 0, 0)
    Assert.Equal(New String() {"down 5 25", "up 0 0", "dbl 0 100", "border", "xaxis", "ylow", "yup", "wheel 120", "leave 10"}, got.ToArray)
  End Sub

  <Fact>
  Public Sub PointsDragOnlyAsTheMovingWayAllows()
    Dim c = NewChart()
    c._AT_Scale_x = False : c._AT_Scale_y = False
    c._SetDataRange = New Double() {0, 10, 0, 100}
    c._AddCurve(New Double() {5}, New Double() {50}, "a")
    c._CtrlPntMovingWay = Chart2D.CtrlPntMovingWays.VerticalMovingOnly
    ' The point (5, 50) sits at pixel (110, 90), so a press one pixel away picks it up.
    c.Fire("down", 111, 89)
    c.Fire("move", 130, 115)
    c.Fire("up", 130, 115)
    ' Vertical-only moving keeps x at 5 and takes y from the release row 115, which is 25.
    Assert.Equal(New Double(,) {{5}, {25}}, c.GetCurveData("a"))
    c._CtrlPntMovingWay = Chart2D.CtrlPntMovingWays.Restricted
    c.Fire("down", 110, 115)
    c.Fire("move", 60, 140)
    ' In restricted mode a drag to the plot's lower-left corner leaves the point at (5, 25).
    Assert.Equal(New Double(,) {{5}, {25}}, c.GetCurveData("a"))
  End Sub

  <Fact>
  Public Sub BitmapShowsCurvesMarksAndRectangle()
    Dim c = NewChart()
    c._AT_Scale_x = False : c._AT_Scale_y = False
    c._ShowLegend = False
    c._SetDataRange = New Double() {0, 10, 0, 100}
    c._AddCurve(New Double() {0, 10}, New Double() {50, 50}, "line")
    c._EditCurveColor("line", Color.Blue)
    c._EditCurveWidth("line", 3)
    c._EditMarkSize("line", 0)
    c._AddCurve(New Double() {2, 8}, New Double() {20, 20}, "marks")
    c._EditCurveWidth("marks", 0)
    c._EditMarkType(1, Chart2D.MarkTypes.Square_Solid)
    c._EditMarkSize(1, 8)
    c.AddMarkColorArray(1, New Color() {Color.Red, Color.Lime})
    c.MarkUsingDifferentColor = True
    ' A size of −20 x −20 places the rectangle up and to the left of (150, 160), spanning 130 to
    ' 150 and 140 to 160. So (130, 145) lies on its left edge.
    c.ShowRect(New Point(150, 160), New Size(-20, -20), Color.Magenta)
    Dim bmp As Bitmap = c.GetWholeBMP()
    Assert.Equal(New Size(200, 190), bmp.Size)
    ' The line at y = 50 crosses pixel row 90. The marks at (2, 20) and (8, 20) sit at pixels (80,
    ' 120) and (140, 120), and each takes the next colour from the array.
    Assert.Equal(Color.Blue.ToArgb, bmp.GetPixel(100, 90).ToArgb)
    Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(80, 120).ToArgb)
    Assert.Equal(Color.Lime.ToArgb, bmp.GetPixel(140, 120).ToArgb)
    Assert.Equal(Color.Magenta.ToArgb, bmp.GetPixel(130, 145).ToArgb)
    c.HideRect()
    c.MarkUsingDifferentColor = False
    bmp = c.GetWholeBMP()
    ' With per-mark colours off, the second mark is drawn black.
    Assert.Equal(Color.Black.ToArgb, bmp.GetPixel(140, 120).ToArgb)
    Assert.NotEqual(Color.Magenta.ToArgb, bmp.GetPixel(130, 145).ToArgb)
  End Sub

  <Fact>
  Public Sub CurveKeepsEveryPointAndStyleOnCopy()
    Dim crv As New cls_Curve(New Double() {1, 2, 3}, New Double() {4, 5, 6})
    crv.AddData(9, 9)
    Assert.Equal(4, crv.DataPntNum)
    ' AddData appends the new point after the three starting points.
    Assert.Equal(New Double() {1, 2, 3, 9}, crv.Data_x)
    crv.MarkWidth = 2 : crv.Spline_Check = True
    Dim copy As cls_Curve = crv.Clone()
    Assert.Equal(2, copy.MarkWidth)
    Assert.True(copy.Spline_Check)
    Assert.Equal(4, copy.DataPntNum)
    ' A curve emptied by RemoveData copies as an empty curve.
    crv.RemoveData()
    Assert.Equal(0, crv.Clone().DataPntNum)
  End Sub

  <Fact>
  Public Sub LinearTicksEndOnTheRangeAndTakeLargeStarts()
    ' The method is found by its type name in the chart's assembly and invoked as a shared method.
    Dim gen = GetType(Chart2D).Assembly.GetType("ControL_GraphChart2D.ChartTools").GetMethod("GenerateLinearTick")
    ' Asking for 10 intervals over 0 to 1 gives 11 ticks, ending exactly at 1.
    Dim t As Object = gen.Invoke(Nothing, New Object() {10, 0.0, 1.0})
    Assert.Equal(11, t.TickValue.Length)
    Assert.Equal(1.0, t.ValueEnd, 9)
    ' A timestamp-like start beyond the Integer range with a range of a few units.
    t = gen.Invoke(Nothing, New Object() {5, 3000000000.0, 3000000005.0})
    Assert.Equal(New Double() {3000000000.0, 3000000001.0, 3000000002.0, 3000000003.0, 3000000004.0, 3000000005.0}, t.TickValue)
  End Sub
End Class
