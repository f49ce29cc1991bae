' Builds and fills a grid of integrated reflection or transmission values, one row per
' incident/azimuth angle pair, from the sphere data held in GlobalVariables.gData_Drawn. The BRDF
' and BTDF check boxes set mIsBRDF_Flag and call UpdateDataGridView_Table. That method first
' resets the columns through InitiateDataGridView_Table, then rebuilds each sphere entry's
' Candela_Rebuild table and writes the rows. mInitChk keeps the check-box handlers idle until it
' is set, and mAniso_Flag carries the anisotropic choice into rebuilds started from those
' handlers. Cell edits call DataValueCheck, and a change of the solve-for selection calls
' SolveForCalculation.
Partial Public Class Dialog_SaveFile_Table
    Inherits System.Windows.Forms.Form

    'BRDF or BTDF
    Private Sub CheckBox_BRDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_BRDF.CheckedChanged
        ' Until mInitChk is True, check changes (such as those made while the form is being set
        ' up) do not rebuild the grid.
        If mInitChk = False Then Exit Sub

        ' Only a newly checked box acts. Clearing BTDF here raises BTDF's handler, which then does
        ' nothing because its box is unchecked, so the pair behaves like radio buttons.
        If Me.CheckBox_BRDF.Checked = True Then
            Me.CheckBox_BTDF.Checked = False
            Me.mIsBRDF_Flag = True
            ' Rebuilds the grid with the anisotropic setting remembered from the last update.
            UpdateDataGridView_Table(Me.mAniso_Flag, mIsBRDF_Flag)

        End If

    End Sub
    Private Sub CheckBox_BTDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_BTDF.CheckedChanged
        If mInitChk = False Then Exit Sub

        ' Mirror of the BRDF handler: checking BTDF clears BRDF and switches the grid to
        ' transmission mode.
        If Me.CheckBox_BTDF.Checked = True Then
            Me.CheckBox_BRDF.Checked = False
            Me.mIsBRDF_Flag = False
            UpdateDataGridView_Table(Me.mAniso_Flag, mIsBRDF_Flag)
        End If

    End Sub

    Private Sub DGV_Table_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_Table.CellValueChanged
        DataValueCheck()

    End Sub


    Private Sub ComboBox_SolveFor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_SolveFor.SelectedIndexChanged
        SolveForCalculation()
    End Sub


    ''' <summary>
    ''' Clears all rows and columns and recreates the ten columns. In the active mode, Export is
    ''' editable with a white background, while angles and integrated values are read-only and gray;
    ''' Absorptance and the specular columns stay editable in both modes.
    ''' </summary>
    Public Sub InitiateDataGridView_Table(Optional ByVal AnisotropicChk As Boolean = False, Optional ByVal IsBRDFflag As Boolean = True)
        With Me.DGV_Table
            .Rows.Clear()
            .Columns.Clear()
            .Columns.Add("Wavelength", "Wavelength (um)")
            .Columns.Add("Incident Angle", "Incident Angle (deg)")
            .Columns.Add("Azimuth Angle", "Azimuth Angle (deg)")
            .Columns.Add("Absorptance", "Absorptance")
            .Columns.Add("Specular Refl.", "Specular Refl.")
            .Columns.Add("Specular Trans.", "Specular Trans.")
            .Columns.Add("Integrated BRDF", "Integrated BRDF")

            .Columns.Add("Export BRDF", "Export BRDF")
            .Columns.Add("Integrated BTDF", "Integrated BTDF")
            .Columns.Add("Export BTDF", "Export BTDF")

            .Enabled = True
            ' Disabling sorting keeps rows in the ascending incident/azimuth order that
            ' UpdateDataGridView_Table writes.
            .Columns("Incident Angle").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Azimuth Angle").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Absorptance").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Specular Refl.").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Specular Trans.").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Integrated BRDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Export BRDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Integrated BTDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Export BTDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Wavelength").ReadOnly = True
            .Columns("Incident Angle").ReadOnly = True
            .Columns("Azimuth Angle").ReadOnly = True
            .Columns("Integrated BRDF").ReadOnly = True
            .Columns("Integrated BTDF").ReadOnly = True

            ' In either mode, only the Export column of the selected distribution accepts input.
            If IsBRDFflag = True Then
                .Columns("Integrated BTDF").ReadOnly = True
                .Columns("Export BTDF").ReadOnly = True
                .Columns("Integrated BRDF").ReadOnly = True
                .Columns("Export BRDF").ReadOnly = False
            Else
                'BRDF or BTDF
                .Columns("Integrated BTDF").ReadOnly = True
                .Columns("Export BTDF").ReadOnly = False
                .Columns("Integrated BRDF").ReadOnly = True
                .Columns("Export BRDF").ReadOnly = True
            End If

            .ColumnHeadersDefaultCellStyle.Font = New Font("Arial", 7)

            ' Wavelength is hidden, but each row still receives a value for it.
            Me.DGV_Table.Columns("Wavelength").Visible = False
            .Columns("Wavelength").Width = 50
            .Columns("Incident Angle").Width = 90
            .Columns("Azimuth Angle").Width = 90
            .Columns("Absorptance").Width = 80
            .Columns("Specular Refl.").Width = 80
            .Columns("Specular Trans.").Width = 80
            .Columns("Integrated BRDF").Width = 80

            .Columns("Export BRDF").Width = 80
            .Columns("Integrated BTDF").Width = 80
            .Columns("Export BTDF").Width = 80

            .Columns("Incident Angle").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Azimuth Angle").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Integrated BRDF").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Integrated BTDF").DefaultCellStyle.BackColor = Color.LightGray
            If IsBRDFflag = True Then
                .Columns("Export BTDF").DefaultCellStyle.BackColor = Color.LightGray
                .Columns("Integrated BTDF").DefaultCellStyle.BackColor = Color.LightGray
                .Columns("Export BRDF").DefaultCellStyle.BackColor = Color.White
                .Columns("Integrated BRDF").DefaultCellStyle.BackColor = Color.LightGray
            Else
                .Columns("Export BRDF").DefaultCellStyle.BackColor = Color.LightGray
                .Columns("Integrated BRDF").DefaultCellStyle.BackColor = Color.LightGray
                .Columns("Export BTDF").DefaultCellStyle.BackColor = Color.White
                .Columns("Integrated BTDF").DefaultCellStyle.BackColor = Color.LightGray
            End If

            ' Frozen angle columns stay in view while the value columns scroll horizontally.
            .Columns("Incident Angle").Frozen = True
            .Columns("Azimuth Angle").Frozen = True

        End With

        ' The azimuth column is shown only for anisotropic data.
        If AnisotropicChk = True Then
            Me.DGV_Table.Columns("Azimuth Angle").Visible = True
        Else
            Me.DGV_Table.Columns("Azimuth Angle").Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The column layout follows mIsBRDF_Flag, while the columns that receive values follow
    ''' IsBRDFflag. The check-box handlers pass the field for both, so the two agree.
    ''' </summary>
    Public Sub UpdateDataGridView_Table(Optional ByVal AnisotropicChk As Boolean = False, Optional ByVal IsBRDFflag As Boolean = True)
        ' Load in data to the DataGridView
        InitiateDataGridView_Table(AnisotropicChk, Me.mIsBRDF_Flag)
        ' Set before the empty-data exit, so the choice is remembered even when no rows are
        ' written.
        Me.mAniso_Flag = AnisotropicChk
        ' With no sphere data, the grid is left with headers only.
        If GlobalVariables.gData_Drawn.NumOfSphereData = 0 Then Exit Sub

        Dim IncidentAngleArr() As Double = GlobalVariables.gData_Drawn.GetIncAngle_INC()
        Array.Sort(IncidentAngleArr)
        Dim XN As Integer, YN As Integer
        Dim BetaN As Single, AziN As Single
        Dim BetaArr() As Double
        Try
            ' Each count is parsed both as Integer (CInt rounds) and as Single to reject
            ' fractional input. For example, "12.5" gives XN 12 and BetaN 12.5, a gap of 0.5 >
            ' 0.001, so it is refused. Non-numeric text throws and reaches the Catch. The grid has
            ' already been cleared by then.
            XN = CInt(Me.TextBox_BetaNum.Text)
            YN = CInt(Me.TextBox_AziNum.Text)
            BetaN = CSng(Me.TextBox_BetaNum.Text)
            AziN = CSng(Me.TextBox_AziNum.Text)
            If Math.Abs(BetaN - XN) > 0.001 Or Math.Abs(AziN - YN) > 0.001 Then
                MsgBox("Wrong input value for sampling point number, please check!", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox("Wrong input value for sampling point number, please check!", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End Try


        Dim pSphUse As MathTool.clsBSDFDistribute
        Dim SphData0 As MathTool.clsBSDFDistribute
        ' In intelligent mode, the first sphere entry serves as a reference for deriving BetaArr
        ' once. Every entry in the loop below is then resampled on those same beta values.
        If Me.RB_Intelligent.Checked = True Then
            With GlobalVariables.gData_Drawn
                ' SphereData is indexed both by ordinal and by its (incident, azimuth) pair. The
                ' entry's own angles look it up by pair, and MakeCandela builds its Candela table
                ' from Value_A, Value_B and Value_g at the requested sample counts.
                .SphereData(.SphereData(1).IncidentAngle_Inc, .SphereData(1).AzimuthAngle_Inc).MakeCandela(.SphereData(1).Value_A, .SphereData(1).Value_B, .SphereData(1).Value_g, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                SphData0 = New MathTool.clsBSDFDistribute("BSDFTable", .SphereData(1).IncidentAngle_Inc, .SphereData(1).AzimuthAngle_Inc)
                SphData0.SetData(MathTool.clsBSDFDistribute.CreationModes.BetaPhi, .SphereData(.SphereData(1).IncidentAngle_Inc, .SphereData(1).AzimuthAngle_Inc).Candela.AxisBeta, .SphereData(.SphereData(1).IncidentAngle_Inc, .SphereData(1).AzimuthAngle_Inc).Candela.AxisAzi, .SphereData(.SphereData(1).IncidentAngle_Inc, .SphereData(1).AzimuthAngle_Inc).Candela.BSDFTable, 91, 361, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                If RB_Intelligent.Checked = True Then
                    ' BetaArr is derived twice: first from the initial table, then again after the
                    ' table has been resampled on those betas and reloaded. The second result is
                    ' the one the loop uses.
                    GetBetaArr_SmartSampling(SphData0, CInt(TextBox_BetaNum.Text), BetaArr)
                    SphData0.CreateBetaTable_Intelligent(BetaArr)
                    SphData0.SetData(MathTool.clsBSDFDistribute.CreationModes.BetaPhi, SphData0.AxisBeta, SphData0.AxisAzi, SphData0.BSDFTable, 91, 361, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                    GetBetaArr_SmartSampling(SphData0, CInt(TextBox_BetaNum.Text), BetaArr)
                End If
            End With
        End If


        ' Rebuilds every sphere entry, from 1 to NumOfSphereData. Without intelligent sampling,
        ' BetaArr is never assigned and the resample step is skipped.
        For N0 As Integer = 1 To GlobalVariables.gData_Drawn.NumOfSphereData
            With GlobalVariables.gData_Drawn
                .SphereData(.SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc).MakeCandela(.SphereData(N0).Value_A, .SphereData(N0).Value_B, .SphereData(N0).Value_g, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                pSphUse = New MathTool.clsBSDFDistribute("BSDFTable", .SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc)

                pSphUse.SetData(MathTool.clsBSDFDistribute.CreationModes.BetaPhi, .SphereData(.SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc).Candela.AxisBeta, .SphereData(.SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc).Candela.AxisAzi, .SphereData(.SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc).Candela.BSDFTable, 91, 361, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                If RB_Intelligent.Checked = True Then
                    ' Resamples this entry on the shared beta values and reloads the table from
                    ' the resampled axes.
                    pSphUse.CreateBetaTable_Intelligent(BetaArr)
                    pSphUse.SetData(MathTool.clsBSDFDistribute.CreationModes.BetaPhi, pSphUse.AxisBeta, pSphUse.AxisAzi, pSphUse.BSDFTable, 91, 361, CInt(TextBox_BetaNum.Text), CInt(TextBox_AziNum.Text))
                End If

                ' Stored under the same angle pair; the row loop below reads IntegratedVal from
                ' it.
                .SphereData(.SphereData(N0).IncidentAngle_Inc, .SphereData(N0).AzimuthAngle_Inc).Candela_Rebuild = pSphUse

            End With
        Next

        Dim N1 As Integer, N2 As Integer
        Dim AzimuthArr() As Double
        ' Adds one row per incident angle and each azimuth available at that angle, both
        ' ascending. For example, incidents {0, 30} with azimuths {0, 90} give rows (0,0), (0,90),
        ' (30,0), (30,90).
        For N1 = 0 To UBound(IncidentAngleArr)
            AzimuthArr = GlobalVariables.gData_Drawn.GetAziAngle_INC(IncidentAngleArr(N1))
            Array.Sort(AzimuthArr)

            For N2 = 0 To UBound(AzimuthArr)
                With DGV_Table
                    .Rows.Add()
                    .Item("Wavelength", .RowCount - 1).Value = 0.5
                    .Item("Incident Angle", .RowCount - 1).Value = IncidentAngleArr(N1)
                    .Item("Azimuth Angle", .RowCount - 1).Value = AzimuthArr(N2)

                    ' Absorptance and the specular values start at zero as editable entries.
                    .Item("Absorptance", .RowCount - 1).Value = 0
                    .Item("Specular Refl.", .RowCount - 1).Value = 0
                    .Item("Specular Trans.", .RowCount - 1).Value = 0

                    ' The integrated value fills both the Integrated and Export cells of the
                    ' active mode, formatted to at most six decimals (0.12345678 becomes
                    ' "0.123457"). The other mode's two cells get 0.
                    If IsBRDFflag = True Then
                        .Item("Integrated BRDF", .RowCount - 1).Value = Format(GlobalVariables.gData_Drawn.SphereData(IncidentAngleArr(N1), AzimuthArr(N2)).Candela_Rebuild.IntegratedVal, "0.######")
                        .Item("Export BRDF", .RowCount - 1).Value = Format(GlobalVariables.gData_Drawn.SphereData(IncidentAngleArr(N1), AzimuthArr(N2)).Candela_Rebuild.IntegratedVal, "0.######")

                        .Item("Integrated BTDF", .RowCount - 1).Value = 0
                        .Item("Export BTDF", .RowCount - 1).Value = 0
                    Else
                        .Item("Integrated BTDF", .RowCount - 1).Value = Format(GlobalVariables.gData_Drawn.SphereData(IncidentAngleArr(N1), AzimuthArr(N2)).Candela_Rebuild.IntegratedVal, "0.######")
                        .Item("Export BTDF", .RowCount - 1).Value = Format(GlobalVariables.gData_Drawn.SphereData(IncidentAngleArr(N1), AzimuthArr(N2)).Candela_Rebuild.IntegratedVal, "0.######")

                        .Item("Integrated BRDF", .RowCount - 1).Value = 0
                        .Item("Export BRDF", .RowCount - 1).Value = 0
                    End If

                End With
            Next
        Next

        ' Runs the value check once more after all rows are in place.
        DataValueCheck()


    End Sub

End Class
