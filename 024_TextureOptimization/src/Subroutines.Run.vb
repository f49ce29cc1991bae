Imports System.Math
Imports MathTool

''' <summary>
''' The optimisation run: reading the settings, driving the SollaTor copies, the error of a
''' result, the run log and the .map files of each iteration.
''' </summary>
Partial Module Subroutines
    Private Const LogHeader As String = "Iteration" & vbTab & "Error" & vbTab & "TotalFlux" & vbTab & "ResultFile"

    ''' <summary>
    ''' Collects the run settings from frmPanel, frmTexture and frmTarget into Declarations and
    ''' sizes the run arrays. Returns -1, after telling the user why, when a setting is unusable.
    ''' </summary>
    Public Function VarifyParameters() As Integer
        Dim nx, ny, i, j As Integer
        Try
            With frmPanel
                SYSModelName = .txtModelName.Text
                SYSObservePlaneName = .txtObservePlane.Text
                SYSShowReptile = .chkShowReptile.Checked
                SYSResultFolderName = .txtResultFolder.Text
                SYSFilePrefix = .txtFilePrefix.Text
                SYSTextureFileName = .txtTextureFileName.Text
                SYSInitDensityMode = If(.rbInitFixed.Checked, InitDensityTypes.Fixed, InitDensityTypes.Table)
                SYSInitDensity = CDbl(.txtInitDensity.Text)
                SYSMaxDensity = CDbl(.txtMaxDensity.Text)
                MaxIteCnt = CInt(.txtMaxIteCnt.Text)
                TargetErr = CDbl(.txtTargetErr.Text)
                MaxAllowedNotBetterIteNum = CInt(.txtMaxNotBetter.Text)
            End With
            With frmTexture
                SYSTextureSizeX = CDbl(.txtSizeX.Text)
                SYSTextureSizeY = CDbl(.txtSizeY.Text)
                SYSTextureYReverse = .chkYReverse.Checked
                SYSTextureXReverse = .chkXReverse.Checked
                SYSSmoothingType = CType(Max(0, .cboSmooth.SelectedIndex), SmoothingTypes)
                SYSSmartDotVariation = .chkSmartDot.Checked
                If SYSSmartDotVariation Then
                    SYSSmartDotHiValue = CDbl(.txtHiSV.Text)
                    SYSSmartDotLoValue = CDbl(.txtLoSV.Text)
                    SYSSmartDotSecondaryVariable = CType(Max(0, .cboSecondaryVariable.SelectedIndex), SecondaryVariableTypes)
                End If
                SYSTF_TextureFileName = .txtTextureFileName.Text
                nx = .dgvDensityMap.ColumnCount
                ny = .dgvDensityMap.RowCount
                SYSMapGrid = New Point(nx, ny)
                ReDim arrDensityCellWidth(nx - 1)
                ReDim arrDensityCellHeight(ny - 1)
                ReDim arrDensity(nx - 1, ny - 1)
                For i = 0 To nx - 1
                    arrDensityCellWidth(i) = CDbl(.dgvDensityMap.GetColumnHeaderString(i))
                Next
                For j = 0 To ny - 1
                    arrDensityCellHeight(j) = CDbl(.dgvDensityMap.GetRowHeaderString(j))
                Next
                For i = 0 To nx - 1
                    For j = 0 To ny - 1
                        arrDensity(i, j) = If(SYSInitDensityMode = InitDensityTypes.Fixed, SYSInitDensity, .dgvDensityMap(i, j))
                    Next
                Next
            End With
            With frmTarget
                SYSTargetMapType = If(.rbnFlux.Checked, TargetMapTypes.Irrandiance, TargetMapTypes.Uniformity)
                SYSOptimizeTargetFlux = .chkTargetTotalFlux.Checked
                SYSTargetFluxObtainedBy1stIteration = .rb1stTotalFlux.Checked
                If SYSOptimizeTargetFlux Then
                    SYSFluxRatio = CDbl(.txtFluxRatio.Text)
                    If Not SYSTargetFluxObtainedBy1stIteration Then SYSTargetFlux = CDbl(.txtTargetFlux.Text)
                End If
                SYSUsingWeight = .chkUsingWeight.Checked
                If .dgvTarget.ColumnCount <> nx OrElse .dgvTarget.RowCount <> ny Then
                    MsgBox("The target map must have as many cells as the density map (" & nx & " x " & ny & ").", MsgBoxStyle.OkOnly, "Error")
                    Return -1
                End If
                Dim unused(,) As Integer = .ctrlUnused.GetArrayData()
                ReDim arrTarget(nx - 1, ny - 1)
                ReDim arrTargetWeight(nx - 1, ny - 1)
                ReDim arrTargetUnused(nx - 1, ny - 1)
                For i = 0 To nx - 1
                    For j = 0 To ny - 1
                        arrTarget(i, j) = .dgvTarget(i, j)
                        arrTargetWeight(i, j) = If(SYSUsingWeight, .dgvWeight(i, j), 1.0)
                        If i <= UBound(unused, 1) AndAlso j <= UBound(unused, 2) Then arrTargetUnused(i, j) = unused(i, j) <> 0
                    Next
                Next
            End With
        Catch ex As Exception
            MsgBox("Invalid setting: " & ex.Message, MsgBoxStyle.OkOnly, "Error")
            Return -1
        End Try

        Dim msg As String = ""
        If Not My.Computer.FileSystem.FileExists(SYSModelName) Then msg = "The SollaTor model file does not exist."
        If SYSObservePlaneName = "" Then msg = "No observation plane is given."
        If Not My.Computer.FileSystem.DirectoryExists(SYSResultFolderName) Then msg = "The result folder does not exist."
        If SYSFilePrefix = "" Then msg = "No file prefix is given."
        If SYSTextureFileName = "" Then msg = "No texture file is given."
        If SYSMaxDensity <= 0 Then msg = "The maximum density must be positive."
        If MaxIteCnt < 1 Then msg = "At least one iteration is needed."
        If frmTexture.cboAlgoType.SelectedIndex = 1 AndAlso frmTexture.dgvVar.RowCount = 0 Then msg = "Load the variables of the density equation first."
        If msg <> "" Then
            MsgBox(msg, MsgBoxStyle.OkOnly, "Error")
            Return -1
        End If

        ' One host copy at least; the copies exist before the run, so Stop can always reach them.
        If TPCopyNum < 1 Then TPCopyNum = 1
        If TP Is Nothing Then ReDim TP(TPCopyNum - 1) Else ReDim Preserve TP(TPCopyNum - 1)
        For i = 0 To TPCopyNum - 1
            If TP(i) Is Nothing Then TP(i) = New clsTPBasicClass.clsTPBasicClass(False, False)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Asks before results of an earlier run with the same folder and prefix are overwritten;
    ''' throws when the user declines.
    ''' </summary>
    Public Sub CheckExistResultantFiles()
        If My.Computer.FileSystem.FileExists(LogFileName()) OrElse My.Computer.FileSystem.FileExists(GetSavedResultFileName(0) & ".map") Then
            If MsgBox("Result files with the prefix """ & SYSFilePrefix & """ already exist in " & SYSResultFolderName & ". Overwrite them?", MsgBoxStyle.YesNo, "Caution") = MsgBoxResult.No Then
                Throw New Exception("Result files exist")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The cell-partitioned optimisation: each trial runs the host on the current density map,
    ''' then every used cell's density is scaled by its target over its result. Returns -1 when the
    ''' run fails.
    ''' </summary>
    Public Function OptimizationProcess() As Integer
        Try
            PrepareRun()
            Do
                Dim err As Double = EvalDensity()
                If Aborted Then Exit Do
                If err <= TargetErr OrElse IteCnt >= MaxIteCnt Then Exit Do
                If MaxAllowedNotBetterIteNum > 0 AndAlso NotBetterIteNum >= MaxAllowedNotBetterIteNum Then Exit Do
                NextDensity()
            Loop
        Catch ex As Exception
            FinishRun()
            MsgBox("Optimization failed: " & ex.Message, MsgBoxStyle.OkOnly, "Error")
            Return -1
        End Try
        FinishRun()
        Return 0
    End Function

    ''' <summary>
    ''' The downhill simplex over the variables of the density equation (frmTexture dgvVar: name,
    ''' initial value, lower and upper bound, characteristic length, weight); each evaluation is
    ''' one trial of modEvalParametrizedDensity.Eval.
    ''' </summary>
    Public Sub RunSimplexAlgo()
        Dim n As Integer = frmTexture.dgvVar.RowCount
        Dim initVars(n - 1) As Double
        Try
            For i As Integer = 0 To n - 1
                initVars(i) = CDbl(frmTexture.dgvVar(1, i).Value)
            Next
            mSimplexAlgo = New clsSimplexAlgo(initVars, AddressOf Eval)
            For i As Integer = 0 To n - 1
                With frmTexture
                    mSimplexAlgo.SetVarLimits(i, CDbl(.dgvVar(3, i).Value), CDbl(.dgvVar(2, i).Value))
                    mSimplexAlgo.SetVarCharLength(i, CDbl(.dgvVar(4, i).Value))
                    mSimplexAlgo.SetVarWeight(i, CDbl(.dgvVar(5, i).Value))
                End With
            Next
            mSimplexAlgo.MaxIteNum = MaxIteCnt
            mSimplexAlgo.ErrFuncTol = TargetErr
            AddHandler mSimplexAlgo.SingleEvaluationDone, AddressOf SimplexSingleEvaluationDone
            PrepareRun()
            mSimplexAlgo.Start()
        Catch ex As Exception
            MsgBox("Optimization failed: " & ex.Message, MsgBoxStyle.OkOnly, "Error")
        End Try
        FinishRun()
    End Sub

    ''' <summary>
    ''' Resets the run state, writes the RunOP scheme for each host copy and loads it, hooks the
    ''' completion event, starts a new log and the status timer.
    ''' </summary>
    Private Sub PrepareRun()
        Aborted = False
        IteCnt = 0
        BestSoFar = 1.0E+20
        BestSoFarID = 0
        NotBetterIteNum = 0
        arrErr = Nothing
        arrTotalFlux = Nothing
        arrSavedFileName = Nothing
        ReDim TPSchemeFileName(TPCopyNum - 1)
        ReDim TPTextFileName(TPCopyNum - 1)
        ReDim TPMapFileName(TPCopyNum - 1)
        For n As Integer = 0 To TPCopyNum - 1
            ' The results sit next to TempTextFileName and TempMapFileName, which they are renamed to.
            TPSchemeFileName(n) = WorkingPath + "\RunOP" & n & ".scm"
            TPTextFileName(n) = WorkingPath + "\TPResult" & n & ".txt"
            TPMapFileName(n) = WorkingPath + "\TPResult" & n & ".bmp"
            ' The text map is saved last: the loop waits for that file.
            My.Computer.FileSystem.WriteAllText(TPSchemeFileName(n),
                "(define RunOP (lambda ()" & vbLf &
                "  (file:open " & SchemeString(SYSModelName) & ")" & vbLf &
                "  (raytrace:all-sources)" & vbLf &
                "  (edit:clear-selection)" & vbLf &
                "  (edit:select (entity:get-by-name " & SchemeString(SYSObservePlaneName) & "))" & vbLf &
                "  (analysis:irradiance)" & vbLf &
                "  (analysis:irradiance-save " & SchemeString(TPMapFileName(n)) & ")" & vbLf &
                "  (analysis:irradiance-save " & SchemeString(TPTextFileName(n)) & ")" & vbLf &
                "  (analysis:irradiance-close)))" & vbLf, False)
            If frmSystemSetup.chkSpecificSollaTor.Checked AndAlso frmSystemSetup.txtSollaTorPath.Text <> "" Then
                TP(n).SollaTorFilePath = frmSystemSetup.txtSollaTorPath.Text
                If Not clsTPBasicClass.clsTPBasicClass.IsSimulatorExist() Then
                    TP(n).LaunchSollaTor(frmSystemSetup.txtSollaTorPath.Text)
                    Wait(5)
                End If
            End If
            RemoveHandler TP(n).EventTriggered, AddressOf TPEventTriggered
            AddHandler TP(n).EventTriggered, AddressOf TPEventTriggered
            TP(n).UnlockSollaTor()
            TP(n).LoadScheme(TPSchemeFileName(n))
        Next
        My.Computer.FileSystem.WriteAllText(LogFileName(), LogHeader & vbCrLf, False)
        StartTime = My.Computer.Clock.TickCount
        LastDoneTime = StartTime
        OptimizationIsRunning = True
        frmStatus.Button1.Enabled = True
        frmStatus.TurnOnRealTimer()
    End Sub

    Private Sub FinishRun()
        OptimizationIsRunning = False
        frmStatus.TurnOffRealTimer()
        frmStatus.Button1.Enabled = False
        frmStatus.ShowMessage(If(Aborted, "Optimization aborted.", "Optimization finished."), False)
        With frmMDI
            .ToolStripButton5.Enabled = True
            .ToolStripButton6.Enabled = False
            .mnuSave.Enabled = True
            .mnuLoad.Enabled = True
        End With
        frmResultViewer.LoadLogFileToolStripMenuItem.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts the host copies that have written their result file.
    ''' </summary>
    Private Sub TPEventTriggered(ByVal WaitingTime As Single, ByVal MSG As String)
        TPDoneNum += 1
    End Sub

    ''' <summary>A quoted Scheme string; "\" becomes "/", as clsTPBasicClass.LoadScheme sends paths.</summary>
    Private Function SchemeString(ByVal s As String) As String
        Return """" & Replace(Replace(s, "\", "/"), """", "\""") & """"
    End Function

    ''' <summary>
    ''' The next density of each used cell: the density times target over result (normalised for
    ''' a uniformity target, times target over total flux when that is optimised too), between 0
    ''' and SYSMaxDensity. A cell that received nothing gets the maximum density.
    ''' </summary>
    Private Sub NextDensity()
        ReDim arrNextDensity(UBound(arrDensity, 1), UBound(arrDensity, 2))
        For i As Integer = 0 To UBound(arrDensity, 1)
            For j As Integer = 0 To UBound(arrDensity, 2)
                Dim cur, tgt, ratio As Double
                If SYSTargetMapType = TargetMapTypes.Uniformity Then
                    cur = arrNormalizedCurrentFlux(i, j)
                    tgt = arrNormalizedTarget(i, j)
                Else
                    cur = arrCurrentValue(i, j)
                    tgt = arrTarget(i, j)
                End If
                If arrTargetUnused(i, j) Then
                    arrNextDensity(i, j) = arrDensity(i, j)
                ElseIf cur <= 0 Then
                    arrNextDensity(i, j) = SYSMaxDensity
                Else
                    ratio = tgt / cur
                    If SYSTargetMapType = TargetMapTypes.Uniformity AndAlso SYSOptimizeTargetFlux AndAlso TotalFlux > 0 AndAlso SYSTargetFlux > 0 Then ratio *= SYSTargetFlux / TotalFlux
                    arrNextDensity(i, j) = Min(Max(arrDensity(i, j) * ratio, 0), SYSMaxDensity)
                End If
            Next
        Next
        arrDensity = arrNextDensity.Clone
    End Sub

    ''' <summary>
    ''' Reads the host's map (TempTextFileName), takes the irradiance over each density cell
    ''' (the cells scaled onto the observed map) and returns the weighted RMS difference to the
    ''' target over the used cells: normalised to the maximum for a uniformity target, relative
    ''' to the target's maximum for a flux target. A total flux target adds its relative miss.
    ''' Sets arrOriginalData, arrCurrentValue, the normalised maps, TotalFlux and FluxUnit.
    ''' </summary>
    Public Function ErrValue() As Double
        Dim map As New mapcalculate.clsMapcalculate(TempTextFileName)
        Dim nx As Integer = SYSMapGrid.X, ny As Integer = SYSMapGrid.Y
        Dim i, j As Integer
        arrOriginalData = map.MapData
        FluxUnit = map.FluxUnit
        TotalFlux = map.FiledTotalFlux
        ReDim arrCurrentValue(nx - 1, ny - 1)
        ReDim arrNormalizedCurrentFlux(nx - 1, ny - 1)
        ReDim arrNormalizedTarget(nx - 1, ny - 1)
        Dim kx As Double = map.MapWidth / SYSTextureSizeX, ky As Double = map.MapHeight / SYSTextureSizeY
        Dim x0, y0 As Double
        For i = 0 To nx - 1
            y0 = 0
            For j = 0 To ny - 1
                Dim x1 As Double = x0 + arrDensityCellWidth(i), y1 As Double = y0 + arrDensityCellHeight(j)
                map.StartCalRelPolygon({New struPoint(x0 * kx, y0 * ky), New struPoint(x1 * kx, y0 * ky), New struPoint(x1 * kx, y1 * ky), New struPoint(x0 * kx, y1 * ky)})
                ' Flux over the area in mm2 gives the irradiance in W/m2 (or lux).
                If map.Area > 0 Then arrCurrentValue(i, j) = map.TotalFlux / (map.Area * 0.000001)
                y0 = y1
            Next
            x0 += arrDensityCellWidth(i)
        Next

        Dim maxCur, maxTgt As Double
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                If Not arrTargetUnused(i, j) Then
                    maxCur = Max(maxCur, arrCurrentValue(i, j))
                    maxTgt = Max(maxTgt, arrTarget(i, j))
                End If
            Next
        Next
        Dim sum, wsum, d As Double
        For i = 0 To nx - 1
            For j = 0 To ny - 1
                If maxCur > 0 Then arrNormalizedCurrentFlux(i, j) = Min(arrCurrentValue(i, j) / maxCur, 1)
                If maxTgt > 0 Then arrNormalizedTarget(i, j) = Min(arrTarget(i, j) / maxTgt, 1)
                If Not arrTargetUnused(i, j) Then
                    If SYSTargetMapType = TargetMapTypes.Uniformity Then
                        d = arrNormalizedCurrentFlux(i, j) - arrNormalizedTarget(i, j)
                    ElseIf maxTgt > 0 Then
                        d = (arrCurrentValue(i, j) - arrTarget(i, j)) / maxTgt
                    Else
                        d = 1
                    End If
                    sum += arrTargetWeight(i, j) * d * d
                    wsum += arrTargetWeight(i, j)
                End If
            Next
        Next
        Dim e As Double = If(wsum > 0, Sqrt(sum / wsum), 0)
        If SYSTargetMapType = TargetMapTypes.Uniformity AndAlso SYSOptimizeTargetFlux Then
            If SYSTargetFluxObtainedBy1stIteration AndAlso IteCnt = 0 Then SYSTargetFlux = TotalFlux * SYSFluxRatio
            If SYSTargetFlux > 0 Then e += Abs(TotalFlux - SYSTargetFlux) / SYSTargetFlux
        End If
        Return e
    End Function

#Region "Result files"
    Private Function ResultPath(ByVal name As String) As String
        ' Same separator rule as the best-so-far names in modEvalParametrizedDensity.
        If Right(SYSResultFolderName, 1) = "\" Then Return SYSResultFolderName & name
        Return SYSResultFolderName & "\" & name
    End Function

    Private Function LogFileName() As String
        Return ResultPath(SYSFilePrefix & ".Log")
    End Function

    ''' <summary>Result folder, prefix and iteration, without extension.</summary>
    Public Function GetSavedResultFileName(ByVal iteCnt As Integer) As String
        Return ResultPath(SYSFilePrefix & "_" & Format(iteCnt, "0000"))
    End Function

    ''' <summary>
    ''' Appends this iteration's error (LastErr), total flux and result file to arrErr and the log.
    ''' </summary>
    Public Sub SaveHistory(ByVal iteCnt As Integer)
        ReDim Preserve arrErr(iteCnt)
        arrErr(iteCnt) = LastErr
        My.Computer.FileSystem.WriteAllText(LogFileName(), iteCnt & vbTab & CStr(LastErr) & vbTab & CStr(TotalFlux) & vbTab & GetSavedResultFileName(iteCnt) & vbCrLf, True)
    End Sub

    ''' <summary>Fills arrErr, arrTotalFlux and arrSavedFileName from a run log.</summary>
    Public Sub LoadHistory(ByVal logFile As String)
        arrErr = Nothing
        arrTotalFlux = Nothing
        arrSavedFileName = Nothing
        For Each line As String In IO.File.ReadAllLines(logFile)
            Dim s() As String = Split(line, vbTab)
            If s.Length < 4 OrElse Not IsNumeric(s(0)) Then Continue For
            Dim n As Integer = CInt(s(0))
            ReDim Preserve arrErr(n)
            ReDim Preserve arrTotalFlux(n)
            ReDim Preserve arrSavedFileName(n)
            arrErr(n) = CDbl(s(1))
            arrTotalFlux(n) = CDbl(s(2))
            arrSavedFileName(n) = s(3)
        Next
    End Sub

    Public Sub DrawTrendChart(ByVal err As Double)
        frmResultViewer.UpdateTrendChart()
    End Sub

    ''' <summary>
    ''' Writes one named map as "[section]", "columns rows" and one line per row; append adds it
    ''' to the file's other maps.
    ''' </summary>
    Public Sub SaveCalculatedMap(ByVal file As String, ByVal section As String, ByVal data(,) As Double, ByVal append As Boolean)
        Dim sb As New System.Text.StringBuilder
        sb.Append("[" & section & "]" & vbCrLf)
        If data Is Nothing Then
            sb.Append("0" & vbTab & "0" & vbCrLf)
        Else
            sb.Append(data.GetLength(0) & vbTab & data.GetLength(1) & vbCrLf)
            For j As Integer = 0 To UBound(data, 2)
                For i As Integer = 0 To UBound(data, 1)
                    sb.Append(CStr(data(i, j)) & If(i < UBound(data, 1), vbTab, vbCrLf))
                Next
            Next
        End If
        My.Computer.FileSystem.WriteAllText(file, sb.ToString, append)
    End Sub

    ''' <summary>Reads a map written by SaveCalculatedMap; Nothing when the section is absent or empty.</summary>
    Public Function LoadMapFromCalculatedMapFile(ByVal file As String, ByVal section As String) As Double(,)
        Dim lines() As String = IO.File.ReadAllLines(file)
        Dim k As Integer = Array.IndexOf(lines, "[" & section & "]")
        If k < 0 Then Return Nothing
        Dim size() As String = Split(lines(k + 1), vbTab)
        Dim nx As Integer = CInt(size(0)), ny As Integer = CInt(size(1))
        If nx = 0 OrElse ny = 0 Then Return Nothing
        Dim data(nx - 1, ny - 1) As Double
        For j As Integer = 0 To ny - 1
            Dim s() As String = Split(lines(k + 2 + j), vbTab)
            For i As Integer = 0 To nx - 1
                data(i, j) = CDbl(s(i))
            Next
        Next
        Return data
    End Function

    ''' <summary>
    ''' Averages the result maps of two host copies into outFile: each line whose values are all
    ''' numbers in both files is averaged, every other line is taken from file1.
    ''' </summary>
    Public Sub MergeMapFile(ByVal file1 As String, ByVal file2 As String, ByVal outFile As String)
        Dim a() As String = IO.File.ReadAllLines(file1), b() As String = IO.File.ReadAllLines(file2)
        For k As Integer = 0 To Min(UBound(a), UBound(b))
            Dim sa() As String = Split(a(k), vbTab), sb() As String = Split(b(k), vbTab)
            If sa.Length <> sb.Length OrElse Not sa.All(Function(v) IsNumeric(v)) OrElse Not sb.All(Function(v) IsNumeric(v)) Then Continue For
            For i As Integer = 0 To UBound(sa)
                sa(i) = CStr((CDbl(sa(i)) + CDbl(sb(i))) / 2)
            Next
            a(k) = Join(sa, vbTab)
        Next
        IO.File.WriteAllLines(outFile, a)
    End Sub
#End Region

#Region "Helpers"
    ''' <summary>Milliseconds as h:mm:ss.</summary>
    Public Function TickToHMS(ByVal ticks As Integer) As String
        Dim s As Integer = ticks \ 1000
        Return (s \ 3600) & ":" & Format((s \ 60) Mod 60, "00") & ":" & Format(s Mod 60, "00")
    End Function

    Public Function GetFileName(ByVal path As String) As String
        Return IO.Path.GetFileName(path)
    End Function

    ''' <summary>True while another process still holds the file open.</summary>
    Public Function IsFileSharingViolation(ByVal file As String) As Boolean
        If Not My.Computer.FileSystem.FileExists(file) Then Return False
        Try
            Using fs As New IO.FileStream(file, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            End Using
            Return False
        Catch ex As IO.IOException
            Return True
        End Try
    End Function

    ''' <summary>Waits the given seconds while the message loop keeps running.</summary>
    Public Sub Wait(ByVal seconds As Double)
        Dim start As Integer = My.Computer.Clock.TickCount
        Do While My.Computer.Clock.TickCount - start <= seconds * 1000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
#End Region
End Module
