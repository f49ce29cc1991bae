''' <summary>
''' Holds one sampled spectrum as a wavelength array and a relative intensity array, and derives its
''' CIE 1931 tristimulus values, chromaticity and a display RGB as soon as it is built. The
''' wavelengths are scaled so that multiplying by 1000 gives the nanometre keys of the
''' colour-matching tables. Each constructor that takes data passes it to GenerateColorInfo, which
''' copies the arrays through InputData and then runs Get1931XYZ; that method integrates interval by
''' interval through AccumulateXYZ and the nested clsColorMatchingFunction table. The arithmetic
''' operators and Resample read copies through GetArrayData and build new instances, so colour
''' values are recomputed from the new spectrum while the operands keep their data. Shared helpers
''' convert between chromaticity spaces, estimate correlated colour temperature, mix stored XYZ
''' values and convert between radiometric and photometric spectra, and CRI is filled only when
''' RefreshCRI is called.
''' </summary>
<Serializable()> Public Class clsColorInfo
#Region "Folder of Private Data members"
    ''' <summary>
    ''' Number of samples in the stored spectrum, taken from the intensity array length in
    ''' InputData; GetAllIntegrationValue loops over it.
    ''' </summary>
    Private mSamplingPntCount As Integer
    ''' <summary>
    ''' Private copy of the sample wavelengths made in InputData. The integration steps take each
    ''' neighbouring pair as one interval, so a reversed order would give negative areas.
    ''' </summary>
    Private mWavelengthDataArray As Double()
    ''' <summary>
    ''' Relative intensities, one per wavelength at the same index. The operators and Resample clamp
    ''' their results to zero or above before building a new instance from them.
    ''' </summary>
    Private mRelativeValueDataArray As Double()
    ''' <summary>
    ''' Last result of the trapezoid sum in GetAllIntegrationValue, which returns it directly while
    ''' mDataChanged is false.
    ''' </summary>
    Private mIntegratedValue As Double
    ''' <summary>
    ''' Flag tested by GetAllIntegrationValue to decide whether mIntegratedValue can be reused;
    ''' InputData sets it to True whenever new data arrive.
    ''' </summary>
    Private mDataChanged As Object = True

    ''' <summary>
    ''' RGB channels written by Get1931XYZ. The brightest channel is scaled to 255 times
    ''' mBrightnessGrid, and negative channels are clamped to 0.
    ''' </summary>
    Private mColorR As Integer = 0
    Private mColorG As Integer = 0
    Private mColorB As Integer = 0
    Private mCIEx As Double = 0
    Private mCIEy As Double = 0
    Private mCIEUp As Double = 0.0
    Private mCIEVp As Double = 0.0
    Private mXYZ_X As Double = 0
    Private mXYZ_Y As Double = 0
    Private mXYZ_Z As Double = 0
    Private mUVW_Up As Double = 0
    Private mUVW_Vp As Double = 0
    Private mUVW_Wp As Double = 0
    ''' <summary>
    ''' Colour rendering index, which stays 0 until RefreshCRI stores a result; the CRI property
    ''' exposes it.
    ''' </summary>
    Private mCRI As Double = 0.0
    Private TotalFlux As Double
    ''' <summary>
    ''' Scale applied to the brightest RGB channel in Get1931XYZ. At 1.0 the largest channel becomes
    ''' exactly 255, which keeps RGBColor within the range Color.FromArgb accepts.
    ''' </summary>
    Private mBrightnessGrid As Double = 1.0
    ''' <summary>
    ''' Set to True after Get1931XYZ finishes the RGB conversion and to False when ErrorColor is
    ''' raised; an all-zero XYZ result leaves it as it was.
    ''' </summary>
    Private mCorrectColorOrNot As Boolean = True 'to determine if this is a physical color or not
#End Region

#Region "Error Event"
    ''' <summary>
    ''' Raised by Get1931XYZ when any step of the conversion throws; the class handles its own event
    ''' just below.
    ''' </summary>
    Public Event ErrorColor()
    ''' <summary>
    ''' Records the failure on the instance instead of letting it reach the constructor's caller, so
    ''' a bad spectrum still yields an object whose flag reads False.
    ''' </summary>
    Private Sub clsColorInfo_ErrorColor() Handles Me.ErrorColor
        mCorrectColorOrNot = False
    End Sub
#End Region

#Region "Constructors"
    'for cie1931
    Private TristimulusValues1931Wavelength() As Double = New Double() {380, 385, 390, 395, 400, _
                                                                        405, 410, 415, 420, 425, _
                                                                        435, 440, 445, 450, 455, _
                                                                        460, 465, 470, 475, 480, _
                                                                        485, 490, 495, 500, 505, _
                                                                        510, 515, 520, 525, 530, _
                                                                        535, 540, 545, 550, 555, _
                                                                        560, 565, 570, 575, 580, _
                                                                        585, 590, 595, 600, 605, _
                                                                        610, 615, 620, 625, 630, _
                                                                        635, 640, 645, 650, 655, _
                                                                        660, 665, 670, 675, 680, _
                                                                        685, 690, 695, 700, 705, _
                                                                        710, 715, 720, 725, 730, _
                                                                        735, 740, 745, 750, 755, _
                                                                        760, 765, 770, 775, 780}
    'for cie1931
    Private TristimulusValues1931X() As Double = New Double() {0.0014, 0.0022, 0.0042, 0.0076, 0.0143, _
                                                                0.0232, 0.0435, 0.0776, 0.1344, 0.2148, _
                                                                0.2839, 0.3285, 0.3483, 0.3481, 0.3362, _
                                                                0.3187, 0.2908, 0.2511, 0.1954, 0.1421, _
                                                                0.0956, 0.058, 0.032, 0.0147, 0.0049, _
                                                                0.0024, 0.0093, 0.0291, 0.0633, 0.1096, _
                                                                0.1655, 0.2257, 0.2904, 0.3597, 0.4334, _
                                                                0.5121, 0.5945, 0.6784, 0.7621, 0.8425, _
                                                                0.9163, 0.9786, 1.0263, 1.0567, 1.0622, _
                                                                1.0456, 1.0026, 0.9384, 0.8544, 0.7514, _
                                                                0.6424, 0.5419, 0.4479, 0.3608, 0.2835, _
                                                                0.2187, 0.1649, 0.1212, 0.0874, 0.0636, _
                                                                0.0468, 0.0329, 0.0227, 0.0158, 0.0114, _
                                                                0.0081, 0.0058, 0.0041, 0.0029, 0.002, _
                                                                0.0014, 0.001, 0.0007, 0.0005, 0.0003, _
                                                                0.0002, 0.0002, 0.0001, 0.0001, 0.0001, _
                                                                0}
    'for cie1931
    Private TristimulusValues1931Y() As Double = New Double() {0, 0.0001, 0.0001, 0.0002, 0.0004, _
                                                                0.0006, 0.0012, 0.0022, 0.004, 0.0073, _
                                                                0.0116, 0.0168, 0.023, 0.0298, 0.038, _
                                                                0.048, 0.06, 0.0739, 0.091, 0.1126, _
                                                                0.139, 0.1693, 0.208, 0.2586, 0.323, _
                                                                0.4073, 0.503, 0.6082, 0.71, 0.7932, _
                                                                0.862, 0.9149, 0.954, 0.9803, 0.995, _
                                                                1, 0.995, 0.9786, 0.952, 0.9154, 0.87, _
                                                                0.8163, 0.757, 0.6949, 0.631, 0.5668, _
                                                                0.503, 0.4412, 0.381, 0.321, 0.265, _
                                                                0.217, 0.175, 0.1382, 0.107, 0.0816, _
                                                                0.061, 0.0446, 0.032, 0.0232, 0.017, _
                                                                0.0119, 0.0082, 0.0057, 0.0041, 0.0029, _
                                                                0.0021, 0.0015, 0.001, 0.0007, 0.0005, _
                                                                0.0004, 0.0002, 0.0002, 0.0001, 0.0001, _
                                                                0.0001, 0, 0, 0, 0}
    'for cie1931
    Private TristimulusValues1931Z() As Double = New Double() {0.0065, 0.0105, 0.0201, 0.0362, 0.0679, _
                                                                0.1102, 0.2074, 0.3713, 0.6456, 1.0391, _
                                                                1.3856, 1.623, 1.7471, 1.7826, 1.7721, _
                                                                1.7441, 1.6692, 1.5281, 1.2876, 1.0419, _
                                                                0.813, 0.6162, 0.4652, 0.3533, 0.272, _
                                                                0.2123, 0.1582, 0.1117, 0.0782, 0.0573, _
                                                                0.0422, 0.0298, 0.0203, 0.0134, 0.0087, _
                                                                0.0057, 0.0039, 0.0027, 0.0021, 0.0018, _
                                                                0.0017, 0.0014, 0.0011, 0.001, 0.0008, _
                                                                0.0006, 0.0003, 0.0002, 0.0002, 0.0001, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0}
    'for cie1964
    Public TristimulusValues1964Wavelength() As Double = New Double() {380, 385, 390, 395, 400, _
                                                                        405, 410, 415, 420, 425, _
                                                                        430, 435, 440, 445, 450, _
                                                                        455, 460, 465, 470, 475, _
                                                                        480, 485, 490, 495, 500, _
                                                                        505, 510, 515, 520, 525, _
                                                                        530, 535, 540, 545, 550, _
                                                                        555, 560, 565, 570, 575, _
                                                                        580, 585, 590, 595, 600, _
                                                                        605, 610, 615, 620, 625, _
                                                                        630, 635, 640, 645, 650, _
                                                                        655, 660, 665, 670, 675, _
                                                                        680, 685, 690, 695, 700, _
                                                                        705, 710, 715, 720, 725, _
                                                                        730, 735, 740, 745, 750, _
                                                                        755, 760, 765, 770, 775, _
                                                                        780}
    'for cie1964
    Public TristimulusValues1964X() As Double = New Double() {0.0002, 0.0007, 0.0024, 0.0072, 0.0191, _
                                                                0.0434, 0.0847, 0.1406, 0.2045, 0.2647, _
                                                                0.3147, 0.3577, 0.3837, 0.3867, 0.3707, _
                                                                0.343, 0.3023, 0.2541, 0.1956, 0.1323, _
                                                                0.0805, 0.0411, 0.0162, 0.0051, 0.0038, _
                                                                0.0154, 0.0375, 0.0714, 0.1177, 0.173, _
                                                                0.2365, 0.3042, 0.3768, 0.4516, 0.5298, _
                                                                0.6161, 0.7052, 0.7938, 0.8787, 0.9512, _
                                                                1.0142, 1.0743, 1.1185, 1.1343, 1.124, _
                                                                1.0891, 1.0305, 0.9507, 0.8563, 0.7549, _
                                                                0.6475, 0.5351, 0.4316, 0.3437, 0.2683, _
                                                                0.2043, 0.1526, 0.1122, 0.0813, 0.0579, _
                                                                0.0409, 0.0286, 0.0199, 0.0138, 0.0096, _
                                                                0.0066, 0.0046, 0.0031, 0.0022, 0.0015, _
                                                                0.001, 0.0007, 0.0005, 0.0004, 0.0003, _
                                                                0.0002, 0.0001, 0.0001, 0.0001, 0, _
                                                                0}
    'for cie1964
    Public TristimulusValues1964Y() As Double = New Double() {0, 0.0001, 0.0003, 0.0008, 0.002, _
                                                                0.0045, 0.0088, 0.0145, 0.0214, 0.0295, _
                                                                0.0387, 0.0496, 0.0621, 0.0747, 0.0895, _
                                                                0.1063, 0.1282, 0.1528, 0.1852, 0.2199, _
                                                                0.2536, 0.2977, 0.3391, 0.3954, 0.4608, _
                                                                0.5314, 0.6067, 0.6857, 0.7618, 0.8233, _
                                                                0.8752, 0.9238, 0.962, 0.9822, 0.9918, _
                                                                0.9991, 0.9973, 0.9824, 0.9556, 0.9152, _
                                                                0.8689, 0.8256, 0.7774, 0.7204, 0.6583, _
                                                                0.5939, 0.528, 0.4618, 0.3981, 0.3396, _
                                                                0.2835, 0.2283, 0.1798, 0.1402, 0.1076, _
                                                                0.0812, 0.0603, 0.0441, 0.0318, 0.0226, _
                                                                0.0159, 0.0111, 0.0077, 0.0054, 0.0037, _
                                                                0.0026, 0.0018, 0.0012, 0.0008, 0.0006, _
                                                                0.0004, 0.0003, 0.0002, 0.0001, 0.0001, _
                                                                0.0001, 0, 0, 0, 0, _
                                                                0}
    'for cie1964
    Public TristimulusValues1964Z() As Double = New Double() {0.0007, 0.0029, 0.0105, 0.0323, 0.086, _
                                                                0.1971, 0.3894, 0.6568, 0.9725, 1.2825, _
                                                                1.5535, 1.7985, 1.9673, 2.0273, 1.9948, _
                                                                1.9007, 1.7454, 1.5549, 1.3176, 1.0302, _
                                                                0.7721, 0.5701, 0.4153, 0.3024, 0.2185, _
                                                                0.1592, 0.112, 0.0822, 0.0607, 0.0431, _
                                                                0.0305, 0.0206, 0.0137, 0.0079, 0.004, _
                                                                0.0011, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0, 0, 0, 0, 0, _
                                                                0}

    ''' <summary>
    ''' Leaves both data arrays as Nothing and all colour values at zero. GetArrayData, the
    ''' operators and the integration methods all index the arrays, so such an instance must not be
    ''' used with them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Uses the spectrum exactly as given, with no resampling or clamping. The arrays are copied,
    ''' so later changes made by the caller do not reach this instance.
    ''' </summary>
    Public Sub New(ByVal WavelengthArray As Double(), ByVal ValueArray As Double())
        GenerateColorInfo(WavelengthArray, ValueArray)
    End Sub

    ''' <summary>
    ''' Resamples the spectrum to SamplingPointCount evenly spaced points between its first and last
    ''' wavelength before computing colour. Example: first 0.38, last 0.78 and count 5 give a step
    ''' of 0.1 and samples at 0.38, 0.48, 0.58, 0.68 and 0.78.
    ''' </summary>
    Public Sub New(ByVal WavelengthArray As Double(), ByVal ValueArray As Double(), ByVal SamplingPointCount As Integer)
        'resampling
        Dim MinWV As Double
        Dim MaxWV As Double
        Dim WvStep As Double
        Dim xx As Double
        Dim yy As Double
        Dim Wavelength() As Double
        Dim Red() As Double
        Dim i As Integer

        ' The range comes from the first and last elements, so the input is taken to be sorted by
        ' wavelength.
        MaxWV = WavelengthArray(UBound(WavelengthArray))
        MinWV = WavelengthArray(0)
        ' The step divides by the count minus 1, so the count must be at least 2.
        WvStep = (MaxWV - MinWV) / (SamplingPointCount - 1)
        ReDim Wavelength(0 To SamplingPointCount - 1)
        ReDim Red(0 To SamplingPointCount - 1)

        For i = 0 To UBound(Wavelength)
            xx = MinWV + i * WvStep
            yy = MathTool.clsFitting.Interpolation(WavelengthArray, ValueArray, xx)
            Wavelength(i) = xx
            ' Clamping every interpolated value to 0 or above keeps the stored spectrum free of
            ' negative intensities.
            Red(i) = Math.Max(0.0, yy)
        Next

        GenerateColorInfo(Wavelength, Red)
    End Sub

    ''' <summary>
    ''' Works like the previous constructor, but the caller chooses the output range, which may be
    ''' wider or narrower than the input. Values there come from MathTool.clsFitting.Interpolation
    ''' and are clamped to at least 0. Example: MinWv 0.38, MaxWv 0.825 and SamplingNum 90 give a
    ''' step of 0.005.
    ''' </summary>
    Public Sub New(ByVal Wv As Double(), ByVal Value As Double(), ByVal MinWv As Double, ByVal MaxWv As Double, ByVal SamplingNum As Integer)
        Dim WvStep As Double
        Dim xx As Double
        Dim yy As Double
        Dim Wavelength() As Double
        Dim Red() As Double
        Dim i As Integer

        WvStep = (MaxWv - MinWv) / (SamplingNum - 1)
        ReDim Wavelength(0 To SamplingNum - 1)
        ReDim Red(0 To SamplingNum - 1)

        For i = 0 To UBound(Wavelength)
            xx = MinWv + i * WvStep
            yy = MathTool.clsFitting.Interpolation(Wv, Value, xx)
            Wavelength(i) = xx
            Red(i) = Math.Max(0.0, yy)
        Next

        GenerateColorInfo(Wavelength, Red)
    End Sub

    ''' <summary>
    ''' InputData must run first, because Get1931XYZ and AccumulateXYZ read the stored fields rather
    ''' than these parameters. The results go straight into the XYZ, chromaticity and RGB fields.
    ''' </summary>
    Private Sub GenerateColorInfo(ByVal WavelengthArray As Double(), ByVal ValueArray As Double())
        InputData(WavelengthArray, ValueArray)
        Get1931XYZ(mXYZ_X, mXYZ_Y, mXYZ_Z, mCIEx, mCIEy, mCIEUp, mCIEVp, mColorR, mColorG, mColorB)
    End Sub

    ''' <summary>
    ''' Cloning both arrays gives this instance its own copies. The sample count follows the
    ''' intensity array, so both arrays are expected to have the same length.
    ''' </summary>
    Private Sub InputData(ByVal WavelengthArray As Double(), ByVal ValueArray As Double())
        mWavelengthDataArray = WavelengthArray.Clone
        mRelativeValueDataArray = ValueArray.Clone
        mSamplingPntCount = mRelativeValueDataArray.Length

        mDataChanged = True
    End Sub

    ''' <summary>
    ''' Computes the area under the stored spectrum with the trapezoid rule over each neighbouring
    ''' pair, so unequal spacing is handled. Example: wavelengths 0.40, 0.41, 0.43 with values 1, 3,
    ''' 1 give (1+3)*0.01/2 + (3+1)*0.02/2 = 0.02 + 0.04 = 0.06. With fewer than two samples the
    ''' loop does not run and the result is 0.
    ''' </summary>
    Public Function GetAllIntegrationValue() As Double
        If Not mDataChanged Then
            GetAllIntegrationValue = mIntegratedValue
            Exit Function
        End If

        Dim ResultTemp As Double = 0
        Dim StepI As Double
        For i As Integer = 0 To mSamplingPntCount - 2
            StepI = mWavelengthDataArray(i + 1) - mWavelengthDataArray(i)
            ResultTemp = ResultTemp + (mRelativeValueDataArray(i) + mRelativeValueDataArray(i + 1)) * StepI / 2.0
        Next
        mIntegratedValue = ResultTemp

        GetAllIntegrationValue = ResultTemp
    End Function

    ''' <summary>
    ''' Uses the same trapezoid rule but assumes even spacing, taking the step from the first pair
    ''' only. End samples count once, inner ones twice, and the total is multiplied by step/2.
    ''' Example: values 1, 2, 3 at step 0.005 give (1 + 4 + 3) * 0.005 / 2 = 0.02. At least two
    ''' samples are needed.
    ''' </summary>
    Public Function GetIntegrationWithFixStep() As Double
        Dim result As Double
        result = mRelativeValueDataArray(0)
        For i As Integer = 1 To UBound(mWavelengthDataArray) - 1
            result = result + mRelativeValueDataArray(i) + mRelativeValueDataArray(i)
        Next
        result = result + mRelativeValueDataArray(UBound(mWavelengthDataArray))
        result = result * (mWavelengthDataArray(1) - mWavelengthDataArray(0)) / 2.0
        Return result
    End Function

    ''' <summary> 
    ''' Purpose		:	Calculate XYZ , CIE and UCS
    ''' </summary> 
    ''' <param name="X">OUT: tristimulus color value X</param>
    ''' <param name="Y">OUT: tristimulus color value Y</param>	
    ''' <param name="Z">OUT: tristimulus color value Z</param>	
    ''' <param name="CIEx">OUT: CIE color value x</param>	
    ''' <param name="CIEy">OUT: CIE color value y</param>	
    ''' <param name="CIEUp">OUT: UCS color value up</param>	
    ''' <param name="CIEVp">OUT: UCS color value vp</param>	
    ''' <param name="ColorR">OUT: color real value: red</param>	
    ''' <param name="ColorG">OUT: color real value: green</param>	
    ''' <param name="ColorB">OUT: color real value: blue</param>	
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Private Sub Get1931XYZ(ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef CIEx As Double, ByRef CIEy As Double, ByRef CIEUp As Double, ByRef CIEVp As Double, ByRef ColorR As Integer, ByRef ColorG As Integer, ByRef ColorB As Integer, Optional ByRef CRI As Double = 0.0)
        Dim BrightnessW As Double
        ' This local hides the TotalFlux field, so nothing in this method writes the field.
        Dim TotalFlux As Double = 0
        Dim U1 As Double
        Dim V1 As Double
        Dim W1 As Double
        Dim U2 As Double
        Dim V2 As Double
        Dim W2 As Double

        ' Each call to AccumulateXYZ adds one interval's integral to the same ByRef totals, so X,
        ' Y and Z must be zeroed before the loop, and repeated calls start from scratch.
        Try
            TotalFlux = 0
            X = 0
            Y = 0
            Z = 0
            For i As Integer = 0 To UBound(mWavelengthDataArray) - 1
                AccumulateXYZ(X, Y, Z, mWavelengthDataArray(i), mWavelengthDataArray(i + 1))
            Next
            ' A spectrum that is zero everywhere, or lies wholly outside the colour-matching
            ' table, would turn every ratio below into NaN. This early exit sets the chromaticity
            ' to 0 and leaves the RGB outputs and mCorrectColorOrNot untouched.
            If X = 0 AndAlso Y = 0 AndAlso Z = 0 Then
                CIEx = 0
                CIEy = 0
                CIEUp = 0
                CIEVp = 0
                Exit Sub
            End If

            ' Chromaticity removes brightness: X = Y = Z = 1 gives x = y = 1/3. The u and v pair
            ' uses the denominator X + 15Y + 3Z with factors 4 and 6, so the same input gives u =
            ' 4/19 ≈ 0.2105 and v = 6/19 ≈ 0.3158.
            CIEx = X / (X + Y + Z)
            CIEy = Y / (X + Y + Z)
            CIEUp = 4 * X / (X + 15 * Y + 3 * Z)
            CIEVp = 6 * Y / (X + 15 * Y + 3 * Z)

            'brightness RGB = xyY in IEC structure
            U1 = X
            V1 = Y
            W1 = Z
            ' These three rows form the linear XYZ-to-sRGB matrix, and no gamma curve is applied
            ' afterwards. For X = Y = Z = 1 the linear channels are 1.2048, 0.9484 and 0.9087.
            U2 = U1 * 3.2406 + V1 * (-1.5372) + W1 * (-0.4986)
            V2 = U1 * -0.9689 + V1 * 1.8758 + W1 * 0.0415
            W2 = U1 * 0.0557 + V1 * (-0.204) + W1 * 1.057

            ' The largest linear channel becomes the divisor, so only the hue survives. The
            ' absolute scale of the spectrum has no effect on the RGB result.
            BrightnessW = U2
            If BrightnessW < V2 Then BrightnessW = V2
            If BrightnessW < W2 Then BrightnessW = W2

            ' Continuing the example, R = 1.2048/1.2048*255 = 255, G = 0.9484/1.2048*255 ≈ 200.7
            ' and B ≈ 192.3, which the Integer assignment rounds to 201 and 192. A zero divisor
            ' makes a ratio infinite or NaN, which cannot be converted to Integer; the resulting
            ' exception is caught below and raised as ErrorColor.
            ColorR = U2 / BrightnessW * mBrightnessGrid * 255
            ColorG = V2 / BrightnessW * mBrightnessGrid * 255
            ColorB = W2 / BrightnessW * mBrightnessGrid * 255
            ' A negative linear channel means the colour lies outside the RGB gamut; it is clipped
            ' to 0 and not reported.
            If ColorR < 0 Then ColorR = 0
            If ColorG < 0 Then ColorG = 0
            If ColorB < 0 Then ColorB = 0

            mCorrectColorOrNot = True

        Catch ex As Exception
            ' The exception is not rethrown, so construction still succeeds. Callers learn of the
            ' failure only through ErrorColor or mCorrectColorOrNot, and the outputs keep whatever
            ' had been assigned before the failure.
            RaiseEvent ErrorColor()
        End Try
    End Sub

    ''' <summary>
    ''' Integrates the spectrum times each CIE 1931 colour-matching function over one interval from
    ''' StartWV to EndWV and adds the results to the ByRef totals. Callers that sum several
    ''' intervals must therefore zero the totals once beforehand.
    ''' </summary>
    Private Sub AccumulateXYZ(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal StartWV As Double, ByVal EndWV As Double)
        Dim step1 As Double
        Dim v As Double
        Dim i As Integer
        Dim ColorMatchFun As clsColorMatchingFunction

        ' Sub-samples aim for a spacing of 0.0001 wavelength units, which is 0.1 nm after scaling
        ' by 1000, bounded to between 11 and 200 points. Example: an interval of 0.005 gives 50
        ' points, 0.0005 gives 5 raised to 11, and 0.05 gives 500 cut to 200.
        step1 = 0.0001
        v = (EndWV - StartWV) / step1
        ' A new table object is built for every interval, so clsColorMatchingFunction.New runs
        ' once per call.
        ColorMatchFun = New clsColorMatchingFunction

        Dim tw As Integer
        Dim tdelt As Double
        Dim tv As Double
        tw = CInt(v)
        tw = Math.Min(Math.Max(tw, 11), 200)

        Dim wv() As Double
        Dim vx() As Double
        Dim vy() As Double
        Dim vz() As Double

        ReDim wv(tw - 1)
        ReDim vx(tw - 1)
        ReDim vy(tw - 1)
        ReDim vz(tw - 1)
        ' tw points with tw minus 1 gaps place the first and last sub-samples exactly on StartWV
        ' and EndWV. Neighbouring intervals therefore share a boundary point without counting any
        ' area twice.
        tdelt = (EndWV - StartWV) / (tw - 1)
        For i = 0 To tw - 1
            wv(i) = StartWV + i * tdelt
            ' The spectrum is interpolated from the stored arrays, so sub-samples between original
            ' points follow MathTool.clsFitting.Interpolation; each colour-matching weight is read
            ' at the same wavelength.
            tv = MathTool.clsFitting.Interpolation(mWavelengthDataArray, mRelativeValueDataArray, wv(i))
            vx(i) = ColorMatchFun.GetXbar(wv(i)) * tv
            vy(i) = ColorMatchFun.GetYbar(wv(i)) * tv
            vz(i) = ColorMatchFun.GetZbar(wv(i)) * tv
        Next

        ' Applies the trapezoid sum over the tw minus 1 sub-intervals, using the same step tdelt
        ' for all three totals.
        For i = 0 To UBound(vy) - 1
            x = x + (vx(i) + vx(i + 1)) * tdelt / 2.0
            y = y + (vy(i) + vy(i + 1)) * tdelt / 2.0
            z = z + (vz(i) + vz(i + 1)) * tdelt / 2.0
        Next
    End Sub

    ''' <summary>
    ''' Looks up the CIE 1931 functions in the class's 5 nm tables. A wavelength above 0.78 or below
    ''' 0.38 gives zeros; any other is multiplied by 1000 and interpolated in nanometres, so 0.55 is
    ''' looked up as 550.
    ''' </summary>
    Private Sub GetXbyWavelengthCIE1931(ByVal wavelength As Double, ByRef ResultX As Double, ByRef ResultY As Double, ByRef ResultZ As Double)
        If wavelength > 0.78 Or wavelength < 0.38 Then
            ResultX = 0
            ResultY = 0
            ResultZ = 0
            Exit Sub
        End If

        ResultX = MathTool.clsFitting.Interpolation(TristimulusValues1931Wavelength, TristimulusValues1931X, wavelength * 1000)
        ResultY = MathTool.clsFitting.Interpolation(TristimulusValues1931Wavelength, TristimulusValues1931Y, wavelength * 1000)
        ResultZ = MathTool.clsFitting.Interpolation(TristimulusValues1931Wavelength, TristimulusValues1931Z, wavelength * 1000)
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Built from the integer channels stored by Get1931XYZ. Color.FromArgb with three arguments
    ''' gives an opaque colour and throws if a channel is outside 0 to 255.
    ''' </summary>
    Public ReadOnly Property RGBColor() As System.Drawing.Color
        Get
            RGBColor = Color.FromArgb(mColorR, mColorG, mColorB)
        End Get
    End Property
    ''' <summary>
    ''' PointF stores Single values, so the Double chromaticity loses precision here.
    ''' </summary>
    Public ReadOnly Property CIExy() As PointF
        Get
            CIExy = New PointF(mCIEx, mCIEy)
        End Get
    End Property
    ''' <summary>
    ''' Goes through the same Single conversion; the pair holds the u and v computed in Get1931XYZ
    ''' with factors 4 and 6 over X + 15Y + 3Z.
    ''' </summary>
    Public ReadOnly Property CIEuv() As PointF
        Get
            CIEuv = New PointF(mCIEUp, mCIEVp)
        End Get
    End Property
    ''' <summary>
    ''' Returns the value last stored by a RefreshCRI overload, and 0 if neither has run.
    ''' </summary>
    Public ReadOnly Property CRI() As Double
        Get
            CRI = Me.mCRI
        End Get
    End Property
#End Region

#Region "Overload Operator"
    ''' <summary>
    ''' overload operator double * ClsColorInfo
    ''' </summary>
    ''' <param name="n"></param>
    ''' <param name="ci"></param>
    ''' <returns></returns>
    Public Shared Operator *(ByVal n As Double, ByVal ci As clsColorInfo) As clsColorInfo
        ' Scales every intensity by n and builds a new instance, which recomputes XYZ and the
        ' rest. Because Get1931XYZ divides RGB by its brightest channel, any positive n leaves RGB
        ' and chromaticity unchanged and only scales XYZ. No clamp is applied here, so a negative
        ' n yields negative intensities.
        Dim rci As clsColorInfo
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim i As Integer

        ' A Nothing operand gives Nothing rather than an exception, so chained expressions pass
        ' Nothing along.
        If ci Is Nothing Then Return Nothing

        ' GetArrayData returns copies, so changing tlist2 leaves ci untouched.
        ci.GetArrayData(tlist1, tlist2)
        For i = 0 To UBound(tlist2)
            tlist2(i) = n * tlist2(i)
        Next
        rci = New clsColorInfo(tlist1, tlist2)

        Return rci
    End Operator
    ''' <summary>
    ''' Delegates to the n * ci form, so both argument orders behave the same.
    ''' </summary>
    Public Shared Operator *(ByVal ci As clsColorInfo, ByVal n As Double) As clsColorInfo
        Return n * ci
    End Operator

    ''' <summary>
    ''' overload operator double - clsColorinfo
    ''' </summary>
    ''' <param name="n"></param>
    ''' <param name="ci"></param>
    ''' <returns></returns>
    Public Shared Operator -(ByVal n As Double, ByVal ci As clsColorInfo) As clsColorInfo
        ' Reflects each intensity about n and clamps at 0. Example: n = 1 with intensities 0.2,
        ' 0.8 and 1.5 gives 0.8, 0.2 and 0.
        Dim rci As clsColorInfo
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim i As Integer

        If ci Is Nothing Then Return Nothing

        ci.GetArrayData(tlist1, tlist2)
        For i = 0 To UBound(tlist2)
            tlist2(i) = Math.Max(n - tlist2(i), 0.0)
        Next
        rci = New clsColorInfo(tlist1, tlist2)

        Return rci
    End Operator
    ''' <summary>
    ''' overload operator clsColorInfo - double 
    ''' </summary>
    ''' <param name="ci"></param>
    ''' <param name="n"></param>
    ''' <returns></returns>
    Public Shared Operator -(ByVal ci As clsColorInfo, ByVal n As Double) As clsColorInfo
        ' Lowers every intensity by n and clamps at 0. Example: n = 0.3 with intensities 0.2 and
        ' 0.8 gives 0 and 0.5.
        Dim rci As clsColorInfo
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim i As Integer

        If ci Is Nothing Then Return Nothing

        ci.GetArrayData(tlist1, tlist2)
        For i = 0 To UBound(tlist2)
            tlist2(i) = Math.Max(tlist2(i) - n, 0.0)
        Next
        rci = New clsColorInfo(tlist1, tlist2)

        Return rci
    End Operator
    ''' <summary>
    ''' overload operator clsColorInfo - clsColorInfo
    ''' </summary>
    ''' <param name="ci1"></param>
    ''' <param name="ci2"></param>
    ''' <returns></returns>
    Public Shared Operator -(ByVal ci1 As clsColorInfo, ByVal ci2 As clsColorInfo) As clsColorInfo
        ' Forms the pointwise difference of two spectra, clamped at 0. A shared grid is recognised
        ' only by equal first wavelength, last wavelength and sample count; inner points are not
        ' compared.
        Dim tci1 As clsColorInfo
        Dim tci2 As clsColorInfo
        Dim MW As Double
        Dim IW As Double
        Dim NumOnChip As Integer
        Dim wavelength() As Double
        Dim Intensity() As Double
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim rci As clsColorInfo
        Dim i As Integer
        Dim tlist3() As Double
        Dim tlist4() As Double

        If ci1 Is Nothing OrElse ci2 Is Nothing Then Return Nothing

        ci1.GetArrayData(tlist1, tlist3)
        ci2.GetArrayData(tlist2, tlist4)

        If tlist1(0) = tlist2(0) AndAlso tlist1(UBound(tlist1)) = tlist2(UBound(tlist2)) AndAlso UBound(tlist1) = UBound(tlist2) Then
            For i = 0 To UBound(tlist1)
                tlist3(i) = tlist3(i) - tlist4(i)
                tlist3(i) = Math.Max(tlist3(i), 0.0)
            Next
            rci = New clsColorInfo(tlist1, tlist3)
            Return rci
        End If

        ' Otherwise both spectra are resampled onto one grid covering the union of their ranges.
        ' The point count is the range divided by 0.005, rounded to Integer, so the real step is
        ' range/(count-1). Example: 0.38 to 0.78 gives 80 points with a step of 0.4/79 ≈ 0.00506.
        MW = Math.Max(tlist1(UBound(tlist1)), tlist2(UBound(tlist2)))
        IW = Math.Min(tlist1(0), tlist2(0))
        NumOnChip = (MW - IW) / 0.005
        ReDim wavelength(0 To NumOnChip - 1)
        ReDim Intensity(0 To NumOnChip - 1)

        ' Resample replaces tci1 and tci2 with new instances on the shared grid, so ci1 and ci2
        ' keep their data. Each resampled value is clamped to at least 0.
        tci1 = ci1.Clone
        tci2 = ci2.Clone
        Resample(tci1, IW, MW, NumOnChip)
        Resample(tci2, IW, MW, NumOnChip)
        tci1.GetArrayData(tlist1, tlist3)
        tci2.GetArrayData(tlist2, tlist4)

        ' tlist1 and tlist2 now hold the same grid, so one index pairs equal wavelengths.
        For i = 0 To UBound(tlist1)
            tlist3(i) = tlist3(i) - tlist4(i)
            tlist3(i) = Math.Max(tlist3(i), 0.0)
        Next

        rci = New clsColorInfo(tlist1, tlist3)
        Return rci
    End Operator

    'adding functions
    Public Shared Operator +(ByVal n As Double, ByVal ci As clsColorInfo) As clsColorInfo
        ' Adds n to every intensity and clamps at 0, so a negative n acts like subtraction.
        ' Example: n = -0.5 with intensities 0.2 and 0.8 gives 0 and 0.3.
        Dim rci As clsColorInfo
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim i As Integer

        If ci Is Nothing Then Return Nothing

        ci.GetArrayData(tlist1, tlist2)
        For i = 0 To UBound(tlist2)
            tlist2(i) = Math.Max(n + tlist2(i), 0.0)
        Next
        rci = New clsColorInfo(tlist1, tlist2)

        Return rci
    End Operator
    ''' <summary>
    ''' Delegates to the n + ci form, so both argument orders give the same result.
    ''' </summary>
    Public Shared Operator +(ByVal ci As clsColorInfo, ByVal n As Double) As clsColorInfo
        Return n + ci
    End Operator

    Public Shared Operator +(ByVal ci1 As clsColorInfo, ByVal ci2 As clsColorInfo) As clsColorInfo
        ' Forms the pointwise sum of two spectra, using the same grid test and union resampling as
        ' the subtraction operator. The clamp matters only if an input held negative values.
        Dim tci1 As clsColorInfo
        Dim tci2 As clsColorInfo
        Dim MW As Double
        Dim IW As Double
        Dim NumOnChip As Integer
        Dim wavelength() As Double
        Dim Intensity() As Double
        Dim tlist1() As Double
        Dim tlist2() As Double
        Dim rci As clsColorInfo
        Dim i As Integer
        Dim tlist3() As Double
        Dim tlist4() As Double

        If ci1 Is Nothing OrElse ci2 Is Nothing Then Return Nothing

        ci1.GetArrayData(tlist1, tlist3)
        ci2.GetArrayData(tlist2, tlist4)

        If tlist1(0) = tlist2(0) AndAlso tlist1(UBound(tlist1)) = tlist2(UBound(tlist2)) AndAlso UBound(tlist1) = UBound(tlist2) Then
            For i = 0 To UBound(tlist1)
                tlist3(i) = tlist3(i) + tlist4(i)
                tlist3(i) = Math.Max(tlist3(i), 0.0)
            Next
            rci = New clsColorInfo(tlist1, tlist3)
            Return rci
        End If

        MW = Math.Max(tlist1(UBound(tlist1)), tlist2(UBound(tlist2)))
        IW = Math.Min(tlist1(0), tlist2(0))
        NumOnChip = (MW - IW) / 0.005
        ReDim wavelength(0 To NumOnChip - 1)
        ReDim Intensity(0 To NumOnChip - 1)

        tci1 = ci1.Clone
        tci2 = ci2.Clone
        Resample(tci1, IW, MW, NumOnChip)
        Resample(tci2, IW, MW, NumOnChip)
        tci1.GetArrayData(tlist1, tlist3)
        tci2.GetArrayData(tlist2, tlist4)

        For i = 0 To UBound(tlist1)
            tlist3(i) = tlist3(i) + tlist4(i)
            tlist3(i) = Math.Max(tlist3(i), 0.0)
        Next

        rci = New clsColorInfo(tlist1, tlist3)
        Return rci
    End Operator

    ''' <summary>
    ''' overload Resample function
    ''' </summary>
    ''' <param name="ci"></param>
    ''' <param name="MinWV"></param>
    ''' <param name="MaxWV"></param>
    ''' <param name="SamplingNum"></param>
    ''' <remarks></remarks>
    Public Shared Sub Resample(ByRef ci As clsColorInfo, ByVal MinWV As Double, ByVal MaxWV As Double, ByVal SamplingNum As Integer)
        ' Replaces the caller's variable with a new instance sampled at SamplingNum evenly spaced
        ' wavelengths from MinWV to MaxWV, interpolated from the old spectrum and clamped at 0.
        ' The old object is not modified, so other references to it still see the old data.
        ' SamplingNum must be at least 2. Example: 0.38 to 0.825 with 90 points gives a step of
        ' 0.005.
        Dim OrgWavelength() As Double
        Dim OrgIntensity() As Double
        Dim wavelength() As Double
        Dim Intensity() As Double
        Dim WvStep As Double
        Dim xx As Double
        Dim yy As Double
        Dim i As Integer

        ReDim wavelength(0 To SamplingNum - 1)
        ReDim Intensity(0 To SamplingNum - 1)

        ci.GetArrayData(OrgWavelength, OrgIntensity)

        WvStep = (MaxWV - MinWV) / (SamplingNum - 1)

        For i = 0 To UBound(wavelength)
            xx = MinWV + i * WvStep
            yy = MathTool.clsFitting.Interpolation(OrgWavelength, OrgIntensity, xx)
            wavelength(i) = xx
            Intensity(i) = Math.Max(0.0, yy)
        Next

        ci = New clsColorInfo(wavelength, Intensity)
    End Sub
#End Region

#Region "Color Calculator"

    ''' <summary>
    ''' integration color mixing
    ''' </summary>
    ''' <param name="WeightList">weight of each channel in integration</param>
    ''' <param name="ColorList">color information of each channel in integration</param>
    ''' <param name="ColorR">OUT: red</param>
    ''' <param name="ColorG">OUT: green</param>
    ''' <param name="ColorB">OUT: blue</param>
    ''' <param name="CIEx">OUT: cie_x</param>
    ''' <param name="CIEy">OUT: cie_y</param>
    ''' <remarks></remarks>
    Public Shared Sub ColorMix(ByVal WeightList() As Double, ByVal ColorList() As clsColorInfo, ByRef ColorR As Integer, ByRef ColorG As Integer, ByRef ColorB As Integer, ByRef CIEx As Double, ByRef CIEy As Double)
        ' Mixes by adding each colour's stored XYZ times its weight, so weights act on absolute
        ' tristimulus values: at equal weight, a spectrum twice as bright counts twice as much.
        ' WeightList sets the loop length, and ColorList must have at least as many entries. The
        ' weights need not sum to 1, since chromaticity and RGB are both ratios. Example: XYZ (1,
        ' 0, 0) and (0, 1, 0) with weights 1 and 1 give x = 0.5, y = 0.5.
        Dim U1, U2, V1, V2, W1, W2 As Double
        Dim BrightnessW As Double
        Dim TotalWeight As Double = 0
        Dim U As Double = 0
        Dim V As Double = 0
        Dim W As Double = 0
        Dim MixedU As Double = 0
        Dim MixedV As Double = 0
        Dim MixedW As Double = 0
        Dim i As Integer

        For i = 0 To UBound(WeightList)
            TotalWeight += WeightList(i)
            MixedU += WeightList(i) * ColorList(i).mXYZ_X
            MixedV += WeightList(i) * ColorList(i).mXYZ_Y
            MixedW += WeightList(i) * ColorList(i).mXYZ_Z
        Next

        ' If the mixed XYZ sum to 0, for instance because all weights are zero, these ratios
        ' become NaN and the Integer conversions below throw; nothing in this method catches that.
        CIEx = MixedU / (MixedU + MixedV + MixedW)
        CIEy = MixedV / (MixedU + MixedV + MixedW)

        U1 = MixedU
        V1 = MixedV
        W1 = MixedW
        ' Applies the same linear XYZ-to-sRGB matrix and max-channel normalisation as Get1931XYZ,
        ' but without the mBrightnessGrid factor, so a positive brightest channel always comes out
        ' as 255.
        U2 = U1 * 3.2406 + V1 * (-1.5372) + W1 * (-0.4986)
        V2 = U1 * (-0.9689) + V1 * (1.8758) + W1 * (0.0415)
        W2 = U1 * (0.0557) + V1 * (-0.204) + W1 * (1.057)

        BrightnessW = U2
        If BrightnessW < V2 Then BrightnessW = V2
        If BrightnessW < W2 Then BrightnessW = W2

        ColorR = U2 / BrightnessW * 255
        ColorG = V2 / BrightnessW * 255
        ColorB = W2 / BrightnessW * 255
        If ColorR < 0 Then ColorR = 0
        If ColorG < 0 Then ColorG = 0
        If ColorB < 0 Then ColorB = 0
    End Sub

    ''' <summary> 
    ''' Purpose		:	Add the ColorRGB and CIE
    ''' </summary> 
    ''' <param name="Weight1">Input:	Weight for Color1	</param>
    ''' <param name="Color1">Input:		Input the Color 1	</param>
    ''' <param name="Weight2">Input:	Weight for Color2	</param>
    ''' <param name="Color2">Input:		Input the Color 2	</param>
    ''' <param name="ColorR">Output:		Red color	</param>
    ''' <param name="ColorG">Output:		Green color	</param>
    ''' <param name="ColorB">Output:		Blue color	</param>
    ''' <param name="CIEx">Output:		CIE ColorCoordinate X	</param>
    ''' <param name="CIEy">Output:		CIE ColorCoordinate Y	</param>
    ''' <remarks></remarks>
    Public Shared Sub ColorMix(ByVal Weight1 As Double, ByVal Color1 As clsColorInfo, ByVal Weight2 As Double, ByVal Color2 As clsColorInfo, ByRef ColorR As Integer, ByRef ColorG As Integer, ByRef ColorB As Integer, ByRef CIEx As Double, ByRef CIEy As Double)
        ' Wraps the two colours into arrays so that the general overload does the work.
        Dim tWeight As Double() = New Double() {Weight1, Weight2}
        Dim tColor As clsColorInfo() = New clsColorInfo() {Color1, Color2}

        ColorMix(tWeight, tColor, ColorR, ColorG, ColorB, CIEx, CIEy)
    End Sub

#Region "copy from CIE1931toRGB.vb"

    Private Sub ErrorColorMsg()
    End Sub

    ''' <summary> 
    ''' Purpose		:	Generate a color ribbon or rgb table 
    ''' </summary> 
    ''' <param name="CIEx1">IN: CIE color1 value x</param>
    ''' <param name="CIEy1">IN: CIE color1 value y</param>
    ''' <param name="CIEx2">IN: CIE color2 value x</param>
    ''' <param name="CIEy2">IN: CIE color2 value y</param>
    ''' <param name="ExportDataCount">IN: number of exported colors</param>
    ''' <param name="RGBColorRibbonR">OUT: color RGB color ribbon r value array</param>
    ''' <param name="RGBColorRibbonG">OUT: color RGB color ribbon g value array</param>
    ''' <param name="RGBColorRibbonB">OUT: color RGB color ribbon b value array</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Sub GenerateColorRibbon(ByVal CIEx1 As Double, ByVal CIEy1 As Double, ByVal CIEx2 As Double, ByVal CIEy2 As Double, ByVal ExportDataCount As Integer, ByRef RGBColorRibbonR As Integer(), ByRef RGBColorRibbonG As Integer(), ByRef RGBColorRibbonB As Integer())
        ' Samples ExportDataCount colours along the straight line between two chromaticities, at
        ' the centres of equal segments, so neither endpoint itself is included. Example: x from
        ' 0.3 to 0.5 with 4 colours gives a step of 0.05 and samples at 0.325, 0.375, 0.425 and
        ' 0.475. The output arrays are reallocated to the count, discarding any earlier contents.
        Dim i As Integer
        Dim dStepX As Double
        Dim dStepY As Double
        Dim dx As Double 'CIEx1
        Dim dy As Double 'CIEy1

        ReDim RGBColorRibbonR(0 To ExportDataCount - 1)
        ReDim RGBColorRibbonG(0 To ExportDataCount - 1)
        ReDim RGBColorRibbonB(0 To ExportDataCount - 1)
        dStepX = (CIEx2 - CIEx1) / ExportDataCount
        dStepY = (CIEy2 - CIEy1) / ExportDataCount
        dx = CIEx1 + 0.5 * dStepX
        dy = CIEy1 + 0.5 * dStepY

        Try
            ' Any exception from GetRGBbyCIExy is replaced by a new Exception with the message
            ' "fail" and no inner exception. The ByRef arrays are then left partly filled.
            For i = 0 To ExportDataCount - 1
                GetRGBbyCIExy(dx, dy, RGBColorRibbonR(i), RGBColorRibbonG(i), RGBColorRibbonB(i))
                dx = dx + dStepX
                dy = dy + dStepY
            Next
        Catch ex As Exception
            Throw New Exception("fail")
        End Try
    End Sub

    ''' <summary> 
    ''' Purpose		:	reresentative of CalIntensityBuffer
    ''' </summary> 
    ''' <param name="CIEx">IN: CIE color1 value x</param>
    ''' <param name="CIEy">IN: CIE color1 value y</param>
    ''' <param name="ValueR">OUT: RGB color r</param>
    ''' <param name="ValueG">OUT: RGB color g</param>
    ''' <param name="ValueB">OUT: RGB color b</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Sub GetRGBbyCIExy(ByVal CIEx As Double, ByVal CIEy As Double, ByRef ValueR As Integer, ByRef ValueG As Integer, ByRef ValueB As Integer)
        ' Treats (x, y, 1 - x - y) as XYZ, which is the true XYZ divided by X + Y + Z. Since the
        ' result is divided by the brightest channel, that scale does not matter: x = y = 1/3
        ' gives the same 255, 201, 192 as X = Y = Z = 1 in Get1931XYZ.
        Dim dx As Double
        Dim dy As Double
        Dim dz As Double
        Dim U1 As Double
        Dim V1 As Double
        Dim W1 As Double
        Dim U2 As Double
        Dim V2 As Double
        Dim W2 As Double
        Dim BrightnessW As Double

        dx = CIEx
        dy = CIEy
        dz = 1 - dx - dy

        U1 = dx
        V1 = dy
        W1 = dz
        U2 = U1 * 3.2406 + V1 * (-1.5372) + W1 * (-0.4986)
        V2 = U1 * (-0.9689) + V1 * (1.8758) + W1 * (0.0415)
        W2 = U1 * (0.0557) + V1 * (-0.204) + W1 * (1.057)

        'divide each color intensity by the maximum
        BrightnessW = U2
        If BrightnessW < V2 Then BrightnessW = V2
        If BrightnessW < W2 Then BrightnessW = W2
        ' Only a NaN or infinite maximum is rejected here. A zero maximum passes, makes the ratios
        ' below infinite or NaN, and their conversion to Integer throws instead.
        If Double.IsNaN(BrightnessW) Or Double.IsInfinity(BrightnessW) Then
            Throw New Exception("fail")
        End If

        ValueR = U2 / BrightnessW * 1 * 255
        ValueG = V2 / BrightnessW * 1 * 255
        ValueB = W2 / BrightnessW * 1 * 255
        If ValueR < 0 Then ValueR = 0
        If ValueG < 0 Then ValueG = 0
        If ValueB < 0 Then ValueB = 0
    End Sub

    ''' <summary> 
    ''' Purpose		:	transform cie xy to CCT
    ''' </summary> 
    ''' <param name="CIEx">IN: CIE color value x</param>
    ''' <param name="CIEy">IN: CIE color value y</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function GetCCTbyCIExy(ByVal CIEx As Double, ByVal CIEy As Double) As Double
        ' Applies Robertson's method: it walks a table of isotemperature lines in CIE 1960 (u, v),
        ' finds the two lines the point lies between and interpolates the reciprocal temperature.
        ' The result is 0 when x + y is at least 1 or when no bracketing pair exists.
        Dim RmCCTTable() As Double
        Dim i As Integer
        Dim uCurve As Double
        Dim vCurve As Double
        Dim dPreDistance As Double
        Dim dDistance As Double
        Dim CCT As Double
        Dim dx As Double
        Dim dy As Double
        Dim dz As Double

        ' Reciprocal kelvin for each table row; for example 0.0002 stands for 5000 K. The first
        ' entry is near zero and stands for an almost infinite temperature.
        RmCCTTable = New Double() {1.0E-20, 0.00001, 0.00002, 0.00003, 0.00004, _
                                  0.00005, 0.00006, 0.00007, 0.00008, 0.00009, _
                                  0.0001, 0.000125, 0.00015, 0.000175, 0.0002, _
                                  0.000225, 0.00025, 0.000275, 0.0003, 0.000325, _
                                  0.00035, 0.000375, 0.0004, 0.000425, 0.00045, _
                                  0.000475, 0.0005, 0.000525, 0.00055, 0.000575, _
                                  0.0006}

        ' Each row holds u, v and the slope of one isotemperature line, aligned by index with
        ' RmCCTTable. Both tables have 31 rows, which the loop bound of 30 relies on.
        Dim CIE_cct(,) As Double = New Double(,) {{0.18006, 0.26352, -0.24341}, _
                                                  {0.18066, 0.26589, -0.25479}, _
                                                  {0.18133, 0.26846, -0.26876}, _
                                                  {0.18208, 0.27119, -0.28539}, _
                                                  {0.18293, 0.27407, -0.3047}, _
                                                  {0.18388, 0.27709, -0.32675}, _
                                                  {0.18494, 0.28021, -0.35156}, _
                                                  {0.18611, 0.28342, -0.37915}, _
                                                  {0.1874, 0.28668, -0.40955}, _
                                                  {0.1888, 0.28997, -0.44278}, _
                                                  {0.19032, 0.29326, -0.47888}, _
                                                  {0.19462, 0.30141, -0.58204}, _
                                                  {0.19962, 0.30921, -0.70471}, _
                                                  {0.20525, 0.31647, -0.84901}, _
                                                  {0.21142, 0.32312, -1.0182}, _
                                                  {0.21807, 0.32909, -1.2168}, _
                                                  {0.22511, 0.33439, -1.4512}, _
                                                  {0.23247, 0.33904, -1.7298}, _
                                                  {0.2401, 0.34308, -2.0637}, _
                                                  {0.24792, 0.34655, -2.4681}, _
                                                  {0.25591, 0.34951, -2.9641}, _
                                                  {0.264, 0.352, -3.5814}, _
                                                  {0.27218, 0.35407, -4.3633}, _
                                                  {0.28039, 0.35577, -5.3762}, _
                                                  {0.28863, 0.35714, -6.7262}, _
                                                  {0.29685, 0.35823, -8.5955}, _
                                                  {0.30505, 0.35907, -11.324}, _
                                                  {0.3132, 0.35968, -15.628}, _
                                                  {0.32129, 0.36011, -23.325}, _
                                                  {0.32931, 0.36038, -40.77}, _
                                                  {0.33724, 0.36051, -116.45}}

        dx = CIEx
        dy = CIEy
        dz = 1.0 - dx - dy
        ' Points with x + y of at least 1 are outside the diagram, and 0 is returned as a
        ' sentinel.
        If dz <= 0.0 Then
            Return 0.0
        End If

        ' Computes the 1960 u and v from xy; with z = 1 - x - y the denominator equals -2x + 12y +
        ' 3, as in GetCIEuvByCIExy.
        uCurve = (4.0 * dx) / (dx + 15.0 * dy + 3.0 * dz)
        vCurve = (6.0 * dy) / (dx + 15.0 * dy + 3.0 * dz)
        dPreDistance = 0.0
        i = 0
        Do
            ' dDistance is the point's offset from line i measured along v, and its sign tells
            ' which side of the line the point lies on. The first row only seeds dPreDistance. The
            ' loop stops at the first sign flip, so lines i - 1 and i bracket the point.
            dDistance = vCurve - CIE_cct(i, 1) - CIE_cct(i, 2) * (uCurve - CIE_cct(i, 0))
            If i > 0 Then
                If dDistance < 0 And dPreDistance >= 0 Then Exit Do
                If dDistance >= 0 And dPreDistance < 0 Then Exit Do
            End If
            dPreDistance = dDistance
            i = i + 1
        Loop While i <= 30

        ' Reaching 31 means the sign never changed, so the point lies outside the temperature
        ' range of the table.
        If i = 31 Then
            Return 0
        End If

        ' Dividing by the square root of 1 + slope squared turns each offset into a perpendicular
        ' distance, and dPre/(dPre - d) places the point between the two lines. Example:
        ' normalised distances 0.002 and -0.002 between rows with 0.0002 and 0.000225 give a
        ' fraction of 0.5, a reciprocal of 0.0002125 and a CCT of about 4706 K.
        dDistance = dDistance / Math.Sqrt(1.0 + CIE_cct(i, 2) * CIE_cct(i, 2))
        dPreDistance = dPreDistance / Math.Sqrt(1.0 + CIE_cct(i - 1, 2) * CIE_cct(i - 1, 2))
        CCT = dPreDistance / (dPreDistance - dDistance)
        CCT = 1.0 / ((RmCCTTable(i) - RmCCTTable(i - 1)) * CCT + RmCCTTable(i - 1))
        Return CCT
    End Function

    ''' <summary> 
    ''' Purpose		:	transform cie xy to cie uv
    ''' </summary> 
    ''' <param name="CIExy">IN: CIE color value x,y</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function GetCIEuvByCIExy(ByVal CIExy As PointF) As PointF
        ' Converts xy to CIE 1960 uv; returning a PointF turns the Doubles into Singles. Example:
        ' x = y = 1/3 gives a denominator of 19/3, u ≈ 0.2105 and v ≈ 0.3158. A zero denominator
        ' yields infinity or NaN, not an exception.
        Dim tx, ty As Double
        tx = 4 * CIExy.X / (-2 * CIExy.X + 12 * CIExy.Y + 3)
        ty = 6 * CIExy.Y / (-2 * CIExy.X + 12 * CIExy.Y + 3)
        Return New PointF(tx, ty)
    End Function

    ''' <summary> 
    ''' Purpose		:	transform cie xy to cie u'v'
    ''' </summary> 
    ''' <param name="CIExy">IN: CIE color value x,y</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function GetCIEupvpByCIExy(ByVal CIExy As PointF) As PointF
        ' Differs from the 1960 form only in the v factor, 9 instead of 6, so v' = 1.5 v; for x =
        ' y = 1/3, v' ≈ 0.4737.
        Dim tx, ty As Double
        tx = 4 * CIExy.X / (-2 * CIExy.X + 12 * CIExy.Y + 3)
        ty = 9 * CIExy.Y / (-2 * CIExy.X + 12 * CIExy.Y + 3)
        Return New PointF(tx, ty)
    End Function

    ''' <summary> 
    ''' Purpose		:	transform cie uv to cie xy
    ''' </summary> 
    ''' <param name="CIEuv">IN: CIE color value u,v</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function GetCIExyByCIEuv(ByVal CIEuv As PointF) As PointF
        ' Inverts GetCIEuvByCIExy. Example: u ≈ 0.2105 and v ≈ 0.3158 give a denominator of about
        ' 1.895 and x ≈ y ≈ 0.3333.
        Dim tx, ty As Double

        tx = 3 * CIEuv.X / (2 * CIEuv.X - 8 * CIEuv.Y + 4)
        ty = 2 * CIEuv.Y / (2 * CIEuv.X - 8 * CIEuv.Y + 4)

        Return New PointF(tx, ty)
    End Function

    ''' <summary> 
    ''' Purpose		:	transform cie u'v' to cie xy
    ''' </summary> 
    ''' <param name="CIEupvp">IN: CIE color value up,vp</param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Shared Function GetCIExyByCIEupvp(ByVal CIEupvp As PointF) As PointF
        ' Inverts GetCIEupvpByCIExy. Example: u' ≈ 0.2105 and v' ≈ 0.4737 give a denominator of
        ' about 5.684 and x ≈ y ≈ 0.3333.
        Dim tx, ty As Double

        tx = 9 * CIEupvp.X / (6 * CIEupvp.X - 16 * CIEupvp.Y + 12)
        ty = 4 * CIEupvp.Y / (6 * CIEupvp.X - 16 * CIEupvp.Y + 12)

        Return New PointF(tx, ty)
    End Function

    ''' <summary> 
    ''' Purpose		:	Get U'V'W' ,CIE1976 Luv 
    ''' </summary> 
    ''' <param name="Us">Output:	U'</param>
    ''' <param name="Vs">Output:	V'</param>
    ''' <param name="Ws">Output:	W'</param>
    ''' <param name="X">Input:	Tristimulus Value X</param>
    ''' <param name="Y">Input:	Tristimulus Value Y</param>
    ''' <param name="Z">Input:	Tristimulus Value Z</param>
    ''' <remarks></remarks>
    Public Shared Sub GetUVWStarbyXYZ1964(ByRef Us As Double, ByRef Vs As Double, ByRef Ws As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, Optional ByVal xRefColor As Double = 1.0 / 3.0, Optional ByVal yRefColor As Double = 1.0 / 3.0)
        ' Computes CIE 1964 U*V*W*: W* depends only on Y, and U* and V* scale the uv distance from
        ' a reference white by 13 W*. The default reference x = y = 1/3 gives u0 ≈ 0.2105 and v0 ≈
        ' 0.3158. Y = 100 gives W* ≈ 99.04 and Y = 1 gives 8, while a negative Y makes the cube
        ' root NaN.
        Dim uColor As Double
        Dim vColor As Double
        Dim uColorRef As Double
        Dim vColorRef As Double

        ' An all-zero XYZ divides 0 by 0 here, giving NaN for u and v.
        uColor = 4.0 * X / (X + 15.0 * Y + 3.0 * Z)
        vColor = 6.0 * Y / (X + 15.0 * Y + 3.0 * Z)
        uColorRef = (4.0 * xRefColor) / (-2.0 * xRefColor + 12.0 * yRefColor + 3.0)
        vColorRef = (6.0 * yRefColor) / (-2.0 * xRefColor + 12.0 * yRefColor + 3.0)
        Ws = 25.0 * Y ^ (1.0 / 3.0) - 17.0
        Us = 13.0 * Ws * (uColor - uColorRef)
        Vs = 13.0 * Ws * (vColor - vColorRef)
    End Sub

    ''' <summary> 
    ''' Purpose		:	Get UVW ref to Wright1929 and Guild. CIE1960
    ''' </summary> 
    ''' <param name="U">Output: Tristimulus Value U</param>
    ''' <param name="V">Output: Tristimulus Value V</param>
    ''' <param name="W">Output: Tristimulus Value W</param>
    ''' <param name="X">Input:	Tristimulus Value X</param>
    ''' <param name="Y">Input:	Tristimulus Value Y</param>
    ''' <param name="Z">Input:	Tristimulus Value Z</param>
    ''' <remarks></remarks>
    Public Shared Sub GetUVWbyXYZ1960(ByRef U As Double, ByRef V As Double, ByRef W As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        ' Converts XYZ linearly to CIE 1960 UVW. Example: X = Y = Z = 1 gives U ≈ 0.667, V = 1 and
        ' W = 1.5, and U/(U+V+W) ≈ 0.2105 matches the u from GetCIEuvByCIExy.
        U = 2.0 / 3.0 * X
        V = Y
        W = (-X + 3.0 * Y + Z) / 2
    End Sub
#End Region

#End Region

#Region "Get Brightness/Radioant data and Set Photometric/Radiometric data"

    ''' <summary>
    ''' Both arrays are cloned, so callers such as the operators may change them freely. On an
    ''' instance from the empty constructor the arrays are Nothing and these calls throw.
    ''' </summary>
    Public Sub GetArrayData(ByRef X As Double(), ByRef Y As Double())
        X = Me.mWavelengthDataArray.Clone
        Y = Me.mRelativeValueDataArray.Clone
    End Sub

    'Convert Radiometric Quantity to Photometric Quantity
    'Refer to cie 015-2004 Table 1.1 page 40
    Public Shared Sub ConvertRadiometricToPhotometric(ByVal RadioWv() As Double, ByVal RadioInt() As Double, ByRef PhotoWv() As Double, ByRef PhotoInt() As Double)
        ' Weights a radiometric spectrum by the photopic curve after resampling it. The resampling
        ' gives 90 points from 0.38 to 0.825, a step of exactly 0.005, so sample i lies at 380 +
        ' 5i nm and matches pair i of the table. Each intensity is multiplied by that V(λ) value
        ' only, with no other constant.
        Dim tci As clsColorInfo
        Dim ci1931() As Object
        Dim i As Integer

        ' Holds pairs of nanometre wavelength and V(λ) from 380 to 825 nm in 5 nm steps, 90 pairs
        ' in all. The array is typed Object, so the multiplication below is late-bound.
        ci1931 = New Object() {380, 0.0002, 385, 0.00039556, 390, 0.0008, 395, 0.0015457, _
                                400, 0.0028, 405, 0.0046562, 410, 0.0074, 415, 0.011779, _
                                420, 0.0175, 425, 0.022678, 430, 0.0273, 435, 0.032584, _
                                440, 0.0379, 445, 0.042391, 450, 0.0468, 455, 0.052122, _
                                460, 0.06, 465, 0.072942, 470, 0.09098, 475, 0.11284, _
                                480, 0.13902, 485, 0.16987, 490, 0.20802, _
                                495, 0.25808, 500, 0.323, 505, 0.4054, _
                                510, 0.503, 515, 0.60811, 520, 0.71, _
                                525, 0.7951, 530, 0.862, 535, 0.91505, _
                                540, 0.954, 545, 0.98004, 550, 0.99495, _
                                555, 1.0001, 560, 0.995, 565, 0.97875, _
                                570, 0.952, 575, 0.91558, 580, 0.87, _
                                585, 0.81623, 590, 0.757, 595, 0.69483, _
                                600, 0.631, 605, 0.56654, 610, 0.503, _
                                615, 0.44172, 620, 0.381, 625, 0.32052, _
                                630, 0.265, 635, 0.21702, 640, 0.175, _
                                645, 0.13812, 650, 0.107, 655, 0.081652, _
                                660, 0.061, 665, 0.044327, 670, 0.032, _
                                675, 0.023454, 680, 0.017, 685, 0.011872, _
                                690, 0.00821, 695, 0.0057723, 700, 0.004102, _
                                705, 0.0029291, 710, 0.002091, 715, 0.0014822, _
                                720, 0.001047, 725, 0.00074015, 730, 0.00052, _
                                735, 0.00036093, 740, 0.0002492, 745, 0.00017231, _
                                750, 0.00012, 755, 0.00008462, 760, 0.00006, _
                                765, 0.000042446, 770, 0.00003, 775, 0.00002121, _
                                780, 0.000014989, 785, 0.000010584, 790, 0.0000074656, _
                                795, 0.0000052592, 800, 0.0000037028, 805, 0.0000026076, _
                                810, 0.0000018365, 815, 0.000001295, 820, 0.00000091092, _
                                825, 0.00000063564}

        'resampling data of cie1931 with step = 5nm
        tci = New clsColorInfo(RadioWv, RadioInt)
        ' Resample replaces tci with the 90-point instance, so the data read next is on the
        ' table's grid.
        Resample(tci, 0.38, 0.825, 90)

        ReDim PhotoWv(0 To 89)
        ReDim PhotoInt(0 To 89)

        tci.GetArrayData(PhotoWv, PhotoInt)
        For i = 0 To 89
            ' Index i * 2 + 1 picks the V(λ) value of pair i; for i = 34 that is the 550 nm entry,
            ' 0.99495.
            PhotoInt(i) *= ci1931(i * 2 + 1)
        Next
    End Sub

    ''' <summary> 
    ''' Purpose		:	convert photometric to radiometric
    ''' </summary> 
    ''' <param name="PhotoWv">IN: input photometric wavelength</param>
    ''' <param name="PhotoInt">IN: input photometric intensity</param>
    ''' <param name="RadioWv">OUT: output radiometric wavelength</param>
    ''' <param name="RadioInt">OUT: output radiometric intensity</param>
    ''' <remarks></remarks>
    Public Shared Sub ConvertPhotometricToRadiometric(ByVal PhotoWv() As Double, ByVal PhotoInt() As Double, ByRef RadioWv() As Double, ByRef RadioInt() As Double)
        ' Divides a photometric spectrum by interpolated V(λ) to get a radiometric one, building a
        ' denser output grid interval by interval. Input wavelengths are in the same units as the
        ' rest of the class; the nanometre table below is divided by 1000 to match.
        Dim mtheWavelengthPointer As Integer
        Dim crcie1931 As Double()
        Dim cie1931_nm() As Double
        Dim cie1931_w() As Double
        Dim cie1931() As Double
        Dim i As Integer
        Dim j As Integer
        Dim num As Integer
        Dim step_1 As Double
        Dim sensitivity As Double

        ' Holds pairs of nanometre wavelength and V(λ) at 10 nm steps from 370 to 770 nm; they are
        ' split below into two arrays.
        cie1931 = New Double() {370, 0.0001, 380, 0.0004, 390, 0.0015, _
                                400, 0.0045, 410, 0.0093, 420, 0.0175, _
                                430, 0.0273, 440, 0.0379, 450, 0.0468, _
                                460, 0.06, 470, 0.091, 480, 0.139, _
                                490, 0.208, 500, 0.323, 510, 0.503, _
                                520, 0.71, 530, 0.862, 540, 0.954, _
                                550, 0.995, 560, 0.995, 570, 0.952, _
                                580, 0.87, 590, 0.757, 600, 0.631, _
                                610, 0.503, 620, 0.381, 630, 0.265, _
                                640, 0.175, 650, 0.107, 660, 0.061, _
                                670, 0.032, 680, 0.017, 690, 0.0082, _
                                700, 0.0041, 710, 0.0021, 720, 0.0011, _
                                730, 0.0005, 740, 0.0002, 750, 0.0001, _
                                760, 0.0001, 770, 0.0}

        ' Length / 2 is a Double division here: 82 entries give 41 pairs, indices 0 to 40.
        ReDim cie1931_nm(0 To (cie1931.Length / 2 - 1))
        For i = 0 To UBound(cie1931_nm)
            cie1931_nm(i) = cie1931(i * 2) / 1000
        Next
        ReDim cie1931_w(0 To UBound(cie1931_nm))
        For i = 0 To UBound(cie1931_w)
            cie1931_w(i) = cie1931(i * 2 + 1)
        Next

        ' Output pointer. Each new point grows both ByRef arrays by one through ReDim Preserve, so
        ' the output length is known only at the end.
        mtheWavelengthPointer = 0
        For i = 0 To UBound(PhotoWv) - 1
            ' An interval with zero at both ends contributes only its start point, unchanged,
            ' which keeps flat zero stretches sparse.
            If (PhotoInt(i) = 0) And (PhotoInt(i + 1) = 0) Then
                ReDim Preserve RadioWv(0 To mtheWavelengthPointer)
                ReDim Preserve RadioInt(0 To mtheWavelengthPointer)
                RadioWv(mtheWavelengthPointer) = PhotoWv(i)
                RadioInt(mtheWavelengthPointer) = PhotoInt(i)
                mtheWavelengthPointer += 1
            Else
                ' Any other interval gets between 11 and 100 sub-points at roughly 0.0001 spacing.
                ' num - 1 of them are written, from PhotoWv(i) up to just short of PhotoWv(i + 1),
                ' which the next interval or the final step writes. Example: an interval of 0.005
                ' gives 50 points, 49 of them written at a step of 0.005/49.
                num = CInt(((PhotoWv(i + 1) - PhotoWv(i)) / 0.0001))
                num = Math.Min(Math.Max(11, num), 100)
                step_1 = (PhotoWv(i + 1) - PhotoWv(i)) / (num - 1)

                For j = 0 To num - 2
                    ReDim Preserve RadioWv(0 To mtheWavelengthPointer)
                    ReDim Preserve RadioInt(0 To mtheWavelengthPointer)
                    RadioWv(mtheWavelengthPointer) = PhotoWv(i) + j * step_1
                    RadioInt(mtheWavelengthPointer) = MathTool.clsFitting.Interpolation(PhotoWv, PhotoInt, RadioWv(mtheWavelengthPointer))
                    sensitivity = MathTool.clsFitting.Interpolation(cie1931_nm, cie1931_w, RadioWv(mtheWavelengthPointer))
                    ' Where V(λ) is 0 the point is set to 0 instead of being divided, which avoids
                    ' an infinite result.
                    If sensitivity <> 0 Then
                        RadioInt(mtheWavelengthPointer) /= sensitivity
                    Else
                        RadioInt(mtheWavelengthPointer) = 0
                    End If
                    mtheWavelengthPointer += 1
                Next
            End If
        Next
        ' The last input point is appended as given, not divided by V(λ). A single-point input
        ' skips the loop and returns only that point.
        ReDim Preserve RadioWv(0 To mtheWavelengthPointer)
        ReDim Preserve RadioInt(0 To mtheWavelengthPointer)
        RadioWv(mtheWavelengthPointer) = PhotoWv(UBound(PhotoWv))
        RadioInt(mtheWavelengthPointer) = PhotoInt(UBound(PhotoInt))
    End Sub
#End Region

#Region "Color Matching Function"
    'for CIE1931
    Public Class clsColorMatchingFunction
        ''' <summary>
        ''' Flat table with four values per row: the wavelength in nanometres followed by the CIE
        ''' 1931 xbar, ybar and zbar values, from 360 to 830 nm in 5 nm steps (95 rows). The Get
        ''' functions index it as row times 4 plus an offset of 1, 2 or 3.
        ''' </summary>
        Private mtable() As Double

        Public Sub New()
            mtable = New Double() {360, 0.0001299, 0.000003917, 0.0006061, _
                                     365, 0.0002321, 0.000006965, 0.001086, _
                                     370, 0.0004149, 0.00001239, 0.001946, _
                                     375, 0.0007416, 0.00002202, 0.003486, _
                                     380, 0.001368, 0.000039, 0.006450001, _
                                     385, 0.002236, 0.000064, 0.01054999, _
                                     390, 0.004243, 0.00012, 0.02005001, _
                                     395, 0.00765, 0.000217, 0.03621, _
                                     400, 0.01431, 0.000396, 0.06785001, _
                                     405, 0.02319, 0.00064, 0.1102, _
                                     410, 0.04351, 0.00121, 0.2074, _
                                     415, 0.07763, 0.00218, 0.3713, _
                                     420, 0.13438, 0.004, 0.6456, _
                                     425, 0.21477, 0.0073, 1.0390501, _
                                     430, 0.2839, 0.0116, 1.3856, _
                                     435, 0.3285, 0.01684, 1.62296, _
                                     440, 0.34828, 0.023, 1.74706, _
                                     445, 0.34806, 0.0298, 1.7826, _
                                     450, 0.3362, 0.038, 1.77211, _
                                     455, 0.3187, 0.048, 1.7441, _
                                     460, 0.2908, 0.06, 1.6692, _
                                     465, 0.2511, 0.0739, 1.5281, _
                                     470, 0.19536, 0.09098, 1.28764, _
                                     475, 0.1421, 0.1126, 1.0419, _
                                     480, 0.09564, 0.13902, 0.8129501, _
                                     485, 0.05795001, 0.1693, 0.6162, _
                                     490, 0.03201, 0.20802, 0.46518, _
                                     495, 0.0147, 0.2586, 0.3533, _
                                     500, 0.0049, 0.323, 0.272, _
                                     505, 0.0024, 0.4073, 0.2123, _
                                     510, 0.0093, 0.503, 0.1582, _
                                     515, 0.0291, 0.6082, 0.1117, _
                                     520, 0.06327, 0.71, 0.07824999, _
                                     525, 0.1096, 0.7932, 0.05725001, _
                                     530, 0.1655, 0.862, 0.04216, _
                                     535, 0.2257499, 0.9148501, 0.02984, _
                                     540, 0.2904, 0.954, 0.0203, _
                                     545, 0.3597, 0.9803, 0.0134, _
                                     550, 0.4334499, 0.9949501, 0.008749999, _
                                     555, 0.5120501, 1.0, 0.005749999, _
                                     560, 0.5945, 0.995, 0.0039, _
                                     565, 0.6784, 0.9786, 0.002749999, _
                                     570, 0.7621, 0.952, 0.0021, _
                                     575, 0.8425, 0.9154, 0.0018, _
                                     580, 0.9163, 0.87, 0.001650001, _
                                     585, 0.9786, 0.8163, 0.0014, _
                                     590, 1.0263, 0.757, 0.0011, _
                                     595, 1.0567, 0.6949, 0.001, _
                                     600, 1.0622, 0.631, 0.0008, _
                                     605, 1.0456, 0.5668, 0.0006, _
                                     610, 1.0026, 0.503, 0.00034, _
                                     615, 0.9384, 0.4412, 0.00024, _
                                     620, 0.8544499, 0.381, 0.00019, _
                                     625, 0.7514, 0.321, 0.0001, _
                                     630, 0.6424, 0.265, 0.00004999999, _
                                     635, 0.5419, 0.217, 0.00003, _
                                     640, 0.4479, 0.175, 0.00002, _
                                     645, 0.3608, 0.1382, 0.00001, _
                                     650, 0.2835, 0.107, 0.0, _
                                     655, 0.2187, 0.0816, 0.0, _
                                     660, 0.1649, 0.061, 0.0, _
                                     665, 0.1212, 0.04458, 0.0, _
                                     670, 0.0874, 0.032, 0.0, _
                                     675, 0.0636, 0.0232, 0.0, _
                                     680, 0.04677, 0.017, 0.0, _
                                     685, 0.0329, 0.01192, 0.0, _
                                     690, 0.0227, 0.00821, 0.0, _
                                     695, 0.01584, 0.005723, 0.0, _
                                     700, 0.01135916, 0.004102, 0.0, _
                                     705, 0.008110916, 0.002929, 0.0, _
                                     710, 0.005790346, 0.002091, 0.0, _
                                     715, 0.004109457, 0.001484, 0.0, _
                                     720, 0.002899327, 0.001047, 0.0, _
                                     725, 0.00204919, 0.00074, 0.0, _
                                     730, 0.001439971, 0.00052, 0.0, _
                                     735, 0.0009999493, 0.0003611, 0.0, _
                                     740, 0.0006900786, 0.0002492, 0.0, _
                                     745, 0.0004760213, 0.0001719, 0.0, _
                                     750, 0.0003323011, 0.00012, 0.0, _
                                     755, 0.0002348261, 0.0000848, 0.0, _
                                     760, 0.0001661505, 0.00006, 0.0, _
                                     765, 0.000117413, 0.0000424, 0.0, _
                                     770, 0.00008307527, 0.00003, 0.0, _
                                     775, 0.00005870652, 0.0000212, 0.0, _
                                     780, 0.00004150994, 0.00001499, 0.0, _
                                     785, 0.00002935326, 0.0000106, 0.0, _
                                     790, 0.00002067383, 0.0000074657, 0.0, _
                                     795, 0.00001455977, 0.0000052578, 0.0, _
                                     800, 0.00001025398, 0.0000037029, 0.0, _
                                     805, 0.000007221456, 0.0000026078, 0.0, _
                                     810, 0.000005085868, 0.0000018366, 0.0, _
                                     815, 0.000003581652, 0.0000012934, 0.0, _
                                     820, 0.000002522525, 0.00000091093, 0.0, _
                                     825, 0.000001776509, 0.00000064153, 0.0, _
                                     830, 0.000001251141, 0.00000045181, 0.0}

        End Sub

        ''' <summary>
        ''' Interpolates linearly between the row below wv and the row GetwvID returns. Example: wv
        ''' 0.5525 becomes 552.5 nm; GetwvID returns the 555 row and the 550 row serves as the lower
        ''' end, giving 0.43345 + 2.5 * (0.51205 - 0.43345) / 5 ≈ 0.47275. Outside the table the
        ''' result is 0.
        ''' </summary>
        Public Function GetXbar(ByVal wv As Double) As Double
            Dim twv As Integer = GetwvID(wv * 1000)
            If twv = -1 Then Return 0.0

            Dim tiwv As Integer
            Dim re As Double = 0.0
            ' A found twv is at least 1, because row 0 can never exceed a wv that passed the
            ' lower-bound check, so (twv - 1) * 4 never goes negative.
            tiwv = (twv - 1) * 4
            re = Me.mtable(tiwv + 1) + (wv * 1000 - Me.mtable(tiwv)) * (Me.mtable(tiwv + 5) - Me.mtable(tiwv + 1)) / (Me.mtable(tiwv + 4) - Me.mtable(tiwv))
            Return re
        End Function

        ''' <summary>
        ''' Uses the same interpolation as GetXbar on the second value column, offsets 2 and 6.
        ''' </summary>
        Public Function GetYbar(ByVal wv As Double) As Double
            Dim twv As Integer = GetwvID(wv * 1000)
            If twv = -1 Then Return 0.0

            Dim tiwv As Integer
            Dim re As Double = 0.0
            tiwv = (twv - 1) * 4
            re = Me.mtable(tiwv + 2) + (wv * 1000 - Me.mtable(tiwv)) * (Me.mtable(tiwv + 6) - Me.mtable(tiwv + 2)) / (Me.mtable(tiwv + 4) - Me.mtable(tiwv))
            Return re
        End Function

        ''' <summary>
        ''' Uses the same interpolation on the third value column, offsets 3 and 7; zbar is 0 from
        ''' 650 nm upward.
        ''' </summary>
        Public Function GetZbar(ByVal wv As Double) As Double
            Dim twv As Integer = GetwvID(wv * 1000)
            If twv = -1 Then Return 0.0

            Dim tiwv As Integer
            Dim re As Double = 0.0
            tiwv = (twv - 1) * 4
            re = Me.mtable(tiwv + 3) + (wv * 1000 - Me.mtable(tiwv)) * (Me.mtable(tiwv + 7) - Me.mtable(tiwv + 3)) / (Me.mtable(tiwv + 4) - Me.mtable(tiwv))
            Return re
        End Function

        ''' <summary>
        ''' Returns the index of the first row whose wavelength is strictly greater than wv. It
        ''' returns -1 when wv is below 360 nm or at least 830 nm, so exactly 830 counts as outside
        ''' and the Get functions give 0.
        ''' </summary>
        Private Function GetwvID(ByVal wv As Double) As Integer
            Dim i As Integer
            If wv < mtable(0) Then Return -1

            ' mtable.Length / 4 is 95, so rows 0 to 94 are scanned in order.
            For i = 0 To mtable.Length / 4 - 1
                If mtable(i * 4) > wv Then Return i
            Next
            Return -1
        End Function

    End Class

