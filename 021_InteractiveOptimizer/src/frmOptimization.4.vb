' Runs scheme text as a sequence of statements and handles the operand grid's editing, by which
' each row's operand type in column 0 chooses the editor dialog opened from columns 4 and 5.
' ExecuteScheme creates the shared mTP object on first use and sends it statements that the scheme
' parser cannot evaluate, either as a scheme file to load or as a command. Grid clicks open the
' candela, irradiance, CIE or region editor and write the result back as text into the current
' cell, with the conversion routines building that text from the editor's control points. The
' Check routines scan the grid, confirm each referenced entity exists in mTP, and rebuild one
' distinct entity list per operand type, so mTP must exist before they run.
Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

#Region "Scheme Handling"

    ''' <summary>
    ''' Splits the text into statements and runs each one in order; any exception thrown here,
    ''' including one from a variable evaluation, leaves the method and skips the statements that
    ''' follow it.
    ''' </summary>
    Private Sub ExecuteScheme(ByVal scheme As String)
        ' Empty text returns before mTP is created.
        If scheme = "" Then Exit Sub
        ' Both steps update the parameter itself, so line ends become separators: "a" & vbCrLf &
        ' "b" becomes "a" & vbCr & ";b" and then "a;b".
        Scheme = scheme.Replace(vbLf, ";")
        Scheme = scheme.Replace(vbCr, "")
        Dim str() As String = scheme.Split(";")
        Dim ob As Object
        Dim cmd As String
        Dim ee As Exception
        ' mTP is created once and kept, and SimulationDone is attached only at that point, so
        ' later calls never attach the handler twice.
        If mTP Is Nothing Then
            mTP = New clsTPBasicClass.clsTPBasicClass(True, True)
            AddHandler mTP.EventTriggered, AddressOf SimulationDone
        End If
        For i As Integer = 0 To UBound(str)
            ' Empty statements from doubled separators or trailing line ends are skipped.
            If str(i).Length > 0 Then
                Try
                    ' A statement is tried as an expression first; only when the parser throws is
                    ' it treated as command text below.
                    ob = Declarations.SchemeParser.Evaluate(str(i))
                Catch ee
                    ' Mid is 1-based, and the loop stops before the last character. That character
                    ' is appended after the loop, unless it was the closing "$" of a variable.
                    str(i) = str(i).Trim(" ")
                    ' A statement made only of spaces is skipped after trimming.
                    If str(i).Length = 0 Then Continue For

                    cmd = ""
                    Dim j As Integer = 1
                    While j < str(i).Length
                        ' Text between a pair of "$" is evaluated and its value put in its place.
                        ' For "set $a$ 1" with a giving 5, j reaches 5, exp is "a", j moves on to
                        ' 8, and the result is "set 5 1".
                        If Mid(str(i), j, 1) = "$" Then  ' Found a variable
                            Dim exp As String = ""
                            Dim k As Integer = j + 1
                            Dim found As Boolean = False
                            While k <= str(i).Length
                                If Mid(str(i), k, 1) = "$" Then
                                    exp = Mid(str(i), j + 1, k - j - 1)
                                    ob = Declarations.SchemeParser.Evaluate(exp)
                                    ' String values are wrapped in double quotes, so "set $a$ 1"
                                    ' with a giving x becomes set "x" 1; any other value is
                                    ' written with ToString.
                                    If TypeOf (ob) Is String Then
                                        cmd = cmd + """" + ob + """"c
                                    Else
                                        cmd = cmd & ob.ToString
                                    End If
                                    ' Setting k past the length ends the search at the first closing
                                    ' "$".
                                    k = str(i).Length + 1
                                    found = True
                                    j = j + exp.Length + 1
                                Else
                                    k = k + 1
                                End If
                            End While
                            ' A "$" with no closing "$" after it is copied as a plain character
                            ' and the scan goes on from the next one.
                            If Not found Then
                                cmd = cmd & Mid(str(i), j, 1)
                                j = j + 1
                            Else
                                j = j + 1
                            End If
                        Else
                            cmd = cmd & Mid(str(i), j, 1)
                            j = j + 1
                        End If
                    End While
                    If j = str(i).Length Then cmd = cmd & Mid(str(i), j, 1)
                    str(i) = cmd
                    ' Text wrapped in double quotes names a scheme file, and the quotes are
                    ' stripped before the file is checked and loaded.
                    If Mid(str(i), 1, 1) = Chr(&H22) Then
                        If Mid(str(i), Len(str(i)), 1) = Chr(&H22) Then
                            Dim schemefile As String = Mid(str(i), 2, Len(str(i)) - 2)
                            If My.Computer.FileSystem.FileExists(schemefile) Then
                                mTP.LoadScheme(schemefile)
                            Else
                                ' Statement numbers in these messages start at 1, so the first
                                ' statement is reported as "Ln1".
                                Throw New Exception("Ln" & (i + 1).ToString & ", cannot find the specific scheme file.")
                            End If
                        Else
                            Throw New Exception("Ln" & (i + 1).ToString & ", symtex error of scheme file name")
                        End If
                    Else
                        Dim tmp As String = str(i)
                        tmp = Replace(tmp, "\", "\\")
                        ' Everything else is passed to mTP as a command; it is the substituted
                        ' str(i) that is sent.
                        mTP.SendCommand(str(i))
                    End If
                End Try
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Header clicks, which have a negative RowIndex, are ignored. The editors read from and write
    ''' to the grid's current cell, and the text format depends on the row's type in column 0.
    ''' </summary>
    Private Sub dgvOperand_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvOperand.CellClick
        If e.RowIndex < 0 Then Exit Sub
        If e.ColumnIndex = 5 Then '   handle targetform
            If dgvOperand.Item(0, e.RowIndex).Value = "Can Profile" Then

                ' The chart is reset to a -180 to 180 range with default points before a non-empty
                ' cell is handed to ConvertStringToCandelaTarget.
                frmCandelaTargetEditor.CtlChartClicker1.LowBound = -180.0
                frmCandelaTargetEditor.CtlChartClicker1.HiBound = 180.0
                frmCandelaTargetEditor.CtlChartClicker1.StartWithDefault(New PointF(-180, 0), New PointF(180, 1))

                If dgvOperand.CurrentCell.Value <> "" Then ConvertStringToCandelaTarget()
                frmCandelaTargetEditor.ShowDialog()
                ' The cell is rewritten from the editor's control points after the dialog closes;
                ' if the editor returns no points, the cell is left as it was.
                ConvertCandelaTargetToString()
            ElseIf dgvOperand.Item(0, e.RowIndex).Value = "Irr Profile" Then  'Irradiance map
                ' Here the range is -0.5 to 0.5, and the defaults are set before any stored text
                ' is converted.
                frmIrradianceTargetEditor.CtlChartClicker1.LowBound = -0.5
                frmIrradianceTargetEditor.CtlChartClicker1.HiBound = 0.5
                frmIrradianceTargetEditor.CtlChartClicker1.StartWithDefault(New PointF(-0.5, 0), New PointF(0.5, 1))
                Dim pnt() As PointF = frmCandelaTargetEditor.CtlChartClicker1.GetCtrlPnt
                If dgvOperand.CurrentCell.Value <> "" Then ConvertStringToIrradianceTarget()
                pnt = frmIrradianceTargetEditor.CtlChartClicker1.GetCtrlPnt
                frmIrradianceTargetEditor.ShowDialog()
                ConvertIrradianceTargetToString()
            ElseIf dgvOperand.Item(0, e.RowIndex).Value = "CIExy" Then
                ' The cell holds text such as "(0.31,0.33)"; the parentheses are stripped and the
                ' two numbers are parsed in invariant culture, so the decimal point does not
                ' follow the user's locale.
                frmCIESelector.ctrlCIEPlot.CIEType = ctrlColorCalculator.ctrlColorCalculator.CIETypes.CIExy
                If dgvOperand.CurrentCell.Value <> "" Then
                    Dim tmp As String = dgvOperand.CurrentCell.Value
                    tmp = tmp.Replace("(", "")
                    tmp = tmp.Replace(")", "")
                    Dim str() As String = tmp.Split(",")
                    ' Text that does not split into exactly two parts ends the handler without
                    ' opening the dialog, and the EndEdit at the end is skipped as well.
                    If str.Length <> 2 Then Exit Sub
                    frmCIESelector.UpdateCIEValue(New PointF(Single.Parse(str(0), Globalization.CultureInfo.InvariantCulture), Single.Parse(str(1), Globalization.CultureInfo.InvariantCulture)))
                End If
                frmCIESelector.ShowDialog()
                ' An empty PointF counts as no selection, so a chosen point of (0,0) leaves the
                ' cell unchanged.
                If frmCIESelector.SelectedCIEPos <> Nothing Then
                    With frmCIESelector.SelectedCIEPos
                        dgvOperand.CurrentCell.Value = "(" + .X.ToString(Globalization.CultureInfo.InvariantCulture) + "," + .Y.ToString(Globalization.CultureInfo.InvariantCulture) + ")"
                    End With
                End If
            ElseIf dgvOperand.Item(0, e.RowIndex).Value = "CIEu'v'" Then
                ' Same flow as the CIExy branch, with the plot switched to u'v' coordinates.
                frmCIESelector.ctrlCIEPlot.CIEType = ctrlColorCalculator.ctrlColorCalculator.CIETypes.CIEupvp
                If dgvOperand.CurrentCell.Value <> "" Then
                    Dim tmp As String = dgvOperand.CurrentCell.Value
                    tmp = tmp.Replace("(", "")
                    tmp = tmp.Replace(")", "")
                    Dim str() As String = tmp.Split(",")
                    If str.Length <> 2 Then Exit Sub
                    frmCIESelector.UpdateCIEValue(New PointF(Single.Parse(str(0), Globalization.CultureInfo.InvariantCulture), Single.Parse(str(1), Globalization.CultureInfo.InvariantCulture)))
                End If
                frmCIESelector.ShowDialog()
                If frmCIESelector.SelectedCIEPos <> Nothing Then
                    With frmCIESelector.SelectedCIEPos
                        dgvOperand.CurrentCell.Value = "(" + .X.ToString(Globalization.CultureInfo.InvariantCulture) + "," + .Y.ToString(Globalization.CultureInfo.InvariantCulture) + ")"
                    End With
                End If
            End If
        ElseIf e.ColumnIndex = 4 Then    '   handle region selector
            If dgvOperand.Item(0, e.RowIndex).Value = "Flux" Then
                ' OperationMode 1 is used for Flux rows and 0 for the CIE rows; an empty cell
                ' resets the editor instead of loading a region.
                frmLocationEditor.OperationMode = 1
                If dgvOperand.CurrentCell.Value <> "" Then
                    frmLocationEditor.SelectedRegion = dgvOperand.CurrentCell.Value.ToString
                Else
                    frmLocationEditor.Reset()
                End If
                frmLocationEditor.ShowDialog()
                dgvOperand.CurrentCell.Value = frmLocationEditor.SelectedRegion
            ElseIf dgvOperand.Item(0, e.RowIndex).Value = "CIExy" OrElse dgvOperand.Item(0, e.RowIndex).Value = "CIEu'v'" Then
                frmLocationEditor.OperationMode = 0
                If dgvOperand.CurrentCell.Value <> "" Then
                    frmLocationEditor.SelectedRegion = dgvOperand.CurrentCell.Value.ToString
                Else
                    frmLocationEditor.Reset()
                End If
                frmLocationEditor.ShowDialog()
                dgvOperand.CurrentCell.Value = frmLocationEditor.SelectedRegion
            End If
        End If
        ' Commits the value written into the cell and redraws the grid.
        dgvOperand.EndEdit()
        dgvOperand.Update()
    End Sub

    ''' <summary>
    ''' Turns the candela editor's control points into text through ArrayToString, with X as angle
    ''' and Y as value. Mirrored points keep only the X &gt;= 0 half and produce two planes, while
    ''' other points produce one plane at the selected angle.
    ''' </summary>
    Private Sub ConvertCandelaTargetToString()
        Dim pnt As PointF() = frmCandelaTargetEditor.ControlPoint
        If pnt Is Nothing Then Exit Sub
        If frmCandelaTargetEditor.CtlChartClicker1.IsAllMirrorPnt Then
            ' The half is sized as (n+1)\2, so for mirrored points -90, -45, 0, 45, 90 it holds 3
            ' slots: 0, 45 and 90.
            Dim angPnt(((pnt.Length + 1) \ 2) - 1) As Double
            Dim val(1, ((pnt.Length + 1) \ 2) - 1) As Double
            Dim ang(1) As Double
            Dim start As Double = Double.Parse(CStr(frmCandelaTargetEditor.InteractiveAngularSelector1.SelectedID))
            ' The second plane lies opposite the selected one. A start of 270 gives (270+180) Mod
            ' 360 = 90, so ang becomes {90, 270}, sorted ascending.
            Dim [end] As Double = (start + 180) Mod 360
            ang(0) = Math.Min(start, [end])
            ang(1) = Math.Max(start, [end])
            Dim cnt As Integer = 0
            For i As Integer = 0 To UBound(pnt)
                If pnt(i).X >= 0 Then
                    angPnt(cnt) = pnt(i).X
                    val(0, cnt) = pnt(i).Y
                    ' Both planes get the same value, because the profile is mirrored.
                    val(1, cnt) = pnt(i).Y
                    cnt = cnt + 1
                End If
            Next
            ' When no point lies at angle 0, one is added at the front with the value of the first
            ' point. Points at -60, -20, 20 and 60 give {20, 60}, which becomes {0, 20, 60} with
            ' the value at 0 copied from 20.
            If angPnt(0) <> 0 Then
                ' val is resized first, while angPnt.Length is still the old count, so both arrays
                ' grow by exactly one. Doing it the other way round would make val one slot too
                ' long.
                ReDim Preserve val(1, angPnt.Length)
                ReDim Preserve angPnt(angPnt.Length)
                For i As Integer = angPnt.Length - 1 To 1 Step -1
                    angPnt(i) = angPnt(i - 1)
                    val(0, i) = val(0, i - 1)
                    val(1, i) = val(1, i - 1)
                Next
                angPnt(0) = 0
                val(0, 0) = val(0, 1)
                val(1, 0) = val(1, 1)
            End If
            Dim str As String = ArrayToString(angPnt, ang, val)
            dgvOperand.CurrentCell.Value = str
        Else
            ' Every point is kept, in editor order, as a single plane at the selected angle.
            Dim angPnt(pnt.Length - 1) As Double
            Dim val(0, pnt.Length - 1) As Double
            Dim ang(0) As Double
            ang(0) = Double.Parse(CStr(frmCandelaTargetEditor.InteractiveAngularSelector1.SelectedID))
            Dim cnt As Integer = 0
            For i As Integer = 0 To UBound(pnt)
                angPnt(cnt) = pnt(i).X
                val(0, cnt) = pnt(i).Y
                cnt = cnt + 1
            Next
            Dim str As String = ArrayToString(angPnt, ang, val)
            dgvOperand.CurrentCell.Value = str
        End If
    End Sub

    ''' <summary>
    ''' Writes the irradiance editor's cross position, its direction ("H" when horizontal, otherwise
    ''' "V") and the control points, with X as location and Y as value, into the current cell
    ''' through ArrayToString.
    ''' </summary>
    Private Sub ConvertIrradianceTargetToString()
        Dim pnt As PointF() = frmIrradianceTargetEditor.ControlPoint
        If pnt Is Nothing Then Exit Sub
        Dim x As Double = frmIrradianceTargetEditor.CrossPosition.X
        Dim y As Double = frmIrradianceTargetEditor.CrossPosition.Y
        Dim dir As String
        If frmIrradianceTargetEditor.Horizontal Then
            dir = "H"
        Else
            dir = "V"
        End If
        Dim locationPnt As Double() = New Double(UBound(pnt)) {}
        Dim pccsPnt As Double() = New Double(UBound(pnt)) {}
        For i As Integer = 0 To UBound(pnt)
            locationPnt(i) = pnt(i).X
            pccsPnt(i) = pnt(i).Y
        Next
        Dim str As String = ArrayToString(x, y, dir, locationPnt, pccsPnt)
        dgvOperand.CurrentCell.Value = str
    End Sub

    Private Sub dgvOperand_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvOperand.CellValueChanged
        ' Runs only while mManualUpdate is set, so changes made while that flag is off do not
        ' reset the row.
        If Not mManualUpdate Then Exit Sub
        If dgvOperand.CurrentCell Is Nothing Then Exit Sub
        ' Changing the type in column 0 refills the column 1 choices and clears columns 4 and 5,
        ' because their text was built for the old type's editor.
        If dgvOperand.CurrentCell.ColumnIndex = 0 Then
            Dim cbo As DataGridViewComboBoxCell = DirectCast(dgvOperand.Item(dgvOperand.CurrentCell.ColumnIndex + 1, dgvOperand.CurrentCell.RowIndex), DataGridViewComboBoxCell)
            InitComboCell(cbo)          '   update the contents
            dgvOperand(5, e.RowIndex).Value = ""
            dgvOperand(4, e.RowIndex).Value = ""
        End If
    End Sub

    Private Sub dgvOperand_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOperand.CurrentCellDirtyStateChanged
        ' Commits each edit at once, so a combo box selection raises CellValueChanged immediately
        ' and does not wait until the cell loses focus.
        dgvOperand.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub dgvOperand_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvOperand.RowsAdded
        ' Rows can be added before the columns exist; the check keeps the write to column 2 from
        ' running then.
        If dgvOperand.ColumnCount < 3 Then Exit Sub
        ' Each new row starts with "1.0" in column 2.
        dgvOperand.Item(2, e.RowIndex).Value = "1.0"
    End Sub

    ''' <summary>
    ''' Returns the index of the first "Irr Profile" or "Flux" row whose column 3 entity is blank or
    ''' unknown to mTP, or -1 when every row passes. On a -1 result, mIrrmaplist holds each distinct
    ''' entity once, in order of first use. It stays Nothing when no row matches, and is left partly
    ''' built when the scan stops early.
    ''' </summary>
    Private Function CheckIrrmapList() As Integer
        mIrrmaplist = Nothing
        For i As Integer = 0 To dgvOperand.RowCount - 1
            Dim cbo As DataGridViewComboBoxCell = DirectCast(dgvOperand.Item(0, i), DataGridViewComboBoxCell)
            If cbo.Value = "Irr Profile" Or cbo.Value = "Flux" Then
                Dim txt As DataGridViewTextBoxCell = DirectCast(dgvOperand.Item(3, i), DataGridViewTextBoxCell)
                Dim entity As String = CStr(txt.Value)
                ' A Nothing value compares equal to "" in VB, so the first test already catches a
                ' blank or missing cell.
                If entity = "" Or entity Is Nothing Then Return i
                If Not mTP.EntityExists(entity) Then Return i
                If mIrrmaplist IsNot Nothing Then
                    Dim found As Boolean = False
                    For j As Integer = 0 To mIrrmaplist.Length - 1
                        If mIrrmaplist(j) = entity Then
                            found = True
                            ' Setting j to Length ends the search once the entity is found,
                            ' because Next then moves past the upper bound.
                            j = mIrrmaplist.Length
                        End If
                    Next
                    If Not found Then
                        ReDim Preserve mIrrmaplist(mIrrmaplist.Length)
                        mIrrmaplist(UBound(mIrrmaplist)) = entity
                    End If
                Else
                    ReDim mIrrmaplist(0)
                    mIrrmaplist(0) = entity
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same scan as CheckIrrmapList, for "CIEu'v'" rows only, building mCIEuvmaplist.
    ''' </summary>
    Private Function CheckCIEuvmapList() As Integer
        mCIEuvmaplist = Nothing
        For i As Integer = 0 To dgvOperand.RowCount - 1
            Dim cbo As DataGridViewComboBoxCell = DirectCast(dgvOperand.Item(0, i), DataGridViewComboBoxCell)
            If cbo.Value = "CIEu'v'" Then
                Dim txt As DataGridViewTextBoxCell = DirectCast(dgvOperand.Item(3, i), DataGridViewTextBoxCell)
                Dim entity As String = CStr(txt.Value)
                If entity = "" Or entity Is Nothing Then Return i
                If Not mTP.EntityExists(entity) Then Return i
                If mCIEuvmaplist IsNot Nothing Then
                    Dim found As Boolean = False
                    For j As Integer = 0 To mCIEuvmaplist.Length - 1
                        If mCIEuvmaplist(j) = entity Then
                            found = True
                            j = mCIEuvmaplist.Length
                        End If
                    Next
                    If Not found Then
                        ReDim Preserve mCIEuvmaplist(mCIEuvmaplist.Length)
                        mCIEuvmaplist(UBound(mCIEuvmaplist)) = entity
                    End If
                Else
                    ReDim mCIEuvmaplist(0)
                    mCIEuvmaplist(0) = entity
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same scan as CheckIrrmapList, for "CIExy" rows only, building mCIExymaplist.
    ''' </summary>
    Private Function CheckCIExymapList() As Integer
        mCIExymaplist = Nothing
        For i As Integer = 0 To dgvOperand.RowCount - 1
            Dim cbo As DataGridViewComboBoxCell = DirectCast(dgvOperand.Item(0, i), DataGridViewComboBoxCell)
            If cbo.Value = "CIExy" Then
                Dim txt As DataGridViewTextBoxCell = DirectCast(dgvOperand.Item(3, i), DataGridViewTextBoxCell)
                Dim entity As String = CStr(txt.Value)
                If entity = "" Or entity Is Nothing Then Return i
                If Not mTP.EntityExists(entity) Then Return i
                If mCIExymaplist IsNot Nothing Then
                    Dim found As Boolean = False
                    For j As Integer = 0 To mCIExymaplist.Length - 1
                        If mCIExymaplist(j) = entity Then
                            found = True
                            j = mCIExymaplist.Length
                        End If
                    Next
                    If Not found Then
                        ReDim Preserve mCIExymaplist(mCIExymaplist.Length)
                        mCIExymaplist(UBound(mCIExymaplist)) = entity
                    End If
                Else
                    ReDim mCIExymaplist(0)
                    mCIExymaplist(0) = entity
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Scans "Can Profile" rows like the other checks, but a blank entity is allowed: it is stored
    ''' in mCandelalist as "" (once) and only a non-blank name that mTP does not know fails the row.
    ''' </summary>
    Private Function CheckCandelaList() As Integer
        mCandelalist = Nothing
        For i As Integer = 0 To dgvOperand.RowCount - 1
            Dim cbo As DataGridViewComboBoxCell = DirectCast(dgvOperand.Item(0, i), DataGridViewComboBoxCell)
            If cbo.Value = "Can Profile" Then
                Dim txt As DataGridViewTextBoxCell = DirectCast(dgvOperand.Item(3, i), DataGridViewTextBoxCell)
                Dim entity As String = ""
                If txt.Value IsNot Nothing Then entity = txt.Value.ToString
                If entity <> "" AndAlso Not mTP.EntityExists(entity) Then Return i
                If mCandelalist IsNot Nothing Then
                    Dim found As Boolean = False
                    For j As Integer = 0 To mCandelalist.Length - 1
                        If mCandelalist(j) = entity Then
                            found = True
                            j = mCandelalist.Length
                        End If
                    Next
                    If Not found Then
                        ReDim Preserve mCandelalist(mCandelalist.Length)
                        mCandelalist(UBound(mCandelalist)) = entity
                    End If
                Else
                    ReDim mCandelalist(0)
                    mCandelalist(0) = entity
                End If
            End If
        Next
        Return -1
    End Function

End Class
