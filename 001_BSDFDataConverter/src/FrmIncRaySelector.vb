''' <summary>
''' Shows the loaded data's incident rays as incident/azimuth angle pairs in a grid, and drives
''' FrmAngManagerII from it. Selecting a row stores its pair in gIncAngle_INC and gAziAngle_INC, and
''' the row-delete handler later removes whatever ray those globals hold. Editing a cell changes
''' that ray's angle and name in each dataset that holds it, then marks the work unsaved. Moving
''' this form drags FrmAngManagerII so it stays against this form's left edge. FormMoving flags on
''' both forms keep the two Move handlers from re-triggering each other.
''' </summary>
Public Class frmIncRaySelector
    ''' <summary>
    ''' Raised in the Move handler and cleared in LocationChanged; it is public, so other forms can
    ''' read it.
    ''' </summary>
    Public FormMoving As Boolean = False
    ''' <summary>
    ''' Holds the cell value captured when an edit starts. CellEndEdit uses it to restore invalid
    ''' input and as the old key of the ray being changed.
    ''' </summary>
    Private mCellOldValue As Double
    Private Sub frmIncRaySelector_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        FrmAngManagerII.BringToFront()
    End Sub

    Private Sub frmIncRaySelector_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Create table column
        DGV_IncRay.Columns.Add("Incident Angle", "Incident Angle (deg)")
        DGV_IncRay.Columns.Add("Azimuth Angle", "Azimuth Angle (deg)")
        DGV_IncRay.Columns("Incident Angle").Width = 127
        DGV_IncRay.Columns("Azimuth Angle").Width = 127
        Me.DGV_IncRay.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Arial", 7)
        DGV_IncRay.BackgroundColor = System.Drawing.Color.WhiteSmoke
    End Sub

    Private Sub frmIncRaySelector_LocationChanged(sender As System.Object, e As System.EventArgs) Handles Me.LocationChanged
        FormMoving = False
    End Sub

    Private Sub frmIncRaySelector_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Skipped while FrmAngManagerII is itself moving, so a move it started does not bounce
        ' back here.
        If FrmAngManagerII.FormMoving Then Return
        FormMoving = True
        With FrmAngManagerII
            .Top = Me.Top
            ' Example: this form at Left 500 and a manager 300 wide puts the manager at Left 200,
            ' touching this form's left edge.
            .Left = Me.Left - FrmAngManagerII.Width
            .BringToFront()
        End With
    End Sub

    Private Sub DGV_IncRay_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DGV_IncRay.CellBeginEdit
        mCellOldValue = DGV_IncRay(e.ColumnIndex, e.RowIndex).Value
    End Sub

    Private Sub DGV_IncRay_SortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles DGV_IncRay.SortCompare
        Dim Val1 As Double, Val2 As Double
        Val1 = CDbl(e.CellValue1)
        Val2 = CDbl(e.CellValue2)

        ' Reverses a plain numeric comparison: cells 10 and 30 give 1, so an ascending sort puts
        ' 30 before 10. Comparing as Double also avoids text order, where "5" would follow "10".
        If Val1 = Val2 Then
            e.SortResult = 0
        ElseIf Val2 > Val1 Then
            e.SortResult = 1
        Else
            e.SortResult = -1
        End If
        e.Handled = True
    End Sub

    Private Sub DGV_IncRay_SelectionChanged(sender As Object, e As System.EventArgs) Handles DGV_IncRay.SelectionChanged
        If Not gData_LoadChk Then Exit Sub
        ' Under Mono the grid also reports the moment its old selection is cleared.
        If DGV_IncRay.SelectedCells.Count = 0 Then Exit Sub

        ' Only the first selected cell's row counts. Its two cells become the current ray, which
        ' the later dataset lookups use as the key.
        gIncAngle_INC = CDbl(DGV_IncRay("Incident Angle", DGV_IncRay.SelectedCells(0).RowIndex).Value)
        gAziAngle_INC = CDbl(DGV_IncRay("Azimuth Angle", DGV_IncRay.SelectedCells(0).RowIndex).Value)

        ' The azimuth list stored for this ray in the drawn dataset replaces the manager's angle
        ' selector contents.
        Dim AziData() As Double = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth
        With FrmAngManagerII
            .CtrlAngSelector.ClearAngles()
            For i As Integer = 0 To UBound(AziData, 1)
                .CtrlAngSelector.AddAngle(CType(AziData(i), Single))
            Next
            .UpdateCBoxSelector()
            ' gAngEditorUpdateFlag is False only while SelectedID is reset to 0, so code reading
            ' it during that assignment sees False.
            gAngEditorUpdateFlag = False
            .CtrlAngSelector.SelectedID = 0
            gAngEditorUpdateFlag = True
            .TxtFbdAng_Fwd.Text = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Fwd.ToString
            .TxtFbdAng_Bck.Text = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).ForbiddenRadius_Bck.ToString
            ' The editor, chart and 3D refreshes are skipped while gLoadingChk is set.
            If Not gLoadingChk Then
                .UpdateAngularEditor()
                .UpdateBetaChart(False)
                .UpdateFrm3DViewer()
            End If
            ' Near-zero incidence locks the backward forbidden radius box: 0.0005 deg disables it,
            ' while 0.01 deg enables it.
            If Math.Abs(gIncAngle_INC) < 0.001 Then
                .TxtFbdAng_Bck.Enabled = False
            Else
                .TxtFbdAng_Bck.Enabled = True
            End If
            .UpdateTextbox_YaxisMaxMin_AngEditor_Chart2D()

        End With


    End Sub

    Private Sub DGV_IncRay_UserDeletingRow(sender As Object, e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV_IncRay.UserDeletingRow
        ' With one row left, a row holding the current ray is appended and no dataset is touched,
        ' so the grid does not end up empty.
        If DGV_IncRay.Rows.Count = 1 Then
            DGV_IncRay.Rows.Add(gIncAngle_INC, gAziAngle_INC)
            'When the last data is removed
            Exit Sub
        End If

        ' Removes the ray named by the globals, which is the last selected row, not one read from
        ' e.Row. The subtract dataset may lack that ray, so it is removed there only when present.
        gData_Drawn.RemoveSphere(gIncAngle_INC, gAziAngle_INC)
        gData_Origin.RemoveSphere(gIncAngle_INC, gAziAngle_INC)
        If gData_Subtract.SphereData(gIncAngle_INC, gAziAngle_INC) Is Nothing Then
        Else
            gData_Subtract.RemoveSphere(gIncAngle_INC, gAziAngle_INC)
        End If
    End Sub

    Private Sub DGV_IncRay_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_IncRay.CellContentClick

    End Sub

    Private Sub DGV_IncRay_CellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_IncRay.CellEndEdit
        Dim CellNewValue As Double, RotateIncAngle As Double, RotateAziAngle As Double
        Try
            ' Non-numeric input throws InvalidCastException. The old value is then written back,
            ' and the save state is left as it was.
            CellNewValue = CDbl(DGV_IncRay(e.ColumnIndex, e.RowIndex).Value)
        Catch ex As InvalidCastException
            DGV_IncRay(e.ColumnIndex, e.RowIndex).Value = mCellOldValue
            Exit Sub
        End Try

        ' An unchanged value skips the data update but still falls through to mark the work
        ' unsaved.
        If CellNewValue <> mCellOldValue Then
            'Update value
            If e.ColumnIndex = 0 Then
                'Edit incident angle
                RotateIncAngle = mCellOldValue
                ' The ray is found by its old incident angle and the row's azimuth, which this
                ' edit does not change.
                RotateAziAngle = DGV_IncRay(1, e.RowIndex).Value
                'Orign
                gData_Origin.SphereData(RotateIncAngle, RotateAziAngle).IncidentAngle_Inc = CellNewValue
                'Subtract
                If gData_Subtract.SphereData(RotateIncAngle, RotateAziAngle) IsNot Nothing Then
                    gData_Subtract.SphereData(RotateIncAngle, RotateAziAngle).IncidentAngle_Inc = CellNewValue
                    ' After IncidentAngle_Inc is set, the entry is looked up by the new angle, so
                    ' the angle must change before the rename. Example: 30 with azimuth 45 gives
                    ' the name "IncAngle_Inc:30AziAngle_Inc:45".
                    gData_Subtract.SphereData(CellNewValue, RotateAziAngle).Name = "IncAngle_Inc:" & CellNewValue.ToString & "AziAngle_Inc:" & RotateAziAngle.ToString
                End If
                'Signature
                If gData_Signature.SphereData(RotateIncAngle, RotateAziAngle) IsNot Nothing Then
                    gData_Signature.SphereData(RotateIncAngle, RotateAziAngle).IncidentAngle_Inc = CellNewValue
                    gData_Signature.SphereData(CellNewValue, RotateAziAngle).Name = "IncAngle_Inc:" & CellNewValue.ToString & "AziAngle_Inc:" & RotateAziAngle.ToString
                End If
                'Drawn
                gData_Drawn.SphereData(RotateIncAngle, RotateAziAngle).IncidentAngle_Inc = CellNewValue
                ' Origin and Drawn are renamed only after both angles have changed, because both
                ' are looked up by the new key.
                gData_Origin.SphereData(CellNewValue, RotateAziAngle).Name = "IncAngle_Inc:" & CellNewValue.ToString & "AziAngle_Inc:" & RotateAziAngle.ToString
                gData_Drawn.SphereData(CellNewValue, RotateAziAngle).Name = "IncAngle_Inc:" & CellNewValue.ToString & "AziAngle_Inc:" & RotateAziAngle.ToString

                ' The current ray follows the edit, so later deletes and refreshes use the new
                ' key.
                gIncAngle_INC = CellNewValue
                With FrmAngManagerII
                    .UpdateBetaChart(False)
                    .UpdateFrm3DViewer()
                End With
            Else
                'Edit Azimuth Angle
                RotateIncAngle = DGV_IncRay(0, e.RowIndex).Value
                ' Mirrors the incident branch, with the old azimuth and the row's incident angle
                ' forming the lookup key.
                RotateAziAngle = mCellOldValue
                'Orign
                gData_Origin.SphereData(RotateIncAngle, RotateAziAngle).AzimuthAngle_Inc = CellNewValue
                'Subtract
                If gData_Subtract.SphereData(RotateIncAngle, RotateAziAngle) IsNot Nothing Then
                    gData_Subtract.SphereData(RotateIncAngle, RotateAziAngle).AzimuthAngle_Inc = CellNewValue
                    gData_Subtract.SphereData(RotateIncAngle, CellNewValue).Name = "IncAngle_Inc:" & RotateIncAngle.ToString & "AziAngle_Inc:" & CellNewValue.ToString
                End If
                'Signature
                If gData_Signature.SphereData(RotateIncAngle, RotateAziAngle) IsNot Nothing Then
                    gData_Signature.SphereData(RotateIncAngle, RotateAziAngle).AzimuthAngle_Inc = CellNewValue
                    gData_Signature.SphereData(RotateIncAngle, CellNewValue).Name = "IncAngle_Inc:" & RotateIncAngle.ToString & "AziAngle_Inc:" & CellNewValue.ToString
                End If
                'Drawn
                gData_Drawn.SphereData(RotateIncAngle, RotateAziAngle).AzimuthAngle_Inc = CellNewValue
                gData_Origin.SphereData(RotateIncAngle, CellNewValue).Name = "IncAngle_Inc:" & RotateIncAngle.ToString & "AziAngle_Inc:" & CellNewValue.ToString
                gData_Drawn.SphereData(RotateIncAngle, CellNewValue).Name = "IncAngle_Inc:" & RotateIncAngle.ToString & "AziAngle_Inc:" & CellNewValue.ToString

                gAziAngle_INC = CellNewValue
                With FrmAngManagerII
                    .UpdateBetaChart(False)
                    .UpdateFrm3DViewer()
                End With
            End If
        End If
        'Switch to unsave state
        If Dialog_SaveFile_Table IsNot Nothing Then
            ' Each edit whose value parsed closes any open save dialog and clears both saved
            ' flags, leaving the work unsaved.
            Dialog_SaveFile_Table.Close()
        End If

        If Dialog_SaveFile_ABg IsNot Nothing Then
            Dialog_SaveFile_ABg.Close()
        End If

        gDialogSave_ABg_Chk = False
        gDialogSave_Table_Chk = False

    End Sub
End Class
