''' <summary>
''' Modal dialog that accepts OK only when both the incident and azimuth angle boxes hold numbers,
''' and lets Cancel close without any check.
''' </summary>
Public Class Dialog_ImportFile

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim incAngle As Double
        Dim aziAngle As Double

        Try
            ' CDbl throws on empty or non-numeric text such as "abc", so the catch shows the
            ' message and exits with the dialog still open.
            incAngle = CDbl(Me.TB_IncAngle.Text)
        Catch ex As Exception
            MsgBox("Invalid input, please re-enter a valid incident angle value", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End Try

        ' Checked only after the incident angle parses, so one click shows at most one error.
        Try
            aziAngle = CDbl(Me.TB_AziAngle.Text)
        Catch ex As Exception
            MsgBox("Invalid input, please re-enter a valid azimuth angle value", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End Try

        ' Reached only when both angles parse, so ShowDialog returns OK only for numeric input.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Dialog_ImportFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
