' Validates an editable BSDF table and exports it to a surface property text file, either alone or
' followed by a source file built from it. The three save buttons share one gate. The data range
' check sets mDataRangeChk. The energy conservation check sets mEC_Chk. A warning may follow when
' the first row is not at 0 degrees incidence. After that come IncRayGroupCheck and the catalog
' and property names. Each save button then picks the export flag from the global wavelength list
' gWvList and Chk_WeightedBRDF_ExceedOne_BSDFtable. The scale and set buttons rewrite selected
' cells in place, so they change what the next save validates.
Partial Public Class Dialog_SaveFile_Table
    Inherits System.Windows.Forms.Form


    Private Sub Btn_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Back.Click

        ' The form is hidden rather than closed, so the same instance and its table survive for a
        ' later Show; the global flag records that the dialog was left through Back.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
        gDialogSave_Table_Chk = True
    End Sub

    Private Sub ToolStripButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonSave.Click
        ' An empty table would make the row 0 lookup below throw, so saving is refused silently.
        If DGV_Table.RowCount = 0 Then Exit Sub

        ' DataValueCheck is expected to set mDataRangeChk, which is read right after; energy
        ' conservation is tested only once the range test passes.
        DataValueCheck()
        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        Else
            EnergyConservationChk()
            If mEC_Chk = False Then Exit Sub
        End If

        With DGV_Table
            ' The first row's angle counts as zero within 0.001: an angle of 0.0005 passes
            ' silently, while 5 raises the warning and lets the user accept or abort.
            If Math.Abs(CDbl(.Rows.Item(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Select Case MsgBox("This property has no data for 0 degrees angle of incidence." & _
                         "Data for " & Me.DGV_Table.Rows(0).Cells("Incident Angle").Value & " degrees angle of incidence" & _
                         " will also be used for 0 degree incidence.", MsgBoxStyle.OkCancel, "Warning")

                    Case MsgBoxResult.Cancel
                        Exit Sub
                    Case MsgBoxResult.Ok
                End Select
            End If

        End With

        If IncRayGroupCheck() = True Then
            ' The dialog filter is set before the name checks, so an early exit below leaves it
            ' configured but never shown.
            SaveFileDialog1.DefaultExt = ".txt"
            SaveFileDialog1.Filter = "Text File (*.txt)|*.txt|All files(*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            ' An empty catalog name ends the save without any message, unlike an empty property
            ' name.
            If TB_CatalogName.Text = "" Then Exit Sub
            Dim CatalogName As String = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            Else
                Dim PropertyName As String = TB_PropertyName.Text

                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim SValue As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)

                    ' An empty gWvList matches neither branch, so nothing is written even after
                    ' the user picked a file.
                    If gWvList.Length = 1 Then
                        ' A single wavelength weight of at most 1 cannot lift a BRDF within 0~1
                        ' above 1, so the weighted scan is skipped and flag 0 is passed.
                        If gWvList(0).Y <= 1.0 Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        ElseIf Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        End If
                    ElseIf gWvList.Length > 1 Then
                        ' With several wavelengths, any single wavelength and row whose weighted
                        ' BRDF exceeds 1 switches the whole export to flag 1.
                        If Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        End If
                    End If
                End If

            End If

        Else
            MsgBox("Action Forbidden! Please check for the incident ray table! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs the same checks as the Save button but writes to a fixed temporary file in the working
    ''' folder instead of asking for a path, then builds the source file from it.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If DGV_Table.RowCount = 0 Then Exit Sub

        ' The path is fixed, so each run overwrites the same tempProp.txt under gWorkingPath.
        Dim SavePath As String = gWorkingPath + "\tempProp.txt"

        DataValueCheck()
        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        Else
            EnergyConservationChk()
            If mEC_Chk = False Then Exit Sub
        End If

        With DGV_Table
            If Math.Abs(CDbl(.Rows.Item(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Select Case MsgBox("This property has no data for 0 degrees angle of incidence." & _
                         "Data for " & Me.DGV_Table.Rows(0).Cells("Incident Angle").Value & " degrees angle of incidence" & _
                         " will also be used for 0 degree incidence.", MsgBoxStyle.OkCancel, "Warning")

                    Case MsgBoxResult.Cancel
                        Exit Sub
                    Case MsgBoxResult.Ok
                End Select
            End If

        End With

        If IncRayGroupCheck() = True Then
            If TB_CatalogName.Text = "" Then Exit Sub
            Dim CatalogName As String = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            Else
                Dim PropertyName As String = TB_PropertyName.Text
                Dim SValue As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)
                If gWvList.Length = 1 Then
                    If gWvList(0).Y <= 1.0 Then
                        ExportSurfacePropertyFile_BSDFtable_MultiWvL(SavePath, CatalogName, PropertyName, SValue, 0)
                    ElseIf Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                        ExportSurfacePropertyFile_BSDFtable_MultiWvL(SavePath, CatalogName, PropertyName, SValue, 1)
                    Else
                        ExportSurfacePropertyFile_BSDFtable_MultiWvL(SavePath, CatalogName, PropertyName, SValue, 0)
                    End If
                ElseIf gWvList.Length > 1 Then
                    If Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                        ExportSurfacePropertyFile_BSDFtable_MultiWvL(SavePath, CatalogName, PropertyName, SValue, 1)
                    Else
                        ExportSurfacePropertyFile_BSDFtable_MultiWvL(SavePath, CatalogName, PropertyName, SValue, 0)
                    End If
                End If

                ' Skipped when no surface property file was written above, for example when gWvList
                ' is empty.
                If System.IO.File.Exists(SavePath) Then ExportSrcFile(SavePath, CatalogName, PropertyName, SValue)


            End If
        Else
            MsgBox("Action Forbidden! Please check for the incident ray table! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Matches the Save button, then also builds a source file from the surface property file just
    ''' written to the chosen path.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        If DGV_Table.RowCount = 0 Then Exit Sub

        DataValueCheck()
        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        Else
            EnergyConservationChk()
            If mEC_Chk = False Then Exit Sub
        End If

        With DGV_Table
            If Math.Abs(CDbl(.Rows.Item(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Select Case MsgBox("This property has no data for 0 degrees angle of incidence." & _
                         "Data for " & Me.DGV_Table.Rows(0).Cells("Incident Angle").Value & " degrees angle of incidence" & _
                         " will also be used for 0 degree incidence.", MsgBoxStyle.OkCancel, "Warning")

                    Case MsgBoxResult.Cancel
                        Exit Sub
                    Case MsgBoxResult.Ok
                End Select
            End If

        End With

        If IncRayGroupCheck() = True Then
            SaveFileDialog1.DefaultExt = ".txt"
            SaveFileDialog1.Filter = "Text File (*.txt)|*.txt|All files(*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            If TB_CatalogName.Text = "" Then Exit Sub
            Dim CatalogName As String = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            Else
                Dim PropertyName As String = TB_PropertyName.Text


                If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim SValue As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)
                    If gWvList.Length = 1 Then
                        ' Same flag choice as in the Save button: a weight of at most 1 skips the
                        ' weighted BRDF scan.
                        If gWvList(0).Y <= 1.0 Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        ElseIf Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        End If
                    ElseIf gWvList.Length > 1 Then
                        If Chk_WeightedBRDF_ExceedOne_BSDFtable() = True Then
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue, 0)
                        End If
                    End If

                    ' When gWvList is empty no export happens, so a new target file does not exist
                    ' and the source file step is skipped.
                    If System.IO.File.Exists(SaveFileDialog1.FileName) Then ExportSrcFile(SaveFileDialog1.FileName, CatalogName, PropertyName, SValue)
                End If

            End If
        Else
            MsgBox("Action Forbidden! Please check for the incident ray table! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If


    End Sub

    Private Sub Dialog_SaveFile_Table_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Set only once the form has actually been displayed, so code reading mInitChk can tell
        ' first display apart from earlier setup.
        mInitChk = True

    End Sub

    'Check energy conservation
    Public Sub EnergyConservationChk(Optional ByVal SolveType As Integer = 0)

        ' Starts as passed; any row that fails clears it and stops the scan at once, so only the
        ' first failing row is reported.
        mEC_Chk = True

        Dim absorptance As Double
        Dim brdf As Double
        Dim btdf As Double
        Dim sp_r As Double
        Dim sp_t As Double
        ' The row test does not use j, so each wavelength repeats the same check; an empty gWvList
        ' gives UBound -1, skips the loop and leaves mEC_Chk True.
        For j = 0 To UBound(gWvList)
            For i = 0 To DGV_Table.RowCount - 1
                With DGV_Table
                    absorptance = CDbl(.Rows.Item(i).Cells("Absorptance").Value)
                    sp_r = CDbl(.Rows.Item(i).Cells("Specular Refl.").Value)
                    sp_t = CDbl(.Rows.Item(i).Cells("Specular Trans.").Value)
                    brdf = CDbl(.Rows.Item(i).Cells("Export BRDF").Value)
                    btdf = CDbl(.Rows.Item(i).Cells("Export BTDF").Value)

                    ' The five fractions of each row must sum to 1 within 0.001. For example, 0.1
                    ' + 0.2 + 0 + 0.5 + 0.2 = 1.0 passes, 0.9995 passes and 0.998 fails.
                    If Math.Abs(absorptance + sp_r + sp_t + brdf + btdf - 1) > 0.001 Then
                        MsgBox("Action Forbidden! Please perform the SOLVE FOR fnction first!" + vbCrLf, _
                        MsgBoxStyle.OkOnly, "Warning")
                        mEC_Chk = False
                        Exit Sub
                    End If

                End With
            Next i
        Next j
    End Sub

    ''' <summary>
    ''' Returns True as soon as any row's Export BRDF times any wavelength weight Y exceeds 1,
    ''' scanning wavelength by wavelength; empty table or list gives False.
    ''' </summary>
    Public Function Chk_WeightedBRDF_ExceedOne_BSDFtable() As Boolean
        Dim tmp As Double
        For iWv = 0 To UBound(gWvList)
            For ii = 0 To Me.DGV_Table.RowCount - 1
                With Me.DGV_Table
                    tmp = CDbl(.Rows.Item(ii).Cells("Export BRDF").Value) * gWvList(iWv).Y
                    If tmp > 1 Then Return True
                End With
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Scales each selected cell of the table by the Scale/Setting value, as in Dialog_SaveFile_ABg.
    ''' </summary>
    Private Sub btn_Scale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Scale.Click
        Try
            With DGV_Table
                ' Without a selection the loop below would do nothing, so the user is told
                ' instead.
                If .GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                    MsgBox("No selected item!", MsgBoxStyle.OkOnly, "Warning")
                    Exit Sub
                End If
                For Each cell As DataGridViewCell In .SelectedCells
                    ' The result is stored as text with at most six decimals, e.g. scale 2 on 0.3
                    ' gives "0.6" and 1/3 gives "0.333333"; later checks read it back through
                    ' CDbl.
                    cell.Value = Format(CDbl(txt_ScaleSet.Text) * CDbl(cell.Value), "0.######")
                Next
            End With
        Catch ex As Exception
            ' A non-numeric scale value or cell makes CDbl throw; cells already processed before
            ' the failing one keep their new values.
            MsgBox("Action Forbidden! Please Check the Scale/Set Value !", MsgBoxStyle.OkOnly, "Warning")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the Scale/Setting value into each selected cell of the table.
    ''' </summary>
    Private Sub btn_SetTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetTo.Click
        Try
            With DGV_Table
                If .GetCellCount(DataGridViewElementStates.Selected) = 0 Then
                    MsgBox("No selected item!", MsgBoxStyle.OkOnly, "Warning")
                    Exit Sub
                End If
                For Each cell As DataGridViewCell In .SelectedCells
                    ' Each selected cell gets the same text value rounded to six decimals,
                    ' whichever column it sits in, so the range and energy checks must be run
                    ' again before saving.
                    cell.Value = Format(CDbl(txt_ScaleSet.Text), "0.######")
                Next
            End With
        Catch ex As Exception
            ' Reached when the Scale/Set text cannot be converted to a number; no cell is changed
            ' in that case because the conversion fails on the first cell.
            MsgBox("Action Forbidden! Please Check the Scale/Set Value !", MsgBoxStyle.OkOnly, "Warning")
        End Try
    End Sub

End Class
