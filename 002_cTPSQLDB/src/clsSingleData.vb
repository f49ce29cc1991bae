''' <summary>
''' Stores one emissivity sample at a temperature, wavelength, polar angle and azimuth angle, along
''' with shared helpers that work on arrays of samples. The list helpers collect distinct values,
''' where a value counts as a duplicate if it lies within 0.01 of one already kept, and pass the
''' result to SortDataByX. For example, wavelengths 500, 500.005 and 600 give 500 and 600.
''' GetEmissivity needs exact equality on all three keys and returns -1 when nothing matches.
''' GetSingleProfile looks up each polar angle at one wavelength and azimuth and builds a
''' clsEmissionProfile. Its optional 90-degree entry, when missing or 0, takes the value at the
''' first polar angle.
''' </summary>
Public Class clsSingleData
    Public mTemperature As Double
    Public mWavelength As Double
    Public mPolarAngle As Double
    Public mAziAngle As Double
    Public mEmissivity As Double

    Public Sub New(Temperature As Double, Wavelength As Double, PolarAngle As Double, AziAngle As Double, Emissivity As Double)
        mTemperature = Temperature
        mWavelength = Wavelength
        mPolarAngle = PolarAngle
        mAziAngle = AziAngle
        mEmissivity = Emissivity
    End Sub

    Public Shared Function GetWavelengthList(DataList As clsSingleData()) As Double()
        Dim mDelistedListCount As Integer
        Dim mDelistedList() As Double = New Double(-1) {}

        mDelistedListCount = 0
        For i As Integer = 0 To UBound(DataList)
            If IsInThisList(mDelistedList, DataList(i).mWavelength) = False Then
                ReDim Preserve mDelistedList(mDelistedListCount)
                mDelistedList(mDelistedListCount) = DataList(i).mWavelength
                mDelistedListCount += 1
            End If
        Next
        SortDataByX(mDelistedList, mDelistedList)
        Return mDelistedList
    End Function

    Public Shared Function IsInThisList(List As Double(), value As Double) As Boolean

        For i As Integer = 0 To UBound(List)
            If Math.Abs(List(i) - value) < 0.01 Then Return True
        Next
        Return False
    End Function

    Public Shared Function GetPolarDegList(DataList As clsSingleData()) As Double()
        Dim mDelistedListCount As Integer
        Dim mDelistedList() As Double = New Double(-1) {}

        mDelistedListCount = 0
        For i As Integer = 0 To UBound(DataList)
            If IsInThisList(mDelistedList, DataList(i).mPolarAngle) = False Then
                ReDim Preserve mDelistedList(mDelistedListCount)
                mDelistedList(mDelistedListCount) = DataList(i).mPolarAngle
                mDelistedListCount += 1
            End If

        Next
        SortDataByX(mDelistedList, mDelistedList)
        Return mDelistedList
    End Function

    Public Shared Function GetEmissivity(DataList As clsSingleData(), Wavelength As Double, PolarDeg As Double, AziDeg As Double) As Double
        Dim mEmissivity As Double = -1

        For i As Integer = 0 To UBound(DataList)
            If DataList(i).mWavelength = Wavelength And DataList(i).mPolarAngle = PolarDeg And DataList(i).mAziAngle = AziDeg Then
                mEmissivity = DataList(i).mEmissivity
                Exit For
            End If

        Next

        Return mEmissivity

    End Function


    Public Shared Function GeAziDegList(DataList As clsSingleData()) As Double()
        Dim mDelistedListCount As Integer
        Dim mDelistedList() As Double = New Double(-1) {}

        mDelistedListCount = 0
        For i As Integer = 0 To UBound(DataList)
            If IsInThisList(mDelistedList, DataList(i).mAziAngle) = False Then
                ReDim Preserve mDelistedList(mDelistedListCount)
                mDelistedList(mDelistedListCount) = DataList(i).mAziAngle
                mDelistedListCount += 1
            End If

        Next
        SortDataByX(mDelistedList, mDelistedList)
        Return mDelistedList
    End Function


    Public Shared Function GetSingleProfile(DataList As clsSingleData(), Wavelength As Double, AziDeg As Double,
                                            Optional ExtraAddPolar90Deg As Boolean = False) As clsEmissionProfile

        Dim PolarDegList() As Double = GetPolarDegList(DataList)
        ' The 90-degree boundary the caller appended to its own polar list is added here too.
        If ExtraAddPolar90Deg Then
            ReDim Preserve PolarDegList(UBound(PolarDegList) + 1)
            PolarDegList(UBound(PolarDegList)) = 90
        End If
        Dim Intensity() As Double = New Double(UBound(PolarDegList)) {}
        For PolarCounter As Integer = 0 To UBound(PolarDegList)
            Intensity(PolarCounter) = GetEmissivity(DataList, Wavelength, PolarDegList(PolarCounter), AziDeg)
            ' With the flag, the appended 90-degree boundary (no sample, -1) or a 90-degree sample
            ' that reads exactly 0 takes the value at the first polar angle of the list.
            If ExtraAddPolar90Deg = True And Intensity(PolarCounter) <= 0 And Math.Abs(PolarDegList(PolarCounter) - 90) < 0.01 Then
                Intensity(PolarCounter) = GetEmissivity(DataList, Wavelength, PolarDegList(0), AziDeg)
            End If

            If Intensity(PolarCounter) < 0 Then
                Debug.Print("No Proper Data")
            End If

        Next


        Return New clsEmissionProfile(AziDeg, PolarDegList, Intensity)

    End Function

End Class
