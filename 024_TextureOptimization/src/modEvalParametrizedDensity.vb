' Scores one candidate parameter set for the texture optimiser. Eval binds the variables to the
' candidate values and evaluates the user's density equation at every grid cell centre to fill
' arrDensity, then calls EvalDensity. EvalDensity writes the texture file, runs every SollaTor
' copy and blocks until all are done and have released their files. It then gathers their output
' into the temporary text and map files, scores them with Subroutines.ErrValue, keeps the
' best-so-far files, archives each iteration under its own name and advances IteCnt. Shared module
' state (arrDensity, TPDoneNum, Aborted, BestSoFar, IteCnt) links the steps, so new parameters
' must pass through Eval before EvalDensity.
Imports System.Windows.Forms
Imports System.Math
Imports clsParser.clsParser
Imports MathTool

Module modEvalParametrizedDensity
    ''' <summary>
    ''' Used only when a run is aborted, to stop the simplex search; when Nothing, an abort just
    ''' returns the penalty value.
    ''' </summary>
    Public mSimplexAlgo As clsSimplexAlgo

    Public Function Eval(ByVal varlist() As Double) As Double
        Dim I, J As Integer
        Dim Value, cellwidth, cellheight As Double
        Dim const_X As Double = frmTexture.Ctrl2DCS1.XLeft, const_Y As Double = frmTexture.Ctrl2DCS1.YUp
        ' Cell size in texture units: a 10-unit texture over a 5-cell grid gives 2, so cell I=0 is
        ' centred at XLeft+1.
        cellwidth = SYSTextureSizeX / SYSMapGrid.X
        cellheight = SYSTextureSizeY / SYSMapGrid.Y

        ' One parser instance holds every assignment, so the variables set here and the per-cell x
        ' and y are all visible when the equation is evaluated.
        Dim ExpressionComputer As New clsParser.clsParser()
        For I = 0 To UBound(varlist)
            Value = CDbl(ExpressionComputer.Evaluate(CStr(frmTexture.dgvVar(0, I).Value) & "=" & CStr(varlist(I))))
        Next
        Dim txt As String
        ' Uppercase X and Y are lowered so the equation reads the x and y assigned per cell below.
        txt = Replace(frmTexture.txtVarDenEq.Text, "X", "x")
        txt = Replace(txt, "Y", "y")

        For I = 0 To (SYSMapGrid.X - 1)
            For J = 0 To (SYSMapGrid.Y - 1)
                ' X grows to the right from XLeft while Y falls from YUp, so J=0 is the top row;
                ' the centre is then mapped through the control's XYtoNewXY.
                Dim tmppnt As New struPoint(const_X + (I + 0.5) * cellwidth, const_Y - (J + 0.5) * cellheight)
                Dim newpnt As struPoint = frmTexture.Ctrl2DCS1.XYtoNewXY(tmppnt)
                Dim newx, newy As Double
                Dim tmpDoubleValue As Double = 0.0
                newx = ExpressionComputer.Evaluate("x=" & newpnt.X)
                newy = ExpressionComputer.Evaluate("y=" & newpnt.Y)
                tmpDoubleValue = CDbl(ExpressionComputer.Evaluate(txt))
                ' Values above SYSMaxDensity are clipped to it; lower values, negatives included,
                ' pass through unchanged.
                arrDensity(I, J) = Min(tmpDoubleValue, SYSMaxDensity)
            Next J
        Next I

        Return EvalDensity()
    End Function

    ''' <summary>
    ''' One trial of arrDensity on the host copies; also the step of the cell-partitioned
    ''' optimisation. Returns the error.
    ''' </summary>
    Public Function EvalDensity() As Double
        Dim I As Integer
        ' Outputs from the previous iteration are removed so the rename and merge below do not
        ' meet old files.
        If My.Computer.FileSystem.FileExists(TempTextFileName) Then My.Computer.FileSystem.DeleteFile(TempTextFileName)
        If My.Computer.FileSystem.FileExists(TempMapFileName) Then My.Computer.FileSystem.DeleteFile(TempMapFileName)

        frmStatus.ShowMessage("Generating Texture File.......", True)
        frmTexture.ExportTextureFile(SYSTextureFileName, arrDensity, SYSTextureYReverse, SYSTextureXReverse)

        frmStatus.ShowMessage("SollaTor Is Simulating........", True)

        ' Reset before launching so completion is counted from zero for this run.
        SingleIteDone = False
        TPDoneNum = 0

        For I = 0 To TPCopyNum - 1
            If My.Computer.FileSystem.FileExists(TPTextFileName(I)) Then My.Computer.FileSystem.DeleteFile(TPTextFileName(I))
            ' Display is switched off first and only turned back on when SYSShowReptile is set.
            TP(I).SendCommand("(view:set-display-reptile #f)")
            If SYSShowReptile Then
                TP(I).SendCommand("(view:set-display-reptile #t)")
            End If
            TP(I).SendCommand("  (raytrace:set-simulation-prompt-off)")
            TP(I).SendCommand("(RunOP)")
            TP(I).RaiseEventByCheckFile(TPTextFileName(I))
            TP(I).LockSollaTor()
        Next

        ' DoEvents keeps messages flowing so the completion events can raise TPDoneNum; this loop
        ' blocks until it reaches TPCopyNum, or Stop is pressed.
        While TPDoneNum <> TPCopyNum And Not Aborted
            Application.DoEvents()
        End While
        ' A huge error makes an aborted point lose every comparison, and the simplex is told to
        ' stop; nothing is gathered or archived on this path.
        If Aborted Then
            If mSimplexAlgo IsNot Nothing Then mSimplexAlgo.Abort()
            Return 1.0E+20
        End If

        Dim AllDone As Boolean = False
        'Check whether there still are handles locked by SollaTor
        While AllDone = False
            ' Polls until no copy's text or map file is still locked; the 0.2 s wait also runs on
            ' the pass that finds all free.
            AllDone = True
            For I = 0 To TPCopyNum - 1
                If IsFileSharingViolation(TPTextFileName(I)) Then
                    AllDone = False
                    Exit For
                End If
                If IsFileSharingViolation(TPMapFileName(I)) Then
                    AllDone = False
                    Exit For
                End If
            Next
            Wait(0.2)
        End While

        ' With one copy, its text output becomes the temp file directly; otherwise copies 0 and 1
        ' are merged into it.
        If TPCopyNum = 1 Then
            ' Rename the result map file from file 1
            My.Computer.FileSystem.RenameFile(TPTextFileName(0), GetFileName(TempTextFileName))
        Else
            'Merge two files together
            MergeMapFile(TPTextFileName(0), TPTextFileName(1), TempTextFileName)
        End If

        ' The map image is always taken from copy 0.
        My.Computer.FileSystem.RenameFile(TPMapFileName(0), GetFileName(TempMapFileName))

        Dim ErrValue As Double
        ' calculate error function and display the result.
        ErrValue = Subroutines.ErrValue()
        LastErr = ErrValue

        SaveHistory(IteCnt)

        DrawTrendChart(ErrValue)

        Dim ResultCopied As Boolean = False
        Dim BestSoFarName As String = SYSFilePrefix & "_BestSoFar"

        ' Strict less-than, so an equal error does not replace the best and counts as a
        ' non-improving iteration.
        If ErrValue < BestSoFar Then
            BestSoFar = ErrValue
            BestSoFarID = IteCnt
            BestSoFarTotalFlux = TotalFlux
            If Right(SYSResultFolderName, 1) = "\" Then
                BestSoFarName = SYSResultFolderName & BestSoFarName
            Else
                BestSoFarName = SYSResultFolderName & "\" & BestSoFarName
            End If
            If My.Computer.FileSystem.FileExists(TempMapFileName) Then
                Dim Counter As Integer
                Counter = 0
                ' Up to four copy attempts 0.5 s apart; after the fourth failure the loop exits
                ' silently and no best-so-far bitmap is written.
                While True
                    Try
                        My.Computer.FileSystem.CopyFile(TempMapFileName, BestSoFarName & ".bmp", True)
                    Catch Q As Exception
                        If Counter < 3 Then
                            Counter += 1
                            Wait(0.5)
                            Continue While
                        Else
                            Exit While
                        End If
                    End Try
                    Exit While
                End While
            End If
            If My.Computer.FileSystem.FileExists(TempTextFileName) Then
                Try
                    My.Computer.FileSystem.CopyFile(TempTextFileName, BestSoFarName & ".txt", True)
                Catch q As Exception
                End Try
            End If
            ResultCopied = True
            NotBetterIteNum = 0
        Else
            NotBetterIteNum += 1
        End If

        Dim savedResultFileName As String
        ' move file and update history information
        savedResultFileName = GetSavedResultFileName(IteCnt)
        ' ReDim Preserve grows both arrays to index IteCnt, keeping per-iteration entries aligned
        ' with the iteration counter.
        ReDim Preserve arrSavedFileName(IteCnt)
        arrSavedFileName(UBound(arrSavedFileName)) = savedResultFileName
        ReDim Preserve arrTotalFlux(IteCnt)
        arrTotalFlux(IteCnt) = TotalFlux
        ' Move saved grid file.
        If My.Computer.FileSystem.FileExists(savedResultFileName & ".bmp") Then
            Try
                My.Computer.FileSystem.DeleteFile(savedResultFileName & ".bmp")
            Catch q As Exception
            End Try
        End If
        Try
            My.Computer.FileSystem.MoveFile(TempMapFileName, savedResultFileName & ".bmp")
        Catch q As Exception
        End Try
        ' Move the saved text file.
        If My.Computer.FileSystem.FileExists(savedResultFileName & ".txt") Then
            Try
                My.Computer.FileSystem.DeleteFile(savedResultFileName & ".txt")
            Catch q As Exception
            End Try
        End If
        Try
            My.Computer.FileSystem.MoveFile(TempTextFileName, savedResultFileName & ".txt")
        Catch q As Exception

        End Try
        frmResultViewer.ShowResult(arrOriginalData)

        ' Preserve Result files.
        frmTexture.SaveDensityFile(savedResultFileName & ".den", arrDensity, arrDensityCellWidth, arrDensityCellHeight)
        ' All four maps go into the same .map file under different names; only the first call
        ' passes False.
        SaveCalculatedMap(savedResultFileName & ".map", "FluxMap", arrCurrentValue, False)
        SaveCalculatedMap(savedResultFileName & ".map", "UniformityMap", arrNormalizedCurrentFlux, True)
        SaveCalculatedMap(savedResultFileName & ".map", "DensityMap", arrDensity, True)
        SaveCalculatedMap(savedResultFileName & ".map", "OriginalIrradianceMap", arrOriginalData, True)

        My.Computer.FileSystem.CopyFile(SYSTextureFileName, savedResultFileName & "_Texture.txt", True)
        ' The best-so-far .den copy reads the file saved just above, so this must follow the
        ' saves.
        If ResultCopied Then
            My.Computer.FileSystem.CopyFile(savedResultFileName & ".den", BestSoFarName & ".den", True)
            My.Computer.FileSystem.CopyFile(SYSTextureFileName, BestSoFarName & "_Texture.txt", True)
            frmStatus.UpdateBestSoFarPicture(arrOriginalData)
        End If

        ' IteCnt only advances on completed runs; an aborted run returns before reaching here.
        IteCnt += 1
        LastDoneTime = My.Computer.Clock.TickCount
        Return LastErr
    End Function
    Public Sub SimplexSingleEvaluationDone(ByVal varlist() As Double, ByVal meritvalue As Double)
    End Sub
End Module
