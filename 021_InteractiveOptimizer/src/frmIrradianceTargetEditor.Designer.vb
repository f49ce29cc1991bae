<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIrradianceTargetEditor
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
        Me.btnDiscard = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.CtlChartClicker1 = New ctlChartClicker.ctlChartClicker
        Me.picMap = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbVertical = New System.Windows.Forms.RadioButton
        Me.rbHorizontal = New System.Windows.Forms.RadioButton
        Me.txtPosition = New System.Windows.Forms.TextBox
        CType(Me.picMap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnDiscard
        '
        Me.btnDiscard.Location = New System.Drawing.Point(354, 360)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(94, 33)
        Me.btnDiscard.TabIndex = 5
        Me.btnDiscard.Text = "Discard"
        Me.btnDiscard.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(471, 360)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(94, 33)
        Me.btnApply.TabIndex = 4
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'CtlChartClicker1
        '
        Me.CtlChartClicker1.AutoAddBoundaryPnt = True
        Me.CtlChartClicker1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CtlChartClicker1.ChartType = ctlChartClicker.ctlChartClicker.ChartMode.Rect
        Me.CtlChartClicker1.CtrlPntColor = System.Drawing.Color.Red
        Me.CtlChartClicker1.EditableArea = ctlChartClicker.ctlChartClicker.EditableAreas.Whole
        Me.CtlChartClicker1.FitPntCount = 150
        Me.CtlChartClicker1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtlChartClicker1.HiBound = 90
        Me.CtlChartClicker1.HideEvent = False
        Me.CtlChartClicker1.Location = New System.Drawing.Point(236, 13)
        Me.CtlChartClicker1.LowBound = -90
        Me.CtlChartClicker1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.CtlChartClicker1.MaxXValue = 180
        Me.CtlChartClicker1.MaxYvalue = 1.0E+10
        Me.CtlChartClicker1.MinXValue = 0
        Me.CtlChartClicker1.MinYvalue = 0
        Me.CtlChartClicker1.MirrorInput = False
        Me.CtlChartClicker1.Name = "CtlChartClicker1"
        Me.CtlChartClicker1.PopupMenuAllowed = True
        Me.CtlChartClicker1.PopupMenuClearEnabled = True
        Me.CtlChartClicker1.PopupMenuClearVisible = True
        Me.CtlChartClicker1.PopupMenuDeleteEnabled = True
        Me.CtlChartClicker1.PopupMenuDeleteVisible = True
        Me.CtlChartClicker1.PopupMenuPasteEnabled = True
        Me.CtlChartClicker1.PopupMenuPasteVisible = True
        Me.CtlChartClicker1.ShowBoundaryLines = False
        Me.CtlChartClicker1.Size = New System.Drawing.Size(329, 326)
        Me.CtlChartClicker1.SplineColor = System.Drawing.Color.GreenYellow
        Me.CtlChartClicker1.SplineEdgeValueAtMaxX = 0
        Me.CtlChartClicker1.SplineEdgeValueAtMinX = 0
        Me.CtlChartClicker1.SplineFitted = False
        Me.CtlChartClicker1.TabIndex = 3
        '
        'picMap
        '
        Me.picMap.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picMap.BackColor = System.Drawing.Color.Black
        Me.picMap.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picMap.Location = New System.Drawing.Point(12, 13)
        Me.picMap.Name = "picMap"
        Me.picMap.Size = New System.Drawing.Size(208, 194)
        Me.picMap.TabIndex = 6
        Me.picMap.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 223)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 14)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Position:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbVertical)
        Me.GroupBox1.Controls.Add(Me.rbHorizontal)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(12, 246)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(207, 46)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Direction"
        '
        'rbVertical
        '
        Me.rbVertical.AutoSize = True
        Me.rbVertical.Location = New System.Drawing.Point(123, 19)
        Me.rbVertical.Name = "rbVertical"
        Me.rbVertical.Size = New System.Drawing.Size(61, 18)
        Me.rbVertical.TabIndex = 1
        Me.rbVertical.Text = "Vertical"
        Me.rbVertical.UseVisualStyleBackColor = True
        '
        'rbHorizontal
        '
        Me.rbHorizontal.AutoSize = True
        Me.rbHorizontal.Checked = True
        Me.rbHorizontal.Location = New System.Drawing.Point(15, 19)
        Me.rbHorizontal.Name = "rbHorizontal"
        Me.rbHorizontal.Size = New System.Drawing.Size(73, 18)
        Me.rbHorizontal.TabIndex = 0
        Me.rbHorizontal.TabStop = True
        Me.rbHorizontal.Text = "Horizontal"
        Me.rbHorizontal.UseVisualStyleBackColor = True
        '
        'txtPosition
        '
        Me.txtPosition.Location = New System.Drawing.Point(71, 221)
        Me.txtPosition.Name = "txtPosition"
        Me.txtPosition.Size = New System.Drawing.Size(147, 20)
        Me.txtPosition.TabIndex = 9
        Me.txtPosition.Text = "(0,0)"
        '
        'frmIrradianceTargetEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(579, 405)
        Me.Controls.Add(Me.txtPosition)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picMap)
        Me.Controls.Add(Me.btnDiscard)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.CtlChartClicker1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmIrradianceTargetEditor"
        Me.Text = "Irradiance target profile definer"
        CType(Me.picMap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnDiscard As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents CtlChartClicker1 As ctlChartClicker.ctlChartClicker
    Friend WithEvents picMap As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbVertical As System.Windows.Forms.RadioButton
    Friend WithEvents rbHorizontal As System.Windows.Forms.RadioButton
    Friend WithEvents txtPosition As System.Windows.Forms.TextBox
End Class
