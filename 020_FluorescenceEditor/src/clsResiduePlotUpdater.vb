Imports ctrlColorCalculator

''' <summary>
''' Computes what leaves a dye layer lit by the source S: the residue, the source light that is
''' not absorbed (Beer-Lambert, with the A curve, or the user's equation of it in y, as the molar
''' extinction over wavelength: S * 10^(-A * Concentration * Thickness)), and the emission it
''' excites (the Em curve scaled to the absorbed flux times the Ex area over the A area), and their
''' mix. The curves are read over the wavelength range that all four share. SolveMode names the
''' unknown: the residue flux ratio tr from Concentration and Thickness, or the Concentration or
''' Thickness that leaves the residue ratio tr. Calculate and CalCRI may run on another thread; they
''' raise Success and CRICalSuccess when done, and nothing when the curves do not allow a result.
''' </summary>
Public Class clsResiduePlotUpdater
    Public Enum SolveModes
        ResidueFlux
        Concentration
        Thickness
    End Enum

    Public SolveMode As SolveModes = SolveModes.Thickness
    Public tr As Double = 0.5
    Public Concentration As Double = 1
    Public Thickness As Double = 10
    Public ExEquation As String = ""

    Public SrcRefCT, MixRefCT, SrcCRI, MixCRI As Double

    '--Input curves (ascending wavelength)--
    Public xS(), yS(), xAb(), yAb(), xEx(), yEx(), xEm(), yEm() As Double
    '--Results--
    Public xResidue(), yResidue(), xRealEmission(), yRealEmission() As Double
    Public ResidueColorInfo, MixColorInfo As clsColorInfo

    Public Event Success()
    Public Event CRICalSuccess()

    Private Const SamplingNum As Integer = 60

    Public Sub Calculate()
        Try
            Dim MinWv As Double = Math.Max(Math.Max(xS(0), xAb(0)), Math.Max(xEx(0), xEm(0)))
            Dim MaxWv As Double = Math.Min(Math.Min(xS(UBound(xS)), xAb(UBound(xAb))), Math.Min(xEx(UBound(xEx)), xEm(UBound(xEm))))
            If MaxWv <= MinWv Then Return

            Dim Src As New clsColorInfo(xS, yS, MinWv, MaxWv, SamplingNum)
            Dim Ab As New clsColorInfo(xAb, ApplyEquation(yAb), MinWv, MaxWv, SamplingNum)
            Dim Ex As New clsColorInfo(xEx, ApplyEquation(yEx), MinWv, MaxWv, SamplingNum)
            Dim Em As New clsColorInfo(xEm, yEm, MinWv, MaxWv, SamplingNum)
            Dim SrcArea As Double = Src.GetAllIntegrationValue()

            '--Optical depth per extinction (Concentration * Thickness)--
            Dim k As Double = Concentration * Thickness
            If SolveMode <> SolveModes.ResidueFlux Then
                ' The residue falls as k grows: bracket the target ratio, then bisect.
                Dim kLo As Double = 0, kHi As Double = 1
                Dim n As Integer = 0
                Do While Residue(Src, Ab, kHi).GetAllIntegrationValue() / SrcArea > tr And n < 60
                    kLo = kHi : kHi *= 2 : n += 1
                Loop
                For n = 1 To 60
                    k = (kLo + kHi) / 2
                    If Residue(Src, Ab, k).GetAllIntegrationValue() / SrcArea > tr Then kLo = k Else kHi = k
                Next
                If tr >= 1 Then k = 0
                If SolveMode = SolveModes.Concentration Then Concentration = k / Thickness Else Thickness = k / Concentration
            End If

            Dim ResidueCI As clsColorInfo = Residue(Src, Ab, k)
            Dim ResidueArea As Double = ResidueCI.GetAllIntegrationValue()
            If SolveMode = SolveModes.ResidueFlux Then tr = ResidueArea / SrcArea

            Dim rd As Double = Math.Max((SrcArea - ResidueArea) * (Ex.GetAllIntegrationValue() / Ab.GetAllIntegrationValue()), 0)
            Dim Emission As clsColorInfo = (rd / Em.GetAllIntegrationValue()) * Em

            ResidueColorInfo = ResidueCI
            MixColorInfo = ResidueCI + Emission
            ResidueCI.GetArrayData(xResidue, yResidue)
            Emission.GetArrayData(xRealEmission, yRealEmission)
        Catch ex As Exception
            Return
        End Try
        RaiseEvent Success()
    End Sub

    ''' <summary>
    ''' The source CRI from its whole curve and the mix CRI from the last Calculate, against the
    ''' reference colour temperatures SrcRefCT and MixRefCT; 0 where there is no curve.
    ''' </summary>
    Public Sub CalCRI()
        Try
            SrcCRI = 0 : MixCRI = 0
            If xS IsNot Nothing Then
                Dim Src As New clsColorInfo(xS, yS)
                Src.RefreshCRI(SrcRefCT)
                SrcCRI = Src.CRI
            End If
            If MixColorInfo IsNot Nothing Then
                Dim Mix As clsColorInfo = MixColorInfo.Clone()
                Mix.RefreshCRI(MixRefCT)
                MixCRI = Mix.CRI
            End If
        Catch ex As Exception
            Return
        End Try
        RaiseEvent CRICalSuccess()
    End Sub

    Private Function Residue(ByVal Src As clsColorInfo, ByVal Ab As clsColorInfo, ByVal k As Double) As clsColorInfo
        Dim wv() As Double = Nothing, s() As Double = Nothing, a() As Double = Nothing
        Src.GetArrayData(wv, s)
        Ab.GetArrayData(wv, a)
        Dim r(UBound(s)) As Double
        For i As Integer = 0 To UBound(s)
            r(i) = s(i) * Math.Pow(10, -a(i) * k)
        Next
        Return New clsColorInfo(wv, r)
    End Function

    ''' <summary>
    ''' The extinction from the curve's y values by ExEquation (in y), as frmMain's
    ''' ModifyYvalueByEq does for the marks; the values themselves when there is no equation.
    ''' </summary>
    Private Function ApplyEquation(ByVal y() As Double) As Double()
        If ExEquation = "" Then Return y
        Dim r(UBound(y)) As Double
        Dim parse As New clsParser.clsParser()
        For j As Integer = 0 To UBound(y)
            parse.Evaluate("y=" & y(j))
            r(j) = CDbl(parse.Evaluate(ExEquation))
        Next
        Return r
    End Function
End Class
