Imports System.IO
Imports Xunit
Imports TextureOptimization
Imports TextureRig

''' <summary>
''' Runs against the forms that TextureRig.Start opens once per process, so window state and shared
''' settings left by one test carry over to the next.
''' </summary>
Public Class TextureOptimizationStartTests
    <Fact>
    Public Sub LaunchCheckRefusesCodes()
        ' CheckLaunchCode is called directly, with no forms opened, and an arbitrary eight-digit
        ' code has to come back False.
        Assert.False(CheckLaunchCode("12345678"))
    End Sub

    <Fact>
    Public Sub WindowsMenuTogglesTheChildWindows()
        TextureRig.Start()
        ' Each menu item toggles its child window. The first click hides the window that Start
        ' showed and the second shows it again, so the test leaves both windows visible for later
        ' tests.
        TextureRig.F.frmMDI.ToolStripMenuItem1.PerformClick()
        Assert.False(TextureRig.F.frmTarget.Visible)
        TextureRig.F.frmMDI.ToolStripMenuItem1.PerformClick()
        Assert.True(TextureRig.F.frmTarget.Visible)
        TextureRig.F.frmMDI.TextureEditorToolStripMenuItem.PerformClick()
        Assert.False(TextureRig.F.frmTexture.Visible)
        TextureRig.F.frmMDI.TextureEditorToolStripMenuItem.PerformClick()
        Assert.True(TextureRig.F.frmTexture.Visible)
    End Sub
    <Fact>
    Public Sub AboutShowsTheProgramAndPreferenceSetsCopiesAndThreads()
        TextureRig.Start()
        Dim about As String = Nothing
        ' The About box belongs to the program's assembly, so Answer passes it to this delegate
        ' instead of clicking a Yes or OK button. Closing it ends the modal loop, so PerformClick
        ' returns inside Run.
        TextureRig.OnDialog = Sub(d)
                       about = d.Text
                       d.Close()
                   End Sub
        ' Run starts the 50 ms timer before the click. The dialog's modal loop keeps pumping
        ' messages, so the timer's Tick answers the dialog while PerformClick is still blocked.
        TextureRig.Run(Sub() TextureRig.F.frmMDI.AboutTextureOptimizerToolStripMenuItem.PerformClick())
        Assert.StartsWith("About ", about)
        ' Run clears OnDialog in its Finally, so the delegate has to be set again before the
        ' second dialog.
        TextureRig.OnDialog = Sub(d)
                       Dim s As frmSystemSetup = CType(d, frmSystemSetup)
                       ' The assertion below expects the track bar's maximum to become a copy
                       ' count equal to Environment.ProcessorCount.
                       s.TrackBar1.Value = s.TrackBar1.Maximum
                       s.chkMTinMDSmooth.Checked = True
                       s.Close()
                   End Sub
        ' TPCopyNum is shared by all tests, so it is put back even when an assertion fails.
        Try
            TextureRig.Run(Sub() TextureRig.F.frmMDI.ToolStripButton4.PerformClick())
            ' These values are read after the window was only closed, with no OK button pressed,
            ' so closing is what stores them into the globals.
            Assert.Equal(Environment.ProcessorCount, TPCopyNum)
            Assert.True(SYSMTinMDSmooth)
        Finally
            ' One host copy, as the optimisation tests expect.
            TPCopyNum = 1
        End Try
    End Sub
End Class

