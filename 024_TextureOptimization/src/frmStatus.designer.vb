<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatus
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatus))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblStartTime = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblTotalTime = New System.Windows.Forms.Label()
        Me.lblCurrentSimTime = New System.Windows.Forms.Label()
        Me.lblIteCnt = New System.Windows.Forms.Label()
        Me.lblBestSoFar = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblTargetErrValue = New System.Windows.Forms.Label()
        Me.lblBestSoFarID = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblBestSoFarTotalFlux = New System.Windows.Forms.Label()
        Me.lblTargetFlux = New System.Windows.Forms.Label()
        Me.BestSoFarDrawer = New IrradianceMapDrawer.Drawer()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStartTime
        '
        Me.lblStartTime.AutoSize = True
        Me.lblStartTime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartTime.ForeColor = System.Drawing.Color.Blue
        Me.lblStartTime.Location = New System.Drawing.Point(22, 18)
        Me.lblStartTime.Name = "lblStartTime"
        Me.lblStartTime.Size = New System.Drawing.Size(66, 15)
        Me.lblStartTime.TabIndex = 0
        Me.lblStartTime.Text = "Start Time:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 233)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 16, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(603, 23)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(586, 18)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'lblTotalTime
        '
        Me.lblTotalTime.AutoSize = True
        Me.lblTotalTime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalTime.ForeColor = System.Drawing.Color.Blue
        Me.lblTotalTime.Location = New System.Drawing.Point(22, 40)
        Me.lblTotalTime.Name = "lblTotalTime"
        Me.lblTotalTime.Size = New System.Drawing.Size(117, 15)
        Me.lblTotalTime.TabIndex = 2
        Me.lblTotalTime.Text = "Total Process Time:"
        '
        'lblCurrentSimTime
        '
        Me.lblCurrentSimTime.AutoSize = True
        Me.lblCurrentSimTime.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentSimTime.ForeColor = System.Drawing.Color.Blue
        Me.lblCurrentSimTime.Location = New System.Drawing.Point(22, 60)
        Me.lblCurrentSimTime.Name = "lblCurrentSimTime"
        Me.lblCurrentSimTime.Size = New System.Drawing.Size(144, 15)
        Me.lblCurrentSimTime.TabIndex = 3
        Me.lblCurrentSimTime.Text = "Current Simulation Time:"
        '
        'lblIteCnt
        '
        Me.lblIteCnt.AutoSize = True
        Me.lblIteCnt.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIteCnt.ForeColor = System.Drawing.Color.Blue
        Me.lblIteCnt.Location = New System.Drawing.Point(22, 81)
        Me.lblIteCnt.Name = "lblIteCnt"
        Me.lblIteCnt.Size = New System.Drawing.Size(90, 15)
        Me.lblIteCnt.TabIndex = 4
        Me.lblIteCnt.Text = "Iteration Count:"
        '
        'lblBestSoFar
        '
        Me.lblBestSoFar.AutoSize = True
        Me.lblBestSoFar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBestSoFar.ForeColor = System.Drawing.Color.Blue
        Me.lblBestSoFar.Location = New System.Drawing.Point(21, 100)
        Me.lblBestSoFar.Name = "lblBestSoFar"
        Me.lblBestSoFar.Size = New System.Drawing.Size(128, 15)
        Me.lblBestSoFar.TabIndex = 5
        Me.lblBestSoFar.Text = "Minimum Error Value :"
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.ForeColor = System.Drawing.Color.Red
        Me.Button1.Location = New System.Drawing.Point(253, 184)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(77, 45)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "STOP"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lblTargetErrValue
        '
        Me.lblTargetErrValue.AutoSize = True
        Me.lblTargetErrValue.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTargetErrValue.ForeColor = System.Drawing.Color.Green
        Me.lblTargetErrValue.Location = New System.Drawing.Point(21, 145)
        Me.lblTargetErrValue.Name = "lblTargetErrValue"
        Me.lblTargetErrValue.Size = New System.Drawing.Size(99, 15)
        Me.lblTargetErrValue.TabIndex = 8
        Me.lblTargetErrValue.Text = "Target Err value :"
        '
        'lblBestSoFarID
        '
        Me.lblBestSoFarID.AutoSize = True
        Me.lblBestSoFarID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBestSoFarID.Location = New System.Drawing.Point(352, 211)
        Me.lblBestSoFarID.Name = "lblBestSoFarID"
        Me.lblBestSoFarID.Size = New System.Drawing.Size(0, 14)
        Me.lblBestSoFarID.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(440, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 16)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Best Map"
        '
        'lblBestSoFarTotalFlux
        '
        Me.lblBestSoFarTotalFlux.AutoSize = True
        Me.lblBestSoFarTotalFlux.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBestSoFarTotalFlux.ForeColor = System.Drawing.Color.Blue
        Me.lblBestSoFarTotalFlux.Location = New System.Drawing.Point(22, 122)
        Me.lblBestSoFarTotalFlux.Name = "lblBestSoFarTotalFlux"
        Me.lblBestSoFarTotalFlux.Size = New System.Drawing.Size(121, 15)
        Me.lblBestSoFarTotalFlux.TabIndex = 11
        Me.lblBestSoFarTotalFlux.Text = "Maximum Total Flux :"
        '
        'lblTargetFlux
        '
        Me.lblTargetFlux.AutoSize = True
        Me.lblTargetFlux.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTargetFlux.ForeColor = System.Drawing.Color.Green
        Me.lblTargetFlux.Location = New System.Drawing.Point(21, 168)
        Me.lblTargetFlux.Name = "lblTargetFlux"
        Me.lblTargetFlux.Size = New System.Drawing.Size(100, 15)
        Me.lblTargetFlux.TabIndex = 12
        Me.lblTargetFlux.Text = "Target Total Flux:"
        Me.lblTargetFlux.Visible = False
        '
        'BestSoFarDrawer
        '
        Me.BestSoFarDrawer._RightClickOpenFile = False
        Me.BestSoFarDrawer._RightClickSaveFile = False
        Me.BestSoFarDrawer._ScaleLengthX = 20
        Me.BestSoFarDrawer._ScaleLengthY = 200
        Me.BestSoFarDrawer._ScaleStartX = -10
        Me.BestSoFarDrawer._ScaleStartY = 100
        Me.BestSoFarDrawer._ShowLabelMarkOrNot = False
        Me.BestSoFarDrawer._ShowProfileLine = False
        Me.BestSoFarDrawer._XLabelText = "X_Axis"
        Me.BestSoFarDrawer._YLabelText = "Y_Axis"
        Me.BestSoFarDrawer._ZoomInterval = 0.1R
        Me.BestSoFarDrawer.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.BestSoFarDrawer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BestSoFarDrawer.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.BestSoFarDrawer.Location = New System.Drawing.Point(336, 29)
        Me.BestSoFarDrawer.MapColorMode = IrradianceMapDrawer.MapColorType.Color_Black
        Me.BestSoFarDrawer.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BestSoFarDrawer.MouseActiont = IrradianceMapDrawer.MouseActionType.None
        Me.BestSoFarDrawer.Name = "BestSoFarDrawer"
        Me.BestSoFarDrawer.ProfileLineColor = System.Drawing.Color.Black
        Me.BestSoFarDrawer.ReferenceLineNumX = 3
        Me.BestSoFarDrawer.ReferenceLineNumY = 3
        Me.BestSoFarDrawer.SavedFileFormat = "0.0E+00"
        Me.BestSoFarDrawer.ScaleFormat = "0.0E+00"
        Me.BestSoFarDrawer.SelectionLineColor = System.Drawing.Color.Cyan
        Me.BestSoFarDrawer.ShowReferenceLineOrNot = True
        Me.BestSoFarDrawer.ShowScaleLabelOrNot = True
        Me.BestSoFarDrawer.Size = New System.Drawing.Size(259, 178)
        Me.BestSoFarDrawer.SizeMode = IrradianceMapDrawer.SizeType.Stretch
        Me.BestSoFarDrawer.TabIndex = 13
        '
        'frmStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(603, 256)
        Me.Controls.Add(Me.BestSoFarDrawer)
        Me.Controls.Add(Me.lblTargetFlux)
        Me.Controls.Add(Me.lblBestSoFarTotalFlux)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblBestSoFarID)
        Me.Controls.Add(Me.lblTargetErrValue)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblBestSoFar)
        Me.Controls.Add(Me.lblIteCnt)
        Me.Controls.Add(Me.lblCurrentSimTime)
        Me.Controls.Add(Me.lblTotalTime)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lblStartTime)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmStatus"
        Me.Text = "Optimization Status"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblStartTime As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblTotalTime As System.Windows.Forms.Label
    Friend WithEvents lblCurrentSimTime As System.Windows.Forms.Label
    Friend WithEvents lblIteCnt As System.Windows.Forms.Label
    Friend WithEvents lblBestSoFar As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblTargetErrValue As System.Windows.Forms.Label
    Friend WithEvents lblBestSoFarID As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblBestSoFarTotalFlux As System.Windows.Forms.Label
    Friend WithEvents lblTargetFlux As System.Windows.Forms.Label
    Friend WithEvents BestSoFarDrawer As IrradianceMapDrawer.Drawer
End Class
