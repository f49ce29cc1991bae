<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InteractiveAngularSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label_PV = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label_PV
        '
        Me.Label_PV.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_PV.AutoSize = True
        Me.Label_PV.BackColor = System.Drawing.Color.Black
        Me.Label_PV.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_PV.ForeColor = System.Drawing.Color.White
        Me.Label_PV.Location = New System.Drawing.Point(262, 245)
        Me.Label_PV.Name = "Label_PV"
        Me.Label_PV.Size = New System.Drawing.Size(14, 15)
        Me.Label_PV.TabIndex = 1
        Me.Label_PV.Text = "0"
        '
        'InteractiveAngularSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label_PV)
        Me.Name = "InteractiveAngularSelector"
        Me.Size = New System.Drawing.Size(289, 261)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label_PV As System.Windows.Forms.Label

End Class
