' Shows the fitted A, B and g scatter parameters held in gData_Drawn as a grid with one row per
' incident and azimuth angle pair. The user edits absorptance, specular and exported integrated
' scatter until each row's five terms sum to one, and the grid is then written as a tab-separated
' surface property table. Load and the two mode check boxes rebuild the grid through
' UpdateDataGridView_ABg. Cell edits re-run the range check and rescale A. Each save button runs
' range, energy, normal-incidence and azimuth-grid checks before calling the multi-wavelength
' writer, sharing the grid cells, the module flags and the globals gData_Drawn, gWvList and
' USformatchk.
Imports System.Math
Public Class Dialog_SaveFile_ABg
    ''' <summary>
    ''' When True, the Load handler shows the azimuth column and labels the type Anisotropic, and
    ''' both writers emit Coating 4 instead of Coating 1. Nothing in this class assigns it, so it
    ''' keeps whatever value it was given before Load.
    ''' </summary>
    Public mAniso_Flag As Boolean = False
    ''' <summary>
    ''' Records which side, reflected or transmitted, holds the fitted data. UpdateDataGridView_ABg
    ''' sets it, and DataValueCheck uses it to paint the editable Export column white and the other
    ''' one light gray.
    ''' </summary>
    Public mIsBRDF_Flag As Boolean = False
    ''' <summary>
    ''' Result of the last DataValueCheck: False when any checked cell lies outside 0 to 1. The save
    ''' buttons read it immediately after calling DataValueCheck, so it only describes the grid at
    ''' that moment.
    ''' </summary>
    Public mDataRangeChk As Boolean = True
    ''' <summary>
    ''' Result of the last EnergyConservationChk. False means some row's five terms are more than
    ''' 0.001 away from 1.
    ''' </summary>
    Public mEC_Chk As Boolean = True
    ''' <summary>
    ''' The grid is filled only while the shared gDialogSave_ABg_Chk flag is False; Btn_Back sets
    ''' that flag to True when it hides the form. Filling always starts in reflected (BRDF) mode,
    ''' because IsBRDFflag is left at its default.
    ''' </summary>
    Private Sub Dialog_SaveFile_ABg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If gDialogSave_ABg_Chk = False Then
            If mAniso_Flag = False Then
                UpdateDataGridView_ABg()
                TextBox_Type.Text = "Table"
            Else
                UpdateDataGridView_ABg(True)
                TextBox_Type.Text = "Anisotropic"
            End If
        End If

    End Sub
    ''' <summary>
    ''' The two check boxes act as a pair: checking one clears the other, and the cleared box raises
    ''' its own CheckedChanged with Checked False, which does nothing. The grid is then rebuilt from
    ''' gData_Drawn with the fitted values on the chosen side, so any edits to the absorptance,
    ''' specular or export cells are discarded.
    ''' </summary>
    Private Sub CheckBox_BRDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_BRDF.CheckedChanged
        If CheckBox_BRDF.Checked = True Then
            CheckBox_BTDF.Checked = False
            mIsBRDF_Flag = True
            UpdateDataGridView_ABg(mAniso_Flag, True)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the BRDF handler: the fitted values move to the BTDF columns, and Export BTDF
    ''' becomes the editable export column.
    ''' </summary>
    Private Sub CheckBox_BTDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_BTDF.CheckedChanged
        If CheckBox_BTDF.Checked = True Then
            CheckBox_BRDF.Checked = False
            mIsBRDF_Flag = False
            UpdateDataGridView_ABg(mAniso_Flag, False)
        End If
    End Sub
    ''' <summary>
    ''' Runs for every committed cell change, including values written by this class's own code such
    ''' as the Solve For results and the Scale and Set buttons. This keeps the red out-of-range
    ''' marks current after every change.
    ''' </summary>
    Private Sub DGV_ABg_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_ABg.CellValueChanged
        Call DataValueCheck()
        ' Indices 7 and 12 are Export BRDF and Export BTDF in the order InitiateDataGridView_ABg
        ' adds the columns, so reordering those columns breaks this test. Only these two columns
        ' start the A rescale. The A values the rescale writes land in columns 8 and 13, which
        ' only re-run the range check and so do not loop.
        If e.ColumnIndex = 7 Or e.ColumnIndex = 12 Then
            Call CalculateBXDF_A_ForIntValue()

        End If
    End Sub
    ''' <summary>
    ''' Any new selection, including index 0, applies the chosen solve and then re-runs the range
    ''' check and the A rescale.
    ''' </summary>
    Private Sub ComboBox_SolveFor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_SolveFor.SelectedIndexChanged
        Call SolveForCalculation()
    End Sub
    ''' <summary>
    ''' Clears all rows and columns and rebuilds the sixteen columns in a fixed order; the
    ''' CellValueChanged handler depends on Export BRDF being index 7 and Export BTDF index 12.
    ''' Cells are addressed everywhere by the first Add argument, the column name, not by the header
    ''' text.
    ''' </summary>
    Public Sub InitiateDataGridView_ABg(Optional ByVal AnisotropicChk As Boolean = False, Optional ByVal IsBRDFflag As Boolean = True)
        With Me.DGV_ABg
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
            .Columns.Add("BRDF A", "BRDF A")
            .Columns.Add("BRDF B", "BRDF B")
            .Columns.Add("BRDF g", "BRDF g")
            .Columns.Add("Integrated BTDF", "Integrated BTDF")
            .Columns.Add("Export BTDF", "Export BTDF")
            .Columns.Add("BTDF A", "BTDF A")
            .Columns.Add("BTDF B", "BTDF B")
            .Columns.Add("BTDF g", "BTDF g")
            .Enabled = True
            ' Sorting is turned off because row order matters: rows stay grouped by ascending
            ' incident angle, and the save code treats row 0 as the smallest incident angle.
            .Columns("Incident Angle").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Azimuth Angle").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Absorptance").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Specular Refl.").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Specular Trans.").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Integrated BRDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Export BRDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BRDF A").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BRDF B").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BRDF g").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Integrated BTDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("Export BTDF").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BTDF A").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BTDF B").SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns("BTDF g").SortMode = DataGridViewColumnSortMode.NotSortable

            ' The angle columns identify a row, and the A, B, g and integrated columns come from
            ' the fit or from the rescale, so the user may not type in them. ReadOnly blocks only
            ' editing by the user, so code such as the rescale can still write these cells.
            .Columns("Wavelength").ReadOnly = True
            .Columns("Incident Angle").ReadOnly = True
            .Columns("Azimuth Angle").ReadOnly = True

            .Columns("BRDF A").ReadOnly = True
            .Columns("BRDF B").ReadOnly = True
            .Columns("BRDF g").ReadOnly = True
            .Columns("Integrated BRDF").ReadOnly = True

            .Columns("BTDF A").ReadOnly = True
            .Columns("BTDF B").ReadOnly = True
            .Columns("BTDF g").ReadOnly = True
            .Columns("Integrated BTDF").ReadOnly = True
            ' Of the two Export columns, only the one on the fitted side is editable. Absorptance,
            ' Specular Refl. and Specular Trans. are never made read-only and stay editable in
            ' both modes.
            If IsBRDFflag = True Then
                .Columns("Integrated BTDF").ReadOnly = True
                .Columns("Export BTDF").ReadOnly = True
                .Columns("Integrated BRDF").ReadOnly = True
                .Columns("Export BRDF").ReadOnly = False
            Else
                .Columns("Integrated BTDF").ReadOnly = True
                .Columns("Export BTDF").ReadOnly = False
                .Columns("Integrated BRDF").ReadOnly = True
                .Columns("Export BRDF").ReadOnly = True
            End If


            .ColumnHeadersDefaultCellStyle.Font = New Font("Arial", 7)
            ' Wavelength stays hidden but still holds the fixed 0.5 that the single-wavelength
            ' writer exports. The integrated columns are hidden because the Export columns start
            ' out with the same values.
            DGV_ABg.Columns("Wavelength").Visible = False
            .Columns("Integrated BTDF").Visible = False
            .Columns("Integrated BRDF").Visible = False
            .Columns("Wavelength").Width = 50
            .Columns("Incident Angle").Width = 90
            .Columns("Azimuth Angle").Width = 90
            .Columns("Absorptance").Width = 80
            .Columns("Specular Refl.").Width = 80
            .Columns("Specular Trans.").Width = 80

            .Columns("BRDF A").Width = 55
            .Columns("BRDF B").Width = 55
            .Columns("BRDF g").Width = 55
            .Columns("Integrated BRDF").Width = 80
            .Columns("Export BRDF").Width = 80


            .Columns("BTDF A").Width = 55
            .Columns("BTDF B").Width = 55
            .Columns("BTDF g").Width = 55
            .Columns("Integrated BTDF").Width = 80
            .Columns("Export BTDF").Width = 80


            ' Light gray marks read-only columns. DataValueCheck later sets per-cell colours on
            ' the five checked columns, and those override these column defaults.
            .Columns("Incident Angle").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Azimuth Angle").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("BRDF A").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("BRDF B").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("BRDF g").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Integrated BRDF").DefaultCellStyle.BackColor = Color.LightGray

            .Columns("BTDF A").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("BTDF B").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("BTDF g").DefaultCellStyle.BackColor = Color.LightGray
            .Columns("Integrated BTDF").DefaultCellStyle.BackColor = Color.LightGray

            ' Background follows the same BRDF/BTDF choice as ReadOnly: white for the editable
            ' export column and light gray for the other.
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


            ' Freezing the angle columns keeps them in view while the parameter columns are
            ' scrolled sideways.
            .Columns("Incident Angle").Frozen = True
            .Columns("Azimuth Angle").Frozen = True
        End With
        ' The azimuth column is shown only for anisotropic data. When hidden it still holds
        ' values, and the writers still export them.
        If AnisotropicChk = True Then
            DGV_ABg.Columns("Azimuth Angle").Visible = True
        Else
            DGV_ABg.Columns("Azimuth Angle").Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from gData_Drawn, with one row per incident angle and, within it, one per
    ''' azimuth angle that GetAziAngle_INC reports for that incident angle. Values are stored as
    ''' formatted strings and converted back wherever arithmetic reads them. The fitted side gets A,
    ''' B, g and the fit's integrated value. The other side gets placeholders (A 0, B 0.1, g 0,
    ''' export 0), which the rescale keeps at A 0. Absorptance and both specular terms start at 0.
    ''' </summary>
    Public Sub UpdateDataGridView_ABg(Optional ByVal AnisotropicChk As Boolean = False, Optional ByVal IsBRDFflag As Boolean = True)
        Dim AziAngle_Array() As Double
        Dim IncAngle_Array() As Double

        ' Column read-only state and colours follow mIsBRDF_Flag, which is set from the IsBRDFflag
        ' argument so that they match the filled values.
        mIsBRDF_Flag = IsBRDFflag
        Call InitiateDataGridView_ABg(AnisotropicChk, mIsBRDF_Flag)

        ' With no sphere data the grid keeps its columns but has no rows, and the save buttons
        ' then exit on their row-count test.
        If gData_Drawn.NumOfSphereData = 0 Then Exit Sub

        '*********getting the incident angle array******************************************
        IncAngle_Array = gData_Drawn.GetIncAngle_INC
        ' Ascending order puts the smallest incident angle in row 0. The save buttons and the
        ' writer test that row against 0 degrees to decide whether to add a normal-incidence row.
        Array.Sort(IncAngle_Array)
        '******************************************************************************

        '*********getting the Azimuth angle array******************************************

        For I As Integer = 0 To UBound(IncAngle_Array)
            AziAngle_Array = gData_Drawn.GetAziAngle_INC(IncAngle_Array(I))
            ' Azimuths are sorted within each incident angle so the rows follow a fixed order, the
            ' same order as the sorted arrays that IncRayGroupCheck compares.
            Array.Sort(AziAngle_Array)
            For J As Integer = 0 To UBound(AziAngle_Array)
                With DGV_ABg
                    .Rows.Add()
                    ' Wavelength is a fixed 0.5 here. The multi-wavelength writer ignores this
                    ' column and takes its wavelengths from gWvList.
                    .Item("Wavelength", .RowCount - 1).Value = 0.5
                    .Item("Incident Angle", .RowCount - 1).Value = IncAngle_Array(I)
                    .Item("Azimuth Angle", .RowCount - 1).Value = AziAngle_Array(J)
                    .Item("Absorptance", .RowCount - 1).Value = 0
                    .Item("Specular Refl.", .RowCount - 1).Value = 0
                    .Item("Specular Trans.", .RowCount - 1).Value = 0
                    If IsBRDFflag = True Then
                        ' The 0.####E-00 format stores scientific strings; for example, 0.0123
                        ' becomes 1.23E-02. Export BRDF starts equal to the integrated value, so a
                        ' fresh row sums to that value alone (say 0.3). Such a row fails
                        ' EnergyConservationChk until Solve For fills another term.
                        .Item("BRDF A", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_A, "0.####E-00")
                        .Item("BRDF B", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_B, "0.####E-00")
                        .Item("BRDF g", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_g, "0.####E-00")
                        .Item("Integrated BRDF", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).IntegrateValue_Expect_ABg, "0.####E-00")
                        .Item("Export BRDF", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).IntegrateValue_Expect_ABg, "0.####E-00")

                        .Item("BTDF A", .RowCount - 1).Value = 0
                        .Item("BTDF B", .RowCount - 1).Value = 0.1
                        .Item("BTDF g", .RowCount - 1).Value = 0
                        .Item("Integrated BTDF", .RowCount - 1).Value = 0
                        .Item("Export BTDF", .RowCount - 1).Value = 0
                    Else
                        .Item("BTDF A", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_A, "0.####E-00")
                        .Item("BTDF B", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_B, "0.####E-00")
                        .Item("BTDF g", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).Value_g, "0.####E-00")
                        .Item("Integrated BTDF", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).IntegrateValue_Expect_ABg, "0.####E-00")
                        .Item("Export BTDF", .RowCount - 1).Value = Format(gData_Drawn.SphereData(IncAngle_Array(I), AziAngle_Array(J)).IntegrateValue_Expect_ABg, "0.####E-00")

                        .Item("BRDF A", .RowCount - 1).Value = 0
                        .Item("BRDF B", .RowCount - 1).Value = 0.1
                        .Item("BRDF g", .RowCount - 1).Value = 0
                        .Item("Integrated BRDF", .RowCount - 1).Value = 0
                        .Item("Export BRDF", .RowCount - 1).Value = 0
                    End If
                End With
            Next
        Next
        ' Colours the new rows, so fitted integrated values outside 0 to 1 show red at once.
        Call DataValueCheck()
    End Sub

    ''' <summary>
    ''' Writes the grid as a single-wavelength table. The output has fixed identification lines, the
    ''' property and catalog names, a Coating line of 1 or 4 taken from mAniso_Flag, User_Data 1 and
    ''' Solve NONE. Then come one tab-separated line per grid row and a closing SAVE-DATA line. Each
    ''' data line starts with 300 in the Temperature column and takes its wavelength from the hidden
    ''' Wavelength column. Cell values are written exactly as stored, with no weighting and no
    ''' decimal-separator conversion.
    ''' </summary>
    Private Sub ExportSurfacePropertyFile_BSDFtable_ABg(ByVal fName As String, ByVal CatalogName As String, ByVal PropertyName As String)
        Dim wFile As New System.IO.StreamWriter(fName)

        wFile.WriteLine("SollaTor Surface Property Data")
        wFile.WriteLine("File Name" & Chr(9) & "C:\Program Files\Lambda Research Corporation\SollaTor\SollaTor.mdb")
        wFile.WriteLine("SollaTor Release: 5 0 3")
        wFile.WriteLine("Database Version: 3 3 0")
        wFile.WriteLine("Data generated at " & Now.ToString)
        wFile.WriteLine("")
        wFile.WriteLine("Name" & Chr(9) & PropertyName)
        wFile.WriteLine("Catalog" & Chr(9) & CatalogName)
        wFile.WriteLine("Description" & Chr(9))
        If mAniso_Flag = False Then
            wFile.WriteLine("Coating    1")
        Else
            wFile.WriteLine("Coating    4")
        End If
        wFile.WriteLine("Scatter    1")
        wFile.WriteLine("Interaction    0")
        wFile.WriteLine("Polarization   0")
        wFile.WriteLine("User_Data  1")
        wFile.WriteLine("Solve" & Chr(9) & "NONE")
        wFile.WriteLine("")
        wFile.WriteLine("Temperature" & Chr(9) & "Wavelength" & Chr(9) & "IncAngle" & Chr(9) & "AziAngle" & Chr(9) & _
                        "Abso_S" & Chr(9) & "Abso_P" & Chr(9) & "Refl_S" & Chr(9) & "Refl_P" & Chr(9) & "Tran_S" & Chr(9) & "Tran_P" & Chr(9) & _
                        "PhaseRefl" & Chr(9) & "PhaseTran" & Chr(9) & "BRDF_A" & Chr(9) & "BRDF_B" & Chr(9) & "BRDF_By" & Chr(9) & "BRDF_g" & Chr(9) & "BRDF_gy" & Chr(9) & _
                        "BTDF_A" & Chr(9) & "BTDF_B" & Chr(9) & "BTDF_By" & Chr(9) & "BTDF_g" & Chr(9) & "BTDF_gy")
        ' The table has separate S and P columns for absorptance, reflectance and transmittance,
        ' and each gets the same grid value twice. Both phase columns are 0. B and g are each
        ' written twice to fill the B/By and g/gy column pairs named in the header.
        With DGV_ABg
            For i As Integer = 0 To .RowCount - 1
                wFile.WriteLine("300" & Chr(9) & .Rows(i).Cells("Wavelength").Value & _
                                Chr(9) & .Rows(i).Cells("Incident Angle").Value & _
                                Chr(9) & .Rows(i).Cells("Azimuth Angle").Value & _
                                Chr(9) & .Rows(i).Cells("Absorptance").Value & Chr(9) & .Rows(i).Cells("Absorptance").Value & _
                                Chr(9) & .Rows(i).Cells("Specular Refl.").Value & Chr(9) & .Rows(i).Cells("Specular Refl.").Value & _
                                Chr(9) & .Rows(i).Cells("Specular Trans.").Value & Chr(9) & .Rows(i).Cells("Specular Trans.").Value & _
                                Chr(9) & 0 & Chr(9) & 0 & Chr(9) & _
                                .Rows(i).Cells("BRDF A").Value & Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & _
                                .Rows(i).Cells("BTDF A").Value & Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value)
            Next
        End With
        ' SAVE-DATA closes the data block after the last row.
        wFile.WriteLine("SAVE-DATA")

        wFile.Flush()
        wFile.Close()
    End Sub
    ''' <summary>
    ''' Re-evaluates every row from scratch, so the flag reflects the whole grid. Five columns must
    ''' lie in 0 to 1 inclusive; a value outside that range turns the cell red and clears
    ''' mDataRangeChk. The comparisons convert the stored strings to numbers. Cells in range return
    ''' to white, except the export column on the non-fitted side, which is painted light gray to
    ''' match its read-only default. The check never stops early, so every bad cell is marked; for
    ''' example, an absorptance of 1.2 turns red while exactly 0 or 1 passes.
    ''' </summary>
    Private Sub DataValueCheck()
        mDataRangeChk = True
        With DGV_ABg
            For i As Integer = 0 To .RowCount - 1
                If .Rows(i).Cells("Absorptance").Value > 1 Or .Rows(i).Cells("Absorptance").Value < 0 Then
                    .Rows(i).Cells("Absorptance").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Absorptance").Style.BackColor = Color.White
                End If
                If .Rows(i).Cells("Specular Refl.").Value > 1 Or .Rows(i).Cells("Specular Refl.").Value < 0 Then
                    .Rows(i).Cells("Specular Refl.").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Specular Refl.").Style.BackColor = Color.White
                End If
                If .Rows(i).Cells("Specular Trans.").Value > 1 Or .Rows(i).Cells("Specular Trans.").Value < 0 Then
                    .Rows(i).Cells("Specular Trans.").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    .Rows(i).Cells("Specular Trans.").Style.BackColor = Color.White
                End If
                If .Rows(i).Cells("Export BRDF").Value > 1 Or .Rows(i).Cells("Export BRDF").Value < 0 Then
                    .Rows(i).Cells("Export BRDF").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    If mIsBRDF_Flag = True Then
                        .Rows(i).Cells("Export BRDF").Style.BackColor = Color.White
                    Else
                        .Rows(i).Cells("Export BRDF").Style.BackColor = Color.LightGray
                    End If
                End If
                If .Rows(i).Cells("Export BTDF").Value > 1 Or .Rows(i).Cells("Export BTDF").Value < 0 Then
                    .Rows(i).Cells("Export BTDF").Style.BackColor = Color.Red
                    mDataRangeChk = False
                Else
                    If mIsBRDF_Flag = True Then
                        .Rows(i).Cells("Export BTDF").Style.BackColor = Color.LightGray
                    Else
                        .Rows(i).Cells("Export BTDF").Style.BackColor = Color.White
                    End If
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Sets A on both sides of each row to B times the row's Export value, divided by the value
    ''' MathTool.clsFitting.IntegrateBSDF_TrapezoidalRule_ABg returns for that row. The call passes
    ''' the incident angle, B as both the second and third arguments, g, then 90 and 359. For
    ''' example, B 0.1, Export 0.2 and a returned 0.05 give A = 0.1 × 0.2 / 0.05 = 0.4. An Export of
    ''' 0 gives A 0, which is how the placeholder side keeps A 0. Results are rounded to six
    ''' decimals.
    ''' </summary>
    Private Sub CalculateBXDF_A_ForIntValue()
        With DGV_ABg
            For i As Integer = 0 To .RowCount - 1
                ' Because A is B·Export/integral, A divided by Export is the same for any Export
                ' value in a given row. The writer relies on this when it rescales A to a
                ' different exported value.
                .Rows(i).Cells("BRDF A").Value = _
                        Format(.Rows(i).Cells("BRDF B").Value * .Rows(i).Cells("Export BRDF").Value / _
                        MathTool.clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(.Rows(i).Cells("Incident Angle").Value, _
                        .Rows(i).Cells("BRDF B").Value, .Rows(i).Cells("BRDF B").Value, _
                        .Rows(i).Cells("BRDF g").Value, 90, 359), "0.######")
                .Rows(i).Cells("BTDF A").Value = _
                        Format(.Rows(i).Cells("BTDF B").Value * .Rows(i).Cells("Export BTDF").Value / _
                        MathTool.clsFitting.IntegrateBSDF_TrapezoidalRule_ABg(.Rows(i).Cells("Incident Angle").Value, _
                        .Rows(i).Cells("BTDF B").Value, .Rows(i).Cells("BTDF B").Value, _
                        .Rows(i).Cells("BTDF g").Value, 90, 359), "0.######")
            Next
        End With
    End Sub


    ''' <summary>
    ''' Fills the chosen column (index 1 absorptance, 2 specular reflectance, 3 specular
    ''' transmittance, 4 Export BRDF, 5 Export BTDF) with 1 minus the other four terms, row by row.
    ''' If the other four already exceed 1 at some row, it warns and returns at once. Earlier rows
    ''' keep their solved values, later rows are untouched, and the range check and A rescale after
    ''' the Select are skipped. A sum of exactly 1 is allowed and solves to 0.
    ''' </summary>
    Private Sub SolveForCalculation()
        Select Case ComboBox_SolveFor.SelectedIndex
            ' Index 0 changes no cells; the range check and rescale below still run.
            Case 0
            Case 1
                'solve for absorptance
                With DGV_ABg
                    For i As Integer = 0 To .RowCount - 1
                        ' Example: reflectance 0.04, transmittance 0, Export BRDF 0.3 and Export
                        ' BTDF 0 sum to 0.34, so absorptance becomes 1 − 0.34 = 0.66.
                        If CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                       CDbl(.Rows(i).Cells("Export BRDF").Value) + _
                                       CDbl(.Rows(i).Cells("Export BTDF").Value) > 1 Then
                            MsgBox("Unable to solve for Absorptance because the sum is greater than 1.0 " & _
                                   "at the following data entry: Incident Angle = " & .Rows(i).Cells("Incident Angle").Value & _
                                   " Azimuth Angle = " & .Rows(i).Cells("Azimuth Angle").Value, _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        Else
                            .Rows(i).Cells("Absorptance").Value = _
                            Format(1 - .Rows(i).Cells("Specular Refl.").Value - _
                                    .Rows(i).Cells("Specular Trans.").Value - _
                                    .Rows(i).Cells("Export BRDF").Value - _
                                    .Rows(i).Cells("Export BTDF").Value, "0.######")
                        End If
                    Next
                End With
            Case 2
                'solve for Specular Refl
                With DGV_ABg
                    For i As Integer = 0 To .RowCount - 1
                        If CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                      CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                      CDbl(.Rows(i).Cells("Export BRDF").Value) + _
                                      CDbl(.Rows(i).Cells("Export BTDF").Value) > 1 Then
                            MsgBox("Unable to solve for Specular Refl. because the sum is greater than 1.0 " & _
                                   "at the following data entry: Incident Angle = " & .Rows(i).Cells("Incident Angle").Value & _
                                   " Azimuth Angle = " & .Rows(i).Cells("Azimuth Angle").Value, _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        Else
                            .Rows(i).Cells("Specular Refl.").Value = _
                            Format(1 - .Rows(i).Cells("Absorptance").Value - _
                                    .Rows(i).Cells("Specular Trans.").Value - _
                                    .Rows(i).Cells("Export BRDF").Value - _
                                    .Rows(i).Cells("Export BTDF").Value, "0.######")
                        End If
                    Next
                End With
            Case 3
                'solve for Specular Trans.
                With DGV_ABg
                    For i As Integer = 0 To .RowCount - 1
                        If CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                       CDbl(.Rows(i).Cells("Export BRDF").Value) + _
                                       CDbl(.Rows(i).Cells("Export BTDF").Value) > 1 Then
                            MsgBox("Unable to solve for Specular Trans. because the sum is greater than 1.0 " & _
                                   "at the following data entry: Incident Angle = " & .Rows(i).Cells("Incident Angle").Value & _
                                   " Azimuth Angle = " & .Rows(i).Cells("Azimuth Angle").Value, _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        Else
                            .Rows(i).Cells("Specular Trans.").Value = _
                            Format(1 - .Rows(i).Cells("Absorptance").Value - _
                                    .Rows(i).Cells("Specular Refl.").Value - _
                                    .Rows(i).Cells("Export BRDF").Value - _
                                    .Rows(i).Cells("Export BTDF").Value, "0.######")
                        End If
                    Next
                End With
            ' Each write into Export BRDF raises CellValueChanged for column 7, which re-runs the
            ' A rescale over all rows once for every row solved.
            Case 4
                'solve for Export BRDF
                With DGV_ABg
                    For i As Integer = 0 To .RowCount - 1
                        If CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                       CDbl(.Rows(i).Cells("Export BTDF").Value) > 1 Then
                            MsgBox("Unable to solve for Export BRDF because the sum is greater than 1.0 " & _
                                   "at the following data entry: Incident Angle = " & .Rows(i).Cells("Incident Angle").Value & _
                                   " Azimuth Angle = " & .Rows(i).Cells("Azimuth Angle").Value, _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        Else
                            .Rows(i).Cells("Export BRDF").Value = _
                            Format(1 - .Rows(i).Cells("Absorptance").Value - _
                                    .Rows(i).Cells("Specular Refl.").Value - _
                                    .Rows(i).Cells("Specular Trans.").Value - _
                                    .Rows(i).Cells("Export BTDF").Value, "0.######")
                        End If
                    Next
                End With
            ' As with Export BRDF, each write here reaches the CellValueChanged handler through
            ' column 12 and rescales A.
            Case 5
                'solve for Export BTDF
                With DGV_ABg
                    For i As Integer = 0 To .RowCount - 1
                        If CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                       CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                       CDbl(.Rows(i).Cells("Export BRDF").Value) > 1 Then
                            MsgBox("Unable to solve for Export BTDF because the sum is greater than 1.0 " & _
                                   "at the following data entry: Incident Angle = " & .Rows(i).Cells("Incident Angle").Value & _
                                   " Azimuth Angle = " & .Rows(i).Cells("Azimuth Angle").Value, _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        Else
                            .Rows(i).Cells("Export BTDF").Value = _
                            Format(1 - .Rows(i).Cells("Absorptance").Value - _
                                    .Rows(i).Cells("Specular Refl.").Value - _
                                    .Rows(i).Cells("Specular Trans.").Value - _
                                    .Rows(i).Cells("Export BRDF").Value, "0.######")
                        End If
                    Next
                End With
        End Select
        ' Reached only when no row failed. The rescale brings A in line with any export value that
        ' was just solved.
        DataValueCheck()
        Call CalculateBXDF_A_ForIntValue()
    End Sub
    ''' <summary>
    ''' Returns True only when every incident angle has the same set of azimuth angles, so that the
    ''' rows form a full incident-by-azimuth grid. Each incident angle's sorted azimuth list is
    ''' compared with the next one's; equality is transitive, so checking neighbours covers every
    ''' pair. With a single incident angle the loop does not run and the result is True. Example:
    ''' azimuths {0, 90} at 0 degrees and {0, 90, 180} at 10 degrees differ in length, so the save
    ''' buttons refuse to export.
    ''' </summary>
    Private Function IncRayGroupCheck() As Boolean
        Dim Uni_IncAng() As Double
        Dim Uni_AziAng_1() As Double
        Dim Uni_AziAng_2() As Double

        '*********getting the incident angle array******************************************
        Uni_IncAng = gData_Drawn.GetIncAngle_INC
        ' The check reads gData_Drawn directly, not the grid, so edits made in the grid do not
        ' affect it.
        Array.Sort(Uni_IncAng)
        '******************************************************************************

        '*********getting the Azimuth angle array******************************************
        For I As Integer = 0 To UBound(Uni_IncAng) - 1
            Uni_AziAng_1 = gData_Drawn.GetAziAngle_INC(Uni_IncAng(I))
            ' Each step reads the next incident angle too, which is why the loop stops one short
            ' of the last index.
            Uni_AziAng_2 = gData_Drawn.GetAziAngle_INC(Uni_IncAng(I + 1))
            Array.Sort(Uni_AziAng_1)
            Array.Sort(Uni_AziAng_2)
            If EqualArrayCheck(Uni_AziAng_1, Uni_AziAng_2) = False Then
                Return False
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Compares two Double arrays exactly, element by element, so azimuths that differ only by
    ''' rounding count as different. The caller must sort both arrays first for a True result to
    ''' mean the two sets are equal.
    ''' </summary>
    Private Function EqualArrayCheck(ByVal a1() As Double, ByVal a2() As Double) As Boolean
        If a1.Length <> a2.Length Then Return False
        For i As Integer = 0 To UBound(a1)
            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Hides rather than closes, so the form instance and its grid, edits included, survive. The
    ''' dialog result is Cancel, and setting gDialogSave_ABg_Chk to True makes the Load handler skip
    ''' rebuilding the grid.
    ''' </summary>
    Private Sub Btn_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Back.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
        gDialogSave_ABg_Chk = True
    End Sub

    ''' <summary>
    ''' Checks, in order, that rows exist, that all values lie in 0 to 1, and that every row sums to
    ''' 1. It then has the user accept reusing the lowest incident angle as 0 degrees if needed, and
    ''' checks that all incident angles share one azimuth set. Only after that does it rescale A,
    ''' ask for a file name and write the table. This button writes only the property table.
    ''' </summary>
    Private Sub ToolStripButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonSave.Click
        ' With no rows (no data loaded, or after File > Close) there is nothing to save.
        If DGV_ABg.RowCount = 0 Then Exit Sub
        Call DataValueCheck()


        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
        ' EnergyConservationChk shows its own message, so the save simply stops when it fails.
        Call EnergyConservationChk()

        If mEC_Chk = False Then Exit Sub

        Dim Ans As Object
        Dim CatalogName, PropertyName As String

        With DGV_ABg

            ' Row 0 holds the smallest incident angle because UpdateDataGridView_ABg sorts the
            ' angles. If it is more than 0.001 from 0, the writer will add a 0-degree row copied
            ' from row 0, so the user is asked first. OK continues at the label below, and Cancel
            ' aborts the save.
            If System.Math.Abs(CDbl(.Rows(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Ans = MsgBox("This property has no data for 0 degrees angle of incidence." & _
                    "Data for " & DGV_ABg.Rows(0).Cells("Incident Angle").Value & _
                    " degrees angle of incidence will also be used for 0 degree incidence.", vbOKCancel, "Warning")
                Select Case Ans
                    Case vbOK
                        GoTo ontinue3
                    Case vbCancel
                        Exit Sub
                End Select
            End If
        End With
ontinue3:

        ' A is rescaled right before writing so that BRDF A and BTDF A match the current Export
        ' values. The writer's own rescaling of A assumes they do.
        If IncRayGroupCheck() = True Then
            Call CalculateBXDF_A_ForIntValue()

            SaveFileDialog1.DefaultExt = ".txt"
            SaveFileDialog1.Filter = "Text File (*.txt)|*.txt|All files(*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            ' An empty catalog name aborts without a message, while an empty property name shows a
            ' warning.
            If TB_CatalogName.Text = "" Then Exit Sub
            CatalogName = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            End If
            PropertyName = TB_PropertyName.Text
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                ' SolveType 0 writes the weighted values as they are, while SolveType 1
                ' renormalizes each row. Mode 1 is chosen when the single weight exceeds 1 or
                ' there are several weights, and only if some Export BRDF times a weight exceeds
                ' 1. Example: weights 1.0 and 2.5 with Export BRDF 0.5 give 1.25, so mode 1 is
                ' used. With an empty gWvList neither branch runs and no file is written.
                Dim SolveFor As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)
                If gWvList.Length = 1 Then
                    If gWvList(0).Y <= 1 Then
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
                    Else
                        If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
                        End If
                    End If
                Else
                    If gWvList.Length > 1 Then
                        If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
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
    ''' Runs the same checks and mode choice as the save button, but writes to tempProp.txt in
    ''' gWorkingPath without a file dialog. It then hands that file to ExportSrcFile.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If DGV_ABg.RowCount = 0 Then Exit Sub
        ' A fixed name, so each run overwrites the temporary file from the previous run.
        Dim tempSaveFile As String = gWorkingPath & "\tempProp.txt"
        Call DataValueCheck()


        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
        Call EnergyConservationChk()

        If mEC_Chk = False Then Exit Sub

        Dim Ans As Object
        Dim CatalogName, PropertyName As String

        With DGV_ABg

            If System.Math.Abs(CDbl(.Rows(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Ans = MsgBox("This property has no data for 0 degrees angle of incidence." & _
                    "Data for " & DGV_ABg.Rows(0).Cells("Incident Angle").Value & _
                    " degrees angle of incidence will also be used for 0 degree incidence.", vbOKCancel, "Warning")
                Select Case Ans
                    Case vbOK
                        GoTo ontinue3
                    Case vbCancel
                        Exit Sub
                End Select
            End If
        End With
ontinue3:

        If IncRayGroupCheck() = True Then
            Call CalculateBXDF_A_ForIntValue()


            If TB_CatalogName.Text = "" Then Exit Sub
            CatalogName = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            End If
            PropertyName = TB_PropertyName.Text

            Dim SolveFor As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)
            If gWvList.Length = 1 Then
                If gWvList(0).Y <= 1 Then
                    ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(tempSaveFile, CatalogName, PropertyName, SolveFor, 0)
                Else
                    If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(tempSaveFile, CatalogName, PropertyName, SolveFor, 1)
                    Else
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(tempSaveFile, CatalogName, PropertyName, SolveFor, 0)
                    End If
                End If
            Else
                If gWvList.Length > 1 Then
                    If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(tempSaveFile, CatalogName, PropertyName, SolveFor, 1)
                    Else
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(tempSaveFile, CatalogName, PropertyName, SolveFor, 0)
                    End If
                End If
            End If

            ' The writer deletes its file whenever it stops early, so this test skips the hand-off
            ' unless a complete table was written.
            If System.IO.File.Exists(tempSaveFile) Then Call ExportSrcFile(tempSaveFile, CatalogName, PropertyName, SolveFor)
        Else
            MsgBox("Action Forbidden! Please check for the incident ray table! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs the same checks, file dialog and mode choice as the save button and writes the table to
    ''' the chosen file. It then passes that file to ExportSrcFile if the file still exists, which
    ''' means the writer finished.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        If DGV_ABg.RowCount = 0 Then Exit Sub
        Call DataValueCheck()
        If mDataRangeChk = False Then
            MsgBox("Please Check for the data value! (must range between 0 ~ 1) ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
        Call EnergyConservationChk()

        If mEC_Chk = False Then Exit Sub


        Dim Ans As Object
        Dim CatalogName, PropertyName As String
        With DGV_ABg

            If System.Math.Abs(CDbl(.Rows(0).Cells("Incident Angle").Value) - 0) > 0.001 Then
                Ans = MsgBox("This property has no data for 0 degrees angle of incidence." & _
                    "Data for " & DGV_ABg.Rows(0).Cells("Incident Angle").Value & _
                    " degrees angle of incidence will also be used for 0 degree incidence.", vbOKCancel, "Warning")
                Select Case Ans
                    Case vbOK
                        GoTo ontinue3
                    Case vbCancel
                        Exit Sub
                End Select
            End If
        End With
ontinue3:

        If IncRayGroupCheck() = True Then
            Call CalculateBXDF_A_ForIntValue()

            SaveFileDialog1.DefaultExt = ".txt"
            SaveFileDialog1.Filter = "Text File (*.txt)|*.txt|All files(*.*)|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            If TB_CatalogName.Text = "" Then Exit Sub
            CatalogName = TB_CatalogName.Text
            If TB_PropertyName.Text = "" Then
                MsgBox("Please key in the property name first", MsgBoxStyle.OkOnly, "Warning")
                Exit Sub
            End If
            PropertyName = TB_PropertyName.Text
            If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim SolveFor As SolveForCode = GetSolveForCode(ComboBox_SolveFor.Text)
                If gWvList.Length = 1 Then
                    If gWvList(0).Y <= 1 Then
                        ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
                    Else
                        If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
                        End If
                    End If
                Else
                    If gWvList.Length > 1 Then
                        If Chk_WeightedBRDF_ExceedOne_ABg = True Then
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 1)
                        Else
                            ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor, 0)
                        End If
                    End If
                End If

                If System.IO.File.Exists(SaveFileDialog1.FileName) Then Call ExportSrcFile(SaveFileDialog1.FileName, CatalogName, PropertyName, SolveFor)
            End If
        Else
            MsgBox("Action Forbidden! Please check for the incident ray table! ", MsgBoxStyle.OkOnly, "Warning")
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Requires each row's absorptance, specular reflectance, specular transmittance and both
    ''' Export values to add up to 1 within 0.001. The first failing row shows one message and ends
    ''' the check. Example: 0.66 + 0.04 + 0 + 0.3 + 0 = 1.0 passes, while a freshly filled row
    ''' holding only Export BRDF 0.3 misses by 0.7 and fails. The sums use the stored, unweighted
    ''' values. With an empty gWvList the outer loop does not run and the check passes.
    ''' </summary>
    Public Sub EnergyConservationChk(Optional ByVal SolveType As Integer = 0)
        mEC_Chk = True

        Dim A As Double
        Dim Export_BRDF As Double
        Dim Export_BTDF As Double
        Dim ST As Double
        Dim SR As Double

        For I As Integer = 0 To UBound(gWvList)
            For J As Integer = 0 To DGV_ABg.RowCount - 1
                With DGV_ABg
                    A = .Rows(J).Cells("Absorptance").Value
                    SR = .Rows(J).Cells("Specular Refl.").Value
                    ST = .Rows(J).Cells("Specular Trans.").Value
                    Export_BRDF = .Rows(J).Cells("Export BRDF").Value
                    Export_BTDF = .Rows(J).Cells("Export BTDF").Value
                    If Math.Abs(A + SR + ST + Export_BRDF + Export_BTDF - 1) > 0.001 Then
                        MsgBox("Action Forbidden! Please perform the SOLVE FOR function first!" & vbCrLf, MsgBoxStyle.OkOnly, "Warning")
                        mEC_Chk = False
                        Exit Sub
                    End If
                End With
            Next
        Next
    End Sub
    ''' <summary>
    ''' Returns True as soon as any row's Export BRDF times any wavelength weight (the Y of a
    ''' gWvList entry) exceeds 1; a product of exactly 1 does not count. Example: Export BRDF 0.45
    ''' with weight 2.4 gives 1.08, so the result is True.
    ''' </summary>
    Public Function Chk_WeightedBRDF_ExceedOne_ABg() As Boolean
        Dim wBRDF As Double
        For w As Integer = 0 To UBound(gWvList)
            For i As Integer = 0 To DGV_ABg.RowCount - 1
                With DGV_ABg
                    wBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                    If wBRDF > 1 Then
                        Return True
                    End If
                End With
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes the property table for every wavelength in gWvList: the header with User_Data 2 and a
    ''' Solve line naming SolveFor, then for each wavelength an optional 0-degree row and one line
    ''' per grid row, then SAVE-DATA. Each gWvList entry supplies the wavelength written (X) and a
    ''' weight (Y) that multiplies Export BRDF and BRDF A; the transmitted and specular terms are
    ''' not weighted. SolveType 0 derives absorptance from the weighted terms and stops on a
    ''' negative value. SolveType 1 divides each row by its weighted total so that the terms sum to
    ''' 1.
    ''' </summary>
    Private Sub ExportSurfacePropertyFile_BSDFtable_ABg_MultiWvL(ByVal fName As String, _
                                                          ByVal CatalogName As String, _
                                                          ByVal PropertyName As String, _
                                                          Optional ByVal SolveFor As SolveForCode = SolveForCode.None, _
                                                          Optional ByVal SolveType As Integer = 0)
        '**********************************************
        Dim strToWrite As String
        ' The StreamWriter constructor creates or truncates the file before anything is written.
        ' On an early stop, the delete in Finally therefore also removes whatever was at that path
        ' before.
        Dim wFile As New System.IO.StreamWriter(fName)
        Dim wDone As Boolean = False
        Try

        wFile.WriteLine("SollaTor Surface Property Data")
        wFile.WriteLine("File Name" & Chr(9) & "C:\Program Files\Lambda Research Corporation\SollaTor\SollaTor.mdb")
        wFile.WriteLine("SollaTor Release: 5 0 3")
        wFile.WriteLine("Database Version: 3 3 0")
        wFile.WriteLine("Data generated at " & Now.ToString)
        wFile.WriteLine("")
        wFile.WriteLine("Name" & Chr(9) & PropertyName)
        wFile.WriteLine("Catalog" & Chr(9) & CatalogName)
        wFile.WriteLine("Description" & Chr(9))
        If mAniso_Flag = False Then
            wFile.WriteLine("Coating    1")
        Else
            wFile.WriteLine("Coating    4")
        End If
        wFile.WriteLine("Scatter    1")
        wFile.WriteLine("Interaction    0")
        wFile.WriteLine("Polarization   0")
        wFile.WriteLine("User_Data  2")
        ' The Solve line records which term the user chose to solve. In SolveType 0 the same
        ' choice decides which term the 0-degree row recomputes.
        Select Case SolveFor
            Case SolveForCode.None
                wFile.WriteLine("Solve" & Chr(9) & "<None>")
            Case SolveForCode.ABSO
                wFile.WriteLine("Solve" & Chr(9) & "ABSORP")
            Case SolveForCode.REFL
                wFile.WriteLine("Solve" & Chr(9) & "SPECREFL")
            Case SolveForCode.TRAN
                wFile.WriteLine("Solve" & Chr(9) & "SPECTRANS")
            Case SolveForCode.BRDF
                wFile.WriteLine("Solve" & Chr(9) & "BRDF")
            Case SolveForCode.BTDF
                wFile.WriteLine("Solve" & Chr(9) & "BTDF")
        End Select
        wFile.WriteLine("")
        wFile.WriteLine("Temperature" & Chr(9) & "Wavelength" & Chr(9) & "IncAngle" & Chr(9) & "AziAngle" & Chr(9) & _
                        "Abso_S" & Chr(9) & "Abso_P" & Chr(9) & "Refl_S" & Chr(9) & "Refl_P" & Chr(9) & "Tran_S" & Chr(9) & "Tran_P" & Chr(9) & _
                        "PhaseRefl" & Chr(9) & "PhaseTran" & Chr(9) & "BRDF_A" & Chr(9) & "BRDF_B" & Chr(9) & "BRDF_By" & Chr(9) & "BRDF_g" & Chr(9) & "BRDF_gy" & Chr(9) & _
                        "BTDF_A" & Chr(9) & "BTDF_B" & Chr(9) & "BTDF_By" & Chr(9) & "BTDF_g" & Chr(9) & "BTDF_gy")


        strToWrite = ""

        ' Wavelengths form the outer loop and rows the inner one, so the file holds a full copy of
        ' the grid for each wavelength, in gWvList order.
        If SolveType = 0 Then
            For w As Integer = 0 To UBound(gWvList)
                For i As Integer = 0 To DGV_ABg.RowCount - 1
                    'the first line of data will be at normal incidence (0 incident angle)
                    '********************************************************************
                    If i = 0 Then
                        ' An extra row with incident and azimuth angles of 0, built from row 0's
                        ' values, is written only when row 0's incident angle is more than 0.001
                        ' from 0. The save buttons warned the user about this row. It is written
                        ' once per wavelength, just before row 0.
                        If Math.Abs(CDbl(DGV_ABg.Rows(i).Cells("Incident Angle").Value)) > 0.001 Then
                            With DGV_ABg
                                Dim BRDF_A As Double
                                Dim exBRDF As Double
                                Dim exBTDF As Double
                                Dim esR As Double
                                Dim esT As Double
                                Dim exABSO As Double
                                ' SolveFor picks the term recomputed as 1 minus the others for
                                ' this row. With None, every term is written as stored except the
                                ' weighted BRDF and A.
                                Select Case SolveFor
                                    Case SolveForCode.None
                                        exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                        exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                                        esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                                        esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                                        exABSO = CDbl(.Rows(i).Cells("Absorptance").Value)
                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                    ' Example with weight 0.9: Export BRDF 0.3 becomes 0.27, and
                                    ' with reflectance 0.04 and no transmitted terms the solved
                                    ' absorptance is 1 − 0.27 − 0.04 = 0.69. A negative result
                                    ' shows a warning and stops the export, and Finally then
                                    ' removes the partial file.
                                    Case SolveForCode.ABSO
                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                        exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                        exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                                        esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                                        esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                                        exABSO = 1 - exBRDF - exBTDF - esR - esT
                                        If exABSO < 0 Then
                                            MsgBox("Action canceled! Negative Solved Absorptance!" & vbCrLf & _
                                                   "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: 0)", _
                                                   MsgBoxStyle.OkOnly, "Warning")
                                            Exit Sub
                                        End If
                                    Case SolveForCode.REFL
                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                        exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                        exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                                        esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                                        exABSO = CDbl(.Rows(i).Cells("Absorptance").Value)
                                        esR = 1 - exBRDF - exBTDF - esT - exABSO
                                        If esR < 0 Then
                                            MsgBox("Action canceled! Negative Solved Reflectance!" & vbCrLf & _
                                                   "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: 0)", _
                                                   MsgBoxStyle.OkOnly, "Warning")
                                            Exit Sub
                                        End If

                                    Case SolveForCode.TRAN

                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                        exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                        exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                                        esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                                        exABSO = CDbl(.Rows(i).Cells("Absorptance").Value)
                                        esT = 1 - exBRDF - exBTDF - esR - exABSO
                                        If esT < 0 Then
                                            MsgBox("Action canceled! Negative Solved Transmittance!" & vbCrLf & _
                                   "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: 0)", _
                                   MsgBoxStyle.OkOnly, "Warning")
                                            Exit Sub
                                        End If
                                    ' The solved BRDF is 1 minus the unweighted other terms. A is
                                    ' scaled by solved over stored Export BRDF and then by the
                                    ' weight, giving the A for an export value of the solved BRDF
                                    ' times the weight. Example: stored A 0.4, Export 0.3, solved
                                    ' 0.36 and weight 1 give 0.4 × 0.36 / 0.3 = 0.48. The solved
                                    ' BRDF itself is not written; it only feeds A and the sign
                                    ' test.
                                    Case SolveForCode.BRDF
                                        exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                                        esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                                        esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                                        exABSO = CDbl(.Rows(i).Cells("Absorptance").Value)
                                        exBRDF = 1 - exBTDF - esR - esT - exABSO
                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * (exBRDF / CDbl(.Rows(i).Cells("Export BRDF").Value)) * gWvList(w).Y
                                        If exBRDF < 0 Then
                                            MsgBox("Action canceled! Negative Solved integrated BRDF!" & vbCrLf & _
                                   "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: 0)", _
                                   MsgBoxStyle.OkOnly, "Warning")
                                            Exit Sub
                                        End If
                                    ' The solved BTDF is not written to the line; it only has to
                                    ' be non-negative for the export to continue. The BTDF A
                                    ' written is the value stored in the grid.
                                    Case SolveForCode.BTDF
                                        BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                        exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                        esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                                        esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                                        exABSO = CDbl(.Rows(i).Cells("Absorptance").Value)
                                        exBTDF = 1 - exBRDF - esT - esR - exABSO
                                        If exBTDF < 0 Then
                                            MsgBox("Action canceled! Negative Solved integrated BTDF!" & vbCrLf & _
                                               "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: 0)", _
                                               MsgBoxStyle.OkOnly, "Warning")
                                            Exit Sub
                                        End If
                                End Select
                                ' The line layout matches the header: temperature 300, the gWvList
                                ' wavelength to at most six decimals, and angles 0 and 0.
                                ' Absorptance, reflectance and transmittance each appear twice (S
                                ' and P), followed by two zero phases. The line ends with A, B, B,
                                ' g, g for BRDF and then for BTDF.
                                strToWrite = "300" & Chr(9) & Format(gWvList(w).X, "0.######") & Chr(9) & _
                                                "0" & Chr(9) & "0" & Chr(9) & _
                                                exABSO & Chr(9) & exABSO & Chr(9) & _
                                                esR & Chr(9) & esR & Chr(9) & _
                                                esT & Chr(9) & esT & Chr(9) & _
                                                0 & Chr(9) & 0 & Chr(9) & _
                                                BRDF_A & Chr(9) & .Rows(i).Cells("BRDF B").Value & _
                                                Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & _
                                                Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & _
                                                .Rows(i).Cells("BTDF A").Value & Chr(9) & .Rows(i).Cells("BTDF B").Value & _
                                                Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value & _
                                                Chr(9) & .Rows(i).Cells("BTDF g").Value
                                ' Numbers joined with & and Format follow the current culture.
                                ' When USformatchk is False, commas are turned into points so the
                                ' decimals read the same in the file. The line contains only
                                ' numbers and tabs, so no other text is altered.
                                If Not USformatchk Then
                                    strToWrite = Replace(strToWrite, ",", ".", 1, -1)
                                End If
                                wFile.WriteLine(strToWrite)
                            End With
                        End If
                        '***************************************************************************
                    End If
                    '*************************************************************************


                    'Write the measured data
                    With DGV_ABg
                        ' In measured rows, absorptance is always recomputed from the weighted
                        ' BRDF and the other stored terms, whatever SolveFor is. With weight 1 and
                        ' a row that passed EnergyConservationChk, it stays within 0.001 of the
                        ' stored absorptance.
                        Dim BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                        Dim exBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                        Dim exBTDF = CDbl(.Rows(i).Cells("Export BTDF").Value)
                        Dim esR = CDbl(.Rows(i).Cells("Specular Refl.").Value)
                        Dim esT = CDbl(.Rows(i).Cells("Specular Trans.").Value)
                        Dim exABSO = 1 - exBRDF - exBTDF - esR - esT
                        ' A negative absorptance means the weighted terms exceed 1. Writing stops
                        ' at this row, and the Finally below closes the writer and deletes the
                        ' partial file.
                        If exABSO < 0 Then
                            MsgBox("Action Forbidden! Negative Solved Absorptance!" & vbCrLf & _
                                   "(wavelength: " & Format(gWvList(w).X, "0.######") & ", incident angle: " & _
                                   .Rows(i).Cells("Incident Angle").Value & ")", _
                                   MsgBoxStyle.OkOnly, "Warning")
                            Exit Sub
                        End If
                        strToWrite = "300" & Chr(9) & Format(gWvList(w).X, "0.######") & Chr(9) & _
                                        .Rows(i).Cells("Incident Angle").Value & Chr(9) & .Rows(i).Cells("Azimuth Angle").Value & Chr(9) & _
                                        exABSO & Chr(9) & exABSO & Chr(9) & _
                                        esR & Chr(9) & esR & Chr(9) & _
                                        esT & Chr(9) & esT & Chr(9) & _
                                        0 & Chr(9) & 0 & Chr(9) & _
                                        BRDF_A & Chr(9) & .Rows(i).Cells("BRDF B").Value & _
                                        Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & _
                                        Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & _
                                        .Rows(i).Cells("BTDF A").Value & Chr(9) & .Rows(i).Cells("BTDF B").Value & _
                                        Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value & _
                                        Chr(9) & .Rows(i).Cells("BTDF g").Value
                    End With
                    If Not USformatchk Then
                        strToWrite = Replace(strToWrite, ",", ".", 1, -1)
                    End If
                    wFile.WriteLine(strToWrite)

                Next

            Next
        ElseIf SolveType = 1 Then
            ' This branch runs when some weighted BRDF exceeds 1. Each row is divided by its total
            ' D, the weighted Export BRDF plus absorptance, reflectance, transmittance and Export
            ' BTDF, so the written terms again sum to 1.
            For w As Integer = 0 To UBound(gWvList)
                For i As Integer = 0 To DGV_ABg.RowCount - 1

                    'the first line of data will be at normal incidence (0 incident angle)
                    '********************************************************************
                    If i = 0 Then
                        ' The 0-degree row follows the same rule as in SolveType 0 but is built
                        ' with the renormalization below; SolveFor plays no part in this mode.
                        If Math.Abs(CDbl(DGV_ABg.Rows(i).Cells("Incident Angle").Value)) > 0.001 Then
                            With DGV_ABg
                                Dim eBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                                Dim BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                                Dim exBRDF As Double
                                Dim esR As Double
                                Dim esT As Double
                                Dim exABSO As Double
                                ' When only BRDF is present (the other four terms add to exactly
                                ' 0), the row becomes pure BRDF: every other term is 0, and A is
                                ' divided by the weighted export. The result is stored A over
                                ' stored Export BRDF, the A for an integrated value of 1. Example:
                                ' A 0.4, Export 1.0 and weight 2 give 0.8 / 2 = 0.4.
                                If (CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value)) = 0 _
                                Then
                                    exBRDF = 0
                                    esR = 0
                                    esT = 0
                                    exABSO = 0
                                    BRDF_A = BRDF_A / eBRDF
                                    eBRDF = 1
                                Else
                                    ' The BTDF A column receives the stored BTDF A divided by D,
                                    ' and the other terms are their stored values over D. Example:
                                    ' weighted BRDF 1.25, absorptance 0.3, reflectance 0.2 and the
                                    ' rest 0 give D = 1.75. That yields absorptance 0.171429,
                                    ' reflectance 0.114286 and a BRDF share of 0.714286.
                                    exBRDF = CDbl(.Rows(i).Cells("BTDF A").Value) / (eBRDF + _
                                    CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value))
                                    esR = 1 * CDbl(.Rows(i).Cells("Specular Refl.").Value) / (eBRDF + _
                                    CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value))
                                    esT = 1 * CDbl(.Rows(i).Cells("Specular Trans.").Value) / (eBRDF + _
                                    CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value))
                                    exABSO = 1 * CDbl(.Rows(i).Cells("Absorptance").Value) / (eBRDF + _
                                    CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value))
                                    eBRDF = 1 * eBRDF / (eBRDF + _
                                    CDbl(.Rows(i).Cells("Absorptance").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                                    CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                                    CDbl(.Rows(i).Cells("Export BTDF").Value))

                                    ' Stored A over stored Export BRDF is the A per unit of
                                    ' integrated BRDF, so this gives the A for an integrated value
                                    ' equal to the normalized eBRDF. The weight is already
                                    ' included in eBRDF.
                                    BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * eBRDF / CDbl(.Rows(i).Cells("Export BRDF").Value)
                                End If

                                ' exBRDF fills the BTDF A column here, while the BTDF B and g
                                ' values are written as stored.
                                strToWrite = "300" & Chr(9) & Format(gWvList(w).X, "0.######") & Chr(9) & _
                                                "0" & Chr(9) & "0" & Chr(9) & _
                                                exABSO & Chr(9) & exABSO & Chr(9) & _
                                                esR & Chr(9) & esR & Chr(9) & _
                                                esT & Chr(9) & esT & Chr(9) & _
                                                0 & Chr(9) & 0 & Chr(9) & _
                                                BRDF_A & Chr(9) & .Rows(i).Cells("BRDF B").Value & _
                                                Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & _
                                                Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & _
                                                exBRDF & Chr(9) & .Rows(i).Cells("BTDF B").Value & _
                                                Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value & _
                                                Chr(9) & .Rows(i).Cells("BTDF g").Value
                                If Not USformatchk Then
                                    strToWrite = Replace(strToWrite, ",", ".", 1, -1)
                                End If
                                wFile.WriteLine(strToWrite)
                            End With
                        End If
                        '***************************************************************************
                    End If
                    '*************************************************************************


                    'Write the measured data
                    With DGV_ABg
                        ' Measured rows use the same renormalization as the 0-degree row above,
                        ' applied row by row and written with each row's own angles.
                        Dim eBRDF = CDbl(.Rows(i).Cells("Export BRDF").Value) * gWvList(w).Y
                        Dim BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * gWvList(w).Y
                        Dim exBRDF As Double
                        Dim esR As Double
                        Dim esT As Double
                        Dim exABSO As Double
                        If (CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value)) = 0 _
                        Then
                            exBRDF = 0
                            esR = 0
                            esT = 0
                            exABSO = 0
                            BRDF_A = BRDF_A / eBRDF
                            eBRDF = 1
                        Else
                            exBRDF = CDbl(.Rows(i).Cells("BTDF A").Value) / (eBRDF + _
                            CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value))
                            esR = 1 * CDbl(.Rows(i).Cells("Specular Refl.").Value) / (eBRDF + _
                            CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value))
                            esT = 1 * CDbl(.Rows(i).Cells("Specular Trans.").Value) / (eBRDF + _
                            CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value))
                            exABSO = 1 * CDbl(.Rows(i).Cells("Absorptance").Value) / (eBRDF + _
                            CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value))
                            eBRDF = 1 * eBRDF / (eBRDF + _
                            CDbl(.Rows(i).Cells("Absorptance").Value) + _
                            CDbl(.Rows(i).Cells("Specular Refl.").Value) + _
                            CDbl(.Rows(i).Cells("Specular Trans.").Value) + _
                            CDbl(.Rows(i).Cells("Export BTDF").Value))

                            BRDF_A = CDbl(.Rows(i).Cells("BRDF A").Value) * eBRDF / CDbl(.Rows(i).Cells("Export BRDF").Value)
                        End If
                        strToWrite = "300" & Chr(9) & Format(gWvList(w).X, "0.######") & Chr(9) & _
                                        .Rows(i).Cells("Incident Angle").Value & Chr(9) & .Rows(i).Cells("Azimuth Angle").Value & Chr(9) & _
                                        exABSO & Chr(9) & exABSO & Chr(9) & _
                                        esR & Chr(9) & esR & Chr(9) & _
                                        esT & Chr(9) & esT & Chr(9) & _
                                        0 & Chr(9) & 0 & Chr(9) & _
                                        BRDF_A & Chr(9) & .Rows(i).Cells("BRDF B").Value & _
                                        Chr(9) & .Rows(i).Cells("BRDF B").Value & Chr(9) & .Rows(i).Cells("BRDF g").Value & _
                                        Chr(9) & .Rows(i).Cells("BRDF g").Value & Chr(9) & _
                                        exBRDF & Chr(9) & .Rows(i).Cells("BTDF B").Value & _
                                        Chr(9) & .Rows(i).Cells("BTDF B").Value & Chr(9) & .Rows(i).Cells("BTDF g").Value & _
                                        Chr(9) & .Rows(i).Cells("BTDF g").Value
                    End With
                    If Not USformatchk Then
                        strToWrite = Replace(strToWrite, ",", ".", 1, -1)
                    End If
                    wFile.WriteLine(strToWrite)

                Next

            Next
        End If

        ' Reached only after every row was written; wDone then tells Finally to keep the file.
        wFile.WriteLine("SAVE-DATA")

        wFile.Flush()
        wDone = True
        Finally
            ' An early exit leaves no partial file behind, so Export finds nothing to import.
            wFile.Close()
            If Not wDone Then System.IO.File.Delete(fName)
        End Try

    End Sub

    ''' <summary>
    ''' Multiplies every selected cell by the number in txt_ScaleSet and stores the result rounded
    ''' to six decimals; for example, 0.66 scaled by 0.5 becomes 0.33. Each write raises
    ''' CellValueChanged, so range colours update, and A values update too when Export cells change.
    ''' A non-numeric factor or cell raises an exception, which is caught with one warning; cells
    ''' already changed keep their new values. ReadOnly limits only typing by the user, so selected
    ''' read-only cells are scaled as well.
    ''' </summary>
    Private Sub btn_Scale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Scale.Click
        Dim selectCellCount As Integer
        Try
            With DGV_ABg
                selectCellCount = .GetCellCount(DataGridViewElementStates.Selected)

                If selectCellCount > 0 Then
                    For i As Integer = 0 To selectCellCount - 1
                        .Rows(.SelectedCells(i).RowIndex).Cells(.SelectedCells(i).ColumnIndex).Value = _
                                    Format(CDbl(txt_ScaleSet.Text) * CDbl(.Rows(.SelectedCells(i).RowIndex).Cells(.SelectedCells(i).ColumnIndex).Value), "0.######")
                    Next
                Else
                    MsgBox("No selected item!", MsgBoxStyle.OkOnly, "Warning")
                    Exit Sub
                End If

            End With
        Catch ex As Exception
            MsgBox("Action Forbidden! Please Check the Scale/Set Value !", MsgBoxStyle.OkOnly, "Warning")
        End Try
    End Sub


    ''' <summary>
    ''' Writes the number in txt_ScaleSet, rounded to six decimals, into every selected cell; for
    ''' example, 0.1234567 becomes 0.123457. A non-numeric entry fails at the first cell, before any
    ''' write, so the warning appears with nothing changed.
    ''' </summary>
    Private Sub btn_SetTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetTo.Click
        Dim selectCellCount As Integer
        Try
            With DGV_ABg
                selectCellCount = .GetCellCount(DataGridViewElementStates.Selected)
                If selectCellCount > 0 Then
                    For i As Integer = 0 To selectCellCount - 1
                        .Rows(.SelectedCells(i).RowIndex).Cells(.SelectedCells(i).ColumnIndex).Value = _
                                    Format(CDbl(txt_ScaleSet.Text), "0.######")
                    Next
                Else
                    MsgBox("No selected item!", MsgBoxStyle.OkOnly, "Warning")
                    Exit Sub
                End If

            End With
        Catch ex As Exception
            MsgBox("Action Forbidden! Please Check the Scale/Set Value !", MsgBoxStyle.OkOnly, "Warning")
        End Try
    End Sub

End Class
