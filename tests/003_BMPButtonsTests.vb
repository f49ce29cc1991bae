Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ctrlBMPButtons

''' <summary>
''' These tests drive a ctrlBitmapButtons without a window: mouse events are raised by calling the
''' protected Control handlers through reflection, and the painted result is read back with
''' DrawToBitmap. NewButtons builds two 20×20 layers, "a" at x 10 in toggle mode and "b" at x 60,
''' with a distinct solid colour for each state. With no border and a campus equal to the 100×100
''' control, one pixel at (20, 20) or (70, 20) shows which state a layer was drawn in. The facts
''' cover hover, toggle and non-toggle clicks, disabled layers, zero-size resizing and lookups
''' before any layer exists.
''' </summary>
Public Class BMPButtonsTests
  Private Shared Sub Fire(c As Control, name As String, e As EventArgs)
    GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
  End Sub

  Private Shared Function Solid(col As Color) As Bitmap
    Dim b As New Bitmap(20, 20)
    Using g = Graphics.FromImage(b) : g.Clear(col) : End Using
    Return b
  End Function

  Private Shared Function NewButtons() As ctrlBitmapButtons
    Dim c As New ctrlBitmapButtons With {.BorderStyle = BorderStyle.None, .Size = New Size(100, 100), .CampusSize = New Size(100, 100)}
    For Each item In {New With {.Name = "a", .X = 10}, New With {.Name = "b", .X = 60}}
      c.AddLayer(item.Name, New Point(item.X, 10))
      c.SetLayerOnBitmapLow(item.Name, Solid(Color.Red))
      c.SetLayerOnBitmapHigh(item.Name, Solid(Color.Lime))
      c.SetLayerOffBitmapLow(item.Name, Solid(Color.Blue))
      c.SetLayerOffBitmapHigh(item.Name, Solid(Color.Yellow))
      c.SetLayerDisabledBitmap(item.Name, Solid(Color.Gray))
      c.SetLayerControlMask(item.Name, Solid(Color.White))
      c.SetLayerEnabled(item.Name)
    Next
    c.SetLayerToggleMode("a", True)
    c.Activate()
    Return c
  End Function

  Private Shared Function PixelAt(c As Control, x As Integer, y As Integer) As Integer
    Using bmp As New Bitmap(c.Width, c.Height)
      c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
      Return bmp.GetPixel(x, y).ToArgb()
    End Using
  End Function

  <Fact>
  Public Sub HoverHighlightsAndClicksToggleOrSwitchOn()
    Dim c = NewButtons()
    Dim clicked As New List(Of String)
    AddHandler c.ClickOnLayer, Sub(n) clicked.Add(n)
    Dim at = New MouseEventArgs(MouseButtons.Left, 1, 20, 20, 0)
    ' The private background bitmap is captured before the hover so its disposal can be checked
    ' afterwards.
    Dim before = CType(GetType(ctrlBitmapButtons).GetField("mBG", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), Bitmap)

    Fire(c, "OnMouseMove", at)
    ' The background the hover replaced has been released.
    Assert.Throws(Of ArgumentException)(Function() before.Width)
    ' Yellow is the off-high image, meaning the layer is hovered but not on.
    Assert.Equal(Color.Yellow.ToArgb(), PixelAt(c, 20, 20))
    Fire(c, "OnMouseClick", at)
    Assert.True(c.GetLayerStatus("a"))
    Assert.Equal(Color.Lime.ToArgb(), PixelAt(c, 20, 20))
    Fire(c, "OnMouseClick", at)
    ' The upper-case "A" still finds layer a.
    Assert.False(c.GetLayerStatus("A"))

    Dim onB = New MouseEventArgs(MouseButtons.Left, 1, 70, 20, 0)
    Fire(c, "OnMouseMove", onB)
    Fire(c, "OnMouseClick", onB)
    ' The second click leaves b on and raises no second event, as the expected click list shows.
    Fire(c, "OnMouseClick", onB)
    Assert.True(c.GetLayerStatus("b"))
    Assert.Equal({"a", "a", "b"}, clicked)
    ' With the pointer over b, layer a falls back to its off-low image.
    Assert.Equal(Color.Blue.ToArgb(), PixelAt(c, 20, 20))
  End Sub

  <Fact>
  Public Sub DisabledLayerIgnoresTheMouseAndStatusIsSetByCode()
    Dim c = NewButtons()
    c.SetLayerDisabled("a")
    c.SetLayerStatus("b", True)
    Dim clicked As Integer = 0
    AddHandler c.ClickOnLayer, Sub(n) clicked += 1
    Dim at = New MouseEventArgs(MouseButtons.Left, 1, 20, 20, 0)
    Fire(c, "OnMouseMove", at)
    Fire(c, "OnMouseClick", at)
    Assert.Equal(0, clicked)
    Assert.False(c.IsLayerEnabled("a"))
    ' Gray is a's disabled image; b was set on by code without a hover, so it shows red, the
    ' on-low image.
    Assert.Equal(Color.Gray.ToArgb(), PixelAt(c, 20, 20))
    Assert.Equal(Color.Red.ToArgb(), PixelAt(c, 70, 20))
  End Sub

  <Fact>
  Public Sub ResizedToNothingAndBackDrawsTheLayersAgain()
    Dim c = NewButtons()
    c.Size = New Size(0, 100)
    c.Size = New Size(100, 0)
    ' A status change made while the height is zero must still show once the size comes back.
    c.SetLayerStatus("a", True)
    c.Size = New Size(100, 100)
    Assert.Equal(Color.Red.ToArgb(), PixelAt(c, 20, 20))
  End Sub

  <Fact>
  Public Sub NameLookupsBeforeAnyLayerFindNothing()
    Dim c As New ctrlBitmapButtons
    ' With no layers present, the setter does not throw and unknown names read False.
    c.SetLayerStatus("input", True)
    Assert.False(c.GetLayerStatus("input"))
    Assert.False(c.IsLayerEnabled("input"))
  End Sub
End Class
