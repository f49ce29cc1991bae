''' <summary>
''' Lists three coloring choices; Ranbow is zero, the default value.
''' </summary>
Public Enum ColorMode
    Ranbow
    BW
    NonColorDifference
End Enum
