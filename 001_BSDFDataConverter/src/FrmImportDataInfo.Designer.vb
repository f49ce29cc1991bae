<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportDataInfo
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
        Me.txtDataInfo = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtDataInfo
        '
        Me.txtDataInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDataInfo.Location = New System.Drawing.Point(10, 12)
        Me.txtDataInfo.Multiline = True
        Me.txtDataInfo.Name = "txtDataInfo"
        Me.txtDataInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDataInfo.Size = New System.Drawing.Size(670, 340)
        Me.txtDataInfo.TabIndex = 1
        '
        'frmImportDataInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(692, 366)
        Me.Controls.Add(Me.txtDataInfo)
        Me.Name = "frmImportDataInfo"
        Me.Text = "Imported Data Information"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDataInfo As System.Windows.Forms.TextBox

End Class
