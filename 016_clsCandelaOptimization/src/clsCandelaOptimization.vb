' Reads a measured intensity table over theta and phi angles from a file, holds a second target
' table or a set of target points, and reduces their mismatch to one error number. Import and the
' target setter each keep the raw axes and table, then resample them to a shared theta-phi grid
' through GenerateThetaPhiTable. The mGenData fields hold these resampled grids; the getters,
' interpolation and most error routines read them. Call ImportTPCandelaFile and
' Set_ThetaPhiTable_Target, or fill SpecifiedTargetPoints, before GetErrorValue. The single-slice
' error routines overwrite the shared grids and then rebuild them from the stored sample counts.
Imports System.IO
Imports System.Math
Imports MathTool

<Serializable()> _
Public Class clsCandelaOptimization

    '=================================================================
    '=================================================================
    '1. User specified data reading format --> Use sub and function "Utility.GetFileFormat(FileName)" to get the proper format,
    '   then use the sub "ImportTPCandelaFile(DataFormats, FilePath)" to import data. After import action, the "Read" data should be converted to TP data.
    '2. When User provide the target theta-phi table or integral value, just use the proper sub or function to set
    '3. The interface class standard (20130819)
    '4. Make sure about the exported TP data, should be automatically re-sampled according to Num_Theta and Num_Phi (default values are 91(19) and 72(6) which means every 2 degree)
    '=================================================================
    '=================================================================

#Region " Public Function And Subs "
    ''' <summary>
    ''' Runs the error routine chosen by ErrorType, which writes mErrorVal, then returns that field.
    ''' Each routine is a sum of squared differences, a squared difference of integrals, or a
    ''' correlation distance.
    ''' </summary>
    Public Function GetErrorValue(ByVal ErrorType As ErrorTypes) As Double
        Select Case ErrorType
            Case ErrorTypes.IntegratedValue_Difference
                Me.ComputeError_IntegratedValue()
            Case ErrorTypes.ThetaPhiTable_Difference
                Me.ComputeError_ThetaPhiTable()
            Case ErrorTypes.SpecifiedPoints_Difference
                Me.ComputeError_SpecifiedPoints()
            Case ErrorTypes.Normalized_Integral_Profile_Difference
                Me.ComputeError_Normalized_Integral_Profile()
            Case ErrorTypes.Normalized_MaxValue_Profile_Difference
                Me.ComputeError_Normalized_MaxValue_Profile()
            Case ErrorTypes.Normalized_Integral_SingleSlice_Difference
                Me.ComputeError_Normalized_Integral_SingleSlice()
            Case ErrorTypes.Normalized_MaxValue_SingleSlice_Difference
                Me.ComputeError_Normalized_MaxValue_SingleSlice()
            Case ErrorTypes.Normalized_MaxValue_SingleSlice_PearsonCorrelation
                Me.ComputeError_Normalized_MaxValue_SingleSlice_PearsonCorrelation()
        End Select
        ' If ErrorType matches no case, or the routine exits early on a size mismatch or an empty
        ' point set, the value left by the previous call is returned. Before any computation this
        ' is 0, the Double default.
        Return mErrorVal
    End Function

    ''' <summary>
    ''' Builds a temporary Num_Theta by Num_Phi table from the raw imported data, closes the phi
    ''' turn and integrates it. The resampled grid is left as it is, so the resample counts do not
    ''' affect this result.
    ''' </summary>
    Public Function Get_Integral_Origin(Optional ByVal Num_Theta As Integer = 91, Optional ByVal Num_Phi As Integer = 72) As Double
        Me.Calculate_Integral_OriginData(Num_Theta, Num_Phi)
        Return mGenData_IntVal_Origin
    End Function
    Public Function Get_Integral_Target(Optional ByVal Num_Theta As Integer = 91, Optional ByVal Num_Phi As Integer = 72) As Double
        Me.Calculate_Integral_TargetData(Num_Theta, Num_Phi)
        Return mGenData_IntVal_Target
    End Function

    ''' <summary>
    ''' Interpolates on the resampled grid rather than the raw table, so the result depends on the
    ''' counts used at the last resample.
    ''' </summary>
    Public Function Get_DataPntValue_Origin(ByVal Theta As Double, ByVal Phi As Double) As Double
        Dim res As Double
        res = clsFitting.BL_Interpolation(mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, Theta, Phi)
        Return res
    End Function
    Public Function Get_DataPntValue_Target(ByVal Theta As Double, ByVal Phi As Double) As Double
        Dim res As Double
        res = clsFitting.BL_Interpolation(mGenDataValue_Target, mGenDataTheta_Target, mGenDataPhi_Target, Theta, Phi)
        Return res
    End Function

    ''' <summary>
    ''' Takes the peak of the resampled grid, so a raw peak that falls between grid points is not
    ''' seen.
    ''' </summary>
    Public Function Get_MaxPntValue_Origin()
        Dim res As Double
        res = GetMaxValueOfMatrix2D(mGenDataValue_Origin)
        Return res
    End Function
    Public Function Get_MaxPntValue_Target()
        Dim res As Double
        res = GetMaxValueOfMatrix2D(mGenDataValue_Target)
        Return res
    End Function
