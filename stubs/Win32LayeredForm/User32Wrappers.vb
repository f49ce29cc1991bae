' Stand-in for the outside Win32LayeredForm library: the user32 calls that 024 makes (window lookup,
' extended style, layered-window colour key, foreground). On Windows they go to user32; elsewhere
' there is no user32 and they do nothing (FindWindow finds no window).
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps five user32 calls behind a platform check: on Windows each passes its arguments straight
''' to user32, and elsewhere each returns 0, IntPtr.Zero or False at once without touching any
''' window.
''' </summary>
Public Module User32Wrappers

  Public Enum GWL As Integer
    GWL_EXSTYLE = -20
  End Enum

  Public Enum WS_EX As Integer
    WS_EX_LAYERED = &H80000
  End Enum

  Public Enum LWA As Integer
    LWA_COLORKEY = 1
    LWA_ALPHA = 2
  End Enum

  Private ReadOnly OnWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT

  Private Class Native
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Friend Shared Function FindWindow(ByVal cls As String, ByVal caption As String) As IntPtr
    End Function
    <DllImport("user32.dll")>
    Friend Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal index As Integer) As Integer
    End Function
    <DllImport("user32.dll")>
    Friend Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal index As Integer, ByVal value As Integer) As Integer
    End Function
    <DllImport("user32.dll")>
    Friend Shared Function SetLayeredWindowAttributes(ByVal hWnd As IntPtr, ByVal colorKey As Integer, ByVal alpha As Byte, ByVal flags As Integer) As Boolean
    End Function
    <DllImport("user32.dll")>
    Friend Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
  End Class

  Public Function FindWindow(ByVal className As String, ByVal windowName As String) As IntPtr
    If Not OnWindows Then Return IntPtr.Zero
    Return Native.FindWindow(className, windowName)
  End Function

  Public Function GetWindowLong(ByVal hWnd As IntPtr, ByVal index As GWL) As Integer
    If Not OnWindows Then Return 0
    Return Native.GetWindowLong(hWnd, index)
  End Function

  Public Function SetWindowLong(ByVal hWnd As IntPtr, ByVal index As GWL, ByVal value As Integer) As Integer
    If Not OnWindows Then Return 0
    Return Native.SetWindowLong(hWnd, index, value)
  End Function

  Public Function SetLayeredWindowAttributes(ByVal hWnd As IntPtr, ByVal colorKey As Integer, ByVal alpha As Byte, ByVal flags As LWA) As Boolean
    If Not OnWindows Then Return False
    Return Native.SetLayeredWindowAttributes(hWnd, colorKey, alpha, flags)
  End Function

  Public Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    If Not OnWindows Then Return False
    Return Native.SetForegroundWindow(hWnd)
  End Function
End Module
