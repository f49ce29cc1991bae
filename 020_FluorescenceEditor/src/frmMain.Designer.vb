Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Chart2DBG = New ControL_GraphChart2D.Chart2D()
        Me.chkUserDefinedEx = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtExEq = New System.Windows.Forms.TextBox()
        Me.txtINT2 = New System.Windows.Forms.TextBox()
        Me.txtWV2 = New System.Windows.Forms.TextBox()
        Me.txtINT1 = New System.Windows.Forms.TextBox()
        Me.txtWV1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbSetRef2 = New System.Windows.Forms.CheckBox()
        Me.cbSetRef1 = New System.Windows.Forms.CheckBox()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.tcCIE = New System.Windows.Forms.TabControl()
        Me.tbCIE = New System.Windows.Forms.TabPage()
        Me.progEvaluation = New System.Windows.Forms.ProgressBar()
        Me.btnEvaluation = New System.Windows.Forms.Button()
        Me.CIEPlot = New ctrlColorCalculator.ctrlColorCalculator()
        Me.lblCIE = New System.Windows.Forms.Label()
        Me.pbRainbow = New System.Windows.Forms.PictureBox()
        Me.lblCCT = New System.Windows.Forms.Label()
        Me.lblRGB = New System.Windows.Forms.Label()
        Me.pbColorBlock = New System.Windows.Forms.PictureBox()
        Me.tbResidue = New System.Windows.Forms.TabPage()
        Me.txtThickness = New System.Windows.Forms.TextBox()
        Me.txtConcentration = New System.Windows.Forms.TextBox()
        Me.txtResidueFlux = New System.Windows.Forms.TextBox()
        Me.btnSolve = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rbSolveThickness = New System.Windows.Forms.RadioButton()
        Me.rbSolveConcentration = New System.Windows.Forms.RadioButton()
        Me.rbSolveResidue = New System.Windows.Forms.RadioButton()
        Me.pbMix = New System.Windows.Forms.PictureBox()
        Me.pbResidue = New System.Windows.Forms.PictureBox()
        Me.lblMix = New System.Windows.Forms.Label()
        Me.lblResidue = New System.Windows.Forms.Label()
        Me.lblARatio = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbAbRatio = New System.Windows.Forms.TrackBar()
        Me.Chart2D = New ControL_GraphChart2D.Chart2D()
        Me.tbCRI = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtMixRefCT = New System.Windows.Forms.TextBox()
        Me.txtMixCRI = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtSrcRefCT = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtSrcCRI = New System.Windows.Forms.TextBox()
        Me.btnCRI = New System.Windows.Forms.Button()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.ctrlBMP = New ctrlBMPButtons.ctrlBitmapButtons()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.Tool_File = New System.Windows.Forms.ToolStripDropDownButton()
        Me.Tool_File_Load = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_File_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_File_LoadSourceFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_File_Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_Image = New System.Windows.Forms.ToolStripDropDownButton()
        Me.FluorescencePropertyPlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SrcPropertyPlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Tool_Help = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HelpTopicToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.tcCIE.SuspendLayout()
        Me.tbCIE.SuspendLayout()
        CType(Me.pbRainbow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColorBlock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbResidue.SuspendLayout()
        CType(Me.pbMix, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbResidue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAbRatio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbCRI.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Chart2DBG)
        Me.SplitContainer1.Panel1.Controls.Add(Me.chkUserDefinedEx)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label7)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtExEq)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtINT2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtWV2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtINT1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtWV1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbSetRef2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.cbSetRef1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1004, 648)
        Me.SplitContainer1.SplitterDistance = 616
        Me.SplitContainer1.SplitterWidth = 5
        Me.SplitContainer1.TabIndex = 1
        '
        'Chart2DBG
        '
        Me.Chart2DBG._AT_Scale_x = True
        Me.Chart2DBG._AT_Scale_y = True
        Me.Chart2DBG._AxisLabel_x = "X Axis"
        Me.Chart2DBG._AxisLabel_y = "Y Axis"
        Me.Chart2DBG._Border_Bottom = 60
        Me.Chart2DBG._Border_Left = 80
        Me.Chart2DBG._Border_Right = 40
        Me.Chart2DBG._Border_Top = 40
        Me.Chart2DBG._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.XandYaxes
        Me.Chart2DBG._Frame_Color = System.Drawing.Color.Beige
        Me.Chart2DBG._LabelX_Digit = "0.000"
        Me.Chart2DBG._LabelY_Digit = "0.000"
        Me.Chart2DBG._LegendPos = New Double() {0.0R, 0.0R}
        Me.Chart2DBG._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.Chart2DBG._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.Chart2DBG._SetBorderSize = New Integer() {40, 60, 80, 40}
        Me.Chart2DBG._SetDataRange = New Double() {0.0R, 1.0R, 0.0R, 1.0R}
        Me.Chart2DBG._SetTickNum_x = 6
        Me.Chart2DBG._SetTickNum_y = 10
        Me.Chart2DBG._ShowLegend = False
        Me.Chart2DBG._TitleLabel = ""
        Me.Chart2DBG.AxisLengendFontSize = 10
        Me.Chart2DBG.BackColor = System.Drawing.SystemColors.Control
        Me.Chart2DBG.BorderBottom = 60
        Me.Chart2DBG.BorderLeft = 80
        Me.Chart2DBG.BorderRight = 40
        Me.Chart2DBG.BorderTop = 40
        Me.Chart2DBG.LegendLocation = CType(resources.GetObject("Chart2DBG.LegendLocation"), System.Drawing.PointF)
        Me.Chart2DBG.LegendMovable = True
        Me.Chart2DBG.Location = New System.Drawing.Point(101, 10)
        Me.Chart2DBG.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Chart2DBG.Name = "Chart2DBG"
        Me.Chart2DBG.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.UserSelected
        Me.Chart2DBG.Size = New System.Drawing.Size(560, 541)
        Me.Chart2DBG.SplineCutting = False
        Me.Chart2DBG.SplineCuttingYMax = 1.0E+20R
        Me.Chart2DBG.SplineCuttingYMin = -1.0E+20R
        Me.Chart2DBG.TabIndex = 13
        Me.Chart2DBG.Xmax = 1.0R
        Me.Chart2DBG.Xmin = 0.0R
        Me.Chart2DBG.XTitleFontSize = 12
        Me.Chart2DBG.Ymax = 1.0R
        Me.Chart2DBG.Ymin = 0.0R
        Me.Chart2DBG.YTitleFontSize = 12
        '
        'chkUserDefinedEx
        '
        Me.chkUserDefinedEx.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkUserDefinedEx.AutoSize = True
        Me.chkUserDefinedEx.Location = New System.Drawing.Point(295, 586)
        Me.chkUserDefinedEx.Name = "chkUserDefinedEx"
        Me.chkUserDefinedEx.Size = New System.Drawing.Size(189, 19)
        Me.chkUserDefinedEx.TabIndex = 12
        Me.chkUserDefinedEx.Text = "User-defined Extinction coef.?"
        Me.chkUserDefinedEx.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Enabled = False
        Me.Label7.Location = New System.Drawing.Point(292, 614)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(127, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Extinction Coefficient="
        '
        'txtExEq
        '
        Me.txtExEq.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtExEq.Enabled = False
        Me.txtExEq.Location = New System.Drawing.Point(419, 611)
        Me.txtExEq.Name = "txtExEq"
        Me.txtExEq.Size = New System.Drawing.Size(171, 21)
        Me.txtExEq.TabIndex = 10
        Me.txtExEq.Text = "y"
        '
        'txtINT2
        '
        Me.txtINT2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtINT2.Location = New System.Drawing.Point(209, 616)
        Me.txtINT2.Name = "txtINT2"
        Me.txtINT2.Size = New System.Drawing.Size(71, 21)
        Me.txtINT2.TabIndex = 8
        Me.txtINT2.Text = "1"
        '
        'txtWV2
        '
        Me.txtWV2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtWV2.Location = New System.Drawing.Point(119, 616)
        Me.txtWV2.Name = "txtWV2"
        Me.txtWV2.Size = New System.Drawing.Size(71, 21)
        Me.txtWV2.TabIndex = 7
        Me.txtWV2.Text = "0.75"
        '
        'txtINT1
        '
        Me.txtINT1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtINT1.Location = New System.Drawing.Point(209, 585)
        Me.txtINT1.Name = "txtINT1"
        Me.txtINT1.Size = New System.Drawing.Size(71, 21)
        Me.txtINT1.TabIndex = 6
        Me.txtINT1.Text = "0"
        '
        'txtWV1
        '
        Me.txtWV1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtWV1.Location = New System.Drawing.Point(119, 585)
        Me.txtWV1.Name = "txtWV1"
        Me.txtWV1.Size = New System.Drawing.Size(71, 21)
        Me.txtWV1.TabIndex = 5
        Me.txtWV1.Text = "0.4"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(217, 565)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Intensity"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(120, 565)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Wavelength"
        '
        'cbSetRef2
        '
        Me.cbSetRef2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbSetRef2.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbSetRef2.Enabled = False
        Me.cbSetRef2.Location = New System.Drawing.Point(27, 614)
        Me.cbSetRef2.Name = "cbSetRef2"
        Me.cbSetRef2.Size = New System.Drawing.Size(68, 24)
        Me.cbSetRef2.TabIndex = 2
        Me.cbSetRef2.Text = "Set Ref2"
        Me.cbSetRef2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbSetRef2.UseVisualStyleBackColor = True
        '
        'cbSetRef1
        '
        Me.cbSetRef1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbSetRef1.Appearance = System.Windows.Forms.Appearance.Button
        Me.cbSetRef1.Enabled = False
        Me.cbSetRef1.Location = New System.Drawing.Point(27, 584)
        Me.cbSetRef1.Name = "cbSetRef1"
        Me.cbSetRef1.Size = New System.Drawing.Size(68, 24)
        Me.cbSetRef1.TabIndex = 1
        Me.cbSetRef1.Text = "Set Ref1"
        Me.cbSetRef1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbSetRef1.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.tcCIE)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.pbLogo)
        Me.SplitContainer2.Panel2.Controls.Add(Me.ctrlBMP)
        Me.SplitContainer2.Size = New System.Drawing.Size(383, 648)
        Me.SplitContainer2.SplitterDistance = 385
        Me.SplitContainer2.SplitterWidth = 5
        Me.SplitContainer2.TabIndex = 0
        '
        'tcCIE
        '
        Me.tcCIE.AllowDrop = True
        Me.tcCIE.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcCIE.Controls.Add(Me.tbCIE)
        Me.tcCIE.Controls.Add(Me.tbResidue)
        Me.tcCIE.Controls.Add(Me.tbCRI)
        Me.tcCIE.Location = New System.Drawing.Point(3, 3)
        Me.tcCIE.Name = "tcCIE"
        Me.tcCIE.SelectedIndex = 0
        Me.tcCIE.Size = New System.Drawing.Size(375, 377)
        Me.tcCIE.TabIndex = 6
        '
        'tbCIE
        '
        Me.tbCIE.Controls.Add(Me.progEvaluation)
        Me.tbCIE.Controls.Add(Me.btnEvaluation)
        Me.tbCIE.Controls.Add(Me.CIEPlot)
        Me.tbCIE.Controls.Add(Me.lblCIE)
        Me.tbCIE.Controls.Add(Me.pbRainbow)
        Me.tbCIE.Controls.Add(Me.lblCCT)
        Me.tbCIE.Controls.Add(Me.lblRGB)
        Me.tbCIE.Controls.Add(Me.pbColorBlock)
        Me.tbCIE.Location = New System.Drawing.Point(4, 24)
        Me.tbCIE.Name = "tbCIE"
        Me.tbCIE.Padding = New System.Windows.Forms.Padding(3)
        Me.tbCIE.Size = New System.Drawing.Size(367, 349)
        Me.tbCIE.TabIndex = 0
        Me.tbCIE.Text = "CIE Plot"
        Me.tbCIE.UseVisualStyleBackColor = True
        '
        'progEvaluation
        '
        Me.progEvaluation.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.progEvaluation.Location = New System.Drawing.Point(230, 328)
        Me.progEvaluation.Name = "progEvaluation"
        Me.progEvaluation.Size = New System.Drawing.Size(94, 13)
        Me.progEvaluation.TabIndex = 7
        Me.progEvaluation.Visible = False
        '
        'btnEvaluation
        '
        Me.btnEvaluation.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnEvaluation.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEvaluation.Location = New System.Drawing.Point(330, 325)
        Me.btnEvaluation.Name = "btnEvaluation"
        Me.btnEvaluation.Size = New System.Drawing.Size(31, 24)
        Me.btnEvaluation.TabIndex = 6
        Me.btnEvaluation.Tag = "Evaluate the possible color range"
        Me.btnEvaluation.Text = "E"
        Me.btnEvaluation.UseVisualStyleBackColor = True
        '
        'CIEPlot
        '
        Me.CIEPlot.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CIEPlot.AnimatedColor = Nothing
        Me.CIEPlot.AnimationSpeed = 5
        Me.CIEPlot.BackColor = System.Drawing.Color.White
        Me.CIEPlot.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CIEPlot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CIEPlot.Location = New System.Drawing.Point(6, 12)
        Me.CIEPlot.MarkRadius = 4
        Me.CIEPlot.Name = "CIEPlot"
        Me.CIEPlot.ShowAnimatedColor = False
        Me.CIEPlot.Size = New System.Drawing.Size(355, 280)
        Me.CIEPlot.TabIndex = 0
        '
        'lblCIE
        '
        Me.lblCIE.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCIE.AutoSize = True
        Me.lblCIE.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCIE.Location = New System.Drawing.Point(38, 364)
        Me.lblCIE.Name = "lblCIE"
        Me.lblCIE.Size = New System.Drawing.Size(28, 14)
        Me.lblCIE.TabIndex = 5
        Me.lblCIE.Text = "CIE: "
        '
        'pbRainbow
        '
        Me.pbRainbow.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbRainbow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbRainbow.Location = New System.Drawing.Point(6, 306)
        Me.pbRainbow.Name = "pbRainbow"
        Me.pbRainbow.Size = New System.Drawing.Size(355, 15)
        Me.pbRainbow.TabIndex = 2
        Me.pbRainbow.TabStop = False
        '
        'lblCCT
        '
        Me.lblCCT.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCCT.AutoSize = True
        Me.lblCCT.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCCT.Location = New System.Drawing.Point(149, 328)
        Me.lblCCT.Name = "lblCCT"
        Me.lblCCT.Size = New System.Drawing.Size(29, 14)
        Me.lblCCT.TabIndex = 1
        Me.lblCCT.Text = "CCT:"
        '
        'lblRGB
        '
        Me.lblRGB.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblRGB.AutoSize = True
        Me.lblRGB.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRGB.Location = New System.Drawing.Point(38, 327)
        Me.lblRGB.Name = "lblRGB"
        Me.lblRGB.Size = New System.Drawing.Size(74, 14)
        Me.lblRGB.TabIndex = 4
        Me.lblRGB.Text = "R:      G:      B:"
        '
        'pbColorBlock
        '
        Me.pbColorBlock.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbColorBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorBlock.Location = New System.Drawing.Point(6, 327)
        Me.pbColorBlock.Name = "pbColorBlock"
        Me.pbColorBlock.Size = New System.Drawing.Size(26, 24)
        Me.pbColorBlock.TabIndex = 3
        Me.pbColorBlock.TabStop = False
        '
        'tbResidue
        '
        Me.tbResidue.BackColor = System.Drawing.Color.Transparent
        Me.tbResidue.Controls.Add(Me.txtThickness)
        Me.tbResidue.Controls.Add(Me.txtConcentration)
        Me.tbResidue.Controls.Add(Me.txtResidueFlux)
        Me.tbResidue.Controls.Add(Me.btnSolve)
        Me.tbResidue.Controls.Add(Me.Label6)
        Me.tbResidue.Controls.Add(Me.Label5)
        Me.tbResidue.Controls.Add(Me.rbSolveThickness)
        Me.tbResidue.Controls.Add(Me.rbSolveConcentration)
        Me.tbResidue.Controls.Add(Me.rbSolveResidue)
        Me.tbResidue.Controls.Add(Me.pbMix)
        Me.tbResidue.Controls.Add(Me.pbResidue)
        Me.tbResidue.Controls.Add(Me.lblMix)
        Me.tbResidue.Controls.Add(Me.lblResidue)
        Me.tbResidue.Controls.Add(Me.lblARatio)
        Me.tbResidue.Controls.Add(Me.Label3)
        Me.tbResidue.Controls.Add(Me.tbAbRatio)
        Me.tbResidue.Controls.Add(Me.Chart2D)
        Me.tbResidue.Location = New System.Drawing.Point(4, 22)
        Me.tbResidue.Name = "tbResidue"
        Me.tbResidue.Padding = New System.Windows.Forms.Padding(3)
        Me.tbResidue.Size = New System.Drawing.Size(365, 349)
        Me.tbResidue.TabIndex = 1
        Me.tbResidue.Text = "Residue spectra"
        Me.tbResidue.UseVisualStyleBackColor = True
        '
        'txtThickness
        '
        Me.txtThickness.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtThickness.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtThickness.Location = New System.Drawing.Point(122, 64)
        Me.txtThickness.Name = "txtThickness"
        Me.txtThickness.Size = New System.Drawing.Size(69, 20)
        Me.txtThickness.TabIndex = 16
        Me.txtThickness.Text = "10"
        '
        'txtConcentration
        '
        Me.txtConcentration.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtConcentration.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConcentration.Location = New System.Drawing.Point(122, 40)
        Me.txtConcentration.Name = "txtConcentration"
        Me.txtConcentration.Size = New System.Drawing.Size(69, 20)
        Me.txtConcentration.TabIndex = 15
        Me.txtConcentration.Text = "1"
        '
        'txtResidueFlux
        '
        Me.txtResidueFlux.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtResidueFlux.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResidueFlux.Location = New System.Drawing.Point(122, 15)
        Me.txtResidueFlux.Name = "txtResidueFlux"
        Me.txtResidueFlux.Size = New System.Drawing.Size(69, 20)
        Me.txtResidueFlux.TabIndex = 14
        Me.txtResidueFlux.Text = "50"
        '
        'btnSolve
        '
        Me.btnSolve.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnSolve.Location = New System.Drawing.Point(307, 59)
        Me.btnSolve.Name = "btnSolve"
        Me.btnSolve.Size = New System.Drawing.Size(60, 29)
        Me.btnSolve.TabIndex = 13
        Me.btnSolve.Text = "Solve"
        Me.btnSolve.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(192, 67)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 14)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "(cm)"
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(192, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 14)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "(mole)"
        '
        'rbSolveThickness
        '
        Me.rbSolveThickness.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.rbSolveThickness.AutoSize = True
        Me.rbSolveThickness.Checked = True
        Me.rbSolveThickness.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSolveThickness.Location = New System.Drawing.Point(21, 65)
        Me.rbSolveThickness.Name = "rbSolveThickness"
        Me.rbSolveThickness.Size = New System.Drawing.Size(77, 18)
        Me.rbSolveThickness.TabIndex = 10
        Me.rbSolveThickness.TabStop = True
        Me.rbSolveThickness.Text = "Thickness:"
        Me.rbSolveThickness.UseVisualStyleBackColor = True
        '
        'rbSolveConcentration
        '
        Me.rbSolveConcentration.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.rbSolveConcentration.AutoSize = True
        Me.rbSolveConcentration.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSolveConcentration.Location = New System.Drawing.Point(21, 41)
        Me.rbSolveConcentration.Name = "rbSolveConcentration"
        Me.rbSolveConcentration.Size = New System.Drawing.Size(95, 18)
        Me.rbSolveConcentration.TabIndex = 9
        Me.rbSolveConcentration.Text = "Concentration:"
        Me.rbSolveConcentration.UseVisualStyleBackColor = True
        '
        'rbSolveResidue
        '
        Me.rbSolveResidue.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.rbSolveResidue.AutoSize = True
        Me.rbSolveResidue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSolveResidue.Location = New System.Drawing.Point(21, 17)
        Me.rbSolveResidue.Name = "rbSolveResidue"
        Me.rbSolveResidue.Size = New System.Drawing.Size(88, 18)
        Me.rbSolveResidue.TabIndex = 8
        Me.rbSolveResidue.Text = "Residue flux:"
        Me.rbSolveResidue.UseVisualStyleBackColor = True
        '
        'pbMix
        '
        Me.pbMix.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pbMix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbMix.Location = New System.Drawing.Point(15, 352)
        Me.pbMix.Name = "pbMix"
        Me.pbMix.Size = New System.Drawing.Size(17, 14)
        Me.pbMix.TabIndex = 7
        Me.pbMix.TabStop = False
        '
        'pbResidue
        '
        Me.pbResidue.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbResidue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbResidue.Location = New System.Drawing.Point(21, 322)
        Me.pbResidue.Name = "pbResidue"
        Me.pbResidue.Size = New System.Drawing.Size(17, 14)
        Me.pbResidue.TabIndex = 6
        Me.pbResidue.TabStop = False
        '
        'lblMix
        '
        Me.lblMix.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMix.AutoSize = True
        Me.lblMix.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMix.Location = New System.Drawing.Point(38, 352)
        Me.lblMix.Name = "lblMix"
        Me.lblMix.Size = New System.Drawing.Size(26, 14)
        Me.lblMix.TabIndex = 5
        Me.lblMix.Text = "Mix:"
        '
        'lblResidue
        '
        Me.lblResidue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblResidue.AutoSize = True
        Me.lblResidue.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblResidue.Location = New System.Drawing.Point(38, 333)
        Me.lblResidue.Name = "lblResidue"
        Me.lblResidue.Size = New System.Drawing.Size(49, 14)
        Me.lblResidue.TabIndex = 4
        Me.lblResidue.Text = "Residue:"
        '
        'lblARatio
        '
        Me.lblARatio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblARatio.AutoSize = True
        Me.lblARatio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblARatio.Location = New System.Drawing.Point(350, 33)
        Me.lblARatio.Name = "lblARatio"
        Me.lblARatio.Size = New System.Drawing.Size(29, 14)
        Me.lblARatio.TabIndex = 3
        Me.lblARatio.Text = "50%"
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(197, 19)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 14)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "%"
        '
        'tbAbRatio
        '
        Me.tbAbRatio.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.tbAbRatio.AutoSize = False
        Me.tbAbRatio.LargeChange = 10
        Me.tbAbRatio.Location = New System.Drawing.Point(233, 15)
        Me.tbAbRatio.Maximum = 100
        Me.tbAbRatio.Name = "tbAbRatio"
        Me.tbAbRatio.Size = New System.Drawing.Size(134, 45)
        Me.tbAbRatio.SmallChange = 10
        Me.tbAbRatio.TabIndex = 2
        Me.tbAbRatio.TickFrequency = 10
        Me.tbAbRatio.Value = 50
        '
        'Chart2D
        '
        Me.Chart2D._AT_Scale_x = True
        Me.Chart2D._AT_Scale_y = True
        Me.Chart2D._AxisLabel_x = "Wavelength (um)"
        Me.Chart2D._AxisLabel_y = "Rel. Intensity"
        Me.Chart2D._Border_Bottom = 30
        Me.Chart2D._Border_Left = 40
        Me.Chart2D._Border_Right = 10
        Me.Chart2D._Border_Top = 10
        Me.Chart2D._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.XandYaxes
        Me.Chart2D._Frame_Color = System.Drawing.Color.Beige
        Me.Chart2D._LabelX_Digit = "0.000"
        Me.Chart2D._LabelY_Digit = "0.000"
        Me.Chart2D._LegendPos = New Double() {0.0R, 0.0R}
        Me.Chart2D._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.Chart2D._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.Chart2D._SetBorderSize = New Integer() {10, 30, 40, 10}
        Me.Chart2D._SetDataRange = New Double() {0.0R, 1.0R, 0.0R, 1.0R}
        Me.Chart2D._SetTickNum_x = 3
        Me.Chart2D._SetTickNum_y = 3
        Me.Chart2D._ShowLegend = True
        Me.Chart2D._TitleLabel = ""
        Me.Chart2D.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Chart2D.AxisLengendFontSize = 7
        Me.Chart2D.BackColor = System.Drawing.SystemColors.Control
        Me.Chart2D.BorderBottom = 30
        Me.Chart2D.BorderLeft = 40
        Me.Chart2D.BorderRight = 10
        Me.Chart2D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Chart2D.BorderTop = 10
        Me.Chart2D.LegendLocation = CType(resources.GetObject("Chart2D.LegendLocation"), System.Drawing.PointF)
        Me.Chart2D.LegendMovable = False
        Me.Chart2D.Location = New System.Drawing.Point(12, 91)
        Me.Chart2D.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Chart2D.Name = "Chart2D"
        Me.Chart2D.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.UserSelected
        Me.Chart2D.Size = New System.Drawing.Size(355, 227)
        Me.Chart2D.SplineCutting = False
        Me.Chart2D.SplineCuttingYMax = 1.0E+20R
        Me.Chart2D.SplineCuttingYMin = -1.0E+20R
        Me.Chart2D.TabIndex = 0
        Me.Chart2D.Xmax = 1.0R
        Me.Chart2D.Xmin = 0.0R
        Me.Chart2D.XTitleFontSize = 9
        Me.Chart2D.Ymax = 1.0R
        Me.Chart2D.Ymin = 0.0R
        Me.Chart2D.YTitleFontSize = 9
        '
        'tbCRI
        '
        Me.tbCRI.Controls.Add(Me.GroupBox2)
        Me.tbCRI.Controls.Add(Me.GroupBox1)
        Me.tbCRI.Controls.Add(Me.btnCRI)
        Me.tbCRI.Location = New System.Drawing.Point(4, 22)
        Me.tbCRI.Name = "tbCRI"
        Me.tbCRI.Size = New System.Drawing.Size(365, 349)
        Me.tbCRI.TabIndex = 2
        Me.tbCRI.Text = "CRI"
        Me.tbCRI.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.txtMixRefCT)
        Me.GroupBox2.Controls.Add(Me.txtMixCRI)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Location = New System.Drawing.Point(29, 108)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(314, 91)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mixed color"
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(21, 33)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(173, 15)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Reference Color Temperature:"
        '
        'txtMixRefCT
        '
        Me.txtMixRefCT.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtMixRefCT.Location = New System.Drawing.Point(207, 30)
        Me.txtMixRefCT.Name = "txtMixRefCT"
        Me.txtMixRefCT.Size = New System.Drawing.Size(67, 21)
        Me.txtMixRefCT.TabIndex = 3
        Me.txtMixRefCT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtMixCRI
        '
        Me.txtMixCRI.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtMixCRI.Enabled = False
        Me.txtMixCRI.Location = New System.Drawing.Point(207, 60)
        Me.txtMixCRI.Name = "txtMixCRI"
        Me.txtMixCRI.Size = New System.Drawing.Size(67, 21)
        Me.txtMixCRI.TabIndex = 5
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(21, 63)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 15)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Evaluated CRI:"
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(280, 33)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(15, 15)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "K"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtSrcRefCT)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.txtSrcCRI)
        Me.GroupBox1.Location = New System.Drawing.Point(29, 20)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(314, 82)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Light source"
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(283, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 15)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "K"
        '
        'txtSrcRefCT
        '
        Me.txtSrcRefCT.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSrcRefCT.Location = New System.Drawing.Point(207, 19)
        Me.txtSrcRefCT.Name = "txtSrcRefCT"
        Me.txtSrcRefCT.Size = New System.Drawing.Size(67, 21)
        Me.txtSrcRefCT.TabIndex = 8
        Me.txtSrcRefCT.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(21, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(173, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Reference Color Temperature:"
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(21, 49)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 15)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Evaluated CRI:"
        '
        'txtSrcCRI
        '
        Me.txtSrcCRI.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSrcCRI.Enabled = False
        Me.txtSrcCRI.Location = New System.Drawing.Point(207, 46)
        Me.txtSrcCRI.Name = "txtSrcCRI"
        Me.txtSrcCRI.Size = New System.Drawing.Size(67, 21)
        Me.txtSrcCRI.TabIndex = 4
        '
        'btnCRI
        '
        Me.btnCRI.Location = New System.Drawing.Point(255, 215)
        Me.btnCRI.Name = "btnCRI"
        Me.btnCRI.Size = New System.Drawing.Size(88, 32)
        Me.btnCRI.TabIndex = 0
        Me.btnCRI.Text = "Calculate"
        Me.btnCRI.UseVisualStyleBackColor = True
        '
        'pbLogo
        '
        Me.pbLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbLogo.BackColor = System.Drawing.Color.White
        Me.pbLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbLogo.Image = My.Resources.Resources.TP_logo
        Me.pbLogo.Location = New System.Drawing.Point(290, 233)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(78, 20)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbLogo.TabIndex = 1
        Me.pbLogo.TabStop = False
        '
        'ctrlBMP
        '
        Me.ctrlBMP.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctrlBMP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctrlBMP.CampusSize = New System.Drawing.Size(200, 200)
        Me.ctrlBMP.ColorKey = System.Drawing.Color.Empty
        Me.ctrlBMP.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctrlBMP.Location = New System.Drawing.Point(25, 16)
        Me.ctrlBMP.Name = "ctrlBMP"
        Me.ctrlBMP.Size = New System.Drawing.Size(332, 211)
        Me.ctrlBMP.SizeMode = ctrlBMPButtons.ctrlBitmapButtons.SizeModes.Stretch
        Me.ctrlBMP.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_File, Me.Tool_Image, Me.Tool_Help})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1004, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'Tool_File
        '
        Me.Tool_File.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Tool_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_File_Load, Me.Tool_File_Save, Me.Tool_File_LoadSourceFile, Me.Tool_File_Export, Me.Tool_File_Exit})
        Me.Tool_File.Image = CType(resources.GetObject("Tool_File.Image"), System.Drawing.Image)
        Me.Tool_File.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_File.Name = "Tool_File"
        Me.Tool_File.Size = New System.Drawing.Size(40, 22)
        Me.Tool_File.Text = "File"
        '
        'Tool_File_Load
        '
        Me.Tool_File_Load.Name = "Tool_File_Load"
        Me.Tool_File_Load.Size = New System.Drawing.Size(181, 22)
        Me.Tool_File_Load.Text = "Load"
        '
        'Tool_File_Save
        '
        Me.Tool_File_Save.Name = "Tool_File_Save"
        Me.Tool_File_Save.Size = New System.Drawing.Size(181, 22)
        Me.Tool_File_Save.Text = "Save"
        '
        'Tool_File_LoadSourceFile
        '
        Me.Tool_File_LoadSourceFile.Name = "Tool_File_LoadSourceFile"
        Me.Tool_File_LoadSourceFile.Size = New System.Drawing.Size(181, 22)
        Me.Tool_File_LoadSourceFile.Text = "Load Source File"
        '
        'Tool_File_Export
        '
        Me.Tool_File_Export.Name = "Tool_File_Export"
        Me.Tool_File_Export.Size = New System.Drawing.Size(181, 22)
        Me.Tool_File_Export.Text = "Export to SollaTor"
        '
        'Tool_File_Exit
        '
        Me.Tool_File_Exit.Name = "Tool_File_Exit"
        Me.Tool_File_Exit.Size = New System.Drawing.Size(181, 22)
        Me.Tool_File_Exit.Text = "Exit"
        '
        'Tool_Image
        '
        Me.Tool_Image.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FluorescencePropertyPlotToolStripMenuItem, Me.SrcPropertyPlotToolStripMenuItem})
        Me.Tool_Image.Name = "Tool_Image"
        Me.Tool_Image.Size = New System.Drawing.Size(52, 22)
        Me.Tool_Image.Text = "Tools"
        '
        'FluorescencePropertyPlotToolStripMenuItem
        '
        Me.FluorescencePropertyPlotToolStripMenuItem.Name = "FluorescencePropertyPlotToolStripMenuItem"
        Me.FluorescencePropertyPlotToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.FluorescencePropertyPlotToolStripMenuItem.Text = "Fluorescence Property Plot"
        '
        'SrcPropertyPlotToolStripMenuItem
        '
        Me.SrcPropertyPlotToolStripMenuItem.Name = "SrcPropertyPlotToolStripMenuItem"
        Me.SrcPropertyPlotToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.SrcPropertyPlotToolStripMenuItem.Text = "Source Property Plot"
        '
        'Tool_Help
        '
        Me.Tool_Help.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Tool_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpTopicToolStripMenuItem, Me.ToolStripSeparator1, Me.AboutToolStripMenuItem})
        Me.Tool_Help.Image = CType(resources.GetObject("Tool_Help.Image"), System.Drawing.Image)
        Me.Tool_Help.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_Help.Name = "Tool_Help"
        Me.Tool_Help.Size = New System.Drawing.Size(48, 22)
        Me.Tool_Help.Text = "Help"
        '
        'HelpTopicToolStripMenuItem
        '
        Me.HelpTopicToolStripMenuItem.Name = "HelpTopicToolStripMenuItem"
        Me.HelpTopicToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.HelpTopicToolStripMenuItem.Text = "Help Topic"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(135, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.AboutToolStripMenuItem.Text = "About..."
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 673)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1004, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(247, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "Ex:"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(247, 17)
        Me.ToolStripStatusLabel2.Spring = True
        Me.ToolStripStatusLabel2.Text = "Ab:"
        Me.ToolStripStatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(247, 17)
        Me.ToolStripStatusLabel3.Spring = True
        Me.ToolStripStatusLabel3.Text = "Em:"
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel4.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(247, 17)
        Me.ToolStripStatusLabel4.Spring = True
        Me.ToolStripStatusLabel4.Text = "Src:"
        Me.ToolStripStatusLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1004, 695)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmMain"
        Me.Text = "Fluorescence Editor for SollaTor"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.tcCIE.ResumeLayout(False)
        Me.tbCIE.ResumeLayout(False)
        Me.tbCIE.PerformLayout()
        CType(Me.pbRainbow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColorBlock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbResidue.ResumeLayout(False)
        Me.tbResidue.PerformLayout()
        CType(Me.pbMix, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbResidue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAbRatio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbCRI.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
