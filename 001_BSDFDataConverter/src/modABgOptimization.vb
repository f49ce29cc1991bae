Imports MathTool
Module modABgOptimization
    Private opt As clsSimplexAlgo
    ''' <summary>
    ''' Only points with X and Y both above zero are used. Those with X above 0.5 go into the fit
    ''' set, and points with X from 0.3 to 0.5 are ignored. At least one point must have X above
    ''' 0.5, or arrDataToFit stays Nothing and the ReDim below fails.
    ''' The peak for B0 is read from every point.
    ''' </summary>
    Public Sub GetInitialGuess(ByVal arrData() As PointF, ByRef A0 As Double, ByRef B0 As Double, ByRef g0 As Double)
        '===============================================================
        'Purpose:   To give an initial guess to all varabiles
        'Inputs:    arrData   the observed data
        'Outputs:   A0,B0,g0  the initial values to be given
        '===============================================================
        '   arrData.X larger than 0.5 will be used to give the initial guess.
        Dim i As Integer
        Dim arrDataLowBeta() As PointF
        Dim arrDataToFit() As PointF
        Dim arrFitting_X() As Double
        Dim arrFitting_Y() As Double
        Dim intercept As Double
        Dim slope As Double
        For i = 0 To arrData.Length - 1
            If arrData(i).X > 0 AndAlso arrData(i).Y > 0 Then '20070725 avoid Log10(0)
                If arrData(i).X < 0.3 Then
                    If arrDataLowBeta Is Nothing Then
                        ReDim arrDataLowBeta(0)
                        arrDataLowBeta(0) = arrData(i)
                    Else
                        ReDim Preserve arrDataLowBeta(UBound(arrDataLowBeta) + 1)
                        arrDataLowBeta(UBound(arrDataLowBeta)) = arrData(i)
                    End If
                ElseIf arrData(i).X > 0.5 Then
                    If arrDataToFit Is Nothing Then
                        ReDim arrDataToFit(0)
                        arrDataToFit(0) = arrData(i)
                    Else
                        ReDim Preserve arrDataToFit(UBound(arrDataToFit) + 1)
                        arrDataToFit(UBound(arrDataToFit)) = arrData(i)
                    End If
                End If
            End If
        Next

        'initial value of g
        '----------------------------------------------------
        ReDim arrFitting_X(arrDataToFit.Length - 1)
        ReDim arrFitting_Y(arrDataToFit.Length - 1)
        Dim RSquare As Double
        Dim SSE As Double
        Dim arrFlag(arrDataToFit.Length - 1) As Double
        For i = 0 To arrDataToFit.Length - 1
            ' The line is fitted in log10-log10 space, so the slope stands for -g.
            arrFitting_X(i) = Math.Log10(arrDataToFit(i).X)
            arrFitting_Y(i) = Math.Log10(arrDataToFit(i).Y)
        Next
        clsFitting.StraightLineFit(arrFitting_X, arrFitting_Y, arrFlag, False, intercept, slope, 0, 0, RSquare, SSE)
        Dim Y0 As Double = 10 ^ intercept
        Dim Y As Double
        g0 = -slope
        ' Y is the peak of the data, which the ABg curve reaches at Beta = 0 as A / B, and Y0 its
        ' value at Beta = 1. Example: peak 1 and Y0 = 0.0015 give B0 ≈ A0 ≈ 0.0015.
        Y = arrData(0).Y
        For i = 1 To arrData.Length - 1
            If arrData(i).Y > Y Then Y = arrData(i).Y
        Next
        ' With a peak equal to Y0, B0 is infinite.
        B0 = Y0 / (Y - Y0)

        'initial value of A
        '----------------------------------------------------
        A0 = B0 * Y

    End Sub
    Public Sub FitABg(ByVal arrData() As PointF)
        Dim temp As Double
        Dim varlist(2) As Double
        'initial value of A,B,g
        '----------------------------------------------------
        GetInitialGuess(arrData, varlist(0), varlist(1), varlist(2))
        ' Negative A or B starting values are replaced by 0.1. g is left as fitted.
        If varlist(0) < 0 Then
            varlist(0) = 0.1
        End If
        If varlist(1) < 0 Then
            varlist(1) = 0.1
        End If
        'initial error
        '----------------------------------------------------
        temp = CalErr(varlist)

        ' opt is kept at module level so OPTDone can read BestSoFarVarList. Each call to FitABg
        ' replaces it with a new instance.
        opt = New clsSimplexAlgo(varlist, AddressOf CalErr)
        AddHandler opt.OptimizationDone, AddressOf OPTDone
        opt.MaxIteNum = 5000
        opt.SetVarCharLength(0.03)
        opt.SetVarLimits(0, 1.0E+10, 0.00001)
        opt.SetVarLimits(1, 1.0E+10, 0.00001)
        opt.Start()

    End Sub
    Public Function CalErr(ByVal varlist() As Double) As Double
        '===============================================================
        'Purpose:   To calculate the Squared Err of the fitting function
        '           and the real data.
        'Inputs:    varlist:    an array containing three values: A,B,g
        'Outputs:   the Err
        '===============================================================
        Dim temp As Double
        Dim nBeta As Double
        Dim YData As Double
        Dim X As Double
        ' The loop runs over arrBetaData but reads arrNormalizedBetaData by the same index, so the
        ' normalized array must be at least as long.
        For i As Integer = 0 To frmBetaChart.arrBetaData.Length - 1
            If frmBetaChart.arrBetaData(i).X <> 0 Then
                nBeta = BSDF_ABg(varlist(0), varlist(1), varlist(2), frmBetaChart.arrNormalizedBetaData(i).X)
                YData = frmBetaChart.arrNormalizedBetaData(i).Y
                X = frmBetaChart.arrNormalizedBetaData(i).X
                ' 0 gives a linear residual. Any other value gives a log10 residual, which needs
                ' YData and nBeta both above zero.
                If gPrefABgErrorScale = 0 Then
                    temp = YData - nBeta
                Else
                    temp = Math.Log10(YData) - Math.Log10(nBeta)
                End If
            End If
            ' Sqrt(temp*temp) is the absolute residual, so the total is a sum of absolute errors.
            CalErr = CalErr + Math.Sqrt(temp * temp)
        Next
    End Function
    Public Function BSDF_ABg(ByVal A As Double, ByVal B As Double, ByVal g As Double, ByVal Beta As Double) As Double
        '===============================================================
        'Purpose:   This Function is used for drawing the fittecurve of Scatter factor
        'Inputs:    A="A", B="B", g="g"
        'Outputs:   Result
        '===============================================================
        Dim out As Double = 0
        ' Example: A=1, B=0.01, g=2, Beta=0.1 gives 1/(0.01+0.01) = 50. A zero or NaN denominator
        ' returns 0.
        Dim denominator As Double = B + Beta ^ g
        If denominator = 0 Or Double.IsNaN(denominator) = True Then
            out = 0
        Else
            out = A / denominator
        End If
        Return out
    End Function
    Public Sub OPTDone(ByVal result As clsSimplexAlgo.OptimResults)
        Select Case result
            Case clsSimplexAlgo.OptimResults.FindBestSolution
                Dim arrResult() As Double = opt.BestSoFarVarList()
                ' The fit runs on normalized data, so only A is scaled back by maxBSDF. B and g
                ' carry over unchanged.
                frmBetaChart.fittedA = arrResult(0) * frmBetaChart.maxBSDF
                frmBetaChart.fittedB = arrResult(1)
                frmBetaChart.fittedg = arrResult(2)
                ' If any parameter is negative, the result falls back to g = 0. Beta^0 is 1, which
                ' makes the curve a constant equal to A.
                If frmBetaChart.fittedA < 0 Or frmBetaChart.fittedB < 0 Or frmBetaChart.fittedg < 0 Then
                    frmBetaChart.fittedA = 1 * frmBetaChart.maxBSDF
                    frmBetaChart.fittedB = 0
                    frmBetaChart.fittedg = 0
                    frmBetaChart.UpdateABgCurve(frmBetaChart.maxBSDF * 0.5, 0, 0)
                    frmBetaChart.UpdateCtrlPnts(frmBetaChart.maxBSDF * 0.5, 0, 0)
                Else
                    frmBetaChart.UpdateABgCurve(frmBetaChart.maxBSDF * arrResult(0), arrResult(1), arrResult(2))
                    frmBetaChart.UpdateCtrlPnts(frmBetaChart.maxBSDF * arrResult(0), arrResult(1), arrResult(2))
                End If
                frmBetaChart.Update_TextBox_FrmBetaChart()
                ' gData is updated before the 3D viewer refresh on the next line, so the viewer
                ' draws the new values.
                frmBetaChart.Update_gData_ByFittedABg()
                frmAngManagerII.UpdateFrm3DViewer() '"frmAngManagerII" updated when the FittedABG values are made available.

                ' Open save dialogs are closed and their flags cleared once a new fit is applied.
                If Not My.Forms.m_Dialog_SaveFile_Table Is Nothing Then Dialog_SaveFile_Table.Close()
                If Not My.Forms.m_Dialog_SaveFile_ABg Is Nothing Then Dialog_SaveFile_ABg.Close()
                gDialogSave_ABg_Chk = False
                gDialogSave_Table_Chk = False
            ' NoResult is ignored silently. Any other result that is not FindBestSolution throws.
            Case clsSimplexAlgo.OptimResults.NoResult
            Case Else
                Throw New Exception("Fail in searching fitted A, B and g")
        End Select
    End Sub
End Module