Public Class TextureOptimizationEditorTests
    <Fact>
    Public Sub ApplySizesTheGridsAndAHeaderEditKeepsTheTotal()
        ' A 10 by 6 mm texture in 3 by 2 cells gives columns of 10/3 = 3.3333 mm and rows of 3 mm.
        ' Apply also sizes frmTarget's three grids to the same cell counts.
        TextureRig.Grid(10, 6, 3, 2)
        With TextureRig.F.frmTexture.dgvDensityMap
            Assert.Equal({"3.3333", "3.3333", "3.3333"}, {0, 1, 2}.Select(Function(i) .GetColumnHeaderString(i)).ToArray())
            Assert.Equal(3, TextureRig.F.frmTarget.dgvTarget.ColumnCount)
            Assert.Equal(2, TextureRig.F.frmTarget.dgvWeight.RowCount)
            Assert.Equal(2, TextureRig.F.frmTarget.ctrlUnused.RowCount)
            ' Column -1 or row -1 addresses a header. Setting column 0 to 2 keeps the 10 mm total:
            ' the middle column stays at 3.3333, and the last column takes 10 - 2 - 3.3333 =
            ' 4.6667.
            TextureRig.EditHeader(TextureRig.F.frmTexture.dgvDensityMap, 0, -1, "2")
            Assert.Equal("4.6667", .GetColumnHeaderString(2))
            ' The width edit is also carried into frmTarget's target grid.
            Assert.Equal(2.0, TextureRig.F.frmTarget.dgvTarget.GetCellDrawnWidth()(0))
            ' Row 1 is set to 4 within a 6 mm total, so row 0 becomes 2.
            TextureRig.EditHeader(TextureRig.F.frmTexture.dgvDensityMap, -1, 1, "4")
            Assert.Equal("2", .GetRowHeaderString(0))
            ' An empty size box leaves the grid as it is, and the origin, Gaussian fill and header
            ' edit that read it do nothing.
            TextureRig.F.frmTexture.txtSizeX.Text = ""
            ' With an empty size, Apply leaves the grid alone, and the edited header of 2 is still
            ' there.
            TextureRig.F.frmTexture.btnApply.PerformClick()
            Assert.Equal("2", .GetColumnHeaderString(0))
            TextureRig.F.frmTexture.rbOrigin0.Checked = True
            TextureRig.F.frmTexture.rbGaussian.Checked = True
            TextureRig.F.frmTexture.btnFill.PerformClick()
            ' These three steps assert nothing. They pass as long as no exception escapes while
            ' the size box is empty.
            TextureRig.EditHeader(TextureRig.F.frmTexture.dgvDensityMap, 1, -1, "3")
            ' A cell count of zero is refused as well, and so is a new count with a row count or
            ' size that is no number: the grids keep their cells.
            TextureRig.F.frmTexture.txtSizeX.Text = "10"
            ' A row count of zero is refused, and the grid keeps its 2 rows.
            TextureRig.F.frmTexture.txtCellY.Text = "0"
            TextureRig.F.frmTexture.btnApply.PerformClick()
            Assert.Equal(2, .RowCount)
            ' A column count of zero is refused in the same way, and 3 columns remain.
            TextureRig.F.frmTexture.txtCellY.Text = "2" : TextureRig.F.frmTexture.txtCellX.Text = "0"
            TextureRig.F.frmTexture.btnApply.PerformClick()
            Assert.Equal(3, .ColumnCount)
            ' A valid 4 columns paired with rows of "abc" is refused as a whole, so the column
            ' count does not change partway.
            TextureRig.F.frmTexture.txtCellX.Text = "4" : TextureRig.F.frmTexture.txtCellY.Text = "abc"
            TextureRig.F.frmTexture.btnApply.PerformClick()
            ' 4 columns with an empty size is refused too. The two checks below cover the editor
            ' grid and frmTarget's grid.
            TextureRig.F.frmTexture.txtCellY.Text = "2" : TextureRig.F.frmTexture.txtSizeX.Text = ""
            TextureRig.F.frmTexture.btnApply.PerformClick()
            Assert.Equal(3, .ColumnCount)
            Assert.Equal(3, TextureRig.F.frmTarget.dgvTarget.ColumnCount)
        End With
    End Sub
End Class

Public Class TextureOptimizationMDManagerTests
    <Fact>
    Public Sub StartWaitsUntilEveryWorkerHasReportedIn()
        ' Both of the two expected workers report before Start, so Start returns at once and
        ' raises AllThreadDone on this thread, which makes done True right afterwards.
        Dim mgr As New clsMDManager(2)
        Dim done As Boolean
        AddHandler mgr.AllThreadDone, Sub() done = True
        mgr.AddFinishedThread()
        mgr.AddFinishedThread()
        mgr.Start()
        Assert.True(done)
        ' One worker finished and one aborted: the wait ends as well, and not as all done.
        done = False
        ' Reset clears the counts so the manager can be reused for the second case.
        mgr.Reset()
        mgr.AddFinishedThread()
        mgr.AddAbortedThread()
        ' Start runs on a background thread so that a wait that never ends cannot hang the test
        ' run or keep the process alive.
        Dim waiter As New Threading.Thread(AddressOf mgr.Start)
        waiter.IsBackground = True
        waiter.Start()
        ' Join(5000) returns True only if Start came back by itself within five seconds.
        Dim ended As Boolean = waiter.Join(5000)
        ' Abort releases the waiter in case it is still blocked, and the second Join lets that
        ' thread finish.
        mgr.Abort()
        waiter.Join(5000)
        Assert.True(ended)
        ' With one worker aborted, the wait ends but AllThreadDone is not raised.
        Assert.False(done)
    End Sub
