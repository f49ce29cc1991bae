<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMakeSrcBG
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
        Me.Button3 = New System.Windows.Forms.Button
        Me.cbAutoGetPath = New System.Windows.Forms.CheckBox
        Me.TextBoxSQLitePath = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonC = New System.Windows.Forms.Button
        Me.cbName = New System.Windows.Forms.ComboBox
        Me.cbCatalog = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBoxDescription = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBoxSpectralType = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ButtonG = New System.Windows.Forms.Button
        Me.TextBoxAngularType = New System.Windows.Forms.TextBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(396, 17)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(26, 22)
        Me.Button3.TabIndex = 71
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'cbAutoGetPath
        '
        Me.cbAutoGetPath.AutoSize = True
        Me.cbAutoGetPath.Checked = True
        Me.cbAutoGetPath.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAutoGetPath.Location = New System.Drawing.Point(429, 20)
        Me.cbAutoGetPath.Name = "cbAutoGetPath"
        Me.cbAutoGetPath.Size = New System.Drawing.Size(47, 16)
        Me.cbAutoGetPath.TabIndex = 70
        Me.cbAutoGetPath.Text = "Auto"
        Me.cbAutoGetPath.UseVisualStyleBackColor = True
        '
        'TextBoxSQLitePath
        '
        Me.TextBoxSQLitePath.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxSQLitePath.Location = New System.Drawing.Point(154, 17)
        Me.TextBoxSQLitePath.Name = "TextBoxSQLitePath"
        Me.TextBoxSQLitePath.ReadOnly = True
        Me.TextBoxSQLitePath.Size = New System.Drawing.Size(236, 22)
        Me.TextBoxSQLitePath.TabIndex = 69
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 12)
        Me.Label2.TabIndex = 68
        Me.Label2.Text = "SollaTor Database File Path:"
        '
        'ButtonC
        '
        Me.ButtonC.Location = New System.Drawing.Point(409, 172)
        Me.ButtonC.Name = "ButtonC"
        Me.ButtonC.Size = New System.Drawing.Size(84, 23)
        Me.ButtonC.TabIndex = 67
        Me.ButtonC.Text = "Cancel"
        Me.ButtonC.UseVisualStyleBackColor = True
        '
        'cbName
        '
        Me.cbName.FormattingEnabled = True
        Me.cbName.Location = New System.Drawing.Point(350, 48)
        Me.cbName.Name = "cbName"
        Me.cbName.Size = New System.Drawing.Size(145, 20)
        Me.cbName.TabIndex = 66
        Me.cbName.Text = "<Select Source>"
        '
        'cbCatalog
        '
        Me.cbCatalog.FormattingEnabled = True
        Me.cbCatalog.Location = New System.Drawing.Point(92, 48)
        Me.cbCatalog.Name = "cbCatalog"
        Me.cbCatalog.Size = New System.Drawing.Size(145, 20)
        Me.cbCatalog.TabIndex = 65
        Me.cbCatalog.Text = "<Select Catalog>"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 12)
        Me.Label8.TabIndex = 61
        Me.Label8.Text = "Description:"
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(93, 76)
        Me.TextBoxDescription.Multiline = True
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.ReadOnly = True
        Me.TextBoxDescription.Size = New System.Drawing.Size(403, 55)
        Me.TextBoxDescription.TabIndex = 56
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 12)
        Me.Label1.TabIndex = 59
        Me.Label1.Text = "Catalog Name:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(269, 51)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(78, 12)
        Me.Label7.TabIndex = 60
        Me.Label7.Text = "Property Name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 141)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 12)
        Me.Label4.TabIndex = 62
        Me.Label4.Text = "Spectral Type:"
        '
        'TextBoxSpectralType
        '
        Me.TextBoxSpectralType.Location = New System.Drawing.Point(93, 137)
        Me.TextBoxSpectralType.Name = "TextBoxSpectralType"
        Me.TextBoxSpectralType.ReadOnly = True
        Me.TextBoxSpectralType.Size = New System.Drawing.Size(144, 22)
        Me.TextBoxSpectralType.TabIndex = 57
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(274, 141)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 12)
        Me.Label5.TabIndex = 63
        Me.Label5.Text = "Angular Type:"
        '
        'ButtonG
        '
        Me.ButtonG.Location = New System.Drawing.Point(233, 172)
        Me.ButtonG.Name = "ButtonG"
        Me.ButtonG.Size = New System.Drawing.Size(159, 23)
        Me.ButtonG.TabIndex = 55
        Me.ButtonG.Text = "Generate Spectrum Bitmap"
        Me.ButtonG.UseVisualStyleBackColor = True
        '
        'TextBoxAngularType
        '
        Me.TextBoxAngularType.Location = New System.Drawing.Point(350, 137)
        Me.TextBoxAngularType.Name = "TextBoxAngularType"
        Me.TextBoxAngularType.ReadOnly = True
        Me.TextBoxAngularType.Size = New System.Drawing.Size(143, 22)
        Me.TextBoxAngularType.TabIndex = 72
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmMakeSrcBG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 204)
        Me.Controls.Add(Me.TextBoxAngularType)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cbAutoGetPath)
        Me.Controls.Add(Me.TextBoxSQLitePath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ButtonC)
        Me.Controls.Add(Me.cbName)
        Me.Controls.Add(Me.cbCatalog)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TextBoxDescription)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxSpectralType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ButtonG)
        Me.Name = "frmMakeSrcBG"
        Me.Text = "Surface Source Property Plot"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents cbAutoGetPath As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxSQLitePath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonC As System.Windows.Forms.Button
    Friend WithEvents cbName As System.Windows.Forms.ComboBox
    Friend WithEvents cbCatalog As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxSpectralType As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ButtonG As System.Windows.Forms.Button
    Friend WithEvents TextBoxAngularType As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
