Public Class frmMoveFixPnt

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' CDbl throws on non-numeric text. Arguments go +90 first, then -90.
        frmAngularEditor.AngEditor_FixedPntDataChanged(CDbl(txtValueAt90.Text), CDbl(txtValueAtN90.Text))
        Me.Hide()
    End Sub

    Private Sub frmMoveFixPnt_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling the close keeps the form undisposed so it can be shown again.
        e.Cancel = True
        Me.Hide()
    End Sub
End Class
