''' <summary>
''' Holds one row of a fluorescence emission table: a temperature, an emission wavelength and a
''' relative emission value. The constructor sets all three at once, and each property reads or
''' replaces its field without checks. clsSQLiteFluoresData builds one of these per database row and
''' later reads the wavelength and relative emission back out.
''' </summary>
Public Class FluoresEmissionData
    Private mTemperature As Double
    Private mEmissionWavelength As Double
    Private mRelativeEmission As Double

    Public Property Temperature() As Double
        Get
            Return mTemperature
        End Get
        Set(value As Double)
            mTemperature = value
        End Set
    End Property

    Public Property EmissionWavelength() As Double
        Get
            Return mEmissionWavelength
        End Get
        Set(value As Double)
            mEmissionWavelength = value
        End Set
    End Property

    Public Property RelativeEmission() As Double
        Get
            Return mRelativeEmission
        End Get
        Set(value As Double)
            mRelativeEmission = value
        End Set
    End Property

    Public Sub New(Temperature As Double, EmissionWavelength As Double, RelativeEmission As Double)
        mTemperature = Temperature
        mEmissionWavelength = EmissionWavelength
        mRelativeEmission = RelativeEmission
    End Sub
End Class
