''' <summary>
''' The launch check shared by 001, 023 and 024 (023 and 024 compile this same file). The host's
''' Utilities menu issues the launch code passed as argument 1; the host is not part of this suite,
''' so no code made here can be verified and every code is refused.
''' </summary>
Partial Module subroutine
  Public Function CheckLaunchCode(ByVal code As String) As Boolean
    Return False
  End Function
End Module
