' Main MDI window: it checks the command-line launch code, prepares a per-user working folder with
' fixed temporary file paths, and hosts the tool child forms that the View menu items show and
' hide. The Start toolbar button validates parameters, resets the result viewer, and then runs
' either OptimizationProcess or RunSimplexAlgo, depending on the selected algorithm index. The
' Abort button sets the shared Aborted flag and closes the DDE link of every copy in TP. Start,
' Abort, Save and Load are enabled or disabled together, so each exit path restores them as a
' group. Load records the MDI client background colour and the window's extended style, which the
' transparency toggle later writes back.
Imports Win32LayeredForm.User32Wrappers

Public Class frmMDI

    ''' <summary>
    ''' Asks for confirmation, and answering No cancels the close. Otherwise it hides and disposes
    ''' the texture form's 3D map before the texture form itself, ignores any failure, and calls End
    ''' to terminate the whole process.
    ''' </summary>
    Private Sub frmMDI_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim A As MsgBoxResult
        A = MsgBox("Are you sure to exit from Texture Optimizer?", MsgBoxStyle.YesNo, "Caution")
        If A = MsgBoxResult.No Then
            e.Cancel = True
            Exit Sub
        End If
        Try
            If frmTexture.D3DMap.Visible Then frmTexture.D3DMap.Visible = False
            frmTexture.D3DMap.Dispose()
            frmTexture.Dispose()
        Catch ex As Exception

        End Try
        End
    End Sub


    ''' <summary>
    ''' F1 opens the same compiled help file as Help Topics; Load sets its path.
    ''' </summary>
    Private Sub frmMDI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    Private Sub frmMDI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s1() As String

        ' GetCommandLineArgs puts the executable path at index 0, so a length of 1 means no launch
        ' code was passed, and s1(1) is the first real argument. Any failed check ends the process
        ' before a child form is shown.
        s1 = Environment.GetCommandLineArgs
        If s1 Is Nothing Then
            MsgBox("Texture Optimizer can only be launched from SollaTor Utilities menu", , "Texture Optimizer")
            End
        End If
        If s1.Length = 1 Then
            MsgBox("Texture Optimizer can only be launched from SollaTor Utilities menu", , "Texture Optimizer")
            End
        End If
        If CheckLaunchCode(s1(1)) = False Then
            MsgBox("Texture Optimizer can only be launched from SollaTor Utilities menu", , "Texture Optimizer")
            End
        End If
        Dim C As Control
        ' The MDI client's original background colour is kept in MDIClientBC so that turning
        ' transparency off can restore it.
        For Each C In Me.Controls
            If TypeOf C Is MdiClient Then
                MDIClientBC = C.BackColor
            End If
        Next
        ' Working files live under the roaming application data folder, which is created on first
        ' run. The four file names derived below are fixed, so every run uses the same paths.
        WorkingPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        WorkingPath += "\Contoso Optics\Texture Optimizer"
        If My.Computer.FileSystem.DirectoryExists(WorkingPath) = False Then
            My.Computer.FileSystem.CreateDirectory(WorkingPath)
        End If
        TempSchemeFileName = WorkingPath + "\tempScheme.scm"
        TempMapFileName = WorkingPath + "\tempMap.bmp"
        TempTextFileName = WorkingPath + "\tempText.txt"
        DefaultParametersFileName = WorkingPath + "\DefalutSettings.cfg"
        ' Target, panel and texture forms are shown at once; the result viewer, smoothing and
        ' graph forms are only parented here and stay hidden until opened later.
        frmTarget.MdiParent = Me
        frmTarget.Show()
        frmPanel.MdiParent = Me
        frmPanel.Show()
        frmTexture.MdiParent = Me
        frmTexture.Show()
        frmResultViewer.MdiParent = Me
        frmMDSmooth.MdiParent = Me

        frmTextureMapGraph.MdiParent = Me

        Dim MDIFormHandle As IntPtr
        ' The window is found by its current caption. The extended style read here is the baseline
        ' that turning transparency off writes back.
        MDIFormHandle = FindWindow(Nothing, Me.Text)
        MDIFormIndex = GetWindowLong(MDIFormHandle, GWL.GWL_EXSTYLE)
        ' The system setup button exists only when MultipleTPAllowed is set.
        If MultipleTPAllowed = True Then
            ToolStripButton4.Enabled = True
            ToolStripButton4.Visible = True
        Else
            ToolStripButton4.Enabled = False
            ToolStripButton4.Visible = False
        End If
        HelpProvider1.HelpNamespace = My.Application.Info.DirectoryPath & "\hlp\to.chm"
        ' The progress form is shown and then hidden right away, so its window is created now
        ' while staying out of sight.
        frmProgress.Show()
        frmProgress.Visible = False
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        SaveFileDialog1.Filter = "cfg files (*.cfg) |*.cfg|All files (*.*)|*.*"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        SaveParameters(SaveFileDialog1.FileName, True, True, False)
    End Sub

    Private Sub mnuLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoad.Click
        OpenFileDialog1.Filter = "cfg files (*.cfg) |*.cfg|All files (*.*)|*.*"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        LoadParameters(OpenFileDialog1.FileName)
        ' Changing the caption also changes the title that the transparency toggle passes to
        ' FindWindow, which still matches because it reads Me.Text at that time.
        Me.Text = "Texture Optimizer - " & OpenFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' Each view menu item flips its child form's Visible flag, so repeated clicks alternate
    ''' between show and hide.
    ''' </summary>
    Private Sub AnalysisChartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnalysisChartToolStripMenuItem.Click
        If frmResultViewer.Visible = True Then
            frmResultViewer.Visible = False
        Else
            frmResultViewer.Visible = True
        End If
    End Sub

    Private Sub MainPanelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainPanelToolStripMenuItem.Click
        If frmPanel.Visible = True Then
            frmPanel.Visible = False
        Else
            frmPanel.Visible = True
        End If
    End Sub

    Private Sub TextureEditorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextureEditorToolStripMenuItem.Click
        If frmTexture.Visible = True Then
            frmTexture.Visible = False
        Else
            frmTexture.Visible = True
        End If
    End Sub

    Private Sub StatusWindowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StatusWindowToolStripMenuItem.Click
        If frmStatus.Visible = True Then
            frmStatus.Visible = False
        Else
            frmStatus.Visible = True
        End If
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        If frmTarget.Visible = True Then
            frmTarget.Visible = False
        Else
            frmTarget.Visible = True
        End If
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
    End Sub

    ''' <summary>
    ''' The Exit toolbar button asks the same question as closing the window; Yes hides and disposes
    ''' the 3D map and then ends the process.
    ''' </summary>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        Dim A As MsgBoxResult
        A = MsgBox("Are you sure to exit from Texture Optimizer?", MsgBoxStyle.YesNo, "Caution")
        If A = MsgBoxResult.No Then
            Exit Sub
        End If
        Try
            If frmTexture.D3DMap.Visible Then frmTexture.D3DMap.Visible = False
            frmTexture.D3DMap.Dispose()
            End
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens system setup modally; Load makes this button reachable only when multiple copies are
    ''' allowed.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        frmSystemSetup.ShowDialog()
    End Sub

    ''' <summary>
    ''' Start is disabled and Abort enabled first, so a second run cannot begin while one is active.
    ''' Every early exit below re-enables Start, Save and Load and disables Abort and the status
    ''' form's Button1.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        Dim RetVal As Integer
        ToolStripButton5.Enabled = False
        ToolStripButton6.Enabled = True
        mnuSave.Enabled = False
        mnuLoad.Enabled = False
        With frmResultViewer
            .LoadLogFileToolStripMenuItem.Enabled = False
            ' The result viewer is switched to automatic updating with an empty view range, shown
            ' as 0/0, before any result exists.
            .rbAutoUpdater.Checked = True
            .tbViewID.Maximum = 0
            .tbViewID.Value = 0
            .txtViewID.Text = "0/0"
        End With
        ' A negative return from VarifyParameters means the settings were rejected; only the
        ' button states have changed so far, and they are undone here.
        RetVal = VarifyParameters()
        If RetVal < 0 Then
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = False
            mnuSave.Enabled = True
            mnuLoad.Enabled = True
            frmStatus.Button1.Enabled = False
            Exit Sub
        End If
        ' The previous result and best-so-far picture are both given Nothing before a new run.
        frmResultViewer.ShowResult(Nothing)
        frmStatus.UpdateBestSoFarPicture(Nothing)
        Try
            CheckExistResultantFiles()
        Catch ex As Exception
            ' Nothing has started yet, so the buttons are unlocked directly and the error is shown.
            MsgBox(ex.Message, , "Texture Optimizer")
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = False
            mnuSave.Enabled = True
            mnuLoad.Enabled = True
            frmStatus.Button1.Enabled = False
            frmResultViewer.LoadLogFileToolStripMenuItem.Enabled = True
            Exit Sub
        End Try
        With frmResultViewer
            ' The contour scale tops out 10% above SYSMaxDensity; for example, a maximum of 50
            ' gives 55. Both grids take the same per-cell widths and heights, so density and flux
            ' cells line up.
            .dgvDensityMap.ContourMaxValue = SYSMaxDensity * 1.1
            .dgvDensityMap.UnequalCellDrawnSize = True
            .dgvDensityMap.SetCellDrawnWidth(arrDensityCellWidth)
            .dgvDensityMap.SetCellDrawnHeight(arrDensityCellHeight)
            .dgvFlux.UnequalCellDrawnSize = True
            .dgvFlux.SetCellDrawnWidth(arrDensityCellWidth)
            .dgvFlux.SetCellDrawnHeight(arrDensityCellHeight)
        End With


        ' Index 0 runs OptimizationProcess, and a negative return from it also turns off the
        ' status form's real-time timer; index 1 runs RunSimplexAlgo.
        Select Case frmTexture.cboAlgoType.SelectedIndex
            Case 0
                RetVal = OptimizationProcess()
                If RetVal < 0 Then
                    ToolStripButton5.Enabled = True
                    ToolStripButton6.Enabled = False
                    mnuSave.Enabled = True
                    mnuLoad.Enabled = True
                    frmStatus.Button1.Enabled = False
                    frmStatus.TurnOffRealTimer()
                    Exit Sub
                End If
            Case 1
                RunSimplexAlgo()
        End Select
    End Sub

    ''' <summary>
    ''' Abort sets the shared Aborted flag, then clears events and closes the DDE link on TP(0)
    ''' through TP(TPCopyNum - 1); with TPCopyNum at 0 the loop does nothing. It then unlocks the
    ''' same controls as a failed start.
    ''' </summary>
    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click
        Dim A As MsgBoxResult
        Dim N As Integer
        A = MsgBox("Are you sure to abort the optimization process immediately?", MsgBoxStyle.YesNo)
        If A = MsgBoxResult.Yes Then
            Aborted = True
            For N = 0 To TPCopyNum - 1
                TP(N).ClearEvents()
                TP(N).CloseDDE()
            Next

            mnuSave.Enabled = True
            mnuLoad.Enabled = True
            frmStatus.Button1.Enabled = False
            ToolStripButton5.Enabled = True
            ToolStripButton6.Enabled = False
        End If
    End Sub

    Private Sub LaunchSollaTorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LaunchSollaTorToolStripMenuItem.Click
        ' TP is created with a single element only when it is Nothing, so launching works before
        ' any run has filled the array; an existing array is kept, and element 0 is used.
        If TP Is Nothing Then
            ReDim TP(0)
            TP(0) = New clsTPBasicClass.clsTPBasicClass(False, False)
        End If
        TP(0).LaunchSollaTor(True)
    End Sub

    Private Sub BringSollaTorFrontToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BringSollaTorFrontToolStripMenuItem.Click
        ' This item kills the external process after confirmation, whatever its name suggests.
        If MsgBox("Are you sure to kill the current SollaTor process?", MsgBoxStyle.YesNo, "Warning") = MsgBoxResult.No Then Exit Sub

        If TP Is Nothing Then
            ReDim TP(0)
            TP(0) = New clsTPBasicClass.clsTPBasicClass(False, False)
        End If
        ' KillSollaTor is called on the class itself, not on TP(0).
        clsTPBasicClass.clsTPBasicClass.KillSollaTor()
    End Sub

    Private Sub BringSollaTorTopToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BringSollaTorTopToolStripMenuItem.Click
        Dim hWnd As IntPtr

        ' The external window is located by its exact caption; if none matches, FindWindow returns
        ' a zero handle.
        hWnd = FindWindow(Nothing, "SollaTor Expert")
        SetForegroundWindow(hWnd)
    End Sub

    Private Sub TransparentFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransparentFormToolStripMenuItem.Click
        Dim hWnd As IntPtr
        Dim C As Control
        ' When checked, the MDI client is painted in the same colour that is then passed as the
        ' layered window's colour key, so that background becomes see-through. When unchecked, the
        ' saved colour and extended style are written back.
        If TransparentFormToolStripMenuItem.Checked = True Then
            For Each C In Me.Controls
                If TypeOf C Is MdiClient Then
                    C.BackColor = Color.FromArgb(255, 254, 253)
                    Exit For
                End If
            Next
            hWnd = FindWindow(Nothing, Me.Text)
            ' The layered flag is added to the current extended style; the value saved at load
            ' restores the original style.
            SetWindowLong(hWnd, GWL.GWL_EXSTYLE, GetWindowLong(hWnd, GWL.GWL_EXSTYLE) Or WS_EX.WS_EX_LAYERED)
            ' Alpha 255 keeps the rest of the window opaque, since only LWA_COLORKEY is applied.
            SetLayeredWindowAttributes(hWnd, RGB(255, 254, 253), 255, LWA.LWA_COLORKEY)
        Else
            For Each C In Me.Controls
                If TypeOf C Is MdiClient Then
                    C.BackColor = MDIClientBC
                    Exit For
                End If
            Next
            hWnd = FindWindow(Nothing, Me.Text)
            SetWindowLong(hWnd, GWL.GWL_EXSTYLE, MDIFormIndex)
        End If
    End Sub

    Private Sub AboutTextureOptimizerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutTextureOptimizerToolStripMenuItem.Click
        AboutBox.ShowDialog()
    End Sub

    Private Sub HelpTopicsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpTopicsToolStripMenuItem.Click
        Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

End Class
