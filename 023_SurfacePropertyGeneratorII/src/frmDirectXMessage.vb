''' <summary>
''' Warns about the DirectX requirement and lets the user choose how to proceed. On load it fills
''' labels with the detected and required DirectX versions and the steps for installing the
''' redistributable. Label4 behaves like a hyperlink that opens the download page. Exit ends the
''' whole program, while Continue clears the shared g3DEnabled flag and only closes this form.
''' </summary>
Public Class frmDirectXMessage
    Private Sub frmDirectXMessage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' No DirectX version can be read where the registry has none (off Windows).
        Dim v As Version = frm3DViewer.D3DCandelaPreview.GetDirectXVersion
        ' Testing for Nothing first avoids calling ToString on a missing version, which would
        ' throw.
        lblDXVersion.Text = If(v Is Nothing, "not found", v.ToString)
        ' The Chr(10) and Chr(13) pair splits the label across lines, and the next statement
        ' appends the rest of the sentence.
        Label2.Text = "The requirement of DirectX in this utility is " & gRequiredDXVersion.ToString & ", to ensure the correct graphic performance, " & Chr(10) & Chr(13)
        Label2.Text &= " it is recommended that the following DirectX redistributable from Microsoft also be downloaded and installed:"

        Label3.Text = ">> go to the "
        Label5.Text = ">> click the Download button and save ""directx_aug2008_redist.exe"" to your Desktop"
        Label6.Text = ">> once the download is complete, create a new folder on your Desktop named ""DirectX Temp Files"""
        Label7.Text = ">> double-click on ""directx_aug2008_redist.exe"", click Run, and when prompted for a location to save the files," & Chr(10) & Chr(13)
        Label7.Text &= "   point to the new ""DirectX Temp Files"" folder on your Desktop"
        Label8.Text = ">> open the ""DirectX Temp Files"", then double-click on ""DXSETUP.exe"" to install the files"
        Label9.Text = ">> upon completion, delete ""directx_aug2008_redist.exe"" and the folder ""DirectX Temp Files"" from your Desktop"
    End Sub

    Private Sub Label4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label4.Click
        ' Passing a URL to Process.Start hands it to the shell, which opens it in the default
        ' browser.
        System.Diagnostics.Process.Start("http://www.microsoft.com/downloads/details.aspx?FamilyID=c1367bc3-4676-481a-bfaa-5c15d1d7199d&DisplayLang=en")
    End Sub

    Private Sub Label4_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label4.MouseEnter
        ' The cursor is set on the whole form rather than on the label, so MouseLeave has to
        ' restore it.
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub Label4_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label4.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' End stops the process at once, without running FormClosing handlers or returning to the
    ''' caller.
    ''' </summary>
    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        End
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        ' The choice is stored in the shared flag before Close, so the form ends with 3D turned
        ' off.
        g3DEnabled = False
        Me.Close()
    End Sub
End Class
