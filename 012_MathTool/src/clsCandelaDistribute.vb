' Resamples a user-supplied intensity grid, with axes in degrees, onto a regular table: theta runs
' over 0–90° (or 180–90° for the lower sphere) and phi over 0–360°. Each cell is read through
' clsFitting.BL_Interpolation. The table can be integrated with a sin(theta)-weighted trapezoidal
' rule, or moved into beta/azimuth coordinates around the incidence angle in mIncAngle and back.
' The constructor builds the theta-phi table. IntegratedVal is filled only by UpdateCandelaInfo,
' and the beta/azimuth table exists only after GenBSDFTable.
Imports System.Math

<Serializable()>
Public Class clsCandelaDistribute
    'Input Definition of Angular Distribution
    Private mName As String
    ''' <summary>
    ''' Theta axis in radians, evenly spaced from 0 to PI/2, indexing the first dimension of
    ''' mI_Distribute_ThetaPhi.
    ''' </summary>
    Private mAxis_Theta() As Double

    Private mAxis_Phi() As Double
    ''' <summary>
    ''' Resampled table indexed (theta index, phi index), on the same grid as mAxis_Theta and
    ''' mAxis_Phi.
    ''' </summary>
    Private mI_Distribute_ThetaPhi(,) As Double

    ''' <summary>
    ''' Caller's grid as given, except that a single phi column is widened to two. GenAngularTable
    ''' queries it with angles in degrees.
    ''' </summary>
    Private mFluxXY(,) As Double
    Private mAxisX() As Double
    Private mAxisY() As Double

    ''' <summary>
    ''' 46 points give 90 / 45 = 2° theta steps; 181 phi points likewise give 360 / 180 = 2°.
    ''' </summary>
    Private mThetaNum As Integer = 46
    Private mPhiNum As Integer = 181
    Private mIntegratedVal As Double
    Private mHalfAngle As Double = 90
    'Input Definition of BSDF Distribution
    Private mBetaNum As Integer = 51
    Private mAziNum As Integer = 181

    Private mAxis_Beta() As Double

    Private mAxis_Azi() As Double
    Private mI_Distribute_BetaAzi(,) As Double
    ''' <summary>
    ''' Incidence angle in radians, read by both transform passes.
    ''' </summary>
    Private mIncAngle As Double

    ''' <summary>
    ''' ThetaNum and PhiNum below 2 make the axis steps divide by zero. mIntegratedVal stays 0 until
    ''' UpdateCandelaInfo runs.
    ''' </summary>
    Public Sub New(ByVal flux_XY(,) As Double, ByVal axisX() As Double, ByVal axisY() As Double, Optional ByVal Name As String = "User-Defined", Optional ByVal ThetaNum As Integer = 46, Optional ByVal PhiNum As Integer = 181, Optional UpperSphereCheck As Boolean = True)
        Dim i, j As Integer
        mName = Name
        mThetaNum = ThetaNum
        mPhiNum = PhiNum
        ReDim mAxis_Theta(mThetaNum - 1), mAxis_Phi(mPhiNum - 1)

        mFluxXY = flux_XY
        mAxisX = axisX
        mAxisY = axisY

        For i = 0 To mThetaNum - 1
            mAxis_Theta(i) = PI / 2 * i / (mThetaNum - 1)
        Next
        For j = 0 To mPhiNum - 1
            mAxis_Phi(j) = 2 * PI * j / (mPhiNum - 1)
        Next

        'FLux_XY(theta, phi) with phi ={ 0,360 }
        If mAxisY.Length = 1 Then
            ' ReDim Preserve allocates new arrays, so the caller's axisY and flux_XY stay
            ' unchanged. An axis {0} becomes {0, 360}, and the copied column gives the
            ' interpolator two identical phi edges, so intensity does not vary with phi.
            ReDim Preserve mAxisY(1)
            ReDim Preserve flux_XY(UBound(flux_XY, 1), 1)
            mAxisY(1) = 360
            For i = 0 To UBound(flux_XY, 1)
                flux_XY(i, 1) = flux_XY(i, 0)
            Next
            mFluxXY = flux_XY
        End If

        ' True samples theta 0..90°; False samples the lower hemisphere into the same table shape.
        If UpperSphereCheck = True Then
            Call GenAngularTable(1)
        Else
            Call GenAngularTable_DS(1)
        End If

    End Sub

    Public ReadOnly Property AngularTable_OriginInput As Double(,)
        Get
            Return mFluxXY
        End Get
    End Property

    Public ReadOnly Property AxisTheta_OriginInput As Double()
        Get
            Return mAxisX
        End Get
    End Property

    Public ReadOnly Property AxisPhi_OriginInput As Double()
        Get
            Return mAxisY
        End Get
    End Property

    Public ReadOnly Property AngularTable As Double(,)
        Get
            Return mI_Distribute_ThetaPhi
        End Get
    End Property
    Public ReadOnly Property AxisTheta As Double()
        Get
            Return mAxis_Theta
        End Get
    End Property

    Public ReadOnly Property AxisPhi As Double()
        Get
            Return mAxis_Phi
        End Get
    End Property

    Public ReadOnly Property BSDFTable As Double(,)
        Get
            Return mI_Distribute_BetaAzi
        End Get
    End Property
    Public ReadOnly Property AxisBeta As Double()
        Get
            Return mAxis_Beta
        End Get
    End Property

    Public ReadOnly Property AxisAzi As Double()
        Get
            Return mAxis_Azi
        End Get
    End Property
    Public ReadOnly Property IntegratedVal As Double
        Get
            Return mIntegratedVal
        End Get
    End Property

    Public Property Name As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property HalfAngle As Double
        Get
            Return mHalfAngle
        End Get
        Set(ByVal value As Double)
            mHalfAngle = value
        End Set
    End Property

    Private Sub GenAngularTable(Optional ByVal Io As Double = 1)
        Dim x, y As Integer
        Dim theta_deg, phi_deg As Double

        ReDim mI_Distribute_ThetaPhi(mThetaNum - 1, mPhiNum - 1)
        For x = 0 To (mThetaNum - 1)
            For y = 0 To (mPhiNum - 1)
                ' Same angle as mAxis_Theta(x), but in degrees to match the input axes; with 46
                ' points, x = 1 gives 2°.
                theta_deg = 90 * x / (mThetaNum - 1)
                phi_deg = 360 * y / (mPhiNum - 1)

                mI_Distribute_ThetaPhi(x, y) = clsFitting.BL_Interpolation(mFluxXY, mAxisX, mAxisY, theta_deg, phi_deg)

            Next
        Next
    End Sub

    Private Sub GenAngularTable_DS(Optional ByVal Io As Double = 1)
        Dim x, y As Integer
        Dim theta_deg, phi_deg As Double

        ReDim mI_Distribute_ThetaPhi(mThetaNum - 1, mPhiNum - 1)
        For x = 0 To (mThetaNum - 1)
            For y = 0 To (mPhiNum - 1)
                ' Row 0 holds 180° and the last row 90°. The theta axis stays 0..PI/2, so the
                ' integral sees a mirrored upper hemisphere.
                theta_deg = 180 - 90 * x / (mThetaNum - 1)
                phi_deg = 360 * y / (mPhiNum - 1)

                mI_Distribute_ThetaPhi(x, y) = clsFitting.BL_Interpolation(mFluxXY, mAxisX, mAxisY, theta_deg, phi_deg)

            Next
        Next
    End Sub

    ''' <summary>
    ''' Trapezoidal estimate of the double integral of Val_Array times sin(theta) over phi and then
    ''' theta. The axes must be evenly spaced with at least two points each, and Val_Array must
    ''' reach (UBound(x), UBound(y)). A constant 1 over 0..PI/2 by 0..2*PI gives about 2*PI.
    ''' </summary>
    Public Shared Function IgrtRadIntensity(ByVal x() As Double, ByVal y() As Double, ByVal Val_Array(,) As Double) As Double
        Dim IntVal, IntVal_Beta As Double
        Dim Delta_Theta, Delta_Phi As Double
        Dim Int_CurBeta() As Double
        Dim SinTheta As Double
        Dim i, j As Integer
        Dim ix, iy As Integer

        IntVal = 0#

        'x is theta vector
        'y is phi vector
        ix = UBound(x)
        iy = UBound(y)

        ReDim Int_CurBeta(UBound(x))

        IntVal_Beta = 0

        ' Steps come from the end points and the count, so uneven axes are treated as evenly
        ' spaced. Example: 46 points over PI/2 give PI/90.
        Delta_Theta = (x(UBound(x)) - x(0)) / ix
        Delta_Phi = (y(UBound(y)) - y(0)) / iy

        For i = 0 To UBound(x)
            SinTheta = Sin(x(i))

            ' Only interior phi samples are summed here; they are doubled below, while the two
            ' edge samples count once each.
            For j = 1 To iy - 1
                IntVal_Beta = IntVal_Beta + Val_Array(i, j) * SinTheta

            Next
            Int_CurBeta(i) = 0.5 * Delta_Phi * (Val_Array(i, 0) * SinTheta + Val_Array(i, UBound(y)) * SinTheta + 2 * IntVal_Beta)

            ' Reset the row sum so the next theta row starts from zero.
            IntVal_Beta = 0
        Next

        ' Same trapezoid rule along theta over the per-row phi integrals.
        For j = 1 To ix - 1
            IntVal = IntVal + Int_CurBeta(j)
        Next
        IgrtRadIntensity = 0.5 * Delta_Theta * (Int_CurBeta(0) + Int_CurBeta(UBound(x)) + 2 * IntVal)
    End Function

    ''' <summary>
    ''' Pass the same hemisphere flag used before, or the table is rebuilt from the other
    ''' hemisphere.
    ''' </summary>
    Public Sub UpdateCandelaInfo(Optional ByVal UpSphereChk As Boolean = True)

        If UpSphereChk = True Then
            Call GenAngularTable(1)
        Else
            Call GenAngularTable_DS(1)
        End If

        mIntegratedVal = IgrtRadIntensity(mAxis_Theta, mAxis_Phi, mI_Distribute_ThetaPhi)
    End Sub

    ''' <summary>
    ''' Treats (sin(theta)cos(phi), sin(theta)sin(phi)) as a point on the unit disk. Beta is that
    ''' point's distance from (sin(IncAngle), 0), and the azimuth quadrant is chosen by the signs of
    ''' the two offsets. Example: IncAngle 0, theta 30°, phi 90° gives beta 0.5 and azi PI.
    ''' </summary>
    Public Shared Sub Transform_ThetaPhi2BetaAzi(ByVal IncAngle_rad As Double, ByVal theta_rad As Double, ByVal phi_rad As Double,
                                                 ByRef beta As Double, ByRef azi_rad As Double)

        beta = Sqrt((Sin(theta_rad) * Sin(phi_rad)) ^ 2 + (Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad)) ^ 2)

        ' An x offset below 1e-6 is treated as zero, which avoids dividing by a vanishing value in
        ' Atan.
        If Abs(Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad)) < 0.000001 Then
            If (Sin(theta_rad) * Sin(phi_rad)) > 0 Then
                azi_rad = PI
            ElseIf (Sin(theta_rad) * Sin(phi_rad)) <= 0 Then
                azi_rad = 0
            End If
        ElseIf Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad) > 0 Then
            If (Sin(theta_rad) * Sin(phi_rad)) > 0 Then
                azi_rad = PI / 2 + Atan(Abs((Sin(theta_rad) * Sin(phi_rad)) / (Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad))))
            ElseIf (Sin(theta_rad) * Sin(phi_rad)) <= 0 Then
                azi_rad = PI / 2 - Atan(Abs((Sin(theta_rad) * Sin(phi_rad)) / (Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad))))
            End If
        ElseIf Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad) < 0 Then
            If (Sin(theta_rad) * Sin(phi_rad)) > 0 Then
                azi_rad = 3 * PI / 2 - Atan(Abs((Sin(theta_rad) * Sin(phi_rad)) / (Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad))))
            ElseIf (Sin(theta_rad) * Sin(phi_rad)) <= 0 Then
                azi_rad = 3 * PI / 2 + Atan(Abs((Sin(theta_rad) * Sin(phi_rad)) / (Sin(theta_rad) * Cos(phi_rad) - Sin(IncAngle_rad))))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inverse of Transform_ThetaPhi2BetaAzi: rebuilds the disk point (sin(IncAngle) +
    ''' beta*sin(azi), beta*cos(azi)), and its radius is sin(theta). Asin yields theta only in
    ''' 0..PI/2.
    ''' </summary>
    Public Shared Sub Transform_BetaAzi2ThetaPhi(ByVal IncAngle_rad As Double, ByVal beta As Double, ByVal azi_rad As Double,
                                                 ByRef theta_rad As Double, ByRef phi_rad As Double)
        Dim Angle_SinInc As Double
        Dim Angle_Theta_Numeric As Double
        Angle_SinInc = Sin(IncAngle_rad)
        Angle_Theta_Numeric = Sqrt((Angle_SinInc + beta * Sin(azi_rad)) ^ 2 + (beta * Cos(azi_rad)) ^ 2)
        ' A radius above 1 has no real direction, so -1 is returned in both outputs as a flag.
        ' Example: IncAngle 0 and beta 2 always land here.
        If Angle_Theta_Numeric > 1 Then
            theta_rad = -1
            phi_rad = -1
            Exit Sub
        End If
        theta_rad = Asin(Angle_Theta_Numeric)
        ' When the x part is near zero, phi is on the y axis, and its side is picked from the
        ' azimuth range.
        If Abs(Angle_SinInc + beta * Sin(azi_rad)) < 0.000001 Then
            If azi_rad >= PI / 2 And azi_rad < 3 * PI / 2 Then

                phi_rad = PI / 2
            Else
                phi_rad = 3 * PI / 2
            End If
        ElseIf Angle_SinInc + beta * Sin(azi_rad) > 0 Then
            If azi_rad >= PI / 2 And azi_rad < 3 * PI / 2 Then
                phi_rad = Atan(Abs((beta * Cos(azi_rad)) / (Angle_SinInc + beta * Sin(azi_rad))))
            Else
                phi_rad = 2 * PI - Atan(Abs((beta * Cos(azi_rad)) / (Angle_SinInc + beta * Sin(azi_rad))))
            End If
        ElseIf Angle_SinInc + beta * Sin(azi_rad) < 0 Then
            If azi_rad >= PI / 2 And azi_rad < 3 * PI / 2 Then
                phi_rad = PI - Atan(Abs((beta * Cos(azi_rad)) / (Angle_SinInc + beta * Sin(azi_rad))))
            Else
                phi_rad = PI + Atan(Abs((beta * Cos(azi_rad)) / (Angle_SinInc + beta * Sin(azi_rad))))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Needs mAxis_Beta and mAxis_Azi from GenBSDFTable. Cells flagged -1 by the inverse transform
    ''' are set to 0; the rest interpolate the theta-phi table at radian angles.
    ''' </summary>
    Public Sub DistributionTrans_TP2BA()
        Dim temp_I_Distribute_BA(mAxis_Beta.Length - 1, mAxis_Azi.Length - 1) As Double
        Dim temp_theta_rad, temp_phi_rad As Double
        Dim indexX, indexY As Integer
        For indexX = 0 To mAxis_Beta.Length - 1
            For indexY = 0 To mAxis_Azi.Length - 1
                Call Transform_BetaAzi2ThetaPhi(mIncAngle, mAxis_Beta(indexX), mAxis_Azi(indexY), temp_theta_rad, temp_phi_rad)
                If temp_theta_rad = -1 Or temp_phi_rad = -1 Then
                    temp_I_Distribute_BA(indexX, indexY) = 0
                Else
                    temp_I_Distribute_BA(indexX, indexY) = clsFitting.BL_Interpolation(mI_Distribute_ThetaPhi, mAxis_Theta, mAxis_Phi, temp_theta_rad, temp_phi_rad)
                End If
            Next
        Next
        mI_Distribute_BetaAzi = temp_I_Distribute_BA
    End Sub

    ''' <summary>
    ''' Reverse resampling. It requires the beta/azimuth table from GenBSDFTable and overwrites the
    ''' theta-phi table without updating IntegratedVal.
    ''' </summary>
    Public Sub DistributionTrans_BA2TP()
        Dim temp_I_Distribute_TP(mAxis_Theta.Length - 1, mAxis_Phi.Length - 1) As Double
        Dim temp_theta_rad, temp_phi_rad As Double
        Dim indexX, indexY As Integer
        For indexX = 0 To mAxis_Theta.Length - 1
            For indexY = 0 To mAxis_Phi.Length - 1
                ' The outputs land in the temp variables as beta and azimuth, and are then looked
                ' up on the beta/azimuth axes.
                Call Transform_ThetaPhi2BetaAzi(mIncAngle, mAxis_Theta(indexX), mAxis_Phi(indexY), temp_theta_rad, temp_phi_rad)
                If temp_theta_rad = -1 Or temp_phi_rad = -1 Then
                    temp_I_Distribute_TP(indexX, indexY) = 0
                Else
                    temp_I_Distribute_TP(indexX, indexY) = clsFitting.BL_Interpolation(mI_Distribute_BetaAzi, mAxis_Beta, mAxis_Azi, temp_theta_rad, temp_phi_rad)
                End If
            Next
        Next
        mI_Distribute_ThetaPhi = temp_I_Distribute_TP
    End Sub

    Public Sub GenBSDFTable(Optional ByVal BetaNum As Integer = 51, Optional ByVal AziNum As Integer = 181)
        mBetaNum = BetaNum
        mAziNum = AziNum
        ReDim mAxis_Beta(mBetaNum - 1), mAxis_Azi(mAziNum - 1)
        Dim indexBeta, indexAzi As Integer
        For indexBeta = 0 To mBetaNum - 1
            ' Beta runs from 0 to 2, the unit disk's diameter, so any two points on the disk are
            ' covered.
            mAxis_Beta(indexBeta) = 2 * indexBeta / (mBetaNum - 1)
        Next
        For indexAzi = 0 To mAziNum - 1
            mAxis_Azi(indexAzi) = 2 * PI * indexAzi / (mAziNum - 1)
        Next

        Call DistributionTrans_TP2BA()
    End Sub

    Public Function Clone() As clsCandelaDistribute
        ' MemberwiseClone shares array references, so each array field is recopied below to keep
        ' the copy's tables independent of this instance.
        Dim copy As clsCandelaDistribute = DirectCast(Me.MemberwiseClone(), clsCandelaDistribute)
        copy.mAxis_Theta = CopyOf(mAxis_Theta)
        copy.mAxis_Phi = CopyOf(mAxis_Phi)
        copy.mI_Distribute_ThetaPhi = CopyOf(mI_Distribute_ThetaPhi)
        copy.mFluxXY = CopyOf(mFluxXY)
        copy.mAxisX = CopyOf(mAxisX)
        copy.mAxisY = CopyOf(mAxisY)
        copy.mAxis_Beta = CopyOf(mAxis_Beta)
        copy.mAxis_Azi = CopyOf(mAxis_Azi)
        copy.mI_Distribute_BetaAzi = CopyOf(mI_Distribute_BetaAzi)
        Return copy
    End Function

    ''' <summary>
    ''' The class constraint lets Nothing pass through, so arrays not yet built, such as the beta
    ''' fields before GenBSDFTable, stay Nothing. Array.Clone copies Double elements by value.
    ''' </summary>
    Private Shared Function CopyOf(Of T As Class)(ByVal source As T) As T
        If source Is Nothing Then Return Nothing
        Return DirectCast(DirectCast(CObj(source), Array).Clone(), T)
    End Function

End Class
