''' <summary>
''' Hosts the application's MDI workspace: it refuses to start unless a launch code in the command
''' line checks out, then builds a fresh global sphere data set and docks four tool windows plus an
''' export dialog inside itself. The menu handlers save, load, export or reset that shared global
''' data, and the reset path pushes the new state out to every child window in turn. The MDI client
''' area is painted with a stretched background bitmap, which is redrawn whenever the main form
''' resizes.
''' </summary>
Public Class frmMain
    Private WithEvents mMdiClient As MdiClient
    Private mTPLogo As Bitmap
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CLargs() As String = System.Environment.GetCommandLineArgs
        ' End terminates the whole process at once, so no further Load code runs and the form
        ' never appears.
        If CLargs Is Nothing Then MsgBox("Surface Source Property Generator can only be launched from SollaTor Utilities menu", MsgBoxStyle.OkOnly, "Surface Source Property Generator") : End

        ' assume first argument is the TP EXE
        If CLargs.Length = 1 Then MsgBox("Surface Source Property Generator can only be launched from SollaTor Utilities menu", MsgBoxStyle.OkOnly, "Surface Source Property Generator") : End
        ' The second argument must pass CheckLaunchCode; any other value ends the program with the
        ' same message.
        If Not CheckLaunchCode(CLargs(1)) Then MsgBox("Surface Source Property Generator can only be launched from SollaTor Utilities menu", MsgBoxStyle.OkOnly, "Surface Source Property Generator") : End

        ' get the MDI client control for background painting
        For Each c As Control In Controls
            If TypeOf c Is MdiClient Then
                mMdiClient = CType(c, MdiClient)
                Exit For
            End If
        Next
        FormatChk()

        mTPLogo = My.Resources.BG
        ' A new design starts with one slice at index 0, the same state the New menu command
        ' rebuilds later.
        gData = New clsSphereData
        Dim tmpSlice As New clsSliceData(0)
        gData.AddSlice(tmpSlice)

        frm3DViewer.Visible = False
        frm3DViewer.MdiParent = Me
        frmAngSelector.Visible = False
        frmAngSelector.MdiParent = Me
        frmAngularEditor.MdiParent = Me
        frmAngularEditor.Visible = False
        frmWavelengthList.MdiParent = Me
        frmAngularEditor.Show()
        frmAngSelector.Show()
        ' Each Location is set after the referenced form is shown, so its bounds are valid; with
        ' the angular editor at Left 0 and Width 400, the selector lands at x 403, leaving a
        ' 3-pixel gap.
        frmAngSelector.Location = New Point(frmAngularEditor.Left + frmAngularEditor.Width + 3, frmAngularEditor.Top)
        frmWavelengthList.Show()
        frmWavelengthList.Location = New Point(frmAngularEditor.Left, frmAngularEditor.Top + frmAngularEditor.Height + 3)
        frmWavelengthList.Visible = True
        frm3DViewer.Show()
        frm3DViewer.Location = New Point(frmAngSelector.Left, frmAngSelector.Bottom + 3)
        frm3DViewer.Visible = True
        Dialog_SaveFile.MdiParent = Me

        InitLabel(frm3DViewer)
        InitLabel(frmAngSelector)
        InitLabel(frmAngularEditor)
        InitLabel(frmWavelengthList)
        InitLabel(Dialog_SaveFile)

        Dialog_SaveFile.Visible = False
        'configure the openfiledialog1
        Me.HelpProvider.HelpNamespace = My.Application.Info.DirectoryPath & "\hlp\ssg.chm"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath

        ' Per-user working data is kept in a folder under the roaming application data folder,
        ' created on first run.
        gWorkingPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        gWorkingPath = gWorkingPath & "\DradaRex\SSPGII"
        If Not My.Computer.FileSystem.DirectoryExists(gWorkingPath) Then
            My.Computer.FileSystem.CreateDirectory(gWorkingPath)
        End If

        frmDirectXMessage.Owner = Me
        Dim v As Version = frm3DViewer.D3DCandelaPreview.GetDirectXVersion()
        ' Any difference from the required version shows the notice, not only an older one; it is
        ' modal and owned by this form.
        If (v <> gRequiredDXVersion) Then
            frmDirectXMessage.ShowDialog()
        End If

    End Sub

    Private Sub Tool_File_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_File_Save.Click
        SaveFileDialog1.Filter = "spg File|*.spg"
        ' Only Cancel aborts; any other dialog result saves to the chosen name.
        Dim r As DialogResult = SaveFileDialog1.ShowDialog
        If r = Windows.Forms.DialogResult.Cancel Then Exit Sub
        SaveFile(SaveFileDialog1.FileName)
    End Sub

    Private Sub Tool_File_Load_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_File_Load.Click
        OpenFileDialog1.Filter = "spg File|*.spg"
        OpenFileDialog1.Multiselect = False
        Dim r As DialogResult = OpenFileDialog1.ShowDialog
        If r = Windows.Forms.DialogResult.Cancel Then Exit Sub
        LoadFile(OpenFileDialog1.FileName)
    End Sub

    Private Sub Tool_File_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_File_Exit.Click
        Close()
    End Sub

    Private Sub mMdiClient_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles mMdiClient.Paint
        Dim nXRemainder As Integer = Math.Max(0, mTPLogo.Width - mMdiClient.Width)
        Dim nYRemainder As Integer = Math.Max(0, mTPLogo.Height - mMdiClient.Height)
        ' The logo is stretched to fill the client area exactly, so its aspect ratio follows the
        ' window.
        e.Graphics.DrawImage(mTPLogo, 0, 0, mMdiClient.Width, mMdiClient.Height)
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize can fire before Load has found the MDI client, hence the null check; invalidating
        ' forces the stretched background to be redrawn at the new size.
        If mMdiClient IsNot Nothing Then mMdiClient.Invalidate()
    End Sub

    Private Sub Tool_File_New_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_File_New.Click
        ' Declining leaves the current design untouched; accepting discards it without saving.
        If MsgBox("Do you really want to create a new Source design?", vbYesNo, "Warning") = MsgBoxResult.Yes Then
            gData = New clsSphereData
            Dim tmpSlice As New clsSliceData(0)
            gData.AddSlice(tmpSlice)
            gCurrentAzimuth = 0

            ' After the global data is replaced, each child window is refreshed in turn so that
            ' none keeps showing the old design.
            frmAngularEditor.AngEditor.StartWithDefault()
            frmAngularEditor.UpdategDataCoordinateInfo()
            frmAngSelector.ctrlAngSelector.ClearAngles()
            frmAngSelector.ctrlAngSelector.AddAngle(0)
            frmAngSelector.UpdateCBoxSelector()
            frmWavelengthList.ctrlSpectrum.ClearData()
            frmWavelengthList.ctrlSpectrum.AddData(New PointF(0.547, 1))
            ' Grid events are switched off while the wavelength grid is repopulated, so its
            ' handlers do not react to rows filled in by the code, then switched back on.
            frmWavelengthList.mdgvEventEnabled = False
            frmWavelengthList.UpdatedgvWVs()
            frmWavelengthList.mdgvEventEnabled = True
            frm3DViewer.D3DCandelaPreview.PolarCutProfileAngle = 0
            frmAngularEditor.UpdateFrm3DViewer()
        End If
    End Sub

    Private Sub Tool_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tool_Export.Click
        If gData IsNot Nothing Then
            Dialog_SaveFile.Show()
            Dialog_SaveFile.BringToFront()
        End If
    End Sub

    Private Sub Tool_About_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AboutBox.Show()
        AboutBox.BringToFront()
    End Sub

    Private Sub AboutSurfaceSourcePropertyGeneratorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutSurfaceSourcePropertyGeneratorToolStripMenuItem.Click
        AboutBox.Show()
        AboutBox.BringToFront()
    End Sub


    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        Help.ShowHelp(Me, HelpProvider.HelpNamespace)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            Help.ShowHelp(Me, HelpProvider.HelpNamespace)
        End If
    End Sub

End Class