End Class

Public Class TextureOptimizationDensityTests
    ''' <summary>
    ''' Point.X is the column and Point.Y is the row. The selection is cleared first so that Fill
    ''' and Scale see only the cells given here.
    ''' </summary>
    Private Shared Sub SelectCells(ByVal g As DataGridView, ByVal ParamArray cells() As Point)
        g.ClearSelection()
        For Each p As Point In cells
            g.Rows(p.Y).Cells(p.X).Selected = True
        Next
    End Sub

    Private Shared Function Values() As Double(,)
        Dim g As ctrlGrid.ctrlGridView = TextureRig.F.frmTexture.dgvDensityMap
        ' The array is indexed (column, row), the same order as the grid's own indexer g(i, j).
        Dim a(g.ColumnCount - 1, g.RowCount - 1) As Double
        For i As Integer = 0 To g.ColumnCount - 1
            For j As Integer = 0 To g.RowCount - 1
                a(i, j) = g(i, j)
            Next
        Next
        Return a
    End Function

    <Fact>
    Public Sub FillScaleAndGaussianFill()
        ' A 4 by 4 mm map in 4 by 4 cells gives 1 mm cells with centres at 0.5, 1.5, 2.5 and 3.5.
        TextureRig.Grid(4, 4, 4, 4)
        With TextureRig.F.frmTexture
            .rbConstantValue.Checked = True
            .dgvDensityMap(0, 0) = 0.1
            .txtConstantValue.Text = "0.4"
            SelectCells(.dgvDensityMap, New Point(1, 2), New Point(3, 0))
            ' Constant fill changes only the selected cells (1,2) and (3,0), and the unselected
            ' (0,0) keeps 0.1.
            .btnFill.PerformClick()
            Assert.Equal(0.4, .dgvDensityMap(1, 2))
            Assert.Equal(0.1, .dgvDensityMap(0, 0))
            .txtScaleFactor.Text = "2"
            SelectCells(.dgvDensityMap, New Point(1, 2))
            ' Scale multiplies only the selected cell: 0.4 × 2 = 0.8. Cell (3,0) stays at 0.4, and
            ' the comparison allows for floating-point error to 9 places.
            .btnScale.PerformClick()
            Assert.Equal(0.8, .dgvDensityMap(1, 2), 9)
            Assert.Equal(0.4, .dgvDensityMap(3, 0), 9)
            ' Gaussian over the whole map: symmetric about the centre, the corner cell 1.5 mm out
            ' on each axis takes the corner value.
            .rbGaussian.Checked = True
            .txtCenterValue.Text = "1" : .txtCornerValue.Text = "0.5"
            ' Cell (0,0) was not selected, yet it takes the corner value, so the Gaussian fill
            ' covers the whole map. That cell's centre (0.5, 0.5) lies 1.5 mm from the map centre
            ' (2, 2) on each axis.
            .btnFill.PerformClick()
            Assert.Equal(0.5, .dgvDensityMap(0, 0), 6)
            ' Cells (1,1) and (2,2) both lie 0.5 mm from the centre on each axis, so their values
            ' are equal. Cell (0,1) lies farther out and gets a smaller value, because values fall
            ' from 1 at the centre towards 0.5 at the corner.
            Assert.Equal(.dgvDensityMap(1, 1), .dgvDensityMap(2, 2), 9)
            Assert.True(.dgvDensityMap(1, 1) > .dgvDensityMap(0, 1))
        End With
    End Sub

    <Fact>
    Public Sub DensityFileSavesAndLoadsSizesCellsAndValues()
        ' 9 by 4 mm in 3 by 2 cells gives three columns of 3 mm each.
        TextureRig.Grid(9, 4, 3, 2)
        TextureRig.F.frmTexture.dgvDensityMap(2, 1) = 0.7
        TextureRig.F.frmTexture.cboDither.SelectedIndex = 2
        Dim fn As String = Path.Combine(TextureRig.Dir(), "a.den")
        ' SaveDensityFile returns 0 on success. The sizes, cells, values and dither choice all go
        ' into the file.
        Assert.Equal(0, TextureRig.F.frmTexture.SaveDensityFile(fn))
        ' The grid and dither choice are changed so that reading the file has to restore each of
        ' them.
        TextureRig.Grid(5, 5, 2, 2)
        TextureRig.F.frmTexture.cboDither.SelectedIndex = 0
        Assert.Equal(0, TextureRig.F.frmTexture.ReadDensityFile(fn))
        With TextureRig.F.frmTexture
            Assert.Equal(9.0, CDbl(.txtSizeX.Text))
            Assert.Equal(3, .dgvDensityMap.ColumnCount)
            Assert.Equal(0.7, .dgvDensityMap(2, 1))
            Assert.Equal(2, .cboDither.SelectedIndex)
            ' The column widths of 3 mm come back, and so do frmTarget's column counts.
            Assert.Equal({3.0, 3.0, 3.0}, .dgvDensityMap.GetCellDrawnWidth())
            Assert.Equal(3, TextureRig.F.frmTarget.dgvTarget.ColumnCount)
        End With
        ' A missing file gives -1 rather than an exception.
        Assert.Equal(-1, TextureRig.F.frmTexture.ReadDensityFile(Path.Combine(TextureRig.Dir(), "missing.den")))
    End Sub

    <Fact>
    Public Sub OriginCornerSetsTheFrameAndTheFormulaFillsCellCentres()
        TextureRig.Grid(4, 4, 2, 2)
        With TextureRig.F.frmTexture
            ' With rbOrigin3 the frame runs x from 0 and y from 0 up to 4.
            .rbOrigin3.Checked = True
            Assert.Equal(0.0, .Ctrl2DCS1.XLeft) : Assert.Equal(4.0, .Ctrl2DCS1.YUp) : Assert.Equal(0.0, .Ctrl2DCS1.YDown)
            .rbOrigin1.Checked = True
            ' With rbOrigin1 the frame runs y from 0 down to -4, and this is the frame the formula
            ' below uses.
            Assert.Equal(0.0, .Ctrl2DCS1.YUp) : Assert.Equal(-4.0, .Ctrl2DCS1.YDown)
            ' Unequal rows 1 and 3 mm: the rows' centres lie at y = -0.5 and -2.5.
            TextureRig.EditHeader(.dgvDensityMap, -1, 0, "1")
            .TabControl1.SelectedTab = .TabPage2
            Application.DoEvents()
            .txtDenEq.Text = "10*X + Y"
            .btnGenDenbyEq.PerformClick()
            ' Cell (0,0): 10×1 + (-0.5) = 9.5. Cell (0,1): 10 - 2.5 = 7.5. Cell (1,0): 30 - 0.5 =
            ' 29.5.
            Assert.Equal(9.5, .dgvDensityMap(0, 0), 9)
            Assert.Equal(7.5, .dgvDensityMap(0, 1), 9)
            Assert.Equal(29.5, .dgvDensityMap(1, 0), 9)
        End With
    End Sub

    <Fact>
    Public Sub ParametrisedDensityTakesTheVariablesInitialValues()
        TextureRig.Grid(4, 4, 2, 2)
        With TextureRig.F.frmTexture
            .TabControl1.SelectedTab = .TabPage3
            Application.DoEvents()
            ' The variables are open for the downhill simplex only.
            .cboAlgoType.SelectedIndex = 0
            Assert.False(.btnLoadVar.Enabled)
            .cboAlgoType.SelectedIndex = 1
            .txtVarDenEq.Text = "a*x + b"
            ' Load lists the equation's variables but not the coordinate x. The row order is not
            ' fixed, so the names are sorted before they are compared.
            .btnLoadVar.PerformClick()
            Assert.Equal(2, .dgvVar.RowCount)
            Assert.Equal({"a", "b"}, {CStr(.dgvVar(0, 0).Value), CStr(.dgvVar(0, 1).Value)}.OrderBy(Function(s) s).ToArray())
            For r As Integer = 0 To 1
                ' The initial values go in column 1, with a = 0.1 and b = 0.3, matched by each
                ' row's name.
                .dgvVar(1, r).Value = If(CStr(.dgvVar(0, r).Value) = "a", "0.1", "0.3")
            Next
            .btnGenVarDen.PerformClick()
            ' Cells 2 mm wide from x = 0: centres at 1 and 3.
            Assert.Equal(0.4, .dgvDensityMap(0, 0), 9)
            Assert.Equal(0.6, .dgvDensityMap(1, 1), 9)
        End With
    End Sub

    <Fact>
    Public Sub ThreeDPreviewReplacesTheGrid()
        TextureRig.Grid(4, 4, 2, 2)
        TextureRig.F.frmTexture.dgvDensityMap(1, 1) = 0.5
        ' Ticking chk3D shows the 3D view in place of the grid, and unticking brings the grid
        ' back.
        TextureRig.F.frmTexture.chk3D.Checked = True
        Assert.True(TextureRig.F.frmTexture.D3DMap.Visible)
        Assert.False(TextureRig.F.frmTexture.dgvDensityMap.Visible)
        TextureRig.F.frmTexture.chk3D.Checked = False
        Assert.True(TextureRig.F.frmTexture.dgvDensityMap.Visible)
        ' With no size the tick is undone and the grid stays.
        TextureRig.F.frmTexture.txtSizeX.Text = ""
        ' With no size, the tick is undone and the grid stays visible.
        TextureRig.F.frmTexture.chk3D.Checked = True
        Assert.True(TextureRig.F.frmTexture.dgvDensityMap.Visible)
    End Sub

    <Fact>
    Public Sub TiltOfMinus180TurnsTheFrameUpsideDown()
        TextureRig.Grid(4, 4, 2, 2)
        With TextureRig.F.frmTexture
            .txtOrigin.Text = "(0, 0)"
            ' Setting "0" first means that "-180" is a real change of text, so its change handling
            ' runs even if the box already held "-180".
            .txtTiltAng.Text = "0"
            .txtTiltAng.Text = "-180"
            ' At -180 the frame's up vector points along negative y.
            Assert.Equal(0.0, .Ctrl2DCS1.UpVector.X, 9)
            Assert.Equal(-1.0, .Ctrl2DCS1.UpVector.Y, 9)
        End With
    End Sub
