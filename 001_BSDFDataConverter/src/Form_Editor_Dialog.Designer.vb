<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSolveType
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckBox_Absorptance = New System.Windows.Forms.CheckBox
        Me.CheckBox_proportion = New System.Windows.Forms.CheckBox
        Me.Button_OK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(335, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Select the solving type for energy conservation:"
        '
        'CheckBox_Absorptance
        '
        Me.CheckBox_Absorptance.AutoSize = True
        Me.CheckBox_Absorptance.Checked = True
        Me.CheckBox_Absorptance.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Absorptance.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox_Absorptance.Location = New System.Drawing.Point(16, 34)
        Me.CheckBox_Absorptance.Name = "CheckBox_Absorptance"
        Me.CheckBox_Absorptance.Size = New System.Drawing.Size(265, 19)
        Me.CheckBox_Absorptance.TabIndex = 53
        Me.CheckBox_Absorptance.Text = "the remaining part is solved by absorptance"
        Me.CheckBox_Absorptance.UseVisualStyleBackColor = True
        '
        'CheckBox_proportion
        '
        Me.CheckBox_proportion.AutoSize = True
        Me.CheckBox_proportion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox_proportion.Location = New System.Drawing.Point(16, 56)
        Me.CheckBox_proportion.Name = "CheckBox_proportion"
        Me.CheckBox_proportion.Size = New System.Drawing.Size(312, 19)
        Me.CheckBox_proportion.TabIndex = 54
        Me.CheckBox_proportion.Text = "the allotment is following the proportion of each term"
        Me.CheckBox_proportion.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(297, 82)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 55
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'frmSolveType
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 112)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.CheckBox_Absorptance)
        Me.Controls.Add(Me.CheckBox_proportion)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSolveType"
        Me.ShowInTaskbar = False
        Me.Text = "Solve Type Selection:"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Absorptance As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_proportion As System.Windows.Forms.CheckBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWvLEditor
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgvWVs = New System.Windows.Forms.DataGridView
        Me.Btn_Back = New System.Windows.Forms.Button
        CType(Me.dgvWVs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 19)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Wavelength List:"
        '
        'dgvWVs
        '
        Me.dgvWVs.AllowUserToAddRows = False
        Me.dgvWVs.AllowUserToDeleteRows = False
        Me.dgvWVs.AllowUserToResizeColumns = False
        Me.dgvWVs.AllowUserToResizeRows = False
        Me.dgvWVs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWVs.Location = New System.Drawing.Point(12, 33)
        Me.dgvWVs.Name = "dgvWVs"
        Me.dgvWVs.RowHeadersVisible = False
        Me.dgvWVs.RowTemplate.Height = 24
        Me.dgvWVs.Size = New System.Drawing.Size(240, 350)
        Me.dgvWVs.TabIndex = 3
        '
        'Btn_Back
        '
        Me.Btn_Back.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Btn_Back.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Back.Location = New System.Drawing.Point(164, 389)
        Me.Btn_Back.Name = "Btn_Back"
        Me.Btn_Back.Size = New System.Drawing.Size(88, 23)
        Me.Btn_Back.TabIndex = 56
        Me.Btn_Back.Text = "Exit"
        Me.Btn_Back.UseVisualStyleBackColor = True
        '
        'frmWvLEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(264, 422)
        Me.ControlBox = False
        Me.Controls.Add(Me.Btn_Back)
        Me.Controls.Add(Me.dgvWVs)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmWvLEditor"
        Me.Text = "Wavelength Editor"
        CType(Me.dgvWVs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvWVs As System.Windows.Forms.DataGridView
    Friend WithEvents Btn_Back As System.Windows.Forms.Button
End Class
