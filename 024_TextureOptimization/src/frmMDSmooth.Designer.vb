<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMDSmooth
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
        Me.components = New System.ComponentModel.Container
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.btnStart = New System.Windows.Forms.Button
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.chkInnerSmooth = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMaxIteCnt = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtRcutFactor = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtResidueForce = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtDenseForce = New System.Windows.Forms.TextBox
        Me.chkAlwaysApplyDenseForce = New System.Windows.Forms.CheckBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.rbRandomizeNo = New System.Windows.Forms.RadioButton
        Me.rbRandomizeYes = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rbRegenerateNo = New System.Windows.Forms.RadioButton
        Me.rbRegenerateYes = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbSelected = New System.Windows.Forms.RadioButton
        Me.rbWhole = New System.Windows.Forms.RadioButton
        Me.chkDrawWithFrame = New System.Windows.Forms.CheckBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.lblmsg = New System.Windows.Forms.Label
        Me.txtTimeInterval = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkAveragedForce = New System.Windows.Forms.CheckBox
        Me.txtAnnealingIncrement = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtAnnealingStep = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkAnnealing = New System.Windows.Forms.CheckBox
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 523)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(818, 26)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(267, 21)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel1.ToolTipText = "Current Status"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.AutoSize = False
        Me.ToolStripProgressBar1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 20)
        Me.ToolStripProgressBar1.Visible = False
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(267, 21)
        Me.ToolStripStatusLabel2.Spring = True
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.AutoSize = False
        Me.ToolStripStatusLabel3.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel3.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenInner
        Me.ToolStripStatusLabel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(267, 21)
        Me.ToolStripStatusLabel3.Spring = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(28, 469)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(113, 38)
        Me.btnStart.TabIndex = 2
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportToolStripMenuItem, Me.ImportToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(818, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.ExportToolStripMenuItem.Text = "Export"
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(58, 20)
        Me.ImportToolStripMenuItem.Text = "Import"
        '
        'chkInnerSmooth
        '
        Me.chkInnerSmooth.AutoSize = True
        Me.chkInnerSmooth.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkInnerSmooth.Location = New System.Drawing.Point(12, 302)
        Me.chkInnerSmooth.Name = "chkInnerSmooth"
        Me.chkInnerSmooth.Size = New System.Drawing.Size(109, 18)
        Me.chkInnerSmooth.TabIndex = 8
        Me.chkInnerSmooth.Text = "IntraCell Smooth?"
        Me.chkInnerSmooth.UseVisualStyleBackColor = True
        Me.chkInnerSmooth.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 14)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Maximum Ite Count:"
        '
        'txtMaxIteCnt
        '
        Me.txtMaxIteCnt.Location = New System.Drawing.Point(73, 30)
        Me.txtMaxIteCnt.Name = "txtMaxIteCnt"
        Me.txtMaxIteCnt.Size = New System.Drawing.Size(76, 21)
        Me.txtMaxIteCnt.TabIndex = 10
        Me.txtMaxIteCnt.Text = "1000"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(10, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 14)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "R cut factor:"
        '
        'txtRcutFactor
        '
        Me.txtRcutFactor.Location = New System.Drawing.Point(87, 16)
        Me.txtRcutFactor.Name = "txtRcutFactor"
        Me.txtRcutFactor.Size = New System.Drawing.Size(56, 21)
        Me.txtRcutFactor.TabIndex = 14
        Me.txtRcutFactor.Text = "2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(10, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 14)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Residue Force:"
        '
        'txtResidueForce
        '
        Me.txtResidueForce.Location = New System.Drawing.Point(87, 49)
        Me.txtResidueForce.Name = "txtResidueForce"
        Me.txtResidueForce.Size = New System.Drawing.Size(56, 21)
        Me.txtResidueForce.TabIndex = 16
        Me.txtResidueForce.Text = "0.01"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(10, 255)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 14)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "Dense Force:"
        Me.Label9.Visible = False
        '
        'txtDenseForce
        '
        Me.txtDenseForce.Location = New System.Drawing.Point(87, 251)
        Me.txtDenseForce.Name = "txtDenseForce"
        Me.txtDenseForce.Size = New System.Drawing.Size(56, 21)
        Me.txtDenseForce.TabIndex = 18
        Me.txtDenseForce.Text = "0.01"
        Me.txtDenseForce.Visible = False
        '
        'chkAlwaysApplyDenseForce
        '
        Me.chkAlwaysApplyDenseForce.AutoSize = True
        Me.chkAlwaysApplyDenseForce.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAlwaysApplyDenseForce.Location = New System.Drawing.Point(6, 230)
        Me.chkAlwaysApplyDenseForce.Name = "chkAlwaysApplyDenseForce"
        Me.chkAlwaysApplyDenseForce.Size = New System.Drawing.Size(125, 18)
        Me.chkAlwaysApplyDenseForce.TabIndex = 19
        Me.chkAlwaysApplyDenseForce.Text = "Apply Dense Force?"
        Me.chkAlwaysApplyDenseForce.UseVisualStyleBackColor = True
        Me.chkAlwaysApplyDenseForce.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(12, 35)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(167, 428)
        Me.TabControl1.TabIndex = 25
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TrackBar1)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.chkDrawWithFrame)
        Me.TabPage1.Controls.Add(Me.txtMaxIteCnt)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.chkInnerSmooth)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(159, 400)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Gen. Setup"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(15, 349)
        Me.TrackBar1.Maximum = 20
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(121, 45)
        Me.TrackBar1.TabIndex = 27
        Me.TrackBar1.Value = 10
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbRandomizeNo)
        Me.GroupBox3.Controls.Add(Me.rbRandomizeYes)
        Me.GroupBox3.Location = New System.Drawing.Point(15, 222)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(132, 74)
        Me.GroupBox3.TabIndex = 26
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Randomize dots"
        '
        'rbRandomizeNo
        '
        Me.rbRandomizeNo.AutoSize = True
        Me.rbRandomizeNo.Checked = True
        Me.rbRandomizeNo.Location = New System.Drawing.Point(11, 45)
        Me.rbRandomizeNo.Name = "rbRandomizeNo"
        Me.rbRandomizeNo.Size = New System.Drawing.Size(41, 19)
        Me.rbRandomizeNo.TabIndex = 3
        Me.rbRandomizeNo.TabStop = True
        Me.rbRandomizeNo.Text = "No"
        Me.rbRandomizeNo.UseVisualStyleBackColor = True
        '
        'rbRandomizeYes
        '
        Me.rbRandomizeYes.AutoSize = True
        Me.rbRandomizeYes.Location = New System.Drawing.Point(11, 20)
        Me.rbRandomizeYes.Name = "rbRandomizeYes"
        Me.rbRandomizeYes.Size = New System.Drawing.Size(45, 19)
        Me.rbRandomizeYes.TabIndex = 2
        Me.rbRandomizeYes.Text = "Yes"
        Me.rbRandomizeYes.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbRegenerateNo)
        Me.GroupBox2.Controls.Add(Me.rbRegenerateYes)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 137)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(133, 70)
        Me.GroupBox2.TabIndex = 25
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Regenerate dots"
        '
        'rbRegenerateNo
        '
        Me.rbRegenerateNo.AutoSize = True
        Me.rbRegenerateNo.Checked = True
        Me.rbRegenerateNo.Location = New System.Drawing.Point(12, 45)
        Me.rbRegenerateNo.Name = "rbRegenerateNo"
        Me.rbRegenerateNo.Size = New System.Drawing.Size(41, 19)
        Me.rbRegenerateNo.TabIndex = 1
        Me.rbRegenerateNo.TabStop = True
        Me.rbRegenerateNo.Text = "No"
        Me.rbRegenerateNo.UseVisualStyleBackColor = True
        '
        'rbRegenerateYes
        '
        Me.rbRegenerateYes.AutoSize = True
        Me.rbRegenerateYes.Location = New System.Drawing.Point(12, 20)
        Me.rbRegenerateYes.Name = "rbRegenerateYes"
        Me.rbRegenerateYes.Size = New System.Drawing.Size(45, 19)
        Me.rbRegenerateYes.TabIndex = 0
        Me.rbRegenerateYes.Text = "Yes"
        Me.rbRegenerateYes.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbSelected)
        Me.GroupBox1.Controls.Add(Me.rbWhole)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 57)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(136, 70)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Smoothing range"
        '
        'rbSelected
        '
        Me.rbSelected.AutoSize = True
        Me.rbSelected.Location = New System.Drawing.Point(14, 45)
        Me.rbSelected.Name = "rbSelected"
        Me.rbSelected.Size = New System.Drawing.Size(102, 19)
        Me.rbSelected.TabIndex = 1
        Me.rbSelected.Text = "Selected cells"
        Me.rbSelected.UseVisualStyleBackColor = True
        '
        'rbWhole
        '
        Me.rbWhole.AutoSize = True
        Me.rbWhole.Checked = True
        Me.rbWhole.Location = New System.Drawing.Point(14, 20)
        Me.rbWhole.Name = "rbWhole"
        Me.rbWhole.Size = New System.Drawing.Size(60, 19)
        Me.rbWhole.TabIndex = 0
        Me.rbWhole.TabStop = True
        Me.rbWhole.Text = "Whole"
        Me.rbWhole.UseVisualStyleBackColor = True
        '
        'chkDrawWithFrame
        '
        Me.chkDrawWithFrame.AutoSize = True
        Me.chkDrawWithFrame.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDrawWithFrame.Location = New System.Drawing.Point(12, 314)
        Me.chkDrawWithFrame.Name = "chkDrawWithFrame"
        Me.chkDrawWithFrame.Size = New System.Drawing.Size(116, 18)
        Me.chkDrawWithFrame.TabIndex = 23
        Me.chkDrawWithFrame.Text = "Draw With Frame?"
        Me.chkDrawWithFrame.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.lblmsg)
        Me.TabPage2.Controls.Add(Me.txtTimeInterval)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.chkAveragedForce)
        Me.TabPage2.Controls.Add(Me.txtAnnealingIncrement)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.txtAnnealingStep)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.chkAnnealing)
        Me.TabPage2.Controls.Add(Me.txtRcutFactor)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.chkAlwaysApplyDenseForce)
        Me.TabPage2.Controls.Add(Me.txtResidueForce)
        Me.TabPage2.Controls.Add(Me.txtDenseForce)
        Me.TabPage2.Controls.Add(Me.Label9)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(159, 400)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Algo. Para."
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'lblmsg
        '
        Me.lblmsg.Location = New System.Drawing.Point(16, 15)
        Me.lblmsg.Name = "lblmsg"
        Me.lblmsg.Size = New System.Drawing.Size(126, 147)
        Me.lblmsg.TabIndex = 28
        Me.lblmsg.Text = "Label1"
        '
        'txtTimeInterval
        '
        Me.txtTimeInterval.Location = New System.Drawing.Point(80, 311)
        Me.txtTimeInterval.Name = "txtTimeInterval"
        Me.txtTimeInterval.Size = New System.Drawing.Size(76, 21)
        Me.txtTimeInterval.TabIndex = 27
        Me.txtTimeInterval.Text = "0.5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 294)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 14)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Simulation Interval:"
        '
        'chkAveragedForce
        '
        Me.chkAveragedForce.AutoSize = True
        Me.chkAveragedForce.Checked = True
        Me.chkAveragedForce.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAveragedForce.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAveragedForce.Location = New System.Drawing.Point(6, 94)
        Me.chkAveragedForce.Name = "chkAveragedForce"
        Me.chkAveragedForce.Size = New System.Drawing.Size(134, 18)
        Me.chkAveragedForce.TabIndex = 25
        Me.chkAveragedForce.Text = "Using Averaged Force"
        Me.chkAveragedForce.UseVisualStyleBackColor = True
        '
        'txtAnnealingIncrement
        '
        Me.txtAnnealingIncrement.Location = New System.Drawing.Point(87, 177)
        Me.txtAnnealingIncrement.Name = "txtAnnealingIncrement"
        Me.txtAnnealingIncrement.Size = New System.Drawing.Size(56, 21)
        Me.txtAnnealingIncrement.TabIndex = 24
        Me.txtAnnealingIncrement.Text = "0.0005"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(10, 182)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 14)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Increment:"
        '
        'txtAnnealingStep
        '
        Me.txtAnnealingStep.Location = New System.Drawing.Point(87, 142)
        Me.txtAnnealingStep.Name = "txtAnnealingStep"
        Me.txtAnnealingStep.Size = New System.Drawing.Size(56, 21)
        Me.txtAnnealingStep.TabIndex = 22
        Me.txtAnnealingStep.Text = "200"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(10, 147)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 14)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "AnnealingStep:"
        '
        'chkAnnealing
        '
        Me.chkAnnealing.AutoSize = True
        Me.chkAnnealing.Checked = True
        Me.chkAnnealing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAnnealing.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnnealing.Location = New System.Drawing.Point(6, 122)
        Me.chkAnnealing.Name = "chkAnnealing"
        Me.chkAnnealing.Size = New System.Drawing.Size(80, 18)
        Me.chkAnnealing.TabIndex = 20
        Me.chkAnnealing.Text = "Annealing?"
        Me.chkAnnealing.UseVisualStyleBackColor = True
        '
        'Timer2
        '
        Me.Timer2.Interval = 500
        '
        'frmMDSmooth
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(818, 549)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(826, 549)
        Me.Name = "frmMDSmooth"
        Me.Text = "Molecular Dynamics Smoothing Utility"
        Me.TopMost = True
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents chkInnerSmooth As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMaxIteCnt As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtRcutFactor As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtResidueForce As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDenseForce As System.Windows.Forms.TextBox
    Friend WithEvents chkAlwaysApplyDenseForce As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents zpbTextureMap As ctrlZoomPictureBox.ctrlZoomPictureBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents txtAnnealingIncrement As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtAnnealingStep As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkAnnealing As System.Windows.Forms.CheckBox
    Friend WithEvents chkDrawWithFrame As System.Windows.Forms.CheckBox
    Friend WithEvents chkAveragedForce As System.Windows.Forms.CheckBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbSelected As System.Windows.Forms.RadioButton
    Friend WithEvents rbWhole As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbRegenerateNo As System.Windows.Forms.RadioButton
    Friend WithEvents rbRegenerateYes As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtTimeInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents rbRandomizeNo As System.Windows.Forms.RadioButton
    Friend WithEvents rbRandomizeYes As System.Windows.Forms.RadioButton
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents lblmsg As System.Windows.Forms.Label
End Class
