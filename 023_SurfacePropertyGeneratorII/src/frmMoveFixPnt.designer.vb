<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMoveFixPnt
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
        Me.btnApply = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtValueAt90 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtValueAtN90 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(184, 38)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "+90 Deg."
        '
        'txtValueAt90
        '
        Me.txtValueAt90.Location = New System.Drawing.Point(64, 40)
        Me.txtValueAt90.Name = "txtValueAt90"
        Me.txtValueAt90.Size = New System.Drawing.Size(100, 22)
        Me.txtValueAt90.TabIndex = 2
        Me.txtValueAt90.Text = "0.0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "-90 Deg."
        '
        'txtValueAtN90
        '
        Me.txtValueAtN90.Location = New System.Drawing.Point(64, 6)
        Me.txtValueAtN90.Name = "txtValueAtN90"
        Me.txtValueAtN90.Size = New System.Drawing.Size(100, 22)
        Me.txtValueAtN90.TabIndex = 5
        Me.txtValueAtN90.Text = "0.0"
        '
        'frmMoveFixPnt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(268, 75)
        Me.Controls.Add(Me.txtValueAtN90)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtValueAt90)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnApply)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMoveFixPnt"
        Me.Text = "Move Boundary Point"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtValueAt90 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtValueAtN90 As System.Windows.Forms.TextBox
End Class
