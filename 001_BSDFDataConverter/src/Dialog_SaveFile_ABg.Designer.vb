<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog_SaveFile_ABg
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dialog_SaveFile_ABg))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButtonSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.DGV_ABg = New System.Windows.Forms.DataGridView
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
        Me.CheckBox_BRDF = New System.Windows.Forms.CheckBox
        Me.CheckBox_BTDF = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ComboBox_SolveFor = New System.Windows.Forms.ComboBox
        Me.Btn_Back = New System.Windows.Forms.Button
        Me.txt_ScaleSet = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.btn_SetTo = New System.Windows.Forms.Button
        Me.btn_Scale = New System.Windows.Forms.Button
        Me.ToolStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV_ABg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonSave, Me.ToolStripButton1, Me.ToolStripButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(494, 25)
        Me.ToolStrip1.TabIndex = 19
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
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DGV_ABg)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 147)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(470, 191)
        Me.GroupBox1.TabIndex = 50
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Data Information"
        '
        'DGV_ABg
        '
        Me.DGV_ABg.AllowUserToAddRows = False
        Me.DGV_ABg.AllowUserToDeleteRows = False
        Me.DGV_ABg.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_ABg.Location = New System.Drawing.Point(11, 21)
        Me.DGV_ABg.Name = "DGV_ABg"
        Me.DGV_ABg.RowHeadersVisible = False
        Me.DGV_ABg.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_ABg.RowTemplate.Height = 24
        Me.DGV_ABg.Size = New System.Drawing.Size(445, 150)
        Me.DGV_ABg.TabIndex = 43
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
        Me.Panel1.Location = New System.Drawing.Point(12, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(470, 101)
        Me.Panel1.TabIndex = 49
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 12)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Description:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 12)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Catalog Name:"
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(95, 38)
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.Size = New System.Drawing.Size(360, 22)
        Me.TextBoxDescription.TabIndex = 47
        Me.TextBoxDescription.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TB_CatalogName
        '
        Me.TB_CatalogName.Location = New System.Drawing.Point(95, 10)
        Me.TB_CatalogName.Name = "TB_CatalogName"
        Me.TB_CatalogName.Size = New System.Drawing.Size(125, 22)
        Me.TB_CatalogName.TabIndex = 41
        Me.TB_CatalogName.Text = "BSDF_DataConverter"
        Me.TB_CatalogName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 12)
        Me.Label2.TabIndex = 44
        Me.Label2.Text = "Type:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(246, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(78, 12)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "Property Name:"
        '
        'TextBox_Scatter
        '
        Me.TextBox_Scatter.Enabled = False
        Me.TextBox_Scatter.Location = New System.Drawing.Point(330, 66)
        Me.TextBox_Scatter.Name = "TextBox_Scatter"
        Me.TextBox_Scatter.Size = New System.Drawing.Size(125, 22)
        Me.TextBox_Scatter.TabIndex = 47
        Me.TextBox_Scatter.Text = "ABg"
        Me.TextBox_Scatter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TB_PropertyName
        '
        Me.TB_PropertyName.Location = New System.Drawing.Point(330, 10)
        Me.TB_PropertyName.Name = "TB_PropertyName"
        Me.TB_PropertyName.Size = New System.Drawing.Size(125, 22)
        Me.TB_PropertyName.TabIndex = 43
        Me.TB_PropertyName.Text = "BSDF_ABgTable"
        Me.TB_PropertyName.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(246, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 12)
        Me.Label3.TabIndex = 45
        Me.Label3.Text = "Scatter:"
        '
        'TextBox_Type
        '
        Me.TextBox_Type.Enabled = False
        Me.TextBox_Type.Location = New System.Drawing.Point(95, 66)
        Me.TextBox_Type.Name = "TextBox_Type"
        Me.TextBox_Type.Size = New System.Drawing.Size(125, 22)
        Me.TextBox_Type.TabIndex = 46
        Me.TextBox_Type.Text = "Table"
        Me.TextBox_Type.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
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
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckBox_BRDF)
        Me.GroupBox2.Controls.Add(Me.CheckBox_BTDF)
        Me.GroupBox2.Location = New System.Drawing.Point(108, 344)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(153, 43)
        Me.GroupBox2.TabIndex = 53
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data Type Selection"
        Me.GroupBox2.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ComboBox_SolveFor)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 344)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(154, 43)
        Me.GroupBox3.TabIndex = 54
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
        'Btn_Back
        '
        Me.Btn_Back.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Back.Location = New System.Drawing.Point(394, 362)
        Me.Btn_Back.Name = "Btn_Back"
        Me.Btn_Back.Size = New System.Drawing.Size(88, 23)
        Me.Btn_Back.TabIndex = 55
        Me.Btn_Back.Text = "Exit"
        Me.Btn_Back.UseVisualStyleBackColor = True
        '
        'txt_ScaleSet
        '
        Me.txt_ScaleSet.Location = New System.Drawing.Point(255, 342)
        Me.txt_ScaleSet.Name = "txt_ScaleSet"
        Me.txt_ScaleSet.Size = New System.Drawing.Size(68, 22)
        Me.txt_ScaleSet.TabIndex = 68
        Me.txt_ScaleSet.Text = "1"
        Me.txt_ScaleSet.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(171, 345)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 15)
        Me.Label9.TabIndex = 67
        Me.Label9.Text = "Scale/Setting:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_SetTo
        '
        Me.btn_SetTo.Location = New System.Drawing.Point(254, 364)
        Me.btn_SetTo.Name = "btn_SetTo"
        Me.btn_SetTo.Size = New System.Drawing.Size(70, 22)
        Me.btn_SetTo.TabIndex = 69
        Me.btn_SetTo.Text = "Set To"
        Me.btn_SetTo.UseVisualStyleBackColor = True
        '
        'btn_Scale
        '
        Me.btn_Scale.Location = New System.Drawing.Point(180, 364)
        Me.btn_Scale.Name = "btn_Scale"
        Me.btn_Scale.Size = New System.Drawing.Size(70, 22)
        Me.btn_Scale.TabIndex = 70
        Me.btn_Scale.Text = "Scale"
        Me.btn_Scale.UseVisualStyleBackColor = True
        '
        'Dialog_SaveFile_ABg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 432)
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
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog_SaveFile_ABg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Data To SollaTor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV_ABg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV_ABg As System.Windows.Forms.DataGridView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents TB_CatalogName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Scatter As System.Windows.Forms.TextBox
    Friend WithEvents TB_PropertyName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Type As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox_BRDF As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_BTDF As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Protected WithEvents ComboBox_SolveFor As System.Windows.Forms.ComboBox
    Friend WithEvents Btn_Back As System.Windows.Forms.Button
    Friend WithEvents txt_ScaleSet As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btn_SetTo As System.Windows.Forms.Button
    Friend WithEvents btn_Scale As System.Windows.Forms.Button
End Class
