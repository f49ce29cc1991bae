' Turns a set of emission profiles, each taken at one azimuth angle, into a single integrated
' emission value for one wavelength. Both constructors copy the profile array and pass it, keyed
' by its azimuth angles, to SortDataByX. They then compute IntegratedValue once, so later changes
' to the profiles do not update it. The integration takes the theta list from the first profile,
' builds a theta-by-azimuth intensity grid and an azimuth list from the array in its current
' order, and hands all three to clsCandelaDistribute.
Imports MathTool

Public Class clsEmissionField
    Private mTemperature As Double = 300
    Private mWavelength As Double
    Private mEmissionProfileList() As clsEmissionProfile
    Private mIntegratedValue As Double

    Public Property Temperature() As Double
        Get
            Return mTemperature
        End Get
        Set(value As Double)
            mTemperature = value
        End Set
    End Property

    Public Property Wavelength() As Double
        Get
            Return mWavelength
        End Get
        Set(value As Double)
            mWavelength = value
        End Set
    End Property

    Public Property IntegratedValue() As Double
        Get
            Return mIntegratedValue
        End Get
        Set(value As Double)
            mIntegratedValue = value
        End Set
    End Property

    Public Sub New(Temperature As Double, Wavelength As Double, EmissionProfileList As clsEmissionProfile())
        mTemperature = Temperature
        mWavelength = Wavelength

        ' The references are copied into a new array, so this class owns its array while the
        ' profile objects themselves stay shared with the caller.
        ReDim mEmissionProfileList(UBound(EmissionProfileList))
        For i As Integer = 0 To UBound(EmissionProfileList)
            mEmissionProfileList(i) = EmissionProfileList(i)
        Next

        SortDataByX(GetAziDegList(), mEmissionProfileList)

        mIntegratedValue = GetIntegratedEmissionEnergy()


    End Sub

    ''' <summary>
    ''' No temperature is passed, so mTemperature keeps its field default of 300.
    ''' </summary>
    Public Sub New(Wavelength As Double, EmissionProfileList As clsEmissionProfile())
        mWavelength = Wavelength

        ReDim mEmissionProfileList(UBound(EmissionProfileList))
        For i As Integer = 0 To UBound(EmissionProfileList)
            mEmissionProfileList(i) = EmissionProfileList(i)
        Next

        SortDataByX(GetAziDegList(), mEmissionProfileList)

        mIntegratedValue = GetIntegratedEmissionEnergy()
    End Sub

    Private Function GetIntegratedEmissionEnergy() As Double
        ' The theta list, azimuth list and grid all read mEmissionProfileList in the same order,
        ' which keeps grid column j paired with azimuth j.
        Dim mThetaDegList() As Double = GetThetaDegList()
        Dim mAziDegList() As Double = GetAziDegList()
        Dim mIntensity As Double(,) = Generate2DIntensityArray()

        Dim mCandela As New clsCandelaDistribute(mIntensity, mThetaDegList, mAziDegList, "User-Defined", 46, 181, True)
        mCandela.UpdateCandelaInfo(True)

        ' IntegratedVal is read only after UpdateCandelaInfo(True) has run on the newly built
        ' distribution.
        Return mCandela.IntegratedVal

    End Function

    Private Function DegToRad(deg() As Double)
        Dim Rad(UBound(deg)) As Double

        For i As Integer = 0 To UBound(deg)
            ' 0.017453 is close to pi/180, so an input of 90 becomes about 1.5708.
            Rad(i) = deg(i) * 0.017453
        Next

        Return Rad

    End Function

    Private Function GetAziDegList() As Double()
        Dim mDegList(mEmissionProfileList.Length - 1) As Double
        For i As Integer = 0 To mEmissionProfileList.Length - 1
            mDegList(i) = mEmissionProfileList(i).mAziDegree
        Next

        Return mDegList
    End Function

    Private Function GetThetaDegList() As Double()
        'mEmissionProfileList(0) has the Theta deg list, can get any value
        Return mEmissionProfileList(0).mThetaDegList
    End Function

    Private Function Generate2DIntensityArray() As Double(,)
        ' Rows follow the first profile's theta list and columns follow profile order, so 4
        ' profiles of 19 thetas give a 19 by 4 grid. Every profile needs at least as many
        ' intensities as the first profile has thetas.
        Dim mIntensity(UBound(GetThetaDegList), UBound(mEmissionProfileList)) As Double
        For i As Integer = 0 To UBound(mIntensity, 1)
            For j As Integer = 0 To UBound(mIntensity, 2)
                mIntensity(i, j) = mEmissionProfileList(j).mIntensity(i)
            Next
        Next
        Return mIntensity
    End Function

    Public Sub PrintEmissionProfileList()
        For i As Integer = 0 To UBound(mEmissionProfileList)
            mEmissionProfileList(i).PrintEmissionProfile(mWavelength.ToString)
        Next
    End Sub

End Class
