Partial Class Dialog_SaveFile_Table
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog_SaveFile_Table))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButtonSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ComboBox_SolveFor = New System.Windows.Forms.ComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.CheckBox_BRDF = New System.Windows.Forms.CheckBox
        Me.CheckBox_BTDF = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.RB_EqSpace = New System.Windows.Forms.RadioButton
        Me.RB_Intelligent = New System.Windows.Forms.RadioButton
        Me.DGV_Table = New System.Windows.Forms.DataGridView
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBox_BetaNum = New System.Windows.Forms.TextBox
        Me.Button_SNum_Apply = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBox_AziNum = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxDescription = New System.Windows.Forms.TextBox
        Me.TB_CatalogName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBox_Scatter = New System.Windows.Forms.TextBox
        Me.TB_PropertyName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox_Type = New System.Windows.Forms.TextBox
        Me.Btn_Back = New System.Windows.Forms.Button
        Me.btn_SetTo = New System.Windows.Forms.Button
        Me.btn_Scale = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.txt_ScaleSet = New System.Windows.Forms.TextBox
        Me.ToolStrip1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.DGV_Table, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonSave, Me.ToolStripButton1, Me.ToolStripButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(494, 25)
        Me.ToolStrip1.TabIndex = 18
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButtonSave
        '
        Me.ToolStripButtonSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonSave.Image = CType(resources.GetObject("ToolStripButtonSave.Image"), System.Drawing.Image)
        Me.ToolStripButtonSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonSave.Name = "ToolStripButtonSave"
        Me.ToolStripButtonSave.Size = New System.Drawing.Size(39, 22)
        Me.ToolStripButtonSave.Text = "Save"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(49, 22)
        Me.ToolStripButton1.Text = "Export"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(86, 22)
        Me.ToolStripButton2.Text = "Save&&Export"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ComboBox_SolveFor)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 398)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(154, 43)
        Me.GroupBox3.TabIndex = 58
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Solve For"
        '
        'ComboBox_SolveFor
        '
        Me.ComboBox_SolveFor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox_SolveFor.FormattingEnabled = True
        Me.ComboBox_SolveFor.Items.AddRange(New Object() {"None", "Absorptance", "Reflectance", "Transmittance", "BRDF", "BTDF"})
        Me.ComboBox_SolveFor.Location = New System.Drawing.Point(15, 17)
        Me.ComboBox_SolveFor.Name = "ComboBox_SolveFor"
        Me.ComboBox_SolveFor.Size = New System.Drawing.Size(125, 23)
        Me.ComboBox_SolveFor.TabIndex = 0
        Me.ComboBox_SolveFor.Text = "None"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBox_BRDF)
        Me.GroupBox2.Controls.Add(Me.CheckBox_BTDF)
        Me.GroupBox2.Location = New System.Drawing.Point(168, 398)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(153, 43)
        Me.GroupBox2.TabIndex = 57
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data Type Selection"
        Me.GroupBox2.Visible = False
        '
        'CheckBox_BRDF
        '
        Me.CheckBox_BRDF.AutoSize = True
        Me.CheckBox_BRDF.Checked = True
        Me.CheckBox_BRDF.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_BRDF.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox_BRDF.Location = New System.Drawing.Point(18, 21)
        Me.CheckBox_BRDF.Name = "CheckBox_BRDF"
        Me.CheckBox_BRDF.Size = New System.Drawing.Size(59, 19)
        Me.CheckBox_BRDF.TabIndex = 51
        Me.CheckBox_BRDF.Text = "BRDF"
        Me.CheckBox_BRDF.UseVisualStyleBackColor = True
        '
        'CheckBox_BTDF
        '
        Me.CheckBox_BTDF.AutoSize = True
        Me.CheckBox_BTDF.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox_BTDF.Location = New System.Drawing.Point(83, 21)
        Me.CheckBox_BTDF.Name = "CheckBox_BTDF"
        Me.CheckBox_BTDF.Size = New System.Drawing.Size(57, 19)
        Me.CheckBox_BTDF.TabIndex = 52
        Me.CheckBox_BTDF.Text = "BTDF"
        Me.CheckBox_BTDF.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.DGV_Table)
        Me.GroupBox1.Controls.Add(Me.GroupBox5)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 143)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(470, 249)
        Me.GroupBox1.TabIndex = 56
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Information"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.RB_EqSpace)
        Me.GroupBox4.Controls.Add(Me.RB_Intelligent)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 11)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(333, 36)
        Me.GroupBox4.TabIndex = 56
        Me.GroupBox4.TabStop = False
        '
        'RB_EqSpace
        '
        Me.RB_EqSpace.AutoSize = True
        Me.RB_EqSpace.Checked = True
        Me.RB_EqSpace.Location = New System.Drawing.Point(9, 13)
        Me.RB_EqSpace.Name = "RB_EqSpace"
        Me.RB_EqSpace.Size = New System.Drawing.Size(131, 18)
        Me.RB_EqSpace.TabIndex = 54
        Me.RB_EqSpace.TabStop = True
        Me.RB_EqSpace.Text = "Equal Space Sampling"
        Me.RB_EqSpace.UseVisualStyleBackColor = True
        '
        'RB_Intelligent
        '
        Me.RB_Intelligent.AutoSize = True
        Me.RB_Intelligent.Location = New System.Drawing.Point(182, 13)
        Me.RB_Intelligent.Name = "RB_Intelligent"
        Me.RB_Intelligent.Size = New System.Drawing.Size(115, 18)
        Me.RB_Intelligent.TabIndex = 55
        Me.RB_Intelligent.TabStop = True
        Me.RB_Intelligent.Text = "Intelligent Sampling"
        Me.RB_Intelligent.UseVisualStyleBackColor = True
        '
        'DGV_Table
        '
        Me.DGV_Table.AllowUserToAddRows = False
        Me.DGV_Table.AllowUserToDeleteRows = False
        Me.DGV_Table.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Table.Location = New System.Drawing.Point(12, 89)
        Me.DGV_Table.Name = "DGV_Table"
        Me.DGV_Table.RowHeadersVisible = False
        Me.DGV_Table.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_Table.RowTemplate.Height = 24
        Me.DGV_Table.Size = New System.Drawing.Size(445, 150)
        Me.DGV_Table.TabIndex = 43
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Controls.Add(Me.TextBox_BetaNum)
        Me.GroupBox5.Controls.Add(Me.Button_SNum_Apply)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.TextBox_AziNum)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 43)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(444, 44)
        Me.GroupBox5.TabIndex = 57
        Me.GroupBox5.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 28)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "Scatter Beta " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "sampling points:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox_BetaNum
        '
        Me.TextBox_BetaNum.Location = New System.Drawing.Point(96, 15)
        Me.TextBox_BetaNum.Name = "TextBox_BetaNum"
        Me.TextBox_BetaNum.Size = New System.Drawing.Size(55, 20)
        Me.TextBox_BetaNum.TabIndex = 50
        Me.TextBox_BetaNum.Text = "40"
        Me.TextBox_BetaNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Button_SNum_Apply
        '
        Me.Button_SNum_Apply.Location = New System.Drawing.Point(354, 16)
        Me.Button_SNum_Apply.Name = "Button_SNum_Apply"
        Me.Button_SNum_Apply.Size = New System.Drawing.Size(75, 23)
        Me.Button_SNum_Apply.TabIndex = 53
        Me.Button_SNum_Apply.Text = "Apply"
        Me.Button_SNum_Apply.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(179, 11)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 28)
        Me.Label7.TabIndex = 52
        Me.Label7.Text = "Scatter Azimuth " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "sampling points:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox_AziNum
        '
        Me.TextBox_AziNum.Location = New System.Drawing.Point(271, 15)
        Me.TextBox_AziNum.Name = "TextBox_AziNum"
        Me.TextBox_AziNum.Size = New System.Drawing.Size(55, 20)
        Me.TextBox_AziNum.TabIndex = 51
        Me.TextBox_AziNum.Text = "36"
        Me.TextBox_AziNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.TextBoxDescription)
        Me.Panel1.Controls.Add(Me.TB_CatalogName)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.TextBox_Scatter)
        Me.Panel1.Controls.Add(Me.TB_PropertyName)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.TextBox_Type)
        Me.Panel1.Location = New System.Drawing.Point(12, 36)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 101)
        Me.Panel1.TabIndex = 55
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 14)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Description:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 14)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Catalog Name:"
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(95, 38)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(360, 20)
        Me.TextBoxDescription.TabIndex = 47
        Me.TextBoxDescription.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TB_CatalogName
        '
        Me.TB_CatalogName.Location = New System.Drawing.Point(95, 10)
        Me.TB_CatalogName.Name = "TB_CatalogName"
        Me.TB_CatalogName.Size = New System.Drawing.Size(125, 20)
        Me.TB_CatalogName.TabIndex = 41
        Me.TB_CatalogName.Text = "BSDF_DataConverter"
        Me.TB_CatalogName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 14)
        Me.Label2.TabIndex = 44
        Me.Label2.Text = "Type:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(246, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 14)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "Property Name:"
        '
        'TextBox_Scatter
        '
        Me.TextBox_Scatter.Enabled = False
        Me.TextBox_Scatter.Location = New System.Drawing.Point(330, 66)
        Me.TextBox_Scatter.Name = "TextBox_Scatter"
        Me.TextBox_Scatter.Size = New System.Drawing.Size(125, 20)
        Me.TextBox_Scatter.TabIndex = 47
        Me.TextBox_Scatter.Text = "Asymmetric Table BSDF"
        Me.TextBox_Scatter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TB_PropertyName
        '
        Me.TB_PropertyName.Location = New System.Drawing.Point(330, 10)
        Me.TB_PropertyName.Name = "TB_PropertyName"
        Me.TB_PropertyName.Size = New System.Drawing.Size(125, 20)
        Me.TB_PropertyName.TabIndex = 43
        Me.TB_PropertyName.Text = "BSDF_BetaAzi_Table"
        Me.TB_PropertyName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(246, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 14)
        Me.Label3.TabIndex = 45
        Me.Label3.Text = "Scatter:"
        '
        'TextBox_Type
        '
        Me.TextBox_Type.Enabled = False
        Me.TextBox_Type.Location = New System.Drawing.Point(95, 66)
        Me.TextBox_Type.Name = "TextBox_Type"
        Me.TextBox_Type.Size = New System.Drawing.Size(125, 20)
        Me.TextBox_Type.TabIndex = 46
        Me.TextBox_Type.Text = "Table"
        Me.TextBox_Type.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Btn_Back
        '
        Me.Btn_Back.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Back.Location = New System.Drawing.Point(394, 410)
        Me.Btn_Back.Name = "Btn_Back"
        Me.Btn_Back.Size = New System.Drawing.Size(88, 23)
        Me.Btn_Back.TabIndex = 64
        Me.Btn_Back.Text = "Exit"
        Me.Btn_Back.UseVisualStyleBackColor = True
        '
        'btn_SetTo
        '
        Me.btn_SetTo.Location = New System.Drawing.Point(257, 420)
        Me.btn_SetTo.Name = "btn_SetTo"
        Me.btn_SetTo.Size = New System.Drawing.Size(70, 22)
        Me.btn_SetTo.TabIndex = 65
        Me.btn_SetTo.Text = "Set To"
        Me.btn_SetTo.UseVisualStyleBackColor = True
        '
        'btn_Scale
        '
        Me.btn_Scale.Location = New System.Drawing.Point(183, 420)
        Me.btn_Scale.Name = "btn_Scale"
        Me.btn_Scale.Size = New System.Drawing.Size(70, 22)
        Me.btn_Scale.TabIndex = 66
        Me.btn_Scale.Text = "Scale"
        Me.btn_Scale.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(174, 401)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 15)
        Me.Label9.TabIndex = 57
        Me.Label9.Text = "Scale/Setting:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txt_ScaleSet
        '
        Me.txt_ScaleSet.Location = New System.Drawing.Point(258, 398)
        Me.txt_ScaleSet.Name = "txt_ScaleSet"
        Me.txt_ScaleSet.Size = New System.Drawing.Size(68, 20)
        Me.txt_ScaleSet.TabIndex = 57
        Me.txt_ScaleSet.Text = "1"
        Me.txt_ScaleSet.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Dialog_SaveFile_Table
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 472)
        Me.ControlBox = False
        Me.Controls.Add(Me.txt_ScaleSet)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btn_SetTo)
        Me.Controls.Add(Me.btn_Scale)
        Me.Controls.Add(Me.Btn_Back)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog_SaveFile_Table"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Data To SollaTor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.DGV_Table, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected WithEvents ComboBox_SolveFor As System.Windows.Forms.ComboBox
End Class
