''' <summary>
''' Declares the form class, with no members or event handlers here.
''' </summary>
Public Class frmImportDataInfo

End Class
