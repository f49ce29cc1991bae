''' <summary>How the map fills the control: one pixel per cell, stretched, or fitted keeping its aspect.</summary>
Public Enum SizeType
    None
    Stretch
    Zoom
End Enum

''' <summary>Colour scale of the map: grey, blue-green-red, or rainbow; each starts from black.</summary>
Public Enum MapColorType
    GrayScale_Black
    Color_Black
    Rainbow_Black
End Enum

''' <summary>What the left mouse button does on the map.</summary>
Public Enum MouseActionType
    None
    CatchProfile
    SelectArea
    DragPicture
End Enum
