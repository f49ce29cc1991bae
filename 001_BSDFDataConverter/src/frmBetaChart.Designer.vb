<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBetaChart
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

    '注意:  以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBetaChart))
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkAutoFitting = New System.Windows.Forms.CheckBox
        Me.txtA = New System.Windows.Forms.TextBox
        Me.txtB = New System.Windows.Forms.TextBox
        Me.txtg = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.lblErr = New System.Windows.Forms.Label
        Me.Txt_ExpIntegral = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button_Hide_Y = New System.Windows.Forms.Button
        Me.TextBox_YAxis_Min = New System.Windows.Forms.TextBox
        Me.TextBox_YAxis_Max = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.CheckBox_AutoScale_Y = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Button_Hide_X = New System.Windows.Forms.Button
        Me.TextBox_XAxis_Min = New System.Windows.Forms.TextBox
        Me.TextBox_XAxis_Max = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.CheckBox_AutoScale_X = New System.Windows.Forms.CheckBox
        Me.BSDFChart = New ControL_GraphChart2D.Chart2D
        Me.Btn_Refit = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 376)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(17, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "A:"
        '
        'chkAutoFitting
        '
        Me.chkAutoFitting.AutoSize = True
        Me.chkAutoFitting.Checked = True
        Me.chkAutoFitting.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoFitting.Location = New System.Drawing.Point(13, 5)
        Me.chkAutoFitting.Name = "chkAutoFitting"
        Me.chkAutoFitting.Size = New System.Drawing.Size(173, 19)
        Me.chkAutoFitting.TabIndex = 2
        Me.chkAutoFitting.Text = "Auto fitting ABg parameters"
        Me.chkAutoFitting.UseVisualStyleBackColor = True
        '
        'txtA
        '
        Me.txtA.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtA.Location = New System.Drawing.Point(34, 373)
        Me.txtA.Name = "txtA"
        Me.txtA.Size = New System.Drawing.Size(66, 21)
        Me.txtA.TabIndex = 3
        '
        'txtB
        '
        Me.txtB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtB.Location = New System.Drawing.Point(126, 373)
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(66, 21)
        Me.txtB.TabIndex = 4
        '
        'txtg
        '
        Me.txtg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtg.Location = New System.Drawing.Point(219, 373)
        Me.txtg.Name = "txtg"
        Me.txtg.Size = New System.Drawing.Size(66, 21)
        Me.txtg.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(106, 376)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(18, 15)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "B:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(200, 376)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "g:"
        '
        'btnUpdate
        '
        Me.btnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate.Location = New System.Drawing.Point(296, 371)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(68, 24)
        Me.btnUpdate.TabIndex = 8
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'lblErr
        '
        Me.lblErr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblErr.AutoSize = True
        Me.lblErr.Location = New System.Drawing.Point(375, 376)
        Me.lblErr.Name = "lblErr"
        Me.lblErr.Size = New System.Drawing.Size(37, 15)
        Me.lblErr.TabIndex = 9
        Me.lblErr.Text = "Error:"
        '
        'Txt_ExpIntegral
        '
        Me.Txt_ExpIntegral.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Txt_ExpIntegral.Enabled = False
        Me.Txt_ExpIntegral.Location = New System.Drawing.Point(625, 373)
        Me.Txt_ExpIntegral.Name = "Txt_ExpIntegral"
        Me.Txt_ExpIntegral.Size = New System.Drawing.Size(66, 21)
        Me.Txt_ExpIntegral.TabIndex = 11
        Me.Txt_ExpIntegral.Text = "0"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(477, 376)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(145, 15)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Estimated BSDF Integral:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Beige
        Me.GroupBox1.Controls.Add(Me.Button_Hide_Y)
        Me.GroupBox1.Controls.Add(Me.TextBox_YAxis_Min)
        Me.GroupBox1.Controls.Add(Me.TextBox_YAxis_Max)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.CheckBox_AutoScale_Y)
        Me.GroupBox1.Location = New System.Drawing.Point(266, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(407, 35)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Y Axis (BSDF Value)"
        Me.GroupBox1.Visible = False
        '
        'Button_Hide_Y
        '
        Me.Button_Hide_Y.Location = New System.Drawing.Point(332, 10)
        Me.Button_Hide_Y.Name = "Button_Hide_Y"
        Me.Button_Hide_Y.Size = New System.Drawing.Size(69, 23)
        Me.Button_Hide_Y.TabIndex = 15
        Me.Button_Hide_Y.Text = "Hide"
        Me.Button_Hide_Y.UseVisualStyleBackColor = True
        '
        'TextBox_YAxis_Min
        '
        Me.TextBox_YAxis_Min.Enabled = False
        Me.TextBox_YAxis_Min.Location = New System.Drawing.Point(250, 11)
        Me.TextBox_YAxis_Min.Name = "TextBox_YAxis_Min"
        Me.TextBox_YAxis_Min.Size = New System.Drawing.Size(75, 21)
        Me.TextBox_YAxis_Min.TabIndex = 14
        Me.TextBox_YAxis_Min.Text = "0.01"
        Me.TextBox_YAxis_Min.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_YAxis_Max
        '
        Me.TextBox_YAxis_Max.Enabled = False
        Me.TextBox_YAxis_Max.Location = New System.Drawing.Point(138, 11)
        Me.TextBox_YAxis_Max.Name = "TextBox_YAxis_Max"
        Me.TextBox_YAxis_Max.Size = New System.Drawing.Size(75, 21)
        Me.TextBox_YAxis_Max.TabIndex = 13
        Me.TextBox_YAxis_Max.Text = "1"
        Me.TextBox_YAxis_Max.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(215, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 15)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Min:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(101, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 15)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Max:"
        '
        'CheckBox_AutoScale_Y
        '
        Me.CheckBox_AutoScale_Y.AutoSize = True
        Me.CheckBox_AutoScale_Y.Checked = True
        Me.CheckBox_AutoScale_Y.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_AutoScale_Y.Location = New System.Drawing.Point(12, 14)
        Me.CheckBox_AutoScale_Y.Name = "CheckBox_AutoScale_Y"
        Me.CheckBox_AutoScale_Y.Size = New System.Drawing.Size(81, 19)
        Me.CheckBox_AutoScale_Y.TabIndex = 0
        Me.CheckBox_AutoScale_Y.Text = "AutoScale"
        Me.CheckBox_AutoScale_Y.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.Button_Hide_X)
        Me.GroupBox2.Controls.Add(Me.TextBox_XAxis_Min)
        Me.GroupBox2.Controls.Add(Me.TextBox_XAxis_Max)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.CheckBox_AutoScale_X)
        Me.GroupBox2.Location = New System.Drawing.Point(266, 32)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(407, 35)
        Me.GroupBox2.TabIndex = 16
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "X Axis (Beta Value)"
        Me.GroupBox2.Visible = False
        '
        'Button_Hide_X
        '
        Me.Button_Hide_X.Location = New System.Drawing.Point(332, 10)
        Me.Button_Hide_X.Name = "Button_Hide_X"
        Me.Button_Hide_X.Size = New System.Drawing.Size(69, 23)
        Me.Button_Hide_X.TabIndex = 15
        Me.Button_Hide_X.Text = "Hide"
        Me.Button_Hide_X.UseVisualStyleBackColor = True
        '
        'TextBox_XAxis_Min
        '
        Me.TextBox_XAxis_Min.Enabled = False
        Me.TextBox_XAxis_Min.Location = New System.Drawing.Point(250, 11)
        Me.TextBox_XAxis_Min.Name = "TextBox_XAxis_Min"
        Me.TextBox_XAxis_Min.Size = New System.Drawing.Size(75, 21)
        Me.TextBox_XAxis_Min.TabIndex = 14
        Me.TextBox_XAxis_Min.Text = "0.01"
        Me.TextBox_XAxis_Min.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_XAxis_Max
        '
        Me.TextBox_XAxis_Max.Enabled = False
        Me.TextBox_XAxis_Max.Location = New System.Drawing.Point(138, 11)
        Me.TextBox_XAxis_Max.Name = "TextBox_XAxis_Max"
        Me.TextBox_XAxis_Max.Size = New System.Drawing.Size(75, 21)
        Me.TextBox_XAxis_Max.TabIndex = 13
        Me.TextBox_XAxis_Max.Text = "1"
        Me.TextBox_XAxis_Max.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(215, 14)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Min:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(101, 14)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 15)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Max:"
        '
        'CheckBox_AutoScale_X
        '
        Me.CheckBox_AutoScale_X.AutoSize = True
        Me.CheckBox_AutoScale_X.Checked = True
        Me.CheckBox_AutoScale_X.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_AutoScale_X.Location = New System.Drawing.Point(12, 14)
        Me.CheckBox_AutoScale_X.Name = "CheckBox_AutoScale_X"
        Me.CheckBox_AutoScale_X.Size = New System.Drawing.Size(81, 19)
        Me.CheckBox_AutoScale_X.TabIndex = 0
        Me.CheckBox_AutoScale_X.Text = "AutoScale"
        Me.CheckBox_AutoScale_X.UseVisualStyleBackColor = True
        '
        'BSDFChart
        '
        Me.BSDFChart._AT_Scale_x = True
        Me.BSDFChart._AT_Scale_y = True
        Me.BSDFChart._AxisLabel_x = "X Axis"
        Me.BSDFChart._AxisLabel_y = "Y Axis"
        Me.BSDFChart._Border_Bottom = 50
        Me.BSDFChart._Border_Left = 60
        Me.BSDFChart._Border_Right = 40
        Me.BSDFChart._Border_Top = 40
        Me.BSDFChart._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.None
        Me.BSDFChart._Frame_Color = System.Drawing.SystemColors.Control
        Me.BSDFChart._LabelX_Digit = "0.000"
        Me.BSDFChart._LabelY_Digit = "0.000"
        Me.BSDFChart._LegendPos = New Double() {0, 0}
        Me.BSDFChart._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
        Me.BSDFChart._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Log_Scale
        Me.BSDFChart._SetBorderSize = New Integer() {40, 50, 60, 40}
        Me.BSDFChart._SetDataRange = New Double() {0.01, 1, 0.01, 1}
        Me.BSDFChart._SetTickNum_x = 6
        Me.BSDFChart._SetTickNum_y = 10
        Me.BSDFChart._ShowLegend = True
        Me.BSDFChart._TitleLabel = ""
        Me.BSDFChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BSDFChart.AxisLengendFontSize = 10
        Me.BSDFChart.BackColor = System.Drawing.SystemColors.Control
        Me.BSDFChart.BorderBottom = 50
        Me.BSDFChart.BorderLeft = 60
        Me.BSDFChart.BorderRight = 40
        Me.BSDFChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BSDFChart.BorderTop = 40
        Me.BSDFChart.LegendLocation = CType(resources.GetObject("BSDFChart.LegendLocation"), System.Drawing.PointF)
        Me.BSDFChart.LegendMovable = True
        Me.BSDFChart.Location = New System.Drawing.Point(12, 31)
        Me.BSDFChart.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BSDFChart.Name = "BSDFChart"
        Me.BSDFChart.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.Both
        Me.BSDFChart.Size = New System.Drawing.Size(680, 333)
        Me.BSDFChart.SplineCutting = False
        Me.BSDFChart.SplineCuttingYMax = 1.0E+20
        Me.BSDFChart.SplineCuttingYMin = -1.0E+20
        Me.BSDFChart.TabIndex = 0
        Me.BSDFChart.Xmax = 1
        Me.BSDFChart.Xmin = 0.01
        Me.BSDFChart.XTitleFontSize = 12
        Me.BSDFChart.Ymax = 1
        Me.BSDFChart.Ymin = 0.01
        Me.BSDFChart.YTitleFontSize = 12
        '
        'Btn_Refit
        '
        Me.Btn_Refit.Location = New System.Drawing.Point(219, 3)
        Me.Btn_Refit.Name = "Btn_Refit"
        Me.Btn_Refit.Size = New System.Drawing.Size(56, 23)
        Me.Btn_Refit.TabIndex = 17
        Me.Btn_Refit.Text = "Re-fit"
        Me.Btn_Refit.UseVisualStyleBackColor = True
        '
        'frmBetaChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 424)
        Me.ControlBox = False
        Me.Controls.Add(Me.Btn_Refit)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.txtA)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Txt_ExpIntegral)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblErr)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtg)
        Me.Controls.Add(Me.txtB)
        Me.Controls.Add(Me.chkAutoFitting)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BSDFChart)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MinimumSize = New System.Drawing.Size(720, 440)
        Me.Name = "frmBetaChart"
        Me.ShowIcon = False
        Me.Text = "BSDF-Beta plot"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BSDFChart As Global.ControL_GraphChart2D.Chart2D
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkAutoFitting As System.Windows.Forms.CheckBox
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents txtg As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents lblErr As System.Windows.Forms.Label
    Friend WithEvents Txt_ExpIntegral As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_AutoScale_Y As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_YAxis_Min As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_YAxis_Max As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button_Hide_Y As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Hide_X As System.Windows.Forms.Button
    Friend WithEvents TextBox_XAxis_Min As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_XAxis_Max As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_AutoScale_X As System.Windows.Forms.CheckBox
    Friend WithEvents Btn_Refit As System.Windows.Forms.Button


End Class
