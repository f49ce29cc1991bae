Imports System.IO

''' <summary>
''' Settings files (.cfg): one "Form.Control=value" line for each text box, check box, radio button,
''' combo box, up-down and track bar of the setting windows, then the grids as sections
''' ("[frmTexture.DensityMap]" holds a .den file as SaveDensityFile writes it).
''' </summary>
Partial Module Subroutines

    ''' <summary>
    ''' LoadParameters rejects any file whose first line is not exactly this text, so it must stay
    ''' the first line SaveParameters writes.
    ''' </summary>
    Private Const CfgHeader As String = "Texture Optimizer Settings"

    ''' <summary>
    ''' The form names become the key prefix of every value line. LoadParameters always asks for all
    ''' four forms, so it can read files saved with or without the frmSystemSetup preferences.
    ''' </summary>
    Private Function SettingForms(ByVal WithSystemSetup As Boolean) As Form()
        If WithSystemSetup Then Return New Form() {frmPanel, frmTexture, frmTarget, frmSystemSetup}
        Return New Form() {frmPanel, frmTexture, frmTarget}
    End Function

    ''' <summary>
    ''' Writes the settings of frmPanel, frmTexture and frmTarget; the density map and its cell sizes
    ''' when WithDensityMap, the target, weight and unused-cell maps when WithTargetMaps, and the
    ''' preferences of frmSystemSetup when WithSystemSetup.
    ''' </summary>
    Public Function SaveParameters(ByVal fName As String, ByVal WithDensityMap As Boolean, ByVal WithTargetMaps As Boolean, ByVal WithSystemSetup As Boolean) As Integer
        ' False overwrites any earlier file of that name rather than appending to it.
        Dim sw As New StreamWriter(fName, False)
        sw.WriteLine(CfgHeader)
        For Each f As Form In SettingForms(WithSystemSetup)
            WriteControls(sw, f.Name, f.Controls)
        Next
        ' Each row ends with a tab after its last column. LoadSection never restores column 0, the
        ' variable name, from this section.
        If frmTexture.dgvVar.RowCount > 0 Then
            sw.WriteLine("[frmTexture.dgvVar]")
            For j As Integer = 0 To frmTexture.dgvVar.RowCount - 1
                Dim s As String = ""
                For i As Integer = 0 To frmTexture.dgvVar.ColumnCount - 1
                    s &= CStr(frmTexture.dgvVar(i, j).Value) & vbTab
                Next
                sw.WriteLine(s)
            Next
            sw.WriteLine("[End]")
        End If
        If WithDensityMap Then
            ' The density map goes through a temporary file so the section holds exactly what
            ' SaveDensityFile writes. LoadSection sends the same rows back through
            ' ReadDensityFile. LoadParameters ends a section at the first line that is exactly
            ' "[End]".
            Dim tmp As String = Path.GetTempFileName()
            frmTexture.SaveDensityFile(tmp)
            sw.WriteLine("[frmTexture.DensityMap]")
            sw.Write(File.ReadAllText(tmp))
            sw.WriteLine("[End]")
            File.Delete(tmp)
        End If
        If WithTargetMaps Then
            ' The section name is built from the grid's Name, so it must match the
            ' "frmTarget.dgvTarget" and "frmTarget.dgvWeight" cases in LoadSection.
            For Each g As ctrlGrid.ctrlGridView In New ctrlGrid.ctrlGridView() {frmTarget.dgvTarget, frmTarget.dgvWeight}
                sw.WriteLine("[frmTarget." & g.Name & "]")
                For j As Integer = 0 To g.RowCount - 1
                    Dim s As String = ""
                    For i As Integer = 0 To g.ColumnCount - 1
                        s &= CStr(g(i, j)) & vbTab
                    Next
                    sw.WriteLine(s)
                Next
                sw.WriteLine("[End]")
            Next
            ' When GetArrayData returns Nothing, an empty section is written. LoadSection then
            ' leaves ctrlUnused as it is, because an empty section exits before any array is
            ' built.
            Dim u(,) As Integer = frmTarget.ctrlUnused.GetArrayData()
            sw.WriteLine("[frmTarget.ctrlUnused]")
            If u IsNot Nothing Then
                For j As Integer = 0 To UBound(u, 2)
                    Dim s As String = ""
                    For i As Integer = 0 To UBound(u, 1)
                        s &= CStr(u(i, j)) & vbTab
                    Next
                    sw.WriteLine(s)
                Next
            End If
            sw.WriteLine("[End]")
        End If
        sw.Close()
        Return 0
    End Function

    ''' <summary>
    ''' Plain containers are walked recursively, but each line is still keyed by the form name. User
    ''' controls and grids are not descended into; the grids' data is stored as sections instead.
    ''' </summary>
    Private Sub WriteControls(ByVal sw As StreamWriter, ByVal FormName As String, ByVal cs As Control.ControlCollection)
        For Each c As Control In cs
            Dim v As String = Nothing
            If TypeOf c Is TextBox Then
                ' Line breaks become a literal backslash-n so a multi-line value stays on one
                ' line. For example, "a" CrLf "b" is written as a\nb, and LoadParameters turns it
                ' back into CrLf.
                v = c.Text.Replace(vbCrLf, vbLf).Replace(vbLf, "\n")
            ElseIf TypeOf c Is CheckBox Then
                v = CStr(CType(c, CheckBox).Checked)
            ElseIf TypeOf c Is RadioButton Then
                ' Only the checked radio button of a group is written. Loading sets that one, and
                ' Windows Forms clears the other automatic radio buttons in the same container.
                If CType(c, RadioButton).Checked Then v = "True"
            ElseIf TypeOf c Is ComboBox Then
                v = CStr(CType(c, ComboBox).SelectedIndex)
            ElseIf TypeOf c Is NumericUpDown Then
                v = CStr(CType(c, NumericUpDown).Value)
            ElseIf TypeOf c Is TrackBar Then
                v = CStr(CType(c, TrackBar).Value)
            ElseIf Not TypeOf c Is UserControl AndAlso Not TypeOf c Is DataGridView Then
                WriteControls(sw, FormName, c.Controls)
            End If
            ' Unnamed controls are skipped because LoadParameters finds controls by name.
            If v IsNot Nothing AndAlso c.Name <> "" Then sw.WriteLine(FormName & "." & c.Name & "=" & v)
        Next
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveParameters back into the windows. Returns -1 when the file is
    ''' missing or is not a settings file.
    ''' </summary>
    Public Function LoadParameters(ByVal fName As String) As Integer
        If Not File.Exists(fName) Then Return -1
        Dim lines() As String = File.ReadAllLines(fName)
        If lines.Length = 0 OrElse lines(0) <> CfgHeader Then Return -1
        Dim forms As New Dictionary(Of String, Form)
        For Each f As Form In SettingForms(True)
            forms(f.Name) = f
        Next
        ' Starts at 1 to step over the header line.
        Dim n As Integer = 1
        Do While n < lines.Length
            Dim s As String = lines(n)
            n += 1
            ' Gathers every line up to "[End]", then steps past that marker; without a marker the
            ' section runs to the end of the file. Trimming the brackets turns
            ' "[frmTarget.dgvTarget]" into "frmTarget.dgvTarget".
            If s.StartsWith("[") Then
                Dim section As New List(Of String)
                Do While n < lines.Length AndAlso lines(n) <> "[End]"
                    section.Add(lines(n))
                    n += 1
                Loop
                n += 1
                LoadSection(s.Trim("["c, "]"c), section)
                Continue Do
            End If
            ' Only the first "." and first "=" count, and the dot must come before the "=". For
            ' example, "frmPanel.txtInitDensity=0.5" gives form frmPanel, control txtInitDensity
            ' and value 0.5, and a value may itself contain dots or "=". Lines of any other shape
            ' are ignored.
            Dim k As Integer = s.IndexOf("="), d As Integer = s.IndexOf(".")
            If k < 0 OrElse d < 0 OrElse d > k Then Continue Do
            If Not forms.ContainsKey(s.Substring(0, d)) Then Continue Do
            ' Controls.Find with True also searches nested containers, which matches the recursive
            ' naming in WriteControls. The first match wins.
            Dim found() As Control = forms(s.Substring(0, d)).Controls.Find(s.Substring(d + 1, k - d - 1), True)
            If found.Length = 0 Then Continue Do
            Dim c As Control = found(0), v As String = s.Substring(k + 1)
            Try
                If TypeOf c Is TextBox Then
                    c.Text = v.Replace("\n", vbCrLf)
                ElseIf TypeOf c Is CheckBox Then
                    CType(c, CheckBox).Checked = CBool(v)
                ElseIf TypeOf c Is RadioButton Then
                    CType(c, RadioButton).Checked = CBool(v)
                ElseIf TypeOf c Is ComboBox Then
                    CType(c, ComboBox).SelectedIndex = CInt(v)
                ElseIf TypeOf c Is NumericUpDown Then
                    CType(c, NumericUpDown).Value = CDec(v)
                ElseIf TypeOf c Is TrackBar Then
                    CType(c, TrackBar).Value = CInt(v)
                End If
            Catch ex As Exception
                ' A value the control no longer accepts keeps the control as it is.
            End Try
        Loop
        Return 0
    End Function

    ''' <summary>
    ''' Section names not listed here are read past and ignored.
    ''' </summary>
    Private Sub LoadSection(ByVal name As String, ByVal rows As List(Of String))
        Select Case name
            Case "frmTexture.DensityMap"
                Dim tmp As String = Path.GetTempFileName()
                File.WriteAllLines(tmp, rows.ToArray)
                frmTexture.ReadDensityFile(tmp)
                File.Delete(tmp)
            Case "frmTexture.dgvVar"
                ' After the button's click handler runs, saved values are copied only into rows
                ' dgvVar then has, and only from column 1 on.
                frmTexture.btnLoadVar.PerformClick()
                For j As Integer = 0 To Math.Min(rows.Count, frmTexture.dgvVar.RowCount) - 1
                    Dim v() As String = rows(j).Split(vbTab)
                    For i As Integer = 1 To Math.Min(v.Length, frmTexture.dgvVar.ColumnCount) - 1
                        frmTexture.dgvVar(i, j).Value = v(i)
                    Next
                Next
            Case "frmTarget.dgvTarget", "frmTarget.dgvWeight", "frmTarget.ctrlUnused"
                If rows.Count = 0 Then Exit Sub
                ' The column count comes from the first row with trailing tabs removed;
                ' "1\t2\t3\t" gives 3. Shorter later rows leave zeros, and extra values in longer
                ' rows are dropped.
                Dim nx As Integer = rows(0).TrimEnd(vbTab).Split(vbTab).Length
                Dim a(nx - 1, rows.Count - 1) As Double
                For j As Integer = 0 To rows.Count - 1
                    Dim v() As String = rows(j).TrimEnd(vbTab).Split(vbTab)
                    For i As Integer = 0 To Math.Min(nx, v.Length) - 1
                        a(i, j) = CDbl(v(i))
                    Next
                Next
                ' The numbers are converted with CInt, which rounds; for example, 0.6 becomes 1.
                If name = "frmTarget.ctrlUnused" Then
                    Dim u(nx - 1, rows.Count - 1) As Integer
                    For i As Integer = 0 To nx - 1
                        For j As Integer = 0 To rows.Count - 1
                            u(i, j) = CInt(a(i, j))
                        Next
                    Next
                    frmTarget.ctrlUnused.SetArrayData(u)
                Else
                    Dim g As ctrlGrid.ctrlGridView = If(name = "frmTarget.dgvTarget", frmTarget.dgvTarget, frmTarget.dgvWeight)
                    ' The drawn cell sizes are read before SetValue and put back only when their
                    ' count still fits the loaded map. A map of the same shape therefore keeps its
                    ' cell sizes.
                    Dim w() As Double = g.GetCellDrawnWidth(), h() As Double = g.GetCellDrawnHeight()
                    g.SetValue(a)
                    If w IsNot Nothing AndAlso w.Length = nx Then g.SetCellDrawnWidth(w)
                    If h IsNot Nothing AndAlso h.Length = rows.Count Then g.SetCellDrawnHeight(h)
                End If
        End Select
    End Sub
End Module