#End Region

#Region " Private Variables and Subs Initiazation "
    ''' <summary>
    ''' Stays Polar_CandelaDistribution until ImportTPCandelaFile replaces it with the detected file
    ''' format. It also selects how the origin data is resampled.
    ''' </summary>
    Private mDataFormat As DataFormats = DataFormats.Polar_CandelaDistribution
    Private mErrorVal As Double

    ' Since the origin value can be located by the figure with whole theta and phi information, 
    '     so it is not necessary to remapped to the original measured directions, which also save computation load (how about the precision?)
    '     while in the target data, we have to read the data again and again, so it is necessary to remap the data into original theta and phi angles.
    Private mOriginDataX() As Double
    Private mOriginDataY() As Double
    ''' <summary>
    ''' Raw axes and table exactly as read, kept so they can be resampled again at other counts
    ''' without rereading the file.
    ''' </summary>
    Private mOriginDataZ(,) As Double
    ''' <summary>
    ''' Resampled origin grid. GetErrorValue, the point getters and the interpolation in
    ''' ComputeError_SpecifiedPoints all read it.
    ''' </summary>
    Private mGenDataTheta_Origin() As Double
    Private mGenDataPhi_Origin() As Double
    Private mGenDataValue_Origin(,) As Double
    Private mGenData_IntVal_Origin As Double
    ''' <summary>
    ''' Last theta and phi sample counts used for the origin. The single-slice error routines use
    ''' them to rebuild the grid after overwriting it.
    ''' </summary>
    Private mThetaNum_Origin As Integer = 19
    Private mPhiNum_Origin As Integer = 6

    Private mTargetDataX() As Double
    Private mTargetDataY() As Double
    ''' <summary>
    ''' Indexed as (theta index, phi index); Set_ThetaPhiTable_Target checks this against the axis
    ''' lengths.
    ''' </summary>
    Private mTargetDataZ(,) As Double
    Private mGenDataTheta_Target() As Double
    Private mGenDataPhi_Target() As Double
    Private mGenDataValue_Target(,) As Double
    Private mGenData_IntVal_Target As Double
    Private mThetaNum_Target As Integer = 19
    Private mPhiNum_Target As Integer = 6

    Private mGenDataTheta_Diff() As Double
    Private mGenDataPhi_Diff() As Double
    Private mGenDataValue_Diff(,) As Double

    ''' <summary>
    ''' Each item is read as a struVector: X is theta, Y is phi and Z is the wanted value.
    ''' </summary>
    Private mTargetPnts As Collection
#End Region

#Region "Public Property and Subs"
    Public ReadOnly Property GetDataFormat() As DataFormats
        Get
            Return mDataFormat
        End Get
    End Property

    Public ReadOnly Property OriginData_SamplePntNum_Theta() As Integer
        Get
            Return mThetaNum_Origin
        End Get
    End Property

    Public ReadOnly Property OriginData_SamplePntNum_Phi() As Integer
        Get
            Return mPhiNum_Origin
        End Get
    End Property

    Public ReadOnly Property TargetData_SamplePntNum_Theta() As Integer
        Get
            Return mThetaNum_Target
        End Get
    End Property

    Public ReadOnly Property TargetData_SamplePntNum_Phi() As Integer
        Get
            Return mPhiNum_Target
        End Get
    End Property

    ''' <summary>
    ''' Detects the file format, reads the raw origin axes and table for that format, then resamples
    ''' them to the requested counts.
    ''' </summary>
    Public Sub ImportTPCandelaFile(ByVal FilePath As String, Optional ByVal ReSamplePntNum_Theta As Integer = 19, Optional ByVal ReSamplePntNum_Phi As Integer = 6)
        mDataFormat = GetFileFormat(FilePath)
        Select Case mDataFormat
            Case DataFormats.Polar_CandelaDistribution
                Me.ReadPolarCandela(FilePath)
            Case DataFormats.Polar_IsoCandela
            Case DataFormats.Rectangular_CandelaDistribution
                Me.ReadRectangularCandela(FilePath)
        End Select
        ' Resampling runs even when the reader returned early or the format matched no reader. It
        ' then works on whatever raw arrays were already present.
        Me.Resample_ThetaPhiTable_OriginData(ReSamplePntNum_Theta, ReSamplePntNum_Phi)
    End Sub

    ''' <summary>
    ''' Fills mOriginDataY with phi angles from the first non-blank line after the marker line. Each
    ''' later non-blank line then adds one theta angle to mOriginDataX and its row of values.
    ''' </summary>
    Private Sub ReadPolarCandela(ByVal FilePath As String)
        Using sRead As StreamReader = New StreamReader(FilePath)
        Dim strRead As String = ""

        '====1. Find the start line of data "Data generated at... "
        strRead = sRead.ReadLine
        ' The search for the marker is case-insensitive. If the stream ends before the marker or
        ' before the phi line, the sub returns, Using closes the reader, and the previous raw data
        ' stays in place.
        Do While InStr(LCase(strRead), "data generated at") <= 0
            If sRead.EndOfStream Then
                Exit Sub
            End If
            strRead = sRead.ReadLine
        Loop

        '====2. Find the phi angle (y cordinate = height)
        Dim HasData_Y As Boolean = False
        Dim strArr() As String = Nothing
        ' Blank lines leave an empty first token and are skipped, so the first line with content
        ' is taken as the phi axis.
        Do While Not HasData_Y
            If sRead.EndOfStream Then
                Exit Sub
            End If
            strRead = sRead.ReadLine
            strRead = RemoveRedundantSpace(strRead, True, True)
            strArr = Split(strRead, " ")
            If strArr(0) <> "" Then
                HasData_Y = True
            End If
        Loop
        ReDim mOriginDataY(strArr.Length - 1)
        For i As Integer = 0 To strArr.Length - 1
            mOriginDataY(i) = Double.Parse(strArr(i))
        Next

        '====2. Read theta angle (x coordinate = width), intensity value of the data.
        Dim mIndex As Integer = 0
        Dim mTemp_Value_Origin(,) As Double = Nothing
        Do While Not sRead.EndOfStream
            strRead = sRead.ReadLine
            strRead = RemoveRedundantSpace(strRead, True, True)
            strArr = Split(strRead, " ")
            If strArr(0) <> "" Then
                ReDim Preserve mOriginDataX(0 To mIndex)
                ' The temporary table is laid out as (phi, theta) because ReDim Preserve can only
                ' grow the last dimension, and theta is the count that grows line by line.
                ReDim Preserve mTemp_Value_Origin(0 To UBound(mOriginDataY), 0 To mIndex)
                mOriginDataX(mIndex) = Double.Parse(strArr(0))
                ' Token 0 is theta, and the last token is dropped. For example, "10 5 7 0" gives
                ' theta 10 with values 5 and 7. Each row may hold at most one value per phi angle,
                ' or the index runs past the table.
                For i As Integer = 1 To strArr.Length - 2  '<-- the last value of "strArr(strArr.Length - 1)" is always ZERO
                    mTemp_Value_Origin(i - 1, mIndex) = Double.Parse(strArr(i))
                Next
                mIndex += 1
            End If
        Loop
        ' Turns the (phi, theta) table into the layout the resampler expects, using the axes to
        ' size it.
        mOriginDataZ = ArrayTranspose(mTemp_Value_Origin, mOriginDataX, mOriginDataY)
        sRead.Close()
        End Using
    End Sub

    Private Sub ReadRectangularCandela(ByVal FilePath As String)
        ' Any exception while reading is passed on to the caller.
        Try
            ' The horizontal count is found first because GetWholeDataAndVerticalAngles needs it
            ' to fill the vertical angles, horizontal angles and intensities through its ByRef
            ' arguments.
            Dim mNum_Horizontal As Integer = GetNumberOfHorizontal(FilePath)
            Dim mVertAngs() As Double
            Dim mHorizAngs() As Double = Nothing
            Dim mIntens_Origin(,) As Double
            mVertAngs = Nothing
            mIntens_Origin = Nothing
            GetWholeDataAndVerticalAngles(FilePath, mNum_Horizontal, mVertAngs, mHorizAngs, mIntens_Origin)
            ' X and Y are assigned before Z is built. If the transpose throws, the new axes sit
            ' next to the old table.
            mOriginDataX = mHorizAngs
            mOriginDataY = mVertAngs
            mOriginDataZ = ArrayTranspose(mIntens_Origin, mHorizAngs, mVertAngs)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub ReadPolarCandela_Iso(ByVal FilePath As String)
        Try

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ReadRectangularCandela_Iso(ByVal FilePath As String)
        Try

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Used only by the SpecifiedPoints error. It must hold at least one point, or that error
    ''' leaves mErrorVal unchanged.
    ''' </summary>
    Public Property SpecifiedTargetPoints() As Collection
        Get
            Return mTargetPnts
        End Get
        Set(ByVal value As Collection)
            mTargetPnts = value
        End Set
    End Property

    Public Sub Set_ThetaPhiTable_Target(ByVal ThetaAxis() As Double, ByVal PhiAxis() As Double, ByVal Table(,) As Double, Optional ByVal ReSamplePntNum_Theta As Integer = 19, Optional ByVal ReSamplePntNum_Phi As Integer = 6)
        ' The table must be (theta, phi) with bounds equal to the axis bounds. On a mismatch the
        ' user is warned and the previous target stays in place.
        If Not UBound(Table, 1) = UBound(ThetaAxis) Or Not UBound(Table, 2) = UBound(PhiAxis) Then
            MsgBox("Error in setting the target theta-phi table! Please check! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
        ' The arrays are stored by reference. If the caller later edits them, the raw target
        ' changes, but the resampled grid does not until the next resample.
        mTargetDataX = ThetaAxis
        mTargetDataY = PhiAxis
        mTargetDataZ = Table
        ' Resamples immediately, so the target grid matches the given counts. These must equal the
        ' origin counts for the whole-table error types to compute.
        Me.Resample_ThetaPhiTable_TargetData(ReSamplePntNum_Theta, ReSamplePntNum_Phi)
    End Sub
#End Region

#Region " Subs and Functions for Calculation of Target Data and Error Term "
    ' Sub 1. re-sample the target data points
    Private Sub Resample_ThetaPhiTable_OriginData(Optional ByVal SamplePntNum_Theta As Integer = 19, Optional ByVal SamplePntNum_Phi As Integer = 6)
        ' Stores the counts before resampling so they can be reused later to restore this grid.
        mThetaNum_Origin = SamplePntNum_Theta
        mPhiNum_Origin = SamplePntNum_Phi
        GenerateThetaPhiTable(mDataFormat, mOriginDataZ, mOriginDataX, mOriginDataY, _
                              mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, mThetaNum_Origin, mPhiNum_Origin)
    End Sub

    Private Sub Resample_ThetaPhiTable_TargetData(Optional ByVal SamplePntNum_Theta As Integer = 19, Optional ByVal SamplePntNum_Phi As Integer = 6)
        mThetaNum_Target = SamplePntNum_Theta
        mPhiNum_Target = SamplePntNum_Phi
        ' The format is fixed to polar because the target is always supplied as a theta-phi table,
        ' whatever format the origin file had.
        GenerateThetaPhiTable(DataFormats.Polar_CandelaDistribution, mTargetDataZ, mTargetDataX, mTargetDataY, _
                              mGenDataValue_Target, mGenDataTheta_Target, mGenDataPhi_Target, mThetaNum_Target, mPhiNum_Target)
    End Sub

    ' Sub 2. re-build the data to specified theta and phi (as bases for the outside routine to calculate integral)
    Private Sub Calculate_Integral_OriginData(Optional ByVal Num_Theta As Integer = 91, Optional ByVal Num_Phi As Integer = 72)
        ' Local arrays keep the shared resampled grid untouched while the integral is computed.
        Dim theta() As Double = Nothing
        Dim phi() As Double = Nothing
        Dim value(,) As Double = Nothing
        GenerateThetaPhiTable(mDataFormat, mOriginDataZ, mOriginDataX, mOriginDataY, _
                              value, theta, phi, Num_Theta, Num_Phi)
        ' The phi seam must be closed before integrating, or the last phi step up to 360 would be
        ' missing from the integral.
        CloseThePhiTurn(phi, value)
        mGenData_IntVal_Origin = IgrtRadIntensity(theta, phi, value)
    End Sub

    Private Sub Calculate_Integral_TargetData(Optional ByVal Num_Theta As Integer = 91, Optional ByVal Num_Phi As Integer = 72)
        Dim theta() As Double = Nothing
        Dim phi() As Double = Nothing
        Dim value(,) As Double = Nothing
        GenerateThetaPhiTable(DataFormats.Polar_CandelaDistribution, mTargetDataZ, mTargetDataX, mTargetDataY, _
                              value, theta, phi, Num_Theta, Num_Phi)
        CloseThePhiTurn(phi, value)
        mGenData_IntVal_Target = IgrtRadIntensity(theta, phi, value)
    End Sub

    ''' <summary>
    ''' A full table's phi grid stops one step short of 360. Its phi 0 column is repeated at 360 so
    ''' the integral covers the whole turn; two-slice tables are left as they are.
    ''' </summary>
    Private Sub CloseThePhiTurn(ByRef phi() As Double, ByRef value(,) As Double)
        ' For example, 72 phi values with UBound 71 become 73, and the new last entry is 360.
        If UBound(phi) <= 1 Then Exit Sub
        value = ArrayExtend(value)
        ReDim Preserve phi(UBound(phi) + 1)
        phi(UBound(phi)) = 360
    End Sub

    ' Sub 3. compute integral value of two slices
    Private Sub Calculate_Integral_OriginData_SingleSlice()
        Dim value() As Double = Nothing
        mGenData_IntVal_Origin = 0
        ExtractColumnData(value, mGenDataValue_Origin, 0)
        mGenData_IntVal_Origin += Integral_Trapezoidal(mGenDataTheta_Origin, value)
        ExtractColumnData(value, mGenDataValue_Origin, 1)
        mGenData_IntVal_Origin += Integral_Trapezoidal(mGenDataTheta_Origin, value)
    End Sub

    Private Sub Calculate_Integral_TargetData_SingleSlice()
        Dim value() As Double = Nothing
        mGenData_IntVal_Target = 0
        ExtractColumnData(value, mGenDataValue_Target, 0)
        mGenData_IntVal_Target += Integral_Trapezoidal(mGenDataTheta_Target, value)
        ExtractColumnData(value, mGenDataValue_Target, 1)
        mGenData_IntVal_Target += Integral_Trapezoidal(mGenDataTheta_Target, value)
    End Sub

    ' Sub 4. functions about errors
    Private Sub ComputeError_MaxValue(ByVal Target_Max As Double)
        Dim mMax_Origin As Double
        mMax_Origin = GetMaxValueOfMatrix2D(mGenDataValue_Origin)
        mErrorVal = (mMax_Origin - Target_Max) ^ 2
    End Sub

    Private Sub ComputeError_SpecifiedPoints()
        ' An empty collection leaves mErrorVal unchanged.
        If mTargetPnts.Count = 0 Then
            Exit Sub
        End If
        Dim mSqr_Sum As Double = 0
        Dim mComp_Value As Double
        ' Collection is 1-based, hence the loop from 1 to Count.
        For i As Integer = 1 To mTargetPnts.Count
            Dim pnt As struVector = mTargetPnts(i)
            ' The origin grid is interpolated at each target direction and compared with that
            ' point's Z value.
            mComp_Value = clsFitting.BL_Interpolation(mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, pnt.X, pnt.Y)
            mSqr_Sum += (mComp_Value - pnt.Z) ^ 2
        Next
        mErrorVal = mSqr_Sum
    End Sub

    Private Sub ComputeError_IntegratedValue()
        ' Both integrals always use a 91 by 72 grid from the raw data, whatever the resample
        ' counts are.
        Calculate_Integral_OriginData(91, 72)
        Calculate_Integral_TargetData(91, 72)
        mErrorVal = (mGenData_IntVal_Origin - mGenData_IntVal_Target) ^ 2
    End Sub

    Private Sub ComputeError_ThetaPhiTable()
        ' Grids of different size leave mErrorVal unchanged, so both sides must have been
        ' resampled with the same theta and phi counts.
        If Not UBound(mGenDataValue_Origin, 1) = UBound(mGenDataValue_Target, 1) Or Not UBound(mGenDataValue_Origin, 2) = UBound(mGenDataValue_Target, 2) Then
            Exit Sub
        End If
        Dim mSqr_Sum As Double = 0
        For idx_phi As Integer = 0 To UBound(mGenDataValue_Target, 2)
            For idx_theta As Integer = 0 To UBound(mGenDataValue_Target, 1)
                ' Each cell counts equally. For example, a 19 by 6 grid gives 114 squared terms.
                mSqr_Sum += (mGenDataValue_Target(idx_theta, idx_phi) - mGenDataValue_Origin(idx_theta, idx_phi)) ^ 2
            Next
        Next
        mErrorVal = mSqr_Sum
    End Sub

    Private Sub ComputeError_Normalized_Integral_Profile()
        If Not UBound(mGenDataValue_Origin, 1) = UBound(mGenDataValue_Target, 1) Or Not UBound(mGenDataValue_Origin, 2) = UBound(mGenDataValue_Target, 2) Then
            Exit Sub
        End If
        Dim mSqr_Sum As Double
        Dim mGenDataValue_ORG_Norm(,) As Double = Nothing
        Dim mGenDataValue_TGT_Norm(,) As Double = Nothing
        ' The integrals come from the raw data at 91 by 72, while the cells being scaled are from
        ' the resampled grid.
        Calculate_Integral_OriginData(91, 72)
        Calculate_Integral_TargetData(91, 72)
        ' Each grid is scaled by its own integral, so only the shape is compared and not the total
        ' intensity.
        CopyTable_Normalize(mGenDataValue_ORG_Norm, mGenDataValue_Origin, mGenData_IntVal_Origin)
        CopyTable_Normalize(mGenDataValue_TGT_Norm, mGenDataValue_Target, mGenData_IntVal_Target)

        mSqr_Sum = 0
        For idx_phi As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 2)
            For idx_theta As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 1)
                mSqr_Sum += (mGenDataValue_ORG_Norm(idx_theta, idx_phi) - mGenDataValue_TGT_Norm(idx_theta, idx_phi)) ^ 2
            Next
        Next
        mErrorVal = mSqr_Sum
    End Sub

    Private Sub ComputeError_Normalized_MaxValue_Profile()
        If Not UBound(mGenDataValue_Origin, 1) = UBound(mGenDataValue_Target, 1) Or Not UBound(mGenDataValue_Origin, 2) = UBound(mGenDataValue_Target, 2) Then
            Exit Sub
        End If
        Dim mSqr_Sum As Double
        Dim mMaxValue_Origin As Double
        Dim mMaxValue_Target As Double
        Dim mGenDataValue_ORG_Norm(,) As Double = Nothing
        Dim mGenDataValue_TGT_Norm(,) As Double = Nothing
        mMaxValue_Origin = GetMaxValueOfMatrix2D(mGenDataValue_Origin)
        mMaxValue_Target = GetMaxValueOfMatrix2D(mGenDataValue_Target)
        ' Each grid is normalized against its own peak, so an overall brightness factor does not
        ' change the error.
        CopyTable_Normalize(mGenDataValue_ORG_Norm, mGenDataValue_Origin, mMaxValue_Origin)
        CopyTable_Normalize(mGenDataValue_TGT_Norm, mGenDataValue_Target, mMaxValue_Target)

        mSqr_Sum = 0
        For idx_phi As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 2)
            For idx_theta As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 1)
                mSqr_Sum += (mGenDataValue_ORG_Norm(idx_theta, idx_phi) - mGenDataValue_TGT_Norm(idx_theta, idx_phi)) ^ 2
            Next
        Next
        mErrorVal = mSqr_Sum
    End Sub

    Private Sub ComputeError_Normalized_Integral_SingleSlice()
        Dim mSqr_Sum As Double
        ' These values go in the theta-count and phi-count positions of GenerateThetaPhiTable. The
        ' target slice table is therefore 91 theta by 72 phi.
        Dim mPhiSliceNum As Integer = 91
        Dim mThetaSlicePntNum As Integer = 72
        Dim mGenDataValue_ORG_Norm(,) As Double = Nothing
        Dim mGenDataValue_TGT_Norm(,) As Double = Nothing
        ' as the source data has only two slices,while the target data has better resolution,
        '    so here always used the orginal data slice as reference, and compute the sliced target data again
        GenerateThetaPhiTable_SpecifiedPhiSlice(mOriginDataZ, mOriginDataX, mOriginDataY, _
                              mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, mPhiSliceNum, mTargetDataY)
        ' Both calls overwrite the shared mGenData origin and target grids. The origin slice uses
        ' the target's raw phi axis to pick its slices.
        GenerateThetaPhiTable(DataFormats.Polar_CandelaDistribution, mTargetDataZ, mTargetDataX, mTargetDataY, _
                              mGenDataValue_Target, mGenDataTheta_Target, mGenDataPhi_Target, mPhiSliceNum, mThetaSlicePntNum)
        ' These slice integrals overwrite mGenData_IntVal_Origin and mGenData_IntVal_Target.
        ' Get_Integral_Origin and Get_Integral_Target recompute their own integrals.
        Calculate_Integral_OriginData_SingleSlice()
        Calculate_Integral_TargetData_SingleSlice()
        CopyTable_Normalize(mGenDataValue_ORG_Norm, mGenDataValue_Origin, mGenData_IntVal_Origin)
        CopyTable_Normalize(mGenDataValue_TGT_Norm, mGenDataValue_Target, mGenData_IntVal_Target)

        mSqr_Sum = 0
        For idx_phi As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 2)
            For idx_theta As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 1)
                mSqr_Sum += (mGenDataValue_ORG_Norm(idx_theta, idx_phi) - mGenDataValue_TGT_Norm(idx_theta, idx_phi)) ^ 2
            Next
        Next
        mErrorVal = mSqr_Sum
        ' Rebuilds both shared grids from the stored counts, so later calls to GetErrorValue and
        ' the getters see the normal grids again. If an earlier step throws, the slice tables stay
        ' in place.
        Me.Resample_ThetaPhiTable_OriginData(mThetaNum_Origin, mPhiNum_Origin)
        Me.Resample_ThetaPhiTable_TargetData(mThetaNum_Target, mPhiNum_Target)
    End Sub

    Private Sub ComputeError_Normalized_MaxValue_SingleSlice()
        Dim mSqr_Sum As Double
        Dim mMaxValue_Origin As Double
        Dim mMaxValue_Target As Double
        Dim mPhiSliceNum As Integer = 91
        Dim mThetaSlicePntNum As Integer = 72
        Dim mGenDataValue_ORG_Norm(,) As Double = Nothing
        Dim mGenDataValue_TGT_Norm(,) As Double = Nothing
        ' as the source data has only two slices,while the target data has better resolution,
        '    so here always used the orginal data slice as reference, and compute the sliced target data again
        GenerateThetaPhiTable_SpecifiedPhiSlice(mOriginDataZ, mOriginDataX, mOriginDataY, _
                              mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, mPhiSliceNum, mTargetDataY)
        ' Same slice setup as the integral-normalized variant, but this variant normalizes each
        ' grid against its own peak.
        GenerateThetaPhiTable(DataFormats.Polar_CandelaDistribution, mTargetDataZ, mTargetDataX, mTargetDataY, _
                              mGenDataValue_Target, mGenDataTheta_Target, mGenDataPhi_Target, mPhiSliceNum, mThetaSlicePntNum)

        mMaxValue_Origin = GetMaxValueOfMatrix2D(mGenDataValue_Origin)
        mMaxValue_Target = GetMaxValueOfMatrix2D(mGenDataValue_Target)
        CopyTable_Normalize(mGenDataValue_ORG_Norm, mGenDataValue_Origin, mMaxValue_Origin)
        CopyTable_Normalize(mGenDataValue_TGT_Norm, mGenDataValue_Target, mMaxValue_Target)

        mSqr_Sum = 0
        For idx_phi As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 2)
            For idx_theta As Integer = 0 To UBound(mGenDataValue_ORG_Norm, 1)
                mSqr_Sum += (mGenDataValue_ORG_Norm(idx_theta, idx_phi) - mGenDataValue_TGT_Norm(idx_theta, idx_phi)) ^ 2
            Next
        Next
        mErrorVal = mSqr_Sum
        ' Restores the resampled grids that the slice setup replaced.
        Me.Resample_ThetaPhiTable_OriginData(mThetaNum_Origin, mPhiNum_Origin)
        Me.Resample_ThetaPhiTable_TargetData(mThetaNum_Target, mPhiNum_Target)
    End Sub

    Private Sub ComputeError_Normalized_MaxValue_SingleSlice_PearsonCorrelation()
        Dim mPearson_Correl As Double
        Dim mMaxValue_Origin As Double
        Dim mMaxValue_Target As Double
        Dim mPhiSliceNum As Integer = 91
        Dim mThetaSlicePntNum As Integer = 72
        Dim mGenDataValue_ORG_Norm(,) As Double = Nothing
        Dim mGenDataValue_TGT_Norm(,) As Double = Nothing
        ' as the source data has only two slices,while the target data has better resolution,
        '    so here always used the orginal data slice as reference, and compute the sliced target data again
        GenerateThetaPhiTable_SpecifiedPhiSlice(mOriginDataZ, mOriginDataX, mOriginDataY, _
                              mGenDataValue_Origin, mGenDataTheta_Origin, mGenDataPhi_Origin, mPhiSliceNum, mTargetDataY)
        ' Same slice setup as the other single-slice variants before the correlation is taken.
        GenerateThetaPhiTable(DataFormats.Polar_CandelaDistribution, mTargetDataZ, mTargetDataX, mTargetDataY, _
                              mGenDataValue_Target, mGenDataTheta_Target, mGenDataPhi_Target, mPhiSliceNum, mThetaSlicePntNum)

        mMaxValue_Origin = GetMaxValueOfMatrix2D(mGenDataValue_Origin)
        mMaxValue_Target = GetMaxValueOfMatrix2D(mGenDataValue_Target)
        CopyTable_Normalize(mGenDataValue_ORG_Norm, mGenDataValue_Origin, mMaxValue_Origin)
        CopyTable_Normalize(mGenDataValue_TGT_Norm, mGenDataValue_Target, mMaxValue_Target)

        mPearson_Correl = 0
        Dim mOrig_Data() As Double = Nothing
        Dim mTarg_Data() As Double = Nothing
        ' Both grids are flattened in the same way, so equal positions in the two arrays hold the
        ' same direction.
        Convert2DArrayTo1DArray(mOrig_Data, mGenDataValue_ORG_Norm)
        Convert2DArrayTo1DArray(mTarg_Data, mGenDataValue_TGT_Norm)
        mPearson_Correl = clsStatistics.PearsonCorrelationCf(mOrig_Data, mTarg_Data)
        ' The error is 0 for perfect positive correlation. For example, r = 0.8 gives 0.2, and r =
        ' -1 gives 2.
        mErrorVal = Abs(mPearson_Correl - 1)
        ' Restores the shared resampled grids, as the other single-slice variants do.
        Me.Resample_ThetaPhiTable_OriginData(mThetaNum_Origin, mPhiNum_Origin)
        Me.Resample_ThetaPhiTable_TargetData(mThetaNum_Target, mPhiNum_Target)
    End Sub
#End Region
End Class
