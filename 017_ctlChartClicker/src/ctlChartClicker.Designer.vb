<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlChartClicker
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pbChart As System.Windows.Forms.PictureBox

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pbChart = New System.Windows.Forms.PictureBox
        CType(Me.pbChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbChart
        '
        Me.pbChart.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pbChart.Location = New System.Drawing.Point(108, 58)
        Me.pbChart.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pbChart.Name = "pbChart"
        Me.pbChart.Size = New System.Drawing.Size(274, 195)
        Me.pbChart.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbChart.TabIndex = 0
        Me.pbChart.TabStop = False
        '
        'ctlChartClicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbChart)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "ctlChartClicker"
        Me.Size = New System.Drawing.Size(518, 344)
        CType(Me.pbChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
