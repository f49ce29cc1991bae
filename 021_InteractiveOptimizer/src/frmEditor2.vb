''' <summary>
''' The main window: the profile editor CtrlDrawer1 with the File and Window menus. It opens the
''' tool windows and feeds frmProperty, frmOutput and frmOptimization from the editor's events.
''' </summary>
Public Class frmEditor2
    Inherits System.Windows.Forms.Form

    Friend WithEvents CtrlDrawer1 As ctrlDrawer.ctrlDrawer
    Friend WithEvents MenuStrip1 As MenuStrip
    ''' <summary>
    ''' The three filters feed AskFile; each is a description and a pattern separated by "|", with a
    ''' catch-all pair so files of another extension can still be chosen.
    ''' </summary>
    Private Const DesignFilter As String = "Design files (*.dsn)|*.dsn|All files (*.*)|*.*"
    Private Const SetupFilter As String = "Optimization setup (*.opt)|*.opt|All files (*.*)|*.*"
    Private Const LogFilter As String = "Optimization log (*.log)|*.log|All files (*.*)|*.*"

    ''' <summary>
    ''' The form is built in code; each File item routes through AskFile, so the dialog, the filter
    ''' and the error message are handled in one place.
    ''' </summary>
    Public Sub New()
        CtrlDrawer1 = New ctrlDrawer.ctrlDrawer With {.Dock = DockStyle.Fill, .Name = "CtrlDrawer1"}
        MenuStrip1 = New MenuStrip
        Dim mnuFile As New ToolStripMenuItem("&File")
        mnuFile.DropDownItems.Add("&New design", Nothing, Sub() NewDesign())
        mnuFile.DropDownItems.Add("&Open design...", Nothing, Sub() AskFile(New OpenFileDialog, DesignFilter, AddressOf OpenDesign))
        mnuFile.DropDownItems.Add("&Save design...", Nothing, Sub() AskFile(New SaveFileDialog, DesignFilter, AddressOf CtrlDrawer1.SaveFile))
        mnuFile.DropDownItems.Add(New ToolStripSeparator)
        mnuFile.DropDownItems.Add("Load optimization setup...", Nothing, Sub() AskFile(New OpenFileDialog, SetupFilter, Sub(f) frmOptimization.LoadDataFromFile(f)))
        mnuFile.DropDownItems.Add("Save optimization setup...", Nothing, Sub() AskFile(New SaveFileDialog, SetupFilter, AddressOf SaveSetup))
        mnuFile.DropDownItems.Add("Load log...", Nothing, Sub() AskFile(New OpenFileDialog, LogFilter, Sub(f) ShowLog(f)))
        mnuFile.DropDownItems.Add("Save log...", Nothing, Sub() AskFile(New SaveFileDialog, LogFilter, Sub(f) frmOptimizationLog.SaveLogFile(f, False)))
        mnuFile.DropDownItems.Add(New ToolStripSeparator)
        mnuFile.DropDownItems.Add("E&xit", Nothing, Sub() Close())
        Dim mnuWindow As New ToolStripMenuItem("&Window")
        mnuWindow.DropDownItems.Add("Optimization", Nothing, Sub() frmOptimization.Show())
        mnuWindow.DropDownItems.Add("Optimization log", Nothing, Sub() frmOptimizationLog.Show())
        ' ShowRestored is used so a tool window the user minimised comes back in view, which Show
        ' alone does not do.
        mnuWindow.DropDownItems.Add("Output", Nothing, Sub() ShowRestored(frmOutput))
        mnuWindow.DropDownItems.Add("Property", Nothing, Sub() ShowRestored(frmProperty))
        mnuWindow.DropDownItems.Add("Tool", Nothing, Sub() ShowRestored(frmTool))
        MenuStrip1.Items.AddRange(New ToolStripItem() {mnuFile, mnuWindow})
        ' The filled drawer is added before the menu strip so that WinForms docks the strip first
        ' and the drawer fills only the space below it.
        Controls.Add(CtrlDrawer1)
        Controls.Add(MenuStrip1)
        MainMenuStrip = MenuStrip1
        ' A manual position at the screen corner gives Right and Bottom fixed values for
        ' frmEditor2_Load, which places the tool windows against them.
        StartPosition = FormStartPosition.Manual
        Location = New Point(0, 0)
        ClientSize = New Size(760, 560)
        Text = "Interactive Optimizer"
    End Sub

    ''' <summary>
    ''' work runs only when the dialog ends with OK; any exception it throws becomes a message box,
    ''' so a failed open or save leaves the program running.
    ''' </summary>
    Private Sub AskFile(ByVal dlg As FileDialog, ByVal filter As String, ByVal work As Action(Of String))
        dlg.Filter = filter
        If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        Try
            work(dlg.FileName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub

    Private Sub ShowRestored(ByVal frm As Form)
        frm.Show()
        frm.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' The drawer is cleared first, then the optimisation's connection state is reset, and only
    ''' then are the lists refreshed, so they show the empty design.
    ''' </summary>
    Public Sub NewDesign()
        CtrlDrawer1.NewDesign()
        frmOptimization.ResetTPDDE()
        ObjectsChanged()
    End Sub

    Public Sub OpenDesign(ByVal fnm As String)
        ' LoadFile replaces every object, so the grids and lists are refreshed afterwards.
        CtrlDrawer1.LoadFile(fnm)
        ObjectsChanged()
    End Sub

    Public Sub SaveSetup(ByVal fnm As String)
        frmOptimization.SaveToFile(fnm, False)
    End Sub

    Public Sub ShowLog(ByVal fnm As String)
        frmOptimizationLog.Show()
        frmOptimizationLog.LoadLogFile(fnm)
    End Sub

    ''' <summary>
    ''' frmTool must be placed before frmProperty, because frmProperty's top is taken from
    ''' frmTool.Bottom.
    ''' </summary>
    Private Sub frmEditor2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ShowBeside(frmTool, New Point(Right, Top))
        ShowBeside(frmProperty, New Point(Right, frmTool.Bottom))
        ShowBeside(frmOutput, New Point(Left, Bottom))
    End Sub

    Private Sub ShowBeside(ByVal frm As Form, ByVal at As Point)
        frm.StartPosition = FormStartPosition.Manual
        frm.Location = at
        frm.Show()
    End Sub

    Private Sub frmEditor2_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' The flag is cleared before ObjectsChanged, so frmOutput now builds its grid instead of
        ' skipping it as it does during start-up.
        gSystemBooting = False
        ObjectsChanged()
    End Sub

    Private Sub frmEditor2_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Set before the other windows close, so frmOptimization closes instead of hiding itself.
        gSystemShutDown = True
    End Sub

    ''' <summary>
    ''' The selected or changed item is shown in frmProperty.
    ''' </summary>
    Private Sub CtrlDrawer1_ItemSelected(ByVal sender As Object) Handles CtrlDrawer1.SegmentSelected, CtrlDrawer1.ObjectSelected, CtrlDrawer1.RaySelected, CtrlDrawer1.ValueChanged
        ' sender is the item the drawer selected or changed; it must be set before UpdateProperty
        ' reads it.
        frmProperty.EditingItem = sender
        Report(AddressOf frmProperty.UpdateProperty)
    End Sub

    Private Sub ObjectsChanged() Handles CtrlDrawer1.ObjectAdded, CtrlDrawer1.ObjectDeleted
        frmProperty.UpdateIndexGrid()
        Report(AddressOf frmOutput.UpdateOutputGrid)
        ' An open optimization window lists the variables and objects of the design now shown.
        If frmOptimization.Visible Then frmOptimization.UpdateVarList() : frmOptimization.UpdatedgvObject()
    End Sub

    ''' <summary>
    ''' Material and surface lists come from the host's database; without the host they stay
    ''' empty and the reason goes to the title bar.
    ''' </summary>
    Private Sub Report(ByVal work As Action)
        ' On success the title is set back to the plain name, so a message left by an earlier
        ' failure disappears once the database can be read again.
        Try
            work()
            Text = "Interactive Optimizer"
        Catch ex As Exception
            Text = "Interactive Optimizer - " & ex.Message
        End Try
    End Sub

End Class
