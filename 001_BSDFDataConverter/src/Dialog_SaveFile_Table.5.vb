' Writes a tab-separated surface property file from the rows of DGV_Table, repeating the whole
' grid for each entry of the shared wavelength list GlobalVariables.gWvList. The file has four
' parts in order: a fixed header, one property line per wavelength and row, a Table_BSDF_Data
' section, and a closing SAVE-DATA line. The property lines give absorptance, reflectance and
' transmittance. The Table_BSDF_Data section has one line per scatter direction, taken from the
' shared GlobalVariables.gData_Drawn sphere data and scaled by the exported BRDF or BTDF fraction.
' SolveType chooses how the fractions are formed: 0 keeps the cell values and takes absorptance as
' the remainder, and 1 divides all five by their sum. When the first row's incident angle is not
' zero, both sections gain an extra block at incidence 0 built from that row, and the file is kept
' only if the method runs to its end.
Imports System.IO
Imports MathTool_dravilia
Imports D3DGraphChart_CS

Partial Public Class Dialog_SaveFile_Table
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes the file at fName and replaces any existing file. PropertyName and CatalogName go
    ''' only into the header. SolveFor sets the Solve header line and, with SolveType 0, which
    ''' quantity the extra normal-incidence line derives as a remainder. The grid is read by column
    ''' name, so each row needs Incident Angle, Azimuth Angle, Export BRDF, Export BTDF, Specular
    ''' Refl., Specular Trans. and Absorptance cells that convert to Double, plus the Integrated
    ''' BRDF or Integrated BTDF cell that matches mIsBRDF_Flag. On a failed check it shows a warning
    ''' and returns; the caller gets no status.
    ''' </summary>
    Private Sub ExportSurfacePropertyFile_BSDFtable_MultiWvL(ByVal fName As String, ByVal CatalogName As String, ByVal PropertyName As String, Optional ByVal SolveFor As GlobalVariables.SolveForCode = GlobalVariables.SolveForCode.None, Optional ByVal SolveType As Integer = 0)
        Dim i As Integer
        Dim j As Integer
        ' The _s trio holds the normalized fractions for the extra normal-incidence line under
        ' SolveType 1, and the _p trio those for row 0's own line under SolveType 1. Each value
        ' lands in both the S and the P column of its quantity.
        Dim tAbso_s As Double
        Dim tRefl_s As Double
        Dim tTran_s As Double
        Dim tAbso_p As Double
        Dim tRefl_p As Double
        Dim tTran_p As Double
        ' The _Solved values feed the extra normal-incidence line under SolveType 0. tBRDF_Solved
        ' and tBTDF_Solved are reused for row 0 under SolveType 1.
        Dim tRefl_s_Solved As Double
        Dim tTran_s_Solved As Double
        Dim k As Integer
        Dim l As Integer
        Dim tBRDF_Solved As Double
        Dim tBTDF_Solved As Double
        ' tBRDF_RAW and tBTDF_RAW carry the fractions that scale each scatter table in the BSDF
        ' section. tBRDF_RAW also serves as scratch for the extra line under SolveType 1.
        Dim tBRDF_RAW As Double
        Dim tBTDF_RAW As Double
        ' Row0 values belong to the first grid row under SolveType 0 and Row values to every later
        ' row. The Norm values serve rows after the first under SolveType 1.
        Dim tBRDF_Row0 As Double
        Dim tBTDF_Row0 As Double
        Dim tRefl_Row0 As Double
        Dim tTran_Row0 As Double
        Dim tAbso_Row0 As Double
        Dim tBRDF_Row As Double
        Dim tBTDF_Row As Double
        Dim tRefl_Row As Double
        Dim tTran_Row As Double
        Dim tAbso_Row As Double
        Dim tBRDF_Norm As Double
        Dim tBTDF_Norm As Double
        Dim tRefl_Norm As Double
        Dim tTran_Norm As Double
        Dim tAbso_Norm As Double
        ' i_z walks the AxisBeta entries and i_y the AxisAzi entries of one scatter table.
        Dim i_z As Integer
        Dim i_y As Integer
        ' tABB is the absorptance written in the extra normal-incidence line under SolveType 0. It
        ' is read from the cell or solved as the remainder, depending on SolveFor.
        Dim tABB As Double

        Dim tWriteLine As String = ""
        ' The writer is opened before the Try, so a failure to create the file throws straight to
        ' the caller with nothing to delete. ASCII encoding turns any non-ASCII character in
        ' fName, in the names or in culture-formatted text into a question mark.
        Dim tSW As New StreamWriter(fName, False, System.Text.Encoding.ASCII)
        ' Set to True only after SAVE-DATA is written and flushed; every early Return and every
        ' exception leaves it False. There is no Catch, so an exception such as a failed CDbl on
        ' an empty cell still reaches the caller once Finally has run.
        Dim tDone As Boolean = False
        Try
        ' Fixed header. The release and database strings are literals, and the timestamp uses the
        ' current culture's format, without the comma replacement that the data lines get.
        tSW.WriteLine("SollaTor Surface Property Data")
        tSW.WriteLine("File Name" & vbTab & fName)
        tSW.WriteLine("SollaTor Release: 7 0 0")
        tSW.WriteLine("Database Version: 3 3 0")
        tSW.WriteLine("Data generated at " & Now.ToString)
        tSW.WriteLine("")
        tSW.WriteLine("Name" & vbTab & PropertyName)
        tSW.WriteLine("Catalog" & vbTab & CatalogName)
        tSW.WriteLine("Description" & vbTab)
        ' The Coating value depends only on mAniso_Flag: 4 when it is set, 1 otherwise.
        If Me.mAniso_Flag Then
            tSW.WriteLine("Coating    4")
        Else
            tSW.WriteLine("Coating    1")
        End If
        ' Scatter, Interaction, Polarization and User_Data are written as fixed values whatever
        ' the grid holds.
        tSW.WriteLine("Scatter    5")
        tSW.WriteLine("Interaction    0")
        tSW.WriteLine("Polarization   0")
        tSW.WriteLine("User_Data  1")
        ' Maps SolveFor to the keyword on the Solve line. This line only labels the file; the
        ' solving itself happens in the SolveType 0 extra line below.
        Select Case SolveFor
            Case GlobalVariables.SolveForCode.None : tSW.WriteLine("Solve" & vbTab & "<None>")
            Case GlobalVariables.SolveForCode.ABSO : tSW.WriteLine("Solve" & vbTab & "ABSORP")
            Case GlobalVariables.SolveForCode.REFL : tSW.WriteLine("Solve" & vbTab & "SPECREFL")
            Case GlobalVariables.SolveForCode.TRAN : tSW.WriteLine("Solve" & vbTab & "SPECTRANS")
            Case GlobalVariables.SolveForCode.BRDF : tSW.WriteLine("Solve" & vbTab & "BRDF")
            Case GlobalVariables.SolveForCode.BTDF : tSW.WriteLine("Solve" & vbTab & "BTDF")
        End Select
        tSW.WriteLine("")

        ' Column header for the property lines: 22 tab-separated fields. Every property line below
        ' fills them in this order, with each S/P pair given the same value and the twelve phase
        ' and BRDF/BTDF parameter columns set to 0, after the fixed value 300 in the Temperature
        ' column.
        tSW.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab & "Abso_S" & vbTab & "Abso_P" & vbTab & "Refl_S" & vbTab & "Refl_P" & vbTab & "Tran_S" & vbTab & "Tran_P" & vbTab & "PhaseRefl" & vbTab & "PhaseTran" & vbTab & "BRDF_A" & vbTab & "BRDF_B" & vbTab & "BRDF_By" & vbTab & "BRDF_g" & vbTab & "BRDF_gy" & vbTab & "BTDF_A" & vbTab & "BTDF_B" & vbTab & "BTDF_By" & vbTab & "BTDF_g" & vbTab & "BTDF_gy")
        tWriteLine = ""
        ' SolveType 0 keeps the grid values. Any SolveType other than 0 or 1 writes the column
        ' header above but no property lines.
        If SolveType = 0 Then
            ' The outer loop runs over wavelengths and the inner loop over grid rows, so the file
            ' lists every row for the first wavelength before moving to the next. The BSDF section
            ' uses the same order.
            For i = 0 To UBound(GlobalVariables.gWvList) Step 1
                For j = 0 To DGV_Table.RowCount - 1 Step 1
                    ' Row 0 is handled apart only to allow the extra normal-incidence line. Its
                    ' own line is then written exactly like those of later rows.
                    If j = 0 Then
                        ' A first-row angle whose absolute value is above 0.001 counts as
                        ' non-zero: 0.0005 writes no extra line, while 10 does. Only row 0 is
                        ' tested, so later rows never trigger an extra line.
                        If Math.Abs(CDbl(DGV_Table.Rows(j).Cells("Incident Angle").Value)) > 0.001 Then
                            With DGV_Table
                                ' Each case reads four of the five fractions from the grid and
                                ' solves the one that SolveFor names as 1 minus the other four. It
                                ' cancels the export if the result is negative. With None, all
                                ' five come from the cells, absorptance included. The messages
                                ' always report incident angle 0, the angle of the line being
                                ' built.
                                Select Case SolveFor
                                    Case GlobalVariables.SolveForCode.None
                                        ' The Export BRDF cell is multiplied by the wavelength
                                        ' entry's Y value, so the BRDF fraction varies with
                                        ' wavelength while the other cells stay the same for every
                                        ' wavelength. For example, Export BRDF 0.4 with Y 0.5
                                        ' gives 0.2.
                                        tBRDF_Solved = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                                        tBTDF_Solved = .Rows(j).Cells("Export BTDF").Value
                                        tRefl_s_Solved = .Rows(j).Cells("Specular Refl.").Value
                                        tTran_s_Solved = .Rows(j).Cells("Specular Trans.").Value
                                        tABB = .Rows(j).Cells("Absorptance").Value
                                    Case GlobalVariables.SolveForCode.ABSO
                                        tBRDF_Solved = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                                        tBTDF_Solved = .Rows(j).Cells("Export BTDF").Value
                                        tRefl_s_Solved = .Rows(j).Cells("Specular Refl.").Value
                                        tTran_s_Solved = .Rows(j).Cells("Specular Trans.").Value
                                        ' Example: BRDF 0.2, BTDF 0.1, reflectance 0.3 and
                                        ' transmittance 0.1 give absorptance 1 - 0.7 = 0.3. If the
                                        ' four sum to 1.05, the result is -0.05 and the export
                                        ' stops.
                                        tABB = 1 - tBRDF_Solved - tBTDF_Solved - tRefl_s_Solved - tTran_s_Solved
                                        If tABB < 0 Then
                                            MsgBox("Action canceled! Negative Solved Absorptance!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: 0)", , "Warning")
                                            Return
                                        End If
                                    Case GlobalVariables.SolveForCode.REFL
                                        tBRDF_Solved = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                                        tBTDF_Solved = .Rows(j).Cells("Export BTDF").Value
                                        tTran_s_Solved = .Rows(j).Cells("Specular Trans.").Value
                                        tABB = .Rows(j).Cells("Absorptance").Value
                                        ' Here absorptance comes from the Absorptance cell and
                                        ' reflectance is the remainder. The TRAN, BRDF and BTDF
                                        ' cases follow the same pattern with a different unknown.
                                        tRefl_s_Solved = 1 - tBRDF_Solved - tBTDF_Solved - tTran_s_Solved - tABB
                                        If tRefl_s_Solved < 0 Then
                                            MsgBox("Action canceled! Negative Solved Reflectance!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: 0)", , "Warning")
                                            Return
                                        End If
                                    Case GlobalVariables.SolveForCode.TRAN
                                        tBRDF_Solved = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                                        tBTDF_Solved = .Rows(j).Cells("Export BTDF").Value
                                        tRefl_s_Solved = .Rows(j).Cells("Specular Refl.").Value
                                        tABB = .Rows(j).Cells("Absorptance").Value
                                        tTran_s_Solved = 1 - tBRDF_Solved - tBTDF_Solved - tRefl_s_Solved - tABB
                                        If tTran_s_Solved < 0 Then
                                            MsgBox("Action canceled! Negative Solved Transmittance!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: 0)", , "Warning")
                                            Return
                                        End If
                                    Case GlobalVariables.SolveForCode.BRDF
                                        tBTDF_Solved = .Rows(j).Cells("Export BTDF").Value
                                        tRefl_s_Solved = .Rows(j).Cells("Specular Refl.").Value
                                        tTran_s_Solved = .Rows(j).Cells("Specular Trans.").Value
                                        tABB = .Rows(j).Cells("Absorptance").Value
                                        ' The solved BRDF is not multiplied by Y because it is the
                                        ' remainder, not a cell value. With BTDF 0.1, reflectance
                                        ' 0.3, transmittance 0.1 and absorptance 0.2, it comes to
                                        ' 0.3.
                                        tBRDF_Solved = 1 - tBTDF_Solved - tRefl_s_Solved - tTran_s_Solved - tABB
                                        If tBRDF_Solved < 0 Then
                                            MsgBox("Action canceled! Negative Solved integrated BRDF!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: 0)", , "Warning")
                                            Return
                                        End If
                                    Case GlobalVariables.SolveForCode.BTDF
                                        tBRDF_Solved = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                                        tRefl_s_Solved = .Rows(j).Cells("Specular Refl.").Value
                                        tTran_s_Solved = .Rows(j).Cells("Specular Trans.").Value
                                        tABB = .Rows(j).Cells("Absorptance").Value
                                        tBTDF_Solved = 1 - tBRDF_Solved - tTran_s_Solved - tRefl_s_Solved - tABB
                                        If tBTDF_Solved < 0 Then
                                            MsgBox("Action canceled! Negative Solved integrated BTDF!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: 0)", , "Warning")
                                            Return
                                        End If
                                End Select
                                ' Writes the extra line at incident angle 0 and azimuth 0 with the
                                ' first row's fractions, so the property table starts at normal
                                ' incidence even when the grid does not. The row's own line
                                ' follows it.
                                tWriteLine = "300" & vbTab _
                                    & Format(GlobalVariables.gWvList(i).X, "0.######") & vbTab _
                                    & "0" & vbTab _
                                    & "0" & vbTab _
                                    & tABB.ToString & vbTab _
                                    & tABB.ToString & vbTab _
                               & tRefl_s_Solved.ToString & vbTab _
                                & tRefl_s_Solved.ToString & vbTab _
                               & tTran_s_Solved.ToString & vbTab _
                                & tTran_s_Solved.ToString & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0"
                                ' Double.ToString and the & operator use the current culture, so
                                ' in a culture with a comma decimal separator a value appears as
                                ' 0,25. With USformatchk False, every comma in the line is
                                ' replaced by a period.
                                If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                tSW.WriteLine(tWriteLine)
                            End With
                        End If
                        ' Regular rows always take absorptance as whatever remains of 1, whatever
                        ' SolveFor says. Only the extra normal-incidence line above follows
                        ' SolveFor. A negative remainder ends the export at that row, and the
                        ' partial file is deleted.
                        With DGV_Table
                            ' Row 0's own line is computed from the cells again, apart from the
                            ' extra line. Under SolveFor REFL, TRAN, BRDF or BTDF the two lines
                            ' can therefore carry different fractions.
                            tBRDF_Row0 = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                            tBTDF_Row0 = .Rows(j).Cells("Export BTDF").Value
                            tRefl_Row0 = .Rows(j).Cells("Specular Refl.").Value
                            tTran_Row0 = .Rows(j).Cells("Specular Trans.").Value
                            ' Example: scaled BRDF 0.2, BTDF 0.1, reflectance 0.3 and
                            ' transmittance 0.1 leave 0.3 for both absorptance columns. The
                            ' Absorptance cell plays no part here.
                            tAbso_Row0 = 1 - tBRDF_Row0 - tBTDF_Row0 - tRefl_Row0 - tTran_Row0
                            If tAbso_Row0 < 0 Then
                                MsgBox("Action Forbidden! Negative Solved Absorptance!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: " & .Rows(j).Cells("Incident Angle").Value & ")", , "Warning") : Return
                            End If
                            ' The incident and azimuth angles are concatenated straight from the
                            ' cells without a format. The wavelength, by contrast, is limited to
                            ' six decimals by the 0.###### pattern.
                            tWriteLine = "300" & vbTab & Format(GlobalVariables.gWvList(i).X, "0.######") & vbTab & .Rows(j).Cells("Incident Angle").Value & vbTab & .Rows(j).Cells("Azimuth Angle").Value & vbTab & tAbso_Row0 & vbTab & tAbso_Row0 & vbTab & tRefl_Row0 & vbTab & tRefl_Row0 & vbTab & tTran_Row0 & vbTab & tTran_Row0 & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0"
                            If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                            tSW.WriteLine(tWriteLine)
                        End With
                    Else
                        With DGV_Table
                            ' Rows after the first repeat row 0's calculation with their own
                            ' variables; nothing carries over from one row to the next.
                            tBRDF_Row = CDbl(.Rows(j).Cells("Export BRDF").Value) * GlobalVariables.gWvList(i).Y
                            tBTDF_Row = .Rows(j).Cells("Export BTDF").Value
                            tRefl_Row = .Rows(j).Cells("Specular Refl.").Value
                            tTran_Row = .Rows(j).Cells("Specular Trans.").Value
                            tAbso_Row = 1 - tBRDF_Row - tBTDF_Row - tRefl_Row - tTran_Row
                            If tAbso_Row < 0 Then
                                MsgBox("Action Forbidden! Negative Solved Absorptance!" & vbCrLf & "(wavelength: " & Format(GlobalVariables.gWvList(i).X, "0.######") & ", incident angle: " & .Rows(j).Cells("Incident Angle").Value & ")", , "Warning") : Return
                            End If
                            tWriteLine = "300" & vbTab & Format(GlobalVariables.gWvList(i).X, "0.######") & vbTab & .Rows(j).Cells("Incident Angle").Value & vbTab & .Rows(j).Cells("Azimuth Angle").Value & vbTab & tAbso_Row & vbTab & tAbso_Row & vbTab & tRefl_Row & vbTab & tRefl_Row & vbTab & tTran_Row & vbTab & tTran_Row & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0"
                            If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                            tSW.WriteLine(tWriteLine)
                        End With
                    End If
                Next j
            Next i
        ElseIf SolveType = 1 Then
            ' SolveType 1 rescales each row so that scaled BRDF, absorptance, reflectance,
            ' transmittance and BTDF sum to 1 and keep their proportions. This branch has no
            ' negative-value check and never cancels the export.
            For k = 0 To UBound(GlobalVariables.gWvList) Step 1
                For l = 0 To DGV_Table.RowCount - 1 Step 1
                    If l = 0 Then
                        ' Same first-row test as under SolveType 0.
                        If Math.Abs(CDbl(DGV_Table.Rows(l).Cells("Incident Angle").Value)) > 0.001 Then
                            With DGV_Table
                                tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                                ' When the absorptance, reflectance, transmittance and BTDF cells
                                ' sum to exactly 0, the whole row goes to BRDF: BRDF becomes 1 and
                                ' the rest 0, even if the scaled BRDF itself is 0. This branch
                                ' also covers the row where every value, scaled BRDF included, is
                                ' 0.
                                If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                    tBTDF_RAW = 0
                                    tAbso_s = 0
                                    tRefl_s = 0
                                    tTran_s = 0
                                    tBRDF_RAW = 1
                                Else
                                    ' Each fraction is its cell divided by the sum of all five.
                                    ' Example: scaled BRDF 0.4, absorptance 0.4, reflectance 0.6,
                                    ' transmittance 0.2 and BTDF 0.4 sum to 2.0 and give 0.2, 0.2,
                                    ' 0.3, 0.1 and 0.2.
                                    tBTDF_RAW = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                    tRefl_s = 1 * CDbl(.Rows(l).Cells("Specular Refl.").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                    tTran_s = 1 * CDbl(.Rows(l).Cells("Specular Trans.").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                    tAbso_s = 1 * CDbl(.Rows(l).Cells("Absorptance").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                    ' The BRDF is normalized last because the denominators above
                                    ' read tBRDF_RAW. Overwriting it first would change the sum
                                    ' used for the other four.
                                    tBRDF_RAW = 1 * tBRDF_RAW / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                End If
                                ' The extra normal-incidence line is built from row 0's normalized
                                ' fractions. Only absorptance, reflectance and transmittance
                                ' appear in it.
                                tWriteLine = "300" & vbTab _
                                    & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                    & "0" & vbTab _
                                    & "0" & vbTab _
                                    & tAbso_s & vbTab _
                                    & tAbso_s & vbTab _
                               & tRefl_s & vbTab _
                                & tRefl_s & vbTab _
                               & tTran_s & vbTab _
                                & tTran_s & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0" & vbTab _
                               & "0" & vbTab _
                                & "0"

                                If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                tSW.WriteLine(tWriteLine)
                            End With
                        End If
                        With DGV_Table
                            tBRDF_Solved = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            ' Row 0's own line under SolveType 1 repeats the normalization with
                            ' the _p variables and the same all-to-BRDF rule for a zero sum.
                            If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                tBTDF_Solved = 0
                                tAbso_p = 0
                                tRefl_p = 0
                                tTran_p = 0
                                tBRDF_Solved = 1
                            Else
                                tBTDF_Solved = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_Solved + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tRefl_p = 1 * CDbl(.Rows(l).Cells("Specular Refl.").Value) / (tBRDF_Solved + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tTran_p = 1 * CDbl(.Rows(l).Cells("Specular Trans.").Value) / (tBRDF_Solved + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tAbso_p = 1 * CDbl(.Rows(l).Cells("Absorptance").Value) / (tBRDF_Solved + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                ' Normalized last for the same reason: the shared denominator must
                                ' use the value read before this division.
                                tBRDF_Solved = 1 * tBRDF_Solved / (tBRDF_Solved + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                            End If
                            ' Property line for row 0 at its own incident and azimuth angles.
                            tWriteLine = "300" & vbTab _
                                & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                & .Rows(l).Cells("Incident Angle").Value & vbTab _
                                & .Rows(l).Cells("Azimuth Angle").Value & vbTab _
                                & tAbso_p & vbTab _
                                & tAbso_p & vbTab _
                       & tRefl_p & vbTab _
                       & tRefl_p & vbTab _
                       & tTran_p & vbTab _
                       & tTran_p & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0"
                            If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                            tSW.WriteLine(tWriteLine)
                        End With
                    Else
                        With DGV_Table
                            ' Later rows under SolveType 1 keep separate Norm variables, but the
                            ' formula and the zero-sum rule are identical to row 0's.
                            tBRDF_Norm = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                tBRDF_Norm = 1
                                tBTDF_Norm = 0
                                tRefl_Norm = 0
                                tTran_Norm = 0
                                tAbso_Norm = 0
                            Else
                                tBTDF_Norm = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_Norm + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tRefl_Norm = 1 * CDbl(.Rows(l).Cells("Specular Refl.").Value) / (tBRDF_Norm + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tTran_Norm = 1 * CDbl(.Rows(l).Cells("Specular Trans.").Value) / (tBRDF_Norm + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tAbso_Norm = 1 * CDbl(.Rows(l).Cells("Absorptance").Value) / (tBRDF_Norm + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tBRDF_Norm = 1 * tBRDF_Norm / (tBRDF_Norm + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                            End If
                            tWriteLine = "300" & vbTab _
                                & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                & .Rows(l).Cells("Incident Angle").Value & vbTab _
                                & .Rows(l).Cells("Azimuth Angle").Value & vbTab _
                                & tAbso_Norm & vbTab _
                                & tAbso_Norm & vbTab _
                       & tRefl_Norm & vbTab _
                       & tRefl_Norm & vbTab _
                       & tTran_Norm & vbTab _
                       & tTran_Norm & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0" & vbTab _
                       & "0"
                            If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                            tSW.WriteLine(tWriteLine)
                        End With
                    End If
                Next l
            Next k
        End If
        ' Second section: one line per scatter direction, per grid row, per wavelength, with eight
        ' fields. Only one of the BRDF and BTDF columns carries data.
        tSW.WriteLine("Table_BSDF_Data")
        tSW.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab & "ScatterBeta" & vbTab & "ScatterAzimuth" & vbTab & "BRDF" & vbTab & "BTDF")
        ' tCandela only borrows the shared GlobalVariables.gData_Drawn object. Setting it to
        ' Nothing later clears the local reference and leaves the global untouched.
        Dim tCandela As clsSurfaceScatterData
        ' Same wavelength-then-row order as the property section; k and l are reused from the
        ' SolveType 1 branch.
        For k = 0 To UBound(GlobalVariables.gWvList) Step 1
            For l = 0 To DGV_Table.RowCount - 1 Step 1
                If l = 0 Then
                    If Math.Abs(CDbl(DGV_Table.Rows(l).Cells("Incident Angle").Value)) > 0.001 Then
                        ' The extra block at incidence 0 reuses row 0's scatter table, looked up
                        ' by row 0's own incident and azimuth angles, but writes 0 and 0 into the
                        ' IncAngle and AziAngle fields.
                        tCandela = GlobalVariables.gData_Drawn
                        ' For SolveType 0 the BRDF gets the same wavelength scaling as the
                        ' property rows, and the BTDF is the Export BTDF cell. For SolveType 1 both
                        ' are the normalized fractions, computed as in the property section.
                        If SolveType = 0 Then
                            With DGV_Table
                                tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                                tBTDF_RAW = .Rows(l).Cells("Export BTDF").Value
                            End With
                        ElseIf SolveType = 1 Then
                            With DGV_Table
                                tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                                If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                    tBTDF_RAW = 0
                                    tBRDF_RAW = 1
                                Else
                                    tBTDF_RAW = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                    tBRDF_RAW = 1 * tBRDF_RAW / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                End If
                            End With
                        End If
                        ' The table is a grid of AxisBeta by AxisAzi, and BSDFTable is indexed in
                        ' that order, beta first. The SphereData lookup is repeated in each
                        ' expression, keyed by the row's Incident Angle and Azimuth Angle cell
                        ' values.
                        For i_z = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta) Step 1
                            For i_y = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi) Step 1
                                ' Azimuth entries of 360 or more are skipped. For example, an axis
                                ' of 0, 90, 180, 270, 360 yields lines for the first four only.
                                If tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y) < 360 Then
                                    ' mIsBRDF_Flag picks which column carries data: the BRDF
                                    ' column with BTDF 0 when it is set, otherwise the BTDF column
                                    ' with BRDF 0.
                                    If Me.mIsBRDF_Flag Then
                                        ' The table value is scaled by the exported BRDF fraction
                                        ' over the row's Integrated BRDF cell. For example, table
                                        ' value 0.8, tBRDF_RAW 0.2 and Integrated BRDF 0.4 give
                                        ' 0.4, rounded to six decimals by the format.
                                        tWriteLine = "300" & vbTab _
                                            & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & "0" & vbTab _
                                        & "0" & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBRDF_RAW / CDbl(DGV_Table.Item("Integrated BRDF", l).Value), "0.######") & vbTab _
                                        & "0"
                                        If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                        tSW.WriteLine(tWriteLine)
                                    Else
                                        ' Same scaling, using the BTDF fraction and the Integrated
                                        ' BTDF cell.
                                        tWriteLine = "300" & vbTab _
                                            & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & "0" & vbTab _
                                        & "0" & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                        & "0" & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBTDF_RAW / CDbl(DGV_Table.Item("Integrated BTDF", l).Value), "0.######")
                                        If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                        tSW.WriteLine(tWriteLine)

                                    End If
                                End If
                            Next i_y
                        Next i_z
                        tCandela = Nothing
                    End If
                    ' Row 0's own block recomputes both fractions, since the extra block above
                    ' runs only when the first angle is non-zero.
                    If SolveType = 0 Then
                        With DGV_Table
                            tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            tBTDF_RAW = .Rows(l).Cells("Export BTDF").Value
                        End With
                    ElseIf SolveType = 1 Then
                        With DGV_Table
                            tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                tBTDF_RAW = 0
                                tBRDF_RAW = 1
                            Else
                                tBTDF_RAW = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tBRDF_RAW = 1 * tBRDF_RAW / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                            End If
                        End With
                    End If
                    ' Row 0's regular block is written at the row's own angles, with the same
                    ' skip, flag choice and scaling as the extra block.
                    tCandela = GlobalVariables.gData_Drawn
                    For i_z = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta) Step 1
                        For i_y = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi) Step 1
                            If tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y) < 360 Then
                                If Me.mIsBRDF_Flag Then
                                    tWriteLine = "300" & vbTab _
                                        & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & DGV_Table.Item("Incident Angle", l).Value & vbTab _
                                        & DGV_Table.Item("Azimuth Angle", l).Value & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBRDF_RAW / CDbl(DGV_Table.Item("Integrated BRDF", l).Value), "0.######") & vbTab _
                                    & "0"
                                    If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                    tSW.WriteLine(tWriteLine)
                                Else
                                    tWriteLine = "300" & vbTab _
                                        & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & DGV_Table.Item("Incident Angle", l).Value & vbTab _
                                        & DGV_Table.Item("Azimuth Angle", l).Value & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                    & "0" & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBTDF_RAW / CDbl(DGV_Table.Item("Integrated BTDF", l).Value), "0.######")
                                    If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                    tSW.WriteLine(tWriteLine)
                                End If
                            End If
                        Next i_y
                    Next i_z
                    tCandela = Nothing
                Else
                    ' Rows after the first follow the same two steps as row 0's regular block.
                    ' First the fractions are computed for the SolveType, then the scaled table is
                    ' written at the row's angles.
                    If SolveType = 0 Then
                        With DGV_Table
                            tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            tBTDF_RAW = .Rows(l).Cells("Export BTDF").Value
                        End With
                    ElseIf SolveType = 1 Then
                        With DGV_Table
                            tBRDF_RAW = CDbl(.Rows(l).Cells("Export BRDF").Value) * GlobalVariables.gWvList(k).Y
                            If CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value) = 0 Then
                                tBTDF_RAW = 0
                                tBRDF_RAW = 1
                            Else
                                tBTDF_RAW = 1 * CDbl(.Rows(l).Cells("Export BTDF").Value) / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                                tBRDF_RAW = 1 * tBRDF_RAW / (tBRDF_RAW + CDbl(.Rows(l).Cells("Absorptance").Value) + CDbl(.Rows(l).Cells("Specular Refl.").Value) + CDbl(.Rows(l).Cells("Specular Trans.").Value) + CDbl(.Rows(l).Cells("Export BTDF").Value))
                            End If
                        End With
                    End If
                    ' tCandela is reassigned from the global for every row, so each row reads
                    ' whatever GlobalVariables.gData_Drawn refers to at that moment.
                    tCandela = GlobalVariables.gData_Drawn
                    For i_z = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta) Step 1
                        For i_y = 0 To UBound(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi) Step 1
                            If tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y) < 360 Then
                                If Me.mIsBRDF_Flag Then
                                    tWriteLine = "300" & vbTab _
                                        & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & DGV_Table.Item("Incident Angle", l).Value & vbTab _
                                        & DGV_Table.Item("Azimuth Angle", l).Value & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBRDF_RAW / CDbl(DGV_Table.Item("Integrated BRDF", l).Value), "0.######") & vbTab _
                                        & "0"
                                    If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                    tSW.WriteLine(tWriteLine)
                                Else
                                    tWriteLine = "300" & vbTab _
                                        & Format(GlobalVariables.gWvList(k).X, "0.######") & vbTab _
                                        & DGV_Table.Item("Incident Angle", l).Value & vbTab _
                                        & DGV_Table.Item("Azimuth Angle", l).Value & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisBeta(i_z), "0.######") & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.AxisAzi(i_y), "0.######") & vbTab _
                                    & "0" & vbTab _
                                        & Format(tCandela.SphereData(DGV_Table.Item("Incident Angle", l).Value, DGV_Table.Item("Azimuth Angle", l).Value).Candela_Rebuild.BSDFTable(i_z, i_y) * tBTDF_RAW / CDbl(DGV_Table.Item("Integrated BTDF", l).Value), "0.######")
                                    If GlobalVariables.USformatchk = False Then tWriteLine = Replace(tWriteLine, ",", ".")
                                    tSW.WriteLine(tWriteLine)
                                End If
                            End If
                        Next i_y
                    Next i_z
                    tCandela = Nothing
                End If
            Next l
        Next k
        ' SAVE-DATA closes the file content. It is reached only when both sections have finished
        ' without an early Return.
        tSW.WriteLine("SAVE-DATA")
        ' Flush comes before tDone is set, so a write failure here still counts as an incomplete
        ' file.
        tSW.Flush()
        tDone = True
        Finally
            ' An early exit leaves no partial file behind, so Export finds nothing to import.
            tSW.Close()
            ' Delete runs after Close, because the writer holds the file open until it is closed.
            If Not tDone Then File.Delete(fName)
        End Try
    End Sub

End Class
