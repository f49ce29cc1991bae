Imports System.IO

Partial Module subroutine

    ''' <summary>
    ''' CreateObject for the COM servers this module uses: a class shipped in the program's folder
    ''' whose full name is the ProgId (the Excel/ADODB stand-in), else the registered COM server.
    ''' </summary>
    Public Function CreateObject(ByVal ProgId As String, Optional ByVal ServerName As String = "") As Object
        For Each dll As String In Directory.GetFiles(Path.GetDirectoryName(GetType(subroutine).Assembly.Location), "*.dll")
            Try
                Dim t As Type = Reflection.Assembly.LoadFrom(dll).GetType(ProgId, False, True)
                If t IsNot Nothing Then Return Activator.CreateInstance(t)
            Catch ex As Exception
            End Try
        Next
        Return Interaction.CreateObject(ProgId, ServerName)
    End Function

    ''' <summary>
    ''' Starts the import progress bar for one file: the timer gTime shows the part read so far.
    ''' </summary>
    Public Sub InitiateProgressBar(ByVal FilePath As String, ByVal HasReadLength As Long)
        gFileLoad_Path = FilePath
        gFileLoad_TotalLength = FileLen(FilePath)
        gFileLoad_HasReadLength = HasReadLength
        frmProgressBar.Show()
        gTime.Enabled = True
    End Sub

    ''' <summary>
    ''' CASI ("BSDF Wizard") file: one incident ray at the angle of its "Incident angle (deg):" line.
    ''' SigFileName returns the signature file named on its "Signature file:" line (same folder), and
    ''' a "Wave length (um):" line sets the export wavelength.
    ''' </summary>
    Public Function Import_BSDFWizardFormatFile(ByVal FilePath As String, ByRef SigFileName As String, Optional ByVal IncAziDeg As Double = 0) As Boolean
        Try
            Dim IncDeg As Double = GetIncDegFromBSDFWizardFormat(FilePath)
            SigFileName = ""
            For Each s As String In File.ReadAllLines(FilePath)
                If LCase(s).StartsWith("signature file:") Then SigFileName = Trim(s.Substring(15))
            Next
            Insert_BSDFWizardFormatFile(FilePath, IncDeg, "", False, IncAziDeg)
            ' The signature and subtracted sets are matched to this ray by name.
            gData_Origin.SphereData(IncDeg, IncAziDeg).Name = "IncAngle_Inc:" & CStr(IncDeg) & "AziAngle_Inc:" & CStr(IncAziDeg)
            gData_Drawn.SphereData(IncDeg, IncAziDeg).Name = gData_Origin.SphereData(IncDeg, IncAziDeg).Name
            Dim WvL As Double = GetWaveLengthFromBSDFWizardFormat(FilePath)
            If WvL > 0 Then gWvList(0).X = WvL
        Catch ex As Exception
            MsgBox("File Import Failure! Please check the file! ", vbOKOnly, "Warning")
            Return False
        End Try
        Return True
    End Function

#Region "ALANOD text table (*.txt, *.ind)"
    ' Whitespace or tab separated: a line "Incident angle: <deg>", the azimuth header line (a label,
    ' then the slice azimuths from 0 to below 180), then one row per signed polar angle (-90 to 90):
    ' the angle, then one intensity per azimuth.

    ''' <summary>The rows whose first field is a number; Header gets the line above the first.</summary>
    Private Function GetRowsOfOxy2(ByVal FilePath As String, Optional ByRef Header() As String = Nothing) As List(Of String())
        Dim Rows As New List(Of String())
        Dim Prev() As String = Nothing
        For Each s As String In File.ReadAllLines(FilePath)
            Dim Fields() As String = RemoveRedundantSpace(s, True, True).Trim().Split(" "c)
            Try
                _CDbl(Fields(0))
                If Rows.Count = 0 Then Header = Prev
                Rows.Add(Fields)
            Catch ex As Exception
            End Try
            Prev = Fields
        Next
        Return Rows
    End Function

    Public Function GetIncDegOfOxy2(ByVal FilePath As String) As Double
        For Each s As String In File.ReadAllLines(FilePath)
            If InStr(LCase(s), "incident angle") > 0 Then Return _CDbl(Trim(s.Split(":"c)(1)))
        Next
        Return 0
    End Function

    Public Function GetThetaListOfOxy2(ByVal FilePath As String) As Double()
        Return GetRowsOfOxy2(FilePath).Select(Function(r) _CDbl(r(0))).ToArray()
    End Function

    Public Function GetAziListOfOxy2(ByVal FilePath As String) As Double()
        Dim Header() As String = Nothing
        GetRowsOfOxy2(FilePath, Header)
        Return Header.Skip(1).Select(Function(f) _CDbl(f)).ToArray()
    End Function

    ''' <summary>Values indexed (azimuth, polar angle).</summary>
    Public Function GetDataListOfOxy2(ByVal FilePath As String, ByVal ThetaCount As Integer, ByVal AziCount As Integer) As Double(,)
        Dim Rows As List(Of String()) = GetRowsOfOxy2(FilePath)
        Dim Data(AziCount - 1, ThetaCount - 1) As Double
        For t As Integer = 0 To ThetaCount - 1
            For a As Integer = 0 To AziCount - 1
                Data(a, t) = _CDbl(Rows(t)(a + 1))
            Next
        Next
        Return Data
    End Function

    ''' <summary>The .ind variant: the same table, read without the progress bar.</summary>
    Public Function Import_OxyTech3(ByVal FilePath As String, Optional ByVal IncAziDeg As Double = 0) As Boolean
        Return Import_OxyTech2(FilePath, GetIncDegOfOxy2(FilePath), IncAziDeg)
    End Function
#End Region

End Module
