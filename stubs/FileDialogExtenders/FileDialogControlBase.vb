' Stand-in for the outside FileDialogExtenders library (a Win32 hook that docks a user control
' onto the common file dialog). Only the members 001 BSDFDataConverter calls: a UserControl base
' that shows an OpenFileDialog and reports the chosen filter (1-based) through EventFilterChanged.

Public Enum AddonWindowLocation
    None
    Right
    Bottom
End Enum

Public Class FileDialogControlBase
    Inherits UserControl

    Public Event EventFilterChanged(ByVal sender As IWin32Window, ByVal index As Integer)

    Public Property FileDlgFilter As String = ""
    Public Property FileDlgFileName As String = ""
    Public Property FileDlgDefaultExt As String = ""
    Public Property FileDlgStartLocation As AddonWindowLocation = AddonWindowLocation.Bottom
    Public Property FileDlgAddExtension As Boolean = True
    ''' <summary>The filter chosen in the last dialog, 1-based as in OpenFileDialog.</summary>
    Public Property FileDlgFilterIndex As Integer = 1

    Public Function ShowDialog() As DialogResult
        Using dlg As New OpenFileDialog
            dlg.Filter = FileDlgFilter
            dlg.FilterIndex = FileDlgFilterIndex
            dlg.FileName = FileDlgFileName
            dlg.DefaultExt = FileDlgDefaultExt.TrimStart("*"c, "."c)
            dlg.AddExtension = FileDlgAddExtension
            Dim result As DialogResult = dlg.ShowDialog()
            If result <> DialogResult.Cancel Then
                FileDlgFileName = dlg.FileName
                FileDlgFilterIndex = dlg.FilterIndex
                RaiseEvent EventFilterChanged(Me, dlg.FilterIndex)
            End If
            Return result
        End Using
    End Function
End Class