End Class

Public Class TextureOptimizationTextureFileTests
    Private Shared Function Dots(ByVal fn As String) As String()
        ' Only lines that begin with the field "3" and a tab are kept, and these are the dot lines
        ' that the tests compare.
        Return File.ReadAllLines(fn).Where(Function(l) l.StartsWith("3" & vbTab)).ToArray()
    End Function

    ''' <summary>
    ''' Every setting is fixed except the dither choice, so two exports differ only in dithering.
    ''' The map is 4 mm square in four cells, each holding 0.2.
    ''' </summary>
    Private Shared Function Export(ByVal dither As Integer) As String()
        TextureRig.Grid(4, 4, 2, 2)
        With TextureRig.F.frmTexture
            .cboDistType.SelectedIndex = 0
            .cboShapeType.SelectedIndex = 0
            .cboSmooth.SelectedIndex = 0
            .cboDither.SelectedIndex = dither
            .txtR.Text = "0.05" : .txtH.Text = "0.02"
            For i As Integer = 0 To 1
                For j As Integer = 0 To 1
                    .dgvDensityMap(i, j) = 0.2
                Next
            Next
        End With
        Dim fn As String = Path.Combine(TextureRig.Dir(), "t" & dither & ".txt")
        ' ExportTextureFile returns 0 on success. The file name carries the dither index, so the
        ' two exports do not overwrite each other.
        Assert.Equal(0, TextureRig.F.frmTexture.ExportTextureFile(fn, False, False))
        Return Dots(fn)
    End Function

    <Fact>
    Public Sub ExportWritesTheDotsAndRandomDitherMovesEveryCell()
        Dim plain() As String = Export(0)
        Assert.NotEmpty(plain)
        ' The third tab-separated field of every dot must lie within the map's 0 to 4 mm extent.
        Assert.All(plain, Sub(l) Assert.InRange(CDbl(l.Split(vbTab)(2)), 0.0, 4.0))
        Dim dithered() As String = Export(2)
        ' Both exports have the same dot count, so dithering moves dots rather than adding or
        ' removing them.
        Assert.Equal(plain.Length, dithered.Length)
        ' Each cell holds a quarter of the dots; dithering only cell (0,0) would leave 3/4 alike.
        Assert.True(plain.Except(dithered).Count() > plain.Length * 3 \ 4, plain.Except(dithered).Count() & " of " & plain.Length)
    End Sub

    <Fact>
    Public Sub ViewTextureMapDrawsThePattern()
        ' The export runs first so that a texture exists for the menu item to draw.
        Export(0)
        TextureRig.F.frmTexture.ViewTextureMapToolStripMenuItem.PerformClick()
        Dim z = TextureRig.F.frmTextureMapGraph.Controls.OfType(Of ctrlZoomPictureBox.ctrlZoomPictureBox).First()
        Assert.NotNull(z.Image)
        ' The drawn pattern has to be at least 1000 pixels wide.
        Assert.True(z.Image.Width >= 1000)
    End Sub
