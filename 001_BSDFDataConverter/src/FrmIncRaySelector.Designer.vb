<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIncRaySelector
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
        Me.DGV_IncRay = New System.Windows.Forms.DataGridView()
        CType(Me.DGV_IncRay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Incident Date Selection:"
        '
        'DGV_IncRay
        '
        Me.DGV_IncRay.AllowUserToAddRows = False
        Me.DGV_IncRay.AllowUserToResizeColumns = False
        Me.DGV_IncRay.AllowUserToResizeRows = False
        Me.DGV_IncRay.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_IncRay.Location = New System.Drawing.Point(12, 12)
        Me.DGV_IncRay.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DGV_IncRay.MultiSelect = False
        Me.DGV_IncRay.Name = "DGV_IncRay"
        Me.DGV_IncRay.RowHeadersVisible = False
        Me.DGV_IncRay.RowTemplate.Height = 24
        Me.DGV_IncRay.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_IncRay.Size = New System.Drawing.Size(250, 250)
        Me.DGV_IncRay.TabIndex = 7
        '
        'frmIncRaySelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(276, 275)
        Me.ControlBox = False
        Me.Controls.Add(Me.DGV_IncRay)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmIncRaySelector"
        Me.Text = "Incident Data Selector"
        CType(Me.DGV_IncRay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DGV_IncRay As System.Windows.Forms.DataGridView
End Class
