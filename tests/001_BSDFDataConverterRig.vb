Imports BSDF_DataConverter
Imports App = BSDF_DataConverter.My.MyProject

''' <summary>
''' Starts 001 behind its launch check (what frmMain_Load does once the code is accepted) and
''' answers the program's modal dialogs from a timer, as a user would.
''' </summary>
Friend Module BSDFRig
    ''' <summary>
    ''' Text of every message box Answer closed during the current Run, cleared at each Run; tests
    ''' assert it is empty to show that an action raised no message box.
    ''' </summary>
    Friend ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Answer types FileToOpen into the file dialog when its button reads Open, and SaveTo when it
    ''' reads Save.
    ''' </summary>
    Friend FileToOpen, SaveTo As String
    ''' <summary>
    ''' One-based position in the filter list set in Start: Answer selects index FilterIndex - 1, so
    ''' 3 picks the third entry, *.ltw.
    ''' </summary>
    Friend FilterIndex As Integer = 1
    ''' <summary>
    ''' Incidence and azimuth, as typed text, that Answer puts into Dialog_ImportFile.
    ''' </summary>
    Friend IncAzi() As String = {"0", "0"}
    ''' <summary>
    ''' Called for any other modal form of the program's assembly; it is shared by all tests, so
    ''' each test that sets it puts Nothing back in a Finally.
    ''' </summary>
    Friend OnDialog As Action(Of Form)
    ''' <summary>
    ''' HashSet.Add returns False for a form already answered on an earlier tick, so a dialog still
    ''' open is not answered twice.
    ''' </summary>
    Private ReadOnly Handled As New HashSet(Of Form)
    ''' <summary>
    ''' A Tick event means a Windows Forms timer, whose ticks come through the message loop that a
    ''' modal dialog runs, so Answer fires while ShowDialog blocks the action.
    ''' </summary>
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Later calls to Start return at once, so the shared forms and the working path are set up
    ''' once per process.
    ''' </summary>
    Private mStarted As Boolean

    Friend ReadOnly Property F As Object
        Get
            Return App.Forms
        End Get
    End Property

    ''' <summary>
    ''' Every test file goes into one temp subfolder; CreateDirectory does nothing when it exists,
    ''' and a reused name overwrites the earlier file.
    ''' </summary>
    Friend Function Dir() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "bsdf001")
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Start only creates frmMain through App.Forms and does not show it, so it sets the working
    ''' path and the file dialog's filters itself before any menu item is clicked.
    ''' </summary>
    Friend Sub Start()
        If mStarted Then Return
        mStarted = True
        gWorkingPath = Dir()
        subroutine.FormatChk()
        App.Forms.frmAngManagerII.Show()
        App.Forms.frm3DViewer.Show()
        App.Forms.frmAngManagerII.UpdateCandelaPreview(Nothing)
        App.Forms.frmIncRaySelector.Show()
        App.Forms.frmBetaChart.Show()
        ' The filter list frmMain_Load gives the file dialog.
        Dim dlg As ctrlFileDialogEx = GetType(frmMain).GetField("_mFileDialogEx", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(App.Forms.frmMain)
        ' Entry order gives FilterIndex its meaning: 1 and 2 are the two .csv entries, 3 .ltw, 4
        ' the candela .txt, 5 the first *.* entry (used here for .dat), 6 .txt/.ind, 7 .bsdf and 8
        ' All files (used for .xlsx).
        dlg.FileDlgFilter = "Scattermaster files (*.csv)|*.csv|OxyTech file (*.CSV)|*.CSV|LTW file (*.ltw)|*.ltw|SollaTor Candela file (*.txt)|*.txt|CASI file (*.*)|*.*|ALANOD file (*.txt; *.ind)|*.txt;*.ind|SPEOS file (*.bsdf)|*.bsdf|All files (*.*)|*.*"
    End Sub

    ''' <summary>Runs a user action while the timer answers every dialog it opens.</summary>
    Friend Sub Run(ByVal action As Action)
        ' The timer runs only during the action, and the Finally stops it even when the action
        ' throws; Handled is cleared because forms are reused and one left from an earlier Run
        ' would be skipped.
        Start()
        Handled.Clear()
        Messages.Clear()
        mTimer.Start()
        Try
            action()
        Finally
            mTimer.Stop()
        End Try
    End Sub

    ''' <summary>File > Load (or Add) of one file through the file dialog and the angle dialog.</summary>
    Friend Sub Open(ByVal item As ToolStripMenuItem, ByVal path As String, ByVal filter As Integer, Optional ByVal inc As String = "0", Optional ByVal azi As String = "0")
        ' The three fields must be set before the click, since Answer reads them only once the
        ' dialogs open.
        FileToOpen = path : FilterIndex = filter : IncAzi = {inc, azi}
        Run(Sub() item.PerformClick())
    End Sub

    Friend Function Write(ByVal name As String, ByVal text As String) As String
        Dim p As String = IO.Path.Combine(Dir(), name)
        IO.File.WriteAllText(p, text)
        Return p
    End Function

    Private Sub Answer() Handles mTimer.Tick
        ' ToList takes a snapshot, because answering a dialog closes it and changes OpenForms
        ' during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal OrElse Not Handled.Add(f) Then Continue For
            If f.GetType().Name = "DialogForm" Then
                ' Matching the exact type leaves out ComboBox subclasses: index 0 is the filter
                ' combo and index 1 the file name, in Controls order.
                Dim combos = f.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                Dim ok As Button = f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save")
                ' When saving, the filter the dialog already shows is kept.
                If ok.Text = "Open" Then combos(0).SelectedIndex = FilterIndex - 1
                combos(1).Text = If(ok.Text = "Open", FileToOpen, SaveTo)
                ok.PerformClick()
            ElseIf TypeOf f Is Dialog_ImportFile Then
                Dim d As Dialog_ImportFile = f
                d.TB_IncAngle.Text = IncAzi(0) : d.TB_AziAngle.Text = IncAzi(1)
                d.OK_Button.PerformClick()
            ElseIf OnDialog IsNot Nothing AndAlso f.GetType().Assembly Is GetType(frmMain).Assembly Then
                ' Posted, so that the dialogs this one opens are answered by later ticks.
                Dim act As Action(Of Form) = OnDialog
                ' The callback read at this tick is the one posted, whatever OnDialog holds when
                ' the posted call runs.
                f.BeginInvoke(New Action(Sub() act(f)))
            Else
                ' A message box: note its text and answer OK.
                Messages.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)) & String.Join(" ", GetTexts(f)))
                Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = "OK" OrElse x.Text = "Yes")
                ' A box with neither OK nor Yes is closed instead.
                If b IsNot Nothing Then b.PerformClick() Else f.Close()
            End If
        Next
    End Sub

    Private Function GetTexts(ByVal f As Form) As IEnumerable(Of String)
        ' The field is found only on a form type that declares it; for any other form the result
        ' is empty.
        Dim t = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(t Is Nothing, New String() {}, New String() {CStr(t.GetValue(f))})
    End Function
End Module
