<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAngularEditor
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
        Me.Button1 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkChartType = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkSetRef2 = New System.Windows.Forms.CheckBox
        Me.chkSetRef1 = New System.Windows.Forms.CheckBox
        Me.chkSetRef0 = New System.Windows.Forms.CheckBox
        Me.Angle_Origin = New System.Windows.Forms.TextBox
        Me.R_Origin = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Angle_Ref1 = New System.Windows.Forms.TextBox
        Me.Angle_Ref2 = New System.Windows.Forms.TextBox
        Me.Range = New System.Windows.Forms.Label
        Me.R_Ref1 = New System.Windows.Forms.TextBox
        Me.R_Ref2 = New System.Windows.Forms.TextBox
        Me.chkSymInput = New System.Windows.Forms.CheckBox
        Me.btnMoveBoundarPnt = New System.Windows.Forms.Button
        Me.AngEditor = New ctlChartClicker.ctlChartClicker
        Me.cboAngularType = New System.Windows.Forms.ComboBox
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(538, 432)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.Panel2)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(11, 346)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(468, 111)
        Me.GroupBox1.TabIndex = 57
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Coordinate System"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(7, 64)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(195, 42)
        Me.Label17.TabIndex = 19
        Me.Label17.Text = "Note:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Origin point, ref. point1, and ref. point2 " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "cannot sha" & _
            "re a common value or angle"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.chkChartType)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(6, 18)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(196, 37)
        Me.Panel2.TabIndex = 18
        '
        'chkChartType
        '
        Me.chkChartType.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkChartType.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkChartType.Location = New System.Drawing.Point(40, 6)
        Me.chkChartType.Name = "chkChartType"
        Me.chkChartType.Size = New System.Drawing.Size(82, 25)
        Me.chkChartType.TabIndex = 10
        Me.chkChartType.Text = "Polar"
        Me.chkChartType.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 15)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Type"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkSetRef2)
        Me.Panel1.Controls.Add(Me.chkSetRef1)
        Me.Panel1.Controls.Add(Me.chkSetRef0)
        Me.Panel1.Controls.Add(Me.Angle_Origin)
        Me.Panel1.Controls.Add(Me.R_Origin)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Angle_Ref1)
        Me.Panel1.Controls.Add(Me.Angle_Ref2)
        Me.Panel1.Controls.Add(Me.Range)
        Me.Panel1.Controls.Add(Me.R_Ref1)
        Me.Panel1.Controls.Add(Me.R_Ref2)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(208, 17)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(253, 89)
        Me.Panel1.TabIndex = 15
        '
        'chkSetRef2
        '
        Me.chkSetRef2.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetRef2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetRef2.Location = New System.Drawing.Point(12, 63)
        Me.chkSetRef2.Name = "chkSetRef2"
        Me.chkSetRef2.Size = New System.Drawing.Size(100, 22)
        Me.chkSetRef2.TabIndex = 46
        Me.chkSetRef2.Text = "Set Ref 2"
        Me.chkSetRef2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSetRef2.UseVisualStyleBackColor = True
        '
        'chkSetRef1
        '
        Me.chkSetRef1.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetRef1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetRef1.Location = New System.Drawing.Point(12, 40)
        Me.chkSetRef1.Name = "chkSetRef1"
        Me.chkSetRef1.Size = New System.Drawing.Size(100, 22)
        Me.chkSetRef1.TabIndex = 45
        Me.chkSetRef1.Text = "Set Ref 1"
        Me.chkSetRef1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSetRef1.UseVisualStyleBackColor = True
        '
        'chkSetRef0
        '
        Me.chkSetRef0.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkSetRef0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSetRef0.Location = New System.Drawing.Point(12, 16)
        Me.chkSetRef0.Name = "chkSetRef0"
        Me.chkSetRef0.Size = New System.Drawing.Size(100, 22)
        Me.chkSetRef0.TabIndex = 44
        Me.chkSetRef0.Text = "Set Origin"
        Me.chkSetRef0.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSetRef0.UseVisualStyleBackColor = True
        '
        'Angle_Origin
        '
        Me.Angle_Origin.Enabled = False
        Me.Angle_Origin.Location = New System.Drawing.Point(129, 16)
        Me.Angle_Origin.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Angle_Origin.Name = "Angle_Origin"
        Me.Angle_Origin.Size = New System.Drawing.Size(54, 21)
        Me.Angle_Origin.TabIndex = 0
        Me.Angle_Origin.TabStop = False
        Me.Angle_Origin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Angle_Origin.Visible = False
        '
        'R_Origin
        '
        Me.R_Origin.Enabled = False
        Me.R_Origin.Location = New System.Drawing.Point(189, 16)
        Me.R_Origin.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.R_Origin.Name = "R_Origin"
        Me.R_Origin.Size = New System.Drawing.Size(54, 21)
        Me.R_Origin.TabIndex = 43
        Me.R_Origin.TabStop = False
        Me.R_Origin.Text = "0"
        Me.R_Origin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(140, 1)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 14)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Angle"
        '
        'Angle_Ref1
        '
        Me.Angle_Ref1.Location = New System.Drawing.Point(129, 39)
        Me.Angle_Ref1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Angle_Ref1.Name = "Angle_Ref1"
        Me.Angle_Ref1.Size = New System.Drawing.Size(54, 21)
        Me.Angle_Ref1.TabIndex = 2
        Me.Angle_Ref1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Angle_Ref2
        '
        Me.Angle_Ref2.Location = New System.Drawing.Point(129, 62)
        Me.Angle_Ref2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.Angle_Ref2.Name = "Angle_Ref2"
        Me.Angle_Ref2.Size = New System.Drawing.Size(54, 21)
        Me.Angle_Ref2.TabIndex = 4
        Me.Angle_Ref2.Text = "90"
        Me.Angle_Ref2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Range
        '
        Me.Range.AutoSize = True
        Me.Range.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Range.Location = New System.Drawing.Point(200, 1)
        Me.Range.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Range.Name = "Range"
        Me.Range.Size = New System.Drawing.Size(34, 14)
        Me.Range.TabIndex = 14
        Me.Range.Text = "Value"
        '
        'R_Ref1
        '
        Me.R_Ref1.Location = New System.Drawing.Point(189, 39)
        Me.R_Ref1.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.R_Ref1.Name = "R_Ref1"
        Me.R_Ref1.Size = New System.Drawing.Size(54, 21)
        Me.R_Ref1.TabIndex = 3
        Me.R_Ref1.Text = "1"
        Me.R_Ref1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'R_Ref2
        '
        Me.R_Ref2.Enabled = False
        Me.R_Ref2.Location = New System.Drawing.Point(189, 62)
        Me.R_Ref2.Margin = New System.Windows.Forms.Padding(2, 3, 2, 3)
        Me.R_Ref2.Name = "R_Ref2"
        Me.R_Ref2.Size = New System.Drawing.Size(54, 21)
        Me.R_Ref2.TabIndex = 5
        Me.R_Ref2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkSymInput
        '
        Me.chkSymInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSymInput.AutoSize = True
        Me.chkSymInput.Checked = True
        Me.chkSymInput.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSymInput.Location = New System.Drawing.Point(319, 9)
        Me.chkSymInput.Name = "chkSymInput"
        Me.chkSymInput.Size = New System.Drawing.Size(114, 19)
        Me.chkSymInput.TabIndex = 63
        Me.chkSymInput.Text = "Symmetric input"
        Me.chkSymInput.UseVisualStyleBackColor = True
        '
        'btnMoveBoundarPnt
        '
        Me.btnMoveBoundarPnt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMoveBoundarPnt.Location = New System.Drawing.Point(451, 6)
        Me.btnMoveBoundarPnt.Name = "btnMoveBoundarPnt"
        Me.btnMoveBoundarPnt.Size = New System.Drawing.Size(28, 23)
        Me.btnMoveBoundarPnt.TabIndex = 65
        Me.btnMoveBoundarPnt.Text = "M"
        Me.btnMoveBoundarPnt.UseVisualStyleBackColor = True
        '
        'AngEditor
        '
        Me.AngEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.AngEditor.AutoAddBoundaryPnt = False
        Me.AngEditor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AngEditor.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Polar
        Me.AngEditor.CtrlPntColor = System.Drawing.Color.Red
        Me.AngEditor.EditableArea = ctlChartClicker.ctlChartClicker.EditableAreas.UpperArea
        Me.AngEditor.FitPntCount = 150
        Me.AngEditor.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AngEditor.HiBound = 90
        Me.AngEditor.HideEvent = False
        Me.AngEditor.Location = New System.Drawing.Point(17, 32)
        Me.AngEditor.LowBound = -90
        Me.AngEditor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.AngEditor.MaxXValue = 180
        Me.AngEditor.MaxYvalue = 1000
        Me.AngEditor.MinXValue = 0
        Me.AngEditor.MinYvalue = 0
        Me.AngEditor.MirrorInput = False
        Me.AngEditor.Name = "AngEditor"
        Me.AngEditor.PopupMenuAllowed = True
        Me.AngEditor.PopupMenuClearEnabled = True
        Me.AngEditor.PopupMenuClearVisible = True
        Me.AngEditor.PopupMenuDeleteEnabled = True
        Me.AngEditor.PopupMenuDeleteVisible = True
        Me.AngEditor.PopupMenuPasteEnabled = True
        Me.AngEditor.PopupMenuPasteVisible = True
        Me.AngEditor.ShowBoundaryLines = True
        Me.AngEditor.Size = New System.Drawing.Size(462, 307)
        Me.AngEditor.SplineColor = System.Drawing.Color.GreenYellow
        Me.AngEditor.SplineEdgeValueAtMaxX = 0
        Me.AngEditor.SplineEdgeValueAtMinX = 0
        Me.AngEditor.SplineFitted = True
        Me.AngEditor.TabIndex = 64
        '
        'cboAngularType
        '
        Me.cboAngularType.FormattingEnabled = True
        Me.cboAngularType.Items.AddRange(New Object() {"Table", "Lambertian", "Uniform"})
        Me.cboAngularType.Location = New System.Drawing.Point(17, 6)
        Me.cboAngularType.Name = "cboAngularType"
        Me.cboAngularType.Size = New System.Drawing.Size(121, 23)
        Me.cboAngularType.TabIndex = 66
        '
        'frmAngularEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 469)
        Me.Controls.Add(Me.cboAngularType)
        Me.Controls.Add(Me.btnMoveBoundarPnt)
        Me.Controls.Add(Me.AngEditor)
        Me.Controls.Add(Me.chkSymInput)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MinimumSize = New System.Drawing.Size(499, 495)
        Me.Name = "frmAngularEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Beam shape profile editor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Angle_Origin As System.Windows.Forms.TextBox
    Friend WithEvents R_Origin As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Angle_Ref1 As System.Windows.Forms.TextBox
    Friend WithEvents Angle_Ref2 As System.Windows.Forms.TextBox
    Friend WithEvents Range As System.Windows.Forms.Label
    Friend WithEvents R_Ref1 As System.Windows.Forms.TextBox
    Friend WithEvents R_Ref2 As System.Windows.Forms.TextBox
    Friend WithEvents chkSymInput As System.Windows.Forms.CheckBox
    Friend WithEvents AngEditor As ctlChartClicker.ctlChartClicker
    Friend WithEvents chkSetRef2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetRef1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSetRef0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkChartType As System.Windows.Forms.CheckBox
    Friend WithEvents btnMoveBoundarPnt As System.Windows.Forms.Button
    Friend WithEvents cboAngularType As System.Windows.Forms.ComboBox
End Class
