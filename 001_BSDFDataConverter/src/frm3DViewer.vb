''' <summary>
''' MDI child with the 3-D polar candela preview of the current incident ray: the measured data
''' (RB_Origin) or the fitted ABg model, and the integrated value of the measured data.
''' </summary>
Public Class frm3DViewer
    Inherits Form

    Friend WithEvents D3DCandelaPreview As D3DGraphChart.D3DGraphicChart
    Friend WithEvents RB_Origin As RadioButton
    Friend WithEvents RB_ABg As RadioButton
    Friend WithEvents Label_Integral As Label

    Public Sub New()
        D3DCandelaPreview = New D3DGraphChart.D3DGraphicChart
        RB_Origin = New RadioButton
        RB_ABg = New RadioButton
        Label_Integral = New Label
        SuspendLayout()
        RB_Origin.Text = "Measured" : RB_Origin.Checked = True : RB_Origin.AutoSize = True
        RB_Origin.Location = New Point(4, 4)
        RB_ABg.Text = "ABg model" : RB_ABg.AutoSize = True
        RB_ABg.Location = New Point(90, 4)
        Label_Integral.AutoSize = True
        Label_Integral.Location = New Point(190, 7)
        D3DCandelaPreview.Location = New Point(0, 28)
        D3DCandelaPreview.Size = New Size(334, 284)
        D3DCandelaPreview.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Controls.AddRange(New Control() {RB_Origin, RB_ABg, Label_Integral, D3DCandelaPreview})
        ClientSize = New Size(334, 312)
        ControlBox = False
        Text = "3D Viewer"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private Sub RB_Origin_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RB_Origin.CheckedChanged
        frmAngManagerII.UpdateFrm3DViewer()
    End Sub
End Class
