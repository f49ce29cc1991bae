<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptimizationLog
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptimizationLog))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.dgvLog = New System.Windows.Forms.DataGridView()
        Me.tabGraph = New System.Windows.Forms.TabControl()
        Me.tabPgGraph = New System.Windows.Forms.TabPage()
        Me.zpbPreview = New ctrlZoomPictureBox.ctrlZoomPictureBox()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabPgTrendChart = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pbColor_Shrinkage = New System.Windows.Forms.PictureBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pbColor_Contraction = New System.Windows.Forms.PictureBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pbColor_Expansion = New System.Windows.Forms.PictureBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.pbColor_Reflection = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.pbColor_Init = New System.Windows.Forms.PictureBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboViewItem = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.c2dTrendChart = New ControL_GraphChart2D.Chart2D()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabGraph.SuspendLayout()
        Me.tabPgGraph.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPgTrendChart.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbColor_Shrinkage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColor_Contraction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColor_Expansion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColor_Reflection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbColor_Init, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.dgvLog)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tabGraph)
        Me.SplitContainer1.Size = New System.Drawing.Size(485, 577)
        Me.SplitContainer1.SplitterDistance = 318
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 0
        '
        'dgvLog
        '
        Me.dgvLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLog.Location = New System.Drawing.Point(12, 13)
        Me.dgvLog.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgvLog.Name = "dgvLog"
        Me.dgvLog.RowTemplate.Height = 24
        Me.dgvLog.Size = New System.Drawing.Size(461, 290)
        Me.dgvLog.TabIndex = 1
        '
        'tabGraph
        '
        Me.tabGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabGraph.Controls.Add(Me.tabPgGraph)
        Me.tabGraph.Controls.Add(Me.tabPgTrendChart)
        Me.tabGraph.Location = New System.Drawing.Point(12, 3)
        Me.tabGraph.Name = "tabGraph"
        Me.tabGraph.SelectedIndex = 0
        Me.tabGraph.Size = New System.Drawing.Size(461, 241)
        Me.tabGraph.TabIndex = 12
        '
        'tabPgGraph
        '
        Me.tabPgGraph.Controls.Add(Me.zpbPreview)
        Me.tabPgGraph.Controls.Add(Me.txtID)
        Me.tabPgGraph.Controls.Add(Me.Label1)
        Me.tabPgGraph.Controls.Add(Me.txtPath)
        Me.tabPgGraph.Controls.Add(Me.Label2)
        Me.tabPgGraph.Controls.Add(Me.txtFileName)
        Me.tabPgGraph.Controls.Add(Me.Label3)
        Me.tabPgGraph.Controls.Add(Me.TrackBar1)
        Me.tabPgGraph.Controls.Add(Me.Label4)
        Me.tabPgGraph.Location = New System.Drawing.Point(4, 24)
        Me.tabPgGraph.Name = "tabPgGraph"
        Me.tabPgGraph.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPgGraph.Size = New System.Drawing.Size(453, 213)
        Me.tabPgGraph.TabIndex = 0
        Me.tabPgGraph.Text = "Graphs"
        Me.tabPgGraph.UseVisualStyleBackColor = True
        '
        'zpbPreview
        '
        Me.zpbPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.zpbPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.zpbPreview.Image = Nothing
        Me.zpbPreview.Location = New System.Drawing.Point(216, 8)
        Me.zpbPreview.Margin = New System.Windows.Forms.Padding(2, 5, 2, 5)
        Me.zpbPreview.Name = "zpbPreview"
        Me.zpbPreview.ScalingRatio = 1!
        Me.zpbPreview.ShowMap = False
        Me.zpbPreview.Size = New System.Drawing.Size(223, 187)
        Me.zpbPreview.TabIndex = 3
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(92, 12)
        Me.txtID.Name = "txtID"
        Me.txtID.ReadOnly = True
        Me.txtID.Size = New System.Drawing.Size(46, 20)
        Me.txtID.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Iteration ID:"
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(17, 54)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(183, 20)
        Me.txtPath.TabIndex = 10
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(17, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 15)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Path:"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(17, 95)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.ReadOnly = True
        Me.txtFileName.Size = New System.Drawing.Size(183, 20)
        Me.txtFileName.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(17, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "File name:"
        '
        'TrackBar1
        '
        Me.TrackBar1.LargeChange = 1
        Me.TrackBar1.Location = New System.Drawing.Point(8, 136)
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(192, 45)
        Me.TrackBar1.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(17, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 15)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Graph selector:"
        '
        'tabPgTrendChart
        '
        Me.tabPgTrendChart.Controls.Add(Me.GroupBox1)
        Me.tabPgTrendChart.Controls.Add(Me.cboViewItem)
        Me.tabPgTrendChart.Controls.Add(Me.Label5)
        Me.tabPgTrendChart.Controls.Add(Me.c2dTrendChart)
        Me.tabPgTrendChart.Location = New System.Drawing.Point(4, 22)
        Me.tabPgTrendChart.Name = "tabPgTrendChart"
        Me.tabPgTrendChart.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPgTrendChart.Size = New System.Drawing.Size(453, 215)
        Me.tabPgTrendChart.TabIndex = 1
        Me.tabPgTrendChart.Text = "Trend chart"
        Me.tabPgTrendChart.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pbColor_Shrinkage)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.pbColor_Contraction)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.pbColor_Expansion)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.pbColor_Reflection)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.pbColor_Init)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 54)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(119, 152)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Color des."
        '
        'pbColor_Shrinkage
        '
        Me.pbColor_Shrinkage.BackColor = System.Drawing.Color.Gray
        Me.pbColor_Shrinkage.Location = New System.Drawing.Point(80, 129)
        Me.pbColor_Shrinkage.Name = "pbColor_Shrinkage"
        Me.pbColor_Shrinkage.Size = New System.Drawing.Size(24, 16)
        Me.pbColor_Shrinkage.TabIndex = 9
        Me.pbColor_Shrinkage.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(7, 129)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 15)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Shrinkage"
        '
        'pbColor_Contraction
        '
        Me.pbColor_Contraction.BackColor = System.Drawing.Color.Gray
        Me.pbColor_Contraction.Location = New System.Drawing.Point(79, 102)
        Me.pbColor_Contraction.Name = "pbColor_Contraction"
        Me.pbColor_Contraction.Size = New System.Drawing.Size(24, 16)
        Me.pbColor_Contraction.TabIndex = 7
        Me.pbColor_Contraction.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 102)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 15)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Contraction"
        '
        'pbColor_Expansion
        '
        Me.pbColor_Expansion.BackColor = System.Drawing.Color.Gray
        Me.pbColor_Expansion.Location = New System.Drawing.Point(79, 74)
        Me.pbColor_Expansion.Name = "pbColor_Expansion"
        Me.pbColor_Expansion.Size = New System.Drawing.Size(24, 16)
        Me.pbColor_Expansion.TabIndex = 5
        Me.pbColor_Expansion.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 74)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 15)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Expansion"
        '
        'pbColor_Reflection
        '
        Me.pbColor_Reflection.BackColor = System.Drawing.Color.Gray
        Me.pbColor_Reflection.Location = New System.Drawing.Point(79, 48)
        Me.pbColor_Reflection.Name = "pbColor_Reflection"
        Me.pbColor_Reflection.Size = New System.Drawing.Size(24, 16)
        Me.pbColor_Reflection.TabIndex = 3
        Me.pbColor_Reflection.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Reflection"
        '
        'pbColor_Init
        '
        Me.pbColor_Init.BackColor = System.Drawing.Color.Gray
        Me.pbColor_Init.Location = New System.Drawing.Point(79, 21)
        Me.pbColor_Init.Name = "pbColor_Init"
        Me.pbColor_Init.Size = New System.Drawing.Size(24, 16)
        Me.pbColor_Init.TabIndex = 1
        Me.pbColor_Init.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(57, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Init. simplex"
        '
        'cboViewItem
        '
        Me.cboViewItem.FormattingEnabled = True
        Me.cboViewItem.Location = New System.Drawing.Point(6, 25)
        Me.cboViewItem.Name = "cboViewItem"
        Me.cboViewItem.Size = New System.Drawing.Size(122, 23)
        Me.cboViewItem.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(51, 15)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "View item:"
        '
        'c2dTrendChart
        '
        Me.c2dTrendChart._AT_Scale_x = True
        Me.c2dTrendChart._AT_Scale_y = True
        Me.c2dTrendChart._AxisLabel_x = "Iteration count"
        Me.c2dTrendChart._AxisLabel_y = "Error"
        Me.c2dTrendChart._Border_Bottom = 50
        Me.c2dTrendChart._Border_Left = 60
        Me.c2dTrendChart._Border_Right = 20
        Me.c2dTrendChart._Border_Top = 10
        Me.c2dTrendChart._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.VerticalMovingOnly
        Me.c2dTrendChart._Frame_Color = System.Drawing.Color.Beige
        Me.c2dTrendChart._LabelX_Digit = "0"
        Me.c2dTrendChart._LabelY_Digit = "0.000"
        Me.c2dTrendChart._LegendPos = New Double() {0.0R, 0.0R}
        Me.c2dTrendChart._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.c2dTrendChart._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.c2dTrendChart._SetBorderSize = New Integer() {10, 50, 60, 20}
        Me.c2dTrendChart._SetDataRange = New Double() {0.0R, 1.0R, 0.0R, 1.0R}
        Me.c2dTrendChart._SetTickNum_x = 6
        Me.c2dTrendChart._SetTickNum_y = 10
        Me.c2dTrendChart._ShowLegend = False
        Me.c2dTrendChart._TitleLabel = ""
        Me.c2dTrendChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.c2dTrendChart.AxisLengendFontSize = 10
        Me.c2dTrendChart.BackColor = System.Drawing.SystemColors.Control
        Me.c2dTrendChart.BorderBottom = 50
        Me.c2dTrendChart.BorderLeft = 60
        Me.c2dTrendChart.BorderRight = 20
        Me.c2dTrendChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.c2dTrendChart.BorderTop = 10
        Me.c2dTrendChart.LegendLocation = CType(resources.GetObject("c2dTrendChart.LegendLocation"), System.Drawing.PointF)
        Me.c2dTrendChart.LegendMovable = True
        Me.c2dTrendChart.Location = New System.Drawing.Point(133, 7)
        Me.c2dTrendChart.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.c2dTrendChart.MarkUsingDifferentColor = False
        Me.c2dTrendChart.Name = "c2dTrendChart"
        Me.c2dTrendChart.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.None
        Me.c2dTrendChart.Size = New System.Drawing.Size(315, 197)
        Me.c2dTrendChart.SplineCutting = False
        Me.c2dTrendChart.SplineCuttingYMax = 1.0E+20R
        Me.c2dTrendChart.SplineCuttingYMin = -1.0E+20R
        Me.c2dTrendChart.TabIndex = 0
        Me.c2dTrendChart.Xmax = 1.0R
        Me.c2dTrendChart.Xmin = 0.0R
        Me.c2dTrendChart.XTitleFontSize = 12
        Me.c2dTrendChart.Ymax = 1.0R
        Me.c2dTrendChart.Ymin = 0.0R
        Me.c2dTrendChart.YTitleFontSize = 12
        '
        'frmOptimizationLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(5.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 577)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Name = "frmOptimizationLog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Optimization Log"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.dgvLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabGraph.ResumeLayout(False)
        Me.tabPgGraph.ResumeLayout(False)
        Me.tabPgGraph.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPgTrendChart.ResumeLayout(False)
        Me.tabPgTrendChart.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbColor_Shrinkage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColor_Contraction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColor_Expansion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColor_Reflection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbColor_Init, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvLog As System.Windows.Forms.DataGridView
    Friend WithEvents zpbPreview As ctrlZoomPictureBox.ctrlZoomPictureBox

    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents Timer1 As Timer
    Friend WithEvents txtID As TextBox
    Friend WithEvents txtPath As TextBox
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents tabGraph As TabControl
    Friend WithEvents tabPgGraph As TabPage
    Friend WithEvents tabPgTrendChart As TabPage
    Friend WithEvents c2dTrendChart As ControL_GraphChart2D.Chart2D
    Friend WithEvents cboViewItem As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pbColor_Reflection As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pbColor_Init As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pbColor_Shrinkage As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents pbColor_Contraction As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents pbColor_Expansion As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
