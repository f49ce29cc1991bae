Partial Public Class frmTexture

    ' The last PostMessage arguments, read by MTUpdateProgressBar on the UI thread.
    Private mMsg As String
    Private mType As String
    Private mValue1 As Integer
    Private mValue2 As Integer

    ''' <summary>
    ''' Handler of clsTextureMap.PostMessage: pattern generation and drawing show their progress on
    ''' frmTextureMapGraph; "progress-done" hides the bar and its label.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal msg As String, ByVal type As String, ByVal value1 As Integer, ByVal value2 As Integer)
        With frmTextureMapGraph
            If type = "progress-done" Then
                .lblLoading.Visible = False
                .ProgressBar1.Visible = False
                Exit Sub
            End If
            .lblLoading.Visible = True
            .ProgressBar1.Visible = True
            .ProgressBar1.Maximum = Math.Max(value1, value2)
            Select Case msg
                Case "Pattern generating"
                    UpdatePatternProgressbar(value1, value2)
                Case "Drawing Texture Map"
                    UpdateDrawTextureProgressbar(value1, value2)
                Case Else
                    .lblLoading.Text = msg & "..."
                    .ProgressBar1.Value = value1
            End Select
        End With
    End Sub

    Private Sub MTUpdateProgressBar()
        UpdateProgressBar(mMsg, mType, mValue1, mValue2)
    End Sub
End Class
