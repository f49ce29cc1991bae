Imports System.IO
Imports Xunit
Imports TextureOptimization
Imports Tests.TextureRig

' Starts the SollaTor host stand-in (stubs/SollaTor) on its own port for the 024 run tests.
Public Class TextureOptimizationHostFixture
    Implements IDisposable

    ' A port of its own per test run, so parallel runs of other parts' hosts don't answer.
    Public Shared ReadOnly Port As String = CStr(47200 + Process.GetCurrentProcess().Id Mod 700)
    ''' <summary>
    ''' The host process is owned by this fixture for the lifetime of the test class and is killed
    ''' in Dispose if it is still running.
    ''' </summary>
    Public Host As Process

    Public Sub New()
        ' The variable is set in this process before the start, so the host inherits it through
        ' the environment block. Mod binds tighter than +, so the port lies between 47200 and
        ' 47899; a process id of 1234 gives 47200 + 534 = 47734.
        Environment.SetEnvironmentVariable("DDE_PORT", Port)
        ' The executable is expected beside the test assembly. UseShellExecute = False is needed
        ' for the child to start directly and take the environment set above.
        Host = Process.Start(New ProcessStartInfo(Path.Combine(Path.GetDirectoryName(GetType(TextureOptimizationHostFixture).Assembly.Location), "SollaTor.exe")) With {.UseShellExecute = False})
        ' This blocks until a TCP connect to the port succeeds. It throws once the host has exited
        ' or 30 seconds have passed, so the tests never talk to a host that is not listening.
        HostStandIn.WaitUntilListening(Host, Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is skipped if the host has already exited.
        If Not Host.HasExited Then Host.Kill()
    End Sub
End Class

' The optimisation jobs are driven as frmMDI's Start and Stop buttons do (TextureRig answers the
' message boxes); frmMDI_Load, the launch check, is never run.
Public Class TextureOptimizationRunTests
    Implements IClassFixture(Of TextureOptimizationHostFixture), IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every Fact gets its own temporary folder,
    ''' which Dispose deletes with its contents.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "to024_" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal fixture As TextureOptimizationHostFixture)
        ' The variable is process-wide and another fixture may have changed it since this fixture
        ' started, so each test points it back at this class's port.
        Environment.SetEnvironmentVariable("DDE_PORT", TextureOptimizationHostFixture.Port)
        Directory.CreateDirectory(Path.Combine(Dir, "res"))
        ' The model file only has to exist; its content is empty.
        File.WriteAllText(Path.Combine(Dir, "model.opt"), "")
        TextureRig.Grid(30, 30, 3, 3)
        ' Grid dots of the designer's size, neither dithered nor smoothed (other tests change them).
        With TextureRig.F.frmTexture
            .cboDistType.SelectedIndex = 0
            .cboShapeType.SelectedIndex = 0
            .cboSmooth.SelectedIndex = 0
            .cboDither.SelectedIndex = 0
            .txtR.Text = "0.1" : .txtH.Text = "0.1"
        End With
        ' A uniformity target, unweighted, with no cell flagged.
        TextureRig.F.frmTarget.rbnUniformity.Checked = True
        TextureRig.F.frmTarget.chkUsingWeight.Checked = False
        ' A zero-filled 3×3 array, so no cell is marked unused.
        TextureRig.F.frmTarget.ctrlUnused.SetArrayData(New Integer(2, 2) {})
        ' A uniform target but for the centre cell, which asks for half.
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                ' The centre cell (1,1) gets 0.5 and the other eight cells get 1.0.
                TextureRig.F.frmTarget.dgvTarget(i, j) = If(i = 1 AndAlso j = 1, 0.5, 1.0)
            Next
        Next
        With TextureRig.F.frmPanel
            .txtModelName.Text = Path.Combine(Dir, "model.opt")
            .txtObservePlane.Text = "Plane"
            .txtResultFolder.Text = Path.Combine(Dir, "res")
            .txtFilePrefix.Text = "Run"
            .txtTextureFileName.Text = Path.Combine(Dir, "texture.txt")
            .txtInitDensity.Text = "0.5"
            .txtMaxIteCnt.Text = "3"
            ' The error is a square root, so it cannot reach a negative target, and the run goes
            ' on to the iteration limit of 3.
            .txtTargetErr.Text = "-1"
        End With
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    Private Shared Sub Start()
        ' The Start button's click handler is called by name with the form as sender, as a click
        ' on the toolbar would call it.
        TextureRig.Run(Sub() TextureRig.Invoke(TextureRig.F.frmMDI, "ToolStripButton5_Click", TextureRig.F.frmMDI, EventArgs.Empty))
    End Sub

    <Fact>
    Public Sub CellPartitionedRun_WritesLogMapsAndBestSoFar_AndTheViewerStepsThroughThem()
        TextureRig.F.frmTexture.cboAlgoType.SelectedIndex = 0
        Start()
        ' No message box was raised, so the run met no error or question.
        Assert.Empty(TextureRig.Messages)

        ' The stand-in host returns a uniform map: the centre cell halves its density each
        ' iteration, the error stays sqrt(0.5^2 / 9).
        LoadHistory(Dir & "/res\Run.Log")
        ' Three iterations are stored at indexes 0 to 2.
        Assert.Equal(2, UBound(arrErr))
        ' Every iteration has error sqrt(0.25 / 9) = 0.5 / 3 ≈ 0.166667, compared to six decimals.
        Assert.All(arrErr, Sub(e) Assert.Equal(0.5 / 3, e, 6))
        Assert.Equal(4.0, arrTotalFlux(2))
        Dim den(,) As Double = LoadMapFromCalculatedMapFile(arrSavedFileName(2) & ".map", "DensityMap")
        ' The centre cell's density halves with each iteration, from 0.5 to 0.25 to 0.125, so
        ' iteration 2 holds 0.125.
        Assert.Equal(0.125, den(1, 1), 9)
        ' Cells other than the centre keep the initial density of 0.5.
        Assert.Equal(0.5, den(0, 2), 9)
        Assert.Equal(21, LoadMapFromCalculatedMapFile(arrSavedFileName(2) & ".map", "OriginalIrradianceMap").GetLength(0))
        ' The first iteration stays the best; its copies and every iteration's results are kept.
        Assert.Equal(0, BestSoFarID)
        For Each ext As String In {".bmp", ".txt", ".den", "_Texture.txt"}
            ' The extension is passed as the message, so a failure names the missing file.
            Assert.True(File.Exists(Dir & "/res\Run_BestSoFar" & ext), ext)
            Assert.True(File.Exists(arrSavedFileName(2) & ext), ext)
        Next
        Assert.False(OptimizationIsRunning)
        Assert.True(TextureRig.F.frmMDI.ToolStripButton5.Enabled)
        ' Format rounds 0.166667 to "0.16667" here and to "0.1667" in the viewer label below.
        Assert.Equal("Err Value of The Best Design:" & Format(0.5 / 3, "0.00000"), TextureRig.F.frmStatus.lblBestSoFar.Text)
        Assert.Equal("Obtained in the 0th iteration.", TextureRig.F.frmStatus.lblBestSoFarID.Text)

        With TextureRig.F.frmResultViewer
            .rbViewer.Checked = True
            .tbViewID.Value = 0
            ' Stepping forward from ID 0 shows ID 1, displayed one-based as "2/3". Its centre
            ' density is 0.25.
            TextureRig.Invoke(TextureRig.F.frmResultViewer, "btnPlusID_Click", TextureRig.F.frmResultViewer, EventArgs.Empty)
            Assert.Equal("2/3", .txtViewID.Text)
            Assert.Equal(0.25, .dgvDensityMap(1, 1), 9)
            Assert.Equal("Error Value: " & Format(0.5 / 3, "0.0000"), .lblErrValue.Text)
        End With
    End Sub

    <Fact>
    Public Sub SimplexRun_EvaluatesTheDensityEquation()
        With TextureRig.F.frmTexture
            ' Index 1 selects the run that evaluates the density equation over the variables in
            ' dgvVar.
            .cboAlgoType.SelectedIndex = 1
            .txtVarDenEq.Text = "a+b"
            .dgvVar.Columns.Clear()
            For k As Integer = 0 To 5
                .dgvVar.Columns.Add("c" & k, "c" & k)
            Next
            ' Without this, the grid's empty new-row would be read as an extra variable.
            .dgvVar.AllowUserToAddRows = False
            .dgvVar.Rows.Add("a", "0.3", "0", "1", "0.1", "1")
            .dgvVar.Rows.Add("b", "0.2", "0", "1", "0.1", "1")
        End With
        TextureRig.F.frmPanel.txtMaxIteCnt.Text = "1"
        Start()
        Assert.Empty(TextureRig.Messages)

        LoadHistory(Dir & "/res\Run.Log")
        ' With two variables the simplex has three vertices, so there are at least three
        ' evaluations even with one iteration.
        Assert.True(UBound(arrErr) >= 2)
        ' Vertex 0 is the initial values: a + b everywhere.
        Dim den(,) As Double = LoadMapFromCalculatedMapFile(arrSavedFileName(0) & ".map", "DensityMap")
        ' Vertex 0 uses the initial values, giving 0.3 + 0.2 = 0.5.
        Assert.Equal(0.5, den(2, 0), 9)
        Assert.False(OptimizationIsRunning)
    End Sub

    <Fact>
    Public Sub Stop_AbortsTheRunAfterConfirming()
        TextureRig.F.frmTexture.cboAlgoType.SelectedIndex = 0
        TextureRig.F.frmPanel.txtMaxIteCnt.Text = "50"
        Dim stopper As New Timer With {.Interval = 100}
        AddHandler stopper.Tick, Sub()
                                     ' Stop waits until at least one iteration has completed.
                                     If IteCnt < 1 Then Return
                                     ' The timer is stopped before the click so that a later tick
                                     ' cannot press Stop a second time.
                                     stopper.Stop()
                                     TextureRig.Invoke(TextureRig.F.frmMDI, "ToolStripButton6_Click", TextureRig.F.frmMDI, EventArgs.Empty)
                                 End Sub
        stopper.Start()
        Start()

        Assert.True(Aborted)
        ' The one message is the stop confirmation, which TextureRig answers.
        Assert.Single(TextureRig.Messages)
        ' The range allows for iterations that finish between the Stop click and the abort taking
        ' effect.
        Assert.InRange(IteCnt, 1, 3)
        Assert.False(OptimizationIsRunning)
        Assert.True(TextureRig.F.frmMDI.ToolStripButton5.Enabled)
    End Sub

    <Fact>
    Public Sub DecliningToOverwriteResults_LeavesStartAvailable()
        ' An existing log makes Start ask whether to overwrite the results.
        File.WriteAllText(Path.Combine(Dir, "res", "Run.Log"), "")
        ' Every question is answered No, the notice with OK.
        Dim answers As New Timer With {.Interval = 50}
        AddHandler answers.Tick, Sub()
                                     ' The forms are copied to a list first, because clicking a
                                     ' button closes a form and changes Application.OpenForms.
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         ' Only visible modal dialogs are answered.
                                         If Not f.Visible OrElse Not f.Modal Then Continue For
                                         Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = "No")
                                         If b Is Nothing Then b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = "OK")
                                         ' A modal form with neither button is simply closed.
                                         If b IsNot Nothing Then b.PerformClick() Else f.Close()
                                     Next
                                 End Sub
        answers.Start()
        Try
            ' The handler is called directly, not through TextureRig.Run, so that the timer gives
            ' the answers.
            TextureRig.Invoke(TextureRig.F.frmMDI, "ToolStripButton5_Click", TextureRig.F.frmMDI, EventArgs.Empty)
        Finally
            answers.Stop()
        End Try
        Assert.False(OptimizationIsRunning)
        Assert.True(TextureRig.F.frmMDI.ToolStripButton5.Enabled)
        Assert.False(TextureRig.F.frmMDI.ToolStripButton6.Enabled)
        ' After declining, the buttons and menu are back in their idle state: Start and Load on,
        ' Stop off.
        Assert.True(TextureRig.F.frmMDI.mnuLoad.Enabled)
    End Sub
End Class

Public Class TextureOptimizationViewerTests
    <Fact>
    Public Sub TrendChart_SwitchesToLogScaleAndCopiesItsData()
        arrErr = {0.5, 0.25}
        TextureRig.F.frmResultViewer.Show()
        TextureRig.F.frmResultViewer.UpdateTrendChart()
        ' The popup menu is a private instance field, so it is read through reflection.
        Dim menu As ContextMenuStrip = GetType(frmResultViewer).GetField("mPopupMenu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(TextureRig.F.frmResultViewer)
        ' Item 1 switches the y-axis to a log scale.
        menu.Items(1).PerformClick()
        Assert.Equal(ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale, TextureRig.F.frmResultViewer.TrendChart._ScaleType_y)
        menu.Items(2).PerformClick()
        ' Item 2 copies tab-separated rows with a one-based ID, a zero-based X and the error as Y.
        Assert.Equal("ID" & vbTab & "X" & vbTab & "Y" & vbLf & "1" & vbTab & "0" & vbTab & "0.5" & vbLf & "2" & vbTab & "1" & vbTab & "0.25" & vbLf, Clipboard.GetText())
        ' The viewer is hidden again so later tests see it as it was.
        TextureRig.F.frmResultViewer.Hide()
    End Sub

    <Fact>
    Public Sub FluxToggleInViewerModeBeforeAnyRunOrLog()
        ' Nothing stands for the state where no run has happened and no log has been loaded.
        arrSavedFileName = Nothing
        With TextureRig.F.frmResultViewer
            .rbViewer.Checked = True
            Try
                .chkFlux.Checked = Not .chkFlux.Checked
                ' Toggling twice covers both directions and leaves the box as it was found.
                .chkFlux.Checked = Not .chkFlux.Checked
                Assert.Equal(If(.chkFlux.Checked, "Flux", "Uniformity"), .chkFlux.Text)
            Finally
                ' Auto-update mode is restored even if an assertion fails, so later tests start
                ' from it.
                .rbAutoUpdater.Checked = True
            End Try
        End With
    End Sub
End Class
