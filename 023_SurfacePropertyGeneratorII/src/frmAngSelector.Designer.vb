<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAngSelector
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ctrlAngSelector = New ctrlAngularCompass.InteractiveAngularSelector()
        Me.CBox_AziAngle = New System.Windows.Forms.ComboBox()
        Me.txtNewAngle = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ctrlAngSelector
        '
        Me.ctrlAngSelector.Location = New System.Drawing.Point(6, 6)
        Me.ctrlAngSelector.Name = "ctrlAngSelector"
        Me.ctrlAngSelector.Size = New System.Drawing.Size(200, 200)
        Me.ctrlAngSelector.TabIndex = 0
        '
        'CBox_AziAngle
        '
        Me.CBox_AziAngle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBox_AziAngle.Location = New System.Drawing.Point(6, 212)
        Me.CBox_AziAngle.Name = "CBox_AziAngle"
        Me.CBox_AziAngle.Size = New System.Drawing.Size(80, 21)
        Me.CBox_AziAngle.TabIndex = 1
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(92, 211)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(114, 23)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Remove"
        '
        'txtNewAngle
        '
        Me.txtNewAngle.Location = New System.Drawing.Point(6, 240)
        Me.txtNewAngle.Name = "txtNewAngle"
        Me.txtNewAngle.Size = New System.Drawing.Size(80, 20)
        Me.txtNewAngle.TabIndex = 3
        Me.txtNewAngle.Text = "90"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(92, 239)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(114, 23)
        Me.btnAdd.TabIndex = 4
        Me.btnAdd.Text = "Add azimuth"
        '
        'frmAngSelector
        '
        Me.ClientSize = New System.Drawing.Size(212, 268)
        Me.Controls.Add(Me.ctrlAngSelector)
        Me.Controls.Add(Me.CBox_AziAngle)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.txtNewAngle)
        Me.Controls.Add(Me.btnAdd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmAngSelector"
        Me.Text = "Azimuth slices"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents ctrlAngSelector As ctrlAngularCompass.InteractiveAngularSelector
    Friend WithEvents CBox_AziAngle As System.Windows.Forms.ComboBox
    Friend WithEvents txtNewAngle As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
End Class
