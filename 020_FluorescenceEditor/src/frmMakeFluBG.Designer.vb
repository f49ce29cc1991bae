<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMakeFluBG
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
        Me.Button2 = New System.Windows.Forms.Button
        Me.cbName = New System.Windows.Forms.ComboBox
        Me.cbCatalog = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBoxDescription = New System.Windows.Forms.TextBox
        Me.TextBoxPeakMolarExt = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBoxQuantumEff = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(394, 17)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(26, 22)
        Me.Button3.TabIndex = 54
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'cbAutoGetPath
        '
        Me.cbAutoGetPath.AutoSize = True
        Me.cbAutoGetPath.Checked = True
        Me.cbAutoGetPath.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAutoGetPath.Location = New System.Drawing.Point(427, 20)
        Me.cbAutoGetPath.Name = "cbAutoGetPath"
        Me.cbAutoGetPath.Size = New System.Drawing.Size(47, 16)
        Me.cbAutoGetPath.TabIndex = 53
        Me.cbAutoGetPath.Text = "Auto"
        Me.cbAutoGetPath.UseVisualStyleBackColor = True
        '
        'TextBoxSQLitePath
        '
        Me.TextBoxSQLitePath.BackColor = System.Drawing.SystemColors.Control
        Me.TextBoxSQLitePath.Location = New System.Drawing.Point(152, 17)
        Me.TextBoxSQLitePath.Name = "TextBoxSQLitePath"
        Me.TextBoxSQLitePath.ReadOnly = True
        Me.TextBoxSQLitePath.Size = New System.Drawing.Size(236, 22)
        Me.TextBoxSQLitePath.TabIndex = 52
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 12)
        Me.Label2.TabIndex = 51
        Me.Label2.Text = "SollaTor Database File Path:"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(407, 172)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(84, 23)
        Me.Button2.TabIndex = 50
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'cbName
        '
        Me.cbName.FormattingEnabled = True
        Me.cbName.Location = New System.Drawing.Point(348, 48)
        Me.cbName.Name = "cbName"
        Me.cbName.Size = New System.Drawing.Size(145, 20)
        Me.cbName.TabIndex = 49
        Me.cbName.Text = "<Select Property>"
        '
        'cbCatalog
        '
        Me.cbCatalog.FormattingEnabled = True
        Me.cbCatalog.Location = New System.Drawing.Point(90, 48)
        Me.cbCatalog.Name = "cbCatalog"
        Me.cbCatalog.Size = New System.Drawing.Size(145, 20)
        Me.cbCatalog.TabIndex = 48
        Me.cbCatalog.Text = "<Select Catalog>"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 80)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 12)
        Me.Label8.TabIndex = 44
        Me.Label8.Text = "Description:"
        '
        'TextBoxDescription
        '
        Me.TextBoxDescription.Location = New System.Drawing.Point(91, 76)
        Me.TextBoxDescription.Multiline = True
        Me.TextBoxDescription.Name = "TextBoxDescription"
        Me.TextBoxDescription.ReadOnly = True
        Me.TextBoxDescription.Size = New System.Drawing.Size(403, 55)
        Me.TextBoxDescription.TabIndex = 39
        '
        'TextBoxPeakMolarExt
        '
        Me.TextBoxPeakMolarExt.Enabled = False
        Me.TextBoxPeakMolarExt.Location = New System.Drawing.Point(334, 138)
        Me.TextBoxPeakMolarExt.Name = "TextBoxPeakMolarExt"
        Me.TextBoxPeakMolarExt.ReadOnly = True
        Me.TextBoxPeakMolarExt.Size = New System.Drawing.Size(69, 22)
        Me.TextBoxPeakMolarExt.TabIndex = 41
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 51)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 12)
        Me.Label1.TabIndex = 42
        Me.Label1.Text = "Catalog Name:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(267, 51)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(78, 12)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Property Name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 141)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 12)
        Me.Label4.TabIndex = 45
        Me.Label4.Text = "Quantum Efficiency:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(409, 141)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 12)
        Me.Label6.TabIndex = 47
        Me.Label6.Text = "[liter/(mole*cm)]"
        '
        'TextBoxQuantumEff
        '
        Me.TextBoxQuantumEff.Location = New System.Drawing.Point(120, 137)
        Me.TextBoxQuantumEff.Name = "TextBoxQuantumEff"
        Me.TextBoxQuantumEff.ReadOnly = True
        Me.TextBoxQuantumEff.Size = New System.Drawing.Size(81, 22)
        Me.TextBoxQuantumEff.TabIndex = 40
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(216, 141)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 12)
        Me.Label5.TabIndex = 46
        Me.Label5.Text = "Peak Molar Extinction:"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(269, 172)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(121, 23)
        Me.Button1.TabIndex = 38
        Me.Button1.Text = "Generate Bitmap"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "Database File (*.db)|*.db"
        '
        'frmMakeFluBG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 207)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.cbAutoGetPath)
        Me.Controls.Add(Me.TextBoxSQLitePath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.cbName)
        Me.Controls.Add(Me.cbCatalog)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TextBoxDescription)
        Me.Controls.Add(Me.TextBoxPeakMolarExt)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextBoxQuantumEff)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button1)
        Me.Name = "frmMakeFluBG"
        Me.Text = "Fluorescence Property Plot"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents cbAutoGetPath As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxSQLitePath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents cbName As System.Windows.Forms.ComboBox
    Friend WithEvents cbCatalog As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDescription As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPeakMolarExt As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBoxQuantumEff As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
