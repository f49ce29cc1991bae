' Two dialog forms are defined here. frmSolveType keeps its two check boxes mutually exclusive and
' hides itself on OK. frmWvLEditor shows wavelength and weight pairs in a two-column grid, filled
' through either Update_dgvWVs overload. After any cell edit, every row in the grid is copied back
' into the global gWvList. Both forms hide rather than close, so their controls keep their values
' between showings.
Imports MathTool
Public Class frmSolveType
    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        Me.Hide()
    End Sub
    Private Sub CheckBox_Absorptance_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_Absorptance.CheckedChanged
        ' Unchecking does nothing, so both boxes may end up unchecked. Clearing the other box
        ' fires its handler, but that handler acts only on a check, so the two handlers do not
        ' loop.
        If CheckBox_Absorptance.Checked = True Then
            CheckBox_proportion.Checked = False
        End If
    End Sub
    Private Sub CheckBox_proportion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_proportion.CheckedChanged
        If CheckBox_proportion.Checked = True Then
            CheckBox_Absorptance.Checked = False
        End If
    End Sub
End Class

Public Class frmWvLEditor
    Private Sub frmWvLEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Update_dgvWVs may have made the columns before the form is first shown.
        If dgvWVs.Columns.Count > 0 Then Exit Sub
        dgvWVs.Columns.Add("Wavelength", "Wavelength")
        dgvWVs.Columns.Add("Weight", "Weight")
        dgvWVs.Columns("Wavelength").Width = 115
        dgvWVs.Columns("Weight").Width = 120
        dgvWVs.ColumnHeadersDefaultCellStyle.Font = New Font("Arial", 7)
        dgvWVs.BackgroundColor = Color.WhiteSmoke
    End Sub
    Private Sub dgvWVs_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvWVs.CellEndEdit
        Try
            Dim temp As Double
            ' A cell that CDbl cannot convert throws here, and the empty Catch leaves gWvList
            ' unchanged.
            temp = CDbl(dgvWVs(e.ColumnIndex, e.RowIndex).Value)
            ' Rows are read by gWvList's bounds, so the grid needs at least as many rows. A bad
            ' cell part way through leaves the earlier entries already updated.
            For nDx As Integer = 0 To UBound(gWvList) Step 1
                With dgvWVs
                    gWvList(nDx).X = CDbl(.Item("Wavelength", nDx).Value)   'Wavelength
                    gWvList(nDx).Y = CDbl(.Item("Weight", nDx).Value)        'Weight
                End With
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Values compare as numbers, not text. A larger value returns 1 against a smaller one, so an
    ''' ascending sort lists the largest first. A non-numeric cell compares below every number.
    ''' </summary>
    Private Sub dgvWVs_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dgvWVs.SortCompare
        Dim v1 As Double = If(IsNumeric(e.CellValue1), CDbl(e.CellValue1), Double.NegativeInfinity)
        Dim v2 As Double = If(IsNumeric(e.CellValue2), CDbl(e.CellValue2), Double.NegativeInfinity)
        If v1 = v2 Then
            e.SortResult = 0
        ElseIf v2 > v1 Then
            e.SortResult = 1
        Else
            e.SortResult = -1
        End If
        ' Handled makes the grid use SortResult instead of its own comparison.
        e.Handled = True
    End Sub
    Private Sub Btn_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Back.Click
        Me.Hide()
    End Sub
    Public Sub Update_dgvWVs(ByVal WvList() As Double, ByVal WeightList() As Double)
        ' Unlike the struPoint overload, this one does not build the columns, so the form must
        ' already have loaded.
        dgvWVs.Rows.Clear()
        With dgvWVs
            ' Each wavelength is paired with the weight at the same index. Format keeps at most
            ' six decimals and stores text, so 0.55 shows as "0.55" and 1 as "1".
            For idx As Integer = 0 To UBound(WvList) Step 1
                .Rows.Add()
                .Item("Wavelength", .RowCount - 1).Value = Format(WvList(idx), "0.######")   'Wavelength
                .Item("Weight", .RowCount - 1).Value = WeightList(idx)        'Weight
            Next
        End With
    End Sub
    Public Sub Update_dgvWVs(ByVal WvList() As struPoint)
        dgvWVs.Rows.Clear()
        If WvList Is Nothing Then Exit Sub
        ' Calling the Load handler builds the columns early. Its column-count guard then stops the
        ' real Load from adding them a second time.
        If dgvWVs.Columns.Count = 0 Then frmWvLEditor_Load(Me, EventArgs.Empty)
        With dgvWVs
            For idx As Integer = 0 To UBound(WvList) Step 1
                .Rows.Add()
                .Item("Wavelength", .RowCount - 1).Value = WvList(idx).X   'Wavelength
                .Item("Weight", .RowCount - 1).Value = WvList(idx).Y        'Weight
            Next
        End With
    End Sub

End Class
