<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPanel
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtModelName = New System.Windows.Forms.TextBox()
        Me.btnBrowseModel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtObservePlane = New System.Windows.Forms.TextBox()
        Me.chkShowReptile = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtResultFolder = New System.Windows.Forms.TextBox()
        Me.btnBrowseFolder = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFilePrefix = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTextureFileName = New System.Windows.Forms.TextBox()
        Me.btnBrowseTexture = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbInitFixed = New System.Windows.Forms.RadioButton()
        Me.txtInitDensity = New System.Windows.Forms.TextBox()
        Me.rbInitTable = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtMaxDensity = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtMaxIteCnt = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtTargetErr = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtMaxNotBetter = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtModelName)
        Me.GroupBox1.Controls.Add(Me.btnBrowseModel)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtObservePlane)
        Me.GroupBox1.Controls.Add(Me.chkShowReptile)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(392, 104)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.Text = "SollaTor"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Model file:"
        '
        'txtModelName
        '
        Me.txtModelName.Location = New System.Drawing.Point(112, 22)
        Me.txtModelName.Name = "txtModelName"
        Me.txtModelName.Size = New System.Drawing.Size(240, 21)
        Me.txtModelName.TabIndex = 2
        '
        'btnBrowseModel
        '
        Me.btnBrowseModel.Location = New System.Drawing.Point(356, 21)
        Me.btnBrowseModel.Name = "btnBrowseModel"
        Me.btnBrowseModel.Size = New System.Drawing.Size(28, 23)
        Me.btnBrowseModel.TabIndex = 3
        Me.btnBrowseModel.Text = "..."
        Me.btnBrowseModel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Observation plane:"
        '
        'txtObservePlane
        '
        Me.txtObservePlane.Location = New System.Drawing.Point(112, 49)
        Me.txtObservePlane.Name = "txtObservePlane"
        Me.txtObservePlane.Size = New System.Drawing.Size(240, 21)
        Me.txtObservePlane.TabIndex = 5
        '
        'chkShowReptile
        '
        Me.chkShowReptile.Location = New System.Drawing.Point(112, 76)
        Me.chkShowReptile.Name = "chkShowReptile"
        Me.chkShowReptile.Size = New System.Drawing.Size(240, 20)
        Me.chkShowReptile.TabIndex = 6
        Me.chkShowReptile.Text = "Show RepTile while tracing"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtResultFolder)
        Me.GroupBox2.Controls.Add(Me.btnBrowseFolder)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtFilePrefix)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtTextureFileName)
        Me.GroupBox2.Controls.Add(Me.btnBrowseTexture)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 116)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(392, 104)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.Text = "Results"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 20)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Result folder:"
        '
        'txtResultFolder
        '
        Me.txtResultFolder.Location = New System.Drawing.Point(112, 22)
        Me.txtResultFolder.Name = "txtResultFolder"
        Me.txtResultFolder.Size = New System.Drawing.Size(240, 21)
        Me.txtResultFolder.TabIndex = 9
        '
        'btnBrowseFolder
        '
        Me.btnBrowseFolder.Location = New System.Drawing.Point(356, 21)
        Me.btnBrowseFolder.Name = "btnBrowseFolder"
        Me.btnBrowseFolder.Size = New System.Drawing.Size(28, 23)
        Me.btnBrowseFolder.TabIndex = 10
        Me.btnBrowseFolder.Text = "..."
        Me.btnBrowseFolder.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(104, 20)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "File prefix:"
        '
        'txtFilePrefix
        '
        Me.txtFilePrefix.Location = New System.Drawing.Point(112, 49)
        Me.txtFilePrefix.Name = "txtFilePrefix"
        Me.txtFilePrefix.Size = New System.Drawing.Size(240, 21)
        Me.txtFilePrefix.TabIndex = 12
        Me.txtFilePrefix.Text = "Result"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 20)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Texture file:"
        '
        'txtTextureFileName
        '
        Me.txtTextureFileName.Location = New System.Drawing.Point(112, 76)
        Me.txtTextureFileName.Name = "txtTextureFileName"
        Me.txtTextureFileName.Size = New System.Drawing.Size(240, 21)
        Me.txtTextureFileName.TabIndex = 14
        '
        'btnBrowseTexture
        '
        Me.btnBrowseTexture.Location = New System.Drawing.Point(356, 75)
        Me.btnBrowseTexture.Name = "btnBrowseTexture"
        Me.btnBrowseTexture.Size = New System.Drawing.Size(28, 23)
        Me.btnBrowseTexture.TabIndex = 15
        Me.btnBrowseTexture.Text = "..."
        Me.btnBrowseTexture.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbInitFixed)
        Me.GroupBox3.Controls.Add(Me.txtInitDensity)
        Me.GroupBox3.Controls.Add(Me.rbInitTable)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.txtMaxDensity)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 224)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(392, 80)
        Me.GroupBox3.TabIndex = 16
        Me.GroupBox3.Text = "Density"
        '
        'rbInitFixed
        '
        Me.rbInitFixed.Location = New System.Drawing.Point(8, 22)
        Me.rbInitFixed.Name = "rbInitFixed"
        Me.rbInitFixed.Size = New System.Drawing.Size(104, 20)
        Me.rbInitFixed.TabIndex = 17
        Me.rbInitFixed.Text = "Initial density:"
        Me.rbInitFixed.Checked = True
        '
        'txtInitDensity
        '
        Me.txtInitDensity.Location = New System.Drawing.Point(112, 21)
        Me.txtInitDensity.Name = "txtInitDensity"
        Me.txtInitDensity.Size = New System.Drawing.Size(80, 21)
        Me.txtInitDensity.TabIndex = 18
        Me.txtInitDensity.Text = "0.5"
        '
        'rbInitTable
        '
        Me.rbInitTable.Location = New System.Drawing.Point(200, 22)
        Me.rbInitTable.Name = "rbInitTable"
        Me.rbInitTable.Size = New System.Drawing.Size(184, 20)
        Me.rbInitTable.TabIndex = 19
        Me.rbInitTable.Text = "From Texture Generator"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 20)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Max density:"
        '
        'txtMaxDensity
        '
        Me.txtMaxDensity.Location = New System.Drawing.Point(112, 49)
        Me.txtMaxDensity.Name = "txtMaxDensity"
        Me.txtMaxDensity.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxDensity.TabIndex = 21
        Me.txtMaxDensity.Text = "1"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.txtMaxIteCnt)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.txtTargetErr)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.txtMaxNotBetter)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 308)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(392, 80)
        Me.GroupBox4.TabIndex = 22
        Me.GroupBox4.Text = "Iteration"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 20)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Max iterations:"
        '
        'txtMaxIteCnt
        '
        Me.txtMaxIteCnt.Location = New System.Drawing.Point(112, 22)
        Me.txtMaxIteCnt.Name = "txtMaxIteCnt"
        Me.txtMaxIteCnt.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxIteCnt.TabIndex = 24
        Me.txtMaxIteCnt.Text = "20"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(200, 24)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(104, 20)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Target error:"
        '
        'txtTargetErr
        '
        Me.txtTargetErr.Location = New System.Drawing.Point(304, 22)
        Me.txtTargetErr.Name = "txtTargetErr"
        Me.txtTargetErr.Size = New System.Drawing.Size(80, 21)
        Me.txtTargetErr.TabIndex = 26
        Me.txtTargetErr.Text = "0.01"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 51)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(180, 20)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Stop after iterations not better:"
        '
        'txtMaxNotBetter
        '
        Me.txtMaxNotBetter.Location = New System.Drawing.Point(200, 49)
        Me.txtMaxNotBetter.Name = "txtMaxNotBetter"
        Me.txtMaxNotBetter.Size = New System.Drawing.Size(80, 21)
        Me.txtMaxNotBetter.TabIndex = 28
        Me.txtMaxNotBetter.Text = "0"
        '
        'frmPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(408, 396)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmPanel"
        Me.Text = "Optimization Control Panel"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtModelName As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseModel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtObservePlane As System.Windows.Forms.TextBox
    Friend WithEvents chkShowReptile As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtResultFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseFolder As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFilePrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTextureFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseTexture As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbInitFixed As System.Windows.Forms.RadioButton
    Friend WithEvents txtInitDensity As System.Windows.Forms.TextBox
    Friend WithEvents rbInitTable As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMaxDensity As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtMaxIteCnt As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtTargetErr As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtMaxNotBetter As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