#End Region

    ''' <summary>
    ''' clone value from original color info to a new colorinfo
    ''' </summary>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Public Function Clone() As clsColorInfo
        ' MemberwiseClone copies every field; the spectrum arrays and the public 1964 tables are
        ' then copied so the clone can change them independently. The private 1931 tables stay
        ' shared between the two objects, and the computed values are copied as plain values.
        Dim tci As clsColorInfo = CType(Me.MemberwiseClone(), clsColorInfo)
        tci.mWavelengthDataArray = CloneArray(mWavelengthDataArray)
        tci.mRelativeValueDataArray = CloneArray(mRelativeValueDataArray)
        tci.TristimulusValues1964Wavelength = CloneArray(TristimulusValues1964Wavelength)
        tci.TristimulusValues1964X = CloneArray(TristimulusValues1964X)
        tci.TristimulusValues1964Y = CloneArray(TristimulusValues1964Y)
        tci.TristimulusValues1964Z = CloneArray(TristimulusValues1964Z)
        Return tci
    End Function

    ''' <summary>
    ''' Passes Nothing through, so Clone also works on an instance from the empty constructor.
    ''' </summary>
    Private Shared Function CloneArray(ByVal Source As Double()) As Double()
        If Source Is Nothing Then Return Nothing
        Return CType(Source.Clone(), Double())
    End Function

#Region "Color Render Index calculation"

    ''' <summary>
    ''' Passes the stored spectrum and chromaticity to clsCRICalculator.GetCRI and keeps the result
    ''' in mCRI for the CRI property. The chromaticity must already be computed, which the data
    ''' constructors do.
    ''' </summary>
    Public Sub RefreshCRI()
        Dim tCRICalculator As New clsCRICalculator
        mCRI = tCRICalculator.GetCRI(Me.mWavelengthDataArray, Me.mRelativeValueDataArray, mCIEx, mCIEy)
    End Sub

    ''' <summary>
    ''' Does the same, but passes a reference colour temperature in place of the stored
    ''' chromaticity.
    ''' </summary>
    Public Sub RefreshCRI(ByVal RefCT As Double)
        Dim tCRICalculator As New clsCRICalculator
        mCRI = tCRICalculator.GetCRI(Me.mWavelengthDataArray, Me.mRelativeValueDataArray, RefCT)
    End Sub

#End Region

End Class
