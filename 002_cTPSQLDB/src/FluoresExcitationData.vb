''' <summary>
''' One row of a dye's excitation spectrum at one wavelength and temperature. Both values are
''' relative and are scaled by the dye's peak extinction.
''' </summary>
Public Class FluoresExcitationData
    ''' <summary>
    ''' The fields are set together by the constructor and afterwards only through the matching
    ''' properties. No range or unit check is made, so zero, negative or NaN values are kept exactly
    ''' as given.
    ''' </summary>
    Private mTemperature As Double
    Private mExcitationWavelength As Double
    Private mRelativeAbsorption As Double
    Private mRelativeExcitation As Double

    ''' <summary>
    ''' Each setter replaces only its own value, so a row can be changed after construction without
    ''' touching the other three.
    ''' </summary>
    Public Property Temperature() As Double
        Get
            Return mTemperature
        End Get
        Set(value As Double)
            mTemperature = value
        End Set
    End Property

    Public Property ExcitationWavelength() As Double
        Get
            Return mExcitationWavelength
        End Get
        Set(value As Double)
            mExcitationWavelength = value
        End Set
    End Property

    Public Property RelativeAbsorption() As Double
        Get
            Return mRelativeAbsorption
        End Get
        Set(value As Double)
            mRelativeAbsorption = value
        End Set
    End Property

    Public Property RelativeExcitation() As Double
        Get
            Return mRelativeExcitation
        End Get
        Set(value As Double)
            mRelativeExcitation = value
        End Set
    End Property

    ''' <summary>
    ''' This is the class's only constructor, so VB supplies no parameterless one. Every row must
    ''' therefore be created with all four values, given in declaration order.
    ''' </summary>
    Public Sub New(Temperature As Double, ExcitationWavelength As Double, RelativeAbsorption As Double, RelativeExcitation As Double)
        mTemperature = Temperature
        mExcitationWavelength = ExcitationWavelength
        mRelativeAbsorption = RelativeAbsorption
        mRelativeExcitation = RelativeExcitation
    End Sub

End Class
