''' <summary>
''' Reads numbers written with "." decimals. USformatchk tells whether this machine uses "." as
''' its decimal separator (callers set it); when it does not, the "." is swapped for the machine's
''' separator before converting.
''' </summary>
Public Class GeneralTool
    Public Shared USformatchk As Boolean = True

    Public Shared Function _CDbl(ByVal str As String) As Double
        If USformatchk Then Return CDbl(str)
        Return CDbl(Replace(str, ".", Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
    End Function
    Public Shared Function _CSng(ByVal str As String) As Single
        Return CSng(_CDbl(str))
    End Function
End Class
