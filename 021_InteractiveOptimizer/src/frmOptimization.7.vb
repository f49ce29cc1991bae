' Handles right-click menus and edits for two grids, and splits a signed-angle intensity profile
' into two azimuth half-profiles. Right-clicks on dgvOperand enable popup items by the row held in
' mCurrentMouseOnRowID, while clicks on dgvVarList record the clicked row in
' mCurrentMouseOnRowID_variable. Cell edits are committed at once so that CellValueChanged can
' write the typed text back to the matching VarPool item. Column-width changes are stored in
' dgvOperandWidth and dgvVarListWidth by column index.
Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

    Private Sub dgvOperand_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvOperand.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A value of -1 means no row is under the pointer, so only item 0 is enabled. Item 2
            ' is disabled on the first row and item 3 on the last. With a single row, row 0 takes
            ' the next branch and RowCount - 1 = 0 turns item 3 off.
            If mCurrentMouseOnRowID = -1 Then
                mPopupMenuOperand.Items(0).Enabled = True
                mPopupMenuOperand.Items(1).Enabled = False
                mPopupMenuOperand.Items(2).Enabled = False
                mPopupMenuOperand.Items(3).Enabled = False
            ElseIf mCurrentMouseOnRowID = 0 Then
                mPopupMenuOperand.Items(0).Enabled = True
                mPopupMenuOperand.Items(1).Enabled = True
                mPopupMenuOperand.Items(2).Enabled = False
                mPopupMenuOperand.Items(3).Enabled = (dgvOperand.RowCount - 1 <> 0)
            ElseIf mCurrentMouseOnRowID = dgvOperand.RowCount - 1 Then
                mPopupMenuOperand.Items(0).Enabled = True
                mPopupMenuOperand.Items(1).Enabled = True
                mPopupMenuOperand.Items(2).Enabled = True
                mPopupMenuOperand.Items(3).Enabled = False
            Else
                mPopupMenuOperand.Items(0).Enabled = True
                mPopupMenuOperand.Items(1).Enabled = True
                mPopupMenuOperand.Items(2).Enabled = True
                mPopupMenuOperand.Items(3).Enabled = True
            End If
            mPopupMenuOperand.Show(Me.dgvOperand, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub dgvVarList_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvVarList.CellMouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mCurrentMouseOnRowID_variable = e.RowIndex
            ' The event's X and Y are relative to the cell, so the cell's display rectangle origin
            ' is added to place the menu in grid coordinates.
            Dim curCell As Rectangle = Me.dgvVarList.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            mPopupMenuVariable.Show(Me.dgvVarList, New Point(curCell.Left + e.X, curCell.Top + e.Y))
        Else
            mCurrentMouseOnRowID_variable = e.RowIndex
        End If
    End Sub

    Private Sub dgvVarList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvVarList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' These mouse coordinates are already relative to the grid, so they are used as they
            ' are.
            mPopupMenuVariable.Show(Me.dgvVarList, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub dgvVarList_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvVarList.CurrentCellDirtyStateChanged
        ' Committing as soon as the cell becomes dirty makes CellValueChanged fire immediately
        ' instead of waiting for the cell to lose focus.
        Me.dgvVarList.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub


    Private Sub dgvVarList_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvVarList.CellValueChanged
        ' Changes are written back only while mManualUpdate is True, so fills done with it False
        ' are not copied into VarPool.
        If Me.mManualUpdate = False Then Exit Sub
        If dgvVarList.Item(0, e.RowIndex).ReadOnly = True Then Exit Sub
        If VarPool.Count = 0 Then Exit Sub
        Dim Var As ctrlDrawer.cVariableItem
        ' VarPool is indexed from 1, so grid row 0 maps to item 1.
        Var = VarPool.Item(e.RowIndex + 1)
        If e.ColumnIndex = 0 Then
            'Description
            If dgvVarList.Item(0, e.RowIndex).Value = "" Then
                Var.Description = ""
            Else
                Var.Description = dgvVarList.Item(0, e.RowIndex).Value.ToString
            End If
        ElseIf e.ColumnIndex = 3 Then
            'Value
            Try
                ' The text is parsed as Double and narrowed to Single. If parsing fails, the
                ' exception is swallowed and the variable keeps its previous value; the same
                ' applies to both limits below.
                Var.Value = CType(Double.Parse(CStr(dgvVarList.Item(3, e.RowIndex).Value)), Single)
            Catch ex As Exception

            End Try
        ElseIf e.ColumnIndex = 4 Then
            'Lower Limit
            Try
                Var.Lowerlimit = CType(Double.Parse(CStr(dgvVarList.Item(4, e.RowIndex).Value)), Single)
            Catch ex As Exception

            End Try
        ElseIf e.ColumnIndex = 5 Then
            'Upper Limit
            Try
                Var.Upperlimit = CType(Double.Parse(CStr(dgvVarList.Item(5, e.RowIndex).Value)), Single)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub dgvOperand_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvOperand.ColumnWidthChanged
        dgvOperandWidth(e.Column.Index) = e.Column.Width
    End Sub

    Private Sub dgvVarList_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvVarList.ColumnWidthChanged
        dgvVarListWidth(e.Column.Index) = e.Column.Width
    End Sub

    ''theta will be changed if theta(j)<0<theta(j+1)
    Private Sub ConvertThetaInt2ThetaPhiInt(ByVal Phi As Double, ByRef theta() As Double, ByRef int() As Double, _
                    ByRef NewTheta() As Double, ByRef NewPhi() As Double, ByRef NewInt(,) As Double, Optional ByVal SamplingNumber As Integer = 10)
        ' Stays -1 until a zero angle is found or inserted, and -1 stops the conversion.
        Dim ZeroThetaIndex As Integer = -1

        For j As Integer = 0 To theta.Length - 1
            If theta(j) = 0 Then
                ZeroThetaIndex = j
                Exit For
            End If
            If j <> UBound(theta) Then
                ' At a sign change, 0 is inserted into theta and the interpolated intensity into
                ' int, which changes the caller's arrays. For example, theta -2, 2 with int 10, 30
                ' gives an inserted value of 10 + 2 × 20 / 4 = 20.
                If theta(j) * theta(j + 1) < 0 Then
                    'we need 0 shoud be inserted
                    Dim InsertedInt As Double = int(j) + (-theta(j)) * ((int(j + 1) - int(j)) / (theta(j + 1) - theta(j)))
                    ArrayInsert(theta, j + 1, 0)
                    ArrayInsert(int, j + 1, InsertedInt)
                    ZeroThetaIndex = j + 1
                    Exit For
                End If
            End If
        Next
        ' When there is neither an exact zero nor a sign change, all outputs are left unchanged.
        If ZeroThetaIndex = -1 Then
            MsgBox("Invalid theta array in Candela target, please contact Example Optics for technicak supports.", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        Dim step1 As Integer = 0
        Dim step2 As Integer = 1
        Dim Phi1 As Double = Phi
        ' The negative half is assigned to the opposite azimuth. Columns follow ascending azimuth,
        ' so for Phi = 270, Phi2 = 90 and step1 = 1, which puts the positive half in column 1 to
        ' match NewPhi(1) = 270.
        Dim Phi2 As Double = (Phi1 + 180) Mod 360
        If Phi1 > Phi2 Then
            step1 = 1
            step2 = 0
        End If

        ' The positive half runs from the zero entry to the end and includes theta = 0.
        Dim ThetaNeedToConvert(UBound(theta) - ZeroThetaIndex) As Double
        Dim IntNeedToConvert(UBound(theta) - ZeroThetaIndex) As Double
        For j As Integer = ZeroThetaIndex To theta.Length - 1
            ThetaNeedToConvert(j - ZeroThetaIndex) = theta(j)
            IntNeedToConvert(j - ZeroThetaIndex) = int(j)
        Next
        Dim NewTheta1() As Double = Nothing
        Dim NewInt1() As Double = Nothing
        ' The positive half is resampled to SamplingNumber points, and its angles become NewTheta.
        MathTool.clsFitting.LinearFitting(ThetaNeedToConvert, IntNeedToConvert, SamplingNumber, NewTheta1, NewInt1, 0, 0)

        ReDim NewTheta(SamplingNumber - 1)
        ReDim NewInt(SamplingNumber - 1, 1)

        For j As Integer = 0 To UBound(NewTheta1)
            NewTheta(j) = Math.Abs(NewTheta1(j))
            NewInt(j, step1) = NewInt1(j)
        Next

        ' The negative half is rebuilt from zero backwards with absolute angles, so it also rises
        ' from 0.
        ReDim ThetaNeedToConvert(ZeroThetaIndex)
        ReDim IntNeedToConvert(ZeroThetaIndex)
        Dim k As Integer = 0
        For j As Integer = ZeroThetaIndex To 0 Step -1
            ThetaNeedToConvert(k) = Math.Abs(theta(j))
            IntNeedToConvert(k) = int(j)
            k = k + 1
        Next
        ' Only the intensities from this fit are kept; NewTheta keeps the angles from the
        ' positive-side fit.
        MathTool.clsFitting.LinearFitting(ThetaNeedToConvert, IntNeedToConvert, SamplingNumber, NewTheta1, NewInt1, 0, 0)
        For j As Integer = 0 To UBound(NewTheta1)
            NewInt(j, step2) = NewInt1(j)
        Next

        ' NewPhi is sorted ascending so that column 0 of NewInt pairs with the smaller azimuth.
        ReDim NewPhi(1)
        NewPhi(0) = Math.Min(Phi1, Phi2)
        NewPhi(1) = Math.Max(Phi1, Phi2)
    End Sub


End Class
