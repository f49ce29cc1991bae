<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAngManagerII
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAngManagerII))
        Me.AngEditor_Chart2D = New ControL_GraphChart2D.Chart2D
        Me.Label1 = New System.Windows.Forms.Label
        Me.CBox_AziAngle = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtFbdAng_Fwd = New System.Windows.Forms.TextBox
        Me.BtnApply_Fbd = New System.Windows.Forms.Button
        Me.CtrlAngSelector = New ctrlAngularCompass.InteractiveAngularSelector
        Me.RBtn_Intensity = New System.Windows.Forms.RadioButton
        Me.RBtn_BSDF = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Btn_Del = New System.Windows.Forms.Button
        Me.TxtFbdAng_Bck = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox_Y = New System.Windows.Forms.GroupBox
        Me.Button_Hide_Y = New System.Windows.Forms.Button
        Me.TextBox_YAxis_Min = New System.Windows.Forms.TextBox
        Me.TextBox_YAxis_Max = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.CheckBox_AutoScale_Y = New System.Windows.Forms.CheckBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox_Y.SuspendLayout()
        Me.SuspendLayout()
        '
        'AngEditor_Chart2D
        '
        Me.AngEditor_Chart2D._AT_Scale_x = False
        Me.AngEditor_Chart2D._AT_Scale_y = True
        Me.AngEditor_Chart2D._AxisLabel_x = "Theta Angle"
        Me.AngEditor_Chart2D._AxisLabel_y = "Value"
        Me.AngEditor_Chart2D._Border_Bottom = 50
        Me.AngEditor_Chart2D._Border_Left = 65
        Me.AngEditor_Chart2D._Border_Right = 30
        Me.AngEditor_Chart2D._Border_Top = 40
        Me.AngEditor_Chart2D._CtrlPntMovingWay = ControL_GraphChart2D.Chart2D.CtrlPntMovingWays.None
        Me.AngEditor_Chart2D._Frame_Color = System.Drawing.Color.Beige
        Me.AngEditor_Chart2D._LabelX_Digit = "0.000"
        Me.AngEditor_Chart2D._LabelY_Digit = "0.000"
        Me.AngEditor_Chart2D._LegendPos = New Double() {0, 0}
        Me.AngEditor_Chart2D._ScaleType_x = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.AngEditor_Chart2D._ScaleType_y = ControL_GraphChart2D.Chart2D.ScaleTypes.Linear_Scale
        Me.AngEditor_Chart2D._SetBorderSize = New Integer() {40, 50, 65, 30}
        Me.AngEditor_Chart2D._SetDataRange = New Double() {-89, 89, 0, 1}
        Me.AngEditor_Chart2D._SetTickNum_x = 6
        Me.AngEditor_Chart2D._SetTickNum_y = 10
        Me.AngEditor_Chart2D._ShowLegend = True
        Me.AngEditor_Chart2D._TitleLabel = ""
        Me.AngEditor_Chart2D.AxisLengendFontSize = 10
        Me.AngEditor_Chart2D.BackColor = System.Drawing.SystemColors.Control
        Me.AngEditor_Chart2D.BorderBottom = 50
        Me.AngEditor_Chart2D.BorderLeft = 65
        Me.AngEditor_Chart2D.BorderRight = 30
        Me.AngEditor_Chart2D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AngEditor_Chart2D.BorderTop = 40
        Me.AngEditor_Chart2D.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AngEditor_Chart2D.LegendLocation = CType(resources.GetObject("AngEditor_Chart2D.LegendLocation"), System.Drawing.PointF)
        Me.AngEditor_Chart2D.LegendMovable = True
        Me.AngEditor_Chart2D.Location = New System.Drawing.Point(12, 11)
        Me.AngEditor_Chart2D.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AngEditor_Chart2D.Name = "AngEditor_Chart2D"
        Me.AngEditor_Chart2D.ShowScaleButton = ControL_GraphChart2D.Chart2D.ScaleButtonDisplay.Both
        Me.AngEditor_Chart2D.Size = New System.Drawing.Size(526, 330)
        Me.AngEditor_Chart2D.SplineCutting = False
        Me.AngEditor_Chart2D.SplineCuttingYMax = 1.0E+20
        Me.AngEditor_Chart2D.SplineCuttingYMin = -1.0E+20
        Me.AngEditor_Chart2D.TabIndex = 0
        Me.AngEditor_Chart2D.Xmax = 89
        Me.AngEditor_Chart2D.Xmin = -89
        Me.AngEditor_Chart2D.XTitleFontSize = 12
        Me.AngEditor_Chart2D.Ymax = 1
        Me.AngEditor_Chart2D.Ymin = 0
        Me.AngEditor_Chart2D.YTitleFontSize = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(544, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Available angular profiles:"
        '
        'CBox_AziAngle
        '
        Me.CBox_AziAngle.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CBox_AziAngle.FormattingEnabled = True
        Me.CBox_AziAngle.Location = New System.Drawing.Point(682, 11)
        Me.CBox_AziAngle.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CBox_AziAngle.Name = "CBox_AziAngle"
        Me.CBox_AziAngle.Size = New System.Drawing.Size(75, 23)
        Me.CBox_AziAngle.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Forward:"
        '
        'TxtFbdAng_Fwd
        '
        Me.TxtFbdAng_Fwd.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtFbdAng_Fwd.Location = New System.Drawing.Point(69, 18)
        Me.TxtFbdAng_Fwd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TxtFbdAng_Fwd.Name = "TxtFbdAng_Fwd"
        Me.TxtFbdAng_Fwd.Size = New System.Drawing.Size(61, 21)
        Me.TxtFbdAng_Fwd.TabIndex = 5
        Me.TxtFbdAng_Fwd.Text = "0"
        Me.TxtFbdAng_Fwd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BtnApply_Fbd
        '
        Me.BtnApply_Fbd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnApply_Fbd.Location = New System.Drawing.Point(135, 41)
        Me.BtnApply_Fbd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnApply_Fbd.Name = "BtnApply_Fbd"
        Me.BtnApply_Fbd.Size = New System.Drawing.Size(71, 23)
        Me.BtnApply_Fbd.TabIndex = 6
        Me.BtnApply_Fbd.Text = "Apply"
        Me.BtnApply_Fbd.UseVisualStyleBackColor = True
        '
        'CtrlAngSelector
        '
        Me.CtrlAngSelector.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlAngSelector.Location = New System.Drawing.Point(544, 62)
        Me.CtrlAngSelector.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.CtrlAngSelector.Name = "CtrlAngSelector"
        Me.CtrlAngSelector.SelectedID = 0
        Me.CtrlAngSelector.Size = New System.Drawing.Size(213, 200)
        Me.CtrlAngSelector.TabIndex = 3
        '
        'RBtn_Intensity
        '
        Me.RBtn_Intensity.AutoSize = True
        Me.RBtn_Intensity.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBtn_Intensity.Location = New System.Drawing.Point(438, 20)
        Me.RBtn_Intensity.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RBtn_Intensity.Name = "RBtn_Intensity"
        Me.RBtn_Intensity.Size = New System.Drawing.Size(70, 19)
        Me.RBtn_Intensity.TabIndex = 7
        Me.RBtn_Intensity.Text = "Intensity"
        Me.RBtn_Intensity.UseVisualStyleBackColor = True
        '
        'RBtn_BSDF
        '
        Me.RBtn_BSDF.AutoSize = True
        Me.RBtn_BSDF.Checked = True
        Me.RBtn_BSDF.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RBtn_BSDF.Location = New System.Drawing.Point(373, 20)
        Me.RBtn_BSDF.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RBtn_BSDF.Name = "RBtn_BSDF"
        Me.RBtn_BSDF.Size = New System.Drawing.Size(57, 19)
        Me.RBtn_BSDF.TabIndex = 8
        Me.RBtn_BSDF.TabStop = True
        Me.RBtn_BSDF.Text = "BSDF"
        Me.RBtn_BSDF.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(280, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 15)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Display mode:"
        '
        'Btn_Del
        '
        Me.Btn_Del.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btn_Del.Location = New System.Drawing.Point(682, 35)
        Me.Btn_Del.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Btn_Del.Name = "Btn_Del"
        Me.Btn_Del.Size = New System.Drawing.Size(75, 23)
        Me.Btn_Del.TabIndex = 10
        Me.Btn_Del.Text = "Delete"
        Me.Btn_Del.UseVisualStyleBackColor = True
        '
        'TxtFbdAng_Bck
        '
        Me.TxtFbdAng_Bck.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtFbdAng_Bck.Location = New System.Drawing.Point(69, 43)
        Me.TxtFbdAng_Bck.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TxtFbdAng_Bck.Name = "TxtFbdAng_Bck"
        Me.TxtFbdAng_Bck.Size = New System.Drawing.Size(61, 21)
        Me.TxtFbdAng_Bck.TabIndex = 12
        Me.TxtFbdAng_Bck.Text = "0"
        Me.TxtFbdAng_Bck.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 14)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Backward:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxtFbdAng_Bck)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.TxtFbdAng_Fwd)
        Me.GroupBox1.Controls.Add(Me.BtnApply_Fbd)
        Me.GroupBox1.Location = New System.Drawing.Point(544, 266)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(213, 73)
        Me.GroupBox1.TabIndex = 14
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Exclusion Angle"
        '
        'GroupBox_Y
        '
        Me.GroupBox_Y.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Y.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox_Y.Controls.Add(Me.Button_Hide_Y)
        Me.GroupBox_Y.Controls.Add(Me.TextBox_YAxis_Min)
        Me.GroupBox_Y.Controls.Add(Me.TextBox_YAxis_Max)
        Me.GroupBox_Y.Controls.Add(Me.Label6)
        Me.GroupBox_Y.Controls.Add(Me.Label5)
        Me.GroupBox_Y.Controls.Add(Me.CheckBox_AutoScale_Y)
        Me.GroupBox_Y.Location = New System.Drawing.Point(188, 14)
        Me.GroupBox_Y.Name = "GroupBox_Y"
        Me.GroupBox_Y.Size = New System.Drawing.Size(343, 35)
        Me.GroupBox_Y.TabIndex = 15
        Me.GroupBox_Y.TabStop = False
        Me.GroupBox_Y.Text = "Y Axis (Measured Value)"
        Me.GroupBox_Y.Visible = False
        '
        'Button_Hide_Y
        '
        Me.Button_Hide_Y.Location = New System.Drawing.Point(283, 11)
        Me.Button_Hide_Y.Name = "Button_Hide_Y"
        Me.Button_Hide_Y.Size = New System.Drawing.Size(50, 21)
        Me.Button_Hide_Y.TabIndex = 15
        Me.Button_Hide_Y.Text = "Hide"
        Me.Button_Hide_Y.UseVisualStyleBackColor = True
        '
        'TextBox_YAxis_Min
        '
        Me.TextBox_YAxis_Min.Enabled = False
        Me.TextBox_YAxis_Min.Location = New System.Drawing.Point(227, 12)
        Me.TextBox_YAxis_Min.Name = "TextBox_YAxis_Min"
        Me.TextBox_YAxis_Min.Size = New System.Drawing.Size(50, 21)
        Me.TextBox_YAxis_Min.TabIndex = 14
        Me.TextBox_YAxis_Min.Text = "0.01"
        Me.TextBox_YAxis_Min.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_YAxis_Max
        '
        Me.TextBox_YAxis_Max.Enabled = False
        Me.TextBox_YAxis_Max.Location = New System.Drawing.Point(138, 12)
        Me.TextBox_YAxis_Max.Name = "TextBox_YAxis_Max"
        Me.TextBox_YAxis_Max.Size = New System.Drawing.Size(50, 21)
        Me.TextBox_YAxis_Max.TabIndex = 13
        Me.TextBox_YAxis_Max.Text = "1"
        Me.TextBox_YAxis_Max.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(194, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(27, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Min:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(101, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(31, 16)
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
        Me.CheckBox_AutoScale_Y.Size = New System.Drawing.Size(70, 20)
        Me.CheckBox_AutoScale_Y.TabIndex = 0
        Me.CheckBox_AutoScale_Y.Text = "AutoScale"
        Me.CheckBox_AutoScale_Y.UseVisualStyleBackColor = True
        '
        'frmAngManagerII
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(762, 340)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox_Y)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Btn_Del)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.RBtn_BSDF)
        Me.Controls.Add(Me.RBtn_Intensity)
        Me.Controls.Add(Me.CtrlAngSelector)
        Me.Controls.Add(Me.CBox_AziAngle)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.AngEditor_Chart2D)
        Me.Font = New System.Drawing.Font("Arial Narrow", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "frmAngManagerII"
        Me.ShowIcon = False
        Me.Text = "frmAngManagerII"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox_Y.ResumeLayout(False)
        Me.GroupBox_Y.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AngEditor_Chart2D As ControL_GraphChart2D.Chart2D
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CBox_AziAngle As System.Windows.Forms.ComboBox
    Friend WithEvents CtrlAngSelector As ctrlAngularCompass.InteractiveAngularSelector
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtFbdAng_Fwd As System.Windows.Forms.TextBox
    Friend WithEvents BtnApply_Fbd As System.Windows.Forms.Button
    Friend WithEvents RBtn_Intensity As System.Windows.Forms.RadioButton
    Friend WithEvents RBtn_BSDF As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Btn_Del As System.Windows.Forms.Button
    Friend WithEvents TxtFbdAng_Bck As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_Y As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Hide_Y As System.Windows.Forms.Button
    Friend WithEvents TextBox_YAxis_Min As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_YAxis_Max As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_AutoScale_Y As System.Windows.Forms.CheckBox
End Class
