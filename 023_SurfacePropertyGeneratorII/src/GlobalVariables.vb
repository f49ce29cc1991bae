''' <summary>
''' The program's shared state: the source design being edited and the settings the forms read.
''' </summary>
Module GlobalVariables
    Public gData As clsSphereData
    Public gCurrentAzimuth As Double = 0
    ''' <summary>
    ''' Cleared by frmDirectXMessage's Continue; the candela preview then stays off.
    ''' </summary>
    Public g3DEnabled As Boolean = True
    Public gWorkingPath As String = ""
    Public gRequiredDXVersion As New Version(4, 9, 0, 904)
    ''' <summary>
    ''' Set by FormatChk: True when the current culture reads "12.34" as 12.34.
    ''' </summary>
    Public USformatchk As Boolean = True
End Module
