''' <summary>
''' The curve editor of frmMain (wbEx, wbEm, wbA, wbS): a ctlChartClicker whose popup "Clear All"
''' also raises ClearAll, so the form can forget that a picture was pasted for this curve.
''' </summary>
Public Class ctrlwbEx
    Inherits ctlChartClicker.ctlChartClicker

    Public Event ClearAll()

    Protected Overrides Sub CreatePopUpMenu()
        MyBase.CreatePopUpMenu()
        AddHandler mPopupMenu.Items("Clear All").Click, Sub() If Not HideEvent Then RaiseEvent ClearAll()
    End Sub
End Class
