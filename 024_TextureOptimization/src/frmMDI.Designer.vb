<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMDI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMDI))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.mnuSave = New System.Windows.Forms.ToolStripButton
        Me.mnuLoad = New System.Windows.Forms.ToolStripButton
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.MainPanelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TextureEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnalysisChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrendChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusWindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.LaunchSollaTorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BringSollaTorFrontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BringSollaTorTopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TransparentFormToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.HelpTopicsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutTextureOptimizerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSave, Me.mnuLoad, Me.ToolStripDropDownButton1, Me.ToolStripDropDownButton2, Me.ToolStripButton4, Me.ToolStripButton2, Me.ToolStripButton3})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(740, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'mnuSave
        '
        Me.mnuSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuSave.Image = CType(resources.GetObject("mnuSave.Image"), System.Drawing.Image)
        Me.mnuSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Size = New System.Drawing.Size(39, 22)
        Me.mnuSave.Text = "Save"
        '
        'mnuLoad
        '
        Me.mnuLoad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuLoad.Image = CType(resources.GetObject("mnuLoad.Image"), System.Drawing.Image)
        Me.mnuLoad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuLoad.Name = "mnuLoad"
        Me.mnuLoad.Size = New System.Drawing.Size(41, 22)
        Me.mnuLoad.Text = "Load"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MainPanelToolStripMenuItem, Me.ToolStripMenuItem1, Me.TextureEditorToolStripMenuItem, Me.AnalysisChartToolStripMenuItem, Me.TrendChartToolStripMenuItem, Me.StatusWindowToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(73, 22)
        Me.ToolStripDropDownButton1.Text = "Windows"
        '
        'MainPanelToolStripMenuItem
        '
        Me.MainPanelToolStripMenuItem.Checked = True
        Me.MainPanelToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MainPanelToolStripMenuItem.Name = "MainPanelToolStripMenuItem"
        Me.MainPanelToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.MainPanelToolStripMenuItem.Text = "Optimization Control Panel"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Checked = True
        Me.ToolStripMenuItem1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(229, 22)
        Me.ToolStripMenuItem1.Text = "Target Map"
        '
        'TextureEditorToolStripMenuItem
        '
        Me.TextureEditorToolStripMenuItem.Checked = True
        Me.TextureEditorToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TextureEditorToolStripMenuItem.Name = "TextureEditorToolStripMenuItem"
        Me.TextureEditorToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.TextureEditorToolStripMenuItem.Text = "Texture Generator"
        '
        'AnalysisChartToolStripMenuItem
        '
        Me.AnalysisChartToolStripMenuItem.Name = "AnalysisChartToolStripMenuItem"
        Me.AnalysisChartToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.AnalysisChartToolStripMenuItem.Text = "Analysis Viewer"
        '
        'TrendChartToolStripMenuItem
        '
        Me.TrendChartToolStripMenuItem.Name = "TrendChartToolStripMenuItem"
        Me.TrendChartToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.TrendChartToolStripMenuItem.Text = "Optimization Trend"
        Me.TrendChartToolStripMenuItem.Visible = False
        '
        'StatusWindowToolStripMenuItem
        '
        Me.StatusWindowToolStripMenuItem.Name = "StatusWindowToolStripMenuItem"
        Me.StatusWindowToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.StatusWindowToolStripMenuItem.Text = "Optimization Status"
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LaunchSollaTorToolStripMenuItem, Me.BringSollaTorFrontToolStripMenuItem, Me.BringSollaTorTopToolStripMenuItem, Me.TransparentFormToolStripMenuItem})
        Me.ToolStripDropDownButton2.Image = CType(resources.GetObject("ToolStripDropDownButton2.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(71, 22)
        Me.ToolStripDropDownButton2.Text = "SollaTor"
        '
        'LaunchSollaTorToolStripMenuItem
        '
        Me.LaunchSollaTorToolStripMenuItem.Name = "LaunchSollaTorToolStripMenuItem"
        Me.LaunchSollaTorToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.LaunchSollaTorToolStripMenuItem.Text = "Launch SollaTor"
        '
        'BringSollaTorFrontToolStripMenuItem
        '
        Me.BringSollaTorFrontToolStripMenuItem.Name = "BringSollaTorFrontToolStripMenuItem"
        Me.BringSollaTorFrontToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.BringSollaTorFrontToolStripMenuItem.Text = "Terminate SollaTor"
        '
        'BringSollaTorTopToolStripMenuItem
        '
        Me.BringSollaTorTopToolStripMenuItem.Name = "BringSollaTorTopToolStripMenuItem"
        Me.BringSollaTorTopToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.BringSollaTorTopToolStripMenuItem.Text = "Bring SollaTor Top"
        '
        'TransparentFormToolStripMenuItem
        '
        Me.TransparentFormToolStripMenuItem.CheckOnClick = True
        Me.TransparentFormToolStripMenuItem.Name = "TransparentFormToolStripMenuItem"
        Me.TransparentFormToolStripMenuItem.Size = New System.Drawing.Size(186, 22)
        Me.TransparentFormToolStripMenuItem.Text = "Transparent Form"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(72, 22)
        Me.ToolStripButton4.Text = "Preference"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(32, 22)
        Me.ToolStripButton3.Text = "Exit"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton5, Me.ToolStripButton6})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(740, 39)
        Me.ToolStrip2.TabIndex = 3
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButton5.Text = "Start"
        Me.ToolStripButton5.ToolTipText = "Start Optimization"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Enabled = False
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButton6.Text = "Stop"
        Me.ToolStripButton6.ToolTipText = "Stop Optimization"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpTopicsToolStripMenuItem, Me.AboutTextureOptimizerToolStripMenuItem})
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(48, 22)
        Me.ToolStripButton2.Text = "Help"
        '
        'HelpTopicsToolStripMenuItem
        '
        Me.HelpTopicsToolStripMenuItem.Name = "HelpTopicsToolStripMenuItem"
        Me.HelpTopicsToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.HelpTopicsToolStripMenuItem.Text = "Help Topics"
        '
        'AboutTextureOptimizerToolStripMenuItem
        '
        Me.AboutTextureOptimizerToolStripMenuItem.Name = "AboutTextureOptimizerToolStripMenuItem"
        Me.AboutTextureOptimizerToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.AboutTextureOptimizerToolStripMenuItem.Text = "About Texture Optimizer"
        '
        'frmMDI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(740, 545)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Name = "frmMDI"
        Me.Text = "Texture Optimizer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuLoad As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents MainPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextureEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnalysisChartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrendChartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusWindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents LaunchSollaTorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BringSollaTorFrontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BringSollaTorTopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransparentFormToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HelpTopicsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutTextureOptimizerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
