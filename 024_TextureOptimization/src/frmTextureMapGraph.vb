''' <summary>
''' Shows a texture bitmap in a zoomable picture box created when the form loads; ShowTextureGraph
''' needs that Load to have run first, because zpbTexture is created there.
''' </summary>
Public Class frmTextureMapGraph

    Private zpbTexture As ctrlZoomPictureBox.ctrlZoomPictureBox

    Private Sub frmTextureMapGraph_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        zpbTexture = New ctrlZoomPictureBox.ctrlZoomPictureBox
        Me.Controls.Add(zpbTexture)
        With zpbTexture
            ' For a 1000-pixel-wide client area the box starts at 20 and is 960 wide, leaving 20
            ' on each side.
            .Left = Me.ClientSize.Width * 0.02
            .Top = Me.ClientSize.Height * 0.02
            .Width = Me.ClientSize.Width * 0.96
            .Height = Me.ClientSize.Height * 0.96
            .Visible = True
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
        End With
    End Sub

    Public Sub ShowTextureGraph(ByVal BM As Bitmap)
        zpbTexture.ShowMap = True
        zpbTexture.Image = BM
        zpbTexture.ZoomAll()
    End Sub

End Class
