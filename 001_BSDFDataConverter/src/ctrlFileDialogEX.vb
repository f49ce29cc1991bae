' Extends a file dialog control with a European-decimal checkbox that callers can read, set or
' hide, and relays the base filter-change event as DlgFilterChanged, carrying one entry from the
' dialog's filter string.
Partial Public Class ctrlFileDialogEx

    Public Event DlgFilterChanged(ByVal ext As String)

    Public Property SavedinEuropeanDecimal() As Boolean
        Get
            Return chkEuroDecimal.Checked
        End Get
        Set(ByVal value As Boolean)
            chkEuroDecimal.Checked = value
            ' Lets pending window messages run, such as the checkbox redraw, before the setter
            ' returns.
            My.Application.DoEvents()
        End Set
    End Property

    Public Property ShowChkBox() As Boolean
        Get
            Return chkEuroDecimal.Visible
        End Get
        Set(ByVal value As Boolean)
            chkEuroDecimal.Visible = value
            My.Application.DoEvents()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ctrlFileDialogEx_EventFilterChanged(ByVal sender As System.Windows.Forms.IWin32Window, ByVal index As Integer) Handles MyBase.EventFilterChanged
        Dim mystr As String = Me.FileDlgFilter
        Dim ExtList() As String = Split(mystr, "|")
        ' The filter string alternates description and pattern entries, so (index - 1) * 2 picks
        ' the first entry of the chosen pair; for example, index 2 yields ExtList(2).
        RaiseEvent DlgFilterChanged(ExtList((index - 1) * 2))
    End Sub

End Class