End Class

Public Class TextureOptimizationSettingsTests
    <Fact>
    Public Sub SavedSettingsComeBackOnLoad()
        TextureRig.Grid(6, 3, 3, 1)
        TextureRig.F.frmTexture.dgvDensityMap(2, 0) = 0.25
        TextureRig.F.frmTexture.cboDither.SelectedIndex = 1
        TextureRig.F.frmTarget.dgvTarget(1, 0) = 7
        TextureRig.F.frmTarget.dgvWeight(0, 0) = 2
        ' The unused-cell array is indexed (column, row): three columns by one row, with only
        ' column 1 flagged.
        TextureRig.F.frmTarget.ctrlUnused.SetArrayData(New Integer(,) {{0}, {1}, {0}})
        TextureRig.F.frmTarget.rbnFlux.Checked = True
        Dim cfg As String = Path.Combine(TextureRig.Dir(), "s.cfg")
        SaveParameters(cfg, True, True, False)

        ' Every saved value is changed so that LoadParameters has to restore each one.
        TextureRig.Grid(4, 4, 2, 2)
        TextureRig.F.frmTexture.cboDither.SelectedIndex = 0
        TextureRig.F.frmTarget.rbnUniformity.Checked = True
        ' LoadParameters returns 0 on success and -1 when the file is missing.
        Assert.Equal(0, LoadParameters(cfg))
        With TextureRig.F.frmTexture
            Assert.Equal(6.0, CDbl(.txtSizeX.Text))
            Assert.Equal(3, .dgvDensityMap.ColumnCount)
            Assert.Equal(0.25, .dgvDensityMap(2, 0))
            Assert.Equal(1, .cboDither.SelectedIndex)
        End With
        With TextureRig.F.frmTarget
            Assert.True(.rbnFlux.Checked)
            Assert.Equal(7.0, .dgvTarget(1, 0))
            Assert.Equal(2.0, .dgvWeight(0, 0))
            Assert.Equal(1, .ctrlUnused.GetArrayData()(1, 0))
        End With
        Assert.Equal(-1, LoadParameters(Path.Combine(TextureRig.Dir(), "none.cfg")))
        ' Back to a uniformity target with no cell flagged, as the optimisation tests expect.
        TextureRig.F.frmTarget.rbnUniformity.Checked = True
        ' New Integer(2, 0) is a 3 by 1 array of zeros, so no cell is flagged.
        TextureRig.F.frmTarget.ctrlUnused.SetArrayData(New Integer(2, 0) {})
    End Sub
