''' <summary>
''' Explicit numbers keep each mode's value stable if members are reordered.
''' </summary>
Public Enum ProfileCompareModes
    FixedScaling = 0    ' So the scale is the same of that of main grid view
    MaxValue = 1
    MinValue = 2
    CentralValue = 3
    TotalArea = 4
    Automatic = 5
End Enum
