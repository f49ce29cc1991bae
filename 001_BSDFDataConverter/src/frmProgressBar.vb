''' <summary>
''' Shows the progress and status of a long file import (driven by gTime in GlobalVariables).
''' </summary>
Public Class frmProgressBar
    Inherits Form

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents Label_Status As Label

    Public Sub New()
        GroupBox1 = New GroupBox
        ProgressBar1 = New ProgressBar
        Label_Status = New Label
        SuspendLayout()
        GroupBox1.Text = "Loading"
        GroupBox1.Location = New Point(8, 4)
        GroupBox1.Size = New Size(300, 74)
        ProgressBar1.Location = New Point(10, 20)
        ProgressBar1.Size = New Size(280, 20)
        ProgressBar1.Minimum = 0
        ' Whatever drives ProgressBar1.Value must keep it between 0 and 100, so it works as a
        ' percentage.
        ProgressBar1.Maximum = 100
        ' Sits under the bar inside the group box, for the status text of the current load.
        Label_Status.Location = New Point(10, 48)
        Label_Status.Size = New Size(280, 18)
        GroupBox1.Controls.AddRange(New Control() {ProgressBar1, Label_Status})
        Controls.Add(GroupBox1)
        ClientSize = New Size(316, 84)
        ' A fixed tool window cannot be resized and has a small title bar.
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        Text = "BSDF Converter"
        ResumeLayout(False)
    End Sub
End Class
