''' <summary>
''' Picks a colour target on the CIE diagram of ctrlCIEPlot (xy or u'v', as the caller sets
''' CIEType). OK keeps the picked SelectedCIEPos; Cancel leaves it Nothing.
''' </summary>
Public Class frmCIESelector
    Inherits System.Windows.Forms.Form

    Public SelectedCIEPos As PointF
    Friend WithEvents ctrlCIEPlot As ctrlColorCalculator.ctrlColorCalculator
    Friend WithEvents lblPos As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    Public Sub New()
        ctrlCIEPlot = New ctrlColorCalculator.ctrlColorCalculator With {.Location = New Point(12, 12), .Size = New Size(400, 400)}
        lblPos = New Label With {.Location = New Point(12, 424), .AutoSize = True}
        btnCancel = New Button With {.Text = "Cancel", .Location = New Point(232, 418), .Size = New Size(86, 28), .DialogResult = DialogResult.Cancel}
        btnOK = New Button With {.Text = "OK", .Location = New Point(326, 418), .Size = New Size(86, 28), .DialogResult = DialogResult.OK}
        Controls.AddRange(New Control() {ctrlCIEPlot, lblPos, btnCancel, btnOK})
        ClientSize = New Size(424, 458)
        Text = "CIE target"
    End Sub

    ''' <summary>
    ''' Shows the given position as the current target.
    ''' </summary>
    Public Sub UpdateCIEValue(ByVal pos As PointF)
        SelectedCIEPos = pos
        ctrlCIEPlot.DeleteMarkPoint("Target")
        ctrlCIEPlot.AddMarkPoint("Target", ctrlCIEPlot.CIEType, pos, Color.Black)
        lblPos.Text = "(" & pos.X.ToString & "," & pos.Y.ToString & ")"
    End Sub

    Private Sub ctrlCIEPlot_ColorSelected(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal CIEPos As PointF, ByVal RGB As Color, ByVal CCT As Double) Handles ctrlCIEPlot.ColorSelected
        UpdateCIEValue(CIEPos)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        SelectedCIEPos = Nothing
        Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Close()
    End Sub
End Class
