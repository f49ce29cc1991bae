Imports Microsoft.Win32

Friend Module Subroutines

    ''' <summary>
    ''' Installed SollaTor versions, read from the registry key HKEY_LOCAL_MACHINE\SOFTWARE\SollaTor,
    ''' one subkey per version with the values Platform and InstallDir. The result is a flat array
    ''' in groups of four: product name, version, platform and install folder ending in a
    ''' separator. Versions whose folder no longer exists are left out.
    ''' </summary>
    Public Function GetSollaTorInstallInfo() As String()
        Dim info As New List(Of String)
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SollaTor")
            If key Is Nothing Then Return info.ToArray
            For Each ver As String In key.GetSubKeyNames
                Using vkey As RegistryKey = key.OpenSubKey(ver)
                    Dim dir As String = CStr(vkey.GetValue("InstallDir", ""))
                    If dir = "" OrElse Not IO.Directory.Exists(dir) Then Continue For
                    If Not dir.EndsWith(IO.Path.DirectorySeparatorChar) Then dir &= IO.Path.DirectorySeparatorChar
                    info.AddRange(New String() {"SollaTor", ver, CStr(vkey.GetValue("Platform", "")), dir})
                End Using
            Next
        End Using
        Return info.ToArray
    End Function

End Module
