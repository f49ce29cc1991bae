<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTool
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.chkShowbitmap = New System.Windows.Forms.CheckBox
        Me.rbBitmap = New System.Windows.Forms.RadioButton
        Me.chkShowRays = New System.Windows.Forms.CheckBox
        Me.rbEditRays = New System.Windows.Forms.RadioButton
        Me.rbEditObject = New System.Windows.Forms.RadioButton
        Me.rbEditSegment = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboUnit = New System.Windows.Forms.ComboBox
        Me.Panel1.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TrackBar1)
        Me.Panel1.Controls.Add(Me.chkShowbitmap)
        Me.Panel1.Controls.Add(Me.rbBitmap)
        Me.Panel1.Controls.Add(Me.chkShowRays)
        Me.Panel1.Controls.Add(Me.rbEditRays)
        Me.Panel1.Controls.Add(Me.rbEditObject)
        Me.Panel1.Controls.Add(Me.rbEditSegment)
        Me.Panel1.Location = New System.Drawing.Point(6, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(124, 225)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 185)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 15)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Opacity"
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(39, 183)
        Me.TrackBar1.Maximum = 100
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(85, 45)
        Me.TrackBar1.TabIndex = 5
        Me.TrackBar1.TickFrequency = 10
        Me.TrackBar1.Value = 100
        '
        'chkShowbitmap
        '
        Me.chkShowbitmap.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkShowbitmap.Checked = True
        Me.chkShowbitmap.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowbitmap.Location = New System.Drawing.Point(66, 123)
        Me.chkShowbitmap.Name = "chkShowbitmap"
        Me.chkShowbitmap.Size = New System.Drawing.Size(54, 54)
        Me.chkShowbitmap.TabIndex = 4
        Me.chkShowbitmap.Text = "Show Bitmap"
        Me.chkShowbitmap.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkShowbitmap.UseVisualStyleBackColor = True
        '
        'rbBitmap
        '
        Me.rbBitmap.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbBitmap.Location = New System.Drawing.Point(6, 123)
        Me.rbBitmap.Name = "rbBitmap"
        Me.rbBitmap.Size = New System.Drawing.Size(55, 55)
        Me.rbBitmap.TabIndex = 3
        Me.rbBitmap.Text = "Bitmap"
        Me.rbBitmap.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbBitmap.UseVisualStyleBackColor = True
        '
        'chkShowRays
        '
        Me.chkShowRays.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkShowRays.Location = New System.Drawing.Point(66, 63)
        Me.chkShowRays.Name = "chkShowRays"
        Me.chkShowRays.Size = New System.Drawing.Size(54, 54)
        Me.chkShowRays.TabIndex = 1
        Me.chkShowRays.Text = "Show Rays"
        Me.chkShowRays.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkShowRays.UseVisualStyleBackColor = True
        '
        'rbEditRays
        '
        Me.rbEditRays.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbEditRays.Location = New System.Drawing.Point(5, 62)
        Me.rbEditRays.Name = "rbEditRays"
        Me.rbEditRays.Size = New System.Drawing.Size(55, 55)
        Me.rbEditRays.TabIndex = 2
        Me.rbEditRays.Text = "Rays"
        Me.rbEditRays.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbEditRays.UseVisualStyleBackColor = True
        '
        'rbEditObject
        '
        Me.rbEditObject.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbEditObject.Location = New System.Drawing.Point(65, 3)
        Me.rbEditObject.Name = "rbEditObject"
        Me.rbEditObject.Size = New System.Drawing.Size(55, 55)
        Me.rbEditObject.TabIndex = 1
        Me.rbEditObject.Text = "Obj"
        Me.rbEditObject.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbEditObject.UseVisualStyleBackColor = True
        '
        'rbEditSegment
        '
        Me.rbEditSegment.Appearance = System.Windows.Forms.Appearance.Button
        Me.rbEditSegment.Checked = True
        Me.rbEditSegment.Location = New System.Drawing.Point(4, 3)
        Me.rbEditSegment.Name = "rbEditSegment"
        Me.rbEditSegment.Size = New System.Drawing.Size(55, 55)
        Me.rbEditSegment.TabIndex = 0
        Me.rbEditSegment.TabStop = True
        Me.rbEditSegment.Text = "Seg"
        Me.rbEditSegment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rbEditSegment.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 240)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 15)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Unit:"
        '
        'cboUnit
        '
        Me.cboUnit.FormattingEnabled = True
        Me.cboUnit.Location = New System.Drawing.Point(43, 234)
        Me.cboUnit.Name = "cboUnit"
        Me.cboUnit.Size = New System.Drawing.Size(81, 23)
        Me.cboUnit.TabIndex = 2
        '
        'frmTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(136, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboUnit)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "frmTool"
        Me.Text = "Toolbox"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbEditSegment As System.Windows.Forms.RadioButton
    Friend WithEvents rbEditObject As System.Windows.Forms.RadioButton
    Friend WithEvents chkShowRays As System.Windows.Forms.CheckBox
    Friend WithEvents rbEditRays As System.Windows.Forms.RadioButton
    Friend WithEvents rbBitmap As System.Windows.Forms.RadioButton
    Friend WithEvents chkShowbitmap As System.Windows.Forms.CheckBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboUnit As System.Windows.Forms.ComboBox
End Class
