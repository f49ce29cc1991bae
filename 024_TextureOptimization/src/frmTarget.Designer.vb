<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTarget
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
        Me.txtColNum = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRowNum = New System.Windows.Forms.TextBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.btnFill = New System.Windows.Forms.Button
        Me.txtConstantValue = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtCornerValue = New System.Windows.Forms.TextBox
        Me.txtCenterValue = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.rbGaussian = New System.Windows.Forms.RadioButton
        Me.rbConstantValue = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnVFlip = New System.Windows.Forms.Button
        Me.btnHFlip = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.txtScaleFactor = New System.Windows.Forms.TextBox
        Me.btnScale = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbnFlux = New System.Windows.Forms.RadioButton
        Me.rbnUniformity = New System.Windows.Forms.RadioButton
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.txtFluxRatio = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtTargetFlux = New System.Windows.Forms.TextBox
        Me.rbConstTotalFlux = New System.Windows.Forms.RadioButton
        Me.rb1stTotalFlux = New System.Windows.Forms.RadioButton
        Me.chkTargetTotalFlux = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.dgvTarget = New ctrlGrid.ctrlGridView
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.chkUsingWeight = New System.Windows.Forms.CheckBox
        Me.dgvWeight = New ctrlGrid.ctrlGridView
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.btnReset = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ctrlUnused = New ctrlGridMap.ctrlGridMap
        Me.CtrlGridView1 = New ctrlGrid.ctrlGridView
        Me.btnImportBMP = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtColNum
        '
        Me.txtColNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtColNum.Enabled = False
        Me.txtColNum.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtColNum.Location = New System.Drawing.Point(48, 423)
        Me.txtColNum.Name = "txtColNum"
        Me.txtColNum.Size = New System.Drawing.Size(43, 18)
        Me.txtColNum.TabIndex = 1
        Me.txtColNum.Text = "9"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 427)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(28, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Col: "
        '
        'txtRowNum
        '
        Me.txtRowNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtRowNum.Enabled = False
        Me.txtRowNum.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRowNum.Location = New System.Drawing.Point(154, 423)
        Me.txtRowNum.Name = "txtRowNum"
        Me.txtRowNum.Size = New System.Drawing.Size(47, 18)
        Me.txtRowNum.TabIndex = 3
        Me.txtRowNum.Text = "9"
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClear.Location = New System.Drawing.Point(434, 14)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(71, 26)
        Me.btnClear.TabIndex = 4
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnFill
        '
        Me.btnFill.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFill.Location = New System.Drawing.Point(6, 17)
        Me.btnFill.Name = "btnFill"
        Me.btnFill.Size = New System.Drawing.Size(69, 22)
        Me.btnFill.TabIndex = 5
        Me.btnFill.Text = "Fill with"
        Me.btnFill.UseVisualStyleBackColor = True
        '
        'txtConstantValue
        '
        Me.txtConstantValue.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConstantValue.Location = New System.Drawing.Point(106, 45)
        Me.txtConstantValue.Name = "txtConstantValue"
        Me.txtConstantValue.Size = New System.Drawing.Size(46, 18)
        Me.txtConstantValue.TabIndex = 6
        Me.txtConstantValue.Text = "1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.txtCornerValue)
        Me.GroupBox1.Controls.Add(Me.txtCenterValue)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.rbGaussian)
        Me.GroupBox1.Controls.Add(Me.rbConstantValue)
        Me.GroupBox1.Controls.Add(Me.btnFill)
        Me.GroupBox1.Controls.Add(Me.txtConstantValue)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(340, 48)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(166, 138)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Fill values"
        '
        'txtCornerValue
        '
        Me.txtCornerValue.Enabled = False
        Me.txtCornerValue.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCornerValue.Location = New System.Drawing.Point(106, 110)
        Me.txtCornerValue.Name = "txtCornerValue"
        Me.txtCornerValue.Size = New System.Drawing.Size(47, 18)
        Me.txtCornerValue.TabIndex = 12
        '
        'txtCenterValue
        '
        Me.txtCenterValue.Enabled = False
        Me.txtCenterValue.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCenterValue.Location = New System.Drawing.Point(106, 87)
        Me.txtCenterValue.Name = "txtCenterValue"
        Me.txtCenterValue.Size = New System.Drawing.Size(47, 18)
        Me.txtCenterValue.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(36, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(62, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Corner value:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(36, 90)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 12)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Center value:"
        '
        'rbGaussian
        '
        Me.rbGaussian.AutoSize = True
        Me.rbGaussian.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbGaussian.Location = New System.Drawing.Point(6, 68)
        Me.rbGaussian.Name = "rbGaussian"
        Me.rbGaussian.Size = New System.Drawing.Size(65, 16)
        Me.rbGaussian.TabIndex = 8
        Me.rbGaussian.Text = "Gaussian:"
        Me.rbGaussian.UseVisualStyleBackColor = True
        '
        'rbConstantValue
        '
        Me.rbConstantValue.AutoSize = True
        Me.rbConstantValue.Checked = True
        Me.rbConstantValue.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbConstantValue.Location = New System.Drawing.Point(6, 47)
        Me.rbConstantValue.Name = "rbConstantValue"
        Me.rbConstantValue.Size = New System.Drawing.Size(89, 16)
        Me.rbConstantValue.TabIndex = 7
        Me.rbConstantValue.TabStop = True
        Me.rbConstantValue.Text = "Constant Value:"
        Me.rbConstantValue.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.btnVFlip)
        Me.GroupBox2.Controls.Add(Me.btnHFlip)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(340, 248)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(166, 98)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Geometric Operation"
        '
        'btnVFlip
        '
        Me.btnVFlip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVFlip.Location = New System.Drawing.Point(19, 58)
        Me.btnVFlip.Name = "btnVFlip"
        Me.btnVFlip.Size = New System.Drawing.Size(119, 26)
        Me.btnVFlip.TabIndex = 1
        Me.btnVFlip.Text = "Vertical Ref."
        Me.btnVFlip.UseVisualStyleBackColor = True
        '
        'btnHFlip
        '
        Me.btnHFlip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHFlip.Location = New System.Drawing.Point(19, 24)
        Me.btnHFlip.Name = "btnHFlip"
        Me.btnHFlip.Size = New System.Drawing.Size(120, 26)
        Me.btnHFlip.TabIndex = 0
        Me.btnHFlip.Text = "Horizontal Ref."
        Me.btnHFlip.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.txtScaleFactor)
        Me.GroupBox3.Controls.Add(Me.btnScale)
        Me.GroupBox3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(340, 190)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(165, 53)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Scaling"
        '
        'txtScaleFactor
        '
        Me.txtScaleFactor.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtScaleFactor.Location = New System.Drawing.Point(106, 20)
        Me.txtScaleFactor.Name = "txtScaleFactor"
        Me.txtScaleFactor.Size = New System.Drawing.Size(45, 18)
        Me.txtScaleFactor.TabIndex = 1
        Me.txtScaleFactor.Text = "1"
        '
        'btnScale
        '
        Me.btnScale.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnScale.Location = New System.Drawing.Point(7, 17)
        Me.btnScale.Name = "btnScale"
        Me.btnScale.Size = New System.Drawing.Size(85, 24)
        Me.btnScale.TabIndex = 0
        Me.btnScale.Text = "Scale by"
        Me.btnScale.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.rbnFlux)
        Me.Panel1.Controls.Add(Me.rbnUniformity)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(11, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(300, 26)
        Me.Panel1.TabIndex = 12
        '
        'rbnFlux
        '
        Me.rbnFlux.AutoSize = True
        Me.rbnFlux.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbnFlux.Location = New System.Drawing.Point(168, 3)
        Me.rbnFlux.Name = "rbnFlux"
        Me.rbnFlux.Size = New System.Drawing.Size(68, 18)
        Me.rbnFlux.TabIndex = 1
        Me.rbnFlux.Text = "Flux Map"
        Me.rbnFlux.UseVisualStyleBackColor = True
        '
        'rbnUniformity
        '
        Me.rbnUniformity.AutoSize = True
        Me.rbnUniformity.Checked = True
        Me.rbnUniformity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbnUniformity.Location = New System.Drawing.Point(15, 3)
        Me.rbnUniformity.Name = "rbnUniformity"
        Me.rbnUniformity.Size = New System.Drawing.Size(96, 18)
        Me.rbnUniformity.TabIndex = 0
        Me.rbnUniformity.TabStop = True
        Me.rbnUniformity.Text = "Uniformity Map"
        Me.rbnUniformity.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.txtFluxRatio)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.txtTargetFlux)
        Me.Panel2.Controls.Add(Me.rbConstTotalFlux)
        Me.Panel2.Controls.Add(Me.rb1stTotalFlux)
        Me.Panel2.Enabled = False
        Me.Panel2.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(12, 339)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(312, 77)
        Me.Panel2.TabIndex = 13
        '
        'txtFluxRatio
        '
        Me.txtFluxRatio.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFluxRatio.Location = New System.Drawing.Point(180, 13)
        Me.txtFluxRatio.Name = "txtFluxRatio"
        Me.txtFluxRatio.Size = New System.Drawing.Size(40, 18)
        Me.txtFluxRatio.TabIndex = 4
        Me.txtFluxRatio.Text = "1.0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(234, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 12)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "W"
        '
        'txtTargetFlux
        '
        Me.txtTargetFlux.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTargetFlux.Location = New System.Drawing.Point(141, 40)
        Me.txtTargetFlux.Name = "txtTargetFlux"
        Me.txtTargetFlux.Size = New System.Drawing.Size(87, 18)
        Me.txtTargetFlux.TabIndex = 2
        '
        'rbConstTotalFlux
        '
        Me.rbConstTotalFlux.AutoSize = True
        Me.rbConstTotalFlux.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbConstTotalFlux.Location = New System.Drawing.Point(15, 41)
        Me.rbConstTotalFlux.Name = "rbConstTotalFlux"
        Me.rbConstTotalFlux.Size = New System.Drawing.Size(108, 16)
        Me.rbConstTotalFlux.TabIndex = 1
        Me.rbConstTotalFlux.Text = "Specified Total Flux:"
        Me.rbConstTotalFlux.UseVisualStyleBackColor = True
        '
        'rb1stTotalFlux
        '
        Me.rb1stTotalFlux.AutoSize = True
        Me.rb1stTotalFlux.Checked = True
        Me.rb1stTotalFlux.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rb1stTotalFlux.Location = New System.Drawing.Point(15, 14)
        Me.rb1stTotalFlux.Name = "rb1stTotalFlux"
        Me.rb1stTotalFlux.Size = New System.Drawing.Size(146, 16)
        Me.rb1stTotalFlux.TabIndex = 0
        Me.rb1stTotalFlux.TabStop = True
        Me.rb1stTotalFlux.Text = "Obtained from 1st iteration  X"
        Me.rb1stTotalFlux.UseVisualStyleBackColor = True
        '
        'chkTargetTotalFlux
        '
        Me.chkTargetTotalFlux.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkTargetTotalFlux.AutoSize = True
        Me.chkTargetTotalFlux.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTargetTotalFlux.Location = New System.Drawing.Point(16, 330)
        Me.chkTargetTotalFlux.Name = "chkTargetTotalFlux"
        Me.chkTargetTotalFlux.Size = New System.Drawing.Size(123, 18)
        Me.chkTargetTotalFlux.TabIndex = 14
        Me.chkTargetTotalFlux.Text = "Set Target Total Flux"
        Me.chkTargetTotalFlux.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(112, 427)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 14)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Row: "
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(3, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(331, 319)
        Me.TabControl1.TabIndex = 16
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Controls.Add(Me.dgvTarget)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(323, 291)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Target"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'dgvTarget
        '
        Me.dgvTarget.AllowDrop = True
        Me.dgvTarget.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvTarget.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.dgvTarget.CellHeight = 30
        Me.dgvTarget.CellWidth = 30
        Me.dgvTarget.ColumnCount = 9
        Me.dgvTarget.ContourMaxValue = 0
        Me.dgvTarget.ContourMinValue = 0
        Me.dgvTarget.ContourSteps = 10
        Me.dgvTarget.DisplayInLogScale = False
        Me.dgvTarget.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.Value
        Me.dgvTarget.FixCellHeight = 30
        Me.dgvTarget.FixCellWidth = 30
        Me.dgvTarget.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvTarget.FontColor = System.Drawing.Color.Black
        Me.dgvTarget.HeaderEditable = False
        Me.dgvTarget.IsReadOnly = False
        Me.dgvTarget.Location = New System.Drawing.Point(5, 38)
        Me.dgvTarget.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.dgvTarget.MultiSelect = True
        Me.dgvTarget.Name = "dgvTarget"
        Me.dgvTarget.PopupMenuOn = True
        Me.dgvTarget.RowCount = 9
        Me.dgvTarget.ShowColorValue = True
        Me.dgvTarget.ShowFixCell = True
        Me.dgvTarget.ShowMap = True
        Me.dgvTarget.Size = New System.Drawing.Size(312, 247)
        Me.dgvTarget.TabIndex = 0
        Me.dgvTarget.UnequalCellDrawnSize = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkUsingWeight)
        Me.TabPage2.Controls.Add(Me.dgvWeight)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(323, 291)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Weight"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkUsingWeight
        '
        Me.chkUsingWeight.AutoSize = True
        Me.chkUsingWeight.Location = New System.Drawing.Point(5, 7)
        Me.chkUsingWeight.Name = "chkUsingWeight"
        Me.chkUsingWeight.Size = New System.Drawing.Size(97, 19)
        Me.chkUsingWeight.TabIndex = 1
        Me.chkUsingWeight.Text = "Use Weights"
        Me.chkUsingWeight.UseVisualStyleBackColor = True
        '
        'dgvWeight
        '
        Me.dgvWeight.AllowDrop = True
        Me.dgvWeight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvWeight.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.dgvWeight.CellHeight = 30
        Me.dgvWeight.CellWidth = 30
        Me.dgvWeight.ColumnCount = 9
        Me.dgvWeight.ContourMaxValue = 0
        Me.dgvWeight.ContourMinValue = 0
        Me.dgvWeight.ContourSteps = 10
        Me.dgvWeight.DisplayInLogScale = False
        Me.dgvWeight.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.Value
        Me.dgvWeight.FixCellHeight = 30
        Me.dgvWeight.FixCellWidth = 30
        Me.dgvWeight.FontColor = System.Drawing.Color.Black
        Me.dgvWeight.HeaderEditable = False
        Me.dgvWeight.IsReadOnly = False
        Me.dgvWeight.Location = New System.Drawing.Point(5, 28)
        Me.dgvWeight.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.dgvWeight.MultiSelect = True
        Me.dgvWeight.Name = "dgvWeight"
        Me.dgvWeight.PopupMenuOn = True
        Me.dgvWeight.RowCount = 9
        Me.dgvWeight.ShowColorValue = True
        Me.dgvWeight.ShowFixCell = True
        Me.dgvWeight.ShowMap = True
        Me.dgvWeight.Size = New System.Drawing.Size(312, 255)
        Me.dgvWeight.TabIndex = 0
        Me.dgvWeight.UnequalCellDrawnSize = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnReset)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.PictureBox1)
        Me.TabPage3.Controls.Add(Me.ctrlUnused)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(323, 291)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Unused"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Location = New System.Drawing.Point(207, 9)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(88, 21)
        Me.btnReset.TabIndex = 3
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(67, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 15)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Unused Cells"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.DarkGray
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(17, 6)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(44, 24)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'ctrlUnused
        '
        Me.ctrlUnused.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctrlUnused.BackColor = System.Drawing.Color.Black
        Me.ctrlUnused.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctrlUnused.ColumnCount = 9
        Me.ctrlUnused.Location = New System.Drawing.Point(11, 36)
        Me.ctrlUnused.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.ctrlUnused.Name = "ctrlUnused"
        Me.ctrlUnused.RowCount = 9
        Me.ctrlUnused.Size = New System.Drawing.Size(302, 250)
        Me.ctrlUnused.TabIndex = 0
        '
        'CtrlGridView1
        '
        Me.CtrlGridView1.AllowDrop = True
        Me.CtrlGridView1.CellAlignment = System.Windows.Forms.DataGridViewContentAlignment.BottomCenter
        Me.CtrlGridView1.CellHeight = 0
        Me.CtrlGridView1.CellWidth = 0
        Me.CtrlGridView1.ColumnCount = 0
        Me.CtrlGridView1.ContourMaxValue = 0
        Me.CtrlGridView1.ContourMinValue = 0
        Me.CtrlGridView1.ContourSteps = 10
        Me.CtrlGridView1.DisplayInLogScale = False
        Me.CtrlGridView1.DisplayType = ctrlGrid.ctrlGridView.DisplayTypes.Value
        Me.CtrlGridView1.FixCellHeight = 30
        Me.CtrlGridView1.FixCellWidth = 30
        Me.CtrlGridView1.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlGridView1.FontColor = System.Drawing.Color.Black
        Me.CtrlGridView1.HeaderEditable = False
        Me.CtrlGridView1.IsReadOnly = False
        Me.CtrlGridView1.Location = New System.Drawing.Point(10, 12)
        Me.CtrlGridView1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.CtrlGridView1.MultiSelect = True
        Me.CtrlGridView1.Name = "CtrlGridView1"
        Me.CtrlGridView1.PopupMenuOn = True
        Me.CtrlGridView1.RowCount = 0
        Me.CtrlGridView1.ShowColorValue = True
        Me.CtrlGridView1.ShowFixCell = True
        Me.CtrlGridView1.ShowMap = False
        Me.CtrlGridView1.Size = New System.Drawing.Size(242, 283)
        Me.CtrlGridView1.TabIndex = 0
        Me.CtrlGridView1.UnequalCellDrawnSize = False
        '
        'btnImportBMP
        '
        Me.btnImportBMP.Location = New System.Drawing.Point(341, 14)
        Me.btnImportBMP.Name = "btnImportBMP"
        Me.btnImportBMP.Size = New System.Drawing.Size(70, 26)
        Me.btnImportBMP.TabIndex = 17
        Me.btnImportBMP.Text = "Load BMP"
        Me.btnImportBMP.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmTarget
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 450)
        Me.Controls.Add(Me.btnImportBMP)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkTargetTotalFlux)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.txtRowNum)
        Me.Controls.Add(Me.txtColNum)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmTarget"
        Me.Text = "Target Map"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvTarget As ctrlGrid.ctrlGridView
    Friend WithEvents txtColNum As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRowNum As System.Windows.Forms.TextBox
    Friend WithEvents CtrlGridView1 As ctrlGrid.ctrlGridView
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnFill As System.Windows.Forms.Button
    Friend WithEvents txtConstantValue As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbGaussian As System.Windows.Forms.RadioButton
    Friend WithEvents rbConstantValue As System.Windows.Forms.RadioButton
    Friend WithEvents txtCornerValue As System.Windows.Forms.TextBox
    Friend WithEvents txtCenterValue As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnVFlip As System.Windows.Forms.Button
    Friend WithEvents btnHFlip As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtScaleFactor As System.Windows.Forms.TextBox
    Friend WithEvents btnScale As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbnUniformity As System.Windows.Forms.RadioButton
    Friend WithEvents rbnFlux As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkTargetTotalFlux As System.Windows.Forms.CheckBox
    Friend WithEvents rbConstTotalFlux As System.Windows.Forms.RadioButton
    Friend WithEvents rb1stTotalFlux As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTargetFlux As System.Windows.Forms.TextBox
    Friend WithEvents txtFluxRatio As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents dgvWeight As ctrlGrid.ctrlGridView
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ctrlUnused As ctrlGridMap.ctrlGridMap
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkUsingWeight As System.Windows.Forms.CheckBox
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnImportBMP As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
