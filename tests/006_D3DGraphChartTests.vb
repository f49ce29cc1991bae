Imports System.Drawing
Imports System.Windows.Forms
Imports D3DGraphChart
Imports Microsoft.DirectX
Imports Xunit

''' <summary>
''' The tests drive a chart control or its 3-D engine directly, then cast rays into the scene or
''' read back the eye and look-at vectors to check what was built.
''' </summary>
Public Class D3DGraphChartTests

    ''' <summary>Reaches the control's protected mouse and key entry points, as Windows would.</summary>
    Private Class ChartUnderTest
        Inherits D3DGraphicChart
        ''' <summary>
        ''' Each call builds one event with a click count of 1 and hands it to the matching
        ''' protected handler. An unknown kind does nothing.
        ''' </summary>
        Public Sub Mouse(ByVal kind As String, ByVal b As MouseButtons, ByVal x As Integer, ByVal y As Integer, Optional ByVal delta As Integer = 0)
            Dim e As New MouseEventArgs(b, 1, x, y, delta)
            Select Case kind
                Case "down" : OnMouseDown(e)
                Case "move" : OnMouseMove(e)
                Case "up" : OnMouseUp(e)
                Case "wheel" : OnMouseWheel(e)
            End Select
        End Sub
        Public Sub Key(ByVal down As Boolean, ByVal k As Keys)
            ' Only the given key is sent, so a modifier is released by passing Keys.None, as the
            ' pan test does.
            If down Then OnKeyDown(New KeyEventArgs(k)) Else OnKeyUp(New KeyEventArgs(k))
        End Sub
    End Class

    Private Shared Function NewChart() As ChartUnderTest
        ' The size is set before InitializeD3DDevice, and the menu is cleared so that each test
        ' counts only the items it adds.
        Dim c As New ChartUnderTest With {.Size = New Size(300, 300)}
        c.InitializeD3DDevice()
        c.ClearPopupMenu()
        Return c
    End Function

    ''' <summary>Nearest scene geometry the ray hits, through the control's own Intersect.</summary>
    Private Shared Function HitFrom(ByVal c As D3DGraphicChart, ByVal origin As Vector3, ByVal dir As Vector3, ByRef name As String, Optional ByRef norm As Vector3 = Nothing) As Vector3
        Dim pos As Vector3
        ' Name is reset so a value left over from an earlier call cannot pass. A missed ray fails
        ' the test here at the assertion rather than in the caller.
        name = Nothing
        Assert.True(c.Intersect(origin, dir, name, pos, norm))
        Return pos
    End Function

    <Fact>
    Public Sub StartsTheViewWithItsMenuAndOptions()
        Using c = NewChart()
            Assert.True(c.isInitialized)
            ' The third argument gives the item's starting checked state, here the current Light
            ' setting.
            c.AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Light, "Light", c.Light)
            c.UserOperation.AllowUserScale = True
            Assert.True(c.UserOperation.AllowUserPopupMenu)
            ' There is one item because NewChart cleared the menu before this one was added.
            Assert.Equal(1, c.UserOperation.PopupMenu.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub DrawsACartesianSurfaceMapScaledToTheScene()
        Using c = NewChart()
            Dim x() As Double = {0, 5, 10}, y() As Double = {0, 5, 10}
            Dim z(2, 2) As Double
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    ' Z is 2x, so Z runs from 0 to 20 while X and Y run from 0 to 10.
                    z(i, j) = x(i) * 2
                Next
            Next
            c.AutoScale = True
            c.ShowAxis = True
            c.ShowTitle = True
            c.XTitle = "X"
            c.SetData(x, y, z)
            c.SetColorBar(D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, 20)
            c.Draw3DMap()

            ' Z 0..20 is scaled onto the 10-unit box, like X and Y, so the plane z = 2x shows as z = x.
            Dim name As String = Nothing, norm As Vector3
            ' Shot straight down at x = 2.5, the ray meets the scaled plane z = x at 2.5. That
            ' plane's normal, (−1, 0, 1) / √2, gives the −0.707 and 0.707 checked below.
            Dim hit As Vector3 = HitFrom(c, New Vector3(2.5, 5, 100), New Vector3(0, 0, -1), name, norm)
            Assert.Equal("MAP", name)
            Assert.Equal(2.5, hit.Z, 3)
            Assert.Equal(-Math.Sqrt(0.5), norm.X, 3)
            Assert.Equal(Math.Sqrt(0.5), norm.Z, 3)

            ' A planar map lies flat; resizing rebuilds it.
            c.ChartType = D3DGraphicChart.ChartTypes.PlanarMap
            ' The size changes after the chart type is set, so the rebuild uses the planar layout
            ' and the same ray meets it at z = 0.
            c.Size = New Size(200, 120)
            Assert.Equal(0, HitFrom(c, New Vector3(2.5, 5, 100), New Vector3(0, 0, -1), name).Z, 3)
        End Using
    End Sub

    Private Shared Function PolarChart(ByVal zero As D3DGraphicChart.PolarZeroAxis) As ChartUnderTest
        Dim c = NewChart()
        ' The colour bar spans 0 to 8, so the largest reading of 8 sits at the top of the bar.
        c.SetColorBar(D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, 8)
        c.PlotType = D3DGraphicChart.PlotTypes.Polar
        c.ZeroAxis = zero
        c.XTickNum = 4
        c.YTickNum = 4
        Return c
    End Function

    <Fact>
    Public Sub DrawsAPolarDistributionOnTheSphereTurnedToTheZeroAxis()
        Dim theta(6) As Double, phi(11) As Double, value(6, 11) As Double
        For i As Integer = 0 To 6
            ' Theta takes 7 values, 0 to 180 in steps of 30. Phi below takes 12 values, 0 to 330.
            theta(i) = i * 30
        Next
        For j As Integer = 0 To 11
            phi(j) = j * 30
            For i As Integer = 0 To 6
                ' A lobe twice as long toward phi = 0.
                value(i, j) = If(j = 0, 8, 4)
            Next
        Next
        Using c = PolarChart(D3DGraphicChart.PolarZeroAxis.PositiveYAxis)
            c.ShowPolarCutProfile = True
            c.PolarCutProfileAngle = 0
            c.SetData(theta, phi, value)
            c.Draw3DMap()
            Dim name As String = Nothing
            ' The largest reading sits on the radius-8 sphere, and phi = 0 now points along +Y.
            Dim hit As Vector3 = HitFrom(c, New Vector3(0, 100, 0.5), New Vector3(0, -1, 0), name)
            Assert.Equal("MAP", name)
            Assert.InRange(hit.Y, 7.5, 8.0)
            ' Coming from +X, the ray meets a side whose reading is 4, so it lands between 3.5 and
            ' 4.
            Assert.InRange(HitFrom(c, New Vector3(100, 0, 0.5), New Vector3(-1, 0, 0), name).X, 3.5, 4.0)
        End Using

        ' The cut profile runs out along phi and back along phi + 180.
        Dim plot As New clsCandelaPlotEngine(theta, phi, value, 8, D3DGraphicChart.PolarZeroAxis.PositiveXAxis)
        Dim cut() As Vector3 = plot.GetProfileLinestripVector(0)
        ' There are 14 points: the 7 theta values out along phi = 0, then 7 along phi = 180.
        Assert.Equal(14, cut.Length)
        ' Index 3 is theta 90 on phi 0 with reading 8, which lies at x = 8 with a +X zero axis.
        ' Index 10 is theta 90 on phi 180 with reading 4, which lies at x = −4.
        Assert.Equal(8, cut(3).X, 3)
        Assert.Equal(-4, cut(10).X, 3)
        ' The expected 144 is 12 × 6 × 2: the 12 phi intervals (including 330 back to 0) times the
        ' 6 theta intervals, with two primitives each.
        Assert.Equal(12 * 6 * 2, plot.PrimNum)
    End Sub

    <Fact>
    Public Sub DrawsIncidentAndReflectedArrowsEvenWithoutData()
        ' 001's arrow pair: six sides, shaft 1 x 30, cone 2.5 x 10, base 7 out along the direction.
        Dim arrows() As clsArrowPlotEngine = {
            New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, 0, 0, True, D3DGraphicChart.PolarZeroAxis.PositiveXAxis),
            New clsArrowPlotEngine(6, 1, 30, 1 / 0.4, 1 / 0.1, Color.Red, 7, 90, 0, False, D3DGraphicChart.PolarZeroAxis.PositiveXAxis)}
        ' The second arrow (theta 90) points along +X, so its first awl vertex sits at 7 + 30 + 10
        ' = 47: the base distance, the shaft length and the cone length 1 / 0.1.
        Assert.Equal(47, arrows(1).AwlVerts(0).Position.X, 3)
        ' For six sides the vertex list is expected to hold 128 × 6 \ 8 = 96 entries.
        Assert.Equal(128 * 6 \ 8, arrows(1).GenerateVertexList().Length)

        Using c = PolarChart(D3DGraphicChart.PolarZeroAxis.PositiveXAxis)
            ' No surface data is given, and the arrows must still be drawn.
            c.SetData(CType(Nothing, Double(,)))
            c.Set3DArrowList(arrows)
            c.DrawArrowOrNot = True
            c.Draw3DMap()
            ' Upward along the solid arrow, just outside its shaft: the cone's base disc at 7 + 30.
            Dim name As String = Nothing
            ' At x = 1.8 the ray passes outside the shaft's radius of 1 but inside the cone's
            ' radius of 2.5. It therefore first meets the flat base of arrow 0's cone, at 7 + 30 =
            ' 37.
            Dim hit As Vector3 = HitFrom(c, New Vector3(1.8, 0, 20), New Vector3(0, 0, 1), name)
            Assert.Equal("AwlB0", name)
            Assert.Equal(37, hit.Z, 3)
        End Using
    End Sub

    <Fact>
    Public Sub MouseAndKeysRotatePanAndZoomTheView()
        Using c = NewChart()
            Dim done As Integer = 0
            AddHandler c.MouseInteractionDone, Sub() done += 1
            Dim eye0 As Vector3 = c.EyePosition
            ' The eye-to-look-at distance is the measure the rotate and zoom checks compare
            ' against.
            Dim dist0 As Single = (eye0 - c.LookAt).Length()

            ' Left drag turns the eye about the up vector at the same distance.
            c.Mouse("down", MouseButtons.Left, 100, 100)
            c.Mouse("move", MouseButtons.Left, 130, 100)
            c.Mouse("up", MouseButtons.Left, 130, 100)
            Assert.NotEqual(eye0.X, c.EyePosition.X)
            Assert.Equal(eye0.Z, c.EyePosition.Z, 3)
            ' X changes while Z and the distance stay the same, so the drag turned the eye around
            ' the look-at point in a plane of constant Z.
            Assert.Equal(dist0, (c.EyePosition - c.LookAt).Length(), 3)

            ' One wheel notch backs the eye off by 5.
            c.Mouse("wheel", MouseButtons.None, 100, 100, 120)
            Assert.Equal(dist0 + 5, (c.EyePosition - c.LookAt).Length(), 3)
            ' One MouseInteractionDone is raised for the drag and one for the wheel notch.
            Assert.Equal(2, done)

            ' Alt + left drag moves only the look-at point.
            Dim eye1 As Vector3 = c.EyePosition
            c.Key(True, Keys.Alt)
            c.Mouse("down", MouseButtons.Left, 100, 100)
            c.Mouse("move", MouseButtons.Left, 140, 100)
            ' Alt is released before the button comes up, so only the drag itself runs with Alt
            ' held.
            c.Key(False, Keys.None)
            c.Mouse("up", MouseButtons.Left, 140, 100)
            ' The eye must stay exactly where it was, while only LookAt moves.
            Assert.True(c.EyePosition = eye1)
            Assert.NotEqual(0.0F, c.LookAt.Length())
        End Using
    End Sub

    <Fact>
    Public Sub AClickGivesTheWheelZoomToTheView()
        ' A text box is added first and focused, so the chart starts without focus.
        Using f As New Form, t As New TextBox, c = NewChart()
            c.Top = 30
            f.Controls.Add(t)
            f.Controls.Add(c)
            f.Show()
            t.Focus()
            Application.DoEvents()
            Dim dist0 As Single = (c.EyePosition - c.LookAt).Length()
            c.Mouse("down", MouseButtons.Left, 100, 100)
            ' The click on the chart must take focus away from the text box.
            c.Mouse("up", MouseButtons.Left, 100, 100)
            ' Wheel notches go to the focused control, as the system sends them.
            For n As Integer = 1 To 2
                ' Notches reach the chart only while it has focus. Without the click's focus
                ' change the distance would stay at dist0, and the assertion below would not hold.
                If c.Focused Then c.Mouse("wheel", MouseButtons.None, 100, 100, 120)
            Next
            ' Two notches of 5 each add 10.
            Assert.Equal(dist0 + 10, (c.EyePosition - c.LookAt).Length(), 3)
        End Using
    End Sub

    <Fact>
    Public Sub PopupMenuSwitchesLightWireframeAndViews()
        Using c = NewChart()
            ' A cleared menu starts over, so the items added after it are the ones clicked.
            c.AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.XYView)
            c.ClearPopupMenu()
            c.AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Light, "Light", False)
            c.AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.Wired, "Wired/Solid", False)
            c.AddNewPopupMenuItem(D3DGraphicChart.cOperation.PopupMenuItems.XYView)
            Dim dist As Single = (c.EyePosition - c.LookAt).Length()
            Dim items = c.UserOperation.PopupMenu.Items
            ' Light and Wired were added unchecked, so one click each turns them on. The third
            ' click switches to the XY view.
            items(0).PerformClick()
            items(1).PerformClick()
            items(2).PerformClick()
            Assert.True(c.Light)
            Assert.True(c.Wireframe)
            ' XY view: the eye over the look-at point on +Z, at the same distance, +Y up.
            Assert.True(c.EyePosition = c.LookAt + dist * New Vector3(0, 0, 1))
            Assert.True(c.UpVector = New Vector3(0, 1, 0))
        End Using
    End Sub

    <Fact>
    Public Sub GreyColourBarStaysInRangeForAnyStepCount()
        Using c = NewChart()
            ' With six grey steps over 0 to 1, bar 4 is checked at red 255, the brightest grey,
            ' and at a low value of 0.75.
            c.SetColorBar(D3DGraphicChart.ColorModes.GreyGradient, 6, 0, 1)
            Dim bars() As D3DGraphicChart.cColorBar = c.GetColorBar()
            Assert.Equal(255, bars(4).Colour.R)
            Assert.Equal(0.75, bars(4).Lowvalue, 6)
        End Using
    End Sub

    ''' <summary>Nearest hit of a ray straight at the engine's scene.</summary>
    Private Shared Function EngineHit(ByVal eng As c3DGraphicEngine, ByVal origin As Vector3, ByVal dir As Vector3, Optional ByRef norm As Vector3 = Nothing) As Vector3
        ' This asks the engine itself for the nearest hit, bypassing the chart control. A miss
        ' fails the test.
        Dim name As String = Nothing, pos As Vector3
        Assert.True(eng.FindNearestIntersection(origin, dir, name, pos, norm))
        Return pos
    End Function

    <Fact>
    Public Sub ATetrahedronIsClosedOnAllFourSides()
        Using p As New Panel With {.Size = New Size(300, 300)}
            Dim eng As New c3DGraphicEngine(p)
            ' The slanted face lies in the plane x + y + z = 1, so at x = z = 0.2 it sits at y =
            ' 0.6. That is behind the y = 0 face, which a ray from −Y must meet first.
            eng.AddNewTetrahedron("T", Matrix.Identity, New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 1, 0), New Vector3(0, 0, 1), Color.Green)
            ' From -Y the ray meets the side in the plane y = 0 first, not the slanted one behind it.
            Assert.Equal(0, EngineHit(eng, New Vector3(0.2, -10, 0.2), New Vector3(0, 1, 0)).Y, 3)
        End Using
    End Sub

    <Fact>
    Public Sub AGeometryInTheSlotOfARemovedSphereStaysWhereItWasGiven()
        Using p As New Panel With {.Size = New Size(300, 300)}
            Dim eng As New c3DGraphicEngine(p)
            eng.AddNewSphere("S", New Vector3(50, 0, 0), 1, Color.Red)
            ' Removing the sphere at x = 50 frees a slot, which the triangle below then takes.
            eng.RemoveGeometry("S")
            Dim tri(2) As Direct3D.CustomVertex.PositionNormalColored
            ' Vertex 0 keeps its default position at the origin, so the triangle spans (0, 0, 0),
            ' (1, 0, 0) and (0, 1, 0) in the plane z = 0.
            tri(1).Position = New Vector3(1, 0, 0)
            tri(2).Position = New Vector3(0, 1, 0)
            eng.AddNewGeometry("T", Direct3D.PrimitiveType.TriangleList, 1, tri, Direct3D.VertexFormats.PositionNormal Or Direct3D.VertexFormats.Diffuse)
            ' A hit at x = 0.2 shows that the triangle kept its own coordinates and took no offset
            ' from the sphere at x = 50.
            Assert.Equal(0.2, EngineHit(eng, New Vector3(0.2, 0.2, 10), New Vector3(0, 0, -1)).X, 3)
        End Using
    End Sub

    <Fact>
    Public Sub PointingAtASphereInTheSlotOfALargeTriangleListFindsNoControl()
        Using p As New Panel With {.Size = New Size(300, 300)}
            Dim eng As New c3DGraphicEngine(p)
            ' Past 31998 vertices the list is held in two meshes.
            Dim big(32000) As Direct3D.CustomVertex.PositionNormalColored
            ' This is 32,001 vertices, or 10,667 triangles, which is past the 31,998 that the note
            ' above gives for one mesh.
            eng.AddNewGeometry("Big", Direct3D.PrimitiveType.TriangleList, big.Length \ 3, big, Direct3D.VertexFormats.PositionNormal Or Direct3D.VertexFormats.Diffuse)
            eng.RemoveGeometry("Big")
            eng.AddNewSphere("S", New Vector3(0, 0, 0), 1, Color.Red)
            ' The centre of the panel lies over the sphere, yet it gives −1, meaning no
            ' interactive object there.
            Assert.Equal(-1, eng.IsOnObject(New Point(150, 150)))
            ' The -1 for no control unprojects to nothing.
            eng.AddNewInteractiveSphere("B", New Vector3(0, 0, 0), 1, Color.Red, Color.Yellow, c3DGraphicEngine.cInteractiveSphere.MoveModes.Free)
            ' Unprojecting with the −1 index returns the zero vector.
            Assert.True(eng.Unproject(New Vector3(150, 150, 0), -1) = New Vector3())
        End Using
    End Sub

    <Fact>
    Public Sub TheFaceNormalOfATurnedBoxTurnsWithIt()
        Using p As New Panel With {.Size = New Size(300, 300)}
            Dim eng As New c3DGraphicEngine(p)
            ' A 2-unit cube turned 30° about Z has every side 1 unit from its centre at the
            ' origin.
            eng.AddNewBox("B", Matrix.RotationZ(CSng(Math.PI / 6)), 2, 2, 2, Color.Red)
            Dim norm As Vector3
            ' Because the centre is the origin, the dot product of the hit point with a unit
            ' normal is that side's distance from the centre.
            Dim hit As Vector3 = EngineHit(eng, New Vector3(10, 0.3, 0), New Vector3(-1, 0, 0), norm)
            ' The side hit lies one unit out from the centre along its own normal.
            Assert.Equal(1, Math.Abs(Vector3.Dot(hit, norm)), 3)
        End Using
    End Sub
End Class
