''' <summary>
''' MDI child holding the 3-D candela preview of the source design.
''' </summary>
Public Class frm3DViewer
    Inherits Form

    Friend WithEvents D3DCandelaPreview As D3DGraphChart.D3DGraphicChart

    Public Sub New()
        D3DCandelaPreview = New D3DGraphChart.D3DGraphicChart
        SuspendLayout()
        D3DCandelaPreview.Dock = DockStyle.Fill
        ' The cut profile of the azimuth being edited is drawn on the preview.
        D3DCandelaPreview.ShowPolarCutProfile = True
        Controls.Add(D3DCandelaPreview)
        ClientSize = New Size(334, 284)
        ControlBox = False
        Text = "3D Viewer"
        ResumeLayout(False)
    End Sub
End Class
