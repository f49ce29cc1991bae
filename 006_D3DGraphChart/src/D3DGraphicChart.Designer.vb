<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class D3DGraphicChart
    Inherits System.Windows.Forms.UserControl

#Region "Component designer variables"
    Private components As System.ComponentModel.IContainer

    ''' <summary> 
    '''  Clean up any resources being used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '''
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' 
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'D3DGraphicChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Name = "D3DGraphicChart"
        Me.Size = New System.Drawing.Size(253, 292)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
