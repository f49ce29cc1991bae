''' <summary>
''' A small progress window: a message and a bar. frmMDI creates it hidden at start.
''' </summary>
Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessage As New Label With {.Dock = DockStyle.Top, .Height = 24, .TextAlign = ContentAlignment.MiddleLeft}
    Friend WithEvents ProgressBar1 As New ProgressBar With {.Dock = DockStyle.Top}

    Public Sub New()
        Me.Text = "Progress"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(320, 56)
        Me.Controls.Add(ProgressBar1)
        Me.Controls.Add(lblMessage)
    End Sub
End Class
