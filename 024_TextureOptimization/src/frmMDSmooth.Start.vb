Partial Public Class frmMDSmooth

    ''' <summary>
    ''' "Start" copies the settings into the smoother (made on first use, with the handlers Import
    ''' attaches) and runs MTStart on a worker thread; the smoother's events update the preview and
    ''' MDSmooth_End turns the button back. "Stop" asks the smoother to end after its current pass.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If btnStart.Text = "Stop" Then
            ' The button stays disabled after Stop, so no second abort or new start can be sent
            ' while the current pass finishes.
            mMDSmooth.Abort()
            btnStart.Enabled = False
            Exit Sub
        End If
        If mDensitymap Is Nothing Then Exit Sub
        ' The smoother is made only while mMDSmooth is Nothing, so its handlers are attached once
        ' and it keeps the density map it was made with; adding them on every click would run each
        ' handler again for every event.
        If mMDSmooth Is Nothing Then
            mMDSmooth = New clsMDSmooth(mDensitymap)
            AddHandler mMDSmooth.InitPatternCreated, AddressOf MDSmooth_InitMapGenerated
            AddHandler mMDSmooth.SingleIterationDone, AddressOf MDSmooth_SingleRunFinished
            AddHandler mMDSmooth.SmoothDone, AddressOf MDSmooth_Done
            AddHandler mMDSmooth.SingleCellPatternGenerated, AddressOf MDSmooth_SingleCellPatternGenerated
        End If
        With mMDSmooth
            ' Non-numeric text makes these conversions throw before the button text or the
            ' progress bar has changed.
            .MaxIterationCnt = CInt(txtMaxIteCnt.Text)
            .InnerSmooth = chkInnerSmooth.Checked
            .RcutFactor = CDbl(txtRcutFactor.Text)
            .ResidueForce = CDbl(txtResidueForce.Text)
            .DenseForce = CDbl(txtDenseForce.Text)
            .AlwaysApplyDenseForce = chkAlwaysApplyDenseForce.Checked
            ' The time step is the text value times TrackBar1.Value / 10: a track bar value of 15
            ' with 0.2 gives 1.5 × 0.2 = 0.3, and a value of 10 keeps 0.2.
            .SimTimeInterval = CSng(((TrackBar1.Value - 10) / 10 + 1) * CDbl(txtTimeInterval.Text))
            .UsingAveragedForce = chkAveragedForce.Checked
            .Annealing = chkAnnealing.Checked
            .AnnealingStep = CInt(txtAnnealingStep.Text)
            .AnnealingIncrement = CDbl(txtAnnealingIncrement.Text)
            .BitmapwithFrame = chkDrawWithFrame.Checked
            .RegenerateDots = rbRegenerateYes.Checked
            .RandomizeDots = rbRandomizeYes.Checked
            .SpecifyCellSmooth = rbSelected.Checked
            .SpecifiedCells = frmTexture.dgvDensityMap.GetSelectedCellIndex
        End With
        btnStart.Text = "Stop"
        mStartTick = My.Computer.Clock.TickCount
        Timer1.Enabled = True
        ToolStripProgressBar1.Value = 0
        ' The bar's maximum is (DimX + 1) × (DimY + 1), so DimX 3 and DimY 4 give 20.
        ToolStripProgressBar1.Maximum = (mDensitymap.DensityMapDimX + 1) * (mDensitymap.DensityMapDimY + 1)
        ToolStripProgressBar1.Visible = True
        ToolStripStatusLabel1.Text = "Generating the initial dot pattern..."
        Dim t As New Threading.Thread(AddressOf mMDSmooth.MTStart)
        ' A background thread does not keep the process alive if the form closes during a run.
        t.IsBackground = True
        t.Start()
    End Sub
End Class
