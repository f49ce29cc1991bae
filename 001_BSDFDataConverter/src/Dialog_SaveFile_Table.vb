' Dialog form holding public Boolean option flags, each preset to a default for callers to change.
Imports System.Windows.Forms

Partial Public Class Dialog_SaveFile_Table


    Public mAniso_Flag As Boolean = False
    Public mIsBRDF_Flag As Boolean = True
    Public mDataRangeChk As Boolean = True
    Public mEC_Chk As Boolean = True
    Private mInitChk As Boolean = False

    ''' <summary>
    ''' InitializeComponent builds the designer-defined controls, so it must run before they are
    ''' used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


End Class
