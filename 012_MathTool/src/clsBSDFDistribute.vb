''' <summary>
''' Resamples a measured scattering distribution into two tables. One is an intensity table on an
''' even theta/phi grid (theta 0..90, phi 0..360, in degrees). The other is a BSDF table on a
''' beta/azimuth grid, where beta is the in-plane distance between the output direction's projection
''' and the specular direction's projection. SetData stores the origin grid and mode, builds the
''' theta/phi axes, then fills both tables; for ThetaABg the beta table must come first because the
''' angular table samples it. ThetaPhi2BetaPhi and BetaPhi2ThetaPhi convert between the two
''' coordinate systems around the specular direction set by the constructor, and every interpolation
''' goes through clsFitting.BL_Interpolation.
''' </summary>
<Serializable()>
Public Class clsBSDFDistribute
    Private mName As String
    ''' <summary>
    ''' Set by SetData; decides which grid the origin data lies on and how GenerateAngularTable and
    ''' CreateBetaTableByThetaPhi fill each cell.
    ''' </summary>
    Private mCreationMode As CreationModes
    ''' <summary>
    ''' Only X and Y are read, and Z stays 0, so all beta/azimuth geometry stays in the surface
    ''' plane.
    ''' </summary>
    Private mSpecularDirection As struVector

    ''' <summary>
    ''' Origin grid as passed to SetData: X and Y axes (theta/phi or beta/azimuth, depending on
    ''' mode) and Z values over them. These are kept by reference, not copied.
    ''' </summary>
    Private mOriginDataX() As Double
    Private mOriginDataY() As Double
    Private mOriginDataZ(,) As Double

    ''' <summary>
    ''' Intensity table (BSDF times cos theta) with theta rows and phi columns. It is filled by
    ''' GenerateAngularTable or supplied through the Set_ methods.
    ''' </summary>
    Private mGeneratedDataTheta() As Double
    Private mGeneratedDataPhi() As Double
    Private mGeneratedDataValue(,) As Double

    ''' <summary>
    ''' BSDF table with beta rows (0..2) and azimuth columns (0..360). Because ReDim takes upper
    ''' bounds, it has BetaNum + 1 rows and AziNum + 1 columns.
    ''' </summary>
    Private mGeneratedBeta() As Double
    Private mGeneratedPhi() As Double
    Private mGeneratedBSDF(,) As Double


    ''' <summary>
    ''' Value kinds for DataTypeConvertion; the class only requests BSDF to INTENSITY.
    ''' </summary>
    Private Enum DataTypes
        BSDF
        INTENSITY
    End Enum

    ''' <summary>
    ''' ThetaPhi and BetaPhi name the grid of the origin data. ThetaABg is theta/phi data plus the
    ''' A, B, g model for beta points off the hemisphere, and only the second SetData overload
    ''' accepts it.
    ''' </summary>
    Public Enum CreationModes
        ThetaPhi
        ThetaABg
        BetaPhi
    End Enum

    ''' <summary>
    ''' Point counts for the theta and phi axes; GenerateAngularTable sizes its table from them, so
    ''' they must match the axis lengths.
    ''' </summary>
    Private mThetaNum As Integer
    Private mPhiNum As Integer

    ''' <summary>
    ''' Declared without a type, so it holds an Object; it keeps the last IntegratedVal result,
    ''' which is recomputed on every read anyway.
    ''' </summary>
    Private mIntegratedVal

    ''' <summary>
    ''' Upper bounds, not counts: 20 and 36 give 21 beta points at 0.1 spacing and 37 azimuth points
    ''' at 10 degrees.
    ''' </summary>
    Private mBetaNum As Integer
    Private mAziNum As Integer

    ''' <summary>
    ''' IncAngle and AziAngle (degrees) give the incident direction; its mirror direction projected
    ''' onto the surface plane is the reference of every beta/azimuth conversion.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal IncAngle As Double, ByVal AziAngle As Double)
        mName = Name
        ' Example: IncAngle 30 and AziAngle 0 give about (0.5, 0, 0). IncAngle 0 gives the zero
        ' vector, which both conversions treat as normal incidence.
        mSpecularDirection = New struVector(Math.Sin(DegToRad(IncAngle)) * Math.Cos(DegToRad(AziAngle)), Math.Sin(DegToRad(IncAngle)) * Math.Sin(DegToRad(AziAngle)), 0)
    End Sub

    ''' <summary>
    ''' Refines given axes by inserting the same number of evenly spaced points into every interval.
    ''' Theta grows to at least 91 points, or to the given length if longer, and to at least
    ''' ThetaNum; phi follows the same rule with 181.
    ''' </summary>
    Private Sub BuildThetaPhiArr_InsertPntWay(ByVal DataX() As Double, ByVal DataY() As Double, ByVal ThetaNum As Integer, ByVal PhiNum As Integer)
        Dim iLimNum1, iLimNum2, i, j, iCounter1, iCounter2 As Integer

        If DataX.Length <= 91 Then
            iLimNum1 = Math.Max(91, ThetaNum)
        Else
            iLimNum1 = Math.Max(DataX.Length, ThetaNum)
        End If

        ' Tries 0, 1, 2 … inserted points per interval, giving a length of n + (n - 1) * k.
        ' Example: 10 theta points against a limit of 91 stop at k = 9, since 10 + 9 * 9 = 91. If
        ' no k up to 90 reaches the limit, the last one is kept.
        For iCounter1 = 0 To 90
            mThetaNum = DataX.Length + (DataX.Length - 1) * iCounter1
            i = iCounter1
            If mThetaNum >= iLimNum1 Then
                Exit For
            End If
        Next

        ReDim mGeneratedDataTheta(mThetaNum - 1)

        ' With no insertion, the given array itself becomes the axis, shared with the caller, and
        ' replaces the array just allocated.
        If i = 0 Then
            mGeneratedDataTheta = DataX
        Else
            For j = 0 To DataX.Length - 1
                ' Original points land every (i + 1) slots and the i slots between them are filled
                ' linearly; with i = 9 between 0 and 10 degrees, the inserted values are 1, 2 … 9.
                mGeneratedDataTheta((i + 1) * j) = DataX(j)
            Next
            For j = 0 To DataX.Length - 2
                For k As Integer = 1 To i
                    mGeneratedDataTheta((i + 1) * j + k) = DataX(j) + (DataX(j + 1) - DataX(j)) * (k) / (i + 1)
                Next
            Next
        End If

        If DataY.Length <= 181 Then
            iLimNum2 = Math.Max(181, PhiNum)
        Else
            iLimNum2 = Math.Max(DataY.Length, PhiNum)
        End If

        For iCounter2 = 0 To 180
            mPhiNum = DataY.Length + (DataY.Length - 1) * iCounter2
            ' j carries the phi insertion count from here on, and i is reused below as the point
            ' index.
            j = iCounter2
            If mPhiNum >= iLimNum2 Then
                Exit For
            End If
        Next

        ReDim mGeneratedDataPhi(mPhiNum - 1)

        If j = 0 Then
            mGeneratedDataPhi = DataY
        Else
            For i = 0 To DataY.Length - 1
                mGeneratedDataPhi((j + 1) * i) = DataY(i)
            Next
            For i = 0 To DataY.Length - 2
                For k As Integer = 1 To j
                    mGeneratedDataPhi((j + 1) * i + k) = DataY(i) + (DataY(i + 1) - DataY(i)) * (k) / (j + 1)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Ignores the data arrays and lays out evenly spaced axes, theta from 0 to 90 and phi from 0
    ''' to 360, both ends included. Example: 15 and 31 points give steps of about 6.43 and 12
    ''' degrees.
    ''' </summary>
    Private Sub BuildThetaPhiArr_EqStepWay(ByVal DataX() As Double, ByVal DataY() As Double, ByVal ThetaNum As Integer, ByVal PhiNum As Integer)
        mThetaNum = ThetaNum
        mPhiNum = PhiNum
        Dim i, j As Integer
        Dim dTheta, dPhi As Double
        ReDim mGeneratedDataTheta(mThetaNum - 1)
        ReDim mGeneratedDataPhi(mPhiNum - 1)

        For i = 0 To mThetaNum - 1
            ' A count of 1 gives 0 / 0, which is NaN in Double division.
            dTheta = 90 * i / (mThetaNum - 1)
            mGeneratedDataTheta(i) = dTheta
        Next
        For j = 0 To mPhiNum - 1
            dPhi = 360 * j / (mPhiNum - 1)
            mGeneratedDataPhi(j) = dPhi
        Next
    End Sub

    ''' <summary>
    ''' Fills both tables for origin data on a theta/phi or beta/azimuth grid. ThetaABg throws here
    ''' because it needs A, B and g.
    ''' </summary>
    Public Sub SetData(ByVal CreationMode As CreationModes, _
                           ByVal DataX() As Double, _
                           ByVal DataY() As Double, _
                           ByVal DataValue(,) As Double, _
                           Optional ByVal ThetaNum As Integer = 15, _
                           Optional ByVal PhiNum As Integer = 31, _
                           Optional ByVal BetaNum As Integer = 20, _
                           Optional ByVal AziNum As Integer = 36)

        mCreationMode = CreationMode
        mOriginDataX = DataX
        mOriginDataY = DataY
        mOriginDataZ = DataValue
        mBetaNum = BetaNum
        mAziNum = AziNum
        ' Runs before either table is built, because GenerateAngularTable walks these axes and
        ' relies on the mThetaNum and mPhiNum values set here.
        BuildThetaPhiArr_EqStepWay(DataX, DataY, ThetaNum, PhiNum)
        Select Case mCreationMode
            Case CreationModes.ThetaPhi
                ' In these two modes both tables read only the origin data, so the order of the
                ' two calls does not change the result.
                GenerateAngularTable()
                CreateBetaTableByThetaPhi()
            Case CreationModes.BetaPhi
                GenerateAngularTable()
                CreateBetaTableByThetaPhi()
            Case Else
                Throw New Exception("Insufficient arguments for routine SetData in clsBSDFDistribute")
        End Select
    End Sub

    ''' <summary>
    ''' Overload for ThetaABg: theta/phi origin data plus the parameters of A / (B + beta^g), used
    ''' for beta points whose direction falls off the hemisphere.
    ''' </summary>
    Public Sub SetData(ByVal CreationMode As CreationModes, _
                       ByVal DataX() As Double, _
                       ByVal DataY() As Double, _
                       ByVal DataValue(,) As Double, _
                       ByVal A As Double, _
                       ByVal B As Double, _
                       ByVal g As Double, _
                       Optional ByVal ThetaNum As Integer = 15, _
                                           Optional ByVal PhiNum As Integer = 31, _
                       Optional ByVal BetaNum As Integer = 21, _
                       Optional ByVal AziNum As Integer = 36)

        mCreationMode = CreationMode
        mOriginDataX = DataX
        mOriginDataY = DataY
        mOriginDataZ = DataValue
        mThetaNum = ThetaNum
        mPhiNum = PhiNum
        mBetaNum = BetaNum
        mAziNum = AziNum

        BuildThetaPhiArr_EqStepWay(DataX, DataY, ThetaNum, PhiNum)

        Select Case mCreationMode
            Case CreationModes.ThetaABg
                ' Order matters here: in ThetaABg mode GenerateAngularTable interpolates from the
                ' beta table, so that table is built first.
                CreateBetaTableByThetaPhi(True, A, B, g)
                GenerateAngularTable()
            Case Else
                Throw New Exception("Wrong arguments for routine SetData in clsBSDFDistribute")
        End Select

    End Sub

    ''' <summary>
    ''' These setters store the caller's arrays without checking them; IntegratedVal assumes the
    ''' table has one row per theta entry and one column per phi entry.
    ''' </summary>
    Public Sub Set_AxisTheta(ByVal Axis1() As Double)
        mGeneratedDataTheta = Axis1
    End Sub

    Public Sub Set_AxisPhi(ByVal Axis2() As Double)
        mGeneratedDataPhi = Axis2
    End Sub

    Public Sub Set_AngularTable(ByVal Arr(,) As Double)
        mGeneratedDataValue = Arr
    End Sub

    ''' <summary>
    ''' The getters return the internal arrays themselves, so writing into a returned array changes
    ''' this object.
    ''' </summary>
    Public ReadOnly Property AxisTheta() As Double()
        Get
            AxisTheta = mGeneratedDataTheta
        End Get
    End Property

    Public ReadOnly Property AxisPhi() As Double()
        Get
            AxisPhi = mGeneratedDataPhi
        End Get
    End Property

    Public ReadOnly Property AngularTable() As Double(,)
        Get
            AngularTable = mGeneratedDataValue
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on each read from the current axes and table; returns 0 when no table has been
    ''' built or set.
    ''' </summary>
    Public ReadOnly Property IntegratedVal() As Double
        Get
            If mGeneratedDataValue Is Nothing Then
                IntegratedVal = 0
            Else
                mIntegratedVal = IgrtRadIntensity(mGeneratedDataTheta, _
                                                  mGeneratedDataPhi, _
                                                  mGeneratedDataValue)
                IntegratedVal = CDbl(mIntegratedVal)
            End If
        End Get
    End Property

    Public ReadOnly Property AxisBeta() As Double()
        Get
            AxisBeta = mGeneratedBeta
        End Get
    End Property

    Public ReadOnly Property AxisAzi() As Double()
        Get
            AxisAzi = mGeneratedPhi
        End Get
    End Property

    Public ReadOnly Property BSDFTable() As Double(,)
        Get
            BSDFTable = mGeneratedBSDF
        End Get
    End Property

    ''' <summary>
    ''' Each cell samples a BSDF at its direction and multiplies it by cos theta to get intensity.
    ''' ThetaPhi samples the origin grid at (theta, phi). BetaPhi converts to (beta, azimuth) and
    ''' samples the origin grid there. ThetaABg converts the same way but samples the beta table
    ''' instead.
    ''' </summary>
    Private Sub GenerateAngularTable()
        Dim i, j As Integer
        Dim dPhi, dTheta, dBeta, dAzi As Double
        ' Sized from mThetaNum and mPhiNum, which must match the axis lengths or the loop reads
        ' past the axes.
        ReDim mGeneratedDataValue(mThetaNum - 1, mPhiNum - 1)
        For i = 0 To mThetaNum - 1
            For j = 0 To mPhiNum - 1
                dTheta = mGeneratedDataTheta(i)
                dPhi = mGeneratedDataPhi(j)
                Select Case mCreationMode
                    Case CreationModes.ThetaPhi
                        mGeneratedDataValue(i, j) = DataTypeConvertion(dTheta, _
                                      clsFitting.BL_Interpolation(mOriginDataZ, _
                                                             mOriginDataX, _
                                                             mOriginDataY, _
                                                             dTheta, _
                                                             dPhi), _
                                      DataTypes.BSDF, _
                                      DataTypes.INTENSITY)

                    Case CreationModes.ThetaABg
                        ThetaPhi2BetaPhi(dTheta, dPhi, dBeta, dAzi)

                        ' ThetaPhi2BetaPhi wraps the azimuth once, so for phi values within 0..360
                        ' the result stays at or below 360.
                        If dAzi > 360 Then Throw New Exception("Azimuth angle larger than 360 in routine GenerateAngularTable")
                        mGeneratedDataValue(i, j) = DataTypeConvertion(dTheta, _
                                      clsFitting.BL_Interpolation(mGeneratedBSDF, _
                                                             mGeneratedBeta, _
                                                             mGeneratedPhi, _
                                                             dBeta, _
                                                             dAzi), _
                                      DataTypes.BSDF, _
                                      DataTypes.INTENSITY)

                    Case CreationModes.BetaPhi
                        ThetaPhi2BetaPhi(dTheta, dPhi, dBeta, dAzi)
                        If dAzi > 360 Then Throw New Exception("Azimuth angle larger than 360 in routine GenerateAngularTable")
                        mGeneratedDataValue(i, j) = DataTypeConvertion(dTheta, _
                                       clsFitting.BL_Interpolation(mOriginDataZ, _
                                                              mOriginDataX, _
                                                              mOriginDataY, _
                                                              dBeta, _
                                                              dAzi), _
                                       DataTypes.BSDF, _
                                       DataTypes.INTENSITY)
                End Select

            Next
        Next
    End Sub

    Private Function RadToDeg(ByVal rad As Double) As Double
        RadToDeg = rad * 57.2958
    End Function

    Private Function DegToRad(ByVal deg As Double) As Double
        DegToRad = deg * 0.017453
    End Function

    ''' <summary>
    ''' Maps an output direction given by polar theta and azimuth phi (degrees) to beta and an
    ''' azimuth around the specular point. Beta is the distance from the specular projection to (sin
    ''' theta cos phi, sin theta sin phi), so it runs from 0 to 2. Example: at normal incidence,
    ''' theta 30 gives beta 0.5 and azi = phi + 90.
    ''' </summary>
    Public Sub ThetaPhi2BetaPhi(ByVal theta As Double, ByVal phi As Double, ByRef beta As Double, ByRef azi As Double)
        Dim theta_rad, phi_rad As Double
        Dim SpecularPoint_Rec, mStraOutput_Rec, mDiffOutput_Rec As struVector
        theta_rad = DegToRad(theta)
        phi_rad = DegToRad(phi)

        SpecularPoint_Rec = New struVector(mSpecularDirection.X, mSpecularDirection.Y, 0)
        mStraOutput_Rec.X = Math.Sin(theta_rad) * Math.Cos(phi_rad)
        mStraOutput_Rec.Y = Math.Sin(theta_rad) * Math.Sin(phi_rad)
        mStraOutput_Rec.Z = 0
        mDiffOutput_Rec = mStraOutput_Rec - SpecularPoint_Rec
        beta = mDiffOutput_Rec.Length()
        ' Below 1e-6 the specular projection has no direction to measure from, so the azimuth is
        ' phi shifted by the same 90 degrees.
        If (SpecularPoint_Rec.Length < 0.000001) Then
            azi = phi + 90
            If azi > 360 Then
                azi = azi - 360
            End If
        Else
            ' Example: with IncAngle 30, AziAngle 0, theta 30 and phi 180, the difference vector
            ' is about (-1, 0), beta is about 1, the angle is π and the azimuth comes out near
            ' 270.
            Dim beta_tmp As Object
            beta_tmp = struVector.Angle(mDiffOutput_Rec, SpecularPoint_Rec)
            ' Angle is unsigned, so a difference vector clockwise of the mirror projection takes
            ' the rest of the turn: the azimuth runs counter-clockwise about +Z, 0..2π, the way
            ' BetaPhi2ThetaPhi turns the mirror direction back.
            If struVector.Cross(SpecularPoint_Rec, mDiffOutput_Rec).Z < 0 Then beta_tmp = 2 * Math.PI - CDbl(beta_tmp)
            ' It is converted from radians and shifted by 90, the same offset BetaPhi2ThetaPhi
            ' subtracts, and wrapped once as at normal incidence.
            azi = RadToDeg(CDbl(beta_tmp)) + 90
            If azi > 360 Then
                azi = azi - 360
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inverse of ThetaPhi2BetaPhi. It starts from the unit specular projection (or +X at normal
    ''' incidence), turns it about +Z by azi - 90, scales it by beta and adds the specular
    ''' projection back. The resulting output projection has length sin theta.
    ''' </summary>
    Public Sub BetaPhi2ThetaPhi(ByVal beta As Double, ByVal azi As Double, ByRef theta As Double, ByRef phi As Double)
        Dim Init_Input_Ori_Rec, SpecularPoint_Rec, mBetaDir_Rec, mResultDir_Rec As struVector
        Dim mTheta_Rad, mLength, mPhi_ As Double
        SpecularPoint_Rec = New struVector(mSpecularDirection.X, mSpecularDirection.Y, 0)
        If (SpecularPoint_Rec.Length = 0) Then
            Init_Input_Ori_Rec = New struVector(1, 0, 0)
        Else
            Init_Input_Ori_Rec = SpecularPoint_Rec
            Init_Input_Ori_Rec.Normalize()
        End If
        mBetaDir_Rec = New struVector(0, 0, 1)
        Init_Input_Ori_Rec.RotateVecArAxis(mBetaDir_Rec, azi - 90)
        Init_Input_Ori_Rec = beta * Init_Input_Ori_Rec

        mResultDir_Rec = Init_Input_Ori_Rec + SpecularPoint_Rec

        mLength = mResultDir_Rec.Length
        ' A projection longer than 1 has no direction on the hemisphere, so theta and phi become
        ' 361; callers test theta > 360 to take their fallback.
        If mLength > 1 Then
            theta = 361
            phi = 361
        ElseIf (Math.Abs(mLength) < 0.000001) Then
            theta = 0
            phi = azi - 90
        Else
            mTheta_Rad = System.Math.Asin(mLength)
            ' Quadrant selection puts phi in 0..2π. When X is 0, Y / X is infinite and Atan gives
            ' π/2, so the result lands on 90 or 270 degrees; X = Y = 0 is already caught by the
            ' length check.
            If mResultDir_Rec.X >= 0 Then
                If mResultDir_Rec.Y >= 0 Then
                    mPhi_ = Math.Atan(Math.Abs(mResultDir_Rec.Y / mResultDir_Rec.X))
                Else
                    mPhi_ = System.Math.PI * 2 - Math.Atan(Math.Abs(mResultDir_Rec.Y / mResultDir_Rec.X))
                End If
            Else
                If mResultDir_Rec.Y >= 0 Then
                    mPhi_ = System.Math.PI - Math.Atan(Math.Abs(mResultDir_Rec.Y / mResultDir_Rec.X))
                Else
                    mPhi_ = System.Math.PI + Math.Atan(Math.Abs(mResultDir_Rec.Y / mResultDir_Rec.X))
                End If
            End If

            theta = RadToDeg(mTheta_Rad)
            phi = RadToDeg(mPhi_)
        End If

    End Sub

    ''' <summary>
    ''' Builds the beta table on a caller-supplied beta axis, sampling origin data that must already
    ''' lie on a beta/azimuth grid. BetaArr replaces the allocated axis, is kept by reference, and
    ''' may have at most BetaNum + 1 entries, the row count of the table.
    ''' </summary>
    Public Sub CreateBetaTable_Intelligent(ByVal BetaArr() As Double)
        Dim i, j As Integer
        ReDim mGeneratedBeta(mBetaNum)
        ReDim mGeneratedPhi(mAziNum)
        ReDim mGeneratedBSDF(mBetaNum, mAziNum)

        mGeneratedBeta = BetaArr

        ' Example: AziNum 36 gives a 10-degree step and 37 columns, 0 through 360.
        Dim mdPhi As Double = CDbl(360) / mAziNum

        For j = 0 To mAziNum
            mGeneratedPhi(j) = mdPhi * j
        Next

        For i = 0 To mGeneratedBeta.Length - 1
            For j = 0 To mAziNum
                mGeneratedBSDF(i, j) = clsFitting.BL_Interpolation(mOriginDataZ, _
                                                              mOriginDataX, _
                                                              mOriginDataY, _
                                                              mGeneratedBeta(i), _
                                                              mGeneratedPhi(j))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the beta table over beta 0..2 and azimuth 0..360. For ThetaPhi and ThetaABg, each
    ''' cell is mapped back to theta/phi and sampled from the origin grid; BetaPhi samples the
    ''' origin grid at (beta, azimuth) directly. Directions off the hemisphere get A / (B + beta^g)
    ''' when withABg is set, and 0 otherwise.
    ''' </summary>
    Private Sub CreateBetaTableByThetaPhi(Optional ByVal withABg As Boolean = False, Optional ByVal A As Double = 1, Optional ByVal B As Double = 0.1, Optional ByVal g As Double = 3)
        Dim i, j, l, m As Integer
        Dim TmpPhiArr(), TmpThetaPhiArr(,), TmpTheta, TmpPhi As Double
        Dim bAddSymmetryDeg As Boolean
        ' The two branches differ in that fallback and in the modes they fill: ThetaABg here,
        ' ThetaPhi and BetaPhi below.
        If withABg Then
            ReDim mGeneratedBeta(mBetaNum)
            ReDim mGeneratedPhi(mAziNum)
            ReDim mGeneratedBSDF(mBetaNum, mAziNum)

            ' Beta reaches 2, the largest distance between two unit-length in-plane projections;
            ' BetaNum 20 gives steps of 0.1.
            Dim mdBeta = 2.0# / (mGeneratedBeta.Length - 1)
            For i = 0 To mGeneratedBeta.Length - 1
                mGeneratedBeta(i) = mdBeta * i
            Next

            mdBeta = CDbl(360) / mAziNum
            For j = 0 To mAziNum
                mGeneratedPhi(j) = mdBeta * j
            Next

            bAddSymmetryDeg = False
            TmpPhiArr = New Double() {0, 0, 0}
            ReDim TmpThetaPhiArr(mBetaNum, 2)

            ' Origin data with exactly three phi entries is treated as symmetric. Only the
            ' directions along the specular projection and opposite it are sampled, giving columns
            ' 0 and 180, and column 360 repeats column 0.
            If mOriginDataY.Length = 3 Then
                bAddSymmetryDeg = True
                TmpPhiArr(0) = 0
                TmpPhiArr(1) = 180
                TmpPhiArr(2) = 360
                For m = 0 To 1
                    For l = 0 To mBetaNum
                        ' Passing TmpPhiArr(m) + 90 cancels the 90-degree offset inside
                        ' BetaPhi2ThetaPhi, so column 0 lies along the specular projection and
                        ' column 180 opposite it.
                        BetaPhi2ThetaPhi(mGeneratedBeta(l), TmpPhiArr(m) + 90, TmpTheta, TmpPhi)
                        If TmpTheta > 360 Then
                            TmpThetaPhiArr(l, m) = GetBSDFbyABg_Beta(A, B, g, mGeneratedBeta(l))
                        Else
                            ' Keeps theta just under 90 and phi within 0..360 before sampling.
                            If TmpTheta > 90 Then TmpTheta = 89.99
                            If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                            If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                            TmpThetaPhiArr(l, m) = clsFitting.BL_Interpolation(mOriginDataZ, mOriginDataX, mOriginDataY, TmpTheta, TmpPhi)
                        End If
                    Next
                Next

                For l = 0 To mBetaNum
                    TmpThetaPhiArr(l, 2) = TmpThetaPhiArr(l, 0)
                Next
            End If

            For m = 0 To mGeneratedBeta.Length - 1
                For l = 0 To mAziNum
                    If bAddSymmetryDeg And mCreationMode = CreationModes.ThetaABg Then

                        ' Each output azimuth is read back with the same 90-degree shift, so
                        ' azimuth 90 hits column 0 and 270 hits column 180; other azimuths
                        ' interpolate between them.
                        TmpPhi = mGeneratedPhi(l) - 90
                        If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                        If TmpPhi > 360 Then TmpPhi = TmpPhi - 360

                        mGeneratedBSDF(m, l) = clsFitting.BL_Interpolation(TmpThetaPhiArr, mGeneratedBeta, TmpPhiArr, mGeneratedBeta(m), TmpPhi)
                    ElseIf Not bAddSymmetryDeg And mCreationMode = CreationModes.ThetaABg Then
                        ' Without symmetry, every cell is mapped back to theta/phi and sampled
                        ' from the origin grid.
                        BetaPhi2ThetaPhi(mGeneratedBeta(m), mGeneratedPhi(l), TmpTheta, TmpPhi)
                        If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                        If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                        If TmpTheta > 360 Then
                            mGeneratedBSDF(m, l) = GetBSDFbyABg_Beta(A, B, g, mGeneratedBeta(m))
                        Else
                            If TmpTheta > 90 Then TmpTheta = 89.99

                            If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                            If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                            mGeneratedBSDF(m, l) = clsFitting.BL_Interpolation(mOriginDataZ, mOriginDataX, mOriginDataY, TmpTheta, TmpPhi)
                        End If
                    End If
                Next
            Next
        Else
            ReDim mGeneratedBeta(mBetaNum)
            ReDim mGeneratedPhi(mAziNum)
            ReDim mGeneratedBSDF(mBetaNum, mAziNum)

            Dim mdBeta = 2.0# / (mGeneratedBeta.Length - 1)
            For i = 0 To mGeneratedBeta.Length - 1
                mGeneratedBeta(i) = mdBeta * i
            Next

            mdBeta = CDbl(360) / mAziNum
            For j = 0 To mAziNum
                mGeneratedPhi(j) = mdBeta * j
            Next

            bAddSymmetryDeg = False
            TmpPhiArr = New Double() {0, 0, 0}
            ReDim TmpThetaPhiArr(mBetaNum, 2)

            If mOriginDataY.Length = 3 Then
                bAddSymmetryDeg = True
                TmpPhiArr(0) = 0
                TmpPhiArr(1) = 180
                TmpPhiArr(2) = 360
                For m = 0 To 1
                    For l = 0 To mBetaNum
                        BetaPhi2ThetaPhi(mGeneratedBeta(l), TmpPhiArr(m) + 90, TmpTheta, TmpPhi)
                        If TmpTheta > 360 Then
                            ' In this branch, off-hemisphere points are set to 0 instead of the
                            ' model value.
                            TmpThetaPhiArr(l, m) = 0
                        Else
                            If TmpTheta > 90 Then TmpTheta = 89.99
                            If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                            If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                            TmpThetaPhiArr(l, m) = clsFitting.BL_Interpolation(mOriginDataZ, mOriginDataX, mOriginDataY, TmpTheta, TmpPhi)
                        End If
                    Next
                Next

                For l = 0 To mBetaNum
                    TmpThetaPhiArr(l, 2) = TmpThetaPhiArr(l, 0)
                Next
            End If

            For m = 0 To mGeneratedBeta.Length - 1
                For l = 0 To mAziNum
                    If bAddSymmetryDeg And mCreationMode = CreationModes.ThetaPhi Then
                        TmpPhi = mGeneratedPhi(l) - 90
                        If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                        If TmpPhi > 360 Then TmpPhi = TmpPhi - 360

                        mGeneratedBSDF(m, l) = clsFitting.BL_Interpolation(TmpThetaPhiArr, mGeneratedBeta, TmpPhiArr, mGeneratedBeta(m), TmpPhi)
                    ElseIf Not bAddSymmetryDeg And mCreationMode = CreationModes.ThetaPhi Then
                        BetaPhi2ThetaPhi(mGeneratedBeta(m), mGeneratedPhi(l), TmpTheta, TmpPhi)
                        If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                        If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                        If TmpTheta > 360 Then
                            mGeneratedBSDF(m, l) = 0
                        Else
                            If TmpTheta > 90 Then TmpTheta = 89.99

                            If TmpPhi < 0 Then TmpPhi = TmpPhi + 360
                            If TmpPhi > 360 Then TmpPhi = TmpPhi - 360
                            mGeneratedBSDF(m, l) = clsFitting.BL_Interpolation(mOriginDataZ, mOriginDataX, mOriginDataY, TmpTheta, TmpPhi)
                        End If
                    ElseIf mCreationMode = CreationModes.BetaPhi Then
                        ' BetaPhi data already lies on a beta/azimuth grid, so it is sampled
                        ' directly at the cell coordinates.
                        mGeneratedBSDF(m, l) = clsFitting.BL_Interpolation(mOriginDataZ, mOriginDataX, mOriginDataY, mGeneratedBeta(m), mGeneratedPhi(l))
                    End If
                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' BSDF model A / (B + beta^g) at the beta of an output direction. Example: A = 1, B = 0.1, g =
    ''' 3 and beta = 0.5 give 1 / 0.225 ≈ 4.44; beta 0 gives A / B.
    ''' </summary>
    Public Function GetBSDFbyABg(ByVal A As Double, _
                                 ByVal B As Double, _
                                 ByVal g As Double, _
                                 ByVal Theta As Double, _
                                 ByVal Phi As Double) As Double

        Dim mBeta, mAzi As Double
        ThetaPhi2BetaPhi(Theta, Phi, mBeta, mAzi)

        Dim bsdf, mBetaTmp As Double

        mBetaTmp = Math.Pow(mBeta, g)
        bsdf = A / (B + mBetaTmp)

        GetBSDFbyABg = bsdf
    End Function

    ''' <summary>
    ''' Same model evaluated from a beta value directly; with B = 0 at beta 0, the Double division
    ''' gives infinity for nonzero A.
    ''' </summary>
    Public Function GetBSDFbyABg_Beta(ByVal A As Double, _
                                     ByVal B As Double, _
                                     ByVal g As Double, _
                                     ByVal Beta As Double) As Double

        Dim bsdf, mBetaTmp As Double

        mBetaTmp = Math.Pow(Beta, g)
        bsdf = A / (B + mBetaTmp)

        GetBSDFbyABg_Beta = bsdf
    End Function

    ''' <summary>
    ''' Integrates value times sin theta over the theta/phi grid with the trapezoid rule in both
    ''' directions, after converting degrees to radians. Step sizes come from the first value, last
    ''' value and interval count, so the axes are assumed evenly spaced. Example: a constant 1 over
    ''' theta 0..90 and phi 0..360 gives close to 2π.
    ''' </summary>
    Private Function IgrtRadIntensity(ByVal ThetainDegree() As Double, ByVal PhiinDegree() As Double, ByVal Val_Array(,) As Double) As Double

        Dim dThetaStep, dPhiStep As Double
        Dim iThetaNum, iPhiNum As Integer
        Dim dSum, dIntensity, dTmpVari As Double
        Dim dItternalsum() As Double

        Dim ThetaArr(UBound(ThetainDegree)), PhiArr(UBound(PhiinDegree)) As Double

        Dim i, j As Integer
        For i = 0 To ThetainDegree.Length - 1
            ThetaArr(i) = DegToRad(ThetainDegree(i))
        Next
        For j = 0 To PhiinDegree.Length - 1
            PhiArr(j) = DegToRad(PhiinDegree(j))
        Next

        dIntensity = 0
        ReDim dItternalsum(UBound(ThetaArr))
        dSum = 0
        ' These are upper bounds, so they count intervals; a one-point axis gives zero intervals
        ' and a 0 / 0 step.
        iThetaNum = UBound(ThetaArr)
        iPhiNum = UBound(PhiArr)
        dThetaStep = (ThetaArr(UBound(ThetaArr)) - ThetaArr(0)) / iThetaNum
        dPhiStep = (PhiArr(UBound(PhiArr)) - PhiArr(0)) / iPhiNum
        For i = 0 To UBound(ThetaArr)
            dTmpVari = Math.Sin(ThetaArr(i))
            For j = 1 To iPhiNum - 1
                ' Interior phi points are weighted twice and the two ends once, so the row total
                ' times dPhiStep / 2 is the trapezoid estimate for that theta.
                dIntensity = dIntensity + Val_Array(i, j) * dTmpVari
            Next
            dItternalsum(i) = 1 / 2 * dPhiStep * ((Val_Array(i, 0) * dTmpVari) + (Val_Array(i, UBound(PhiArr)) * dTmpVari) + 2 * dIntensity)
            dIntensity = 0
        Next

        For j = 1 To iThetaNum - 1
            dSum = dSum + dItternalsum(j)
        Next
        ' The same trapezoid weighting over the theta rows gives the hemisphere integral.
        IgrtRadIntensity = 1 / 2 * dThetaStep * (dItternalsum(0) + dItternalsum(UBound(ThetaArr)) + 2 * dSum)
    End Function

    ''' <summary>
    ''' Converts between BSDF and intensity by the factor cos theta; near 90 degrees the division
    ''' back to BSDF returns 0 instead of a huge ratio. Example: a BSDF of 2 at theta 60 becomes an
    ''' intensity of 1.
    ''' </summary>
    Private Function DataTypeConvertion(ByVal theta As Double, _
                                        ByVal Yvalue As Double, _
                                        ByVal OriginDataType As DataTypes, _
                                        ByVal TargetDataType As DataTypes) As Double

        Dim dCos As Double
        If OriginDataType = TargetDataType Then
            Return Yvalue
        Else
            If OriginDataType = DataTypes.BSDF Then
                Return Yvalue * Math.Cos(Math.PI * Math.Abs(theta) / 180)
            Else
                dCos = Math.Cos(Math.PI * Math.Abs(theta) / 180)
                If Math.Abs(dCos) < 0.0000001 Then
                    Return 0
                Else
                    Return Yvalue / Math.Cos(Math.PI * Math.Abs(theta) / 180)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Every array field is cloned, so the copy and the original never share an array; the scalar
    ''' fields and mSpecularDirection come across through MemberwiseClone.
    ''' </summary>
    Public Function Clone() As clsBSDFDistribute
        Dim copy As clsBSDFDistribute = CType(Me.MemberwiseClone(), clsBSDFDistribute)
        copy.mOriginDataX = If(mOriginDataX Is Nothing, Nothing, CType(mOriginDataX.Clone(), Double()))
        copy.mOriginDataY = If(mOriginDataY Is Nothing, Nothing, CType(mOriginDataY.Clone(), Double()))
        copy.mOriginDataZ = If(mOriginDataZ Is Nothing, Nothing, CType(mOriginDataZ.Clone(), Double(,)))
        copy.mGeneratedDataTheta = If(mGeneratedDataTheta Is Nothing, Nothing, CType(mGeneratedDataTheta.Clone(), Double()))
        copy.mGeneratedDataPhi = If(mGeneratedDataPhi Is Nothing, Nothing, CType(mGeneratedDataPhi.Clone(), Double()))
        copy.mGeneratedDataValue = If(mGeneratedDataValue Is Nothing, Nothing, CType(mGeneratedDataValue.Clone(), Double(,)))
        copy.mGeneratedBeta = If(mGeneratedBeta Is Nothing, Nothing, CType(mGeneratedBeta.Clone(), Double()))
        copy.mGeneratedPhi = If(mGeneratedPhi Is Nothing, Nothing, CType(mGeneratedPhi.Clone(), Double()))
        copy.mGeneratedBSDF = If(mGeneratedBSDF Is Nothing, Nothing, CType(mGeneratedBSDF.Clone(), Double(,)))
        Return copy
    End Function
End Class
