<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWavelengthList
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgvWVs = New System.Windows.Forms.DataGridView()
        Me.txtWV = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtWeight = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.chkHelper = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnSample = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSampleNum = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkSetRef2 = New System.Windows.Forms.CheckBox()
        Me.chkSetRef1 = New System.Windows.Forms.CheckBox()
        Me.txtWV1 = New System.Windows.Forms.TextBox()
        Me.txtWV2 = New System.Windows.Forms.TextBox()
        Me.txtInt1 = New System.Windows.Forms.TextBox()
        Me.txtInt2 = New System.Windows.Forms.TextBox()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.pbColorBlock = New System.Windows.Forms.PictureBox()
        Me.cboPhotometricUnit = New System.Windows.Forms.ComboBox()
        Me.LabelUnit = New System.Windows.Forms.Label()
        Me.lblColorInfo = New System.Windows.Forms.Label()
        Me.grpValueSetting = New System.Windows.Forms.GroupBox()
        Me.cboSpectrumType = New System.Windows.Forms.ComboBox()
        Me.ctrlSpectrum = New ctrlSpectrumDisplay.ctrlSpectrumDisplay()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblCRI = New System.Windows.Forms.Label()
        Me.lblHoverMsg = New System.Windows.Forms.Label()
        Me.txtRefCCT = New System.Windows.Forms.TextBox()
        CType(Me.dgvWVs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pbColorBlock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpValueSetting.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvWVs
        '
        Me.dgvWVs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvWVs.Location = New System.Drawing.Point(12, 64)
        Me.dgvWVs.Name = "dgvWVs"
        Me.dgvWVs.RowTemplate.Height = 24
        Me.dgvWVs.Size = New System.Drawing.Size(194, 316)
        Me.dgvWVs.TabIndex = 0
        '
        'txtWV
        '
        Me.txtWV.Location = New System.Drawing.Point(31, 34)
        Me.txtWV.Name = "txtWV"
        Me.txtWV.Size = New System.Drawing.Size(117, 21)
        Me.txtWV.TabIndex = 2
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(165, 35)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(38, 22)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 15)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Spectrum data:"
        '
        'txtWeight
        '
        Me.txtWeight.Location = New System.Drawing.Point(31, 77)
        Me.txtWeight.Name = "txtWeight"
        Me.txtWeight.Size = New System.Drawing.Size(117, 21)
        Me.txtWeight.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 15)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Wavelength:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Weight:"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(165, 63)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(38, 22)
        Me.btnDelete.TabIndex = 8
        Me.btnDelete.Text = "Del"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'chkHelper
        '
        Me.chkHelper.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkHelper.Location = New System.Drawing.Point(372, 355)
        Me.chkHelper.Name = "chkHelper"
        Me.chkHelper.Size = New System.Drawing.Size(71, 24)
        Me.chkHelper.TabIndex = 9
        Me.chkHelper.Text = "Helper>>"
        Me.chkHelper.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkHelper.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.btnSample)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtSampleNum)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.chkSetRef2)
        Me.GroupBox1.Controls.Add(Me.chkSetRef1)
        Me.GroupBox1.Controls.Add(Me.txtWV1)
        Me.GroupBox1.Controls.Add(Me.txtWV2)
        Me.GroupBox1.Controls.Add(Me.txtInt1)
        Me.GroupBox1.Controls.Add(Me.txtInt2)
        Me.GroupBox1.Location = New System.Drawing.Point(455, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1, 362)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Spectrum input helper"
        '
        'btnSample
        '
        Me.btnSample.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSample.Location = New System.Drawing.Point(-89, 334)
        Me.btnSample.Name = "btnSample"
        Me.btnSample.Size = New System.Drawing.Size(73, 20)
        Me.btnSample.TabIndex = 57
        Me.btnSample.Text = "Sample"
        Me.btnSample.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(-93, 286)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(77, 15)
        Me.Label6.TabIndex = 56
        Me.Label6.Text = "Auto Sample"
        '
        'txtSampleNum
        '
        Me.txtSampleNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSampleNum.Location = New System.Drawing.Point(-76, 304)
        Me.txtSampleNum.Name = "txtSampleNum"
        Me.txtSampleNum.Size = New System.Drawing.Size(42, 21)
        Me.txtSampleNum.TabIndex = 55
        Me.txtSampleNum.Text = "10"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(-157, 286)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 15)
        Me.Label5.TabIndex = 54
        Me.Label5.Text = "Intensity"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(-238, 286)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 15)
        Me.Label4.TabIndex = 53
        Me.Label4.Text = "Wavelength"
        '
        'chkSetRef2
        '
        Me.chkSetRef2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSetRef2.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetRef2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetRef2.Location = New System.Drawing.Point(-325, 334)
        Me.chkSetRef2.Name = "chkSetRef2"
        Me.chkSetRef2.Size = New System.Drawing.Size(84, 22)
        Me.chkSetRef2.TabIndex = 52
        Me.chkSetRef2.Text = "Set Ref 2"
        Me.chkSetRef2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSetRef2.UseVisualStyleBackColor = True
        '
        'chkSetRef1
        '
        Me.chkSetRef1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSetRef1.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetRef1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetRef1.Location = New System.Drawing.Point(-325, 306)
        Me.chkSetRef1.Name = "chkSetRef1"
        Me.chkSetRef1.Size = New System.Drawing.Size(84, 22)
        Me.chkSetRef1.TabIndex = 51
        Me.chkSetRef1.Text = "Set Ref 1"
        Me.chkSetRef1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSetRef1.UseVisualStyleBackColor = True
        '
        'txtWV1
        '
        Me.txtWV1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWV1.Location = New System.Drawing.Point(-230, 306)
        Me.txtWV1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtWV1.Name = "txtWV1"
        Me.txtWV1.Size = New System.Drawing.Size(54, 21)
        Me.txtWV1.TabIndex = 47
        Me.txtWV1.Text = "0.4"
        Me.txtWV1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtWV2
        '
        Me.txtWV2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWV2.Location = New System.Drawing.Point(-230, 334)
        Me.txtWV2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtWV2.Name = "txtWV2"
        Me.txtWV2.Size = New System.Drawing.Size(54, 21)
        Me.txtWV2.TabIndex = 49
        Me.txtWV2.Text = "0.8"
        Me.txtWV2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtInt1
        '
        Me.txtInt1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInt1.Location = New System.Drawing.Point(-158, 306)
        Me.txtInt1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtInt1.Name = "txtInt1"
        Me.txtInt1.Size = New System.Drawing.Size(54, 21)
        Me.txtInt1.TabIndex = 48
        Me.txtInt1.Text = "0.0"
        Me.txtInt1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtInt2
        '
        Me.txtInt2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInt2.Location = New System.Drawing.Point(-158, 334)
        Me.txtInt2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.txtInt2.Name = "txtInt2"
        Me.txtInt2.Size = New System.Drawing.Size(54, 21)
        Me.txtInt2.TabIndex = 50
        Me.txtInt2.Text = "1.0"
        Me.txtInt2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(151, 38)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(55, 20)
        Me.btnClear.TabIndex = 12
        Me.btnClear.Text = "Reset"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'pbColorBlock
        '
        Me.pbColorBlock.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbColorBlock.Location = New System.Drawing.Point(362, 155)
        Me.pbColorBlock.Name = "pbColorBlock"
        Me.pbColorBlock.Size = New System.Drawing.Size(72, 24)
        Me.pbColorBlock.TabIndex = 14
        Me.pbColorBlock.TabStop = False
        '
        'cboPhotometricUnit
        '
        Me.cboPhotometricUnit.FormattingEnabled = True
        Me.cboPhotometricUnit.Items.AddRange(New Object() {"Radiometric", "Photometric"})
        Me.cboPhotometricUnit.Location = New System.Drawing.Point(250, 156)
        Me.cboPhotometricUnit.Name = "cboPhotometricUnit"
        Me.cboPhotometricUnit.Size = New System.Drawing.Size(95, 23)
        Me.cboPhotometricUnit.TabIndex = 15
        '
        'LabelUnit
        '
        Me.LabelUnit.AutoSize = True
        Me.LabelUnit.Location = New System.Drawing.Point(212, 159)
        Me.LabelUnit.Name = "LabelUnit"
        Me.LabelUnit.Size = New System.Drawing.Size(32, 15)
        Me.LabelUnit.TabIndex = 16
        Me.LabelUnit.Text = "Unit:"
        '
        'lblColorInfo
        '
        Me.lblColorInfo.AutoSize = True
        Me.lblColorInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblColorInfo.Location = New System.Drawing.Point(372, 157)
        Me.lblColorInfo.Name = "lblColorInfo"
        Me.lblColorInfo.Size = New System.Drawing.Size(47, 17)
        Me.lblColorInfo.TabIndex = 17
        Me.lblColorInfo.Text = "Label8"
        Me.lblColorInfo.Visible = False
        '
        'grpValueSetting
        '
        Me.grpValueSetting.Controls.Add(Me.Label2)
        Me.grpValueSetting.Controls.Add(Me.txtWV)
        Me.grpValueSetting.Controls.Add(Me.btnAdd)
        Me.grpValueSetting.Controls.Add(Me.txtWeight)
        Me.grpValueSetting.Controls.Add(Me.Label3)
        Me.grpValueSetting.Controls.Add(Me.btnDelete)
        Me.grpValueSetting.Location = New System.Drawing.Point(216, 43)
        Me.grpValueSetting.Name = "grpValueSetting"
        Me.grpValueSetting.Size = New System.Drawing.Size(218, 108)
        Me.grpValueSetting.TabIndex = 23
        Me.grpValueSetting.TabStop = False
        '
        'cboSpectrumType
        '
        Me.cboSpectrumType.FormattingEnabled = True
        Me.cboSpectrumType.Items.AddRange(New Object() {"Table", "Rectangular", "Gaussian"})
        Me.cboSpectrumType.Location = New System.Drawing.Point(106, 9)
        Me.cboSpectrumType.Name = "cboSpectrumType"
        Me.cboSpectrumType.Size = New System.Drawing.Size(100, 23)
        Me.cboSpectrumType.TabIndex = 24
        '
        'ctrlSpectrum
        '
        Me.ctrlSpectrum.DisplaySamplingBarOrNot = True
        Me.ctrlSpectrum.Location = New System.Drawing.Point(216, 182)
        Me.ctrlSpectrum.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ctrlSpectrum.MaxIntensity = 1.1R
        Me.ctrlSpectrum.MaxWavelength = 0.85R
        Me.ctrlSpectrum.MinIntensity = 0.0R
        Me.ctrlSpectrum.MinWavelength = 0.3R
        Me.ctrlSpectrum.Name = "ctrlSpectrum"
        Me.ctrlSpectrum.Size = New System.Drawing.Size(218, 168)
        Me.ctrlSpectrum.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 15)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Spectrum type:"
        '
        'lblCRI
        '
        Me.lblCRI.AutoSize = True
        Me.lblCRI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCRI.Location = New System.Drawing.Point(212, 360)
        Me.lblCRI.Name = "lblCRI"
        Me.lblCRI.Size = New System.Drawing.Size(99, 17)
        Me.lblCRI.TabIndex = 29
        Me.lblCRI.Text = "Ref. CCT: K CRI:"
        '
        'lblHoverMsg
        '
        Me.lblHoverMsg.AutoSize = True
        Me.lblHoverMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHoverMsg.Location = New System.Drawing.Point(89, 333)
        Me.lblHoverMsg.Name = "lblHoverMsg"
        Me.lblHoverMsg.Size = New System.Drawing.Size(345, 17)
        Me.lblHoverMsg.TabIndex = 30
        Me.lblHoverMsg.Text = "Double Click to redefine reference CCT(K) for CRI calculation."
        Me.lblHoverMsg.Visible = False
        '
        'txtRefCCT
        '
        Me.txtRefCCT.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRefCCT.Location = New System.Drawing.Point(215, 359)
        Me.txtRefCCT.Name = "txtRefCCT"
        Me.txtRefCCT.Size = New System.Drawing.Size(69, 20)
        Me.txtRefCCT.TabIndex = 9
        Me.txtRefCCT.Text = "0"
        Me.txtRefCCT.Visible = False
        '
        'frmWavelengthList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(438, 380)
        Me.Controls.Add(Me.txtRefCCT)
        Me.Controls.Add(Me.lblHoverMsg)
        Me.Controls.Add(Me.lblCRI)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cboSpectrumType)
        Me.Controls.Add(Me.grpValueSetting)
        Me.Controls.Add(Me.lblColorInfo)
        Me.Controls.Add(Me.LabelUnit)
        Me.Controls.Add(Me.cboPhotometricUnit)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.pbColorBlock)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.chkHelper)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ctrlSpectrum)
        Me.Controls.Add(Me.dgvWVs)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(454, 418)
        Me.MinimumSize = New System.Drawing.Size(454, 418)
        Me.Name = "frmWavelengthList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Wavelengths editor"
        CType(Me.dgvWVs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pbColorBlock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpValueSetting.ResumeLayout(False)
        Me.grpValueSetting.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvWVs As System.Windows.Forms.DataGridView
    Friend WithEvents ctrlSpectrum As ctrlSpectrumDisplay.ctrlSpectrumDisplay
    Friend WithEvents txtWV As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWeight As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents chkHelper As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkSetRef2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetRef1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtWV1 As System.Windows.Forms.TextBox
    Friend WithEvents txtWV2 As System.Windows.Forms.TextBox
    Friend WithEvents txtInt1 As System.Windows.Forms.TextBox
    Friend WithEvents txtInt2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtSampleNum As System.Windows.Forms.TextBox
    Friend WithEvents btnSample As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents pbColorBlock As System.Windows.Forms.PictureBox
    Friend WithEvents cboPhotometricUnit As System.Windows.Forms.ComboBox
    Friend WithEvents LabelUnit As System.Windows.Forms.Label
    Friend WithEvents lblColorInfo As System.Windows.Forms.Label
    Friend WithEvents grpValueSetting As System.Windows.Forms.GroupBox
    Friend WithEvents cboSpectrumType As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblCRI As System.Windows.Forms.Label
    Friend WithEvents lblHoverMsg As System.Windows.Forms.Label
    Friend WithEvents txtRefCCT As System.Windows.Forms.TextBox
End Class
