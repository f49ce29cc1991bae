Imports System.IO
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports InteractiveOptimizer
Imports InteractiveOptimizer.My

' Starts the SollaTor host stand-in (stubs/SollaTor) on its own port for the 021 tests, with a
' property database holding one material catalog.
Public Class InteractiveOptimizerHostFixture
    Implements IDisposable

    ''' <summary>
    ''' A port from 48000 to 48699 picked by process ID, so test processes running side by side
    ''' seldom share one; Mod binds tighter than +, so process 12345 gives 48000 + 445 = 48445.
    ''' </summary>
    Public Shared ReadOnly Port As String = CStr(48000 + Process.GetCurrentProcess().Id Mod 700)
    Public Host As Process
    ''' <summary>
    ''' A fresh temporary folder per fixture holds the property database and every file the tests
    ''' save.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "io021_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Builds the property database with one catalog, Glass, whose table MATL-Glass holds the
    ''' single material BK7 that the material tests expect to see listed.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        Using cn As New SQLiteConnection("Data Source=" & Path.Combine(Dir, "prop.db") & ";")
            cn.Open()
            For Each sql As String In {"CREATE TABLE [MaterialCatalogs] (ID INTEGER PRIMARY KEY, Name TEXT, TableName TEXT)",
                    "CREATE TABLE [MATL-Glass] (ID INTEGER PRIMARY KEY, Name TEXT)",
                    "INSERT INTO [MaterialCatalogs] (Name, TableName) VALUES ('Glass', 'Glass')",
                    "INSERT INTO [MATL-Glass] (Name) VALUES ('BK7')"}
                Using cmd As New SQLiteCommand(sql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' Both variables are set in this process before the host starts, so the started process
        ' inherits them; the program under test reads the port from the same variable.
        Environment.SetEnvironmentVariable("SOLLATOR_PROPERTY_DB", Path.Combine(Dir, "prop.db"))
        Environment.SetEnvironmentVariable("DDE_PORT", Port)
        ' The host executable is taken from the test assembly's folder and started directly,
        ' without the shell, so it inherits this environment.
        Host = Process.Start(New ProcessStartInfo(Path.Combine(Path.GetDirectoryName(GetType(InteractiveOptimizerHostFixture).Assembly.Location), "SollaTor.exe")) With {.UseShellExecute = False})
        ' Blocks until the host accepts connections, so no test talks to it too early.
        HostStandIn.WaitUntilListening(Host, Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Host.HasExited Then Host.Kill()
        ' SQLite keeps pooled connections that would hold prop.db open; clearing the pools lets
        ' the folder be deleted.
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Dir, True)
    End Sub
End Class

''' <summary>
''' xUnit builds a new instance for every test, so the constructor and Dispose run around each test,
''' while the one host fixture is shared by all of them.
''' </summary>
Public Class InteractiveOptimizerTests
    Implements IClassFixture(Of InteractiveOptimizerHostFixture)
    Implements IDisposable

    Private ReadOnly Fx As InteractiveOptimizerHostFixture
    Private ReadOnly Main As frmEditor2
    Private ReadOnly Opt As frmOptimization

    Public Sub New(ByVal fixture As InteractiveOptimizerHostFixture)
        Fx = fixture
        ' Set again for each test, so every test talks to this fixture's host.
        Environment.SetEnvironmentVariable("DDE_PORT", InteractiveOptimizerHostFixture.Port)
        ' Cleared before the main form is created, since Dispose sets it at the end of the
        ' previous test.
        gSystemShutDown = False
        ' My.Forms creates the default instance on first use; showing it and pumping messages runs
        ' its load handling, which opens the tool windows the first test checks.
        Main = MyProject.Forms.frmEditor2
        Main.Show()
        Application.DoEvents()
        ' The optimization form is only fetched here; tests that need it call Show themselves.
        Opt = MyProject.Forms.frmOptimization
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gSystemShutDown = True
        ' The open forms are copied to a list first, because disposing a form removes it from
        ' OpenForms while the loop runs.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' Clearing each default instance makes My.Forms build a new form for the next test instead
        ' of handing back a disposed one.
        MyProject.Forms.frmEditor2 = Nothing
        MyProject.Forms.frmOptimization = Nothing
        MyProject.Forms.frmOptimizationLog = Nothing
        MyProject.Forms.frmProperty = Nothing
        MyProject.Forms.frmOutput = Nothing
        MyProject.Forms.frmTool = Nothing
        MyProject.Forms.frmIrradianceTargetEditor = Nothing
        MyProject.Forms.frmCandelaTargetEditor = Nothing
        MyProject.Forms.frmLocationEditor = Nothing
        MyProject.Forms.frmSchemeEditor = Nothing
        ' Each optimization form registers with the shared parser when it loads.
        SchemeParser = New cSchemeParser
    End Sub

    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        ' Reads a private instance field by name; an unknown name makes GetField return Nothing
        ' and the call fail with NullReferenceException.
        Return o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    Private Shared Sub SetField(ByVal o As Object, ByVal name As String, ByVal v As Object)
        ' Writes a private instance field by name, so a test can set state the form's own mouse
        ' handlers would set.
        o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(o, v)
    End Sub

    Private Shared Function Invoke(ByVal o As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' Calls a private instance method with the given arguments; exceptions thrown inside come
        ' back wrapped in TargetInvocationException.
        Return o.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, args)
    End Function

    ' A menu entry of one of the grids' popup menus, clicked with the mouse on grid row "row".
    Private Sub Popup(ByVal menu As String, ByVal rowField As String, ByVal row As Integer, ByVal item As Integer)
        ' Stands in for the mouse handler that records the row under the pointer, then clicks the
        ' menu entry at that index; row −1 means no row is under the mouse.
        SetField(Opt, rowField, row)
        CType(Field(Opt, menu), ContextMenuStrip).Items(item).PerformClick()
    End Sub

    Private Shared Sub ClickRow(ByVal dgv As DataGridView)
        ' A left click in column 1 of row 0, raised through the grid's protected handler.
        GetType(DataGridView).GetMethod("OnCellMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {New DataGridViewCellMouseEventArgs(1, 0, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))})
    End Sub

    Private Function AddUserVariable(ByVal name As String) As Integer
        ' Entry 0 with no row under the mouse appends a variable; the new row is taken to be the
        ' last one and gets its name in column 0.
        Popup("mPopupMenuVariable", "mCurrentMouseOnRowID_variable", -1, 0)
        Dim r As Integer = Opt.dgvVarList.RowCount - 1
        Edit(Opt.dgvVarList, 0, r, name)
        Return r
    End Function

    ' A cell edited as the user does it: the cell becomes current, then takes the value.
    Private Shared Sub Edit(ByVal dgv As DataGridView, ByVal col As Integer, ByVal row As Integer, ByVal value As Object)
        ' The order matters to handlers that read CurrentCell: they see the cell being edited.
        dgv.CurrentCell = dgv.Item(col, row)
        dgv.Item(col, row).Value = value
    End Sub

    ' A block named "Screen" in the host, for the flux operands to score.
    Private Shared Function HostWithScreen() As clsTPBasicClass.clsTPBasicClass
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        ' The block is built and named by one Scheme command; the connection is returned so
        ' callers can send more.
        tp.SendCommand("(property:apply-name (solid:block (position 0 0 0) (position 1 1 1)) ""Screen"")")
        Return tp
    End Function

    Private Sub AddOperand(ByVal type As String, ByVal entity As String, ByVal target As String)
        ' Entry 0 with no row under the mouse adds an operand at row 0, the top; columns 0, 3 and
        ' 5 then get type, entity and target.
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", -1, 0)
        Edit(Opt.dgvOperand, 0, 0, type)
        Edit(Opt.dgvOperand, 3, 0, entity)
        Edit(Opt.dgvOperand, 5, 0, target)
    End Sub

    <Fact>
    Public Sub Start_OpensTheToolWindows_AndHandsTheEditorsSelectionToTheProperties()
        ' After the constructor, the tool, property and output windows must be open and booting
        ' over.
        Assert.True(MyProject.Forms.frmTool.Visible AndAlso MyProject.Forms.frmProperty.Visible AndAlso MyProject.Forms.frmOutput.Visible)
        Assert.False(gSystemBooting)
        Dim p As ctrlDrawer.cSegmentPoint = CType(Main.CtrlDrawer1.SegmentPoint(1), ctrlDrawer.cSegmentPoint)
        ' Selecting a segment point in the drawer must make that same object the property window's
        ' item, shown with type Segment Point.
        Main.CtrlDrawer1.ChangeEditingItem("Segment point " & p.ID)
        Assert.Same(p, MyProject.Forms.frmProperty.EditingItem)
        Assert.Equal("Segment Point", MyProject.Forms.frmProperty.cboSelectedType.Text)
        Dim ri As DataGridView = MyProject.Forms.frmProperty.dgvIndex
        ' The index grid lists the environment first, then each object by ID, and an index typed
        ' in column 1 reaches the object.
        Assert.Equal({"Env Index", "Object " & CType(Main.CtrlDrawer1.ObjectInfo(1), ctrlDrawer.cObjectInfo).ID}, {CStr(ri.Item(0, 0).Value), CStr(ri.Item(0, 1).Value)})
        Edit(ri, 1, 1, "1.6")
        Assert.Equal(1.6F, CType(Main.CtrlDrawer1.ObjectInfo(1), ctrlDrawer.cObjectInfo).RefractiveIndex)
    End Sub

    <Fact>
    Public Sub Design_NewAndOpen_RefreshTheIndexAndOutputGrids()
        Dim f As String = Path.Combine(Fx.Dir, "lens.dsn")
        Main.CtrlDrawer1.SaveFile(f)
        ' A new design leaves no object, only the environment row in the index grid and no output
        ' row; opening the saved file restores one of each.
        Main.NewDesign()
        Assert.Equal(0, Main.CtrlDrawer1.ObjectInfo.Count)
        Assert.Equal(1, MyProject.Forms.frmProperty.dgvIndex.RowCount)
        Assert.Equal(0, MyProject.Forms.frmOutput.dgvOutput.RowCount)
        Main.OpenDesign(f)
        Assert.Equal(1, Main.CtrlDrawer1.ObjectInfo.Count)
        Assert.Equal(2, MyProject.Forms.frmProperty.dgvIndex.RowCount)
        Assert.Equal(1, MyProject.Forms.frmOutput.dgvOutput.RowCount)
    End Sub

    <Fact>
    Public Sub Output_GenerateGeometry_BuildsTheCheckedObjectWithItsMaterialInTheHost()
        Dim out As DataGridView = MyProject.Forms.frmOutput.dgvOutput
        Assert.Equal(1, out.RowCount)
        ' Picking the catalog Glass fills the material choices from the database with BK7 alone;
        ' naming the row Lens and generating must build an entity Lens in the host.
        Edit(out, 3, 0, "Glass")
        Assert.Equal({"BK7"}, CType(out.Item(4, 0), DataGridViewComboBoxCell).Items.Cast(Of String).ToArray())
        Edit(out, 4, 0, "BK7")
        Edit(out, 2, 0, "Lens")
        MyProject.Forms.frmOutput.btnGenerate.PerformClick()
        Assert.True(New clsTPBasicClass.clsTPBasicClass(True, True).EntityExists("Lens"))
    End Sub

    <Fact>
    Public Sub Variables_InsertAndDelete_KeepGridPoolAndEditorInStep()
        Dim p As ctrlDrawer.cSegmentPoint = CType(Main.CtrlDrawer1.SegmentPoint(1), ctrlDrawer.cSegmentPoint)
        ' A variable added in the drawer before the window opens shows up as row 0, read only.
        Main.CtrlDrawer1.AddVariable(p, ctrlDrawer.cVariableItem.VariableItem.PosY, 1, 1)
        Opt.Show()
        Assert.True(Opt.dgvVarList.Rows(0).ReadOnly)
        AddUserVariable("a")
        ' Entry 0 on row 0 inserts a variable; the new item lands in the pool at index 2 and in
        ' grid row 1 with lower limit 1.
        Popup("mPopupMenuVariable", "mCurrentMouseOnRowID_variable", 0, 0)
        Dim inserted As ctrlDrawer.cVariableItem = CType(Opt.VarPool(2), ctrlDrawer.cVariableItem)
        Assert.Equal(3, Opt.dgvVarList.RowCount)
        Assert.Equal(1.0F, inserted.Lowerlimit)
        Assert.Equal("1", Opt.dgvVarList.Item(4, 1).Value.ToString)
        ' Entry 1 on row 0 deletes the drawer's variable; the drawer then holds two, and the
        ' inserted item moves to pool index 1.
        Popup("mPopupMenuVariable", "mCurrentMouseOnRowID_variable", 0, 1)
        Assert.Equal(2, Main.CtrlDrawer1.GetVariables().Count)
        Assert.Same(inserted, Opt.VarPool(1))
        ' Closing the window only hides it and leaves the drawer's variables untouched.
        Opt.Close()
        Assert.Equal(2, Main.CtrlDrawer1.GetVariables().Count)
        Assert.False(Opt.Visible)
    End Sub

    <Fact>
    Public Sub Setup_SavedAndLoaded_RestoresOperandsPathsAndPreScheme()
        Opt.Show()
        AddOperand("Flux", "Screen", "3")
        ' Region "0,0,0.5,1" goes in column 4 and a pre-scheme line in the object grid's column 7
        ' before the setup is saved.
        Edit(Opt.dgvOperand, 4, 0, "0,0,0.5,1")
        Opt.txtPath.Text = "out"
        Edit(Opt.dgvObject, 7, 0, "(define a 1)")
        Dim f As String = Path.Combine(Fx.Dir, "setup.opt")
        Opt.SaveToFile(f, False)
        ' The operands, path and pre-scheme are cleared so the load has to restore each of them.
        Opt.dgvOperand.Rows.Clear()
        Opt.txtPath.Text = ""
        Opt.PreScheme = ""
        Opt.LoadDataFromFile(f)
        ' Columns 1 and 2 come back with the defaults Sum and 1.0; the pre-scheme comes back
        ' ending in a line feed.
        Assert.Equal({"Flux", "Sum", "1.0", "Screen", "0,0,0.5,1", "3"}, Enumerable.Range(0, 6).Select(Function(c) CStr(Opt.dgvOperand.Item(c, 0).Value)).ToArray())
        Assert.Equal("out", Opt.txtPath.Text)
        Assert.Equal("(define a 1)" & vbLf, Opt.PreScheme)
        ' A file cut short before its end marker loads what it holds, and the load ends.
        File.WriteAllLines(f, File.ReadAllLines(f).Where(Function(l) l <> "===Optimization form data end==="))
        Opt.txtPath.Text = ""
        ' The load runs on another task with a 20 s limit, so a load that never ends fails the
        ' test instead of hanging it.
        Assert.True(Threading.Tasks.Task.Run(Sub() Opt.LoadDataFromFile(f)).Wait(20000))
        Assert.Equal("out", Opt.txtPath.Text)
    End Sub

    <Fact>
    Public Sub Setup_LoadedWithTheWindowOpen_KeepsItsVariables_AndTheOperandPopupStillWorks()
        ' The host gets its Screen block before the run started below needs it.
        HostWithScreen()
        Opt.Show()
        AddUserVariable("v1")
        For Each target As String In {"1", "2", "3", "4"}
            AddOperand("Flux", "Screen", target)
        Next
        Dim f As String = Path.Combine(Fx.Dir, "four.opt")
        ' Saved through the main form, then loaded while the optimization window is open; the user
        ' variable must still be there, once.
        Main.SaveSetup(f)
        Opt.LoadDataFromFile(f)
        Assert.Equal(1, Opt.dgvVarList.RowCount)
        ' Targets 4, 3, 2, 1 from the top: delete row 0, move row 2 up, move row 0 down, insert above row 0.
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", 0, 1)
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", 2, 2)
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", 0, 3)
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", 0, 0)
        Assert.Equal({"", "1", "3", "2"}, Enumerable.Range(0, 4).Select(Function(r) CStr(Opt.dgvOperand.Item(5, r).Value) & "").ToArray())
        ' Entry 1 on row 0 removes the blank operand the insert left; columns 4 and 5 of the
        ' variable then get 0 and 2.
        Popup("mPopupMenuOperand", "mCurrentMouseOnRowID", 0, 1)
        Edit(Opt.dgvVarList, 4, 0, "0")
        Edit(Opt.dgvVarList, 5, 0, "2")
        Opt.txtPath.Text = Directory.CreateDirectory(Path.Combine(Fx.Dir, "loaded")).FullName
        Opt.btnStart.PerformClick()
        ' The run must finish at least one iteration, and pool item 1 must be the very object the
        ' drawer holds as variable 1.
        Assert.True(IteCnt > 0)
        Assert.Same(Opt.VarPool(1), Main.CtrlDrawer1.GetVariables()(1))
    End Sub

    <Fact>
    Public Sub Design_OpenedWithTheWindowOpen_ListsItsVariables_AndClosingKeepsThem()
        Dim p As ctrlDrawer.cSegmentPoint = CType(Main.CtrlDrawer1.SegmentPoint(1), ctrlDrawer.cSegmentPoint)
        Main.CtrlDrawer1.AddVariable(p, ctrlDrawer.cVariableItem.VariableItem.PosY, 1, 1)
        Dim f As String = Path.Combine(Fx.Dir, "onevar.dsn")
        Main.CtrlDrawer1.SaveFile(f)
        Opt.Show()
        Main.NewDesign()
        ' A new design empties the variable grid; opening the saved design while the window is
        ' open fills it with its PosY variable.
        Assert.Equal(0, Opt.dgvVarList.RowCount)
        Main.OpenDesign(f)
        Assert.Equal("PosY", CStr(Opt.dgvVarList.Item(2, 0).Value))
        Opt.Close()
        ' The variable survives the window being closed.
        Assert.Equal(1, Main.CtrlDrawer1.GetVariables().Count)
    End Sub

    <Fact>
    Public Sub Optimization_TwoVariablesAndAFluxOperand_TracesEachTrialInTheHost_LogsAndCopiesTheMaps()
        Dim tp As clsTPBasicClass.clsTPBasicClass = HostWithScreen()
        Opt.Show()
        AddUserVariable("v1")
        AddUserVariable("v2")
        AddOperand("Flux", "Screen", "3")
        ' The pre-scheme defines h from v1's value through the $var("v1")$ placeholder.
        Edit(Opt.dgvObject, 7, 0, "(define h $var(""v1"")$)")
        Dim save As String = Path.Combine(Fx.Dir, "run")
        Directory.CreateDirectory(save)
        Opt.txtPath.Text = save
        Opt.txtPrefix.Text = "opt"
        ' Clicking Start runs the whole optimization before it returns; the button reads Start
        ' again afterwards.
        Opt.btnStart.PerformClick()
        Dim log As DataGridView = MyProject.Forms.frmOptimizationLog.dgvLog
        Assert.Equal("Start", Opt.btnStart.Text)
        ' At least three trials are logged, and the log has one row more than IteCnt, so trials
        ' are counted from 0.
        Assert.True(log.RowCount >= 3)
        Assert.Equal(log.RowCount - 1, IteCnt)
        ' The stand-in's maps are uniform, so every trial scores (F - 3)^2 with the flux F of the map.
        Dim map As New mapcalculate.clsMapcalculate(Path.Combine(save, "opt_irr_Screen_1.txt"))
        map.StartCal()
        ' Trial 0's score must match the flux of the first saved map, and log column 1 shows that
        ' value formatted to at most seven decimals.
        Assert.Equal((map.TotalFlux - 3) ^ 2, ErrValue(0, 0), 6)
        Assert.Equal(ErrValue(0, IteCnt), ErrValue(1, IteCnt))
        Assert.Equal(Format(ErrValue(0, 0), "0.#######"), CStr(log.Item(1, 0).Value))
        Assert.Equal(1, OptOperationType(0))
        ' Every log row has a text map and a bitmap saved under the prefix, numbered from 1.
        For i As Integer = 1 To log.RowCount
            Assert.True(File.Exists(Path.Combine(save, "opt_irr_Screen_" & i & ".txt")))
            Assert.True(File.Exists(Path.Combine(save, "opt_irr_Screen_" & i & ".bmp")))
        Next
        ' The pre-scheme ran with the last trial's first variable.
        Dim last() As String = CStr(log.Item(2, log.RowCount - 1).Value).Trim("{"c, "}"c).Split(","c)
        ' Five decimals are compared because the value passes through text in the log and in the
        ' host's reply.
        Assert.Equal(CDbl(last(0)), CDbl(tp.SendCommand("h")), 5)
        ' Clicking a log row previews the maps saved for that trial.
        ClickRow(log)
        Assert.NotNull(MyProject.Forms.frmOptimizationLog.zpbPreview.Image)
        Assert.Equal("opt_irr_Screen_1.bmp", MyProject.Forms.frmOptimizationLog.txtFileName.Text)
        ' A two-part entity name is saved with "+" for its "/", a character Windows file names allow.
        Edit(Opt.dgvOperand, 3, 0, "Screen/Screen")
        ' The second run uses prefix two, so its files cannot be confused with the first run's.
        Opt.txtPrefix.Text = "two"
        Opt.btnStart.PerformClick()
        Assert.True(File.Exists(Path.Combine(save, "two_irr_Screen+Screen_1.txt")))
        Assert.True(File.Exists(Path.Combine(save, "two_irr_Screen+Screen_1.bmp")))
    End Sub

    <Fact>
    Public Sub OperandType_ChosenInColumn0_FillsItsSummaryChoices()
        Opt.Show()
        ' Choosing Intensity in column 0 offers Average, Max and Min in column 1, selects Average,
        ' and leaves the region column editable.
        AddOperand("Intensity", "Screen", "")
        Dim cbo As DataGridViewComboBoxCell = CType(Opt.dgvOperand.Item(1, 0), DataGridViewComboBoxCell)
        Assert.Equal({"Average", "Max", "Min"}, cbo.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray())
        Assert.Equal("Average", CStr(cbo.Value))
        Assert.False(Opt.dgvOperand.Item(4, 0).ReadOnly)
    End Sub

    <Fact>
    Public Sub Tool_ModeButtons_SwitchTheEditor_AndRaysModeKeepsRaysShown()
        Dim tool As frmTool = MyProject.Forms.frmTool
        ' Rays mode switches the drawer to RayAdder and forces Show rays on and locked;
        ' edit-object mode unlocks it.
        tool.rbEditRays.Checked = True
        Assert.Equal(ctrlDrawer.ctrlDrawer.InterfaceModes.RayAdder, Main.CtrlDrawer1.InterfaceMode)
        Assert.True(tool.chkShowRays.Checked)
        Assert.False(tool.chkShowRays.Enabled)
        tool.rbEditObject.Checked = True
        Assert.Equal(ctrlDrawer.ctrlDrawer.InterfaceModes.EditObj, Main.CtrlDrawer1.InterfaceMode)
        Assert.True(tool.chkShowRays.Enabled)
    End Sub

    <Fact>
    Public Sub SingleRun_CreateModelRunAndRaytrace_ScoresEachOperandIntoTheLog()
        HostWithScreen()
        Opt.Show()
        AddOperand("Flux", "Screen", "0")
        ' The flag is cleared before entry 2 of the object scheme menu starts a single run, which
        ' finishes through the message loop; the loop below pumps messages until the flag is set
        ' or 20 s pass.
        SingleRun = False
        CType(Field(Opt, "mPopupMenuObjectScheme"), ContextMenuStrip).Items(2).PerformClick()
        Dim t0 As Date = Now
        Do Until SingleRun OrElse (Now - t0).TotalSeconds > 20
            Application.DoEvents()
        Loop
        Dim log As DataGridView = MyProject.Forms.frmOptimizationLog.dgvLog
        Assert.True(SingleRun)
        ' One log row is written, with the operand's settings in column 2 and its target in column
        ' 3.
        Assert.Equal(1, log.RowCount)
        Assert.Equal("Flux", SingleRunResult(0, 3))
        Assert.StartsWith("Type=Flux Opt.=Sum Wgt.=1.0 Surface=Screen", CStr(log.Item(2, 0).Value))
        Assert.Equal("Target=0", CStr(log.Item(3, 0).Value))
    End Sub

    <Fact>
    Public Sub CandelaTarget_TextToEditorAndBack_GivesBothHalfPlanesAsOnePlane()
        Opt.Show()
        ' The target lists angles, planes and values: 0, 45 and 90 degrees in planes 90 and 270,
        ' both with values 1, 0.5 and 0.
        Const target As String = "{(0,45,90):(90,270):(1,0.5,0,1,0.5,0)}"
        AddOperand("Can Profile", "", target)
        Dim ed As frmCandelaTargetEditor = MyProject.Forms.frmCandelaTargetEditor
        ' The chart's range is set to −180..180 by 0..1 before the text is converted.
        ed.CtlChartClicker1.StartWithDefault(New PointF(-180, 0), New PointF(180, 1))
        Invoke(Opt, "ConvertStringToCandelaTarget")
        ' The editor shows plane 90 with five points: plane 270 becomes the negative angles,
        ' giving −90, −45, 0, 45 and 90 with 0, 0.5, 1, 0.5 and 0.
        Assert.Equal(90, ed.InteractiveAngularSelector1.SelectedID)
        Assert.Equal(90.0F, ed.InteractiveAngularSelector1.GetAngles()(90))
        Assert.Equal(5, ed.ControlPoint.Length)
        ' The cell is cleared first so the check below can only see text written by the
        ' conversion.
        Edit(Opt.dgvOperand, 5, 0, "")
        Invoke(Opt, "ConvertCandelaTargetToString")
        Assert.Equal("{(-90,-45,0,45,90):(90):(0,0.5,1,0.5,0)}", CStr(Opt.dgvOperand.Item(5, 0).Value))
    End Sub

    <Fact>
    Public Sub CandelaTarget_MirroredThreePointCurve_GivesBothHalfPlanes()
        Opt.Show()
        AddOperand("Can Profile", "", "")
        Dim ed As frmCandelaTargetEditor = MyProject.Forms.frmCandelaTargetEditor
        ed.CtlChartClicker1.MirrorInput = True
        ed.InteractiveAngularSelector1.SelectedID = 90
        ' A mirrored curve 0, 1, 0 over −90..90 in plane 90 is written back as the two half-planes
        ' 90 and 270, each with 1 at 0 degrees and 0 at 90.
        ed.ControlPoint = {New PointF(-90, 0), New PointF(0, 1), New PointF(90, 0)}
        Invoke(Opt, "ConvertCandelaTargetToString")
        Assert.Equal("{(0,90):(90,270):(1,0,1,0)}", CStr(Opt.dgvOperand.Item(5, 0).Value))
    End Sub

    <Fact>
    Public Sub RegionAndSchemeDialogs_HandBackWhatWasEntered()
        Dim loc As frmLocationEditor = MyProject.Forms.frmLocationEditor
        ' The region's four values fill the four text boxes in order; the fourth is changed and OK
        ' must hand back the new string.
        loc.SelectedRegion = "0.1,0.2,0.3,0.4"
        loc.Show()
        Dim boxes() As TextBox = loc.Controls.OfType(Of TextBox)().ToArray()
        Assert.Equal("0.3", boxes(2).Text)
        boxes(3).Text = "0.9"
        loc.btnOK.PerformClick()
        Assert.Equal("0.1,0.2,0.3,0.9", loc.SelectedRegion)
        ' Reset empties the region.
        loc.Reset()
        Assert.Equal("", loc.SelectedRegion)

        Dim sch As frmSchemeEditor = MyProject.Forms.frmSchemeEditor
        sch.FinalScheme = "(define a (+ 1 2))"
        sch.Show()
        ' Index 10 is the inner "(", which is expected in red.
        sch.RichTextBox1.Select(10, 1)
        Assert.Equal(Color.Red, sch.RichTextBox1.SelectionColor)
        sch.RichTextBox1.AppendText(vbLf & "(RunSim)")
        ' Apply returns the text as edited, with the appended line after a line feed.
        sch.btnApply.PerformClick()
        Assert.Equal("(define a (+ 1 2))" & vbLf & "(RunSim)", sch.FinalScheme)
    End Sub

    <Fact>
    Public Sub CandelaOperand_FlatTargetMatchesTheUniformTable_APeakedOneDoesNot()
        Opt.Show()
        ' Paths are handed over with "\" as the program builds them ("/" marks entity names).
        Dim f As String = Path.Combine(Fx.Dir, "cd.txt").Replace("/", "\")
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        ' Backslashes are doubled because the path goes inside a Scheme string literal.
        tp.SendCommand("(analysis:candela-save-txt ""polar-distribution"" """ & f.Replace("\", "\\") & """)")
        AddOperand("Can Profile", "", "{(-180,-90,90,180):(0):(1,1,1,1)}")
        ' The test expects −1 from the candela list check for this operand.
        Assert.Equal(-1, CInt(Invoke(Opt, "CheckCandelaList")))
        ' The saved table is scored against a flat target, then against one that is 0 at ±180
        ' degrees; only the flat one matches.
        Dim flat As Double = CDbl(Invoke(Opt, "CalculateCandelaProfileError", 0, f))
        Edit(Opt.dgvOperand, 5, 0, "{(-180,-90,90,180):(0):(0,1,1,0)}")
        Dim peaked As Double = CDbl(Invoke(Opt, "CalculateCandelaProfileError", 0, f))
        Assert.Equal(0.0, flat, 6)
        Assert.True(peaked > 0.01)
    End Sub

    <Fact>
    Public Sub IrrProfileOperand_CentredTargetOnTheMap_FlatMatchesThePeakedDoesNot()
        Opt.Show()
        Dim f As String = Path.Combine(Fx.Dir, "m2.txt").Replace("/", "\")
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        ' Quantity 0 is set before saving the map; the first target is a flat horizontal profile.
        tp.SendCommand("(analysis:irradiance-set-plot-quantities 0)")
        tp.SendCommand("(analysis:irradiance-save """ & f.Replace("\", "\\") & """)")
        AddOperand("Irr Profile", "Screen", "{0:0:H:(-0.5,0,0.5):(1,1,1)}")
        ' The map list is filled by hand with the operand's entity.
        SetField(Opt, "mIrrmaplist", New String() {"Screen"})
        Assert.Equal(0.0, CDbl(Invoke(Opt, "CalculateIrradianceProfileError", 0, f)), 9)
        ' A vertical target peaked in the middle must score above 1 on the same map.
        Edit(Opt.dgvOperand, 5, 0, "{0.25:0:V:(-0.5,0,0.5):(0,1,0)}")
        Assert.True(CDbl(Invoke(Opt, "CalculateIrradianceProfileError", 0, f)) > 1)
    End Sub

    <Fact>
    Public Sub Log_SavedAndLoaded_RestoresRowsErrorsStepsAndTheBestRow()
        Dim lg As frmOptimizationLog = MyProject.Forms.frmOptimizationLog
        lg.Show()
        lg.ClearLog()
        ' The error table and operation types are filled before logging, for two trials with
        ' errors 2.5 and 0.5.
        ErrValue = New Double(,) {{2.5, 0.5}, {2.5, 0.5}}
        OptOperationType = {1, 2}
        lg.AddLog(2.5, {1, 2})
        lg.AddLog(0.5, {1.5, 2})
        Dim f As String = Path.Combine(Fx.Dir, "run.log")
        lg.SaveLogFile(f, False)
        ' The globals are cleared so the load has to rebuild them from the file.
        ErrValue = Nothing
        OptOperationType = Nothing
        lg.LoadLogFile(f)
        Assert.Equal(2, lg.dgvLog.RowCount)
        Assert.Equal("{1.5,2}", CStr(lg.dgvLog.Item(2, 1).Value))
        ' The row with the lowest error, 0.5, is marked red as the best.
        Assert.Equal(Color.Red, lg.dgvLog.Item(0, 1).Style.BackColor)
        Assert.Equal(0.5, ErrValue(1, 1))
        Assert.Equal(2, OptOperationType(1))
        ' Saving again appends a second log to the file; loading it gives that one log, not both.
        lg.SaveLogFile(f)
        lg.LoadLogFile(f)
        Assert.Equal(2, lg.dgvLog.RowCount)
        Assert.Equal(Color.Red, lg.dgvLog.Item(0, 1).Style.BackColor)
    End Sub

    <Fact>
    Public Sub Scheme_VariableThatEndsALine_IsSentOnceAsItsValue()
        Opt.Show()
        AddUserVariable("w")
        ' mVariables supplies the value 2.5 that the placeholder is replaced with.
        SetField(Opt, "mVariables", New Double() {2.5})
        ' The placeholder sits alone on its line; the host's k equal to 2.5 shows it was sent
        ' once, as its value.
        Invoke(Opt, "ExecuteScheme", "(define k (car '(" & vbLf & "$var(""w"")$" & vbLf & ")))")
        Assert.Equal("2.5", New clsTPBasicClass.clsTPBasicClass(True, True).SendCommand("k"))
    End Sub

    <Fact>
    Public Sub SchemeParser_GivesVariablesObjectNamesAndHostReplies_AndRejectsSchemeText()
        Opt.Show()
        AddUserVariable("w")
        Edit(Opt.dgvVarList, 3, 0, "2.5")
        SetField(Opt, "mVariables", New Double() {2.5})
        Edit(Opt.dgvObject, 2, 1, "Lens")
        ' var("w") reads the value 2.5, so doubling it gives 5.
        Assert.Equal(5.0, CDbl(SchemeParser.Evaluate("var(""w"")*2")))
        ' objname takes the ID from column 1 and returns the name typed in column 2.
        Assert.Equal("Lens", SchemeParser.Evaluate("objname(" & CStr(Opt.dgvObject.Item(1, 1).Value) & ")"))
        ' scheme(...) sends its text through this host connection and returns the reply.
        SetField(Opt, "mTP", New clsTPBasicClass.clsTPBasicClass(True, True))
        Assert.Equal("6", SchemeParser.Evaluate("scheme(""(+ 1 5)"")"))
        ' Raw Scheme text is refused with an exception.
        Assert.ThrowsAny(Of Exception)(Function() SchemeParser.Evaluate("(entity:delete x)"))
    End Sub

    <Fact>
    Public Sub OperandErrors_FluxInARegion_AndColourAgainstTheTarget()
        Opt.Show()
        Dim f As String = Path.Combine(Fx.Dir, "map.txt")
        Dim tp As New clsTPBasicClass.clsTPBasicClass(True, True)
        tp.SendCommand("(analysis:irradiance-set-plot-quantities 0)")
        tp.SendCommand("(analysis:irradiance-save """ & f & """)")
        AddOperand("Flux", "Screen", "0")
        ' The whole map with target 0 is the baseline; the region then limits it to half the map
        ' and column 2 sets weight 2.
        Dim whole As Double = CDbl(Invoke(Opt, "CalculateFluxError", 0, f))
        Edit(Opt.dgvOperand, 4, 0, "0,0,0.5,1")
        Edit(Opt.dgvOperand, 2, 0, "2")
        ' Half of the uniform map (whole cells only), and twice the weight: about 2 * (F/2)^2 = F^2 / 2.
        Assert.InRange(CDbl(Invoke(Opt, "CalculateFluxError", 0, f)) / whole, 0.4, 0.5)
        ' Quantity 1 saves a colour map to the same file; the region is cleared and the target
        ' becomes the xy point (0.3333, 0.3).
        tp.SendCommand("(analysis:irradiance-set-plot-quantities 1)")
        tp.SendCommand("(analysis:irradiance-save """ & f & """)")
        Edit(Opt.dgvOperand, 4, 0, "")
        Edit(Opt.dgvOperand, 5, 0, "(0.3333,0.3)")
        ' The expected error is the weight 2 still in column 2 times 0.0333 squared.
        Assert.Equal(2 * 0.0333 ^ 2, CDbl(Invoke(Opt, "CalculateCIExyError", 0, f)), 6)
    End Sub

    <Fact>
    Public Sub IrradianceTarget_TextToEditorAndBack_AndTheCrossFollowsTheMouse()
        Opt.Show()
        AddOperand("Irr Profile", "Screen", "{0.1:0.2:V:(-0.5,0,0.5):(0,1,0)}")
        ' The target cell is made current before the text goes to the editor.
        Opt.dgvOperand.CurrentCell = Opt.dgvOperand.Item(5, 0)
        Dim ed As frmIrradianceTargetEditor = MyProject.Forms.frmIrradianceTargetEditor
        ed.CtlChartClicker1.StartWithDefault(New PointF(-0.5, 0), New PointF(0.5, 1))
        Invoke(Opt, "ConvertStringToIrradianceTarget")
        ' V makes the editor vertical and the first two fields place the cross at (0.1, 0.2); the
        ' text written back keeps both to five decimals and the other fields unchanged.
        Assert.False(ed.Horizontal)
        Assert.Equal(New PointF(0.1F, 0.2F), ed.CrossPosition)
        Edit(Opt.dgvOperand, 5, 0, "")
        Invoke(Opt, "ConvertIrradianceTargetToString")
        Dim back() As String = CStr(Opt.dgvOperand.Item(5, 0).Value).Trim("{"c, "}"c).Split(":"c)
        Assert.Equal(0.1, CDbl(back(0)), 5)
        Assert.Equal(0.2, CDbl(back(1)), 5)
        Assert.Equal({"V", "(-0.5,0,0.5)", "(0,1,0)"}, back.Skip(2).ToArray())

        ed.Show()
        ' The cross starts at (0, 0), which the clicks below find at the picture's centre.
        ed.CrossPosition = New PointF(0, 0)
        Dim w As Integer = ed.picMap.ClientSize.Width, h As Integer = ed.picMap.ClientSize.Height
        For Each ev As String In {"OnMouseMove", "OnMouseDown", "OnMouseMove"}
            ' A move before the press goes to the centre; once the press has grabbed the cross,
            ' mMovingMark is set and the move goes three quarters across and a quarter down.
            Dim at As Point = If(ev = "OnMouseMove" AndAlso CBool(Field(ed, "mMovingMark")), New Point(w * 3 \ 4, h \ 4), New Point(w \ 2, h \ 2))
            GetType(Control).GetMethod(ev, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ed.picMap, {New MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0)})
        Next
        ' That drag gives (0.25, 0.25), so x grows to the right and y grows upward, and the
        ' position text follows.
        Assert.Equal(0.25, ed.CrossPosition.X, 2)
        Assert.Equal(0.25, ed.CrossPosition.Y, 2)
        Assert.StartsWith("(0.2", ed.txtPosition.Text)
    End Sub

    <Fact>
    Public Sub Objects_CatalogMaterialAndName_ReachTheObject_OnTheStartDesignAndAfterOpen()
        Dim f As String = Path.Combine(Fx.Dir, "objects.dsn")
        Main.CtrlDrawer1.SaveFile(f)
        Opt.Show()
        ' The same checks run on the start design and again after opening it from file.
        For Each opened As Boolean In {False, True}
            If opened Then Main.OpenDesign(f)
            Dim o As ctrlDrawer.cObjectInfo = CType(Main.CtrlDrawer1.ObjectInfo(1), ctrlDrawer.cObjectInfo)
            Edit(Opt.dgvObject, 3, 1, "Glass")
            ' Picking Glass lists BK7; material and name typed in the grid must reach the object
            ' itself.
            Assert.Equal({"BK7"}, CType(Opt.dgvObject.Item(4, 1), DataGridViewComboBoxCell).Items.Cast(Of String).ToArray())
            Edit(Opt.dgvObject, 4, 1, "BK7")
            Edit(Opt.dgvObject, 2, 1, "LensN")
            Assert.Equal({"Glass", "BK7", "LensN"}, {o.MaterialCatalog, o.MaterialProperty, o.Name})
        Next
        Dim obj As ctrlDrawer.cObjectInfo = CType(Main.CtrlDrawer1.ObjectInfo(1), ctrlDrawer.cObjectInfo)
        ' With extrusion chosen, a length of 2.5 is kept and the text "long" that follows leaves
        ' it at 2.5.
        Edit(Opt.dgvObject, 5, 1, "Extrusion")
        Edit(Opt.dgvObject, 6, 1, "2.5")
        Edit(Opt.dgvObject, 6, 1, "long")
        Assert.Equal(2.5, obj.ExtendLength)
        ' A double-click on the scheme column's header opens no editor over the current cell.
        Dim sch As frmSchemeEditor = MyProject.Forms.frmSchemeEditor
        ' If the scheme editor opened, this handler would apply "(RunSim)" at once.
        AddHandler sch.Shown, Sub(s, a)
                                  sch.RichTextBox1.Text = "(RunSim)"
                                  sch.btnApply.PerformClick()
                              End Sub
        Opt.dgvObject.CurrentCell = Opt.dgvObject.Item(2, 1)
        Invoke(Opt, "dgvObject_CellMouseDoubleClick", Opt.dgvObject, New DataGridViewCellMouseEventArgs(7, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)))
        ' The object's name still reads LensN, so nothing was written to the current cell in
        ' column 2.
        Assert.Equal("LensN", obj.Name)
    End Sub

    <Fact>
    Public Sub ColumnWidths_ChangedByTheUser_AreBackWhenTheWindowIsShownAgain()
        Opt.Show()
        Dim grids() As DataGridView = {Opt.dgvVarList, Opt.dgvOperand, Opt.dgvObject}
        For Each g As DataGridView In grids
            ' Column 1 of each grid is widened to 133 before the window is closed and shown again.
            g.Columns(1).Width = 133
        Next
        Opt.Close()
        Opt.Show()
        Assert.Equal({133, 133, 133}, grids.Select(Function(g) g.Columns(1).Width).ToArray())
    End Sub

End Class
