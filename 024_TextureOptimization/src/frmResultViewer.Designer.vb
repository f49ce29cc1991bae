<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResultViewer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmResultViewer))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.LoadLogFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.btnPlusID = New System.Windows.Forms.Button()
        Me.btnMinusID = New System.Windows.Forms.Button()
        Me.txtViewID = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.rbViewer = New System.Windows.Forms.RadioButton()
        Me.rbAutoUpdater = New System.Windows.Forms.RadioButton()
        Me.tbViewID = New System.Windows.Forms.TrackBar()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.chkFlux = New System.Windows.Forms.CheckBox()
        Me.lblErrValue = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgvFlux = New ctrlGrid.ctrlGridView()
        Me.dgvDensityMap = New ctrlGrid.ctrlGridView()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.lblTotalFlux = New System.Windows.Forms.Label()
        Me.IRMAPDrawer = New IrradianceMapDrawer.Drawer()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TrendChart = New ControL_GraphChart2D.Chart2D()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.tbViewID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadLogFileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(568, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'LoadLogFileToolStripMenuItem
        '
        Me.LoadLogFileToolStripMenuItem.Name = "LoadLogFileToolStripMenuItem"
        Me.LoadLogFileToolStripMenuItem.Size = New System.Drawing.Size(96, 20)
        Me.LoadLogFileToolStripMenuItem.Text = "Load Log File"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnPlusID)
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnMinusID)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtViewID)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.tbViewID)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(568, 464)
        Me.SplitContainer1.SplitterDistance = 39
        Me.SplitContainer1.TabIndex = 1
        '
        'btnPlusID
        '
        Me.btnPlusID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlusID.Enabled = False
        Me.btnPlusID.Location = New System.Drawing.Point(446, 7)
        Me.btnPlusID.Name = "btnPlusID"
        Me.btnPlusID.Size = New System.Drawing.Size(21, 21)
        Me.btnPlusID.TabIndex = 22
        Me.btnPlusID.Text = ">"
        Me.btnPlusID.UseVisualStyleBackColor = True
        '
        'btnMinusID
        '
        Me.btnMinusID.Enabled = False
        Me.btnMinusID.Location = New System.Drawing.Point(269, 8)
        Me.btnMinusID.Name = "btnMinusID"
        Me.btnMinusID.Size = New System.Drawing.Size(21, 21)
        Me.btnMinusID.TabIndex = 21
        Me.btnMinusID.Text = "<"
        Me.btnMinusID.UseVisualStyleBackColor = True
        '
        'txtViewID
        '
        Me.txtViewID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtViewID.Enabled = False
        Me.txtViewID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtViewID.Location = New System.Drawing.Point(483, 10)
        Me.txtViewID.Multiline = True
        Me.txtViewID.Name = "txtViewID"
        Me.txtViewID.Size = New System.Drawing.Size(73, 18)
        Me.txtViewID.TabIndex = 19
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.rbViewer)
        Me.Panel1.Controls.Add(Me.rbAutoUpdater)
        Me.Panel1.Location = New System.Drawing.Point(9, 9)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(236, 26)
        Me.Panel1.TabIndex = 18
        '
        'rbViewer
        '
        Me.rbViewer.AutoSize = True
        Me.rbViewer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbViewer.Location = New System.Drawing.Point(124, 3)
        Me.rbViewer.Name = "rbViewer"
        Me.rbViewer.Size = New System.Drawing.Size(98, 18)
        Me.rbViewer.TabIndex = 1
        Me.rbViewer.Text = "Manual Viewer"
        Me.rbViewer.UseVisualStyleBackColor = True
        '
        'rbAutoUpdater
        '
        Me.rbAutoUpdater.AutoSize = True
        Me.rbAutoUpdater.Checked = True
        Me.rbAutoUpdater.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAutoUpdater.Location = New System.Drawing.Point(17, 2)
        Me.rbAutoUpdater.Name = "rbAutoUpdater"
        Me.rbAutoUpdater.Size = New System.Drawing.Size(85, 18)
        Me.rbAutoUpdater.TabIndex = 0
        Me.rbAutoUpdater.TabStop = True
        Me.rbAutoUpdater.Text = "Auto Update"
        Me.rbAutoUpdater.UseVisualStyleBackColor = True
        '
        'tbViewID
        '
        Me.tbViewID.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbViewID.Enabled = False
        Me.tbViewID.Location = New System.Drawing.Point(293, 6)
        Me.tbViewID.Maximum = 0
        Me.tbViewID.Name = "tbViewID"
        Me.tbViewID.Size = New System.Drawing.Size(155, 45)
        Me.tbViewID.TabIndex = 20
        Me.tbViewID.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer3)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.SplitContainer4)
        Me.SplitContainer2.Size = New System.Drawing.Size(568, 421)
        Me.SplitContainer2.SplitterDistance = 289
        Me.SplitContainer2.TabIndex = 0
        '
        'SplitContainer3
        '
        Me.SplitContainer3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.chkFlux)
        Me.SplitContainer3.Panel1.Controls.Add(Me.lblErrValue)
        Me.SplitContainer3.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer3.Panel1.Controls.Add(Me.dgvFlux)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.dgvDensityMap)
        Me.SplitContainer3.Panel2.Controls.Add(Me.Label5)
        Me.SplitContainer3.Size = New System.Drawing.Size(289, 421)
        Me.SplitContainer3.SplitterDistance = 220
        Me.SplitContainer3.TabIndex = 0
        '
        'chkFlux
        '
        Me.chkFlux.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkFlux.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkFlux.Checked = True
        Me.chkFlux.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFlux.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFlux.Location = New System.Drawing.Point(11, 4)
        Me.chkFlux.Name = "chkFlux"
        Me.chkFlux.Size = New System.Drawing.Size(63, 18)
        Me.chkFlux.TabIndex = 3
        Me.chkFlux.Text = "Flux"
        Me.chkFlux.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkFlux.UseVisualStyleBackColor = True
        '
        'lblErrValue
        '
        Me.lblErrValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblErrValue.AutoSize = True
        Me.lblErrValue.Location = New System.Drawing.Point(2, 204)
        Me.lblErrValue.Name = "lblErrValue"
        Me.lblErrValue.Size = New System.Drawing.Size(64, 14)
        Me.lblErrValue.TabIndex = 2
        Me.lblErrValue.Text = "Error Value:"
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(84, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(125, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Flux Data (W/m2)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvFlux
        '
        Me.dgvFlux.AllowDrop = True
        Me.dgvFlux.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFlux.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.dgvFlux.CellHeight = 30
        Me.dgvFlux.CellWidth = 30
        Me.dgvFlux.ColumnCount = 0
        Me.dgvFlux.ContourMaxValue = 0.0R
        Me.dgvFlux.ContourMinValue = 0.0R
        Me.dgvFlux.ContourSteps = 10
        Me.dgvFlux.DisplayInLogScale = False
        Me.dgvFlux.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.NativeData
        Me.dgvFlux.FixCellHeight = 30
        Me.dgvFlux.FixCellWidth = 30
        Me.dgvFlux.FontColor = System.Drawing.Color.Black
        Me.dgvFlux.HeaderEditable = False
        Me.dgvFlux.IsReadOnly = False
        Me.dgvFlux.Location = New System.Drawing.Point(4, 27)
        Me.dgvFlux.MultiSelect = True
        Me.dgvFlux.Name = "dgvFlux"
        Me.dgvFlux.PopupMenuOn = True
        Me.dgvFlux.RowCount = 0
        Me.dgvFlux.ShowColorValue = True
        Me.dgvFlux.ShowFixCell = True
        Me.dgvFlux.ShowMap = False
        Me.dgvFlux.Size = New System.Drawing.Size(280, 174)
        Me.dgvFlux.TabIndex = 0
        Me.dgvFlux.UnequalCellDrawnSize = False
        '
        'dgvDensityMap
        '
        Me.dgvDensityMap.AllowDrop = True
        Me.dgvDensityMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDensityMap.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.dgvDensityMap.CellHeight = 30
        Me.dgvDensityMap.CellWidth = 30
        Me.dgvDensityMap.ColumnCount = 0
        Me.dgvDensityMap.ContourMaxValue = 0.0R
        Me.dgvDensityMap.ContourMinValue = 0.0R
        Me.dgvDensityMap.ContourSteps = 10
        Me.dgvDensityMap.DisplayInLogScale = False
        Me.dgvDensityMap.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.NativeData
        Me.dgvDensityMap.FixCellHeight = 30
        Me.dgvDensityMap.FixCellWidth = 30
        Me.dgvDensityMap.FontColor = System.Drawing.Color.Black
        Me.dgvDensityMap.HeaderEditable = False
        Me.dgvDensityMap.IsReadOnly = False
        Me.dgvDensityMap.Location = New System.Drawing.Point(11, 19)
        Me.dgvDensityMap.MultiSelect = True
        Me.dgvDensityMap.Name = "dgvDensityMap"
        Me.dgvDensityMap.PopupMenuOn = True
        Me.dgvDensityMap.RowCount = 0
        Me.dgvDensityMap.ShowColorValue = True
        Me.dgvDensityMap.ShowFixCell = True
        Me.dgvDensityMap.ShowMap = False
        Me.dgvDensityMap.Size = New System.Drawing.Size(261, 226)
        Me.dgvDensityMap.TabIndex = 3
        Me.dgvDensityMap.UnequalCellDrawnSize = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Blue
        Me.Label5.Location = New System.Drawing.Point(89, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(103, 14)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Density Map"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SplitContainer4
        '
        Me.SplitContainer4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer4.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.lblTotalFlux)
        Me.SplitContainer4.Panel1.Controls.Add(Me.IRMAPDrawer)
        Me.SplitContainer4.Panel1.Controls.Add(Me.Label2)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.TrendChart)
        Me.SplitContainer4.Panel2.Controls.Add(Me.Label6)
        Me.SplitContainer4.Size = New System.Drawing.Size(275, 421)
        Me.SplitContainer4.SplitterDistance = 221
        Me.SplitContainer4.TabIndex = 0
        '
        'lblTotalFlux
        '
        Me.lblTotalFlux.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalFlux.AutoSize = True
        Me.lblTotalFlux.Location = New System.Drawing.Point(5, 204)
        Me.lblTotalFlux.Name = "lblTotalFlux"
        Me.lblTotalFlux.Size = New System.Drawing.Size(55, 14)
        Me.lblTotalFlux.TabIndex = 4
        Me.lblTotalFlux.Text = "Total Flux:"
        '
        'IRMAPDrawer
        '
        Me.IRMAPDrawer._RightClickOpenFile = True
        Me.IRMAPDrawer._RightClickSaveFile = True
        Me.IRMAPDrawer._ScaleLengthX = 20.0R
        Me.IRMAPDrawer._ScaleLengthY = 200.0R
        Me.IRMAPDrawer._ScaleStartX = -10.0R
        Me.IRMAPDrawer._ScaleStartY = 100.0R
        Me.IRMAPDrawer._ShowLabelMarkOrNot = False
        Me.IRMAPDrawer._ShowProfileLine = True
        Me.IRMAPDrawer._XLabelText = "X_Axis"
        Me.IRMAPDrawer._YLabelText = "Y_Axis"
        Me.IRMAPDrawer._ZoomInterval = 0.1R
        Me.IRMAPDrawer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IRMAPDrawer.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.IRMAPDrawer.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.IRMAPDrawer.Location = New System.Drawing.Point(8, 25)
        Me.IRMAPDrawer.MapColorMode = IrradianceMapDrawer.MapColorType.Rainbow_Black
        Me.IRMAPDrawer.MouseActiont = IrradianceMapDrawer.MouseActionType.CatchProfile
        Me.IRMAPDrawer.Name = "IRMAPDrawer"
        Me.IRMAPDrawer.ProfileLineColor = System.Drawing.Color.Black
        Me.IRMAPDrawer.ReferenceLineNumX = 3
        Me.IRMAPDrawer.ReferenceLineNumY = 3
        Me.IRMAPDrawer.SavedFileFormat = "0.000E+00"
        Me.IRMAPDrawer.ScaleFormat = "0.00E+00"
        Me.IRMAPDrawer.SelectionLineColor = System.Drawing.Color.Cyan
        Me.IRMAPDrawer.ShowReferenceLineOrNot = True
        Me.IRMAPDrawer.ShowScaleLabelOrNot = True
        Me.IRMAPDrawer.Size = New System.Drawing.Size(258, 176)
        Me.IRMAPDrawer.SizeMode = IrradianceMapDrawer.SizeType.None
        Me.IRMAPDrawer.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(73, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(117, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Irradiance Map"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TrendChart
        '
        Me.TrendChart._AT_Scale_x = True
        Me.TrendChart._AT_Scale_y = True
        Me.TrendChart._AxisLabel_x = "Iteration Count"
        Me.TrendChart._AxisLabel_y = "Error Value"
        Me.TrendChart._Border_Bottom = 35
        Me.TrendChart._Border_Left = 50
        Me.TrendChart._Border_Right = 5
        Me.TrendChart._Border_Top = 5
        Me.TrendChart._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.AllWays
        Me.TrendChart._Frame_Color = System.Drawing.Color.Beige
        Me.TrendChart._LabelX_Digit = "0.000"
        Me.TrendChart._LabelY_Digit = "0.000"
        Me.TrendChart._LegendPos = New Double() {0.0R, 0.0R}
        Me.TrendChart._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.TrendChart._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.TrendChart._SetBorderSize = New Integer() {5, 35, 50, 5}
        Me.TrendChart._SetDataRange = New Double() {0.0R, 1.0R, 0.0R, 1.0R}
        Me.TrendChart._SetTickNum_x = 6
        Me.TrendChart._SetTickNum_y = 10
        Me.TrendChart._ShowLegend = False
        Me.TrendChart._TitleLabel = ""
        Me.TrendChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrendChart.AxisLengendFontSize = 7
        Me.TrendChart.BackColor = System.Drawing.SystemColors.Control
        Me.TrendChart.BorderBottom = 35
        Me.TrendChart.BorderLeft = 50
        Me.TrendChart.BorderRight = 5
        Me.TrendChart.BorderTop = 5
        Me.TrendChart.LegendLocation = CType(resources.GetObject("TrendChart.LegendLocation"), System.Drawing.PointF)
        Me.TrendChart.LegendMovable = True
        Me.TrendChart.Location = New System.Drawing.Point(12, 20)
        Me.TrendChart.Name = "TrendChart"
        Me.TrendChart.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.OnMouseOver
        Me.TrendChart.Size = New System.Drawing.Size(253, 171)
        Me.TrendChart.SplineCutting = False
        Me.TrendChart.SplineCuttingYMax = 1.0E+20R
        Me.TrendChart.SplineCuttingYMin = -1.0E+20R
        Me.TrendChart.TabIndex = 3
        Me.TrendChart.Xmax = 1.0R
        Me.TrendChart.Xmin = 0.0R
        Me.TrendChart.XTitleFontSize = 9
        Me.TrendChart.Ymax = 1.0R
        Me.TrendChart.Ymin = 0.0R
        Me.TrendChart.YTitleFontSize = 10
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(90, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Trend Chart"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmResultViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(568, 488)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(500, 500)
        Me.Name = "frmResultViewer"
        Me.Text = "Analysis Map Viewer"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.tbViewID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel1.PerformLayout()
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        Me.SplitContainer4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents LoadLogFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPlusID As System.Windows.Forms.Button
    Friend WithEvents btnMinusID As System.Windows.Forms.Button
    Friend WithEvents txtViewID As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbViewer As System.Windows.Forms.RadioButton
    Friend WithEvents rbAutoUpdater As System.Windows.Forms.RadioButton
    Friend WithEvents tbViewID As System.Windows.Forms.TrackBar
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvFlux As ctrlGrid.ctrlGridView
    Friend WithEvents SplitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IRMAPDrawer As IrradianceMapDrawer.Drawer
    Friend WithEvents lblErrValue As System.Windows.Forms.Label
    Friend WithEvents dgvDensityMap As ctrlGrid.ctrlGridView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblTotalFlux As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TrendChart As ControL_GraphChart2D.Chart2D
    Friend WithEvents chkFlux As System.Windows.Forms.CheckBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
