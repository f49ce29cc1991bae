Public Class ctrlNewClicker
    Inherits ctlChartClicker.ctlChartClicker
    ' Event to be triggered when a point on curve is picked up
    Public Event DataPickedUp(ByVal PickedData As PointF)

    ' Add "Pick" command to popup
    Private Sub AddPopUpMenu()
        Dim ContextMenuItem As New ToolStripMenuItem

        ContextMenuItem.Name = "Pick"
        ContextMenuItem.Text = "Pick"
        ContextMenuItem.Checked = False
        ContextMenuItem.Enabled = True
        AddHandler ContextMenuItem.Click, AddressOf Pop_Pick
        mPopupMenu.Items.Add(ContextMenuItem)
    End Sub

    ''' <summary>
    ''' Outside the control points' x range, or with no points at all, the event carries -1e10 for
    ''' both coordinates, so handlers must test for it.
    ''' </summary>
    Private Sub Pop_Pick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim j As Integer
        Dim CurPos As PointF
        Dim curDataMax, curDataMin, curPicked As Double
        Dim pnt As ctlChartClicker.ctlChartClicker.clsDataPnt

        CurPos = CalculateXY(mCurrentMousePos)
        curDataMax = -1.0E+20
        curDataMin = 1.0E+20

        ' find the data range
        For j = 1 To mData.Count
            pnt = mData.Item(j)
            curDataMax = Math.Max(curDataMax, pnt.Value.X)
            curDataMin = Math.Min(curDataMin, pnt.Value.X)
        Next

        ' check if pnt within range of curve date
        If CurPos.X >= curDataMin AndAlso CurPos.X <= curDataMax Then
            curPicked = GetSplinedY(CurPos.X)
            RaiseEvent DataPickedUp(New PointF(CurPos.X, curPicked))
        Else
            RaiseEvent DataPickedUp(New PointF(-10000000000.0, -10000000000.0))
        End If
    End Sub

    ''' <summary>
    ''' The Pick item is added only on Load, so the popup lacks it before the control loads.
    ''' </summary>
    Private Sub ctrlNewClicker_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' add a pick popupmenu item
        AddPopUpMenu()
    End Sub
End Class
