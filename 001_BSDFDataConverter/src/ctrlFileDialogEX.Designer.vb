Partial Class ctrlFileDialogEx
    Inherits FileDialogExtenders.FileDialogControlBase

    Friend WithEvents chkEuroDecimal As System.Windows.Forms.CheckBox

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    Private Sub InitializeComponent()
        Me.chkEuroDecimal = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkEuroDecimal
        '
        Me.chkEuroDecimal.AutoSize = True
        Me.chkEuroDecimal.Location = New System.Drawing.Point(170, 3)
        Me.chkEuroDecimal.Name = "chkEuroDecimal"
        Me.chkEuroDecimal.Size = New System.Drawing.Size(217, 19)
        Me.chkEuroDecimal.TabIndex = 1
        Me.chkEuroDecimal.Text = "Saved in European Decimal format"
        Me.chkEuroDecimal.UseVisualStyleBackColor = True
        '
        'ctrlFileDialogEx
        '
        Me.Controls.Add(Me.chkEuroDecimal)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ctrlFileDialogEx"
        Me.Size = New System.Drawing.Size(439, 29)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
