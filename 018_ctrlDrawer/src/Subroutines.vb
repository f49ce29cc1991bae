' Shared helpers for tolerance-based comparison, flooring to a number of decimals, "(R,G,B)"
' colour strings, and number text with a dot as decimal separator. The _CStr overloads write that
' dot form, and _CSng and _CDbl read it back through numberinfo.
Option Explicit On 
Option Compare Binary

Module Subroutines
    ''' <summary>
    ''' Copy of the current culture's number format. _CSng and _CDbl put its decimal separator in
    ''' place of a dot before parsing.
    ''' </summary>
    Public numberinfo As System.Globalization.NumberFormatInfo = CType(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
    Public Function IsEqual(ByVal P1 As PointF, ByVal P2 As PointF) As Boolean
        ' Points count as equal when their Euclidean distance is below 1e-5.
        Dim equality As Double = System.Math.Sqrt((P1.X - P2.X) ^ 2 + (P1.Y - P2.Y) ^ 2)
        If equality < 0.00001 Then Return True Else Return False
    End Function
    Public Function IsEqual(ByVal P1 As Double, ByVal P2 As Double) As Boolean
        If System.Math.Abs(P1 - P2) < 0.00001 Then Return True Else Return False
    End Function
    Public Function IsEqual(ByVal P1 As Single, ByVal P2 As Single) As Boolean
        If System.Math.Abs(P1 - P2) < 0.00001 Then Return True Else Return False
    End Function

    Public Function Floor(ByVal d As Double, ByVal digit As Integer)
        Dim scaled As Double = Math.Floor(d * 10 ^ digit)
        ' Corrects Math.Floor when d * 10 ^ digit lands just under an integer. For d = 2.57 and
        ' digit = 1, scaled is 25; 2.6 > 2.57 keeps it, so the result is 2.5.
        If (scaled + 1) / 10 ^ digit <= d Then scaled += 1
        Return scaled / 10 ^ digit
    End Function
    Public Function Floor(ByVal d As Single, ByVal digit As Integer)
        Dim scaled As Double = Math.Floor(d * 10 ^ digit)
        ' The same check, rounded to Single so the bound is compared at d's own precision.
        If CSng((scaled + 1) / 10 ^ digit) <= d Then scaled += 1
        Return scaled / 10 ^ digit
    End Function


    Public Function ColorToString(ByVal c As Color) As String
        Dim buffer As String = "("
        ' Alpha is not written, so red gives "(255,0,0)".
        buffer = buffer & c.R.ToString & "," & c.G.ToString & "," & c.B.ToString & ")"
        Return buffer
    End Function
    Public Function StringToColor(ByVal s As String) As Color
        s = Replace(s, "(", "")
        s = Replace(s, ")", "")
        Dim arr() As String = Split(s, ",")
        ' Three-argument FromArgb gives an opaque colour. Fewer than three parts, or non-numeric
        ' text, throws.
        StringToColor = Color.FromArgb(Integer.Parse(arr(0)), Integer.Parse(arr(1)), Integer.Parse(arr(2)))
    End Function

    Public Function _CStr(ByVal dbl As Double) As String
        ' CStr follows the current culture, so a comma decimal separator becomes a dot.
        Return Replace(CStr(dbl), ",", ".")
    End Function
    Public Function _CStr(ByVal sng As Single) As String
        Return _CStr(CDbl(sng))
    End Function
    Public Function _CStr(ByVal dbl As Double, ByVal rounddigit As Integer) As String
        Return Replace(CStr(Math.Round(dbl, rounddigit)), ",", ".")
    End Function
    Public Function _CStr(ByVal sng As Single, ByVal rounddigit As Integer) As String
        Return _CStr(CDbl(sng), rounddigit)
    End Function

    Public Function _CSng(ByVal str As String) As Single
        Return CSng(Replace(str, ".", numberinfo.NumberDecimalSeparator))
    End Function
    Public Function _CDbl(ByVal str As String) As Double
        Return CDbl(Replace(str, ".", numberinfo.NumberDecimalSeparator))
    End Function

End Module
