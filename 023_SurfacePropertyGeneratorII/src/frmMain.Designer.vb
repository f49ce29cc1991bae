<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutSurfaceSourcePropertyGeneratorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.HelpProvider = New System.Windows.Forms.HelpProvider
        Me.Tool_File = New System.Windows.Forms.ToolStripDropDownButton
        Me.Tool_File_New = New System.Windows.Forms.ToolStripMenuItem
        Me.Tool_File_Save = New System.Windows.Forms.ToolStripMenuItem
        Me.Tool_File_Load = New System.Windows.Forms.ToolStripMenuItem
        Me.Tool_File_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.Tool_Export = New System.Windows.Forms.ToolStripButton
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_File, Me.Tool_Export, Me.ToolStripDropDownButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(788, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem, Me.ToolStripSeparator1, Me.AboutSurfaceSourcePropertyGeneratorToolStripMenuItem})
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(40, 22)
        Me.ToolStripDropDownButton2.Text = "&Help"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.HelpToolStripMenuItem.Text = "&Help Topics"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(261, 6)
        '
        'AboutSurfaceSourcePropertyGeneratorToolStripMenuItem
        '
        Me.AboutSurfaceSourcePropertyGeneratorToolStripMenuItem.Name = "AboutSurfaceSourcePropertyGeneratorToolStripMenuItem"
        Me.AboutSurfaceSourcePropertyGeneratorToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.AboutSurfaceSourcePropertyGeneratorToolStripMenuItem.Text = "About Surface Source Property Generator"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Tool_File
        '
        Me.Tool_File.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Tool_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Tool_File_New, Me.Tool_File_Save, Me.Tool_File_Load, Me.Tool_File_Exit})
        Me.Tool_File.Image = CType(resources.GetObject("Tool_File.Image"), System.Drawing.Image)
        Me.Tool_File.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_File.Name = "Tool_File"
        Me.Tool_File.Size = New System.Drawing.Size(35, 22)
        Me.Tool_File.Text = "&File"
        '
        'Tool_File_New
        '
        Me.Tool_File_New.Name = "Tool_File_New"
        Me.Tool_File_New.Size = New System.Drawing.Size(94, 22)
        Me.Tool_File_New.Text = "New"
        '
        'Tool_File_Save
        '
        Me.Tool_File_Save.Name = "Tool_File_Save"
        Me.Tool_File_Save.Size = New System.Drawing.Size(94, 22)
        Me.Tool_File_Save.Text = "Save"
        '
        'Tool_File_Load
        '
        Me.Tool_File_Load.Name = "Tool_File_Load"
        Me.Tool_File_Load.Size = New System.Drawing.Size(94, 22)
        Me.Tool_File_Load.Text = "Load"
        '
        'Tool_File_Exit
        '
        Me.Tool_File_Exit.Name = "Tool_File_Exit"
        Me.Tool_File_Exit.Size = New System.Drawing.Size(94, 22)
        Me.Tool_File_Exit.Text = "Exit"
        '
        'Tool_Export
        '
        Me.Tool_Export.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Tool_Export.Image = CType(resources.GetObject("Tool_Export.Image"), System.Drawing.Image)
        Me.Tool_Export.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Tool_Export.Name = "Tool_Export"
        Me.Tool_Export.Size = New System.Drawing.Size(41, 22)
        Me.Tool_Export.Text = "&Export"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(23, 23)
        Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(788, 419)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmMain"
        Me.Text = "Surface Source Property Generator"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Tool_File As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents Tool_File_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_File_Load As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Tool_File_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_File_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_Export As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutSurfaceSourcePropertyGeneratorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider As System.Windows.Forms.HelpProvider
End Class
