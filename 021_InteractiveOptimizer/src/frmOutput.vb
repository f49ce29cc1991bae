''' <summary>
''' Lets the user choose which drawn objects become solids in a TP document, how each is built and
''' which material it gets, then generates them row by row. UpdateOutputGrid fills one grid row per
''' object from frmEditor2.CtrlDrawer1.ObjectInfo, with the material catalogs read from the database
''' at TPDBPath. CellValueChanged keeps dependent cells in step: it refills the property list when
''' the catalog changes, and swaps the column-6 cell between a text box and a combo box when the
''' creation mode changes. btnGenerate_Click reads the rows back, parses column 6 according to the
''' mode, calls the matching CtrlDrawer1 generator and sends an apply-material command. Column
''' widths live in dgvOutputWidth, and closing only hides the form, so the widths survive between
''' showings.
''' </summary>
Public Class frmOutput
    ''' <summary>
    ''' Widths of the seven grid columns by index; filled with defaults on first load, updated
    ''' whenever the user resizes a column and reapplied by AdjustGridWidth.
    ''' </summary>
    Public dgvOutputWidth() As Integer
    Private Sub btnGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerate.Click
        'Generate the object in the 3D space.
        'First check if we have a sollator document to load to.
        Dim tp As clsTPBasicClass.clsTPBasicClass
        Try
            ' Connecting to TP can throw in the constructor; the message is shown and nothing is
            ' generated.
            tp = New clsTPBasicClass.clsTPBasicClass(True, True)
        Catch ex As Exception
            MsgBox(ex.Message, , "Error")
            Exit Sub
        End Try
        If tp.GetActiveDoc() < 0 Then
            '//If active document is -1 then open a new document
            tp.NewDoc()
        End If

        'Then make we have enough data in the table
        Dim i As Integer
        Dim combo As DataGridViewComboBoxCell
        ' Rows are walked with a 1-based counter, so every cell access uses i - 1. Any Exit Sub
        ' below ends the whole run, and objects from earlier rows stay generated.
        For i = 1 To dgvOutput.RowCount
            If dgvOutput.Item(0, i - 1).Value Then
                'We only output those marked out
                Dim objid As Integer
                Dim objname As String
                objid = dgvOutput.Item(1, i - 1).Value
                ' objname stays empty when the mode cell holds none of the four cases handled
                ' below.
                objname = ""
                combo = dgvOutput.Item(5, i - 1)
                ' Compared in lower case against the items Load puts in column 5, so "Radial
                ' symmetry" matches "radial symmetry".
                Select Case LCase(combo.Value)
                    Case "radial symmetry"
                        Dim steps As Integer = 0
                        ' An empty or non-numeric steps cell makes the conversion throw, which is
                        ' caught and treated as 0 steps.
                        Try
                            steps = dgvOutput.Item(6, i - 1).Value
                        Catch ex As Exception
                            steps = 0
                        End Try
                        objname = frmEditor2.CtrlDrawer1.GenerateObjectInTP(objid, dgvOutput.Item(2, i - 1).Value.ToString, steps)
                    Case "biaxial"
                        If (dgvOutput.Item(6, i - 1).Value Is Nothing) Then
                            MsgBox("Biaxial solid needs linked object to be merged when creating, please check.", , "Error")
                            Exit Sub
                        End If
                        Try
                            Dim length As Integer
                            ' The combo text has the form "Object <ID>" built in CellValueChanged;
                            ' Mid from position 8 skips the seven characters "Object ", so "Object
                            ' 5" yields 5. That linked object ID is what goes in as the second
                            ' argument.
                            length = Integer.Parse(Mid(dgvOutput.Item(6, i - 1).Value.ToString(), 8))
                            objname = frmEditor2.CtrlDrawer1.GenerateBiaxialObjectInTP(objid, length, dgvOutput.Item(2, i - 1).Value.ToString())
                        Catch ex As Exception
                            '//Can't find existing part ID then throw an error message
                            MsgBox("Unable to link the secondary object, please check.", , "Error")
                            Exit Sub
                        End Try
                    Case "extrusion"
                        Dim length As Single
                        Try
                            ' The default text "10" set in CellValueChanged parses to 10.0; empty
                            ' or non-numeric text throws and stops generation.
                            length = Single.Parse(dgvOutput.Item(6, i - 1).Value)
                        Catch ex As Exception
                            '//Invalid length then throw an error message
                            MsgBox("Invalid length to create the extruded object, please check.", , "Error")
                            Exit Sub
                        End Try
                        objname = frmEditor2.CtrlDrawer1.GenerateExtrudeObjectInTP(objid, length, dgvOutput.Item(2, i - 1).Value.ToString())
                    Case "revolve"
                        'We will need two pieces of information: The segment ID of the segment being revolved, and the axis
                        Dim pos, SegmentID As Integer
                        If dgvOutput.Item(6, i - 1).Value Is Nothing Then
                            MsgBox("Revolve solid needs to specify a line within the same object as the axis of revolving, please check.", , "Error")
                            Exit Sub
                        End If

                        ' Items read "Segment <ID> @ Object <ObjectID>"; the position of "@" marks
                        ' where the segment ID ends.
                        pos = InStr(dgvOutput.Item(6, i - 1).Value.ToString, "@")
                        If (pos = 0) Then   'Invalid character
                            MsgBox("Unexpected string for specifying the segment ID, please check.", , "Error")
                            Exit Sub
                        End If
                        Try
                            ' Trace for "Segment 12 @ Object 3": "@" is at 12, so Mid(s, 8, 4)
                            ' gives " 12 ", and Integer.Parse accepts the surrounding spaces and
                            ' returns 12.
                            SegmentID = Integer.Parse(Mid(dgvOutput.Item(6, i - 1).Value.ToString(), 8, pos - 8))
                            objname = frmEditor2.CtrlDrawer1.GenerateRevolveObjectInTP(objid, SegmentID, dgvOutput.Item(2, i - 1).Value.ToString())
                        Catch ex As Exception
                            '//Invalid axis or failed generation then throw an error message
                            MsgBox("Unable to create the revolved object, please check.", , "Error")
                            Exit Sub
                        End Try
                End Select
                ' Material is applied only when both the catalog and the property cells hold text;
                ' otherwise the solid is left as generated.
                If (Not dgvOutput.Item(3, i - 1).Value Is Nothing) AndAlso (dgvOutput.Item(3, i - 1).Value.ToString <> "") AndAlso (Not dgvOutput.Item(4, i - 1).Value Is Nothing) AndAlso (dgvOutput.Item(4, i - 1).Value.ToString <> "") Then
                    '//Apply the matrials if all inputs are ok
                    Dim command As String = ""
                    ' Builds a Scheme expression that finds the new solid by the name the
                    ' generator returned and applies the catalog and property to it. Each string
                    ' goes through EscapeSchemeString so that a quote inside a name cannot end the
                    ' literal early.
                    command = "(property:apply-material (entity:get-by-name """ & EscapeSchemeString(objname) & """) """ & EscapeSchemeString(dgvOutput.Item(3, i - 1).Value.ToString) & """ """ & EscapeSchemeString(dgvOutput.Item(4, i - 1).Value.ToString) & """)"
                    tp.SendCommand(command)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Escapes a value for use inside a double-quoted Scheme string literal; Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Function EscapeSchemeString(ByVal value As String) As String
        If value Is Nothing Then Return ""
        ' Backslashes are doubled before quotes are escaped; the other order would also double the
        ' backslash added for each quote. Example: C:\a "b" becomes C:\\a \"b\".
        Return value.Replace("\", "\\").Replace("""", "\""")
    End Function

    Private Sub frmOutput_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Cancel the user's closing but hide it instead
        If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        ' Only a close started by the user is cancelled and turned into hiding, so the form and
        ' its grid survive for the next showing; other close reasons proceed normally.
        e.Cancel = True
        Me.Visible = False
    End Sub

    Private Sub frmOutput_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Adjust the grid and table
        Dim i As Integer

        '//First check if we have the gridwidth data
        If (dgvOutputWidth Is Nothing) Then
            ' ReDim(6) gives indexes 0 to 6, one per column added below; the checkbox and ID
            ' columns default to 60 and the rest to 100.
            ReDim dgvOutputWidth(6)
            dgvOutputWidth(0) = 60
            dgvOutputWidth(1) = 60
            For i = 2 To 6
                dgvOutputWidth(i) = 100
            Next
        End If

        '//Then setup the grid and the columns
        With Me.dgvOutput
            ' Columns are rebuilt in a fixed order that every handler indexes by: 0 output flag, 1
            ' object ID, 2 name, 3 catalog, 4 property, 5 creation mode, 6 mode-dependent
            ' parameter.
            .Columns.Clear()
            .RowHeadersVisible = False
            .Columns.AddRange(New DataGridViewColumn() {New DataGridViewCheckBoxColumn, New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn, New DataGridViewComboBoxColumn, New DataGridViewComboBoxColumn, New DataGridViewComboBoxColumn, New DataGridViewTextBoxColumn})
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            ' Rows come only from UpdateOutputGrid, so the user cannot add a blank row.
            .AllowUserToAddRows = False

            .Columns(0).Width = dgvOutputWidth(0)
            .Columns(0).Name = "Output?"
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            .Columns(1).Width = dgvOutputWidth(1)
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(1).Name = "Object ID"
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(1).ReadOnly = False

            .Columns(2).Width = dgvOutputWidth(2)
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(2).Name = "Name"
            .Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(3).Width = dgvOutputWidth(3)
            .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(3).Name = "Mat. Catalog"
            .Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(4).Width = dgvOutputWidth(4)
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(4).Name = "Mat. Property"
            .Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(5).Width = dgvOutputWidth(5)
            .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(5).Name = "Creation mode"
            .Columns(5).SortMode = DataGridViewColumnSortMode.NotSortable
            Dim tcb As DataGridViewComboBoxColumn
            ' These item texts, after LCase, must match the Select Case labels in
            ' btnGenerate_Click and CellValueChanged.
            tcb = .Columns(5)
            tcb.Items.Clear()
            tcb.Items.Add("Radial symmetry")
            tcb.Items.Add("Biaxial")
            tcb.Items.Add("Extrusion")
            tcb.Items.Add("Revolve")

            .Columns(6).Width = dgvOutputWidth(6)
            .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The header starts as Steps to fit the default first mode; CellValueChanged renames
            ' it for each mode.
            .Columns(6).Name = "Steps"
            .Columns(6).SortMode = DataGridViewColumnSortMode.NotSortable

        End With

    End Sub
    Public Sub UpdateOutputGrid()
        ' No rebuilding happens while gSystemBooting is set.
        If gSystemBooting Then Exit Sub
        'Build the grid for object export
        Dim i As Integer
        Dim objinfo As ctrlDrawer.cObjectInfo
        With dgvOutput
            i = 0
            ' The grid is rebuilt from scratch, so choices made earlier in any row are lost on
            ' each call.
            .Rows.Clear()
            '//Get the TP catalog name
            Dim tp As New cTPSQLDB.cTPSQLDB(TPDBPath)
            Dim list As String() = tp.GetMaterialCatalogs()
            For Each objinfo In frmEditor2.CtrlDrawer1.ObjectInfo
                .Rows.Add()
                .Item(0, i).Value = True
                .Item(1, i).Value = objinfo.ID
                ' The default name uses the row index, not the object ID, so rows are named Object
                ' 0, Object 1 and so on.
                .Item(2, i).Value = "Object " & i
                Dim combo As DataGridViewComboBoxCell
                combo = .Item(3, i)
                combo.Value = Nothing
                combo.Items.Clear()
                For j As Integer = 0 To list.Length - 1
                    combo.Items.Add(list(j))
                Next
                combo = .Item(5, i)
                ' Selecting the first item, Radial symmetry, raises CellValueChanged for column 5,
                ' which puts a text cell holding 0 steps into column 6.
                combo.Value = combo.Items(0)
                i = i + 1
            Next
        End With
    End Sub

    Private Sub dgvOutput_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvOutput.CellValueChanged
        If (e.ColumnIndex = 3) Then
            '//Mateiral catalog
            Dim tp As New cTPSQLDB.cTPSQLDB(TPDBPath)
            Dim matname As String
            Dim cb As DataGridViewComboBoxCell
            Dim input As String()
            Dim i As Integer
            ' Convert.ToString turns a Nothing value into an empty string, so a cleared catalog
            ' falls into the first branch.
            matname = Convert.ToString(dgvOutput.Item(e.ColumnIndex, e.RowIndex).Value)
            '//Then try to populate a list of material property
            cb = dgvOutput.Item(4, e.RowIndex)
            If matname = "" Or LCase(matname) = "none" Then
                '//Either no material or no selection, clear the mat prop list
                cb.Value = Nothing
                cb.Items.Clear()
            Else
                ' The property combo is reset and refilled from the database for the chosen
                ' catalog, so the old selection does not carry over.
                input = tp.GetMaterialProperties(matname)
                '//Populate
                cb.Value = Nothing
                cb.Items.Clear()
                For i = 0 To input.Length - 1
                    cb.Items.Add(input(i))
                Next

            End If

        ElseIf (e.ColumnIndex = 5) Then
            '//Change the segment list to users' option
            Select Case LCase(dgvOutput.Item(e.ColumnIndex, e.RowIndex).Value.ToString)
                Case "radial symmetry"
                    ' The header is shared by the whole column, so it shows the label for the mode
                    ' of the row changed last.
                    dgvOutput.Columns(6).HeaderText = "Steps"
                    If (TypeOf dgvOutput.Item(6, e.RowIndex) Is DataGridViewComboBoxCell) Then
                        Dim cb As DataGridViewComboBoxCell
                        cb = dgvOutput.Item(6, e.RowIndex)
                        cb.Value = Nothing
                    End If
                    ' Column 6 switches between free text and a pick list by replacing the cell
                    ' object; radial symmetry starts at 0 steps.
                    dgvOutput.Item(6, e.RowIndex) = New DataGridViewTextBoxCell
                    dgvOutput.Item(6, e.RowIndex).Value = 0
                Case "biaxial"
                    dgvOutput.Columns(6).HeaderText = "Linked object"
                    dgvOutput.Item(6, e.RowIndex) = New DataGridViewComboBoxCell
                    Dim cb As DataGridViewComboBoxCell
                    cb = dgvOutput.Item(6, e.RowIndex)
                    cb.Value = Nothing
                    cb.Items.Clear()
                    For Each objinfo As ctrlDrawer.cObjectInfo In frmEditor2.CtrlDrawer1.ObjectInfo
                        ' A biaxial solid cannot link to itself, so the row's own object ID is
                        ' left out. Each item reads "Object <ID>", the form btnGenerate_Click
                        ' parses.
                        If (objinfo.ID <> CInt(dgvOutput.Item(1, e.RowIndex).Value.ToString)) Then
                            cb.Items.Add("Object " & objinfo.ID.ToString)
                        End If
                    Next
                    ' The first candidate is preselected; with no other objects the cell stays
                    ' Nothing, and generation then reports the missing link.
                    If (cb.Items.Count > 0) Then
                        cb.Value = cb.Items(0)
                    End If

                Case "extrusion"
                    dgvOutput.Columns(6).HeaderText = "Length"
                    If (TypeOf dgvOutput.Item(6, e.RowIndex) Is DataGridViewComboBoxCell) Then
                        Dim cb As DataGridViewComboBoxCell
                        cb = dgvOutput.Item(6, e.RowIndex)
                        cb.Value = Nothing
                    End If
                    dgvOutput.Item(6, e.RowIndex) = New DataGridViewTextBoxCell
                    ' Extrusion defaults to the text "10", which btnGenerate_Click parses as a
                    ' Single length.
                    dgvOutput.Item(6, e.RowIndex).Value = "10"
                Case "revolve"
                    dgvOutput.Columns(6).HeaderText = "Revolving axis"
                    dgvOutput.Item(6, e.RowIndex) = New DataGridViewComboBoxCell
                    Dim cb As DataGridViewComboBoxCell
                    cb = dgvOutput.Item(6, e.RowIndex)
                    cb.Value = Nothing
                    cb.Items.Clear()
                    'List the line segments of this object as possible axes
                    Dim segment As ctrlDrawer.cSegment
                    Dim RevolveObjectID As Integer
                    RevolveObjectID = CInt(dgvOutput.Item(1, e.RowIndex).Value)
                    For Each segment In frmEditor2.CtrlDrawer1.Segment
                        ' Only straight cLine segments of this same object are offered as axes.
                        If (segment.ObjectID = RevolveObjectID) AndAlso (TypeOf segment Is ctrlDrawer.cLine) Then
                            cb.Items.Add("Segment " & segment.ID.ToString & " @ Object " & segment.ObjectID.ToString)
                        End If
                    Next
                    If (cb.Items.Count > 0) Then
                        cb.Value = cb.Items(0)
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Records the new width by column index so it is reused the next time the grid is set up or
    ''' AdjustGridWidth runs.
    ''' </summary>
    Private Sub dgvOutput_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvOutput.ColumnWidthChanged
        '//Some one has modified the width, we will record the width let new object to intiailize in the same width
        dgvOutputWidth(e.Column.Index) = e.Column.Width
    End Sub

    Private Sub dgvOutput_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvOutput.CurrentCellDirtyStateChanged
        ' Committing as soon as the cell turns dirty makes combo and checkbox picks raise
        ' CellValueChanged at once, rather than when the cell loses focus.
        dgvOutput.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
    Public Sub AdjustGridWidth()
        Dim i As Integer
        ' Expects the grid to already have one column per entry of dgvOutputWidth, as Load
        ' creates.
        For i = 0 To UBound(dgvOutputWidth)
            dgvOutput.Columns(i).Width = dgvOutputWidth(i)
        Next
    End Sub
    Private Sub frmOutput_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

    End Sub
End Class
