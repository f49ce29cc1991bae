''' <summary>
''' Defines three enumerations of named options, each numbering its members from zero upward.
''' </summary>
Public Enum SpectralType
    Rectangular
    Gaussian
    Solar
    Table
End Enum

Public Enum UnitsQuantity
    RadiometricIrradiance
    RadiometricFlux
    PhotometricIlluminance
    PhotometricFlux
End Enum

''' <summary>
''' Members named as in SpectralType have different integers here, e.g. Gaussian is 2, not 1.
''' </summary>
Public Enum AngularType
    Lambertian
    Uniform
    Gaussian
    Solar
    Table
End Enum
