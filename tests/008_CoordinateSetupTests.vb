Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports MathTool
Imports ctrl2DCoordinateSetup

Public Class CoordinateSetupTests
  ''' <summary>
  ''' Looks up the protected handler by name on Control and invokes it on c. The call is dispatched
  ''' virtually, so the control's own override runs, and the test can raise mouse events without a
  ''' window message.
  ''' </summary>
  Private Shared Sub Fire(c As Control, name As String, e As EventArgs)
    GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
  End Sub

  <Fact>
  Public Sub LocalFrameFollowsOriginAndUpVector()
    Dim c As New ctrl2DCS
    Dim moves As New List(Of String)
    AddHandler c.OriginPoingMoved, Sub() moves.Add("O")
    AddHandler c.UpVectorMoved, Sub() moves.Add("U")
    ' All four bounds are set before Origin and UpVector, so the frame is built on a finished
    ' range.
    c.XLeft = -10 : c.XRight = 10 : c.YUp = 10 : c.YDown = -10
    c.Origin = New struPoint(1, 2)
    c.UpVector = New struPoint(1, 1)
    ' Each property raises only its own event, once, in the order the properties are set.
    Assert.Equal({"O", "U"}, moves)
    ' UpVector is a direction, not a point. Tilting up 45 degrees toward +x reads as -45.
    Assert.Equal(-45.0, c.UpAngle, 6)
    ' Worked example: (2,2) minus the origin (1,2) is (1,0). Projected on the new y axis (1,1)/√2
    ' and the new x axis (1,-1)/√2, both coordinates are 1/√2.
    Dim p = c.XYtoNewXY(New struPoint(2, 2))
    Assert.Equal(Math.Sqrt(0.5), p.X, 6)
    Assert.Equal(Math.Sqrt(0.5), p.Y, 6)
  End Sub

  <Fact>
  Public Sub HandlesAreDraggedWithTheMouse()
    Dim f As New Form With {.ClientSize = New Size(200, 200)}
    Dim c As New ctrl2DCS With {.Size = New Size(200, 200)}
    f.Controls.Add(c)
    ' The form is shown so the child map is created and laid out before it is measured and
    ' clicked.
    f.Show()
    Try
      ' The first child control is the drawing surface that gets the mouse events.
      Dim map As Control = c.Controls(0)
      Assert.Equal(New Size(200, 200), map.Size)
      ' With 0..100 over 200 pixels there are 2 pixels per unit, and pixel y runs opposite to YUp.
      c.XLeft = 0 : c.XRight = 100 : c.YUp = 100 : c.YDown = 0
      c.Origin = New struPoint(50, 50)
      c.UpVector = New struPoint(0, 1)
      ' Forces a paint and pumps messages so the handles are placed before the synthetic mouse
      ' events arrive.
      map.Refresh()
      Application.DoEvents()
      Dim moved As Integer = 0
      AddHandler c.OriginPoingMoved, Sub() moved += 1
      ' The origin handle is drawn at pixel (100, 100); a few pixels off still grabs it.
      Fire(map, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 103, 98, 0))
      Fire(map, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 103, 98, 0))
      ' Worked example: dropping at pixel (150,50) gives x = 150/2 = 75 and y = (200-50)/2 = 75.
      Fire(map, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 150, 50, 0))
      Fire(map, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 150, 50, 0))
      ' The one drag move gives exactly one event; the mouse-up adds none.
      Assert.Equal(1, moved)
      Assert.Equal(75.0, c.Origin.X, 6)
      Assert.Equal(75.0, c.Origin.Y, 6)
    Finally
      ' Closing in Finally keeps a failed assertion from leaving the form open.
      f.Close()
    End Try
  End Sub

  <Fact>
  Public Sub PaintsWhileARangeIsStillEmpty()
    Dim c As New ctrl2DCS
    ' Only XLeft is set, so the other bounds keep their defaults; the test passes if the paint
    ' below does not throw.
    c.XLeft = -5
    Dim map As Control = c.Controls(0)
    Using bmp As New Bitmap(map.Width, map.Height)
      map.DrawToBitmap(bmp, New Rectangle(0, 0, map.Width, map.Height))
    End Using
  End Sub
End Class
