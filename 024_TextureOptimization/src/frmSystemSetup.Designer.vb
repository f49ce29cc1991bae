<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSystemSetup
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.chkSpecificSollaTor = New System.Windows.Forms.CheckBox()
        Me.txtSollaTorPath = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkMTinGeneratingDots = New System.Windows.Forms.CheckBox()
        Me.chkMTinMDSmooth = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Controls.Add(Me.TrackBar1)
        Me.GroupBox1.Location = New System.Drawing.Point(26, 18)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(405, 95)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Simutaneous SollaTor Running Number"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(159, 61)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(89, 25)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = "1/1"
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(19, 31)
        Me.TrackBar1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TrackBar1.Maximum = 1
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(369, 45)
        Me.TrackBar1.TabIndex = 0
        Me.TrackBar1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBar1.Value = 1
        '
        'chkSpecificSollaTor
        '
        Me.chkSpecificSollaTor.AutoSize = True
        Me.chkSpecificSollaTor.Location = New System.Drawing.Point(30, 132)
        Me.chkSpecificSollaTor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkSpecificSollaTor.Name = "chkSpecificSollaTor"
        Me.chkSpecificSollaTor.Size = New System.Drawing.Size(145, 19)
        Me.chkSpecificSollaTor.TabIndex = 1
        Me.chkSpecificSollaTor.Text = "Specify SollaTor path"
        Me.chkSpecificSollaTor.UseVisualStyleBackColor = True
        '
        'txtSollaTorPath
        '
        Me.txtSollaTorPath.Location = New System.Drawing.Point(44, 160)
        Me.txtSollaTorPath.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtSollaTorPath.Name = "txtSollaTorPath"
        Me.txtSollaTorPath.Size = New System.Drawing.Size(329, 21)
        Me.txtSollaTorPath.TabIndex = 2
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(392, 160)
        Me.btnBrowse.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(63, 26)
        Me.btnBrowse.TabIndex = 3
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkMTinMDSmooth)
        Me.GroupBox2.Controls.Add(Me.chkMTinGeneratingDots)
        Me.GroupBox2.Location = New System.Drawing.Point(26, 205)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox2.Size = New System.Drawing.Size(454, 82)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Multi-threads support"
        '
        'chkMTinGeneratingDots
        '
        Me.chkMTinGeneratingDots.AutoSize = True
        Me.chkMTinGeneratingDots.Location = New System.Drawing.Point(34, 22)
        Me.chkMTinGeneratingDots.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkMTinGeneratingDots.Name = "chkMTinGeneratingDots"
        Me.chkMTinGeneratingDots.Size = New System.Drawing.Size(214, 19)
        Me.chkMTinGeneratingDots.TabIndex = 0
        Me.chkMTinGeneratingDots.Text = "Generate dots using multi-threads"
        Me.chkMTinGeneratingDots.UseVisualStyleBackColor = True
        '
        'chkMTinMDSmooth
        '
        Me.chkMTinMDSmooth.AutoSize = True
        Me.chkMTinMDSmooth.Location = New System.Drawing.Point(34, 49)
        Me.chkMTinMDSmooth.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkMTinMDSmooth.Name = "chkMTinMDSmooth"
        Me.chkMTinMDSmooth.Size = New System.Drawing.Size(199, 19)
        Me.chkMTinMDSmooth.TabIndex = 1
        Me.chkMTinMDSmooth.Text = "MD smooth using multi-threads"
        Me.chkMTinMDSmooth.UseVisualStyleBackColor = True
        '
        'frmSystemSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(510, 308)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtSollaTorPath)
        Me.Controls.Add(Me.chkSpecificSollaTor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmSystemSetup"
        Me.Text = "System Parameters Setup"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents chkSpecificSollaTor As System.Windows.Forms.CheckBox
    Friend WithEvents txtSollaTorPath As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkMTinMDSmooth As System.Windows.Forms.CheckBox
    Friend WithEvents chkMTinGeneratingDots As System.Windows.Forms.CheckBox
End Class
