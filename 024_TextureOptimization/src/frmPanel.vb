''' <summary>
''' Optimization Control Panel: the host model and observation plane, the result folder, file
''' prefix and texture file, the initial and maximum density and the iteration limits.
''' VarifyParameters reads these controls when a run starts.
''' </summary>
Public Class frmPanel

    Private Sub frmPanel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing only hides the panel, like the other child windows.
        Me.Visible = False
        e.Cancel = True
    End Sub

    Private Sub frmPanel_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The first entry of the Windows drop-down mirrors this form's visibility.
        Dim tmpItem As ToolStripMenuItem = frmMDI.ToolStripDropDownButton1.DropDownItems(0)
        tmpItem.Checked = Me.Visible
    End Sub

    Private Sub btnBrowseModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseModel.Click
        OpenFileDialog1.Filter = "All files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        txtModelName.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub btnBrowseFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseFolder.Click
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        txtResultFolder.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    Private Sub btnBrowseTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseTexture.Click
        SaveFileDialog1.Filter = "Texture File (*.txt)|*.txt"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        txtTextureFileName.Text = SaveFileDialog1.FileName
    End Sub

    Private Sub rbInitFixed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbInitFixed.CheckedChanged
        txtInitDensity.Enabled = rbInitFixed.Checked
    End Sub
End Class
