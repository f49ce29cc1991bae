''' <summary>
''' Shows the results of an optimization run: a flux or uniformity grid, a density grid, an
''' irradiance map and an error trend chart. It has two modes. In auto mode, ShowResult redraws from
''' the current shared arrays such as arrCurrentValue, arrDensity and arrErr. In viewer mode, the
''' trackbar picks an iteration and ManuallyUpdate reads that iteration's saved .map file. Loading a
''' log fills the history through LoadHistory and then resets the trackbar. The trend chart pans
''' with a left drag, zooms with a right-drag rectangle or the wheel, and opens a menu from its
''' border for log scales and copying data.
''' </summary>
Public Class frmResultViewer
    ''' <summary>
    ''' Rebuilt by CreatePopupMenu during Load. Its handlers find items by position (0 is X log, 1
    ''' is Y log), so the order in which items are added matters.
    ''' </summary>
    Dim mPopupMenu As New ContextMenuStrip

    'ShowData
    Dim mTextDataType As Integer = 0

    ' Edit Mouse Action
    Private mMouseAction As Integer = 0  ' 0: None; 1: Move; 2: Zoom; 

    ''' <summary>
    ''' mOldPnt is the pixel point of the last mouse-down, used to draw the zoom rectangle and to
    ''' test its size. mOldX and mOldY are data coordinates: during a pan they are updated on every
    ''' move, so each step shifts by the change since the last event; during a zoom they stay fixed
    ''' as the anchor corner.
    ''' </summary>
    Private mOldPnt As Point
    Private mOldX As Double
    Private mOldY As Double

    ''' <summary>
    ''' Ignored while an optimization is running, so a loaded history never replaces arrays that a
    ''' live run is still filling.
    ''' </summary>
    Private Sub LoadLogFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadLogFileToolStripMenuItem.Click
        If OptimizationIsRunning = True Then Exit Sub

        OpenFileDialog1.Filter = "Log File | *.Log"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' Keeps everything before the point where GetFileName's result begins. When that result is
        ' the bare name, as with D:\data\run1.Log, the folder keeps its trailing backslash
        ' (D:\data\), so ManuallyUpdate can append a file name without adding a separator.
        LoadedLogFileFolder = Mid(OpenFileDialog1.FileName, _
                                  1, _
                                  InStr(OpenFileDialog1.FileName, _
                                          GetFileName(OpenFileDialog1.FileName)) - 1)

        LoadHistory(OpenFileDialog1.FileName)

        dgvDensityMap.ContourMaxValue = 1
        ' Trackbar positions 0..UBound(arrErr) index the history arrays directly, while the text
        ' is 1-based. With five entries, Maximum is 4 and the text reads 1/5.
        tbViewID.Maximum = UBound(arrErr)
        tbViewID.Value = 0
        txtViewID.Text = tbViewID.Value + 1 & "/" & tbViewID.Maximum + 1


        ' UpdateResult
        UpdateTrendChart()
        ManuallyUpdate(tbViewID.Value)

    End Sub

    ''' <summary>
    ''' Draws one stored iteration. It tries the path saved in arrSavedFileName, then the same file
    ''' name inside the loaded log's folder, so a moved log folder still works. If neither file
    ''' exists, or the history is empty, nothing on the form changes, labels included.
    ''' </summary>
    Private Sub ManuallyUpdate(ByVal iterationCnt As Integer)
        If arrSavedFileName Is Nothing Then Exit Sub
        If arrSavedFileName(0) = "" Then Exit Sub

        ' iterationCnt must lie within arrSavedFileName, arrErr and arrTotalFlux, because all
        ' three are indexed with it. Callers pass the trackbar value, whose Maximum comes from
        ' UBound(arrErr).
        Dim tmpFileName As String = arrSavedFileName(iterationCnt) & ".map"
        If My.Computer.FileSystem.FileExists(tmpFileName) = False Then
            tmpFileName = LoadedLogFileFolder & GetFileName(tmpFileName)
            If My.Computer.FileSystem.FileExists(tmpFileName) = False Then Exit Sub
        End If
        ' UpdateDensity Map and FluxMap

        Dim arrData(,) As Double

        ' dgvFlux is shared by the flux and uniformity views, so only the one selected by chkFlux
        ' is loaded. The density and original irradiance maps are always loaded.
        If chkFlux.Checked = True Then
            arrData = LoadMapFromCalculatedMapFile(tmpFileName, "FluxMap")
            UpdatedgvFlux(arrData)
        Else
            arrData = LoadMapFromCalculatedMapFile(tmpFileName, "UniformityMap")
            UpdatedgvUniformity(arrData)
        End If

        arrData = LoadMapFromCalculatedMapFile(tmpFileName, "DensityMap")
        UpdatedgvDensityMap(arrData)

        arrData = LoadMapFromCalculatedMapFile(tmpFileName, "OriginalIrradianceMap")
        UpdateIrmapDrawer(arrData)

        lblErrValue.Text = "Error Value: " & Format(arrErr(iterationCnt), "0.0000")
        lblTotalFlux.Text = "Total Flux: " & Format(arrTotalFlux(iterationCnt), "0.0000") & " " & FluxUnit
        txtViewID.Text = tbViewID.Value + 1 & "/" & tbViewID.Maximum + 1
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' The caption is set before the Nothing check, so it follows chkFlux even when there is no
    ''' data. A unit of "w", in any case, gives W/m2; any other unit gives lux.
    ''' </summary>
    Private Sub UpdatedgvFlux(ByVal value(,) As Double)
        If LCase(FluxUnit) = "w" Then
            Label1.Text = "Flux Data (W/m2)"
        Else
            Label1.Text = "Flux Data (lux)"
        End If

        If value Is Nothing Then Exit Sub
        dgvFlux.CellColor = Color.White
        dgvFlux.SetValue(value)
        dgvFlux.SetCellDrawnWidth(arrDensityCellWidth)
        dgvFlux.SetCellDrawnHeight(arrDensityCellHeight)

        ' NativeData shows the raw values. Any other display type is passed to ShowContourPlot as
        ' the type's value less one.
        If dgvFlux.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.NativeData Then
        Else
            dgvFlux.ShowContourPlot(dgvFlux.DisplayType - 1)
        End If


        dgvFlux.Refresh()

    End Sub


    ''' <summary>
    ''' Colours each cell's blue channel as value*255, so values must be in 0..1. For example, 0.4
    ''' gives blue 102. A value outside that range makes Color.FromArgb throw.
    ''' </summary>
    Private Sub UpdatedgvUniformity(ByVal value(,) As Double)
        Label1.Text = "Uniformity Data"
        If value Is Nothing Then Exit Sub

        dgvFlux.SetValue(value)
        dgvFlux.SetCellDrawnWidth(arrDensityCellWidth)
        dgvFlux.SetCellDrawnHeight(arrDensityCellHeight)

        For i As Integer = 0 To UBound(value, 1)
            For j As Integer = 0 To UBound(value, 2)
                dgvFlux.CellColor(i, j) = Color.FromArgb(0, 0, value(i, j) * 255)
            Next
        Next

        If dgvFlux.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.NativeData Then
        Else
            dgvFlux.ShowContourPlot(dgvFlux.DisplayType - 1)
        End If


        dgvFlux.Refresh()

    End Sub


    ''' <summary>
    ''' Cells are coloured green in proportion to value/SYSMaxDensity. With SYSMaxDensity 10, a
    ''' value of 4 gives 102, a value of 12 (which scales to 306) is clamped to 255, and a value of
    ''' -3 is floored to 0 by Math.Max.
    ''' </summary>
    Private Sub UpdatedgvDensityMap(ByVal value(,) As Double)
        If value Is Nothing Then Exit Sub
        dgvDensityMap.SetValue(value)
        dgvDensityMap.SetCellDrawnWidth(arrDensityCellWidth)
        dgvDensityMap.SetCellDrawnHeight(arrDensityCellHeight)

        For i As Integer = 0 To UBound(value, 1)
            For j As Integer = 0 To UBound(value, 2)
                If value(i, j) / SYSMaxDensity * 255 > 255 Then
                    dgvDensityMap.CellColor(i, j) = Color.FromArgb(0, 255, 0)
                Else
                    dgvDensityMap.CellColor(i, j) = Color.FromArgb(0, Math.Max(0, value(i, j)) / SYSMaxDensity * 255, 0)

                End If
            Next
        Next

        If dgvDensityMap.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.NativeData Then
        Else
            dgvDensityMap.ShowContourPlot(dgvDensityMap.DisplayType - 1)
        End If

        dgvDensityMap.Refresh()
    End Sub

    Private Sub UpdateIrmapDrawer(ByVal value(,) As Double)
        If value Is Nothing Then Exit Sub

        IRMAPDrawer._ShowMap(value)
    End Sub

    ''' <summary>
    ''' With Nothing, it clears both grids and shows a 1x1 zero map. In auto mode, it redraws
    ''' everything from the current arrays and moves the trackbar to the newest iteration. In viewer
    ''' mode, it only extends the trackbar range and the trend chart, leaving the iteration on
    ''' display untouched.
    ''' </summary>
    Public Sub ShowResult(ByVal MapData(,) As Double)
        If MapData Is Nothing Then
            dgvDensityMap.Clear()
            dgvFlux.Clear()

            Dim tmpMap(0, 0) As Double
            tmpMap(0, 0) = 0

            UpdateIrmapDrawer(tmpMap)

        Else
            If rbAutoUpdater.Checked = True Then

                If chkFlux.Checked = True Then
                    ' UpdateDensity Map and FluxMap
                    UpdatedgvFlux(arrCurrentValue)
                Else
                    UpdatedgvUniformity(arrNormalizedCurrentFlux)
                End If

                UpdatedgvDensityMap(arrDensity)

                ' UpdateResult
                UpdateIrmapDrawer(MapData)

                UpdateTrendChart()

                ' UpdateInfoBox
                lblErrValue.Text = "Error Value: " & Format(LastErr, "0.0000")
                lblTotalFlux.Text = "Total Flux: " & Format(TotalFlux, "0.0000") & " " & FluxUnit
                ' The newest iteration is shown, so both sides equal the history length. With 8
                ' entries the text is 8/8.
                txtViewID.Text = UBound(arrErr) + 1 & "/" & UBound(arrErr) + 1

                ' Update TrackBar
                tbViewID.Maximum = UBound(arrErr)
                ' Maximum is raised first because a TrackBar rejects a Value above its current
                ' Maximum.
                tbViewID.Value = tbViewID.Maximum
            Else
                tbViewID.Maximum = UBound(arrErr)
                txtViewID.Text = tbViewID.Value + 1 & "/" & tbViewID.Maximum + 1
                UpdateTrendChart()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Iteration navigation is enabled only in viewer mode, so in auto mode the trackbar cannot
    ''' fight the live updates.
    ''' </summary>
    Private Sub rbViewer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbViewer.CheckedChanged
        If rbViewer.Checked = True Then
            tbViewID.Enabled = True
            btnMinusID.Enabled = True
            btnPlusID.Enabled = True
        Else
            tbViewID.Enabled = False
            btnMinusID.Enabled = False
            btnPlusID.Enabled = False
        End If

    End Sub

    Private Sub tbViewID_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbViewID.Scroll
        ManuallyUpdate(tbViewID.Value)
    End Sub

    ''' <summary>
    ''' Each button steps by one and stays within 0..Maximum, so ManuallyUpdate never receives an
    ''' index outside the history.
    ''' </summary>
    Private Sub btnMinusID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinusID.Click
        If tbViewID.Value > 0 Then
            tbViewID.Value = tbViewID.Value - 1
            ManuallyUpdate(tbViewID.Value)
        End If

    End Sub

    Private Sub btnPlusID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlusID.Click
        If tbViewID.Value < tbViewID.Maximum Then
            tbViewID.Value = tbViewID.Value + 1
            ManuallyUpdate(tbViewID.Value)
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled and the form is only hidden. The instance and its history survive,
    ''' ready to be shown again.
    ''' </summary>
    Private Sub frmResultViewer_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub frmResultViewer_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim tmpItem As ToolStripMenuItem
        ' Relies on the viewer's toggle being item 3 of the MDI form's dropdown. That item's check
        ' mark mirrors this form's visibility.
        tmpItem = frmMDI.ToolStripDropDownButton1.DropDownItems(3)

        If Me.Visible = True Then
            tmpItem.Checked = True
        Else
            tmpItem.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Switches dgvFlux between flux and uniformity. Auto mode uses the live arrays; viewer mode
    ''' reloads the chosen map from the current iteration's file. If no file is found, arrData stays
    ''' Nothing and the update methods change only the caption.
    ''' </summary>
    Private Sub chkFlux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFlux.CheckedChanged

        If rbAutoUpdater.Checked = True Then
            If chkFlux.Checked = True Then
                chkFlux.Text = "Flux"
                UpdatedgvFlux(arrCurrentValue)
            Else
                chkFlux.Text = "Uniformity"
                UpdatedgvUniformity(arrNormalizedCurrentFlux)
            End If
        Else
            Dim tmpFileName As String = ""
            If arrSavedFileName IsNot Nothing AndAlso arrSavedFileName(0) <> "" Then tmpFileName = arrSavedFileName(tbViewID.Value) & ".map"
            ' If the stored path no longer exists, the same file name is tried in the loaded log's
            ' folder. If neither exists, only the caption changes.
            If tmpFileName <> "" AndAlso My.Computer.FileSystem.FileExists(tmpFileName) = False Then
                tmpFileName = LoadedLogFileFolder & GetFileName(tmpFileName)
            End If
            Dim fileFound As Boolean = tmpFileName <> "" AndAlso My.Computer.FileSystem.FileExists(tmpFileName)
            Dim arrData(,) As Double = Nothing

            If chkFlux.Checked = True Then
                chkFlux.Text = "Flux"
                If fileFound Then arrData = LoadMapFromCalculatedMapFile(tmpFileName, "FluxMap")
                UpdatedgvFlux(arrData)
            Else
                chkFlux.Text = "Uniformity"
                If fileFound Then arrData = LoadMapFromCalculatedMapFile(tmpFileName, "UniformityMap")
                UpdatedgvUniformity(arrData)
            End If

        End If


    End Sub


    ''' <summary>
    ''' Rebuilds the "Err Trend" curve with x = 0..n-1 against arrErr. The curve is deleted and
    ''' re-added rather than edited, and auto scaling is switched back on, so any pan or zoom is
    ''' reset when new data arrive. CopyData reads the curve back by the same name.
    ''' </summary>
    Friend Sub UpdateTrendChart()
        Dim i As Integer
        Dim arrIteration(UBound(arrErr)) As Double

        For i = 0 To UBound(arrErr)
            arrIteration(i) = i
        Next

        Me.TrendChart._AT_Scale_x = True
        Me.TrendChart._AT_Scale_y = True

        Me.TrendChart._DeleteCurve("Err Trend")
        Me.TrendChart._AddCurve(arrIteration, arrErr, "Err Trend")
        Me.TrendChart._EditCurveColor("Err Trend", Color.Blue)
        Me.TrendChart._EditCurveWidth("Err Trend", 2)
        Me.TrendChart._EditCurveStyle("Err Trend", Drawing2D.DashStyle.Solid)
        Me.TrendChart._EditMarkType("Err Trend", ControL_GraphChart2D.Chart2D.MarkTypes.Square)
        Me.TrendChart._EditMarkColor("Err Trend", Color.Red)
        Me.TrendChart._EditMarkSize("Err Trend", 6)
        Me.TrendChart._EditMarkWidth("Err Trend", 2)
        Me.TrendChart._RePaint()
    End Sub

    ''' <summary>
    ''' Each chart or grid is placed at (8,25) and fills its parent's client area with 8 px side
    ''' margins. With a 400x300 parent, dgvDensityMap becomes 384x267.
    ''' </summary>
    Private Sub frmResultViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Resize
        With dgvDensityMap
            .Location = New Point(8, 25)
            .Size = New Size(.Parent.ClientSize.Width - 16, .Parent.ClientSize.Height - 25 - 8)
        End With
        With dgvFlux
            .Location = New Point(8, 25)
            .Size = New Size(.Parent.ClientSize.Width - 16, .Parent.ClientSize.Height - 25 - 15)
        End With

        With IRMAPDrawer
            .Location = New Point(8, 25)
            .Size = New Size(.Parent.ClientSize.Width - 16, .Parent.ClientSize.Height - 25 - 15)
        End With

        With Me.TrendChart
            .Location = New Point(8, 25)
            .Size = New Size(.Parent.ClientSize.Width - 16, .Parent.ClientSize.Height - 25 - 5)
        End With

        ' Must run before the chart border can be right-clicked, since the menu handlers index its
        ' items.
        Call CreatePopupMenu()


    End Sub
#Region "TrendChart"
    Private Sub TrendChart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrendChart.Load

    End Sub
    Private Sub TrendChart_MouseDblClick(ByVal sender As System.Windows.Forms.Control, _
                                         ByVal e As System.Windows.Forms.MouseEventArgs, _
                                         ByVal xvalue As Double, _
                                         ByVal yvalue As Double) Handles TrendChart.MouseDblClick
        ' Re-enables automatic scaling after a manual pan or zoom.
        TrendChart._AT_Scale_x = True
        TrendChart._AT_Scale_y = True
    End Sub
    ''' <summary>
    ''' Turning off auto scaling keeps the chart from overriding the range that the pan or zoom is
    ''' about to set.
    ''' </summary>
    Private Sub TrendChart_MouseDown(ByVal sender As System.Windows.Forms.Control, _
                                         ByVal e As System.Windows.Forms.MouseEventArgs, _
                                         ByVal xvalue As Double, _
                                         ByVal yvalue As Double) Handles TrendChart.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            mMouseAction = 1  ' for move
            mOldPnt = e.Location
            TrendChart.Cursor = Cursors.Hand
            TrendChart._AT_Scale_x = False
            TrendChart._AT_Scale_y = False
            mOldX = xvalue
            mOldY = yvalue
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            mMouseAction = 2  ' for zoom
            mOldPnt = e.Location
            TrendChart.Cursor = Cursors.Cross
            mOldX = xvalue
            mOldY = yvalue

            TrendChart._AT_Scale_x = False
            TrendChart._AT_Scale_y = False
        Else
            mMouseAction = 0
            TrendChart.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' The context menu opens only from the chart border. Right-clicking inside the plot starts a
    ''' zoom instead.
    ''' </summary>
    Private Sub TrendChart_MouseDownOnBorder(ByVal sender As System.Windows.Forms.Control, _
                                          ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrendChart.MouseDownOnBorder
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mPopupMenu.Show(sender, e.Location)
        End If

    End Sub


    Private Sub TrendChart_MouseLeave(ByVal sender As System.Windows.Forms.Control, _
                                          ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrendChart.MouseLeave

        ' Leaving the chart cancels any drag and removes a half-drawn zoom rectangle, so the next
        ' mouse move does nothing.
        mMouseAction = 0
        TrendChart.Cursor = Cursors.Default
        TrendChart.HideRect()
        TrendChart._RePaint()

    End Sub

    Private Sub TrendChart_MouseMove(ByVal sender As System.Windows.Forms.Control, _
                                            ByVal e As System.Windows.Forms.MouseEventArgs, _
                                            ByVal xvalue As Double, _
                                            ByVal yvalue As Double) Handles TrendChart.MouseMove
        ' Range layout is (xmin, xmax, ymin, ymax). A pan adds 0.2 of the data-coordinate movement
        ' to both ends: moving from x=10 to x=15 turns [0,100] into [1,101].
        Select Case mMouseAction
            Case 1 ' Move
                Dim curBound() As Double
                curBound = TrendChart._SetDataRange
                Dim newBound(3) As Double
                newBound(0) = curBound(0) + (xvalue - mOldX) * 0.2
                newBound(1) = curBound(1) + (xvalue - mOldX) * 0.2
                newBound(2) = curBound(2) + (yvalue - mOldY) * 0.2
                newBound(3) = curBound(3) + (yvalue - mOldY) * 0.2
                TrendChart._SetDataRange = newBound
                TrendChart._RePaint()
                mOldX = xvalue
                mOldY = yvalue
            Case 2  ' Zoom
                ' The size is the pointer offset from the anchor and goes negative when dragging
                ' up or left.
                TrendChart.ShowRect(mOldPnt, New Size(e.X - mOldPnt.X, e.Y - mOldPnt.Y), Color.Red)
                TrendChart._RePaint()
        End Select
    End Sub

    Private Sub TrendChart_MouseUp(ByVal sender As System.Windows.Forms.Control, _
                                           ByVal e As System.Windows.Forms.MouseEventArgs, _
                                           ByVal xvalue As Double, _
                                           ByVal yvalue As Double) Handles TrendChart.MouseUp
        Select Case mMouseAction

            Case 1
                mMouseAction = 0

            Case 2 ' Zoom
                mMouseAction = 0
                ' The zoom is applied only when the drag exceeds 2 px on both axes, so a plain
                ' right-click does not collapse the range. Min and Max order the corners, so any
                ' drag direction gives a valid range.
                If Math.Abs(e.X - mOldPnt.X) > 2 And Math.Abs(e.Y - mOldPnt.Y) > 2 Then
                    Dim bound(3) As Double
                    bound(0) = Math.Min(mOldX, xvalue)
                    bound(1) = Math.Max(mOldX, xvalue)
                    bound(2) = Math.Min(mOldY, yvalue)
                    bound(3) = Math.Max(mOldY, yvalue)
                    TrendChart._SetDataRange = bound
                    TrendChart.HideRect()
                    TrendChart._RePaint()
                End If
        End Select
        TrendChart.Cursor = Cursors.Default
    End Sub

    Private Sub TrendChart_MouseWheelOnChart(ByVal sender As System.Windows.Forms.Control, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrendChart.MouseWheelOnChart


        Dim curBound() As Double
        curBound = TrendChart._SetDataRange
        Dim newBound(3) As Double

        ' A positive delta widens the spans by 1.1 and otherwise narrows them by 1/1.1, keeping
        ' the centre fixed. With x at [0,100] and ratio 1.1, newC is 110 and the range becomes
        ' [-5,105].
        Dim ratio As Single = 1
        If e.Delta > 0 Then
            ratio = 1.1
        Else
            ratio = (1 / 1.1)
        End If

        Dim newC As Double
        Dim xDif As Double

        Dim yDif As Double
        Dim newR As Double
        xDif = (curBound(1) - curBound(0))
        yDif = (curBound(3) - curBound(2))

        newC = xDif * ratio
        newR = yDif * ratio

        newBound(0) = curBound(0) + (xDif - newC) * 0.5
        newBound(1) = curBound(1) + (newC - xDif) * 0.5
        newBound(2) = curBound(2) + (yDif - newR) * 0.5
        newBound(3) = curBound(3) + (newR - yDif) * 0.5
        TrendChart._SetDataRange = newBound
        TrendChart._RePaint()
    End Sub

    ''' <summary>
    ''' Item order is fixed: X Log Scale, Y Log Scale, Copy data. The scale handlers read positions
    ''' 0 and 1.
    ''' </summary>
    Private Sub CreatePopupMenu()
        mPopupMenu = New ContextMenuStrip
        Dim item As ToolStripMenuItem

        item = New ToolStripMenuItem
        item.Name = "XScaleType"
        item.CheckOnClick = True
        item.Text = "X Log Scale"
        AddHandler item.Click, AddressOf PopupMenu_XScaleChange
        mPopupMenu.Items.Add(item)

        item = New ToolStripMenuItem
        item.Name = "YScaleType"
        item.CheckOnClick = True
        item.Text = "Y Log Scale"
        AddHandler item.Click, AddressOf PopupMenu_YScaleChange
        mPopupMenu.Items.Add(item)

        item = New ToolStripMenuItem
        item.Name = "CopyData"
        item.CheckOnClick = False
        item.Text = "Copy data"
        AddHandler item.Click, AddressOf CopyData
        mPopupMenu.Items.Add(item)

    End Sub

    Private Sub PopupMenu_XScaleChange(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolStripMenuItem = mPopupMenu.Items(0)

        ' CheckOnClick has already toggled Checked before Click is raised, so Checked holds the
        ' newly chosen state.
        If item.Checked Then
            TrendChart._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
        Else
            TrendChart._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        End If
        TrendChart._RePaint()
    End Sub

    Private Sub PopupMenu_YScaleChange(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As ToolStripMenuItem = mPopupMenu.Items(1)

        If item.Checked Then
            TrendChart._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
        Else
            TrendChart._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        End If
        TrendChart._RePaint()
    End Sub
    ''' <summary>
    ''' Copies the trend curve as tab-separated text with a header and a 1-based ID. Row 0 of tmpXY
    ''' holds x and row 1 holds y, so the first line after the header reads like 1, tab, 0, tab,
    ''' then the first error value. Lines end with LF only.
    ''' </summary>
    Private Sub CopyData(ByVal sender As Object, ByVal e As EventArgs)
        Dim exData As String = ""
        Dim tmpXY(,) As Double

        tmpXY = TrendChart.GetCurveData("Err Trend")

        If tmpXY Is Nothing Then Exit Sub

        exData = "ID" & Chr(9) & "X" & Chr(9) & "Y" & Chr(10)

        For k As Integer = 0 To UBound(tmpXY, 2)
            exData = exData & k + 1 & Chr(9) & tmpXY(0, k) & Chr(9) & tmpXY(1, k) & Chr(10)
        Next

        Clipboard.SetText(exData)

    End Sub

#End Region

End Class
