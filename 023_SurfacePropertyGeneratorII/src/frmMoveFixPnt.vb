''' <summary>
''' Dialog that parses two numbers, hands them to frmAngularEditor.AngEditor_FixedPntDataChanged and
''' then hides itself; both applying and closing only hide it.
''' </summary>
Public Class frmMoveFixPnt

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' Empty or non-numeric text is not applied. Arguments go +90 first, then -90.
        Dim valueAt90 As Double, valueAtN90 As Double
        If Not Double.TryParse(txtValueAt90.Text, valueAt90) OrElse Not Double.TryParse(txtValueAtN90.Text, valueAtN90) Then Return
        frmAngularEditor.AngEditor_FixedPntDataChanged(valueAt90, valueAtN90)
        Me.Hide()
    End Sub

    Private Sub frmMoveFixPnt_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling the close keeps this instance and its typed text alive, so the form can be
        ' shown again rather than being disposed.
        e.Cancel = True
        Me.Hide()
    End Sub
End Class
