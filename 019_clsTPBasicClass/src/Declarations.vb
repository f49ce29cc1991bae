''' <summary>
''' Holds one shared flag that clsTPBasicClass sets False and then pumps events on until something
''' sets it True.
''' </summary>
Friend Module Declarations

    Public TPSelectorClosed As Boolean = True

End Module