End Class

Public Class TextureOptimizationTargetTests
    Private Shared Sub Fill3x3()
        TextureRig.Grid(3, 3, 3, 3)
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                ' The tens digit of each value gives its column and the units digit its row, so
                ' after a flip each value shows where it came from.
                TextureRig.F.frmTarget.dgvTarget(i, j) = 10 * i + j
            Next
        Next
        TextureRig.F.frmTarget.TabControl1.SelectedIndex = 0
    End Sub

    <Fact>
    Public Sub FlipScaleClearAndResetEditTheMaps()
        Fill3x3()
        With TextureRig.F.frmTarget
            ' The horizontal flip mirrors the columns. Cell (0,1) takes 21 from column 2, and the
            ' middle column keeps 11.
            .btnHFlip.PerformClick()
            Assert.Equal(21.0, .dgvTarget(0, 1))
            Assert.Equal(11.0, .dgvTarget(1, 1))
            .btnVFlip.PerformClick()
            ' After both flips, (0,0) holds the original (2,2), which is 22.
            Assert.Equal(22.0, .dgvTarget(0, 0))
            .dgvTarget.ClearSelection()
            .dgvTarget.Rows(0).Cells(0).Selected = True
            .txtScaleFactor.Text = "0.5"
            ' Scaling the one selected cell gives 22 × 0.5 = 11.
            .btnScale.PerformClick()
            Assert.Equal(11.0, .dgvTarget(0, 0))
            ' An empty scale or constant leaves the cell as it is.
            .txtScaleFactor.Text = "" : .btnScale.PerformClick()
            .rbConstantValue.Checked = True : .txtConstantValue.Text = "" : .btnFill.PerformClick()
            Assert.Equal(11.0, .dgvTarget(0, 0))
            ' Clear empties only the selected (0,0). Cell (1,0) keeps 12, the original (1,2) after
            ' both flips.
            .btnClear.PerformClick()
            Assert.Equal(0.0, .dgvTarget(0, 0))
            Assert.Equal(12.0, .dgvTarget(1, 0))
            ' Gaussian on the weight map, centre cell at the peak.
            .TabControl1.SelectedIndex = 1
            .rbGaussian.Checked = True
            .txtCenterValue.Text = "1" : .txtCornerValue.Text = "0.25"
            .btnFill.PerformClick()
            ' On the 3 by 3 map the centre cell gets the centre value 1 and the corner (2,2) gets
            ' 0.25.
            Assert.Equal(1.0, .dgvWeight(1, 1), 9)
            Assert.Equal(0.25, .dgvWeight(2, 2), 9)
            ' An empty centre value leaves the weight map as it is.
            .txtCenterValue.Text = "" : .btnFill.PerformClick()
            Assert.Equal(1.0, .dgvWeight(1, 1), 9)
            ' Clear on the weight tab clears the selected weight cells.
            .dgvWeight.ClearSelection()
            .dgvWeight.Rows(2).Cells(2).Selected = True
            .btnClear.PerformClick()
            Assert.Equal(0.0, .dgvWeight(2, 2))
            .TabControl1.SelectedIndex = 2
            .ctrlUnused.SetArrayData(New Integer(,) {{1, 1, 1}, {1, 1, 1}, {1, 1, 1}})
            ' On tab 2, Reset clears every flag that was set just before.
            .btnReset.PerformClick()
            Assert.Equal(0, .ctrlUnused.GetArrayData()(2, 2))
            ' A flux target disables the total-flux check box, and a uniformity target enables it
            ' again.
            .rbnFlux.Checked = True
            Assert.False(.chkTargetTotalFlux.Enabled)
            .rbnUniformity.Checked = True
            Assert.True(.chkTargetTotalFlux.Enabled)
        End With
    End Sub

    <Fact>
    Public Sub ImportBmpFillsTheTarget()
        Fill3x3()
        Dim bmp As String = Path.Combine(TextureRig.Dir(), "t.bmp")
        ' A 30 by 30 pixel image that is black except for a white strip on its right 10 pixels, so
        ' the strip covers exactly column 2 of the 3 by 3 target.
        Using b As New Bitmap(30, 30)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Black)
                g.FillRectangle(Brushes.White, 20, 0, 10, 30)
            End Using
            b.Save(bmp, Imaging.ImageFormat.Bmp)
        End Using
        ' The dialog is filled in the same order a user would follow: file name, Load, maximum
        ' value, then OK.
        TextureRig.OnDialog = Sub(d)
                       Dim dlg As dlgImportBMP = CType(d, dlgImportBMP)
                       dlg.txtFileName.Text = bmp
                       dlg.btnLoad.PerformClick()
                       dlg.txtMaxValue.Text = "4"
                       dlg.OK_Button.PerformClick()
                   End Sub
        TextureRig.Run(Sub() TextureRig.F.frmTarget.btnImportBMP.PerformClick())
        ' White pixels map to the maximum of 4 and black pixels to 0.
        Assert.Equal(4.0, TextureRig.F.frmTarget.dgvTarget(2, 1), 6)
        Assert.Equal(0.0, TextureRig.F.frmTarget.dgvTarget(0, 1), 6)
    End Sub

    <Fact>
    Public Sub ImportBmpRefusesAFileThatIsNoImage()
        Dim fn As String = Path.Combine(TextureRig.Dir(), "text.bmp")
        File.WriteAllText(fn, "not an image")
        Using dlg As New dlgImportBMP
            dlg.txtFileName.Text = fn
            ' The Load handler is called through reflection on a dialog that is never shown. Run
            ' answers the message box it opens and records its text.
            TextureRig.Run(Sub() TextureRig.Invoke(dlg, "btnLoad_Click", dlg, EventArgs.Empty))
            Assert.Null(dlg.LoadedBitmap)
            ' The load is refused with exactly one message and no bitmap kept.
            Assert.Single(TextureRig.Messages)
        End Using
    End Sub
