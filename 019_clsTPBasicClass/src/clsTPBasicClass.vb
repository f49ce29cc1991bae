' Drives an external SollaTor process over DDE by sending Scheme command strings and parsing the
' text replies. Construction can launch the program (chosen by a dialog, by install-info
' auto-search, or from a given path) and open the DDE client. The document helpers all go through
' SendCommand, which starts SollaTor and connects when needed. One WinForms timer serves two
' polling modes: after ExecuteScheme it probes until SollaTor answers again, and after
' RaiseEventByCheckFile it waits for a file to appear, raising an event when either finishes.
' Shared helpers find, kill or signal processes whose name contains "sollator" in any case.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Forms
Public Class clsTPBasicClass
    ''' <summary>
    ''' Created only by InitializeDDE; treated as live only while mDDEInitialized is True.
    ''' </summary>
    Protected mDDE As DDEClient.clsDDEClient

    ''' <summary>
    ''' Becomes True only after a test request succeeds. The DDETimeOut and DDEUnicode setters push
    ''' their values to mDDE only while this is set.
    ''' </summary>
    Protected mDDEInitialized As Boolean = False

    Protected mUnicode As Boolean = False
    ''' <summary>
    ''' Copied to the client on connect. ExecuteScheme drops the client timeout to 50 ms, and
    ''' TimerTick restores it from this field.
    ''' </summary>
    Protected mDDETimeOut As Integer = 1000
    Protected mTPExisted As Boolean = False
    ''' <summary>
    ''' While True, SendCommand returns "" without contacting SollaTor. LockSollaTor sets it.
    ''' UnlockSollaTor, ClearEvents, CloseDDE and a triggered file check clear it.
    ''' </summary>
    Protected mTPBusy As Boolean = False

    ''' <summary>
    ''' Read only when InitializeTimer creates the timer, so a change made after the first poll has
    ''' started has no effect.
    ''' </summary>
    Protected mCheckingInterval As Integer = 1000
    Protected mCheckingFileName As String = ""
    ''' <summary>
    ''' RaiseEventByCheckFile sets 0, and TimerTick tests for the file only in mode 0.
    ''' </summary>
    Protected mCheckingMode As Integer = 0
    ''' <summary>
    ''' Tick count in milliseconds at the moment a file watch was armed; used to report the elapsed
    ''' seconds.
    ''' </summary>
    Protected mCheckingStartTime As Long

    Protected mCheckDecimalSeparator As Boolean = True


    Private mSollaTorFile As String = "C:\Program Files\Lambda Research Corporation\SollaTor\SollaTor.exe"

    ''' <summary>
    ''' Replaced by InitializeTimer with a new timer that carries the Tick handler. IsWaitingFile
    ''' reads whichever instance is current.
    ''' </summary>
    Private mtimer As New Timer
    Private mTimerInitialized As Boolean = False
    ''' <summary>
    ''' Starts True and is cleared only by RaiseEventByCheckFile. When set, a file-mode tick stops
    ''' the timer without raising anything.
    ''' </summary>
    Private mCancelingEvent As Boolean = True
    ''' <summary>
    ''' The first matching process ID recorded after a successful connect. CloseDDE resets it.
    ''' </summary>
    Private mTPProcessID As Integer
    ''' <summary>
    ''' While True, timer ticks probe for scheme completion instead of checking for the file.
    ''' </summary>
    Private mRunningScheme As Boolean = False
    ''' <summary>
    ''' When set, every successful SendCommand writes its command text to mSchemeLogFileName.
    ''' </summary>
    Private mMonitorScheme As Boolean = False
    Private mSchemeLogFileName As String = ""
    Private mAppendLogFile As Boolean = False
    Public Const QuotationMark As Char = """"c
    Private Const WM_USER = &H400
    ''' <summary>
    ''' Custom window-message codes offset from WM_USER; CancelRaytrace sends the CancelRaytrace
    ''' code to SollaTor's main window.
    ''' </summary>
    Private Const LAM_MSG_EXTERNAL_CancelRaytrace As Integer = WM_USER + 6001
    Private Const LAM_MSG_EXTERNAL_GetEdition As Integer = WM_USER + 6002

    ''' <summary>
    ''' WaitingTime is the number of seconds since RaiseEventByCheckFile armed the watch, and MSG is
    ''' the file name that appeared.
    ''' </summary>
    Public Event EventTriggered(ByVal WaitingTime As Single, ByVal MSG As String)
    Public Event CommandSent()
    Public Event Aborted()
    Public Event SchemeExecutionDone()

    Public Property SollaTorFilePath() As String
        Get
            Return mSollaTorFile
        End Get
        Set(ByVal value As String)
            mSollaTorFile = value
        End Set
    End Property

    ''' <summary>
    ''' A new value reaches an existing client at once; otherwise it is applied at the next connect.
    ''' </summary>
    Public Property DDETimeOut() As Integer
        Get
            Return mDDETimeOut
        End Get
        Set(ByVal value As Integer)
            mDDETimeOut = value
            If mDDEInitialized Then
                mDDE.TimeOut = value
            End If
        End Set
    End Property

    Public Property DDEUnicode() As Boolean
        Get
            Return mUnicode
        End Get
        Set(ByVal value As Boolean)
            mUnicode = value
            If mDDEInitialized Then
                mDDE.Unicode = value
            End If
        End Set
    End Property

    Public Property CheckingInterval() As Integer
        Get
            Return mCheckingInterval
        End Get

        Set(ByVal value As Integer)
            mCheckingInterval = value
        End Set

    End Property

    Public ReadOnly Property IsBusy() As Boolean
        Get
            IsBusy = mTPBusy
        End Get
    End Property

    Public ReadOnly Property CurrentWaitingFileName() As String
        Get
            Return mCheckingFileName
        End Get
    End Property

    ''' <summary>
    ''' Also True while a scheme is being polled. Each tick disables the timer at entry, so this is
    ''' briefly False during every tick.
    ''' </summary>
    Public ReadOnly Property IsWaitingFile() As Boolean
        Get
            Return mtimer.Enabled
        End Get
    End Property

    Public ReadOnly Property SollaTorProcessID() As Integer
        Get
            If mDDEInitialized Then
                Return mTPProcessID
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property CheckDecimalSeparator() As Boolean
        Get
            Return mCheckDecimalSeparator
        End Get
        Set(ByVal value As Boolean)
            mCheckDecimalSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' With LaunchTP False nothing is started or connected, even when InitDDE is True. With a
    ''' running SollaTor found, only the DDE step runs. Otherwise the dialog's path is started and
    ''' the constructor waits 5 seconds; an empty path throws.
    ''' </summary>
    Public Sub New(Optional ByVal LaunchTP As Boolean = True, Optional ByVal InitDDE As Boolean = True)
        If LaunchTP Then
            If Not IsSimulatorExist() Then
                Dim tp As New dlgLaunchSollaTor
                tp.TopMost = True
                tp.Show()
                ' Used only for DoEvents, so the dialog stays responsive while this loop spins.
                Dim ap As New WindowsFormsApplicationBase
                ' Reset before the loop so a True left from an earlier dialog does not end the
                ' wait at once.
                TPSelectorClosed = False

                Do Until TPSelectorClosed
                    ap.DoEvents()
                Loop

                If tp.TPPath = "" Then
                    Throw New Exception("Unable to Launch SollaTor")
                End If

                mSollaTorFile = tp.TPPath

                Dim pro As Process = Process.Start(mSollaTorFile)
                Wait(5)
            End If
            If InitDDE Then
                If Not InitializeDDE() Then
                    Throw New Exception("Unable to initialize DDE")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The path is stored even when nothing is launched, so SollaTorFilePath reports it. Because
    ''' mSollaTorFile is a String, the call below resolves to the path overload of LaunchSollaTor.
    ''' </summary>
    Public Sub New(ByVal SollaTorFilePath As String, Optional ByVal LaunchTP As Boolean = True, Optional ByVal InitDDE As Boolean = True)

        mSollaTorFile = SollaTorFilePath
        If LaunchTP Then
            If Not IsSimulatorExist() Then
                LaunchSollaTor(mSollaTorFile)
                Wait(5)
            End If

            If InitDDE Then
                If Not InitializeDDE() Then
                    Throw New Exception("Unable to initialize DDE")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the first process whose name contains "sollator", in any case, is killed. Native codes
    ''' 2 and 5 become UnauthorizedAccessException; any other Win32Exception is dropped and the sub
    ''' returns normally.
    ''' </summary>
    Public Shared Sub KillSollaTor()

        Dim EPermissionDenied As Integer = 5
        Dim ENotFound As Integer = 2
        Try

            Dim protraceps() As Process = Process.GetProcesses()
            Dim ps As Process
            If protraceps Is Nothing Or protraceps.Length = 0 Then

                Exit Sub
            End If
            For Each ps In protraceps
                ' Substring match on the lower-cased name, so any process with "sollator" anywhere
                ' in its name counts.
                If InStr(LCase(ProcessNameOf(ps)), "sollator") > 0 Then
                    ps.Kill()
                    Exit Sub

                End If

            Next
        Catch ex As System.ComponentModel.Win32Exception

            If ex.NativeErrorCode = ENotFound Then
                Throw New UnauthorizedAccessException(ex.Message & ". Process not found.")
            ElseIf ex.NativeErrorCode = EPermissionDenied Then
                Throw New UnauthorizedAccessException(ex.Message & ". You do not have permission to kill this process.")
            End If
        End Try

    End Sub
    ''' <summary>
    ''' With AutoSearch, starts SollaTor from the install folder with the highest version; otherwise
    ''' the user picks a path in a dialog. Only the dialog branch waits afterward. For example, with
    ''' 8 install-info entries the loop compares the version at index 1 with the one at index 5; if
    ''' the one at 5 is higher, SerialNo becomes 1 and the folder comes from index 7.
    ''' </summary>
    Public Sub LaunchSollaTor(Optional ByVal AutoSearch As Boolean = True)

        If AutoSearch Then
            Dim SerialNo As Integer
            ' Install info is a flat array in groups of four: index i*4+1 holds a version string
            ' and i*4+3 a folder. Fewer than four entries means nothing to launch.
            Dim AllInstallInfo() As String = Subroutines.GetSollaTorInstallInfo()
            If AllInstallInfo.Length < 4 Then Exit Sub
            Dim len As Integer = AllInstallInfo.Length
            Dim i As Integer
            Dim TMPver As System.Version
            ' Group 0 is the starting candidate, so the loop begins at group 1.
            Dim Highestver As System.Version = New System.Version(AllInstallInfo(1))
            SerialNo = 0
            ' Picks the highest version.
            For i = 1 To len / 4 - 1
                TMPver = New System.Version(AllInstallInfo(i * 4 + 1))
                If TMPver > Highestver Then
                    Highestver = TMPver.Clone
                    SerialNo = i
                End If
            Next
            ' Only the top-level .exe files of the chosen folder are searched; mSollaTorFile ends
            ' up as the last matching file.
            Dim alltpexe() As String = IO.Directory.GetFiles(AllInstallInfo(SerialNo * 4 + 3), "*.exe")
            If alltpexe Is Nothing Then Exit Sub
            Dim filename As String
            For i = 0 To alltpexe.Length - 1
                filename = My.Computer.FileSystem.GetName(alltpexe(i))
                ' Every executable in the chosen folder whose name contains "sollator" is started,
                ' not just the first.
                If InStr(LCase(filename), "sollator") > 0 Then
                    mSollaTorFile = alltpexe(i)
                    Dim TP As Process = Process.Start(alltpexe(i))
                End If
            Next
        Else
            ' Same dialog-and-wait flow as the first constructor.
            Dim tp As New dlgLaunchSollaTor
            tp.TopMost = True
            tp.Show()
            Dim ap As New WindowsFormsApplicationBase
            TPSelectorClosed = False

            Do Until TPSelectorClosed
                ap.DoEvents()
            Loop

            If tp.TPPath = "" Then
                Throw New Exception("Unable to Launch SollaTor")
            End If

            mSollaTorFile = tp.TPPath

            Dim pro As Process = Process.Start(mSollaTorFile)
            Wait(5)
        End If
    End Sub
    ''' <summary>
    ''' Starts the given file without storing it in mSollaTorFile and without waiting; the
    ''' constructor that calls this does its own Wait.
    ''' </summary>
    Public Sub LaunchSollaTor(ByVal SpecifiedPath As String)
        Dim TP As Process = Process.Start(SpecifiedPath)
    End Sub
    ''' <summary>
    ''' Checked before every launch in this class, so a running instance is reused rather than
    ''' started twice.
    ''' </summary>
    Public Shared Function IsSimulatorExist() As Boolean
        Dim EPermissionDenied As Integer = 5
        Dim ENotFound As Integer = 2
        Dim protraceps() As Process = Process.GetProcesses()
        Dim ps As Process
        If protraceps Is Nothing Or protraceps.Length = 0 Then

            Return False
        End If
        For Each ps In protraceps
            If InStr(LCase(ProcessNameOf(ps)), "sollator") > 0 Then

                Return True

            End If
        Next
        Return False
    End Function
    Public Shared Function GetTPProcessID() As Integer()
        Dim EPermissionDenied As Integer = 5
        Dim ENotFound As Integer = 2
        ' Stays Nothing when no process matches, and InitializeDDE tests for that.
        GetTPProcessID = Nothing
        Dim protraceps() As Process = Process.GetProcesses()
        Dim num As Integer = 0
        Dim ps As Process
        If protraceps Is Nothing Or protraceps.Length = 0 Then
            Exit Function
        End If
        ' The IDs gather in a local array: inside this function GetTPProcessID(num) would be a
        ' recursive call, not an element of the result.
        Dim ids() As Integer = Nothing
        For Each ps In protraceps
            If InStr(LCase(ProcessNameOf(ps)), "sollator") > 0 Then
                ReDim Preserve ids(num)
                ids(num) = ps.Id
                num += 1
            End If
        Next
        Return ids

    End Function
    ''' <summary>
    ''' Sends "(name)"; for example, ExecuteScheme("run") sends "(run)". Then the class switches to
    ''' completion polling: each tick sends a short probe, and the first reply marks the scheme as
    ''' finished.
    ''' </summary>
    Public Sub ExecuteScheme(ByVal SchemeSubName As String)
        SendCommand("(" & SchemeSubName & ")")

        mRunningScheme = True
        ' A short timeout makes each probe fail fast while SollaTor is still busy with the scheme.
        mDDE.TimeOut = 50
        If Not mTimerInitialized Then
            InitializeTimer()
        End If
        mtimer.Enabled = True
    End Sub
    ''' <summary>
    ''' The steps run in order: busy gate, then make sure a process exists (dialog if not), then
    ''' connect if needed, then request. It returns "" when locked or when the connection fails, "No
    ''' Response" when the request throws, and otherwise the reply text.
    ''' </summary>
    Public Function SendCommand(ByVal CMDstr As String) As String
        If mTPBusy Then
            Return ""
        End If
        SendCommand = ""
        Dim res As String
        If Not IsSimulatorExist() Then
            Dim tp As New dlgLaunchSollaTor
            tp.TopMost = True
            tp.Show()
            Dim ap As New WindowsFormsApplicationBase
            TPSelectorClosed = False

            Do Until TPSelectorClosed
                ap.DoEvents()
            Loop

            If tp.TPPath = "" Then
                Throw New Exception("Unable to Launch SollaTor")
            End If

            mSollaTorFile = tp.TPPath

            Dim pro As Process = Process.Start(mSollaTorFile)
            Wait(5)
        End If
        If Not mDDEInitialized Then
            If Not InitializeDDE() Then
                Return ""
            End If
        End If

        Try
            SendCommand = mDDE.Request(CMDstr)
        Catch ex As Exception

            ' TimerTick compares against this exact text to tell an unanswered probe from a reply.
            res = "No Response"
            Return res
        End Try
        If mMonitorScheme Then
            If Not (mSchemeLogFileName = "") Then
                ' When mAppendLogFile is False, each command overwrites the file, so only the
                ' latest command remains.
                Dim SW As New IO.StreamWriter(mSchemeLogFileName, mAppendLogFile)
                SW.WriteLine(CMDstr)
                SW.Close()
            End If
        End If

        ' Raised only after a request that did not throw.
        RaiseEvent CommandSent()


    End Function

    ''' <summary>
    ''' Because mDDEInitialized becomes False, the next SendCommand reconnects through
    ''' InitializeDDE.
    ''' </summary>
    Public Sub CloseDDE()
        If mDDEInitialized Then
            mDDE.Dispose()
            mDDEInitialized = False
            mTPBusy = False
            ' Resetting the ID makes SollaTorProcessID report 0 until the next connection.
            mTPProcessID = 0

        End If
    End Sub

    ''' <summary>
    ''' Arms the file watch and starts the timer. mRunningScheme is not touched, so while a scheme
    ''' is being polled, ticks keep serving the scheme first.
    ''' </summary>
    Public Sub RaiseEventByCheckFile(ByVal fname As String)
        mCheckingMode = 0
        mCheckingFileName = fname
        mCancelingEvent = False
        If Not mTimerInitialized Then
            InitializeTimer()

        End If
        ' For example, a file found 2500 ms after this point is reported as 2.5 seconds.
        mCheckingStartTime = My.Computer.Clock.TickCount
        mtimer.Enabled = True
    End Sub



    ''' <summary>
    ''' Stops the timer, cancels the file watch and releases the lock. mRunningScheme is left as it
    ''' is, so enabling the timer again resumes scheme polling.
    ''' </summary>
    Public Sub ClearEvents()
        If mTimerInitialized Then
            mtimer.Enabled = False
        End If
        mCancelingEvent = True
        mTPBusy = False
    End Sub

    ''' <summary>
    ''' While locked, every SendCommand (including timer probes) returns "" and sends nothing.
    ''' </summary>
    Public Sub LockSollaTor()
        mTPBusy = True
    End Sub
    Public Sub UnlockSollaTor()
        mTPBusy = False
    End Sub

    Public Sub GetFocus(ByVal form As Form)
        form.Activate()
    End Sub

    ''' <summary>
    ''' Returns -1 when the reply starts with "#f" or the text between "part" and "]" is not an
    ''' integer. For a reply such as "#[part 12]", "part" is at 3 and "]" at 10, so Mid takes 2
    ''' characters from position 8, which gives 12.
    ''' </summary>
    Public Function GetActiveDoc() As Integer
        Dim part As String
        part = SendCommand("(env:active-part)")
        If Mid(part, 1, 2) = "#f" Then
            Return -1
        End If
        Dim start As Integer = InStr(part, "part")
        Dim ending As Integer = InStr(part, "]")
        Try
            ' The implicit String-to-Integer conversion throws on non-numeric text, and the Catch
            ' turns that into -1.
            Dim docofile As Integer = Mid(part, start + 5, ending - start - 5)
            Return docofile
        Catch ex As Exception
            Return -1
        End Try

    End Function
    Public Function NewDoc() As Integer
        Dim part As String
        part = SendCommand("(file:new)")
        Dim start As Integer = InStr(part, "part")
        Dim ending As Integer = InStr(part, "]")
        Try
            Dim docofile As Integer = Mid(part, start + 5, ending - start - 5)
            Return docofile
        Catch ex As Exception
            Return -1
        End Try

    End Function
    ''' <summary>
    ''' Backslashes become forward slashes inside the quoted Scheme string; for example, C:\a\b.oml
    ''' gives (file:open "C:/a/b.oml"). A reply that cannot be parsed returns 0 here, not -1.
    ''' </summary>
    Public Function OpenDoc(ByVal modelname As String) As Integer
        Dim part As String
        part = SendCommand("(file:open """ & Replace(modelname, "\", "/") & """)")
        Dim start As Integer = InStr(part, "part")
        Dim ending As Integer = InStr(part, "]")
        Try
            Dim docofile As Integer = Mid(part, start + 5, ending - start - 5)
            OpenDoc = docofile
        Catch ex As Exception

            Return 0 'failed to open model
        End Try
    End Function
    Public Sub LoadScheme(ByVal ScmFileName As String)
        Dim part As String
        ' The reply is discarded, so a failed load is not reported to the caller.
        part = SendCommand("(file:load-scheme """ & Replace(ScmFileName, "\", "/") & """)")

    End Sub

    Public Sub CloseActiveDoc()
        Dim part As String
        part = SendCommand("(file:close)")

    End Sub
    Public Sub CloseAllDoc()
        Dim part As String
        part = SendCommand("(file:close-all)")

    End Sub
    Public Sub SaveDoc(ByVal fname As String)
        Dim part As String
        part = SendCommand("(file:save-as """ & Replace(fname, "\", "/") & """)")
    End Sub
    Public Sub SaveDoc()
        Dim part As String
        part = SendCommand("(file:save)")
    End Sub

    ''' <summary>
    ''' ClearEvents already releases the lock; Aborted is raised after both steps.
    ''' </summary>
    Public Sub Abort()
        ClearEvents()
        UnlockSollaTor()

        RaiseEvent Aborted()
    End Sub
    Public Sub ImportDataBase(ByVal PropertyFileName As String)

        Dim part As String
        ' The trailing #f passes Scheme false as the second argument.
        part = SendCommand("(tools:database-import """ & Replace(PropertyFileName, "\", "/") & """ #f)")

    End Sub
    Public Function InitDDE() As Boolean
        Return InitializeDDE()
    End Function
    ''' <summary>
    ''' Starts SollaTor by auto-search when no process is found and waits 6 seconds. It then creates
    ''' the client, copies the stored settings onto it, and checks the link with one test request.
    ''' Only if that request returns does the class count as connected and record a process ID.
    ''' </summary>
    Private Function InitializeDDE() As Boolean
        If Not IsSimulatorExist() Then


            LaunchSollaTor()
            Wait(6)

        End If

        Try
            mDDE = New DDEClient.clsDDEClient(DDEClient.clsDDEClient.DDEServerTypes.SollaTor, DDEClient.clsDDEClient.DDETopicTypes.SollaTor_Scheme)
            mDDE.Unicode = mUnicode
            mDDE.TimeOut = mDDETimeOut


        Catch ex As Exception
            mDDEInitialized = False

            Return False
        End Try
        Dim res As String
        Dim timeout As Integer = mDDETimeOut
        mDDETimeOut = 200
        Try
            ' Any exception from this probe means SollaTor is not answering, and the connection is
            ' treated as failed.
            res = mDDE.Request("(ui:prompt ""test"")")
        Catch ex As Exception
            mDDEInitialized = False

            mDDETimeOut = timeout
            Return False
        End Try
        mDDETimeOut = timeout
        mDDEInitialized = True

        Dim TMP() As Integer = GetTPProcessID()
        ' When several processes match, the first one listed is recorded.
        If TMP IsNot Nothing Then mTPProcessID = TMP(0)

        Return True

    End Function


    ''' <summary>
    ''' Spins while pumping events until more than Sec*1000 ms have passed; for example, Wait(5)
    ''' returns after about 5001 ms.
    ''' </summary>
    Private Sub Wait(ByVal Sec As Integer)

        Dim ap As New WindowsFormsApplicationBase
        Dim tstcount As Integer = My.Computer.Clock.TickCount
        Do While My.Computer.Clock.TickCount - tstcount <= Sec * 1000
            ap.DoEvents()
        Loop
    End Sub
    Private Sub InitializeTimer()

        mtimer = New Timer()
        ' The interval is fixed here; mTimerInitialized stops later calls from recreating the
        ' timer.
        mtimer.Interval = mCheckingInterval
        AddHandler mtimer.Tick, AddressOf TimerTick
        mTimerInitialized = True

    End Sub

    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs)



        ' Disabled at entry so a slow SendCommand cannot overlap the next tick. Each branch below
        ' re-enables the timer only to keep polling.
        mtimer.Enabled = False

        If mRunningScheme Then
            Dim res As String
            res = SendCommand("(entity:get-by-name ""test"")")
            ' Any reply other than "No Response" ends the scheme, including the "" returned while
            ' the lock is set.
            If Not (res = "No Response") Then
                mRunningScheme = False
                ' Restores the client timeout that ExecuteScheme shortened.
                mDDE.TimeOut = mDDETimeOut
                RaiseEvent SchemeExecutionDone()
            Else
                mtimer.Enabled = True
                Exit Sub
            End If

        Else

            If mCancelingEvent Then
                mtimer.Enabled = False
                Exit Sub
            End If
            ' Any other mode just keeps the timer running.
            If mCheckingMode = 0 AndAlso My.Computer.FileSystem.FileExists(mCheckingFileName) Then

                ' Releases the lock before raising the event, so handlers can send commands again.
                mTPBusy = False
                RaiseEvent EventTriggered((My.Computer.Clock.TickCount - mCheckingStartTime) / 1000, mCheckingFileName)
            Else
                mtimer.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits on ":" first, and on "/" only when there is no colon. One part sends
    ''' entity:get-by-name; two or more parts use only the first two with entity:get-by-names. For
    ''' example, "grp:lens" sends (entity:get-by-names "grp" "lens"). The result is True when the
    ''' reply contains "entity" in any case.
    ''' </summary>
    Public Function EntityExists(ByVal entityname As String) As Boolean
        Dim objnamelist() As String
        If InStr(entityname, ":") > 0 Then
            objnamelist = Split(entityname, ":")
        ElseIf InStr(entityname, "/") > 0 Then
            objnamelist = Split(entityname, "/")
        Else
            ReDim objnamelist(0)
            objnamelist(0) = entityname
        End If

        If objnamelist.Length = 1 Then
            Dim cmdname As String = "(entity:get-by-name /" & objnamelist(0) & "/)"
            ' The slashes act as quote placeholders and are turned into double quotes here.
            cmdname = cmdname.Replace("/", """")
            Dim entinfo As String
            entinfo = SendCommand(cmdname)
            If InStr(LCase(entinfo), "entity") > 0 Then
                Return True
            Else
                Return False
            End If

        Else
            Dim cmdname As String = "(entity:get-by-names /" & objnamelist(0) & "/ /" & objnamelist(1) & "/)"
            cmdname = cmdname.Replace("/", """")
            Dim entinfo As String
            entinfo = SendCommand(cmdname)
            If InStr(LCase(entinfo), "entity") > 0 Then
                Return True
            Else
                Return False
            End If

        End If
    End Function

    Public Sub StartMonitorScheme(ByVal FileName As String, ByVal Append As Boolean)
        mMonitorScheme = True
        mSchemeLogFileName = FileName
        mAppendLogFile = Append
    End Sub
    Public Sub StopMonitorScheme()

        mMonitorScheme = False
    End Sub

    ''' <summary>
    ''' Only processes that have a main window are considered. The first match gets the message
    ''' through SendMessage, which waits for that window to process it. If nothing matches, nothing
    ''' is sent.
    ''' </summary>
    Public Shared Sub CancelRaytrace()

        Dim hWnd As IntPtr

        'Get the current running process' list.
        Dim runningProcess() As Process = Process.GetProcesses(System.Environment.MachineName)
        Dim i As Integer

        'Iterate through running processes to find the process handle
        For i = 0 To runningProcess.Length - 1

            If runningProcess(i).MainWindowHandle <> IntPtr.Zero Then
                'Search Running process for TP process
                Dim temp As String = LCase(runningProcess(i).ProcessName)
                If InStr(temp, "sollator") > 0 Then
                    hWnd = runningProcess(i).MainWindowHandle

                    Exit For
                End If
            End If
        Next

        If Not hWnd = IntPtr.Zero Then
            SendMessage(CInt(hWnd), LAM_MSG_EXTERNAL_CancelRaytrace, 0, 0)
        End If


    End Sub

    ''' <summary>
    ''' Under Mono a listed process that has exited since throws on ProcessName; it then counts as
    ''' no match.
    ''' </summary>
    Private Shared Function ProcessNameOf(ByVal ps As Process) As String
        Try
            Return ps.ProcessName
        Catch ex As InvalidOperationException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Cleans the reply into a plain path: doubled backslashes are collapsed, and quotes and null
    ''' characters are removed. For example, "C:\\db\\x.sqlite" in quotes becomes C:\db\x.sqlite.
    ''' The "" and "No Response" results of SendCommand pass through unchanged.
    ''' </summary>
    Public Function GetCurrentUsedSQLiteDatabasePath() As String
        GetCurrentUsedSQLiteDatabasePath = SendCommand("(file:get-property-database)")

        GetCurrentUsedSQLiteDatabasePath = GetCurrentUsedSQLiteDatabasePath.Replace("\\", "\")
        GetCurrentUsedSQLiteDatabasePath = GetCurrentUsedSQLiteDatabasePath.Replace("""", "")
        GetCurrentUsedSQLiteDatabasePath = GetCurrentUsedSQLiteDatabasePath.Replace(vbNullChar, "")
    End Function

    ''' <summary>
    ''' Declared for CancelRaytrace, which passes the window handle as an Integer.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SendMessage(ByVal hWnd As Integer, _
    ByVal Msg As Integer, ByVal wParam As Integer, _
    ByVal lParam As Integer) As IntPtr
    End Function
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Public Shared Function RegDisableReflectionKey(ByVal hBase As IntPtr) As Integer
    End Function
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Public Shared Function RegEnableReflectionKey(ByVal hBase As IntPtr) As Integer
    End Function
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Public Shared Function RegQueryReflectionKey(ByVal hBase As IntPtr, ByRef Result As Boolean) As Integer

    End Function

End Class
