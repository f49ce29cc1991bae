Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports clsTPBasicClass

' Starts the SollaTor host stand-in (stubs/SollaTor) on a test port for the 019 tests.
Public Class TPBasicClassHostFixture
    Implements IDisposable

    ''' <summary>
    ''' Each test's constructor sets DDE_PORT back to this value, because the no-server test points
    ''' the process-wide variable at an empty port and xUnit builds a new class instance for every
    ''' test.
    ''' </summary>
    Public Const Port As String = "47191"
    ''' <summary>
    ''' Public and writable: the kill-and-relaunch test replaces it with the relaunched process, so
    ''' Dispose still recognises the host it has to kill.
    ''' </summary>
    Public Host As Process
    ''' <summary>
    ''' A GUID-named folder, so each fixture gets its own database, scheme and output files; Dispose
    ''' deletes it with everything in it.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "tp019_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Resolved from the test assembly's folder, three levels up. It is Shared so tests can compare
    ''' the launch dialog's path with it without a fixture instance.
    ''' </summary>
    Public Shared ReadOnly Exe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TPBasicClassHostFixture).Assembly.Location), "../../../stubs/SollaTor/bin/Debug/SollaTor.exe"))

    ''' <summary>
    ''' The variables are set before Process.Start so the started host inherits them, listening on
    ''' Port and using the database in Dir.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        Environment.SetEnvironmentVariable("DDE_PORT", Port)
        Environment.SetEnvironmentVariable("SOLLATOR_PROPERTY_DB", Path.Combine(Dir, "prop.db"))
        Host = Process.Start(New ProcessStartInfo(Exe) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        HostStandIn.WaitUntilListening(Host, Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' If(..., {}) turns a Nothing result into an empty loop. A listed process is killed only
        ' when it is the fixture's host or was started after this test process, so a host that ran
        ' before the tests is left alone. A host started by LaunchSollaTor during a test is newer
        ' than the test process and is killed.
        For Each id As Integer In If(clsTPBasicClass.clsTPBasicClass.GetTPProcessID(), {})
            If id = Host.Id OrElse Process.GetProcessById(id).StartTime > Process.GetCurrentProcess().StartTime Then Process.GetProcessById(id).Kill()
        Next
        Directory.Delete(Dir, True)
    End Sub
End Class

Public Class TPBasicClassTests
    Implements IClassFixture(Of TPBasicClassHostFixture)

    Private ReadOnly F As TPBasicClassHostFixture

    Public Sub New(ByVal fixture As TPBasicClassHostFixture)
        F = fixture
        Environment.SetEnvironmentVariable("DDE_PORT", TPBasicClassHostFixture.Port)
    End Sub

    <Fact>
    Public Sub Connects_AndRunsDocumentAndEntityCommands()
        ' With (True, True) the constructor connects at once and throws when no host answers, as
        ' the no-server test shows; (False, False) does neither.
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        Assert.Contains(tp.SollaTorProcessID, clsTPBasicClass.clsTPBasicClass.GetTPProcessID())
        Dim part As Integer = tp.NewDoc()
        Assert.True(part > 1)
        Assert.Equal(part, tp.GetActiveDoc())
        ' Only the three pieces together balance their parentheses, so sheet is defined only if
        ' the host joins the parts; the sweep below depends on it.
        tp.SendCommand("(define sheet (car (sheet:planar-edges (list ")
        tp.SendCommand("(edge:linear (position 0 0 0) (position 1 0 0)) ")
        tp.SendCommand("))))")
        tp.SendCommand("(define sweep (sweep:law (tools:face-in-body 0 sheet) (gvector 0 1 0)))")
        tp.SendCommand("(property:apply-name sweep ""OBJ"")")
        Assert.True(tp.EntityExists("OBJ"))
        Assert.False(tp.EntityExists("LENS"))
        tp.SendCommand("(define ref (ray:get-ents (position 0 0 0) (gvector 1 0 0) 0.01 ""FACE"" (entity:get-by-name ""OBJ"")))")
        ' SendCommand returns the host's reply as text; the ray along x hits exactly one face of
        ' OBJ.
        Assert.Equal(1, Int32.Parse(tp.SendCommand("(length ref)")))
        tp.CloseAllDoc()
        ' -1 is what GetActiveDoc gives once no document is open.
        Assert.Equal(-1, tp.GetActiveDoc())
        Assert.Equal(Path.Combine(F.Dir, "prop.db"), tp.GetCurrentUsedSQLiteDatabasePath())
        tp.LockSollaTor()
        ' Once locked, a command gives an empty reply instead of a result.
        Assert.Equal("", tp.SendCommand("(file:new)"))
        tp.CloseDDE()
    End Sub

    <Fact>
    Public Sub LoadedSchemeRun_WritesItsFiles_AndRaisesEventTriggered()
        ' Creating this file is RunSim's last step, so its appearance marks the end of the run.
        Dim done As String = Path.Combine(F.Dir, "!done!.ssd")
        File.WriteAllText(Path.Combine(F.Dir, "run.scm"),
            "(define RunSim (lambda ()" & vbLf &
            "  (raytrace:all-sources)" & vbLf &
            "  (analysis:irradiance-save """ & F.Dir & "/!irr_E.txt"") ; map" & vbLf &
            "  (analysis:candela-save-bmp ""polar-distribution"" """ & F.Dir & "/!candela_E.bmp"")" & vbLf &
            "  (define outport (open-output-file """ & done & """)) (close-output-port outport)))")
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        Dim triggered As String = Nothing
        AddHandler tp.EventTriggered, Sub(t, msg) triggered = msg
        tp.StartMonitorScheme(Path.Combine(F.Dir, "log.txt"), True)
        tp.LoadScheme(Path.Combine(F.Dir, "run.scm"))
        ' The watch is set up before (RunSim) is sent, so the file cannot appear before it is
        ' watched.
        tp.RaiseEventByCheckFile(done)
        tp.SendCommand("(RunSim)")
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' The wait pumps messages with DoEvents instead of sleeping, so an event delivered through
        ' this thread's message loop can reach the handler. After 10 s triggered stays Nothing and
        ' the Equal below fails.
        Do While triggered Is Nothing AndAlso sw.ElapsedMilliseconds < 10000
            Application.DoEvents()
        Loop
        Assert.Equal(done, triggered)
        Assert.StartsWith("SollaTor", File.ReadAllLines(Path.Combine(F.Dir, "!irr_E.txt"))(0))
        Assert.True(New FileInfo(Path.Combine(F.Dir, "!candela_E.bmp")).Length > 0)
        Assert.Equal(2, File.ReadAllLines(Path.Combine(F.Dir, "log.txt")).Length)
        tp.CloseDDE()
    End Sub

    <Fact>
    Public Sub NoServerOnThePort_InitFails_AndCommandsReturnEmpty()
        ' Nothing listens on this port; the next test's constructor puts DDE_PORT back.
        Environment.SetEnvironmentVariable("DDE_PORT", "47192")
        Dim tp As New clsTPBasicClass.clsTPBasicClass(False, False)
        Assert.False(tp.InitDDE())
        Assert.Equal("", tp.SendCommand("(file:new)"))
        ' Construction with (True, True) must throw here, unlike the (False, False) instance
        ' above.
        Assert.Throws(Of Exception)(Sub() tp = New clsTPBasicClass.clsTPBasicClass(True, True))
    End Sub

    <Fact>
    Public Sub LaunchDialogKeepsItsRowWhenTheSelectHeaderIsClicked()
        Dim dlg As New dlgLaunchSollaTor
        dlg.Show()
        Dim grid As DataGridView = dlg.Controls.Find("DataGridView1", True)(0)
        ' Row index -1 is the column-header row, so this is a click on the header of column 0.
        Dim click As New DataGridViewCellMouseEventArgs(0, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' Mono's grid raises no CellMouseClick for header cells, so the dialog's handler is called.
        GetType(dlgLaunchSollaTor).GetMethod("DataGridView1_CellMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {grid, click})
        ' Accepting right after the header click must still return the fixture's executable, the
        ' row that was selected.
        dlg.AcceptButton.PerformClick()
        Assert.Equal(TPBasicClassHostFixture.Exe, dlg.TPPath)
    End Sub

    <Fact>
    Public Sub Kill_ThenLaunchFromInstallInfo_AndLaunchDialogListsIt()
        Dim ids() As Integer = clsTPBasicClass.clsTPBasicClass.GetTPProcessID()
        ' The test only proceeds when the fixture's host is the one process found; otherwise it
        ' returns and passes.
        If ids.Length <> 1 OrElse ids(0) <> F.Host.Id Then Return ' another host runs here: leave it alone
        clsTPBasicClass.clsTPBasicClass.KillSollaTor()
        F.Host.WaitForExit(5000)
        Assert.False(clsTPBasicClass.clsTPBasicClass.IsSimulatorExist())

        Dim dlg As New dlgLaunchSollaTor
        dlg.Show()
        dlg.AcceptButton.PerformClick()
        Assert.Equal(TPBasicClassHostFixture.Exe, dlg.TPPath)

        ' (False, False) builds an instance without connecting, which is needed while no host
        ' runs.
        Dim tp As New clsTPBasicClass.clsTPBasicClass(False, False)
        tp.LaunchSollaTor(True)
        Assert.Equal(dlg.TPPath, tp.SollaTorFilePath)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        ' The relaunched host needs time before it answers, so InitDDE is retried every 200 ms for
        ' up to 10 s.
        Do Until tp.InitDDE() OrElse sw.ElapsedMilliseconds > 10000
            Threading.Thread.Sleep(200)
        Loop
        Assert.NotEqual(0, tp.SollaTorProcessID)
        ' Handed back to the fixture so Dispose kills the relaunched host, not the one that
        ' already exited.
        F.Host = Process.GetProcessById(tp.SollaTorProcessID)
    End Sub

End Class
