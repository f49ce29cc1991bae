<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProperty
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgvProperty = New System.Windows.Forms.DataGridView()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Variable = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tabProperty = New System.Windows.Forms.TabControl()
        Me.pgGeneral = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dgvIndex = New System.Windows.Forms.DataGridView()
        Me.pgProperty = New System.Windows.Forms.TabPage()
        Me.txtObjectID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboSelectedType = New System.Windows.Forms.ComboBox()
        Me.cboSelectedItem = New System.Windows.Forms.ComboBox()
        CType(Me.dgvProperty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProperty.SuspendLayout()
        Me.pgGeneral.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgProperty.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Selected Item:"
        '
        'dgvProperty
        '
        Me.dgvProperty.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProperty.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProperty.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Description, Me.Value, Me.Variable})
        Me.dgvProperty.Location = New System.Drawing.Point(14, 113)
        Me.dgvProperty.Name = "dgvProperty"
        Me.dgvProperty.RowTemplate.Height = 24
        Me.dgvProperty.Size = New System.Drawing.Size(364, 240)
        Me.dgvProperty.TabIndex = 4
        '
        'Description
        '
        Me.Description.HeaderText = "Description"
        Me.Description.Name = "Description"
        '
        'Value
        '
        Me.Value.HeaderText = "Value"
        Me.Value.Name = "Value"
        '
        'Variable
        '
        Me.Variable.HeaderText = "Variable?"
        Me.Variable.Name = "Variable"
        '
        'tabProperty
        '
        Me.tabProperty.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabProperty.Controls.Add(Me.pgGeneral)
        Me.tabProperty.Controls.Add(Me.pgProperty)
        Me.tabProperty.Location = New System.Drawing.Point(12, 12)
        Me.tabProperty.Name = "tabProperty"
        Me.tabProperty.SelectedIndex = 0
        Me.tabProperty.Size = New System.Drawing.Size(401, 402)
        Me.tabProperty.TabIndex = 5
        '
        'pgGeneral
        '
        Me.pgGeneral.Controls.Add(Me.GroupBox1)
        Me.pgGeneral.Location = New System.Drawing.Point(4, 24)
        Me.pgGeneral.Name = "pgGeneral"
        Me.pgGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.pgGeneral.Size = New System.Drawing.Size(300, 374)
        Me.pgGeneral.TabIndex = 0
        Me.pgGeneral.Text = "General"
        Me.pgGeneral.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.dgvIndex)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(274, 147)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Refractive indice"
        '
        'dgvIndex
        '
        Me.dgvIndex.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvIndex.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvIndex.Location = New System.Drawing.Point(10, 21)
        Me.dgvIndex.Name = "dgvIndex"
        Me.dgvIndex.RowTemplate.Height = 24
        Me.dgvIndex.Size = New System.Drawing.Size(252, 115)
        Me.dgvIndex.TabIndex = 0
        '
        'pgProperty
        '
        Me.pgProperty.Controls.Add(Me.cboSelectedItem)
        Me.pgProperty.Controls.Add(Me.cboSelectedType)
        Me.pgProperty.Controls.Add(Me.Label3)
        Me.pgProperty.Controls.Add(Me.txtObjectID)
        Me.pgProperty.Controls.Add(Me.Label2)
        Me.pgProperty.Controls.Add(Me.dgvProperty)
        Me.pgProperty.Controls.Add(Me.Label1)
        Me.pgProperty.Location = New System.Drawing.Point(4, 24)
        Me.pgProperty.Name = "pgProperty"
        Me.pgProperty.Padding = New System.Windows.Forms.Padding(3)
        Me.pgProperty.Size = New System.Drawing.Size(393, 374)
        Me.pgProperty.TabIndex = 1
        Me.pgProperty.Text = "Object"
        Me.pgProperty.UseVisualStyleBackColor = True
        '
        'txtObjectID
        '
        Me.txtObjectID.Location = New System.Drawing.Point(99, 75)
        Me.txtObjectID.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtObjectID.Name = "txtObjectID"
        Me.txtObjectID.Size = New System.Drawing.Size(186, 21)
        Me.txtObjectID.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 81)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 15)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Parent object:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Selected type:"
        '
        'cboSelectedType
        '
        Me.cboSelectedType.FormattingEnabled = True
        Me.cboSelectedType.Location = New System.Drawing.Point(111, 12)
        Me.cboSelectedType.Name = "cboSelectedType"
        Me.cboSelectedType.Size = New System.Drawing.Size(168, 23)
        Me.cboSelectedType.TabIndex = 8
        '
        'cboSelectedItem
        '
        Me.cboSelectedItem.FormattingEnabled = True
        Me.cboSelectedItem.Location = New System.Drawing.Point(112, 45)
        Me.cboSelectedItem.Name = "cboSelectedItem"
        Me.cboSelectedItem.Size = New System.Drawing.Size(166, 23)
        Me.cboSelectedItem.TabIndex = 9
        '
        'frmProperty
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(425, 426)
        Me.Controls.Add(Me.tabProperty)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmProperty"
        Me.Text = "Property Editor"
        CType(Me.dgvProperty, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProperty.ResumeLayout(False)
        Me.pgGeneral.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgvIndex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgProperty.ResumeLayout(False)
        Me.pgProperty.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvProperty As System.Windows.Forms.DataGridView
    Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Value As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Variable As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents tabProperty As System.Windows.Forms.TabControl
    Friend WithEvents pgGeneral As System.Windows.Forms.TabPage
    Friend WithEvents pgProperty As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvIndex As System.Windows.Forms.DataGridView
    Friend WithEvents txtObjectID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboSelectedType As System.Windows.Forms.ComboBox
    Friend WithEvents cboSelectedItem As System.Windows.Forms.ComboBox
End Class
