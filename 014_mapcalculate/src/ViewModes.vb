''' <summary>
''' Orientation stored in each Profile; a new Profile starts as Horizontal.
''' </summary>
Public Enum ViewModes
    Horizontal
    Vertical
End Enum
