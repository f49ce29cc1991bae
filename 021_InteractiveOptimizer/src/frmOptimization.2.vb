' Builds the optimizer form's context menus and runs the actions behind them: editing the operand,
' variable and object grids, and running a single simulation. Load registers GetObjectName,
' GetVariableValue and SendSchemeForParser with SchemeParser, so scheme text can look up object
' names and variable values and send commands through mTP. A single run checks the operands,
' builds the model and working scheme, clears old outputs and starts the simulation; SingleRunDone
' then turns the result files into one error row per operand on frmOptimizationLog. The handlers
' share mCurrentMouseOnRowID and mCurrentMouseOnRowID_variable (reset to -1 after use), the
' mVariables snapshot, VarPool (kept in step with dgvVarList rows) and mManualUpdate.
Option Explicit On 

Imports System.Collections.ObjectModel
Imports System.Math
Imports System.IO

Imports cFunc
Imports cSchemeParser
Imports clsParser

Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

    Private Sub frmOptimization_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load

        ' The working folder is checked on every Load. Everything after the mLoaded guard runs
        ' only once, so menus and handlers are not added twice.
        ' Paths are kept with "\" only, as on Windows: a "/" in a map file name is turned into "+".
        mDefaultWorkingPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).Replace("/", "\")
        ' The result is the roaming application-data folder plus a fixed two-level subfolder. All
        ' marker, scheme and result files used below live in it.
        mDefaultWorkingPath = mDefaultWorkingPath + "\Contoso Optics\Interactive Optimizer"
        If My.Computer.FileSystem.DirectoryExists(mDefaultWorkingPath) = False Then
            My.Computer.FileSystem.CreateDirectory(mDefaultWorkingPath)
        End If

        If mLoaded Then Exit Sub

        SetdgvObjectTemplate()
        SetdgvOperandTemplate()
        mLoaded = True


        ' Three menus are built: four operand actions, two variable actions and three scheme
        ' actions for the object grid. Each item is wired to its handler before being added.
        mPopupMenuOperand = New ContextMenuStrip
        Dim aMenuItem As New ToolStripMenuItem
        With aMenuItem
            .Name = "Insert"
            .Text = "Insert"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_Insert
            mPopupMenuOperand.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Delete"
            .Text = "Delete"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_Delete
            mPopupMenuOperand.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "MoveUp"
            .Text = "Move up"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_OperandMoveUp
            mPopupMenuOperand.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "MoveDown"
            .Text = "Move down"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_OperandMoveDown
            mPopupMenuOperand.Items.Add(aMenuItem)
        End With

        mPopupMenuVariable = New ContextMenuStrip
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Insert"
            .Text = "Insert"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_VariableInsert
            mPopupMenuVariable.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Delete"
            .Text = "Delete"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_VariableDelete
            mPopupMenuVariable.Items.Add(aMenuItem)
        End With

        mPopupMenuObjectScheme = New ContextMenuStrip
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Execute cmd"
            .Text = "Execute cmd"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_ExecuteScheme
            mPopupMenuObjectScheme.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Create model and run cmd"
            ' In a ToolStrip item text a single "&" marks a mnemonic, so "&&" shows one literal
            ' ampersand.
            .Text = "Create model && run cmd"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_CreatemodelnRunscheme
            mPopupMenuObjectScheme.Items.Add(aMenuItem)
        End With
        aMenuItem = New ToolStripMenuItem
        With aMenuItem
            .Name = "Create model and run cmd and Raytrace"
            .Text = "Create model && run cmd && Raytrace"
            .Checked = False
            .Enabled = True
            .Visible = True
            .CheckOnClick = False

            AddHandler .Click, AddressOf Popup_CreatemodelnRunschemenRaytrace
            mPopupMenuObjectScheme.Items.Add(aMenuItem)
        End With

        ' The parser calls back into this form for object names and variable values, and raises
        ' SendSchemeCommand whenever a scheme command must go to mTP.
        SchemeParser.SetGetObjectNameProc(AddressOf GetObjectName)
        SchemeParser.SetGetUserVariableProc(AddressOf GetVariableValue)
        AddHandler SchemeParser.SendSchemeCommand, AddressOf SendSchemeForParser

        SplitContainer1.SplitterDistance = H0
        SplitContainer2.SplitterDistance = W0

    End Sub

    ''' <summary>
    ''' Looks through the whole object grid for the first row whose column 1 converts to objID, and
    ''' returns that row's column 2 text. Cells that fail CInt are skipped silently. Returns "" when
    ''' no row matches.
    ''' </summary>
    Private Function GetObjectName(ByVal objID As Integer) As String

        Dim aTargetRow As Integer = -1
        For i As Integer = 0 To dgvObject.RowCount - 1

            Try

                Dim aTmp As Integer = CInt(dgvObject.Item(1, i).Value)
                If aTmp = objID Then
                    aTargetRow = i
                    Exit For
                End If
            Catch ex As Exception

            End Try

        Next

        If aTargetRow <> -1 Then
            Return dgvObject.Item(2, aTargetRow).Value.ToString
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Finds the VarPool item whose Description equals varName and returns the matching entry of
    ''' mVariables, not the item's live Value. VarPool is 1-based, so item i maps to mVariables(i -
    ''' 1). An unknown name yields 0.
    ''' </summary>
    Private Function GetVariableValue(ByVal varName As String) As Double

        Dim aItem As ctrlDrawer.cVariableItem = Nothing
        For i As Integer = 1 To VarPool.Count
            aItem = CType(VarPool.Item(i), ctrlDrawer.cVariableItem)
            ' mVariables must already hold a snapshot taken in VarPool order, as
            ' Popup_ExecuteScheme does, or the index will not line up.
            If aItem.Description = varName Then Return mVariables(i - 1)
        Next

        Return 0

    End Function

    ''' <summary>
    ''' Relays one parser command to mTP. The reply string is handed straight back with
    ''' SetReturnedValue, so the parser can use it as the command's result.
    ''' </summary>
    Private Sub SendSchemeForParser(ByVal cmd As String)

        Dim aRet As String = mTP.SendCommand(cmd)
        SchemeParser.SetReturnedValue(aRet)

    End Sub

    ''' <summary>
    ''' Copies each VarPool Value into aVars in pool order. It then creates mTP only if none exists
    ''' yet, and builds the model from those values.
    ''' </summary>
    Private Sub Popup_CreatemodelnRunscheme(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim aItem As ctrlDrawer.cVariableItem
        Dim aVars(VarPool.Count - 1) As Double
        For i As Integer = 1 To VarPool.Count
            aItem = CType(VarPool.Item(i), ctrlDrawer.cVariableItem)
            aVars(i - 1) = aItem.Value
        Next

        If mTP Is Nothing Then mTP = New clsTPBasicClass.clsTPBasicClass(True, True)
        CreateModel(aVars)

    End Sub

    ''' <summary>
    ''' Runs one ray trace at the current variable values. Empty operand lists and failed target
    ''' checks stop the run before any file is touched. The result is handled asynchronously in
    ''' SingleRunDone.
    ''' </summary>
    Private Sub Popup_CreatemodelnRunschemenRaytrace(ByVal sender As Object, ByVal e As System.EventArgs)

        If dgvOperand.RowCount = 0 Then
            MsgBox("Insert one or more operands, please.", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        ' The log form and its preview are cleared first, so results from an earlier run are not
        ' shown while this one is in progress.
        frmOptimizationLog.Hide()
        frmOptimizationLog.zpbPreview.Image = Nothing

        Dim aItem As ctrlDrawer.cVariableItem
        Dim aVars(VarPool.Count - 1) As Double
        For i As Integer = 1 To VarPool.Count
            aItem = CType(VarPool.Item(i), ctrlDrawer.cVariableItem)
            aVars(i - 1) = aItem.Value
        Next
        ' A fresh mTP is always created here, replacing any earlier one. SingleRunDone is attached
        ' before the run starts, so the completion event cannot be missed.
        mTP = New clsTPBasicClass.clsTPBasicClass(True, True)
        AddHandler mTP.EventTriggered, AddressOf SingleRunDone

        ' Each Check function returns -1 when every relevant row is valid, or else the index of
        ' the first bad row. That index, with the row's column 3 text, goes into the message.
        Dim aID As Integer = CheckIrrmapList()
        If aID > -1 Then
            Dim aStr As String = ""
            If dgvOperand.Item(3, aID).Value Is Nothing = False Then aStr = dgvOperand.Item(3, aID).Value.ToString
            MsgBox("Irradiance map needs to specify a target surface, " & aID & " row (" & aStr & ") is not found.", _
              MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        aID = CheckCIEuvmapList()
        If aID > -1 Then
            Dim aStr As String = Convert.ToString(dgvOperand.Item(3, aID).Value)
            MsgBox("Truecolor map needs to specify a target surface, " & aID.ToString & " row (" & aStr & ") is not found.", _
               MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        aID = CheckCIExymapList()
        If aID > -1 Then
            Dim aStr As String = Convert.ToString(dgvOperand.Item(3, aID).Value)
            MsgBox("CIExy map needs to specify a target surface, " & aID & " row (" & aStr & ") is not found.", _
               MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        aID = CheckCandelaList()
        If aID > -1 Then
            Dim aStr As String = Convert.ToString(dgvOperand.Item(3, aID).Value)
            MsgBox("The specified plane name " & aStr & " at row " & aID.ToString & " cannot be found.", _
              MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        CreateModel(aVars)
        CreateWorkingScheme(True)

        ' The completion marker is deleted before the run, so one left over from an earlier run is
        ' not present when RaiseEventByCheckFile starts watching that path.
        If My.Computer.FileSystem.FileExists(mDefaultWorkingPath + "\!done!.ssd") Then
            My.Computer.FileSystem.DeleteFile(mDefaultWorkingPath + "\!done!.ssd")
        End If

        Dim aSinglerunBMPFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles( _
                    mDefaultWorkingPath, FileIO.SearchOption.SearchTopLevelOnly, "*_SingleRun.bmp")
        Dim aSinglerunTXTFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles( _
                    mDefaultWorkingPath, FileIO.SearchOption.SearchTopLevelOnly, "*_SingleRun.txt")
        ' Old *_SingleRun outputs are removed so SingleRunDone only finds this run's files. If any
        ' deletion throws, the run is abandoned before the scheme is loaded.
        If aSinglerunBMPFiles.Count <> 0 Or aSinglerunTXTFiles.Count <> 0 Then
            Try
                For i As Integer = 1 To aSinglerunBMPFiles.Count
                    My.Computer.FileSystem.DeleteFile(aSinglerunBMPFiles(i - 1).ToString)
                Next
                For i As Integer = 1 To aSinglerunTXTFiles.Count
                    My.Computer.FileSystem.DeleteFile(aSinglerunTXTFiles(i - 1).ToString)
                Next
            Catch ex As Exception
                MsgBox("Fail in erasing files, procedure aborted.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End Try
        End If

        Dim aTmp As String = mDefaultWorkingPath + "\!workingscheme!.scm"
        ' Each backslash is doubled before the path goes into the scheme load. For example,
        ' C:\a\b.scm becomes C:\\a\\b.scm.
        aTmp = Replace(aTmp, "\", "\\")
        mTP.LoadScheme(aTmp)
        mTP.SendCommand("(RunSim)")
        mTP.RaiseEventByCheckFile(mDefaultWorkingPath + "\!done!.ssd")

    End Sub

    ''' <summary>
    ''' Handles mTP.EventTriggered for a single run; neither argument is used. It loads the first
    ''' *_SingleRun bitmap into the preview and points the log's track bar and file list at all of
    ''' them. It then computes one error per operand row and writes them into dgvLog.
    ''' </summary>
    Private Sub SingleRunDone(ByVal Waitingtime As Single, ByVal MSG As String)

        frmOptimizationLog.Show()

        ' Load BMP file
        Dim aSinglerunBMPFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles( _
            mDefaultWorkingPath, FileIO.SearchOption.SearchTopLevelOnly, "*_SingleRun.bmp")
        frmOptimizationLog.TrackBar1.Enabled = True
        ' The track bar range is 0 to count-1, one position per bitmap. For example, three files
        ' give values 0 to 2.
        frmOptimizationLog.TrackBar1.Maximum = aSinglerunBMPFiles.Count - 1
        frmOptimizationLog.TrackBar1.Minimum = 0
        frmOptimizationLog.TrackBar1.Value = 0

        'Setting BMP file to be not use lock
        Try
            ' The bitmap is read through a stream opened with FileShare.Delete and then copied, so
            ' the preview does not rely on the closed stream. Any failure leaves the preview
            ' empty.
            frmOptimizationLog.zpbPreview.Image = frmOptimizationLog.LoadBitmapCopy(aSinglerunBMPFiles(0))
        Catch ex As Exception
        End Try

        ' The preview's file name and folder come from the first bitmap in the list, the same one
        ' shown in the preview.
        frmOptimizationLog.SetFlist(mDefaultWorkingPath, "*_SingleRun.bmp")
        frmOptimizationLog.txtID.Text = "-1"  'Setting the ID to -1 to avoid triggering of TrackBar1.ValueChanged.
        frmOptimizationLog.txtPath.Text = Path.GetDirectoryName(aSinglerunBMPFiles(0))
        frmOptimizationLog.txtFileName.Text = Path.GetFileName(aSinglerunBMPFiles(0))

        frmOptimizationLog.zpbPreview.ZoomAll()

        'load the text file
        ReDim SingleRunResult(dgvOperand.RowCount - 1, 3)
        Dim aStr As String
        For i As Integer = 0 To dgvOperand.RowCount - 1
            If dgvOperand.Item(0, i).Value Is Nothing = False Then
                ' The operand type in column 0 is compared in lower case. Rows with an empty or
                ' unrecognised type keep empty result fields. Both "irr profile" and "flux" read
                ' the same irradiance result file.
                aStr = LCase(dgvOperand.Item(0, i).Value.ToString)
                If aStr = "can profile" Then
                    'Candela on a intensity surface 
                    SingleRunResult(i, 0) = CalculateCandelaProfileError( _
                        i, mDefaultWorkingPath + "\!candela_SingleRun.txt")
                    SingleRunResult(i, 1) = GetOperandDescription("Candela", i)
                    SingleRunResult(i, 2) = "Target=" + dgvOperand.Item(5, i).Value.ToString
                    SingleRunResult(i, 3) = "Candela"
                ElseIf aStr = "irr profile" Then
                    SingleRunResult(i, 0) = CalculateIrradianceProfileError( _
                        i, mDefaultWorkingPath + "\!irr_SingleRun.txt")
                    SingleRunResult(i, 1) = GetOperandDescription("Irradiance", i)
                    SingleRunResult(i, 2) = "Target=" + dgvOperand.Item(5, i).Value.ToString
                    SingleRunResult(i, 3) = "Irradiance"
                ElseIf aStr = "flux" Then
                    SingleRunResult(i, 0) = CalculateFluxError( _
                        i, mDefaultWorkingPath + "\!irr_SingleRun.txt")
                    SingleRunResult(i, 1) = GetOperandDescription("Flux", i)
                    SingleRunResult(i, 2) = "Target=" + dgvOperand.Item(5, i).Value.ToString
                    SingleRunResult(i, 3) = "Flux"
                ElseIf aStr = "ciexy" Then
                    SingleRunResult(i, 0) = CalculateCIExyError( _
                        i, mDefaultWorkingPath + "\!ciexy_SingleRun.txt")
                    SingleRunResult(i, 1) = GetOperandDescription("CIE xy", i)
                    SingleRunResult(i, 2) = "Target=" + dgvOperand.Item(5, i).Value.ToString
                    SingleRunResult(i, 3) = "CIE xy"
                ElseIf aStr = "cieu'v'" Then
                    SingleRunResult(i, 0) = CalculateCIEuvError( _
                        i, mDefaultWorkingPath + "\!cieuv_SingleRun.txt")
                    SingleRunResult(i, 1) = GetOperandDescription("CIE u'v'", i)
                    SingleRunResult(i, 2) = "Target=" + dgvOperand.Item(5, i).Value.ToString
                    SingleRunResult(i, 3) = "CIE u'v'"
                End If
            End If
        Next
        ' Log rows are numbered from 1 in operand order, and each error is shown with at most
        ' seven decimal places.
        frmOptimizationLog.ClearLog()
        With frmOptimizationLog.dgvLog
            For i As Integer = 0 To UBound(SingleRunResult, 1)
                .Rows.Add()
                .Item(0, i).Value = i + 1
                .Item(1, i).Value = Format(SingleRunResult(i, 0), "0.#######")
                .Item(2, i).Value = SingleRunResult(i, 1)
                .Item(3, i).Value = SingleRunResult(i, 2)
            Next
        End With

        ' SingleRun is set only after the log grid has been filled.
        SingleRun = True

    End Sub

    ''' <summary>
    ''' Builds the text "Type=... Opt.=... Wgt.=..." from the type label and columns 1 and 2. Column
    ''' 3 is appended as Surface and column 4 as Location when they are not empty. For example,
    ''' Flux, Min, 1 and surface Det give "Type=Flux Opt.=Min Wgt.=1 Surface=Det". If column 3 is
    ''' Nothing, the exception also skips the Location part.
    ''' </summary>
    Private Function GetOperandDescription(ByVal type As String, ByVal ID As Integer) As String
        GetOperandDescription = "Type=" & type & " Opt.=" & dgvOperand.Item(1, ID).Value.ToString & " Wgt.=" & dgvOperand.Item(2, ID).Value.ToString
        Try
            If dgvOperand.Item(3, ID).Value.ToString <> "" Then
                GetOperandDescription = GetOperandDescription & " Surface=" & dgvOperand.Item(3, ID).Value.ToString
            End If
            If dgvOperand.Item(4, ID).Value.ToString <> "" Then
                GetOperandDescription = GetOperandDescription & " Location=" & dgvOperand.Item(4, ID).Value.ToString
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the text of the object grid's current cell as a scheme. Null or empty text does
    ''' nothing.
    ''' </summary>
    Private Sub Popup_ExecuteScheme(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim aStr As String = ""

        If dgvObject.CurrentCell.Value Is Nothing Then Exit Sub
        aStr = dgvObject.CurrentCell.Value.ToString
        If aStr = "" Then Exit Sub

        Dim aItem As ctrlDrawer.cVariableItem

        ' mVariables is refilled from VarPool just before execution, so GetVariableValue returns
        ' the current values while the scheme runs.
        ReDim mVariables(VarPool.Count - 1)
        For i As Integer = 1 To VarPool.Count
            aItem = CType(VarPool.Item(i), ctrlDrawer.cVariableItem)
            mVariables(i - 1) = aItem.Value
        Next

        ' mTP is created on first use. Any exception from creating it or running the scheme is
        ' shown in a message box instead of being propagated.
        Try
            If mTP Is Nothing Then mTP = New clsTPBasicClass.clsTPBasicClass(True, True)
            ExecuteScheme(aStr)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
        End Try

    End Sub

    ''' <summary>
    ''' Inserts one blank operand row at the hovered row, pushing that row down, or at the top when
    ''' no row is hovered. The index is then reset, so the next action needs a fresh hover.
    ''' </summary>
    Private Sub Popup_Insert(ByVal sender As Object, ByVal e As System.EventArgs)

        If mCurrentMouseOnRowID = -1 Then
            dgvOperand.Rows.Insert(0, 1)
        Else
            dgvOperand.Rows.Insert(mCurrentMouseOnRowID, 1)
            mCurrentMouseOnRowID = -1
        End If

    End Sub

    ''' <summary>
    ''' Removes the hovered operand row. Without a hovered row it does nothing.
    ''' </summary>
    Private Sub Popup_Delete(ByVal sender As Object, ByVal e As System.EventArgs)

        If mCurrentMouseOnRowID = -1 Then Exit Sub
        dgvOperand.Rows.RemoveAt(mCurrentMouseOnRowID)
        mCurrentMouseOnRowID = -1

    End Sub

    ''' <summary>
    ''' Row 0 cannot move up. Otherwise the hovered row trades places with the one above it.
    ''' </summary>
    Private Sub Popup_OperandMoveUp(ByVal sender As Object, ByVal e As System.EventArgs)

        If mCurrentMouseOnRowID = -1 Then Exit Sub
        If mCurrentMouseOnRowID = 0 Then Exit Sub

        SwapRow(dgvOperand, mCurrentMouseOnRowID, mCurrentMouseOnRowID - 1)

        mCurrentMouseOnRowID = -1

    End Sub

    ''' <summary>
    ''' The last row cannot move down. Otherwise the hovered row trades places with the one below
    ''' it.
    ''' </summary>
    Private Sub Popup_OperandMoveDown(ByVal sender As Object, ByVal e As System.EventArgs)

        If mCurrentMouseOnRowID = -1 Then Exit Sub
        If mCurrentMouseOnRowID = dgvOperand.RowCount - 1 Then Exit Sub

        SwapRow(dgvOperand, mCurrentMouseOnRowID, mCurrentMouseOnRowID + 1)

        mCurrentMouseOnRowID = -1

    End Sub

    ''' <summary>
    ''' Adds a user-defined variable both as a grid row and as a VarPool item. Grid row k pairs with
    ''' VarPool item k+1. mManualUpdate is False while the row is being filled.
    ''' </summary>
    Private Sub Popup_VariableInsert(ByVal sender As Object, ByVal e As System.EventArgs)

        mManualUpdate = False

        ' With no hovered row, the new row and pool item are both appended at the end.
        If mCurrentMouseOnRowID_variable = -1 Then
            dgvVarList.Rows.Add()
            ' Only the name column (0) and columns 3 to 5 can be edited. Column 1 is blank and
            ' column 2 is fixed to "User-defined". Value starts at 0 and columns 4 and 5 at 1,
            ' matching the pool item's Value, Lowerlimit and Upperlimit.
            dgvVarList.Item(0, dgvVarList.RowCount - 1).ReadOnly = False
            dgvVarList.Item(1, dgvVarList.RowCount - 1).ReadOnly = True
            dgvVarList.Item(1, dgvVarList.RowCount - 1).Value = ""
            dgvVarList.Item(2, dgvVarList.RowCount - 1).ReadOnly = True
            dgvVarList.Item(2, dgvVarList.RowCount - 1).Value = "User-defined"
            dgvVarList.Item(3, dgvVarList.RowCount - 1).ReadOnly = False
            dgvVarList.Item(3, dgvVarList.RowCount - 1).Value = 0
            dgvVarList.Item(4, dgvVarList.RowCount - 1).ReadOnly = False
            dgvVarList.Item(4, dgvVarList.RowCount - 1).Value = 1
            dgvVarList.Item(5, dgvVarList.RowCount - 1).ReadOnly = False
            dgvVarList.Item(5, dgvVarList.RowCount - 1).Value = 1

            Dim aVar As New ctrlDrawer.cVariableItem
            aVar.VariableType = ctrlDrawer.cVariableItem.VariableItem.UserDefinedVariable
            aVar.Value = 0
            aVar.Lowerlimit = 1
            aVar.Upperlimit = 1
            VarPool.Add(aVar)

            mManualUpdate = True
            Exit Sub
        End If

        ' Otherwise the row goes directly below the hovered row r, at grid index r+1.
        dgvVarList.Rows.Insert(mCurrentMouseOnRowID_variable + 1)
        dgvVarList.Item(0, mCurrentMouseOnRowID_variable + 1).ReadOnly = False
        dgvVarList.Item(1, mCurrentMouseOnRowID_variable + 1).ReadOnly = True
        dgvVarList.Item(1, mCurrentMouseOnRowID_variable + 1).Value = ""
        dgvVarList.Item(2, mCurrentMouseOnRowID_variable + 1).ReadOnly = True
        dgvVarList.Item(2, mCurrentMouseOnRowID_variable + 1).Value = "User-defined"
        dgvVarList.Item(3, mCurrentMouseOnRowID_variable + 1).ReadOnly = False
        dgvVarList.Item(3, mCurrentMouseOnRowID_variable + 1).Value = 0
        dgvVarList.Item(4, mCurrentMouseOnRowID_variable + 1).ReadOnly = False
        dgvVarList.Item(4, mCurrentMouseOnRowID_variable + 1).Value = 1
        dgvVarList.Item(5, mCurrentMouseOnRowID_variable + 1).ReadOnly = False
        dgvVarList.Item(5, mCurrentMouseOnRowID_variable + 1).Value = 1

        Dim aVar2 As New ctrlDrawer.cVariableItem
        aVar2.VariableType = ctrlDrawer.cVariableItem.VariableItem.UserDefinedVariable
        aVar2.Value = 0
        aVar2.Lowerlimit = 1
        aVar2.Upperlimit = 1

        ' Adding after pool item r+1 puts the new item at position r+2, which is the partner of
        ' grid row r+1. For example, hovering row 0 gives grid row 1 and pool item 2.
        VarPool.Add(aVar2, After:=mCurrentMouseOnRowID_variable + 1)

        mCurrentMouseOnRowID_variable = -1

        mManualUpdate = True

    End Sub

    ''' <summary>
    ''' Deletes the hovered variable row. If VarPool is already empty, only the grid row is removed
    ''' and the hover index stays set.
    ''' </summary>
    Private Sub Popup_VariableDelete(ByVal sender As Object, ByVal e As System.EventArgs)
        If mCurrentMouseOnRowID_variable = -1 Then Exit Sub
        dgvVarList.Rows.RemoveAt(mCurrentMouseOnRowID_variable)

        If VarPool.Count = 0 Then Exit Sub

        ' The VarPool item is taken from index+1 because VarPool is 1-based while grid rows start
        ' at 0. The grid row is removed first, then the item leaves VarPool, before the drawer on
        ' frmEditor2 is asked to remove it, as VarPool is the drawer's own pool.
        Dim aVar As ctrlDrawer.cVariableItem = CType(VarPool.Item(mCurrentMouseOnRowID_variable + 1), ctrlDrawer.cVariableItem)
        VarPool.Remove(mCurrentMouseOnRowID_variable + 1)
        frmEditor2.CtrlDrawer1.RemoveVariable(aVar.TargetObject, aVar.VariableType, aVar.Description)
        mCurrentMouseOnRowID_variable = -1

    End Sub

    ''' <summary>
    ''' Swaps two rows by inserting a blank row after the larger index, then moving data around it.
    ''' For example, with rows 2 and 3: row 2 is copied into the new row 4, row 3 is copied into row
    ''' 2, and row 3 is removed. The copy of old row 2 then moves up to index 3. mManualUpdate is
    ''' False for the whole rebuild.
    ''' </summary>
    Private Sub SwapRow(ByVal dgv As System.Windows.Forms.DataGridView, ByVal RowID1 As Integer, ByVal RowID2 As Integer)

        mManualUpdate = False

        Dim aMin As Integer = Min(RowID1, RowID2)
        Dim aMax As Integer = Max(RowID1, RowID2)

        dgv.Rows.Insert(aMax + 1, 1)
        Dim aTmp As Object

        For i As Integer = 1 To dgv.ColumnCount

            ' A combo cell's value must be among its Items, so each item list is copied before its
            ' value is set. The lower cell is cleared to Nothing before its item list is replaced.
            If TypeOf (dgv.Item(i - 1, aMin)) Is DataGridViewComboBoxCell Then
                Dim aCell1 As DataGridViewComboBoxCell = CType(dgv.Item(i - 1, aMin), DataGridViewComboBoxCell)
                Dim aCell2 As DataGridViewComboBoxCell = CType(dgv.Item(i - 1, aMax + 1), DataGridViewComboBoxCell)
                Dim aCell3 As DataGridViewComboBoxCell = CType(dgv.Item(i - 1, aMax), DataGridViewComboBoxCell)
                aCell2.Items.Clear()
                For j As Integer = 1 To aCell1.Items.Count
                    aCell2.Items.Add(aCell1.Items.Item(j - 1))
                Next
                aCell2.Value = aCell1.Value
                aTmp = aCell3.Value

                aCell1.Value = Nothing
                aCell1.Items.Clear()
                For j As Integer = 1 To aCell3.Items.Count
                    aCell1.Items.Add(aCell3.Items.Item(j - 1))
                Next

                aCell1.Value = aCell3.Value
            Else

                ' Other cells just have their values copied: the lower row's value goes into the
                ' new row, and the upper row's value goes into the lower row.
                dgv.Item(i - 1, aMax + 1).Value = dgv.Item(i - 1, aMin).Value
                dgv.Item(i - 1, aMin).Value = dgv.Item(i - 1, aMax).Value

            End If

        Next

        ' Removing the original row at aMax shifts the copy up into its place, which completes the
        ' swap.
        dgv.Rows.RemoveAt(aMax)

        mManualUpdate = True

    End Sub

End Class
