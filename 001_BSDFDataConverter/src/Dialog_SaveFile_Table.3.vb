' Exports the grid of per-angle surface data to a tab-separated surface property file, and keeps
' the grid's energy fractions consistent while the user edits them. The file has a fixed header,
' then a coating table with one row per grid row, then a scatter table from the rebuilt sphere
' data in gData_Drawn, then a closing marker. DGV_Table is the shared state. SolveForCalculation
' fills one chosen column so each row's five fractions sum to 1, then recolours the grid through
' DataValueCheck, which also sets mDataRangeChk. mIsBRDF_Flag decides whether reflected or
' transmitted scatter is exported or editable, and mAniso_Flag chooses the coating code and the
' grid layout, which the load and option events rebuild through UpdateDataGridView_Table.
Partial Public Class Dialog_SaveFile_Table
    Inherits System.Windows.Forms.Form


    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub ExportSurfacePropertyFile_BSDFtable(ByVal fName As String, ByVal CatalogName As String, ByVal PropertyName As String)

        ' Passing False overwrites any existing file instead of appending, and ASCII encoding
        ' writes any non-ASCII character in names or cell text as '?'.
        Dim writer As New System.IO.StreamWriter(fName, False, System.Text.Encoding.ASCII)

        ' Fixed header block; the timestamp uses the current culture's date format.
        writer.WriteLine("SollaTor Surface Property Data")
        writer.WriteLine("File Name" & vbTab & "C:\Program Files\Lambda Research Corporation\SollaTor\SollaTor.mdb")
        writer.WriteLine("SollaTor Release: 5 0 3")
        writer.WriteLine("Database Version: 3 3 0")
        writer.WriteLine("Data generated at " & Now.ToString())


        writer.WriteLine("")
        writer.WriteLine("Name" & vbTab & PropertyName)
        writer.WriteLine("Catalog" & vbTab & CatalogName)
        writer.WriteLine("Description" & vbTab)
        ' The coating code depends only on mAniso_Flag: 4 for the anisotropic layout, 1 otherwise.
        ' The scatter, interaction, polarization and user-data codes below are constants.
        If mAniso_Flag Then
            writer.WriteLine("Coating    4")
        Else
            writer.WriteLine("Coating    1")
        End If
        writer.WriteLine("Scatter    5")
        writer.WriteLine("Interaction    0")
        writer.WriteLine("Polarization   0")
        writer.WriteLine("User_Data  1")
        writer.WriteLine("Solve" & vbTab & "NONE")

        writer.WriteLine("")
        ' Twenty-two tab-separated columns; each data line written in the next loop must keep
        ' exactly this count and order.
        writer.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab & "Abso_S" & vbTab & "Abso_P" & vbTab & "Refl_S" & vbTab & "Refl_P" & vbTab & "Tran_S" & vbTab & "Tran_P" & vbTab & "PhaseRefl" & vbTab & "PhaseTran" & vbTab & "BRDF_A" & vbTab & "BRDF_B" & vbTab & "BRDF_By" & vbTab & "BRDF_g" & vbTab & "BRDF_gy" & vbTab & "BTDF_A" & vbTab & "BTDF_B" & vbTab & "BTDF_By" & vbTab & "BTDF_g" & vbTab & "BTDF_gy")


        Dim rr As Integer

        ' One coating line per grid row, in grid order, so these lines line up with the scatter
        ' blocks written later.
        For rr = 0 To (DGV_Table.RowCount - 1)

            With Me.DGV_Table

                ' Temperature is always written as 300. Absorptance, specular reflectance and
                ' specular transmittance each fill both the S and P columns with the same value,
                ' and the twelve phase and analytic scatter columns are written as zeros.
                writer.WriteLine("300" & vbTab & _
                                  .Rows(rr).Cells("Wavelength").Value & vbTab & _
                                  .Rows(rr).Cells("Incident Angle").Value & vbTab & _
                                  .Rows(rr).Cells("Azimuth Angle").Value & vbTab & _
                                 .Rows(rr).Cells("Absorptance").Value & vbTab & _
                                 .Rows(rr).Cells("Absorptance").Value & vbTab & _
                                 .Rows(rr).Cells("Specular Refl.").Value & vbTab & _
                                 .Rows(rr).Cells("Specular Refl.").Value & vbTab & _
                                 .Rows(rr).Cells("Specular Trans.").Value & vbTab & _
                                .Rows(rr).Cells("Specular Trans.").Value & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0 & vbTab & _
                                0)

            End With
        Next

        ' Marker line, then a header for the tabulated scatter section that follows the coating
        ' table.
        writer.WriteLine("Table_BSDF_Data")
        writer.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab & "ScatterBeta" & vbTab & "ScatterAzimuth" & vbTab & "BRDF" & vbTab & "BTDF")

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' Each grid row writes one block covering every beta sample times every azimuth sample of
        ' its sphere entry, except the skipped azimuths.
        For i = 0 To (DGV_Table.RowCount - 1)

            With gData_Drawn

                ' The grid's Incident Angle and Azimuth Angle cell values are used directly as the
                ' two indices into SphereData, so they must convert to valid indices of that
                ' array.
                For j = 0 To UBound(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisBeta, 1)

                    For k = 0 To UBound(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisAzi, 1)


                        ' Azimuth samples at 360 or more are skipped, so each block only holds
                        ' azimuths below one full turn.
                        If .SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisAzi(k) >= 360 Then
                            Continue For
                        End If

                        ' In BRDF mode the BRDF column carries the data and BTDF is 0. Each table
                        ' sample is multiplied by Export BRDF / Integrated BRDF for that row: a
                        ' sample of 0.2 with Export 0.3 and Integrated 0.6 is written as 0.1. With
                        ' Integrated equal to 0, Double division gives Infinity or NaN instead of
                        ' throwing.
                        If mIsBRDF_Flag Then
                            writer.WriteLine("300" & vbTab & _
                             DGV_Table.Rows(i).Cells("Wavelength").Value & vbTab & _
                             DGV_Table.Item("Incident Angle", i).Value & vbTab & _
                             DGV_Table.Item("Azimuth Angle", i).Value & vbTab & _
                             Format(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisBeta(j), "0.######") & vbTab & _
                             Format(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisAzi(k), "0.######") & vbTab & _
                             Format((.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.BSDFTable(j, k)) * CDbl(DGV_Table.Item("Export BRDF", i).Value) / CDbl(DGV_Table.Item("Integrated BRDF", i).Value), "0.######") & vbTab & _
                             0)

                        Else

                            ' Same as above for transmission: the BRDF column is 0, and BTDF holds
                            ' the sample scaled by Export BTDF / Integrated BTDF, rounded by the
                            ' format to at most six decimals.
                            writer.WriteLine("300" & vbTab & _
                           DGV_Table.Rows(i).Cells("Wavelength").Value & vbTab & _
                           DGV_Table.Item("Incident Angle", i).Value & vbTab & DGV_Table.Item("Azimuth Angle", i).Value & vbTab & _
                           Format(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisBeta(j), "0.######") & vbTab & _
                           Format(.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.AxisAzi(k), "0.######") & vbTab & _
                           0 & vbTab & _
                           Format((.SphereData(DGV_Table.Item("Incident Angle", i).Value, DGV_Table.Item("Azimuth Angle", i).Value).Candela_Rebuild.BSDFTable(j, k)) * CDbl(DGV_Table.Item("Export BTDF", i).Value) / CDbl(DGV_Table.Item("Integrated BTDF", i).Value), "0.######"))
                        End If

                    Next
                Next
            End With
        Next

        ' Closing marker; Close also releases the file handle.
        writer.WriteLine("SAVE-DATA")
        writer.Flush()
        writer.Close()

    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub DataValueCheck()

        ' Starts as valid; any out-of-range cell in any row clears the flag, and the loop still
        ' colours every cell instead of stopping at the first failure.
        mDataRangeChk = True

        Dim i As Integer

        For i = 0 To (DGV_Table.RowCount - 1)

            With DGV_Table
                ' Each fraction must lie in 0..1 inclusive. Red marks a violation, and a valid
                ' value turns the cell back to white, so old red marks clear after a correction.
                If (.Rows(i).Cells("Absorptance").Value > 1) Or (.Rows(i).Cells("Absorptance").Value < 0) Then
                    .Rows(i).Cells("Absorptance").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Absorptance").Style.BackColor = Color.White
                End If
                If (.Rows(i).Cells("Specular Refl.").Value > 1) Or (.Rows(i).Cells("Specular Refl.").Value < 0) Then
                    .Rows(i).Cells("Specular Refl.").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Specular Refl.").Style.BackColor = Color.White
                End If
                If (.Rows(i).Cells("Specular Trans.").Value > 1) Or (.Rows(i).Cells("Specular Trans.").Value < 0) Then
                    .Rows(i).Cells("Specular Trans.").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Specular Trans.").Style.BackColor = Color.White
                End If
                ' A valid Export BRDF cell is white in BRDF mode and light gray in BTDF mode. The
                ' Export BTDF block below uses the reverse colours, so gray marks the export
                ' column not used by the current mode.
                If (.Rows(i).Cells("Export BRDF").Value > 1) Or (.Rows(i).Cells("Export BRDF").Value < 0) Then
                    .Rows(i).Cells("Export BRDF").Style.BackColor = Color.Red
                    mDataRangeChk = False
                ElseIf mIsBRDF_Flag Then
                    .Rows(i).Cells("Export BRDF").Style.BackColor = Color.White
                Else
                    .Rows(i).Cells("Export BRDF").Style.BackColor = Color.LightGray
                End If
                If (.Rows(i).Cells("Export BTDF").Value > 1) Or (.Rows(i).Cells("Export BTDF").Value < 0) Then
                    .Rows(i).Cells("Export BTDF").Style.BackColor = Color.Red
                    mDataRangeChk = False
                ElseIf mIsBRDF_Flag Then
                    .Rows(i).Cells("Export BTDF").Style.BackColor = Color.LightGray
                Else
                    .Rows(i).Cells("Export BTDF").Style.BackColor = Color.White
                End If
            End With
        Next


    End Sub
    
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub SolveForCalculation()

        ' Index 0 leaves the grid untouched. Indices 1 to 5 solve Absorptance, Specular Refl.,
        ' Specular Trans., Export BRDF and Export BTDF as 1 minus the other four columns.
        Select Case ComboBox_SolveFor.SelectedIndex
            Case 0 'NONE

            Case 1 'Abso
                Dim i As Integer
                For i = 0 To (DGV_Table.RowCount - 1)

                    ' If the other four already sum above 1, the solved value would be negative.
                    ' The message names the first such row and Exit Sub stops the whole solve:
                    ' earlier rows stay updated, later rows are left alone, and the final
                    ' DataValueCheck is skipped.
                    If (CDbl(DGV_Table.Rows(i).Cells("Specular Refl.").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Trans.").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BRDF").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BTDF").Value)) > 1 Then
                        MsgBox("Unable to solve for Absorptance because the sum is greater than 1.0 at the following data entry: Incident Angle = " & DGV_Table.Rows(i).Cells("Incident Angle").Value & " Azimuth Angle = " & DGV_Table.Rows(i).Cells("Azimuth Angle").Value, , "Warning")
                        Exit Sub
                    Else
                        ' Example: Refl 0.5, Trans 0.3, BRDF 0.1 and BTDF 0 give Absorptance 0.1.
                        ' Format stores the result as text rounded to at most six decimals.
                        DGV_Table.Rows(i).Cells("Absorptance").Value = Format(1 - DGV_Table.Rows(i).Cells("Specular Refl.").Value - DGV_Table.Rows(i).Cells("Specular Trans.").Value - DGV_Table.Rows(i).Cells("Export BRDF").Value - DGV_Table.Rows(i).Cells("Export BTDF").Value, "0.######")
                    End If

                Next

            Case 2 'Refl
                Dim i As Integer
                For i = 0 To (DGV_Table.RowCount - 1)

                    If (CDbl(DGV_Table.Rows(i).Cells("Absorptance").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Trans.").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BRDF").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BTDF").Value)) > 1 Then
                        MsgBox("Unable to solve for Specular Refl. because the sum is greater than 1.0 at the following data entry: Incident Angle = " & DGV_Table.Rows(i).Cells("Incident Angle").Value & " Azimuth Angle = " & DGV_Table.Rows(i).Cells("Azimuth Angle").Value, _
                               , "Warning")
                        Exit Sub
                    Else
                        DGV_Table.Rows(i).Cells("Specular Refl.").Value = Format(1 - DGV_Table.Rows(i).Cells("Absorptance").Value - DGV_Table.Rows(i).Cells("Specular Trans.").Value - DGV_Table.Rows(i).Cells("Export BRDF").Value - DGV_Table.Rows(i).Cells("Export BTDF").Value, "0.######")
                    End If

                Next
            Case 3 'Tran
                Dim i As Integer
                For i = 0 To (DGV_Table.RowCount - 1)

                    If (CDbl(DGV_Table.Rows(i).Cells("Absorptance").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Refl.").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BRDF").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BTDF").Value)) > 1 Then
                        MsgBox("Unable to solve for Specular Trans. because the sum is greater than 1.0 at the following data entry: Incident Angle = " & DGV_Table.Rows(i).Cells("Incident Angle").Value & " Azimuth Angle = " & DGV_Table.Rows(i).Cells("Azimuth Angle").Value, _
                               , "Warning")
                        Exit Sub
                    Else
                        DGV_Table.Rows(i).Cells("Specular Trans.").Value = Format(1 - DGV_Table.Rows(i).Cells("Absorptance").Value - DGV_Table.Rows(i).Cells("Specular Refl.").Value - DGV_Table.Rows(i).Cells("Export BRDF").Value - DGV_Table.Rows(i).Cells("Export BTDF").Value, "0.######")
                    End If

                Next

            ' Solving for Export BRDF is only allowed in BRDF mode, where that column is the one
            ' exported; otherwise no row changes and only the warning is shown.
            Case 4 'SCT-beta
                Dim i As Integer
                If mIsBRDF_Flag Then
                    For i = 0 To (DGV_Table.RowCount - 1)

                        If (CDbl(DGV_Table.Rows(i).Cells("Absorptance").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Refl.").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Trans.").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BTDF").Value)) > 1 Then
                            MsgBox("Unable to solve for Export BRDF because the sum is greater than 1.0 at the following data entry: Incident Angle = " & DGV_Table.Rows(i).Cells("Incident Angle").Value & " Azimuth Angle = " & DGV_Table.Rows(i).Cells("Azimuth Angle").Value, _
                                   , "Warning")
                            Exit Sub
                        Else
                            DGV_Table.Rows(i).Cells("Export BRDF").Value = Format(1 - DGV_Table.Rows(i).Cells("Absorptance").Value - DGV_Table.Rows(i).Cells("Specular Refl.").Value - DGV_Table.Rows(i).Cells("Specular Trans.").Value - DGV_Table.Rows(i).Cells("Export BTDF").Value, "0.######")
                        End If
                    Next
                Else
                    MsgBox("Action Forbidden! (Export Data type is BTDF)", , "Warning")
                End If

            ' Solving for Export BTDF is only allowed in BTDF mode, the reverse of the case above.
            Case 5 'SCT-gamma
                Dim i As Integer
                If mIsBRDF_Flag Then
                    MsgBox("Action Forbidden! (Export Data type is BRDF)", , "Warning")
                Else
                    For i = 0 To (DGV_Table.RowCount - 1)

                        If (CDbl(DGV_Table.Rows(i).Cells("Absorptance").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Refl.").Value) + CDbl(DGV_Table.Rows(i).Cells("Specular Trans.").Value) + CDbl(DGV_Table.Rows(i).Cells("Export BRDF").Value)) > 1 Then
                            MsgBox("Unable to solve for Export BTDF because the sum is greater than 1.0 at the following data entry: Incident Angle = " & DGV_Table.Rows(i).Cells("Incident Angle").Value & " Azimuth Angle = " & DGV_Table.Rows(i).Cells("Azimuth Angle").Value, _
                                   , "Warning")
                            Exit Sub
                        Else
                            DGV_Table.Rows(i).Cells("Export BTDF").Value = Format(1 - DGV_Table.Rows(i).Cells("Absorptance").Value - DGV_Table.Rows(i).Cells("Specular Refl.").Value - DGV_Table.Rows(i).Cells("Specular Trans.").Value - DGV_Table.Rows(i).Cells("Export BRDF").Value, "0.######")
                        End If
                    Next
                End If
        End Select

        ' Recolours the grid and refreshes mDataRangeChk after a solve that ran to the end,
        ' including case 0 and the refused cases.
        DataValueCheck()

    End Sub
    
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Function IncRayGroupCheck() As Boolean
        '2021-03-31 for two IncAngle_Group, whether the setting of numbers of AzimuthAngle is the same
        Dim tArray As Double()
        ' Compares the sorted azimuth sets of each pair of neighbouring incident angles. Equality
        ' carries from pair to pair, so passing every neighbour pair means all incident angles
        ' share one azimuth set. With zero or one incident angle the loop never runs and the
        ' result is True.
        tArray = gData_Drawn.GetIncAngle_INC()
        System.Array.Sort(tArray)

        Dim i As Integer
        For i = 0 To UBound(tArray, 1) - 1

            Dim mAzimuth1() As Double
            Dim mAzimuth2() As Double

            mAzimuth1 = gData_Drawn.GetAziAngle_INC(tArray(i))
            mAzimuth2 = gData_Drawn.GetAziAngle_INC(tArray(i + 1))

            ' Sorting both lists makes the comparison ignore the order in which azimuths were
            ' stored.
            System.Array.Sort(mAzimuth1)
            System.Array.Sort(mAzimuth2)

            If Me.EqualArrayCheck(mAzimuth1, mAzimuth2) = False Then
                Return (False)
            End If

        Next

        Return (True)

    End Function


    ''' <summary>
    ''' Arrays are equal only if they have the same length and every element matches exactly.
    ''' Doubles that differ only by rounding count as different, and two empty arrays count as
    ''' equal.
    ''' </summary>
    Private Function EqualArrayCheck(ByVal a1 As Double(), ByVal a2 As Double()) As Boolean

        If a1.Length <> a2.Length Then
            Return (False)
        End If

        Dim i As Integer

        For i = 0 To UBound(a1, 1)

            If a1(i) <> a2(i) Then
                Return (False)
            End If

        Next

        Return (True)

    End Function


    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    '/////////////////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub Button_SNum_Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_SNum_Apply.Click
 
        ' Rebuilds the grid with the current layout flag so new sampling settings take effect.
        UpdateDataGridView_Table(Me.mAniso_Flag, True)

    End Sub

    Private Sub RB_EqSpace_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_EqSpace.CheckedChanged
        ' CheckedChanged can fire while the form is still being set up; until mInitChk is set, no
        ' rebuild happens.
        If mInitChk = False Then
            Exit Sub
        End If

        UpdateDataGridView_Table(Me.mAniso_Flag, True)

    End Sub

    Private Sub RB_Intelligent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Intelligent.CheckedChanged
   
        ' CheckedChanged fires both when this button becomes checked and when it is unchecked, so
        ' each change of choice triggers a rebuild here.
        UpdateDataGridView_Table(Me.mAniso_Flag, True)

    End Sub

    Private Sub Dialog_SaveFile_Table_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' When gDialogSave_Table_Chk is set, loading skips the grid rebuild and the type label, so
        ' the grid keeps its existing contents.
        If gDialogSave_Table_Chk Then
            Exit Sub
        End If

        ' mAniso_Flag picks both the grid layout passed to the rebuild and the type text shown,
        ' and the coating code written on export follows the same flag.
        If mAniso_Flag = False Then
            UpdateDataGridView_Table(False, True)
            Me.TextBox_Type.Text = "Table"
        Else
            UpdateDataGridView_Table(True, True)
            Me.TextBox_Type.Text = "Anisotropic"
        End If


    End Sub

End Class
