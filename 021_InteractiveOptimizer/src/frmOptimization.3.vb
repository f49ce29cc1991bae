' Runs a simplex optimization in which each trial variable set is turned into a model, simulated
' by an external tracer, and scored against the targets in the operand grid. StartOptimization
' checks the grids, copies the variable pool into mVariables, sets per-variable limits and start
' sizes on clsSimplexAlgo and starts it. The optimizer then calls CalErr for every trial and
' reports each simplex step through StartNewTry. CalErr rebuilds the model with CreateModel, runs
' the simulation and spins until SimulationDone or an abort sets a flag. It then sums the weighted
' per-operand errors read from map files and archives those files per operating point. ErrValue
' and OptOperationType gain one column per completed trial, indexed by IteCnt.
Imports clsTPBasicClass.clsTPBasicClass
Imports clsParser.clsParser
Imports ctrlDrawer.cVariableItem
Imports System.Math
Imports MathTool.clsSimplexAlgo
Imports clsCandelaOptimization.clsCandelaOptimization
Imports MathTool.clsMathTool
Imports cTPSQLDB.cTPSQLDB

Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Each failed check shows a message, resets the Start caption and returns before any optimizer
    ''' is created. mTP is replaced on every start, and its EventTriggered handler routes simulation
    ''' completion into SimulationDone.
    ''' </summary>
    Private Sub StartOptimization()
        mTP = New clsTPBasicClass.clsTPBasicClass(True, True)
        AddHandler mTP.EventTriggered, AddressOf Me.SimulationDone

        Dim RowID As Integer

        ' The Check helpers return the offending operand row index, or -1 when there is none. The
        ' four checks run in a fixed order and only the first failure is reported.
        RowID = CheckIrrmapList()
        If RowID > -1 Then
            Dim ModeName As String = ""
            If dgvOperand.Item(3, RowID).Value IsNot Nothing Then ModeName = dgvOperand.Item(3, RowID).Value.ToString
            MsgBox("Irradiance map needs to specify a target surface, " & RowID & " row (" & ModeName & ") is not found.", MsgBoxStyle.OkOnly, "Error")
            btnStart.Text = "Start"
            Exit Sub
        End If

        RowID = CheckCIEuvmapList()
        If RowID > -1 Then
            Dim CIEuvname As String = Convert.ToString(dgvOperand.Item(3, RowID).Value)
            MsgBox("Truecolor map needs to specify a target surface, " & RowID.ToString & " row (" & CIEuvname & ") is not found.", MsgBoxStyle.OkOnly, "Error")
            btnStart.Text = "Start"
            Exit Sub
        End If


        RowID = CheckCIExymapList()
        If RowID > -1 Then
            Dim Ciexyname As String = Convert.ToString(dgvOperand.Item(3, RowID).Value)
            MsgBox("CIExy map needs to specify a target surface, " & RowID.ToString & " row (" & Ciexyname & ") is not found.", MsgBoxStyle.OkOnly, "Error")
            btnStart.Text = "Start"
            Exit Sub
        End If

        RowID = CheckCandelaList()
        If RowID > -1 Then
            Dim PlaneName As String = dgvOperand.Item(3, RowID).Value.ToString
            MsgBox("The specified plane name " & PlaneName & " at row " & RowID.ToString & " cannot be found.", MsgBoxStyle.OkOnly, "Error")
            btnStart.Text = "Start"
            Exit Sub
        End If


        CreateWorkingScheme(False)

        
        Dim VarItem As ctrlDrawer.cVariableItem

        Dim VarNameTemp As ctrlDrawer.cVariableItem
        Dim VarName As ctrlDrawer.cVariableItem

        VarName = Nothing
        VarNameTemp = Nothing

        ' Each user-defined entry is compared only with later entries, so each pair is checked
        ' once. The message takes the name from dgvVarList row idx - 1, the earlier of the two,
        ' which relies on the grid rows following VarPool's 1-based order.
        For idx As Integer = 1 To VarPool.Count
            VarName = VarPool.Item(idx)
            ' Only user-defined entries are compared; a duplicate description stops the
            ' start.
            If VarName.VariableType = VariableItem.UserDefinedVariable Then
                For idx2 As Integer = idx + 1 To VarPool.Count
                    VarNameTemp = VarPool.Item(idx2)
                    If VarNameTemp.VariableType = VariableItem.UserDefinedVariable Then
                        If VarName.Description = VarNameTemp.Description Then
                            MsgBox("Duplicated variable name " & dgvVarList.Item(0, idx - 1).Value.ToString & " found, please check!", MsgBoxStyle.OkOnly, "Error")
                            btnStart.Text = "Start"
                            Exit Sub
                        End If
                    End If
                Next

            End If
        Next

        ' VarPool is 1-based while mVariables and the optimizer's variable indices are 0-based,
        ' hence the idx - 1 in this loop and the next.
        ReDim mVariables(0 To VarPool.Count - 1)
        For idx As Integer = 1 To VarPool.Count

            VarItem = VarPool.Item(idx)

            mVariables(idx - 1) = VarItem.Value
        Next


        ' Row 0 of ErrValue holds the total error and row r + 1 holds operand row r. The second
        ' dimension is the trial index, so IteCnt starts at -1 and the first completed trial
        ' becomes column 0.
        ReDim ErrValue(0 To dgvOperand.RowCount, 0)
        IteCnt = -1

        mRunningOptimization = True
        ' CalErr becomes the optimizer's error function. The completion and step handlers are
        ' attached before Start, so the first trial's step type is already captured.
        mOpt = New MathTool.clsSimplexAlgo(mVariables, AddressOf CalErr)
        mOpt.ErrFuncTol = 0.0001
        AddHandler mOpt.OptimizationDone, AddressOf OptimizationDone
        AddHandler mOpt.TryNewVarList, AddressOf StartNewTry
        For idx As Integer = 1 To VarPool.Count

            VarItem = VarPool.Item(idx)

            ' Limits are offsets around the starting value. Example: value 5 with Upperlimit 2 and
            ' Lowerlimit 1 bounds the variable by 7 above and 4 below.
            mOpt.SetVarLimits(idx - 1, mVariables(idx - 1) + VarItem.Upperlimit, mVariables(idx - 1) - VarItem.Lowerlimit)
            ' The initial simplex size per variable is either one global length or the larger
            ' limit offset times a ratio. Example: offsets 2 and 1 with ratio 0.5 give 1.
            If gInitialSimplexGeneratedByCharacterLength Then
                mOpt.SetVarCharLength(idx - 1, gInitialSimplexCharacterLength)
            Else
                mOpt.SetVarCharLength(idx - 1, Math.Max(VarItem.Upperlimit, VarItem.Lowerlimit) * gInitialSimplexRandomRangeRatio)
            End If


        Next


        ' The log is shown and reset before Start because CalErr writes to it from the first trial
        ' on.
        frmOptimizationLog.Show()
        frmOptimizationLog.ClearLog()
        mAborted = False

        frmOptimizationLog.ResetTrendChart()


        mOpt.Start()

    End Sub

    ''' <summary>
    ''' Records which simplex step produced the upcoming trial so that CalErr can tag the result in
    ''' OptOperationType.
    ''' </summary>
    Private Sub StartNewTry(ByVal act As ActionTypes)
        CurrentSimplexOperationType = act
    End Sub

    ''' <summary>
    ''' Called by the optimizer when it finishes; it restores the Start button so another run can be
    ''' launched.
    ''' </summary>
    Private Sub OptimizationDone(ByVal result As OptimResults)
        btnStart.Enabled = True
        btnStart.Text = "Start"

    End Sub

    ''' <summary>
    ''' Returns the weighted total error for one trial vector, in a fixed order: clear old outputs,
    ''' build the model, run the simulation, wait, score, archive. A failure while building the
    ''' model returns 1e20 so the point scores as very bad. An abort returns 0 without recording a
    ''' column.
    ''' </summary>
    Private Function CalErr(ByVal varlist() As Double) As Double

        Dim TotalErr As Double
        TotalErr = 0

        ' Removing the completion marker first means a marker found later can only have been
        ' written by this run's simulation.
        If My.Computer.FileSystem.FileExists(mDefaultWorkingPath & "\!done!.ssd") Then
            My.Computer.FileSystem.DeleteFile(mDefaultWorkingPath & "\!done!.ssd")
        End If

        'Clear previous map txt file (when a new try start)


        If mIrrmaplist IsNot Nothing Then
            ' Old map text and bitmap files are removed so that a simulation which writes no map
            ' cannot leave the previous trial's file to be scored.
            For idx2 As Integer = 0 To UBound(mIrrmaplist)
                Dim fname As String = mDefaultWorkingPath & "\!irr_" & mIrrmaplist(idx2)
                ' The same "/" to "+" mapping is applied wherever a map file name is built, for
                ' deleting, reading and copying, so all of them must stay consistent.
                fname = fname.Replace("/", "+")
                For Each f As String In {fname & ".txt", fname & ".bmp"} : If My.Computer.FileSystem.FileExists(f) Then My.Computer.FileSystem.DeleteFile(f)
                Next
            Next

        End If

        ' The same clean-up runs for candela, CIE xy and CIE u'v' outputs; each list is skipped
        ' while it is Nothing.
        If mCandelalist IsNot Nothing Then

            For idx2 As Integer = 0 To UBound(mCandelalist)
                Dim fname As String = mDefaultWorkingPath & "\!candela_" & mCandelalist(idx2)
                fname = fname.Replace("/", "+")
                For Each f As String In {fname & ".txt", fname & ".bmp"} : If My.Computer.FileSystem.FileExists(f) Then My.Computer.FileSystem.DeleteFile(f)
                Next
            Next

        End If

        If mCIExymaplist IsNot Nothing Then
            For idx2 As Integer = 0 To UBound(mCIExymaplist)
                Dim fname As String = mDefaultWorkingPath & "\!ciexy_" & mCIExymaplist(idx2)
                fname = fname.Replace("/", "+")
                For Each f As String In {fname & ".txt", fname & ".bmp"} : If My.Computer.FileSystem.FileExists(f) Then My.Computer.FileSystem.DeleteFile(f)
                Next
            Next

        End If

        If mCIEuvmaplist IsNot Nothing Then
            For idx2 As Integer = 0 To UBound(mCIEuvmaplist)
                Dim fname As String = mDefaultWorkingPath & "\!cieuv_" & mCIEuvmaplist(idx2)
                fname = fname.Replace("/", "+")
                For Each f As String In {fname & ".txt", fname & ".bmp"} : If My.Computer.FileSystem.FileExists(f) Then My.Computer.FileSystem.DeleteFile(f)
                Next
            Next

        End If

        Dim OperatingPtID As Integer
        ' LogStart returns the operating-point ID that names the archived copies below; each
        ' LogStart is closed by a LogEnd on every path except abort.
        OperatingPtID = frmOptimizationLog.LogStart(varlist)
        Try

            CreateModel(varlist)
        Catch ex As Exception
            ' The failure path still closes the log entry before returning the penalty.
            TotalErr = 1.0E+20
            frmOptimizationLog.LogEnd(TotalErr)
            Return TotalErr
        End Try


        ' This flag is cleared before the run; SimulationDone sets it when mTP raises its event.
        mSingleTraceDone = False

        Dim WorkingPath As String
        WorkingPath = mDefaultWorkingPath & "\!workingscheme!.scm"
        ' Replace with Start 1 and no count limit doubles every backslash. Example:
        ' a\b\!workingscheme!.scm becomes a\\b\\!workingscheme!.scm before it reaches LoadScheme.
        WorkingPath = Replace(WorkingPath, "\", "\\", 1, Compare:=vbBinaryCompare)
        mTP.LoadScheme(WorkingPath)
        mTP.SendCommand("(RunSim)")


        ' mTP is asked to raise its event based on the marker file; that event reaches
        ' SimulationDone and ends the wait below.
        mTP.RaiseEventByCheckFile(mDefaultWorkingPath & "\!done!.ssd")

        ' DoEvents keeps the form responsive while waiting, which also lets other UI handlers run
        ' and set mAborted. CalErr does not return until one of the two flags is set.
        Do Until mSingleTraceDone Or mAborted
            Application.DoEvents()
        Loop

        ' An aborted trial leaves IteCnt, ErrValue and OptOperationType untouched.
        If mAborted Then Return 0

        IteCnt += 1

        ' ReDim Preserve can only resize the last dimension, which is why the trial index is the
        ' second dimension of ErrValue.
        ReDim Preserve ErrValue(0 To dgvOperand.RowCount, 0 To IteCnt)
        ReDim Preserve OptOperationType(0 To IteCnt)
        ' Codes 1 to 5 record the step type; any other action leaves the new slot at 0.
        Select Case CurrentSimplexOperationType
            Case ActionTypes.InitialSimplex
                OptOperationType(IteCnt) = 1
            Case ActionTypes.Reflection
                OptOperationType(IteCnt) = 2
            Case ActionTypes.Expansion
                OptOperationType(IteCnt) = 3
            Case ActionTypes.Contraction
                OptOperationType(IteCnt) = 4
            Case ActionTypes.MultipleContraction
                OptOperationType(IteCnt) = 5
        End Select

        ' Column 0 holds the operand type, compared case-insensitively. Rows with an empty type
        ' are skipped, and an unknown type adds its slot's default 0 to the total. Each calculator
        ' takes the row index and reads its weight, target name and target data from that row.
        For idx As Integer = 0 To dgvOperand.RowCount - 1
            If dgvOperand.Item(0, idx).Value IsNot Nothing Then
                Select Case LCase(dgvOperand.Item(0, idx).Value.ToString)
                    Case "can profile"
                        ErrValue(idx + 1, IteCnt) = CalculateCandelaProfileError(idx)

                    Case "irr profile"


                        ErrValue(idx + 1, IteCnt) = CalculateIrradianceProfileError(idx)


                    Case "flux"

                        ErrValue(idx + 1, IteCnt) = CalculateFluxError(idx, "")

                    Case "ciexy"

                        ErrValue(idx + 1, IteCnt) = CalculateCIExyError(idx, "")


                    Case "cieu'v'"

                        ErrValue(idx + 1, IteCnt) = CalculateCIEuvError(idx, "")

                End Select
                TotalErr += ErrValue(idx + 1, IteCnt)
            End If

        Next
        ' Example: two operands scoring 0.3 and 0.2 give ErrValue(0, n) = 0.5.
        ErrValue(0, IteCnt) = TotalErr

        frmOptimizationLog.UpdateTrendChart()

        ' Each candela map from this trial is copied to mSavePath as prefix_Candela_name_ID in
        ' text and bitmap form. Existing copies are deleted first because CopyFile without
        ' overwrite throws when the target exists.
        If mCandelalist IsNot Nothing Then
            For idx As Integer = 0 To UBound(mCandelalist)
                Dim fname As String = mDefaultWorkingPath & "\!candela_" & mCandelalist(idx) & ".txt"
                fname = fname.Replace("/", "+")

                Dim fname_copy As String = mSavePath & "\" & mPrefix & "_Candela_" & mCandelalist(idx) & "_" & OperatingPtID.ToString
                fname_copy = fname_copy.Replace("/", "+")

                If My.Computer.FileSystem.FileExists(fname_copy & ".txt") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".txt")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".txt")

                If My.Computer.FileSystem.FileExists(fname_copy & ".bmp") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".bmp")
                fname = fname.Replace(".txt", ".bmp")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".bmp")

            Next

        End If
        ' Irradiance, CIE xy and CIE u'v' maps are archived the same way, with the tags irr, ciexy
        ' and cieuv in the copy name.
        If mIrrmaplist IsNot Nothing Then
            For idx As Integer = 0 To UBound(mIrrmaplist)
                Dim fname As String = mDefaultWorkingPath & "\!irr_" & mIrrmaplist(idx) & ".txt"
                fname = fname.Replace("/", "+")
                Dim fname_copy As String = mSavePath & "\" & mPrefix & "_irr_" & mIrrmaplist(idx) & "_" & OperatingPtID.ToString
                fname_copy = fname_copy.Replace("/", "+")

                If My.Computer.FileSystem.FileExists(fname_copy & ".txt") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".txt")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".txt")

                If My.Computer.FileSystem.FileExists(fname_copy & ".bmp") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".bmp")
                fname = fname.Replace(".txt", ".bmp")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".bmp")

            Next

        End If

        If mCIExymaplist IsNot Nothing Then

            For idx As Integer = 0 To UBound(mCIExymaplist)
                Dim fname As String = mDefaultWorkingPath & "\!ciexy_" & mCIExymaplist(idx) & ".txt"
                fname = fname.Replace("/", "+")
                Dim fname_copy As String = mSavePath & "\" & mPrefix & "_ciexy_" & mCIExymaplist(idx) & "_" & OperatingPtID.ToString
                fname_copy = fname_copy.Replace("/", "+")

                If My.Computer.FileSystem.FileExists(fname_copy & ".txt") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".txt")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".txt")

                If My.Computer.FileSystem.FileExists(fname_copy & ".bmp") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".bmp")
                fname = fname.Replace(".txt", ".bmp")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".bmp")


            Next

        End If

        If mCIEuvmaplist IsNot Nothing Then
            For idx As Integer = 0 To UBound(mCIEuvmaplist)
                Dim fname As String = mDefaultWorkingPath & "\!cieuv_" & mCIEuvmaplist(idx) & ".txt"
                fname = fname.Replace("/", "+")
                Dim fname_copy As String = mSavePath & "\" & mPrefix & "_cieuv_" & mCIEuvmaplist(idx) & "_" & OperatingPtID.ToString
                fname_copy = fname_copy.Replace("/", "+")

                If My.Computer.FileSystem.FileExists(fname_copy & ".txt") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".txt")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".txt")

                If My.Computer.FileSystem.FileExists(fname_copy & ".bmp") Then My.Computer.FileSystem.DeleteFile(fname_copy & ".bmp")
                fname = fname.Replace(".txt", ".bmp")
                My.Computer.FileSystem.CopyFile(fname, fname_copy & ".bmp")


            Next

        End If

      
        ' The total is logged with the same operating point and returned as the objective value
        ' for varlist.
        frmOptimizationLog.LogEnd(TotalErr)

        Return TotalErr
    End Function

    ''' <summary>
    ''' Loads the simulated candela file, builds the target table from the row's column 5 text, and
    ''' returns the column 2 weight times the normalized max-value single-slice difference. The
    ''' lookup loop leaves candelaID at the first entry of mCandelalist equal to the row's target
    ''' name. A non-empty FileName replaces the default working-path file.
    ''' </summary>
    Private Function CalculateCandelaProfileError(ByVal RowID As Integer, Optional ByVal FileName As String = "") As Double

        Dim tmpStr As String
        Dim candelaID As Integer = Nothing

        Dim TargetName As String
        TargetName = ""
        If dgvOperand.Item(3, RowID).Value IsNot Nothing Then
            TargetName = dgvOperand.Item(3, RowID).Value.ToString
        End If

        For candelaID = 0 To mCandelalist.Length - 1
            If mCandelalist(candelaID) = TargetName Then
                Exit For
            End If

        Next

        If FileName = "" Then tmpStr = (mDefaultWorkingPath & "\!candela_" & mCandelalist(candelaID) & ".txt") Else tmpStr = FileName
        ' The "/" to "+" substitution also applies to a caller-supplied FileName.
        tmpStr = tmpStr.Replace("/", "+")
        Dim Candelamap As clsCandelaOptimization.clsCandelaOptimization = New clsCandelaOptimization.clsCandelaOptimization
        Candelamap.ImportTPCandelaFile(tmpStr, 19, 6)

        Dim TargetThetaList() As Double = Nothing
        Dim TargetPhiList() As Double = Nothing

        Dim TargetCandelaArray(,) As Double = Nothing


        ' StringToArray fills the theta list, the phi list and a candela array indexed [phi,
        ' theta].
        StringToArray(dgvOperand.Item(5, RowID).Value.ToString, TargetThetaList, TargetPhiList, TargetCandelaArray)

        ' Theta is the first index here, the layout passed to Set_ThetaPhiTable_Target; the loop
        ' below transposes into it.
        Dim TargetCandelaTP(,) As Double = New Double(UBound(TargetThetaList), UBound(TargetPhiList)) {}



        ' Two phi slices are used as they are, and a single slice is first expanded by
        ' ConvertThetaInt2ThetaPhiInt. Any other count falls through to Return Nothing, which is 0
        ' for Double, so the operand adds no error.
        If TargetPhiList.Length = 2 Then
            For idx As Integer = 0 To UBound(TargetThetaList)
                For idx2 As Integer = 0 To UBound(TargetPhiList)
                    TargetCandelaTP(idx, idx2) = TargetCandelaArray(idx2, idx)
                Next
            Next

            Candelamap.Set_ThetaPhiTable_Target(TargetThetaList, TargetPhiList, TargetCandelaTP, 19, 6)
            Dim Err As Double = Double.Parse(dgvOperand.Item(2, RowID).Value.ToString) * Candelamap.GetErrorValue(clsCandelaOptimization.ErrorTypes.Normalized_MaxValue_SingleSlice_Difference)


            Candelamap = Nothing

            Return Err
        ElseIf TargetPhiList.Length = 1 Then
            Dim targetPhiList2 As Double() = Nothing
            Dim targetThetaList2 As Double() = Nothing
            Dim targetCandelaTP2 As Double(,) = Nothing
            Dim targetCandelaArray2() As Double
            ' UBound(TargetCandelaArray, 2) is the theta dimension, so row 0 of the [phi, theta]
            ' array becomes one flat list of candela values per theta.
            ReDim targetCandelaArray2(UBound(TargetCandelaArray, 2))

            For idx As Integer = 0 To UBound(TargetCandelaArray, 2)

                targetCandelaArray2(idx) = TargetCandelaArray(0, idx)
            Next

            ConvertThetaInt2ThetaPhiInt(TargetPhiList(0), TargetThetaList, targetCandelaArray2, targetThetaList2, targetPhiList2, targetCandelaTP2, 10)

            Candelamap.Set_ThetaPhiTable_Target(targetThetaList2, targetPhiList2, targetCandelaTP2, 19, 6)
            Dim Err As Double = Double.Parse(dgvOperand.Item(2, RowID).Value.ToString) * Candelamap.GetErrorValue(clsCandelaOptimization.ErrorTypes.Normalized_MaxValue_SingleSlice_Difference)


            Candelamap = Nothing
            Return Err

        End If

        Return Nothing
    End Function

 
    ''' <summary>
    ''' Opens the irradiance map, places one target cut described by the row's column 5 text,
    ''' compares in MaxValue mode and returns the column 2 weight times the map's ErrValue.
    ''' </summary>
    Private Function CalculateIrradianceProfileError(ByVal RowID As Integer, Optional ByVal FileName As String = "") As Double
        Dim irrmapID As Integer
        Dim tmpStr As String, tmpStr2 As String

        Dim TargetName As String = ""
        If dgvOperand.Item(3, RowID).Value IsNot Nothing Then TargetName = dgvOperand.Item(3, RowID).Value.ToString

        For irrmapID = 0 To mIrrmaplist.Length - 1
            If mIrrmaplist(irrmapID) = TargetName Then
                Exit For
            End If
        Next

        If FileName = "" Then tmpStr = (mDefaultWorkingPath & "\!irr_" & mIrrmaplist(irrmapID) & ".txt") Else tmpStr = FileName
        tmpStr = tmpStr.Replace("/", "+")

        Dim irrmap As mapcalculate.clsMapcalculate = New mapcalculate.clsMapcalculate(tmpStr)

        Dim ProfileX As Double
        Dim ProfileY As Double
        Dim targetY() As Double = Nothing
        Dim targetZ() As Double = Nothing

        tmpStr2 = ""
        ' This overload yields the cut position (ProfileX, ProfileY), its direction as text, and
        ' the target positions and values along the cut.
        StringToArray(dgvOperand.Item(5, RowID).Value.ToString, ProfileX, ProfileY, tmpStr2, targetY, targetZ)

        irrmap.ClearTargetProfiles()

        Dim tmpProfile As mapcalculate.Profile

        tmpProfile = New mapcalculate.Profile
        ' The target editor works in map-centred units (-0.5..0.5 of the map); the map takes its
        ' own coordinates for the cross and 0..1 ratios along the cut.
        tmpProfile.X = irrmap.LeftTopCorner.X + (ProfileX + 0.5) * irrmap.MapWidth
        ' Worked numbers: ProfileX 0 with MapWidth 10 puts X at LeftTopCorner.X + 5. ProfileY 0.5
        ' gives the top edge, and ProfileY -0.5 gives the top minus MapHeight.
        tmpProfile.Y = irrmap.LeftTopCorner.Y - (0.5 - ProfileY) * irrmap.MapHeight
        ' "h" in either case selects a horizontal cut; every other value, including an empty one,
        ' gives a vertical cut.
        If LCase(tmpStr2) = "h" Then
            tmpProfile.View = mapcalculate.ViewModes.Horizontal
        Else
            tmpProfile.View = mapcalculate.ViewModes.Vertical
        End If

        tmpProfile.ratioXY = targetY.Select(Function(v) v + 0.5).ToArray()
        tmpProfile.mZ = targetZ
        irrmap.CompareMode = mapcalculate.ProfileCompareModes.MaxValue
        irrmap.AddTargetProfiles(tmpProfile)

        irrmap.ProfilesCompare()

        Dim Err As Double
        Err = Double.Parse(dgvOperand.Item(2, RowID).Value.ToString) * irrmap.ErrValue

        irrmap = Nothing
        Return Err
    End Function

    Private Sub PassLogToFrmLog(ByVal err As Double, ByVal varlist() As Double)
        frmOptimizationLog.AddLog(err, varlist)
    End Sub

    ''' <summary>
    ''' Handler for mTP's event; it ignores both arguments and only sets the flag that releases
    ''' CalErr's wait loop.
    ''' </summary>
    Private Sub SimulationDone(ByVal Waitingtime As Single, ByVal MSG As String)
        mSingleTraceDone = True
    End Sub

    ''' <summary>
    ''' Pushes one variable vector into the drawing control, then rebuilds each enabled object in
    ''' the tracer. Row 0 of dgvObject is special: only its column 7 scheme runs, before any object
    ''' is built. Scheme errors are shown and swallowed, while errors from building objects
    ''' propagate to CalErr.
    ''' </summary>
    Public Sub CreateModel(ByVal varlist() As Double)


        ' Clone keeps mVariables separate from the array object the caller passed in.
        mVariables = varlist.Clone

        Dim VarItem As ctrlDrawer.cVariableItem

        For idx As Integer = 1 To VarPool.Count

            VarItem = VarPool.Item(idx)

            ' varlist(idx - 1) pairs with VarPool.Item(idx), the same mapping StartOptimization
            ' uses.
            frmEditor2.CtrlDrawer1.SetValue(VarItem.TargetObject, VarItem.VariableType, varlist(idx - 1), "")

        Next

        If dgvObject.Item(7, 0).Value <> "" Then
            Dim SchemeFileName As String
            SchemeFileName = dgvObject.Item(7, 0).Value.ToString
            Try
                Me.ExecuteScheme(SchemeFileName)
            Catch ex As Exception
                MsgBox("Error occured when running scheme, please check", MsgBoxStyle.OkOnly, "Error")

            End Try

        End If

        Dim Name As String = ""
        Dim objectNumber As Integer = 0
        ' idx starts at 2 and every access uses idx - 1, so grid rows 1 to RowCount - 1 are
        ' visited and row 0 is skipped. Column 0 is the enable flag, 1 the object number, 5 the
        ' kind, 6 its parameter text and 2 the name passed to the generator.
        For idx As Integer = 2 To dgvObject.RowCount


            If dgvObject.Item(0, idx - 1).Value Then

                objectNumber = dgvObject.Item(1, idx - 1).Value

                Name = ""
                If dgvObject.Item(5, idx - 1).Value = "Extrusion" Then
                    Name = frmEditor2.CtrlDrawer1.GenerateExtrudeObjectInTP(objectNumber, dgvObject.Item(6, idx - 1).Value, dgvObject.Item(2, idx - 1).Value.ToString)
                    
                ElseIf dgvObject.Item(5, idx - 1).Value = "RadialSymmetry" Then
                    Name = frmEditor2.CtrlDrawer1.GenerateObjectInTP(objectNumber, dgvObject.Item(2, idx - 1).Value.ToString, dgvObject.Item(6, idx - 1).Value)
                    
                ElseIf dgvObject.Item(5, idx - 1).Value = "Biaxial" Then
                    ' The segment count is the column 6 text from character 8 to the end. Example:
                    ' a 9-character text whose last two characters are "12" gives 12.
                    Dim seg As Integer = Integer.Parse(Mid(dgvObject.Item(6, idx - 1).Value.ToString, 8))
                    Name = frmEditor2.CtrlDrawer1.GenerateBiaxialObjectInTP(objectNumber, seg, dgvObject.Item(2, idx - 1).Value.ToString)

                ElseIf dgvObject.Item(5, idx - 1).Value = "Revolve" Then
                    Dim idx2 As Integer = InStr(dgvObject.Item(6, idx - 1).Value.ToString, "@")
                    If idx2 > 0 Then
                        Try
                            ' This reads from character 8 up to just before the "@". Example: with
                            ' "@" at position 10, characters 8 and 9 are read. A parse failure
                            ' here is rethrown, and CalErr turns it into the 1e20 penalty.
                            Dim seg As Integer = Integer.Parse(Mid(dgvObject.Item(6, idx - 1).Value.ToString, 8, idx2 - 8))
                            Name = frmEditor2.CtrlDrawer1.GenerateRevolveObjectInTP(objectNumber, seg, dgvObject.Item(2, idx - 1).Value.ToString)

                        Catch ex As Exception
                            Throw
                        End Try

                        
                    End If
                    
                End If


                ' A material is applied only when both columns 3 and 4 are filled, and a separate
                ' clsTPBasicClass instance sends the command.
                If dgvObject.Item(3, idx - 1).Value <> "" And dgvObject.Item(4, idx - 1).Value <> "" Then
                    Dim TP As clsTPBasicClass.clsTPBasicClass = New clsTPBasicClass.clsTPBasicClass(True, True)
                    Dim CMD As String = ""

                    CMD = "(property:apply-material (entity:get-by-name /" & Name & "/) /" & dgvObject.Item(3, idx - 1).Value.ToString & "/ /" & dgvObject.Item(4, idx - 1).Value.ToString & "/)"
                    ' "/" stands in for the double quote, so the name and material values arrive
                    ' quoted; any "/" inside those values is turned into a quote as well.
                    CMD = CMD.Replace("/", Chr(34))
                    TP.SendCommand(CMD)

                End If

                ' Each object's own column 7 scheme runs after that object is built and its
                ' material applied.
                If dgvObject.Item(7, idx - 1).Value <> "" Then
                    Dim SchemeFileName As String
                    SchemeFileName = dgvObject.Item(7, idx - 1).Value.ToString
                    Try
                        Me.ExecuteScheme(SchemeFileName)
                    Catch ex As Exception
                        MsgBox("Error occured when running scheme, please check", MsgBoxStyle.OkOnly, "Error")

                    End Try

                End If

            End If

        Next
        ' After all objects are built, the view is zoomed out by half and then fitted to all
        ' entities.
        mTP.SendCommand("(view:zoom-by-factor 0.5)")
        mTP.SendCommand("(view:zoom-all)")


    End Sub


End Class
