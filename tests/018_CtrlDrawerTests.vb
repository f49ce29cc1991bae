Imports System.IO
Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit
Imports MathTool
Imports ctrlDrawer

' Starts the SollaTor host stand-in (stubs/SollaTor) on its own port for the export test.
Public Class CtrlDrawerHostFixture
    Implements IDisposable

    ''' <summary>
    ''' One port for the whole class: the fixture starts the host on it, and every test instance
    ''' sets it again.
    ''' </summary>
    Public Const Port As String = "47181"
    Public Host As Process

    Public Sub New()
        ' Set before the start so the host, launched without the shell, inherits it.
        Environment.SetEnvironmentVariable("DDE_PORT", Port)
        ' The host executable is looked for beside the test assembly.
        Host = Process.Start(New ProcessStartInfo(Path.Combine(Path.GetDirectoryName(GetType(CtrlDrawerHostFixture).Assembly.Location), "SollaTor.exe")) With {.UseShellExecute = False})
        ' The constructor blocks here with the process and port, so no test runs before this wait
        ' returns.
        HostStandIn.WaitUntilListening(Host, Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Host.HasExited Then Host.Kill()
    End Sub
End Class

''' <summary>
''' xUnit builds one CtrlDrawerHostFixture for the class but a new instance of this class per test,
''' so each test starts with a fresh form and default lens, and Dispose closes them afterwards.
''' </summary>
Public Class CtrlDrawerTests
    Implements IClassFixture(Of CtrlDrawerHostFixture)
    Implements IDisposable

    Private ReadOnly F As New Form With {.ClientSize = New Size(400, 400)}
    Private ReadOnly D As New Global.ctrlDrawer.ctrlDrawer With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Counts ObjectAdded events from construction on; the load test expects exactly one.
    ''' </summary>
    Private mAdded As Integer

    Public Sub New(ByVal fixture As CtrlDrawerHostFixture)
        ' Environment variables are process-wide, so each test instance sets the fixture's port
        ' again before the control can read it.
        Environment.SetEnvironmentVariable("DDE_PORT", CtrlDrawerHostFixture.Port)
        ' Attached before the form is shown, so the object the control adds while loading is
        ' counted.
        AddHandler D.ObjectAdded, Sub() mAdded += 1
        F.Controls.Add(D)
        F.Show()
        ' One paint before any test reads state, so drawn and traced data exist from the start.
        Paint()
    End Sub

    ' Draws the canvas as the message loop would; drawing also traces the rays.
    Private Sub Paint()
        D.Refresh()
        ' DoEvents then runs any messages the refresh left queued.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Close()
        F.Dispose()
    End Sub

    ' The canvas is the designer's picture box; its mouse events are raised as Windows would.
    Private Sub Mouse(ByVal name As String, ByVal button As MouseButtons, ByVal p As Point)
        ' The canvas is read as a non-public instance property of the control.
        Dim pic As PictureBox = CType(D.GetType().GetProperty("picCanvas", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(D), PictureBox)
        ' Invoking Control's protected On* method on the picture box runs the drawer's handlers as
        ' a real mouse event would.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pic, {New MouseEventArgs(button, 1, p.X, p.Y, 0)})
    End Sub

    Private Sub Drag(ByVal a As Point, ByVal b As Point)
        ' The hover without a button comes first so the control can see what lies under the mouse
        ' before the press; only one move happens while the button is held.
        Mouse("OnMouseMove", MouseButtons.None, a)
        Mouse("OnMouseDown", MouseButtons.Left, a)
        Mouse("OnMouseMove", MouseButtons.Left, b)
        Mouse("OnMouseUp", MouseButtons.Left, b)
    End Sub

    Private Function PointAt(ByVal x As Single, ByVal y As Single) As cSegmentPoint
        For Each p As cSegmentPoint In D.SegmentPoint
            ' Positions are Single, so a 0.001 tolerance stands in for equality; Nothing comes
            ' back when no point matches.
            If Math.Abs(p.Position.X - x) < 0.001 AndAlso Math.Abs(p.Position.Y - y) < 0.001 Then Return p
        Next
        Return Nothing
    End Function

    Private Function TopSegment() As cSegment
        For Each s As cSegment In D.Segment
            ' Both ends above y = 7 picks the face at y = 7.5 of the default lens and skips the
            ' sides, which reach down to y = 0; the first match is returned.
            If s.StartSegPnt.Position.Y > 7 AndAlso s.EndSegPnt.Position.Y > 7 Then Return s
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Load_BuildsTheDefaultMirroredLens()
        Assert.Equal(1, mAdded)
        Assert.Equal(4, D.SegmentPoint.Count)
        Assert.Equal(4, D.Segment.Count)
        ' Item 1 is the default lens; after a second object is added, item 2 is the new one.
        Assert.Equal(1.5F, CType(D.ObjectInfo(1), cObjectInfo).RefractiveIndex)
        For Each p As cSegmentPoint In D.SegmentPoint
            Assert.Equal(7.5F, Math.Abs(p.Position.X))
            Assert.Equal(-p.Position.X, D.GetMirrorPnt(p).Position.X)
        Next
        ' The top face runs from x = −7.5 to 7.5 across the axis, and no separate mirror curve is
        ' expected for it.
        Assert.Null(D.GetMirrorCurve(TopSegment()))
    End Sub

    <Fact>
    Public Sub MouseDrag_MovesThePointAndItsMirror()
        Dim p As cSegmentPoint = PointAt(-7.5F, 7.5F)
        Dim a As Point = D.ConvertRealPosToMousePos(p.Position)
        Mouse("OnMouseMove", MouseButtons.None, a)
        ' The hover alone makes the point MouseOnObject, before any button is pressed.
        Assert.Same(p, D.MouseOnObject)
        Dim b As New Point(a.X - 20, a.Y - 30)
        Drag(a, b)
        ' The expected position is the drop pixel converted back to data units, so the check holds
        ' at any zoom.
        Dim expect As PointF = D.ConvertMousePosToRealPos(b)
        Assert.Equal(expect.X, p.Position.X, 3)
        Assert.Equal(expect.Y, p.Position.Y, 3)
        Dim m As cSegmentPoint = D.GetMirrorPnt(p)
        Assert.Equal(-expect.X, m.Position.X, 3)
        Assert.Equal(expect.Y, m.Position.Y, 3)
    End Sub

    <Fact>
    Public Sub Pan_MovesTheViewOnlyWhileTheButtonIsDown()
        Dim pic As PictureBox = CType(D.GetType().GetProperty("picCanvas", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(D), PictureBox)
        ' Panning is chosen by putting the hand cursor on the canvas before the drag.
        pic.Cursor = Cursors.Hand
        Dim c0 As PointF = D.CenterPos()
        Dim a As New Point(50, 50)
        Drag(a, New Point(90, 50))
        Dim c1 As PointF = D.CenterPos()
        ' Dragging 40 pixels to the right moves the view centre left by more than 1 data unit,
        ' with y unchanged.
        Assert.True(c1.X < c0.X - 1)
        Assert.Equal(c0.Y, c1.Y, 1)
        ' A move with no button afterwards must leave the centre where the drag ended.
        Mouse("OnMouseMove", MouseButtons.None, New Point(150, 150))
        Assert.Equal(c1.X, D.CenterPos().X, 3)
    End Sub

    <Fact>
    Public Sub ZoomBox_ZoomsOntoTheBoxAndEnds()
        Dim pic As PictureBox = CType(D.GetType().GetProperty("picCanvas", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(D), PictureBox)
        ' The cross cursor chooses the zoom box instead.
        pic.Cursor = Cursors.Cross
        Dim w As Single = D.DataRange.Width
        Dim centre As PointF = D.ConvertMousePosToRealPos(New Point(150, 150))
        ' The 100-pixel box is a quarter of the 400-pixel canvas, so the range width should drop
        ' to w/4, centred on pixel (150, 150) as converted before the zoom.
        Drag(New Point(100, 100), New Point(200, 200))
        Assert.Equal(w / 4, D.DataRange.Width, 3)
        Assert.Equal(centre.X, D.CenterPos().X, 1)
        Assert.Equal(centre.Y, D.CenterPos().Y, 1)
        ' The zoom ended with the button: moving on changes nothing.
        Mouse("OnMouseMove", MouseButtons.None, New Point(300, 300))
        Mouse("OnMouseUp", MouseButtons.Left, New Point(300, 300))
        Assert.Equal(w / 4, D.DataRange.Width, 3)
    End Sub

    <Fact>
    Public Sub ViewRotation_TurnsTheAxisAndDrawsTheAxisIcon()
        Dim errors As New List(Of Exception)
        Dim h As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        ' Exceptions thrown while painting reach Application.ThreadException instead of failing
        ' the test, so they are collected and checked; the handler is removed in Finally because
        ' the event is shared across the application.
        AddHandler Application.ThreadException, h
        Try
            D.CWRotateSymmetricAxis()
            Paint()
            ' The symmetry axis (data +Y) now points to the right of the screen.
            Dim c As Point = D.ConvertRealPosToMousePos(New PointF(0, 5))
            ' Two data points 5 apart along +Y must land on the same screen row, the farther one
            ' more than 10 pixels to the right.
            Dim q As Point = D.ConvertRealPosToMousePos(New PointF(0, 10))
            Assert.True(q.X > c.X + 10)
            Assert.InRange(q.Y - c.Y, -1, 1)
            Assert.Empty(errors)
        Finally
            RemoveHandler Application.ThreadException, h
        End Try
    End Sub

    Private Shared Function MenuOf(ByVal owner As Object, ByVal declaring As Type) As ContextMenuStrip
        ' GetField with NonPublic does not return private fields declared in a base type, so the
        ' type that declares mPopupMenu is passed in.
        Return CType(declaring.GetField("mPopupMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(owner), ContextMenuStrip)
    End Function

    <Fact>
    Public Sub PopupMenus_AddAndDeleteObjectsAndSegmentPoints()
        ' Right click on the empty canvas: New Object.
        Dim empty As Point = D.ConvertRealPosToMousePos(New PointF(0, -12))
        Mouse("OnMouseMove", MouseButtons.None, empty)
        Mouse("OnMouseDown", MouseButtons.Right, empty)
        MenuOf(D, GetType(Global.ctrlDrawer.ctrlDrawer)).Items("New Object").PerformClick()
        Assert.Equal(2, D.ObjectInfo.Count)
        ' The new object brings four more segments, 8 in all.
        Assert.Equal(8, D.Segment.Count)
        Dim obj As cObjectInfo = CType(D.ObjectInfo(2), cObjectInfo)
        ' The new object's own menu deletes it, leaving the lens with its four points.
        MenuOf(obj, GetType(cObjectInfo)).Items("Delete").PerformClick()
        Assert.Equal(1, D.ObjectInfo.Count)
        Assert.Equal(4, D.SegmentPoint.Count)

        ' Right click on the top face: Add Segment Point splits it at the click and its mirror.
        Dim top As cSegment = TopSegment()
        ' (3, 7.5) lies on the top face, so the hover makes that face MouseOnObject for the right
        ' click.
        Dim at As Point = D.ConvertRealPosToMousePos(New PointF(3, 7.5F))
        Mouse("OnMouseMove", MouseButtons.None, at)
        Assert.Same(top, D.MouseOnObject)
        Mouse("OnMouseDown", MouseButtons.Right, at)
        MenuOf(top, GetType(cSegment)).Items("Add Segment Point").PerformClick()
        ' A point at the click and its mirror at x = −3 split the top face into three, so points
        ' and segments both go from 4 to 6.
        Assert.Equal(6, D.SegmentPoint.Count)
        Assert.Equal(6, D.Segment.Count)
        Dim added As cSegmentPoint = Nothing
        For Each p As cSegmentPoint In D.SegmentPoint
            ' The 0.2 tolerance allows for the click being rounded to a whole pixel.
            If Math.Abs(p.Position.X - 3) < 0.2 Then added = p
        Next
        Assert.Equal(-added.Position.X, D.GetMirrorPnt(added).Position.X)
        ' Deleting the added point through its own menu is expected to remove its mirror too and
        ' rejoin the top face as one line.
        added.PopupMenu.Items("Delete").PerformClick()
        Assert.Equal(4, D.SegmentPoint.Count)
        Assert.Equal(4, D.Segment.Count)
        Assert.IsType(Of cLine)(TopSegment())
    End Sub

    <Fact>
    Public Sub RayAddedByMouse_RefractsThroughTheLensBySnellsLaw()
        Dim added As c2DRay = Nothing
        AddHandler D.RayAdded, Sub(s, r) added = r
        D.InterfaceMode = Global.ctrlDrawer.ctrlDrawer.InterfaceModes.RayAdder
        ' The drag gives a ray from (−3, 12) toward (−1, 9), direction (2, −3); falling 4.5 to the
        ' top face moves it 3 right, so it enters at x = 0.
        Drag(D.ConvertRealPosToMousePos(New PointF(-3, 12)), D.ConvertRealPosToMousePos(New PointF(-1, 9)))
        ' The ray passed out by RayAdded must be the first entry of Raypool.
        Assert.Same(added, D.Raypool(1))
        ' Tracing happens while drawing, so the history is filled only after Paint.
        Paint()
        Dim h() As c2DRay = added.RayHistory
        Assert.Equal(4, h.Length)
        ' Into the glass through the top face (y = 7.5), out through the bottom (y = 0).
        Assert.Equal(7.5, h(1).Origin.Y, 3)
        Assert.Equal(0, h(2).Origin.Y, 3)
        Dim sinIn As Double = Math.Abs(h(0).Direction.X) / h(0).Direction.Length
        Dim sinGlass As Double = Math.Abs(h(1).Direction.X) / h(1).Direction.Length
        Dim sinOut As Double = Math.Abs(h(2).Direction.X) / h(2).Direction.Length
        ' With sin = 2 / √13 ≈ 0.555 outside, index 1.5 gives about 0.370 in the glass; falling
        ' 7.5 then moves the ray about 3 right, so it leaves the bottom near x = 3, inside the
        ' lens. Parallel faces make the exit angle equal the entry angle.
        Assert.Equal(sinIn, 1.5 * sinGlass, 4)
        Assert.Equal(sinIn, sinOut, 4)
        Assert.True(h(1).Direction.Y < 0 AndAlso h(2).Direction.Y < 0)
    End Sub

    <Fact>
    Public Sub PickupsAndVariables_AreEvaluatedAgain()
        Dim src As cSegmentPoint = PointAt(-7.5F, 7.5F)
        Dim dst As cSegmentPoint = PointAt(-7.5F, 0)
        Assert.True(D.IsPickupStringValid("spy(" & src.ID & ") - 2"))
        ' dst's y is tied to src's y minus 2, and dst's mirror follows, so setting src to 9 should
        ' move both to 7.
        D.AddPickup(dst, cPickupItem.Types.PosY, "spy(" & src.ID & ") - 2")
        D.SetValue(src, cVariableItem.VariableItem.PosY, 9)
        Assert.Equal(7.0F, dst.Position.Y, 4)
        Assert.Equal(7.0F, D.GetMirrorPnt(dst).Position.Y, 4)

        D.SegmentChangeType(TopSegment(), "Sphere")
        ' TopSegment is fetched again after the type change and cast to the sphere it now returns.
        Dim sph As cSphere = CType(TopSegment(), cSphere)
        ' The radius variable gets the bounds 8 and 20; 10 lies between them and exceeds the
        ' half-chord of 7.5, so an arc can span the 15-wide face.
        D.AddVariable(sph, cVariableItem.VariableItem.SphereRadius, 8, 20)
        D.SetValue(sph, cVariableItem.VariableItem.SphereRadius, 10)
        sph.EvaluateCurve()
        Assert.Equal(10.0F, D.GetVariable(sph, cVariableItem.VariableItem.SphereRadius).Value, 3)
        ' Every point of the arc is 10 from the centre.
        For Each q As PointF In sph.EvaluateCurve(9)
            ' Each of the nine sampled arc points must lie 10 from Center, to two places.
            Assert.Equal(10.0, Math.Sqrt((q.X - sph.Center.X) ^ 2 + (q.Y - sph.Center.Y) ^ 2), 2)
        Next
    End Sub

    <Fact>
    Public Sub Conic_SetByItsConstantAndCurvature_RunsThroughBothEnds()
        D.SegmentChangeType(TopSegment(), "Conic")
        Dim c As cConic = CType(TopSegment(), cConic)
        ' Constant -2 with curvature 0 is the cone y = |x| from (-7.5, 7.5) to (7.5, 7.5).
        c.SetCCandCV(-2, 0)
        For Each q As PointF In c.EvaluateCurve(11)
            Assert.Equal(CDbl(Math.Abs(q.X)), CDbl(q.Y), 3)
        Next
        ' Constant -1 is a parabola: with curvature 0.05 it is y = (x^2 + 243.75) / 40.
        c.SetCCandCV(-1, 0.05)
        ' Curvature 0.05 is a radius of 20, giving the x²/40 term; the ends check out as (7.5² +
        ' 243.75) / 40 = 300 / 40 = 7.5, and the vertex lies at 243.75 / 40 ≈ 6.09.
        For Each q As PointF In c.EvaluateCurve(11)
            Assert.Equal((q.X ^ 2 + 243.75) / 40, CDbl(q.Y), 3)
        Next
    End Sub

    <Fact>
    Public Sub SphericalTopFace_DoesNotOverlapTheSidesItMeets()
        ' The lens drawn ten times larger, 150 wide, with a top face of radius 310: the face
        ' meets each side only at their shared point, wherever rounding puts the crossing.
        For Each p As cSegmentPoint In D.SegmentPoint
            ' Scaling every point by 10 puts the sides at x = ±75 and the top face at y = 75.
            p.Position = New PointF(p.Position.X * 10, p.Position.Y * 10)
        Next
        D.SegmentChangeType(TopSegment(), "Sphere")
        ' A radius of 310 over the 150-wide face bulges it by 310 − √(310² − 75²) ≈ 9.2.
        D.SetValue(TopSegment(), cVariableItem.VariableItem.SphereRadius, 310)
        Assert.False(D.IsModelOverlapping())
    End Sub

    <Fact>
    Public Sub SavedDesign_ReopensEqual()
        D.SegmentChangeType(TopSegment(), "Sphere")
        D.SetValue(TopSegment(), cVariableItem.VariableItem.SphereRadius, 12)
        TopSegment().Name = "TopFace"
        Dim dst As cSegmentPoint = PointAt(-7.5F, 0)
        ' dst's y becomes src's y minus 7.5, which is 0 now, so nothing moves until the reopened
        ' design is changed.
        D.AddPickup(dst, cPickupItem.Types.PosY, "spy(" & PointAt(-7.5F, 7.5F).ID & ") - 7.5")
        ' A bounded variable on the top right point and a ray with ID 4 are saved along with the
        ' points.
        D.AddVariable(PointAt(7.5F, 7.5F), cVariableItem.VariableItem.PosY, 5, 9)
        Dim r As New c2DRay With {.Origin = New struPoint(-3, 12), .Direction = New struPoint(0, -1), .ID = 4}
        D.Raypool.Add(r)
        Paint()
        Dim f1 As String = Path.GetTempFileName(), f2 As String = Path.GetTempFileName()
        Try
            D.SaveFile(f1)
            ' NewDesign must empty the segments, so the reload cannot pass by leaving the old
            ' design in place.
            D.NewDesign()
            Assert.Equal(0, D.Segment.Count)
            D.LoadFile(f1)
            D.SaveFile(f2)
            Dim t1 As String = File.ReadAllText(f1), t2 As String = File.ReadAllText(f2)
            ' Saving the reopened design must give the same text from the first [cSegmentPoint]
            ' section on; anything before it is left out of the comparison.
            Assert.Equal(t1.Substring(t1.IndexOf("[cSegmentPoint]")), t2.Substring(t2.IndexOf("[cSegmentPoint]")))
            Assert.Equal("TopFace", TopSegment().Name)
            CType(TopSegment(), cSphere).EvaluateCurve()
            ' The radius is read only after EvaluateCurve has run on the reopened sphere.
            Assert.Equal(12.0, CType(TopSegment(), cSphere).Radius, 3)
            ' The reopened pickup acts on the reopened points.
            D.SetValue(PointAt(-7.5F, 7.5F), cVariableItem.VariableItem.PosY, 8.5F)
            Assert.NotNull(PointAt(-7.5F, 1.0F))
        Finally
            File.Delete(f1) : File.Delete(f2)
        End Try
    End Sub

    <Fact>
    Public Sub VariableOnTheNegativeSideCurve_IsFoundAndRemoved()
        Dim left As cSegment = Nothing
        For Each s As cSegment In D.Segment
            ' Both ends at negative x picks the left side of the lens, whose points lie at x =
            ' −7.5.
            If s.StartSegPnt.Position.X < 0 AndAlso s.EndSegPnt.Position.X < 0 Then left = s
        Next
        D.SegmentChangeType(left, "Sphere")
        For Each s As cSegment In D.Segment
            ' The scan is repeated after SegmentChangeType so that left refers to the segment held
            ' in the collection after the change.
            If s.StartSegPnt.Position.X < 0 AndAlso s.EndSegPnt.Position.X < 0 Then left = s
        Next
        D.AddVariable(left, cVariableItem.VariableItem.SphereRadius, 8, 20)
        ' One variable is found for the left side, and removing it leaves none at all.
        Assert.Equal(1, D.GetVariables(left).Length)
        D.RemoveVariable(left, cVariableItem.VariableItem.SphereRadius)
        Assert.Equal(0, D.GetVariables().Count)
    End Sub

    <Fact>
    Public Sub SavedVariable_KeepsAColonInItsDescription()
        ' The description is the last argument; after a save and reload, item 1 must carry it with
        ' its colon and the text after it.
        D.AddVariable(PointAt(7.5F, 7.5F), cVariableItem.VariableItem.PosY, 5, 9, "Top: height")
        Dim f As String = Path.GetTempFileName()
        Try
            D.SaveFile(f)
            D.LoadFile(f)
            Assert.Equal("Top: height", CType(D.GetVariables()(1), cVariableItem).Description)
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub RayText_WithALabelButNoValue_IsRejected()
        ' A "[cRay]" block whose "Origin" label has no value line after it must yield Nothing
        ' rather than a ray.
        Assert.Null(c2DRay.StringToObject("[cRay]" & vbCrLf & "Origin" & vbCrLf))
    End Sub

    <Fact>
    Public Sub Trace_HitsALineDrawnInHundredsOfUnits()
        Dim line As New cLine(New Drawing2D.Matrix())
        line.StartSegPnt = New cSegmentPoint(0) With {.Position = New PointF(100, 100)}
        line.EndSegPnt = New cSegmentPoint(1) With {.Position = New PointF(500, 200)}
        For Each x As Single In {120, 130, 140, 220, 400}
            ' A ray straight down from y = 600 meets the line from (100, 100) to (500, 200), slope
            ' 1/4, at y = 100 + (x − 100) / 4, e.g. 130 at x = 220 and 175 at x = 400.
            Dim tr As New c2DRaytrace(line, New c2DRay With {.Origin = New struPoint(x, 600), .Direction = New struPoint(0, -1)})
            ' Every start x lies between 100 and 500, so each ray must hit the line.
            Assert.NotEqual(c2DRaytrace.TraceResults.NoIntersection, tr.Trace())
            Assert.Equal(100 + (x - 100) / 4, tr.OutgoingRay.Origin.Y, 2)
        Next
    End Sub

    <Fact>
    Public Sub RadialSymmetryExport_BuildsTheNamedSolidInTheHost()
        TopSegment().Name = "TopFace"
        ' The export returns the name it was given for the solid built in the host.
        Assert.Equal("Lens18", D.GenerateObjectInTP(0, "Lens18", 0))
        ' A separate connection asks the host whether the solid and the face named TopFace exist,
        ' then closes its DDE link.
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        Assert.True(tp.EntityExists("Lens18"))
        Assert.True(tp.EntityExists("TopFace"))
        tp.CloseDDE()
    End Sub
End Class
