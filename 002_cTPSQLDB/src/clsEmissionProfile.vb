''' <summary>
''' Holds one azimuth angle together with its polar angles and the intensity at each one. The
''' constructor copies both arrays up to the length of the theta list, so Intensity must have at
''' least that many entries. It then passes the copies to SortDataByX with the thetas as the key.
''' </summary>
Public Class clsEmissionProfile
#Region "AngleToThetaIntensity"
    Public mAziDegree As Double
    Public mThetaDegList() As Double
    Public mIntensity() As Double

    Public Sub New(AziDegree As Double, ThetaDegList() As Double, Intensity() As Double)
        mAziDegree = AziDegree

        ReDim mThetaDegList(UBound(ThetaDegList))
        ReDim mIntensity(UBound(ThetaDegList))
        For i As Integer = 0 To UBound(ThetaDegList)
            mThetaDegList(i) = ThetaDegList(i)
            mIntensity(i) = Intensity(i)
        Next

        SortDataByX(mThetaDegList, mIntensity)
    End Sub

    Public Sub PrintEmissionProfile(wavelength As String)
        For i As Integer = 0 To UBound(mThetaDegList)

        Next

    End Sub

#End Region

End Class