End Class

Public Class TextureOptimizationMDSmoothTests
    Private Shared Function Smoother() As Object
        ' The smoother held in frmMDSmooth's private field is read so that its texture can be
        ' inspected.
        Return GetType(frmMDSmooth).GetField("mMDSmooth", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(TextureRig.F.frmMDSmooth)
    End Function

    ''' <summary>Smallest distance between two dots of one cell, over all cells.</summary>
    Private Shared Function MinGap() As Double
        Dim tex As TextureGeneratorLib.clsTextureMap = GetType(clsMDSmooth).GetField("mTexture", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Smoother())
        Dim m As Double = Double.MaxValue
        For i As Integer = 0 To 1
            For j As Integer = 0 To 1
                ' Distances are measured only between dots of the same cell. The loops assume the
                ' 2 by 2 map of these tests.
                Dim d() As TextureGeneratorLib.clsDot = tex.GetPattern(0).GetDotMap(i, j).GetAllDots()
                Dim r As RectangleF = tex.GetDensityMap(0).GetCellRectangle(i, j)
                For a As Integer = 0 To d.Length - 1
                    ' Min and Max accept either order of Left and Right, and the 1e-6 margin
                    ' allows for rounding.
                    Assert.InRange(d(a).X, Math.Min(r.Left, r.Right) - 0.000001, Math.Max(r.Left, r.Right) + 0.000001)
                    For b As Integer = a + 1 To d.Length - 1
                        m = Math.Min(m, Math.Sqrt((d(a).X - d(b).X) ^ 2 + (d(a).Y - d(b).Y) ^ 2))
                    Next
                Next
            Next
        Next
        Return m
    End Function

    Private Shared Sub RunSmooth(ByVal iterations As Integer, ByVal regenerate As Boolean)
        With TextureRig.F.frmMDSmooth
            .txtMaxIteCnt.Text = CStr(iterations)
            .rbWhole.Checked = True
            If regenerate Then .rbRegenerateYes.Checked = True Else .rbRegenerateNo.Checked = True
            ' While the run is busy the button reads "Stop". WaitFor pumps messages for up to 60
            ' seconds until it reads "Start" again, and the assertion after it fails if that time
            ' ran out.
            .btnStart.PerformClick()
            Assert.Equal("Stop", .btnStart.Text)
            TextureRig.WaitFor(Function() .btnStart.Text = "Start")
            Assert.Equal("Start", .btnStart.Text)
        End With
    End Sub

    <Fact>
    Public Sub SmoothingSpreadsTheDotsInsideTheirCells()
        TextureRig.Grid(2, 2, 2, 2)
        With TextureRig.F.frmTexture
            .cboDistType.SelectedIndex = 2
            .cboShapeType.SelectedIndex = 0
            .txtR.Text = "0.02" : .txtH.Text = "0.01"
            For i As Integer = 0 To 1
                For j As Integer = 0 To 1
                    .dgvDensityMap(i, j) = 0.3
                Next
            Next
            ' The menu item opens frmMDSmooth on the current 2 by 2 map.
            .MDSmoothToolStripMenuItem.PerformClick()
        End With
        ' The optimiser's iteration count is not the smoother's.
        IteCnt = 5
        ' One iteration with regeneration gives a fresh layout as the baseline. Forty more
        ' iterations without regeneration must then widen the smallest gap.
        RunSmooth(1, True)
        Dim before As Double = MinGap()
        RunSmooth(40, False)
        Assert.True(MinGap() > before, MinGap() & " <= " & before)
        Assert.Equal("Done", TextureRig.F.frmMDSmooth.ToolStripStatusLabel1.Text)
        Assert.Equal(5, IteCnt)
    End Sub

    <Fact>
    Public Sub InnerSmoothFitsAnAssignedLargerMapAndKeepsTheCellMean()
        TextureRig.Grid(2, 2, 2, 2)
        With TextureRig.F.frmTexture
            .cboDistType.SelectedIndex = 0
            .cboShapeType.SelectedIndex = 0
            .txtR.Text = "0.02" : .txtH.Text = "0.01"
        End With
        ' The smoother is built on a 2 by 2 map. It is then given a 3 by 3 map, so this checks
        ' that a larger map assigned after construction is used.
        Dim sm As New clsMDSmooth(TextureRig.F.frmTexture.BuildDensityMapClass())
        ' A density rising by 0.1 per column: the middle cell's fitted function is linear
        ' across the cell, so its mean is the cell's own 0.2.
        TextureRig.Grid(3, 3, 3, 3)
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                ' Columns hold 0.1, 0.2 and 0.3, and every row is the same.
                TextureRig.F.frmTexture.dgvDensityMap(i, j) = 0.1 * (i + 1)
            Next
        Next
        sm.DensityMap = TextureRig.F.frmTexture.BuildDensityMapClass()
        sm.InnerSmooth = True
        ' The density function is fitted first, and then the middle cell (1,1) is queried. Its
        ' mean must equal its own value of 0.2.
        TextureRig.Invoke(sm, "CalculateDensityFunction")
        Assert.Equal(0.2, CDbl(TextureRig.Invoke(sm, "EquivelentDensity", 1, 1)), 6)
    End Sub
End Class
