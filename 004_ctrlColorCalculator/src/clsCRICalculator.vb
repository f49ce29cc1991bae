''' <summary>
''' General colour rendering index Ra after CIE 13.3: the eight test colour samples are lit by the
''' test spectrum and by a reference illuminant of the same correlated colour temperature
''' (Planckian below 5000 K, CIE daylight from 5000 K), adapted with the von Kries transform, and
''' compared in CIE 1964 U*V*W*. Ri = 100 - 4.6 dEi and Ra is the mean of R1 to R8. Spectra are
''' taken on a 5 nm grid from 380 to 780 nm; wavelengths are in um.
''' </summary>
Public Class clsCRICalculator

    ''' <summary>
    ''' Standard data, 380 to 780 nm every 10 nm (values between rows are interpolated linearly).
    ''' Each row: wavelength in nm, then the spectral reflectance of test colour samples 1 to 8
    ''' (samples 5 to 8 to two decimals).
    ''' </summary>
    Private Shared ReadOnly TCSTable(,) As Double = { _
        {380, 0.219, 0.07, 0.065, 0.074, 0.3, 0.15, 0.38, 0.1}, _
        {390, 0.252, 0.089, 0.07, 0.093, 0.31, 0.27, 0.52, 0.17}, _
        {400, 0.256, 0.111, 0.073, 0.116, 0.31, 0.41, 0.55, 0.32}, _
        {410, 0.252, 0.118, 0.074, 0.124, 0.32, 0.49, 0.56, 0.46}, _
        {420, 0.244, 0.121, 0.074, 0.128, 0.33, 0.52, 0.56, 0.49}, _
        {430, 0.237, 0.122, 0.073, 0.135, 0.33, 0.53, 0.56, 0.48}, _
        {440, 0.23, 0.123, 0.073, 0.144, 0.35, 0.54, 0.54, 0.46}, _
        {450, 0.225, 0.127, 0.074, 0.161, 0.36, 0.56, 0.52, 0.44}, _
        {460, 0.22, 0.131, 0.077, 0.186, 0.38, 0.55, 0.49, 0.41}, _
        {470, 0.216, 0.138, 0.085, 0.229, 0.4, 0.54, 0.45, 0.38}, _
        {480, 0.214, 0.15, 0.109, 0.281, 0.42, 0.52, 0.41, 0.35}, _
        {490, 0.216, 0.174, 0.148, 0.332, 0.42, 0.49, 0.36, 0.33}, _
        {500, 0.223, 0.207, 0.198, 0.37, 0.41, 0.45, 0.32, 0.3}, _
        {510, 0.226, 0.242, 0.241, 0.39, 0.4, 0.41, 0.3, 0.28}, _
        {520, 0.225, 0.26, 0.278, 0.395, 0.39, 0.38, 0.28, 0.27}, _
        {530, 0.227, 0.267, 0.339, 0.385, 0.37, 0.34, 0.27, 0.26}, _
        {540, 0.236, 0.272, 0.392, 0.367, 0.35, 0.31, 0.26, 0.25}, _
        {550, 0.253, 0.282, 0.4, 0.341, 0.33, 0.28, 0.26, 0.25}, _
        {560, 0.272, 0.299, 0.38, 0.312, 0.31, 0.25, 0.26, 0.26}, _
        {570, 0.298, 0.322, 0.349, 0.28, 0.28, 0.23, 0.26, 0.27}, _
        {580, 0.341, 0.335, 0.315, 0.247, 0.26, 0.23, 0.25, 0.28}, _
        {590, 0.39, 0.341, 0.285, 0.214, 0.23, 0.22, 0.27, 0.3}, _
        {600, 0.424, 0.342, 0.264, 0.185, 0.21, 0.22, 0.3, 0.35}, _
        {610, 0.442, 0.342, 0.252, 0.169, 0.19, 0.22, 0.34, 0.43}, _
        {620, 0.45, 0.341, 0.241, 0.16, 0.19, 0.22, 0.38, 0.53}, _
        {630, 0.451, 0.339, 0.229, 0.154, 0.18, 0.23, 0.4, 0.6}, _
        {640, 0.451, 0.338, 0.22, 0.151, 0.18, 0.24, 0.42, 0.65}, _
        {650, 0.45, 0.336, 0.216, 0.148, 0.18, 0.26, 0.44, 0.68}, _
        {660, 0.451, 0.334, 0.219, 0.148, 0.18, 0.27, 0.45, 0.69}, _
        {670, 0.453, 0.332, 0.23, 0.151, 0.18, 0.28, 0.46, 0.71}, _
        {680, 0.455, 0.331, 0.251, 0.158, 0.19, 0.28, 0.47, 0.71}, _
        {690, 0.458, 0.329, 0.288, 0.165, 0.19, 0.29, 0.47, 0.72}, _
        {700, 0.462, 0.328, 0.34, 0.17, 0.2, 0.3, 0.48, 0.72}, _
        {710, 0.464, 0.326, 0.39, 0.17, 0.2, 0.33, 0.5, 0.72}, _
        {720, 0.466, 0.324, 0.431, 0.166, 0.2, 0.35, 0.51, 0.73}, _
        {730, 0.466, 0.324, 0.46, 0.164, 0.2, 0.38, 0.53, 0.73}, _
        {740, 0.467, 0.322, 0.481, 0.168, 0.2, 0.4, 0.54, 0.73}, _
        {750, 0.467, 0.32, 0.493, 0.177, 0.2, 0.43, 0.55, 0.73}, _
        {760, 0.467, 0.316, 0.5, 0.185, 0.21, 0.45, 0.57, 0.73}, _
        {770, 0.467, 0.315, 0.505, 0.192, 0.22, 0.47, 0.58, 0.73}, _
        {780, 0.467, 0.314, 0.516, 0.197, 0.22, 0.49, 0.58, 0.73}}

    ''' <summary>
    ''' CIE daylight components, same wavelengths: S0, S1, S2.
    ''' </summary>
    Private Shared ReadOnly DaylightTable(,) As Double = { _
        {63.4, 38.5, 3.0}, {65.8, 35.0, 1.2}, {94.8, 43.4, -1.1}, {104.8, 46.3, -0.5}, _
        {105.9, 43.9, -0.7}, {96.8, 37.1, -1.2}, {113.9, 36.7, -2.6}, {125.6, 35.9, -2.9}, _
        {125.5, 32.6, -2.8}, {121.3, 27.9, -2.6}, {121.3, 24.3, -2.6}, {113.5, 20.1, -1.8}, _
        {113.1, 16.2, -1.5}, {110.8, 13.2, -1.3}, {106.5, 8.6, -1.2}, {108.8, 6.1, -1.0}, _
        {105.3, 4.2, -0.5}, {104.4, 1.9, -0.3}, {100.0, 0.0, 0.0}, {96.0, -1.6, 0.2}, _
        {95.1, -3.5, 0.5}, {89.1, -3.5, 2.1}, {90.5, -5.8, 3.2}, {90.3, -7.2, 4.1}, _
        {88.4, -8.6, 4.7}, {84.0, -9.5, 5.1}, {85.1, -10.9, 6.7}, {81.9, -10.7, 7.3}, _
        {82.6, -12.0, 8.6}, {84.9, -14.0, 9.8}, {81.3, -13.6, 10.2}, {71.9, -12.0, 8.3}, _
        {74.3, -13.3, 9.6}, {76.4, -12.9, 8.5}, {63.3, -10.6, 7.0}, {71.7, -11.6, 7.6}, _
        {77.0, -12.2, 8.0}, {65.2, -10.2, 6.7}, {47.7, -7.8, 5.2}, {68.6, -11.2, 7.4}, _
        {65.0, -10.4, 6.8}}

    Private Const GridCount As Integer = 81 '380 to 780 nm every 5 nm

    ''' <summary>
    ''' The reference colour temperature is the CCT of the chromaticity (CIEx, CIEy).
    ''' </summary>
    Public Function GetCRI(ByVal Wavelength() As Double, ByVal Value() As Double, ByVal CIEx As Double, ByVal CIEy As Double) As Double
        Return GetCRI(Wavelength, Value, clsColorInfo.GetCCTbyCIExy(CIEx, CIEy))
    End Function

    ''' <summary>
    ''' Ra of the spectrum against the reference illuminant of RefCT kelvin. Without a spectrum or a
    ''' temperature (0 from GetCCTbyCIExy off the table) the result is 0.
    ''' </summary>
    Public Function GetCRI(ByVal Wavelength() As Double, ByVal Value() As Double, ByVal RefCT As Double) As Double
        If Wavelength Is Nothing OrElse Value Is Nothing OrElse Wavelength.Length < 2 OrElse RefCT <= 0 Then Return 0

        Dim St(GridCount - 1), Sr(GridCount - 1) As Double
        For i As Integer = 0 To GridCount - 1
            Dim wv As Double = (380 + 5 * i) / 1000.0
            If wv >= Wavelength(0) AndAlso wv <= Wavelength(UBound(Wavelength)) Then
                St(i) = Math.Max(0.0, MathTool.clsFitting.Interpolation(Wavelength, Value, wv))
            End If
            Sr(i) = ReferenceSpectrum(RefCT, 380 + 5 * i)
        Next

        ' Sample 0 is the illuminant itself (reflectance 1).
        Dim Yt(8), ut(8), vt(8), Yr(8), ur(8), vr(8) As Double
        For j As Integer = 0 To 8
            GetYuv(St, j, Yt(j), ut(j), vt(j))
            GetYuv(Sr, j, Yr(j), ur(j), vr(j))
        Next
        If Double.IsNaN(ut(0)) OrElse Double.IsNaN(ur(0)) Then Return 0

        ' von Kries adaptation of the test samples to the reference illuminant.
        Dim ck As Double = (4 - ut(0) - 10 * vt(0)) / vt(0)
        Dim dk As Double = (1.708 * vt(0) + 0.404 - 1.481 * ut(0)) / vt(0)
        Dim cr As Double = (4 - ur(0) - 10 * vr(0)) / vr(0)
        Dim dr As Double = (1.708 * vr(0) + 0.404 - 1.481 * ur(0)) / vr(0)

        Dim Ra As Double = 0
        For j As Integer = 1 To 8
            Dim c As Double = (4 - ut(j) - 10 * vt(j)) / vt(j)
            Dim d As Double = (1.708 * vt(j) + 0.404 - 1.481 * ut(j)) / vt(j)
            Dim den As Double = 16.518 + 1.481 * cr / ck * c - dr / dk * d
            Dim uk As Double = (10.872 + 0.404 * cr / ck * c - 4 * dr / dk * d) / den
            Dim vk As Double = 5.52 / den

            Dim Wt As Double = 25 * Yt(j) ^ (1 / 3) - 17
            Dim Wr As Double = 25 * Yr(j) ^ (1 / 3) - 17
            Dim dU As Double = 13 * Wt * (uk - ur(0)) - 13 * Wr * (ur(j) - ur(0))
            Dim dV As Double = 13 * Wt * (vk - vr(0)) - 13 * Wr * (vr(j) - vr(0))
            Ra += 100 - 4.6 * Math.Sqrt(dU * dU + dV * dV + (Wt - Wr) ^ 2)
        Next
        Return Ra / 8
    End Function

    ''' <summary>
    ''' Y (the illuminant scaled to Y = 100) and CIE 1960 u, v of sample j (0 = the illuminant).
    ''' </summary>
    Private Shared Sub GetYuv(ByVal S() As Double, ByVal j As Integer, ByRef Y As Double, ByRef u As Double, ByRef v As Double)
        Dim CMF As New clsColorInfo.clsColorMatchingFunction
        Dim X, Z, Yw As Double
        Y = 0
        For i As Integer = 0 To GridCount - 1
            Dim wv As Double = (380 + 5 * i) / 1000.0
            Dim R As Double = If(j = 0, 1.0, TableAt(380 + 5 * i, j))
            X += S(i) * R * CMF.GetXbar(wv)
            Y += S(i) * R * CMF.GetYbar(wv)
            Z += S(i) * R * CMF.GetZbar(wv)
            Yw += S(i) * CMF.GetYbar(wv)
        Next
        u = 4 * X / (X + 15 * Y + 3 * Z)
        v = 6 * Y / (X + 15 * Y + 3 * Z)
        Y = 100 * Y / Yw
    End Sub

    ''' <summary>
    ''' Column Col of TCSTable at nm (Col 1 to 8), or of DaylightTable (Col -1 to -3 for S0 to S2).
    ''' </summary>
    Private Shared Function TableAt(ByVal nm As Integer, ByVal Col As Integer) As Double
        Dim r As Integer = (nm - 380) \ 10
        Dim f As Double = ((nm - 380) Mod 10) / 10.0
        Dim r2 As Integer = Math.Min(r + 1, 40)
        If Col > 0 Then Return TCSTable(r, Col) + f * (TCSTable(r2, Col) - TCSTable(r, Col))
        Return DaylightTable(r, -Col - 1) + f * (DaylightTable(r2, -Col - 1) - DaylightTable(r, -Col - 1))
    End Function

    ''' <summary>
    ''' Relative spectral power of the reference illuminant: Planck's law below 5000 K, the CIE
    ''' daylight of that temperature from 5000 K.
    ''' </summary>
    Private Shared Function ReferenceSpectrum(ByVal CCT As Double, ByVal nm As Integer) As Double
        If CCT < 5000 Then
            Dim wv As Double = nm / 1000.0
            Return 1 / (wv ^ 5 * (Math.Exp(14388 / (wv * CCT)) - 1))
        End If
        Dim xD As Double
        If CCT <= 7000 Then
            xD = -4.607 * 10 ^ 9 / CCT ^ 3 + 2.9678 * 10 ^ 6 / CCT ^ 2 + 99.11 / CCT + 0.244063
        Else
            xD = -2.0064 * 10 ^ 9 / CCT ^ 3 + 1.9018 * 10 ^ 6 / CCT ^ 2 + 247.48 / CCT + 0.23704
        End If
        Dim yD As Double = -3 * xD * xD + 2.87 * xD - 0.275
        Dim M As Double = 0.0241 + 0.2562 * xD - 0.7341 * yD
        Dim M1 As Double = (-1.3515 - 1.7703 * xD + 5.9114 * yD) / M
        Dim M2 As Double = (0.03 - 31.4424 * xD + 30.0717 * yD) / M
        Return TableAt(nm, -1) + M1 * TableAt(nm, -2) + M2 * TableAt(nm, -3)
    End Function

End Class
