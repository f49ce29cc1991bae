''' <summary>
''' A hideable editor form for two numeric grids, a target grid on the first tab and a weight grid
''' on the second. Its buttons clear, fill, flip or scale whichever grid is on the selected tab, and
''' do nothing on the third tab. A fill can use one constant value or a Gaussian surface fitted to a
''' given centre and corner value. The first tab can also load a bitmap into the target grid.
''' Closing only hides the form, and a menu item in frmMDI stays checked while the form is visible.
''' </summary>
Public Class frmTarget

    Private Sub frmTarget_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hiding instead of closing keeps this form instance, and the values in its grids,
        ' available to be shown again.
        Me.Visible = False      ' hide form
        e.Cancel = True         'don't close form
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        If TabControl1.SelectedIndex = 2 Then Return

        Dim dgv As ctrlGrid.ctrlGridView

        ' Tab 0 edits the target grid and any other tab reaching here edits the weight grid. The
        ' same choice opens each editing button.
        If TabControl1.SelectedIndex = 0 Then
            dgv = dgvTarget
        Else
            dgv = dgvWeight
        End If

        Dim pt() As Point = dgv.GetSelectedCellIndex

        ' Each Point holds a column in X and a row in Y, matching the column-then-row order of
        ' Expression.
        For i As Integer = 0 To UBound(pt)

            dgv.Expression(pt(i).X, pt(i).Y) = 0

        Next


    End Sub

    Private Sub btnFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFill.Click

        ' filling with constant value, gaussian

        If TabControl1.SelectedIndex = 2 Then Return

        Dim dgv As ctrlGrid.ctrlGridView

        If TabControl1.SelectedIndex = 0 Then
            dgv = dgvTarget
        Else
            dgv = dgvWeight
        End If

        ' filling vs filling gaussian
        If rbConstantValue.Checked Then


            Dim pt() As Point = dgv.GetSelectedCellIndex
            ' An exception at any cell stops the fill there, and cells filled before it keep the
            ' new value.
            Try
                For i As Integer = 0 To UBound(pt)

                    dgv.Expression(pt(i).X, pt(i).Y) = txtConstantValue.Text

                Next
            Catch ex As Exception

            End Try
        Else

            ' filling gaussian

            Dim colNum As Double = txtColNum.Text
            Dim rowNum As Double = txtRowNum.Text

            Dim cornerValue, centerValue As Double
            Try
                cornerValue = txtCornerValue.Text
                centerValue = txtCenterValue.Text
            Catch ex As Exception
                Exit Sub
            End Try


            Dim colMiddle As Double = colNum / 2
            Dim rowMiddle As Double = rowNum / 2

            ' The spread is chosen so that the corner cell, whose centre lies (colMiddle - 0.5,
            ' rowMiddle - 0.5) from the grid centre, gets exactly cornerValue. This holds when the
            ' text boxes match the grid size. For a 4x4 grid with centre 1 and corner 0.5, the
            ' squared distance is 4.5 and the variance is 4.5 / (2 ln 2) ≈ 3.25. Equal centre and
            ' corner values give an infinite spread, so every cell gets centerValue.
            Dim varText As Double = ((colMiddle - 0.5) ^ 2 + (rowMiddle - 0.5) ^ 2) / (2 * Math.Log(centerValue / cornerValue))
            varText = varText ^ 0.5

            For i As Integer = 0 To dgv.ColumnCount - 1

                For j As Integer = 0 To dgv.RowCount - 1
                    ' Cell i is measured at its centre (i + 0.5), so on an even-sized grid no cell
                    ' reaches the peak. In the 4x4 example, cell (1,1) gets about 0.93.
                    dgv.Expression(i, j) = centerValue * Math.Exp(-((i + 0.5 - colMiddle) ^ 2 + (j + 0.5 - rowMiddle) ^ 2) / (2 * varText ^ 2))
                Next

            Next

        End If
    End Sub

    Private Sub rbConstantValue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConstantValue.CheckedChanged
        If rbConstantValue.Checked Then

            txtConstantValue.Enabled = True
            txtCenterValue.Enabled = False
            txtCornerValue.Enabled = False
        Else
            txtConstantValue.Enabled = False
            txtCenterValue.Enabled = True
            txtCornerValue.Enabled = True
        End If
    End Sub

    Private Sub btnHFlip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHFlip.Click

        ' right to left
        ' horizontal flip

        If TabControl1.SelectedIndex = 2 Then Return


        Dim dgv As ctrlGrid.ctrlGridView

        If TabControl1.SelectedIndex = 0 Then
            dgv = dgvTarget
        Else
            dgv = dgvWeight
        End If

        ' Math.Round rounds halves to even, so 5 columns give 2 swaps and 7 give 4. For an odd
        ' count the middle column is either untouched or swapped with itself, and the result is
        ' the same.
        Dim nVal As Integer = Math.Round(dgv.ColumnCount / 2)
        Dim B As Double
        For i As Integer = 1 To nVal
            For j As Integer = 1 To dgv.RowCount
                ' B holds the right-hand cell while the left-hand value is copied over it, then B
                ' goes to the left.
                B = dgv.Expression(dgv.ColumnCount - i, j - 1)

                dgv.Expression(dgv.ColumnCount - i, j - 1) = dgv.Expression(i - 1, j - 1)

                dgv.Expression(i - 1, j - 1) = B
            Next
        Next

    End Sub

    Private Sub btnVFlip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVFlip.Click

        ' bottom to top
        If TabControl1.SelectedIndex = 2 Then Return

        Dim dgv As ctrlGrid.ctrlGridView

        If TabControl1.SelectedIndex = 0 Then
            dgv = dgvTarget
        Else
            dgv = dgvWeight
        End If

        ' Row count is rounded the same way as the column count in the horizontal flip, and row r
        ' is exchanged with row RowCount - 1 - r.
        Dim nVal As Integer = Math.Round(dgv.RowCount / 2)
        Dim B As Double
        For i As Integer = 1 To nVal
            For j As Integer = 1 To dgv.ColumnCount
                B = dgv.Expression(j - 1, dgv.RowCount - i)

                dgv.Expression(j - 1, dgv.RowCount - i) = dgv.Expression(j - 1, i - 1)

                dgv.Expression(j - 1, i - 1) = B
            Next
        Next
    End Sub

    Private Sub btnScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScale.Click
        If TabControl1.SelectedIndex = 2 Then Return

        Dim dgv As ctrlGrid.ctrlGridView

        If TabControl1.SelectedIndex = 0 Then
            dgv = dgvTarget
        Else
            dgv = dgvWeight
        End If

        Dim pt() As Point = dgv.GetSelectedCellIndex
        Try
            For i As Integer = 0 To UBound(pt)

                ' The scale text is converted to a number on every multiply. Non-numeric text
                ' throws at the first cell, before any is changed, and the Catch ends the scale.
                dgv.Expression(pt(i).X, pt(i).Y) = dgv.Expression(pt(i).X, pt(i).Y) * txtScaleFactor.Text

            Next
        Catch ex As Exception

        End Try


    End Sub

    Private Sub frmTarget_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        dgvTarget.UnequalCellDrawnSize = True
        dgvWeight.UnequalCellDrawnSize = True

    End Sub

    Private Sub frmTarget_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Item 1 of frmMDI's drop-down is the menu entry for this form. Its check mark follows
        ' visibility, including hides caused by the close button.
        Dim mnuTag As ToolStripMenuItem = frmMDI.ToolStripDropDownButton1.DropDownItems.Item(1)
        If Me.Visible Then
            mnuTag.Checked = True
        Else
            mnuTag.Checked = False
        End If

    End Sub

    Private Sub rbnFlux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnFlux.CheckedChanged
        ' Choosing flux disables both the total-flux option and Panel2. Leaving flux enables
        ' Panel2 whatever the checkbox state, until the checkbox next changes.
        If rbnFlux.Checked Then
            chkTargetTotalFlux.Enabled = False
            Me.Panel2.Enabled = False
        Else
            chkTargetTotalFlux.Enabled = True
            Me.Panel2.Enabled = True
        End If

    End Sub

    Private Sub chkTargetTotalFlux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTargetTotalFlux.CheckedChanged
        Me.Panel2.Enabled = chkTargetTotalFlux.Checked
    End Sub

    Private Sub ctrlUnused_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctrlUnused.Load

    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' A new Integer array of the grid's own dimensions is all zeros, so this sets every cell
        ' of ctrlUnused to 0.
        Dim t(ctrlUnused.ColumnCount - 1, ctrlUnused.RowCount - 1) As Integer
        ctrlUnused.SetArrayData(t)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        ' Bitmap import is offered only on the target tab, and the click handler checks the tab
        ' again.
        If TabControl1.SelectedIndex <> 0 Then
            btnImportBMP.Enabled = False
        Else
            btnImportBMP.Enabled = True
        End If

    End Sub

    Private Sub btnImportBMP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportBMP.Click

        If Me.TabControl1.SelectedIndex = 0 Then
            If dlgImportBMP.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If dlgImportBMP.LoadedBitmap Is Nothing Then Exit Sub

            ' The import works on a copy, so the dialog's loaded bitmap is not disposed with it.
            Dim newBMP As System.Drawing.Bitmap = dlgImportBMP.LoadedBitmap.Clone


            dgvTarget.ImportByBitmap(newBMP, dlgImportBMP.MaxValue, dlgImportBMP.Invert)

            newBMP.Dispose()
            newBMP = Nothing

        End If

    End Sub
End Class
