Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ctrlAngularCompass

Public Class AngularCompassTests
  ''' <summary>
  ''' Invokes a protected Control handler by name. Virtual dispatch runs the selector's override.
  ''' </summary>
  Private Shared Sub Fire(c As Control, name As String, e As EventArgs)
    GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
  End Sub

  <Fact>
  Public Sub AnglesAreAddedSortedDeletedAndCleared()
    Dim c As New InteractiveAngularSelector
    Dim added As New List(Of Single), removed As New List(Of Single)
    AddHandler c.NewAngleAdded, Sub(a) added.Add(a)
    AddHandler c.AngleRemoved, Sub(a) removed.Add(a)
    ' Angle 90 is added twice, but the duplicate is dropped. Angle 0 is always present without
    ' being added, and the list stays sorted.
    c.AddAngle(90) : c.AddAngle(45) : c.AddAngle(90) : c.AddAngle(270)
    Assert.Equal(New Single() {0, 45, 90, 270}, c.GetAngles())
    ' NewAngleAdded fires only for angles actually added: not for the duplicate, and not for the
    ' built-in 0.
    Assert.Equal(New Single() {90, 45, 270}, added.ToArray())
    ' Deleting 0 leaves it in place and raises no AngleRemoved.
    c.DeleteAngle(0)
    c.DeleteAngle(90)
    Assert.Equal(New Single() {0, 45, 270}, c.GetAngles())
    Assert.Equal(New Single() {90}, removed.ToArray())
    c.ClearAngles()
    ' ClearAngles goes back to the single built-in 0, not to an empty list.
    Assert.Equal(New Single() {0}, c.GetAngles())
  End Sub

  <Fact>
  Public Sub DeletingKeepsTheSelectionOnItsAngle()
    Dim c As New InteractiveAngularSelector
    c.AddAngle(45) : c.AddAngle(90) : c.AddAngle(180)
    ' Angles are now 0, 45, 90 and 180; index 0 selects 0.
    c.SelectedID = 0
    c.DeleteAngle(90)
    Assert.Equal("0", c.GetSelectAngle())
    ' After the delete, the list is 0, 45 and 180, so index 2 is 180.
    c.SelectedID = 2
    c.DeleteAngle(45)
    ' Deleting an angle before the selection shifts the index down by one, so it still points at
    ' 180.
    Assert.Equal(1, c.SelectedID)
    Assert.Equal("180", c.GetSelectAngle())
    ' An added angle that sorts before the selected one leaves the selection on its angle.
    c.AddAngle(90)
    Assert.Equal("180", c.GetSelectAngle())
  End Sub

  <Fact>
  Public Sub ClickOnALineSelectsItsAzimuth()
    Dim c As New InteractiveAngularSelector With {.Size = New Size(220, 220)}
    ' The list is 0, 90 and 180, so 90 sits at index 1.
    c.AddAngle(90) : c.AddAngle(180)
    Dim changed As Integer = 0
    AddHandler c.SelectedAzimuthAngleChanged, Sub() changed += 1
    ' 90 degrees points left of the centre (110, 110); the radius is 100.
    Dim onLine = New MouseEventArgs(MouseButtons.Left, 1, 60, 110, 0)
    ' Hovering first marks the line under the pointer; the click then selects it.
    Fire(c, "OnMouseMove", onLine)
    Fire(c, "OnMouseClick", onLine)
    Assert.Equal(1, c.SelectedID)
    Assert.Equal("90", c.GetSelectAngle())
    Assert.Equal(1, changed)
    Using bmp As New Bitmap(220, 220)
      c.DrawToBitmap(bmp, New Rectangle(0, 0, 220, 220))
      ' (110,160) is 50 pixels below the centre, on the 180 line, so it is painted. (150,150)
      ' touches no line and stays background.
      Assert.NotEqual(c.BackColor.ToArgb(), bmp.GetPixel(110, 160).ToArgb())
      Assert.Equal(c.BackColor.ToArgb(), bmp.GetPixel(150, 150).ToArgb())
    End Using
    ' A click off the lines selects the last hovered line, which follows a delete or a clear.
    Dim offLine = New MouseEventArgs(MouseButtons.Left, 1, 150, 150, 0)
    ' Hovers the 180 line, which becomes the last hovered line.
    Fire(c, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 110, 160, 0))
    ' The hovered line is deleted; the off-line click then lands on 90.
    c.DeleteAngle(180)
    Fire(c, "OnMouseClick", offLine)
    Assert.Equal("90", c.GetSelectAngle())
    ' 45 sorts before 90, and the hovered entry moves with it, so the click still gives 90.
    c.AddAngle(45)
    Fire(c, "OnMouseClick", offLine)
    Assert.Equal("90", c.GetSelectAngle())
    ' After a clear, only 0 remains to be picked.
    c.ClearAngles()
    Fire(c, "OnMouseClick", offLine)
    Assert.Equal("0", c.GetSelectAngle())
  End Sub
End Class
