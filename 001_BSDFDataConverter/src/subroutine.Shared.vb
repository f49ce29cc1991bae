' Shared by 001 and 023 (023 compiles this same file): the close-button, label and distance helpers.
Imports System.Math
Imports System.Runtime.InteropServices

Partial Module subroutine

    'Disable Window Close Button
    Private Declare Function RemoveMenu Lib "user32" ( _
               ByVal hMenu As IntPtr, _
                ByVal nPosition As Integer, _
                ByVal wFlags As Long) As IntPtr
    Private Declare Function GetSystemMenu Lib "user32" ( _
    ByVal hWnd As IntPtr, _
    ByVal bRevert As Boolean) As IntPtr
    Private Declare Function GetMenuItemCount Lib "user32" ( _
             ByVal hMenu As IntPtr) As Int32
    Private Declare Function DrawMenuBar Lib "user32" ( _
             ByVal hwnd As IntPtr) As Boolean
    Private Const MF_BYPOSITION As Int32 = &H400
    Private Const MF_REMOVE As Int32 = &H1000
    Private Const MF_DISABLED As Int32 = &H2
    Public Sub DisableCloseButton(ByVal hwnd As IntPtr)
        Dim hMenu As IntPtr
        Dim nCount As Integer
        ' The system menu exists only on Windows; elsewhere the forms already hide their control box.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub

RetryGetSystemMenu:
        ' Passing False returns the window's menu for editing instead of restoring the default
        ' one.
        hMenu = GetSystemMenu(hwnd, False)

        nCount = GetMenuItemCount(hMenu)

        ' now you can do menu editing with the appropriate API functions.
        RemoveMenu(hMenu, nCount - 1, MF_BYPOSITION Or MF_REMOVE)
        RemoveMenu(hMenu, nCount - 2, MF_BYPOSITION Or MF_REMOVE)

RetryDrawMenuBar:    ' force repaint of title bar to show changes
        ' The title bar is not repainted on its own after a menu edit.
        DrawMenuBar(hwnd)
    End Sub

    Private Function GetAllLabels(ByVal ParentControl As Control) As Label()
        Dim i As Integer = 0
        Dim ctrls As Label()
        Dim ctrl As Control

        ' Only leaf controls are tested, so a Label is collected only when it has no children.
        ' Nothing, not an empty array, is returned when no label is found.
        If ParentControl.Controls.Count = 0 Then
            If TypeOf ParentControl Is Label Then
                ReDim Preserve ctrls(i)
                ctrls(i) = ParentControl
            End If
        Else
            'The control has child controls -- call this sub recursively for
            'each.
            For Each ctrl In ParentControl.Controls
                Dim buf As Label() = GetAllLabels(ctrl)

                'We get a new set of controls back. Add them to the
                'collection we'll be returning
                If Not buf Is Nothing Then
                    ' i counts labels already copied, so the array grows by exactly the batch size
                    ' and new entries follow the old ones.
                    ReDim Preserve ctrls(i + buf.Length - 1)
                    For j As Integer = 1 To buf.Length
                        ctrls(i) = buf(j - 1)
                        i += 1
                    Next j
                End If
            Next
        End If

        Return ctrls
    End Function

    Public Sub InitLabel(ByVal frm As Form)
        Dim g As Graphics = frm.CreateGraphics
        Dim dpi As Single = Max(g.DpiX, g.DpiY)
        Dim ctrls() As Label
        g.Dispose()
        ' At 96 dpi the fonts are left unchanged.
        If dpi <> 96 Then
            ctrls = GetAllLabels(frm)
            If Not ctrls Is Nothing Then
                Dim curr As Single
                ' The target size comes from the first label only and is applied to every label,
                ' so all labels end up the same size. For example, 9 pt at 120 dpi becomes 9 * 96
                ' / 120 = 7.2 pt.
                curr = ctrls(0).Font.Size * 96 / dpi
                For i As Integer = 0 To UBound(ctrls)
                    ctrls(i).Font = New Font(ctrls(i).Font.Name, curr, ctrls(i).Font.Style, ctrls(i).Font.Unit)
                Next
            End If
        End If
    End Sub


    Public Function Distance(ByVal Pos1 As PointF, ByVal Pos2 As PointF) As Double
        Return (Sqrt((Pos1.X - Pos2.X) ^ 2 + (Pos1.Y - Pos2.Y) ^ 2))
    End Function

    ''' <summary>
    ''' Sets USformatchk to True only when the current culture parses "12.34" as 12.34. A
    ''' comma-decimal culture either throws or reads another value, and both give False.
    ''' </summary>
    Public Sub FormatChk()
        Dim A1 As Double = 12.34
        Dim A2 As String = "12.34"
        Dim B As Double

        Try
            B = CDbl(A2)
        Catch ex As Exception
            USformatchk = False
            Exit Sub
        End Try

        If A1 = B Then
            USformatchk = True
        Else
            USformatchk = False
        End If
    End Sub

End Module
