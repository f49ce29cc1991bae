Partial Class frmTexture
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTexture))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtSizeY = New System.Windows.Forms.TextBox()
        Me.txtSizeX = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.LoadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadDensityFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveDensityFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextureFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewTextureMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MDSmoothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.txtCellY = New System.Windows.Forms.TextBox()
        Me.txtCellX = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.D3DMap = New D3DGraphChart.D3DGraphicChart()
        Me.chk3D = New System.Windows.Forms.CheckBox()
        Me.dgvDensityMap = New ctrlGrid.ctrlGridView()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboDistType = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboDither = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cboSmooth = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cboShapeType = New System.Windows.Forms.ComboBox()
        Me.txtH = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtR = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.rbOrigin4 = New System.Windows.Forms.RadioButton()
        Me.rbOrigin3 = New System.Windows.Forms.RadioButton()
        Me.rbOrigin2 = New System.Windows.Forms.RadioButton()
        Me.rbOrigin0 = New System.Windows.Forms.RadioButton()
        Me.rbOrigin1 = New System.Windows.Forms.RadioButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkYReverse = New System.Windows.Forms.CheckBox()
        Me.chkXReverse = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.txtScaleFactor = New System.Windows.Forms.TextBox()
        Me.btnScale = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.txtCornerValue = New System.Windows.Forms.TextBox()
        Me.txtCenterValue = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.rbGaussian = New System.Windows.Forms.RadioButton()
        Me.rbConstantValue = New System.Windows.Forms.RadioButton()
        Me.btnFill = New System.Windows.Forms.Button()
        Me.txtConstantValue = New System.Windows.Forms.TextBox()
        Me.chkAdvancedUI = New System.Windows.Forms.CheckBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.chkSmartDot = New System.Windows.Forms.CheckBox()
        Me.txtHiSV = New System.Windows.Forms.TextBox()
        Me.txtLoSV = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cboSecondaryVariable = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cboVar = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtUnitX = New System.Windows.Forms.TextBox()
        Me.txtUnitY = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.Ctrl2DCS1 = New ctrl2DCoordinateSetup.ctrl2DCS()
        Me.txtTiltAng = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtOrigin = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.btnGenDenbyEq = New System.Windows.Forms.Button()
        Me.txtDenEq = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnGenVarDen = New System.Windows.Forms.Button()
        Me.dgvVar = New System.Windows.Forms.DataGridView()
        Me.btnLoadVar = New System.Windows.Forms.Button()
        Me.txtVarDenEq = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.cboAlgoType = New System.Windows.Forms.ComboBox()
        Me.txtTextureFileName = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgvVar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSizeY)
        Me.GroupBox1.Controls.Add(Me.txtSizeX)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 28)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(218, 44)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Texture Size (mm)"
        '
        'txtSizeY
        '
        Me.txtSizeY.Location = New System.Drawing.Point(129, 17)
        Me.txtSizeY.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSizeY.Name = "txtSizeY"
        Me.txtSizeY.Size = New System.Drawing.Size(71, 20)
        Me.txtSizeY.TabIndex = 3
        Me.txtSizeY.Text = "20"
        '
        'txtSizeX
        '
        Me.txtSizeX.Location = New System.Drawing.Point(28, 18)
        Me.txtSizeX.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSizeX.Name = "txtSizeX"
        Me.txtSizeX.Size = New System.Drawing.Size(70, 20)
        Me.txtSizeX.TabIndex = 2
        Me.txtSizeX.Text = "20"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(107, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Y:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "X:"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadToolStripMenuItem, Me.SaveToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(703, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'LoadToolStripMenuItem
        '
        Me.LoadToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadDensityFileToolStripMenuItem, Me.SaveDensityFileToolStripMenuItem})
        Me.LoadToolStripMenuItem.Name = "LoadToolStripMenuItem"
        Me.LoadToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.LoadToolStripMenuItem.Text = "File"
        '
        'LoadDensityFileToolStripMenuItem
        '
        Me.LoadDensityFileToolStripMenuItem.Name = "LoadDensityFileToolStripMenuItem"
        Me.LoadDensityFileToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.LoadDensityFileToolStripMenuItem.Text = "Load Density File"
        '
        'SaveDensityFileToolStripMenuItem
        '
        Me.SaveDensityFileToolStripMenuItem.Name = "SaveDensityFileToolStripMenuItem"
        Me.SaveDensityFileToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.SaveDensityFileToolStripMenuItem.Text = "Save Density File"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextureFileToolStripMenuItem, Me.ViewTextureMapToolStripMenuItem, Me.MDSmoothToolStripMenuItem})
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.SaveToolStripMenuItem.Text = "Action"
        '
        'TextureFileToolStripMenuItem
        '
        Me.TextureFileToolStripMenuItem.Name = "TextureFileToolStripMenuItem"
        Me.TextureFileToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.TextureFileToolStripMenuItem.Text = "Export TextureFile"
        '
        'ViewTextureMapToolStripMenuItem
        '
        Me.ViewTextureMapToolStripMenuItem.Name = "ViewTextureMapToolStripMenuItem"
        Me.ViewTextureMapToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ViewTextureMapToolStripMenuItem.Text = "View TextureMap"
        '
        'MDSmoothToolStripMenuItem
        '
        Me.MDSmoothToolStripMenuItem.Name = "MDSmoothToolStripMenuItem"
        Me.MDSmoothToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.MDSmoothToolStripMenuItem.Text = "MD Smooth"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnApply)
        Me.GroupBox2.Controls.Add(Me.txtCellY)
        Me.GroupBox2.Controls.Add(Me.txtCellX)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 75)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(218, 47)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Cell Number"
        '
        'btnApply
        '
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnApply.Location = New System.Drawing.Point(152, 16)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(49, 24)
        Me.btnApply.TabIndex = 4
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'txtCellY
        '
        Me.txtCellY.Location = New System.Drawing.Point(100, 17)
        Me.txtCellY.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCellY.Name = "txtCellY"
        Me.txtCellY.Size = New System.Drawing.Size(46, 20)
        Me.txtCellY.TabIndex = 3
        Me.txtCellY.Text = "5"
        '
        'txtCellX
        '
        Me.txtCellX.Location = New System.Drawing.Point(25, 17)
        Me.txtCellX.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCellX.Name = "txtCellX"
        Me.txtCellX.Size = New System.Drawing.Size(45, 20)
        Me.txtCellX.TabIndex = 2
        Me.txtCellX.Text = "5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(78, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 14)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Y:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "X:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.D3DMap)
        Me.GroupBox3.Controls.Add(Me.chk3D)
        Me.GroupBox3.Controls.Add(Me.dgvDensityMap)
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 130)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(445, 381)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Density Distribution"
        '
        'D3DMap
        '
        Me.D3DMap.AlphaBlend = False
        Me.D3DMap.AspectRatio = CType(resources.GetObject("D3DMap.AspectRatio"), Microsoft.DirectX.Vector3)
        Me.D3DMap.AutoScale = False
        Me.D3DMap.BackColor = System.Drawing.SystemColors.ControlDark
        Me.D3DMap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.D3DMap.ChartType = D3DGraphChart.D3DGraphicChart.ChartTypes.SolidMap
        Me.D3DMap.ColorMode = D3DGraphChart.D3DGraphicChart.ColorModes.ColorBar_Abs
        Me.D3DMap.DrawArrowOrNot = False
        Me.D3DMap.EyePosition = CType(resources.GetObject("D3DMap.EyePosition"), Microsoft.DirectX.Vector3)
        Me.D3DMap.FOV = 0.15707963267948966R
        Me.D3DMap.Light = False
        Me.D3DMap.Location = New System.Drawing.Point(179, 17)
        Me.D3DMap.LookAt = CType(resources.GetObject("D3DMap.LookAt"), Microsoft.DirectX.Vector3)
        Me.D3DMap.Name = "D3DMap"
        Me.D3DMap.O_Position = CType(resources.GetObject("D3DMap.O_Position"), Microsoft.DirectX.Vector3)
        Me.D3DMap.PlotType = D3DGraphChart.D3DGraphicChart.PlotTypes.Cartesian
        Me.D3DMap.PolarCutProfileAngle = 0R
        Me.D3DMap.ScaleXmax = 1.0R
        Me.D3DMap.ScaleXmin = 0R
        Me.D3DMap.ScaleYmax = 1.0R
        Me.D3DMap.ScaleYmin = 0R
        Me.D3DMap.ScaleZmax = 1.0R
        Me.D3DMap.ScaleZmin = 0R
        Me.D3DMap.ShowAxis = True
        Me.D3DMap.ShowIndicator = True
        Me.D3DMap.ShowPolarCutProfile = False
        Me.D3DMap.ShowStage = False
        Me.D3DMap.ShowTitle = True
        Me.D3DMap.Size = New System.Drawing.Size(141, 108)
        Me.D3DMap.TabIndex = 2
        Me.D3DMap.UpVector = CType(resources.GetObject("D3DMap.UpVector"), Microsoft.DirectX.Vector3)
        Me.D3DMap.Visible = False
        Me.D3DMap.Wireframe = False
        Me.D3DMap.XTickNum = 5
        Me.D3DMap.XTitle = ""
        Me.D3DMap.YTickNum = 5
        Me.D3DMap.YTitle = ""
        Me.D3DMap.ZeroAxis = D3DGraphChart.D3DGraphicChart.PolarZeroAxis.PositiveXAxis
        Me.D3DMap.ZTickNum = 5
        Me.D3DMap.ZTitle = ""
        '
        'chk3D
        '
        Me.chk3D.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chk3D.AutoSize = True
        Me.chk3D.Location = New System.Drawing.Point(353, 11)
        Me.chk3D.Name = "chk3D"
        Me.chk3D.Size = New System.Drawing.Size(62, 18)
        Me.chk3D.TabIndex = 1
        Me.chk3D.Text = "3D Map"
        Me.chk3D.UseVisualStyleBackColor = True
        '
        'dgvDensityMap
        '
        Me.dgvDensityMap.AllowDrop = True
        Me.dgvDensityMap.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDensityMap.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.dgvDensityMap.CellHeight = 30
        Me.dgvDensityMap.CellWidth = 30
        Me.dgvDensityMap.ColumnCount = 0
        Me.dgvDensityMap.ContourMaxValue = 0R
        Me.dgvDensityMap.ContourMinValue = 0R
        Me.dgvDensityMap.ContourSteps = 10
        Me.dgvDensityMap.DisplayInLogScale = False
        Me.dgvDensityMap.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.CurrentDensityMap
        Me.dgvDensityMap.FixCellHeight = 30
        Me.dgvDensityMap.FixCellWidth = 30
        Me.dgvDensityMap.FontColor = System.Drawing.Color.Black
        Me.dgvDensityMap.HeaderEditable = False
        Me.dgvDensityMap.IsReadOnly = False
        Me.dgvDensityMap.Location = New System.Drawing.Point(6, 32)
        Me.dgvDensityMap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgvDensityMap.MultiSelect = True
        Me.dgvDensityMap.Name = "dgvDensityMap"
        Me.dgvDensityMap.PopupMenuOn = True
        Me.dgvDensityMap.RowCount = 0
        Me.dgvDensityMap.ShowColorValue = True
        Me.dgvDensityMap.ShowFixCell = True
        Me.dgvDensityMap.ShowMap = True
        Me.dgvDensityMap.Size = New System.Drawing.Size(432, 341)
        Me.dgvDensityMap.TabIndex = 0
        Me.dgvDensityMap.UnequalCellDrawnSize = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(240, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Patterning Shape:"
        '
        'cboDistType
        '
        Me.cboDistType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDistType.FormattingEnabled = True
        Me.cboDistType.Items.AddRange(New Object() {"Rectangular", "Hexagonal", "Random", "StaggerGrid", "FixedPosition", "Texture File"})
        Me.cboDistType.Location = New System.Drawing.Point(338, 30)
        Me.cboDistType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboDistType.Name = "cboDistType"
        Me.cboDistType.Size = New System.Drawing.Size(120, 22)
        Me.cboDistType.TabIndex = 5
        Me.cboDistType.Text = "Rectangular"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(240, 53)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(52, 14)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Dithering:"
        '
        'cboDither
        '
        Me.cboDither.FormattingEnabled = True
        Me.cboDither.Items.AddRange(New Object() {"No Dithering", "Limited", "Random"})
        Me.cboDither.Location = New System.Drawing.Point(338, 54)
        Me.cboDither.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboDither.Name = "cboDither"
        Me.cboDither.Size = New System.Drawing.Size(120, 22)
        Me.cboDither.TabIndex = 7
        Me.cboDither.Text = "No Dithering"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(241, 99)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 14)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Smoothing:"
        '
        'cboSmooth
        '
        Me.cboSmooth.FormattingEnabled = True
        Me.cboSmooth.Items.AddRange(New Object() {"None", "HomogeneousXY"})
        Me.cboSmooth.Location = New System.Drawing.Point(338, 97)
        Me.cboSmooth.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboSmooth.Name = "cboSmooth"
        Me.cboSmooth.Size = New System.Drawing.Size(120, 22)
        Me.cboSmooth.TabIndex = 9
        Me.cboSmooth.Text = "None"
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.cboShapeType)
        Me.GroupBox4.Controls.Add(Me.txtH)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.txtR)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(464, 28)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox4.Size = New System.Drawing.Size(225, 94)
        Me.GroupBox4.TabIndex = 10
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Shape Info"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 14)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Shape Type:"
        '
        'cboShapeType
        '
        Me.cboShapeType.FormattingEnabled = True
        Me.cboShapeType.Items.AddRange(New Object() {"Sphere", "Thin Disk"})
        Me.cboShapeType.Location = New System.Drawing.Point(77, 14)
        Me.cboShapeType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboShapeType.Name = "cboShapeType"
        Me.cboShapeType.Size = New System.Drawing.Size(132, 22)
        Me.cboShapeType.TabIndex = 4
        Me.cboShapeType.Text = "Sphere"
        '
        'txtH
        '
        Me.txtH.Location = New System.Drawing.Point(76, 67)
        Me.txtH.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtH.Name = "txtH"
        Me.txtH.Size = New System.Drawing.Size(50, 20)
        Me.txtH.TabIndex = 3
        Me.txtH.Text = "0.1"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(7, 69)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 14)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Height (mm):"
        '
        'txtR
        '
        Me.txtR.Location = New System.Drawing.Point(77, 42)
        Me.txtR.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtR.Name = "txtR"
        Me.txtR.Size = New System.Drawing.Size(49, 20)
        Me.txtR.TabIndex = 1
        Me.txtR.Text = "0.1"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 45)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 14)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Radius (mm):"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.rbOrigin4)
        Me.GroupBox5.Controls.Add(Me.rbOrigin3)
        Me.GroupBox5.Controls.Add(Me.rbOrigin2)
        Me.GroupBox5.Controls.Add(Me.rbOrigin0)
        Me.GroupBox5.Controls.Add(Me.rbOrigin1)
        Me.GroupBox5.Controls.Add(Me.PictureBox1)
        Me.GroupBox5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(7, 196)
        Me.GroupBox5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox5.Size = New System.Drawing.Size(207, 102)
        Me.GroupBox5.TabIndex = 11
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Origin Position"
        '
        'rbOrigin4
        '
        Me.rbOrigin4.AutoSize = True
        Me.rbOrigin4.Location = New System.Drawing.Point(165, 78)
        Me.rbOrigin4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbOrigin4.Name = "rbOrigin4"
        Me.rbOrigin4.Size = New System.Drawing.Size(14, 13)
        Me.rbOrigin4.TabIndex = 5
        Me.rbOrigin4.UseVisualStyleBackColor = True
        '
        'rbOrigin3
        '
        Me.rbOrigin3.AutoSize = True
        Me.rbOrigin3.Location = New System.Drawing.Point(22, 78)
        Me.rbOrigin3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbOrigin3.Name = "rbOrigin3"
        Me.rbOrigin3.Size = New System.Drawing.Size(14, 13)
        Me.rbOrigin3.TabIndex = 4
        Me.rbOrigin3.UseVisualStyleBackColor = True
        '
        'rbOrigin2
        '
        Me.rbOrigin2.AutoSize = True
        Me.rbOrigin2.Location = New System.Drawing.Point(165, 17)
        Me.rbOrigin2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbOrigin2.Name = "rbOrigin2"
        Me.rbOrigin2.Size = New System.Drawing.Size(14, 13)
        Me.rbOrigin2.TabIndex = 3
        Me.rbOrigin2.UseVisualStyleBackColor = True
        '
        'rbOrigin0
        '
        Me.rbOrigin0.AutoSize = True
        Me.rbOrigin0.Checked = True
        Me.rbOrigin0.Location = New System.Drawing.Point(95, 48)
        Me.rbOrigin0.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbOrigin0.Name = "rbOrigin0"
        Me.rbOrigin0.Size = New System.Drawing.Size(14, 13)
        Me.rbOrigin0.TabIndex = 2
        Me.rbOrigin0.TabStop = True
        Me.rbOrigin0.UseVisualStyleBackColor = True
        '
        'rbOrigin1
        '
        Me.rbOrigin1.AutoSize = True
        Me.rbOrigin1.Location = New System.Drawing.Point(24, 17)
        Me.rbOrigin1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbOrigin1.Name = "rbOrigin1"
        Me.rbOrigin1.Size = New System.Drawing.Size(14, 13)
        Me.rbOrigin1.TabIndex = 1
        Me.rbOrigin1.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(30, 24)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(143, 62)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'chkYReverse
        '
        Me.chkYReverse.AutoSize = True
        Me.chkYReverse.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkYReverse.Location = New System.Drawing.Point(6, 16)
        Me.chkYReverse.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkYReverse.Name = "chkYReverse"
        Me.chkYReverse.Size = New System.Drawing.Size(80, 18)
        Me.chkYReverse.TabIndex = 12
        Me.chkYReverse.Text = "Y Axis Rev"
        Me.chkYReverse.UseVisualStyleBackColor = True
        '
        'chkXReverse
        '
        Me.chkXReverse.AutoSize = True
        Me.chkXReverse.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkXReverse.Location = New System.Drawing.Point(93, 16)
        Me.chkXReverse.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkXReverse.Name = "chkXReverse"
        Me.chkXReverse.Size = New System.Drawing.Size(79, 18)
        Me.chkXReverse.TabIndex = 13
        Me.chkXReverse.Text = "X Axis Rev"
        Me.chkXReverse.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox6.Controls.Add(Me.chkXReverse)
        Me.GroupBox6.Controls.Add(Me.chkYReverse)
        Me.GroupBox6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(7, 300)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox6.Size = New System.Drawing.Size(228, 42)
        Me.GroupBox6.TabIndex = 14
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Axis Orientation"
        '
        'GroupBox7
        '
        Me.GroupBox7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox7.Controls.Add(Me.txtScaleFactor)
        Me.GroupBox7.Controls.Add(Me.btnScale)
        Me.GroupBox7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.Location = New System.Drawing.Point(6, 136)
        Me.GroupBox7.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox7.Size = New System.Drawing.Size(225, 52)
        Me.GroupBox7.TabIndex = 16
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Scaling"
        '
        'txtScaleFactor
        '
        Me.txtScaleFactor.Location = New System.Drawing.Point(156, 21)
        Me.txtScaleFactor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtScaleFactor.Name = "txtScaleFactor"
        Me.txtScaleFactor.Size = New System.Drawing.Size(45, 20)
        Me.txtScaleFactor.TabIndex = 1
        Me.txtScaleFactor.Text = "1"
        '
        'btnScale
        '
        Me.btnScale.Location = New System.Drawing.Point(7, 19)
        Me.btnScale.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnScale.Name = "btnScale"
        Me.btnScale.Size = New System.Drawing.Size(85, 24)
        Me.btnScale.TabIndex = 0
        Me.btnScale.Text = "Scale by"
        Me.btnScale.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox8.Controls.Add(Me.txtCornerValue)
        Me.GroupBox8.Controls.Add(Me.txtCenterValue)
        Me.GroupBox8.Controls.Add(Me.Label10)
        Me.GroupBox8.Controls.Add(Me.Label11)
        Me.GroupBox8.Controls.Add(Me.rbGaussian)
        Me.GroupBox8.Controls.Add(Me.rbConstantValue)
        Me.GroupBox8.Controls.Add(Me.btnFill)
        Me.GroupBox8.Controls.Add(Me.txtConstantValue)
        Me.GroupBox8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox8.Location = New System.Drawing.Point(7, 4)
        Me.GroupBox8.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox8.Size = New System.Drawing.Size(206, 128)
        Me.GroupBox8.TabIndex = 15
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Fill values"
        '
        'txtCornerValue
        '
        Me.txtCornerValue.Enabled = False
        Me.txtCornerValue.Location = New System.Drawing.Point(142, 100)
        Me.txtCornerValue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCornerValue.Name = "txtCornerValue"
        Me.txtCornerValue.Size = New System.Drawing.Size(47, 20)
        Me.txtCornerValue.TabIndex = 12
        Me.txtCornerValue.Text = "0.2"
        '
        'txtCenterValue
        '
        Me.txtCenterValue.Enabled = False
        Me.txtCenterValue.Location = New System.Drawing.Point(142, 76)
        Me.txtCenterValue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCenterValue.Name = "txtCenterValue"
        Me.txtCenterValue.Size = New System.Drawing.Size(47, 20)
        Me.txtCenterValue.TabIndex = 11
        Me.txtCenterValue.Text = "0.5"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(72, 103)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(72, 14)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Corner value:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(72, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 14)
        Me.Label11.TabIndex = 9
        Me.Label11.Text = "Center value:"
        '
        'rbGaussian
        '
        Me.rbGaussian.AutoSize = True
        Me.rbGaussian.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbGaussian.Location = New System.Drawing.Point(6, 62)
        Me.rbGaussian.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbGaussian.Name = "rbGaussian"
        Me.rbGaussian.Size = New System.Drawing.Size(74, 18)
        Me.rbGaussian.TabIndex = 8
        Me.rbGaussian.Text = "Gaussian:"
        Me.rbGaussian.UseVisualStyleBackColor = True
        '
        'rbConstantValue
        '
        Me.rbConstantValue.AutoSize = True
        Me.rbConstantValue.Checked = True
        Me.rbConstantValue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbConstantValue.Location = New System.Drawing.Point(6, 44)
        Me.rbConstantValue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbConstantValue.Name = "rbConstantValue"
        Me.rbConstantValue.Size = New System.Drawing.Size(101, 18)
        Me.rbConstantValue.TabIndex = 7
        Me.rbConstantValue.TabStop = True
        Me.rbConstantValue.Text = "Constant Value:"
        Me.rbConstantValue.UseVisualStyleBackColor = True
        '
        'btnFill
        '
        Me.btnFill.Location = New System.Drawing.Point(6, 20)
        Me.btnFill.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnFill.Name = "btnFill"
        Me.btnFill.Size = New System.Drawing.Size(69, 22)
        Me.btnFill.TabIndex = 5
        Me.btnFill.Text = "Fill with"
        Me.btnFill.UseVisualStyleBackColor = True
        '
        'txtConstantValue
        '
        Me.txtConstantValue.Location = New System.Drawing.Point(142, 43)
        Me.txtConstantValue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtConstantValue.Name = "txtConstantValue"
        Me.txtConstantValue.Size = New System.Drawing.Size(46, 20)
        Me.txtConstantValue.TabIndex = 6
        Me.txtConstantValue.Text = "0.5"
        '
        'chkAdvancedUI
        '
        Me.chkAdvancedUI.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAdvancedUI.AutoSize = True
        Me.chkAdvancedUI.ForeColor = System.Drawing.Color.Red
        Me.chkAdvancedUI.Location = New System.Drawing.Point(560, 491)
        Me.chkAdvancedUI.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkAdvancedUI.Name = "chkAdvancedUI"
        Me.chkAdvancedUI.Size = New System.Drawing.Size(131, 18)
        Me.chkAdvancedUI.TabIndex = 17
        Me.chkAdvancedUI.Text = "Advanced Options >>"
        Me.chkAdvancedUI.UseVisualStyleBackColor = True
        Me.chkAdvancedUI.Visible = False
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.chkSmartDot)
        Me.GroupBox9.Controls.Add(Me.txtHiSV)
        Me.GroupBox9.Controls.Add(Me.txtLoSV)
        Me.GroupBox9.Controls.Add(Me.Label17)
        Me.GroupBox9.Controls.Add(Me.Label16)
        Me.GroupBox9.Controls.Add(Me.cboSecondaryVariable)
        Me.GroupBox9.Controls.Add(Me.Label15)
        Me.GroupBox9.Location = New System.Drawing.Point(695, 33)
        Me.GroupBox9.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox9.Size = New System.Drawing.Size(246, 126)
        Me.GroupBox9.TabIndex = 30
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Smart Dot Variation"
        Me.GroupBox9.Visible = False
        '
        'chkSmartDot
        '
        Me.chkSmartDot.AutoSize = True
        Me.chkSmartDot.Location = New System.Drawing.Point(15, 24)
        Me.chkSmartDot.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkSmartDot.Name = "chkSmartDot"
        Me.chkSmartDot.Size = New System.Drawing.Size(138, 18)
        Me.chkSmartDot.TabIndex = 6
        Me.chkSmartDot.Text = "Interlligent Dot Variation"
        Me.chkSmartDot.UseVisualStyleBackColor = True
        '
        'txtHiSV
        '
        Me.txtHiSV.Location = New System.Drawing.Point(191, 91)
        Me.txtHiSV.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtHiSV.Name = "txtHiSV"
        Me.txtHiSV.Size = New System.Drawing.Size(47, 20)
        Me.txtHiSV.TabIndex = 5
        Me.txtHiSV.Text = "0"
        '
        'txtLoSV
        '
        Me.txtLoSV.Location = New System.Drawing.Point(78, 91)
        Me.txtLoSV.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtLoSV.Name = "txtLoSV"
        Me.txtLoSV.Size = New System.Drawing.Size(47, 20)
        Me.txtLoSV.TabIndex = 4
        Me.txtLoSV.Text = "0"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(136, 94)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(49, 14)
        Me.Label17.TabIndex = 3
        Me.Label17.Text = "Hi Value:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(13, 94)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(62, 14)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "Low Value:"
        '
        'cboSecondaryVariable
        '
        Me.cboSecondaryVariable.FormattingEnabled = True
        Me.cboSecondaryVariable.Items.AddRange(New Object() {"Height", "Radius"})
        Me.cboSecondaryVariable.Location = New System.Drawing.Point(120, 57)
        Me.cboSecondaryVariable.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboSecondaryVariable.Name = "cboSecondaryVariable"
        Me.cboSecondaryVariable.Size = New System.Drawing.Size(119, 22)
        Me.cboSecondaryVariable.TabIndex = 1
        Me.cboSecondaryVariable.Text = "Height"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(13, 61)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(108, 14)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Secondary Variable.:"
        '
        'cboVar
        '
        Me.cboVar.FormattingEnabled = True
        Me.cboVar.Items.AddRange(New Object() {"Radius", "Height", "Radius=Height"})
        Me.cboVar.Location = New System.Drawing.Point(301, 97)
        Me.cboVar.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cboVar.Name = "cboVar"
        Me.cboVar.Size = New System.Drawing.Size(149, 22)
        Me.cboVar.TabIndex = 31
        Me.cboVar.Text = "Radius"
        Me.cboVar.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(338, 72)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(42, 14)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Y(mm):"
        Me.Label13.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(241, 73)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(41, 14)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "X(mm):"
        Me.Label14.Visible = False
        '
        'txtUnitX
        '
        Me.txtUnitX.Location = New System.Drawing.Point(283, 70)
        Me.txtUnitX.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtUnitX.Name = "txtUnitX"
        Me.txtUnitX.Size = New System.Drawing.Size(49, 20)
        Me.txtUnitX.TabIndex = 34
        Me.txtUnitX.Text = "1"
        Me.txtUnitX.Visible = False
        '
        'txtUnitY
        '
        Me.txtUnitY.Location = New System.Drawing.Point(386, 70)
        Me.txtUnitY.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtUnitY.Name = "txtUnitY"
        Me.txtUnitY.Size = New System.Drawing.Size(52, 20)
        Me.txtUnitY.TabIndex = 35
        Me.txtUnitY.Text = "1"
        Me.txtUnitY.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(461, 135)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(228, 376)
        Me.TabControl1.TabIndex = 36
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Controls.Add(Me.GroupBox8)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(220, 349)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Manu"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Controls.Add(Me.btnGenDenbyEq)
        Me.TabPage2.Controls.Add(Me.txtDenEq)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(220, 349)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Para"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(9, 32)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(13, 14)
        Me.Label21.TabIndex = 4
        Me.Label21.Text = "="
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Ctrl2DCS1)
        Me.GroupBox10.Controls.Add(Me.txtTiltAng)
        Me.GroupBox10.Controls.Add(Me.Label20)
        Me.GroupBox10.Controls.Add(Me.txtOrigin)
        Me.GroupBox10.Controls.Add(Me.Label19)
        Me.GroupBox10.Location = New System.Drawing.Point(8, 93)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(204, 233)
        Me.GroupBox10.TabIndex = 3
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Local Coordinate"
        '
        'Ctrl2DCS1
        '
        Me.Ctrl2DCS1.Location = New System.Drawing.Point(8, 96)
        Me.Ctrl2DCS1.Name = "Ctrl2DCS1"
        Me.Ctrl2DCS1.Origin = CType(resources.GetObject("Ctrl2DCS1.Origin"), MathTool.struPoint)
        Me.Ctrl2DCS1.Size = New System.Drawing.Size(187, 124)
        Me.Ctrl2DCS1.TabIndex = 4
        Me.Ctrl2DCS1.UpVector = CType(resources.GetObject("Ctrl2DCS1.UpVector"), MathTool.struPoint)
        Me.Ctrl2DCS1.XLeft = -1.0R
        Me.Ctrl2DCS1.XRight = 1.0R
        Me.Ctrl2DCS1.YDown = -1.0R
        Me.Ctrl2DCS1.YUp = 1.0R
        '
        'txtTiltAng
        '
        Me.txtTiltAng.Location = New System.Drawing.Point(65, 59)
        Me.txtTiltAng.Name = "txtTiltAng"
        Me.txtTiltAng.Size = New System.Drawing.Size(118, 20)
        Me.txtTiltAng.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(10, 62)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(52, 14)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Tilt (deg):"
        '
        'txtOrigin
        '
        Me.txtOrigin.Location = New System.Drawing.Point(65, 22)
        Me.txtOrigin.Name = "txtOrigin"
        Me.txtOrigin.Size = New System.Drawing.Size(118, 20)
        Me.txtOrigin.TabIndex = 1
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(6, 25)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(38, 14)
        Me.Label19.TabIndex = 0
        Me.Label19.Text = "Origin:"
        '
        'btnGenDenbyEq
        '
        Me.btnGenDenbyEq.Location = New System.Drawing.Point(149, 57)
        Me.btnGenDenbyEq.Name = "btnGenDenbyEq"
        Me.btnGenDenbyEq.Size = New System.Drawing.Size(65, 25)
        Me.btnGenDenbyEq.TabIndex = 2
        Me.btnGenDenbyEq.Text = "Generate"
        Me.btnGenDenbyEq.UseVisualStyleBackColor = True
        '
        'txtDenEq
        '
        Me.txtDenEq.Location = New System.Drawing.Point(24, 29)
        Me.txtDenEq.Name = "txtDenEq"
        Me.txtDenEq.Size = New System.Drawing.Size(190, 20)
        Me.txtDenEq.TabIndex = 1
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(2, 12)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(90, 14)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Density Function:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnGenVarDen)
        Me.TabPage3.Controls.Add(Me.dgvVar)
        Me.TabPage3.Controls.Add(Me.btnLoadVar)
        Me.TabPage3.Controls.Add(Me.txtVarDenEq)
        Me.TabPage3.Controls.Add(Me.Label23)
        Me.TabPage3.Controls.Add(Me.Label22)
        Me.TabPage3.Controls.Add(Me.cboAlgoType)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(220, 349)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Optim"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnGenVarDen
        '
        Me.btnGenVarDen.Location = New System.Drawing.Point(12, 323)
        Me.btnGenVarDen.Name = "btnGenVarDen"
        Me.btnGenVarDen.Size = New System.Drawing.Size(73, 21)
        Me.btnGenVarDen.TabIndex = 6
        Me.btnGenVarDen.Text = "<<="
        Me.btnGenVarDen.UseVisualStyleBackColor = True
        '
        'dgvVar
        '
        Me.dgvVar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVar.Location = New System.Drawing.Point(12, 142)
        Me.dgvVar.Name = "dgvVar"
        Me.dgvVar.RowTemplate.Height = 24
        Me.dgvVar.Size = New System.Drawing.Size(195, 175)
        Me.dgvVar.TabIndex = 5
        '
        'btnLoadVar
        '
        Me.btnLoadVar.Location = New System.Drawing.Point(123, 111)
        Me.btnLoadVar.Name = "btnLoadVar"
        Me.btnLoadVar.Size = New System.Drawing.Size(84, 24)
        Me.btnLoadVar.TabIndex = 4
        Me.btnLoadVar.Text = "Load Vars."
        Me.btnLoadVar.UseVisualStyleBackColor = True
        '
        'txtVarDenEq
        '
        Me.txtVarDenEq.Location = New System.Drawing.Point(14, 81)
        Me.txtVarDenEq.Name = "txtVarDenEq"
        Me.txtVarDenEq.Size = New System.Drawing.Size(193, 20)
        Me.txtVarDenEq.TabIndex = 3
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(11, 62)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(90, 14)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Density Equation:"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(11, 24)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(32, 14)
        Me.Label22.TabIndex = 1
        Me.Label22.Text = "Algo:"
        '
        'cboAlgoType
        '
        Me.cboAlgoType.FormattingEnabled = True
        Me.cboAlgoType.Items.AddRange(New Object() {"Cell Partitioned", "Downhill Simplex"})
        Me.cboAlgoType.Location = New System.Drawing.Point(49, 21)
        Me.cboAlgoType.Name = "cboAlgoType"
        Me.cboAlgoType.Size = New System.Drawing.Size(147, 22)
        Me.cboAlgoType.TabIndex = 0
        '
        'txtTextureFileName
        '
        Me.txtTextureFileName.Location = New System.Drawing.Point(257, 103)
        Me.txtTextureFileName.Name = "txtTextureFileName"
        Me.txtTextureFileName.Size = New System.Drawing.Size(54, 20)
        Me.txtTextureFileName.TabIndex = 37
        Me.txtTextureFileName.Visible = False
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(346, 114)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(19, 16)
        Me.btnBrowse.TabIndex = 38
        Me.btnBrowse.Text = "Button1"
        Me.btnBrowse.UseVisualStyleBackColor = True
        Me.btnBrowse.Visible = False
        '
        'frmTexture
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(703, 519)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtTextureFileName)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtUnitY)
        Me.Controls.Add(Me.txtUnitX)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.cboVar)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.chkAdvancedUI)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.cboSmooth)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cboDither)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboDistType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MinimumSize = New System.Drawing.Size(711, 553)
        Me.Name = "frmTexture"
        Me.Text = "Texture Generator"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.dgvVar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
