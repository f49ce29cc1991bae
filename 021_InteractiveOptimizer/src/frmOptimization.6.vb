' Loads a saved optimization setup into this form's text boxes and grids, and keeps the object
' grid in step with the object list of frmEditor2.CtrlDrawer1. LoadDataFromFile, InitComboCell,
' the visibility handler and the object grid's value handler share the mManualUpdate flag: while
' it is False, dgvObject_CellValueChanged ignores cell changes, so cells filled by code are not
' written back into the objects. Showing the form switches the drawing control into Optimizing
' mode, and hiding it restores the mode saved in mLastInterfaceMode. Row 0 of dgvObject holds the
' pre-processor scheme kept in PreScheme, and each later row maps to a cObjectInfo through the ID
' in its column 1. Column widths recorded by the dgvObject width handler are put back by the Shown
' handler.
Imports System.IO
Imports ctrlDrawer
Imports ctrlDrawer.ctrlDrawer
Imports ctrlDrawer.cObjectInfo

Partial Public Class frmOptimization
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Each line after the start marker is read as key=value until the end marker. The key is looked
   ''' up as a control of this form. A TextBox gets the value as its text. A DataGridView gets
   ''' "columns,rows" in the value, followed by one line per row that describes each cell. The two
   ''' template routines run before any cell is filled.
   ''' </summary>
   Public Sub LoadDataFromFile(ByVal fnm As String)

      Dim sr As New StreamReader(fnm)
      Dim lst As Integer, fst As Integer, linestr As String, tmpstr As String
      Dim datastr() As String
      Dim started As Boolean = False
      ' Lines before the start marker are skipped. The marker must match a whole line exactly;
      ' without it the file is closed and the form is left unchanged.
      Do Until sr.EndOfStream
         If sr.ReadLine = "===Optimization Form===" Then
            started = True : Exit Do
         End If
      Loop
      If Not started Then sr.Close() : Exit Sub
      ' If the form was hidden, making it visible runs frmOptimization_VisibleChanged, which saves
      ' the editor's current mode in mLastInterfaceMode before the mode is set to EditSeg below.
      If Me.Visible = False Then Me.Visible = True
      Call SetdgvOperandTemplate()
      Call SetdgvObjectTemplate()
      frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.EditSeg
      ' Stays False for the rest of the load, so every cell written here is ignored by
      ' dgvObject_CellValueChanged.
      mManualUpdate = False
      linestr = sr.ReadLine
      ReDim datastr(1)
      ' The end marker is matched exactly and differs in case from the start marker. The end of
      ' the file, where ReadLine gives Nothing, also ends the block.
      Do Until linestr Is Nothing OrElse linestr = "===Optimization form data end==="
         ' A scheme block is a "<scheme-start>" line, any number of text lines and a
         ' "<scheme-end>" line, and its text goes into PreScheme. A missing start line, or
         ' reaching the end of the file inside the block, closes the file and leaves the method.
         If InStr(linestr, "Pre-processor-afterscheme=", CompareMethod.Binary) > 0 Then
            linestr = sr.ReadLine  'Scheme-start
            If linestr <> "<scheme-start>" Then
               sr.Close() : Exit Sub
            End If
            Dim scheme As String = ""
            linestr = sr.ReadLine
            Do Until linestr = "<scheme-end>" Or sr.EndOfStream
               ' Each line gets a trailing vbLf, so the lines "a" and "b" become "a" & vbLf & "b"
               ' & vbLf.
               scheme &= linestr & vbLf
               linestr = sr.ReadLine
            Loop
            If sr.EndOfStream Then
               sr.Close() : Exit Sub
            End If
            PreScheme = scheme
            ' linestr already holds "<scheme-end>", so this read fetches the line after the block,
            ' and the key=value code below handles that line in the same pass.
            linestr = sr.ReadLine '<scheme-end>
         End If

         ' Only the first "=" splits the line, so values may contain "=": "txtPrefix=a=b" gives
         ' the key "txtPrefix" and the value "a=b". Lines with no "=" are skipped.
         fst = InStr(linestr, "=", CompareMethod.Binary)
         If fst > 0 Then
            datastr(0) = Mid(linestr, 1, fst - 1)
            datastr(1) = Mid(linestr, fst + 1, Len(linestr) - fst)
            ' If the key matches no TextBox or DataGridView, the form is left unchanged for that
            ' line.
            Dim tempc As Control = GetControl(Me, datastr(0))
            If TypeOf tempc Is TextBox Then
               tempc.Text = datastr(1)
            ElseIf TypeOf tempc Is DataGridView Then
               Dim tempdgv As DataGridView = CType(tempc, DataGridView)
               ' A value of "8,3" sets eight columns and three rows and then reads three row
               ' lines. A row count of 0 leaves the grid as it is and reads no row lines.
               Dim tempcolc As String() = Split(datastr(1), ",")
               If CInt(tempcolc(1)) > 0 Then
                  tempdgv.ColumnCount = CInt(tempcolc(0))
                  tempdgv.RowCount = CInt(tempcolc(1))
                  For i As Integer = 1 To tempdgv.RowCount
                     ' Each row takes the next line of the file, so the row lines must follow the
                     ' grid's key line directly.
                     linestr = sr.ReadLine

                     ' In a row line each cell is a kind marker followed by its value. Markers
                     ' become "<<<kind>>>", and a comma directly before a marker is dropped, so
                     ' "(textbox)abc,(check)True" becomes "<<<textbox>>>abc<<<check>>>True".
                     ' Commas that do not come directly before a marker stay part of the value.
                     linestr = linestr.Replace("(textbox)", "<<<textbox>>>")
                     linestr = linestr.Replace("(combo)", "<<<combo>>>")
                     linestr = linestr.Replace("(check)", "<<<check>>>")
                     linestr = linestr.Replace(",<<<", "<<<")

                     For j As Integer = 1 To tempdgv.ColumnCount - 1
                        ' Every column except the last is cut from the front: the leading "<<<" is
                        ' dropped, the text up to the next "<<<" is this cell, and the rest is
                        ' kept for later columns. In "textbox>>>abc" the ">>>" is at position 8,
                        ' so the kind is the first 7 characters, "textbox", and the value starts
                        ' at position 11, giving "abc".
                        linestr = Mid(linestr, 1 + 3)
                        fst = InStr(linestr, "<<<")
                        tmpstr = Mid(linestr, 1, fst - 1)
                        linestr = Mid(linestr, fst)
                        lst = InStr(tmpstr, ">>>")
                        ' Kinds are matched without regard to case. An unknown kind leaves the
                        ' grid's existing cell in place.
                        Select Case LCase(Mid(tmpstr, 1, lst - 1))
                           Case "textbox"
                              tempdgv.Item(j - 1, i - 1) = New DataGridViewTextBoxCell
                              Dim kk As String = Mid(tmpstr, lst + 3)
                              ' A value of a single space stands for an empty cell, so the new
                              ' cell gets no value.
                              If kk <> " " Then
                                 tempdgv.Item(j - 1, i - 1).Value = kk
                              End If
                           Case "combo"
                              tempdgv.Item(j - 1, i - 1) = New DataGridViewComboBoxCell
                              Dim tempdgvc As DataGridViewComboBoxCell = CType(tempdgv.Item(j - 1, i - 1), DataGridViewComboBoxCell)
                              ' The combo's list must be filled before its value is set. In
                              ' dgvOperand the list for column 1 depends on column 0 of the same
                              ' row, which this left-to-right loop has already filled.
                              Call InitComboCell(tempdgvc)
                              Dim kk As String = Mid(tmpstr, lst + 3)
                              If kk <> " " Then
                                 tempdgvc.Value = kk
                              End If
                           Case "check"
                              tempdgv.Item(j - 1, i - 1) = New DataGridViewCheckBoxCell
                              Dim ss As String = Mid(tmpstr, lst + 3)
                              ' The check is True when the text contains "true" in any case, and
                              ' False otherwise, including for empty text.
                              If InStr(LCase(ss), "true") > 0 Then
                                 tempdgv.Item(j - 1, i - 1).Value = True
                              Else
                                 tempdgv.Item(j - 1, i - 1).Value = False
                              End If
                        End Select
                     Next
                     ' The last column is whatever remains after the earlier columns are cut off.
                     ' Removing every "<<<" leaves "kind>>>value", which is parsed as above. In a
                     ' one-column grid the loop above does not run, so the whole row line is this
                     ' cell.
                     tmpstr = linestr
                     tmpstr = tmpstr.Replace("<<<", "")
                     lst = InStr(tmpstr, ">>>")
                     Select Case LCase(Mid(tmpstr, 1, lst - 1))
                        Case "textbox"
                           tempdgv.Item(tempdgv.ColumnCount - 1, i - 1) = New DataGridViewTextBoxCell
                           Dim kk As String = Mid(tmpstr, lst + 3)
                           If kk <> " " Then
                              tempdgv.Item(tempdgv.ColumnCount - 1, i - 1).Value = kk
                           End If
                        Case "combo"
                           tempdgv.Item(tempdgv.ColumnCount - 1, i - 1) = New DataGridViewComboBoxCell
                           Dim tempdgvc As DataGridViewComboBoxCell = CType(tempdgv.Item(tempdgv.ColumnCount - 1, i - 1), DataGridViewComboBoxCell)
                           Call InitComboCell(tempdgvc)
                           Dim kk As String = Mid(tmpstr, lst + 3)
                           If kk <> " " Then
                              tempdgvc.Value = kk
                           End If
                        Case "check"
                           tempdgv.Item(tempdgv.ColumnCount - 1, i - 1) = New DataGridViewCheckBoxCell
                           Dim ss As String = Mid(tmpstr, lst + 3)
                           If InStr(LCase(ss), "true") > 0 Then
                              tempdgv.Item(tempdgv.ColumnCount - 1, i - 1).Value = True
                           Else
                              tempdgv.Item(tempdgv.ColumnCount - 1, i - 1).Value = False
                           End If

                     End Select


                  Next
                  ' Under Mono a cell set through Item(c, r) goes in beside the old one, and the
                  ' current cell is left on an old cell past the last column, where removing its
                  ' row would fail.
                  tempdgv.CurrentCell = Nothing
               End If
            ElseIf TypeOf tempc Is ComboBox Then

            End If


         End If

         ' Each branch above leaves linestr on the last line it used, so this read moves on to the
         ' next unread line.
         linestr = sr.ReadLine
      Loop

      sr.Close()
      ' The refresh runs while mManualUpdate is still False, so any cell changes it makes in
      ' dgvObject are not written back into the objects.
      If Me.Visible Then
         Call UpdateVarList()
         Call UpdatedgvObject()
      End If
      ' The load ends in the same state that frmOptimization_VisibleChanged leaves when the form
      ' is shown: Optimizing mode, with edits handled.
      frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.Optimizing
      mManualUpdate = True
   End Sub
   ''' <summary>
   ''' Fills a combo cell's item list, but only in the grid named "dgvOperand": column 0 gets the
   ''' operation list, and column 1 gets the choices for the operation in column 0 of its row. Cells
   ''' in other grids or columns are left unchanged.
   ''' </summary>
   Private Sub InitComboCell(ByVal combo As DataGridViewComboBoxCell)

      ' The caller's flag is saved and put back at the end, so a caller that runs with it False,
      ' such as LoadDataFromFile, still has it False afterwards.
      Dim initmanualupdate As Boolean = mManualUpdate
      mManualUpdate = False
      If combo.DataGridView.Name = "dgvOperand" Then
         If combo.ColumnIndex = 0 Then
            combo.Items.Clear()
            combo.Items.AddRange(New Object() {"Flux", "Irradiance", "Intensity", "CIEu'v'", "CIExy", "Irr Profile", "Can Profile"})
         ElseIf combo.ColumnIndex = 1 Then
            ' Column 0 of this row must already be a combo cell, because it is cast here; its
            ' value decides the column 1 list.
            Dim predgvc_Operation As DataGridViewComboBoxCell = CType(combo.DataGridView.Item(0, combo.RowIndex), DataGridViewComboBoxCell)
            ' The value is cleared before the items, so the cell never holds a value that is
            ' missing from its new list. If column 0 holds anything other than the seven
            ' operations, column 1 ends up empty with no items.
            combo.Value = Nothing
            combo.Items.Clear()

            ' Each operation selects its first choice as the default and sets column 4 of the row:
            ' "Irr Profile" and "Can Profile" make it read-only, and the others make it editable.
            ' For "Irradiance" the list is Average, Max, Min and the value becomes "Average". When
            ' LoadDataFromFile calls this, a saved value other than a single space then replaces
            ' that default.
            Select Case predgvc_Operation.Value
               Case "Flux"
                  combo.Items.AddRange(New Object() {"Sum"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = False

               Case "Irradiance"
                  combo.Items.AddRange(New Object() {"Average", "Max", "Min"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = False
               Case "Intensity"
                  combo.Items.AddRange(New Object() {"Average", "Max", "Min"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = False
               Case "CIEu'v'"
                  combo.Items.AddRange(New Object() {"Average"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = False
               Case "CIExy"
                  combo.Items.AddRange(New Object() {"Average"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = False
               Case "Irr Profile"
                  combo.Items.AddRange(New Object() {"Similarity"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = True
               Case "Can Profile"
                  combo.Items.AddRange(New Object() {"Similarity"})
                  combo.Value = combo.Items(0).ToString
                  combo.DataGridView.Item(4, combo.RowIndex).ReadOnly = True
            End Select

         End If
      End If
      mManualUpdate = initmanualupdate
   End Sub

   Private Sub frmOptimization_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
      ' On showing, the lists are refreshed with edits ignored, the drawing control's mode is
      ' saved and the control switches to Optimizing. On hiding, the saved mode is put back.
      If Me.Visible = True Then
         mManualUpdate = False
         Call UpdateVarList()
         Call UpdatedgvObject()
         mLastInterfaceMode = frmEditor2.CtrlDrawer1.InterfaceMode
         frmEditor2.CtrlDrawer1.InterfaceMode = ctrlDrawer.ctrlDrawer.InterfaceModes.Optimizing
         mManualUpdate = True
      Else
         frmEditor2.CtrlDrawer1.InterfaceMode = mLastInterfaceMode
      End If
   End Sub

   Private Sub frmOptimization_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
      ' The widths recorded by the ColumnWidthChanged handlers go back on the three grids.
      Dim grids() As DataGridView = {dgvVarList, dgvOperand, dgvObject}
      Dim widths()() As Integer = {dgvVarListWidth, dgvOperandWidth, dgvObjectWidth}
      ' Each width array needs an entry for every column of its grid, because widths(g)(i) is read
      ' for each i up to ColumnCount - 1.
      For g As Integer = 0 To 2
         For i As Integer = 0 To grids(g).ColumnCount - 1
            grids(g).Columns(i).Width = widths(g)(i)
         Next
      Next
   End Sub

   Private Sub dgvObject_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
           Handles dgvObject.CellMouseDoubleClick
      ' A double-click on the header (row -1) edits no scheme cell.
      If e.ColumnIndex = 7 AndAlso e.RowIndex >= 0 Then
         ' The scheme is edited through CurrentCell, not the cell at e's indexes. A cell with no
         ' value opens the editor with empty text.
         If dgvObject.CurrentCell.Value Is Nothing Then
            frmSchemeEditor.FinalScheme = ""
         Else
            frmSchemeEditor.FinalScheme = dgvObject.CurrentCell.Value.ToString
         End If
         frmSchemeEditor.ShowDialog()
         ' Whatever FinalScheme holds after the dialog closes is written back. The write raises
         ' dgvObject_CellValueChanged, which stores the text in PreScheme for row 0 and in the row
         ' object's AfterScheme otherwise.
         dgvObject.CurrentCell.Value = frmSchemeEditor.FinalScheme
         dgvObject.EndEdit()
         dgvObject.Refresh()
      End If
   End Sub

   Private Sub dgvObject_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
            Handles dgvObject.CellMouseDown
      If e.ColumnIndex = 7 AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
         ' e.X and e.Y are relative to the clicked cell, so the cell rectangle's origin is added
         ' to them to place the menu at the pointer in grid coordinates.
         Dim cellbound As Rectangle = dgvObject.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
         mPopupMenuObjectScheme.Show(dgvObject, cellbound.X + e.X, cellbound.Y + e.Y)
      End If
   End Sub

   ''' <summary>
   ''' Copies an edit in dgvObject into the matching cObjectInfo. Row 0 is not an object: only its
   ''' column 7, the pre-processor scheme, is used, and it goes to PreScheme. For other rows, the
   ''' first object whose ID equals column 1 is updated and the loop then stops; a row whose ID
   ''' matches no object changes nothing.
   ''' </summary>
   Private Sub dgvObject_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvObject.CellValueChanged
      If mManualUpdate = False Then Exit Sub
      Dim coll As Collection = frmEditor2.CtrlDrawer1.ObjectInfo
      Dim objInfo As cObjectInfo
      Dim found As Boolean = False
      If e.RowIndex = 0 And e.ColumnIndex = 7 Then
         PreScheme = CType(dgvObject.Item(7, e.RowIndex).Value, String)
         Exit Sub
      ElseIf e.RowIndex = 0 Then
         Exit Sub
      End If
      For Each objInfo In coll
         If objInfo.ID = CInt(dgvObject.Item(1, e.RowIndex).Value) Then
            Select Case e.ColumnIndex
               Case 0 'Need create
                  objInfo.NeedCreate = CType(dgvObject.Item(0, e.RowIndex).Value, Boolean)
               Case 2
                  objInfo.Name = CStr(dgvObject.Item(2, e.RowIndex).Value)
               Case 3 ' material catalog
                  ' The catalog decides column 4's list, which is reloaded through
                  ' cTPSQLDB.GetMaterialProperties from TPDBPath. An empty catalog, "none" in any
                  ' case, or a Nothing result leaves column 4 with no items and no value.
                  objInfo.MaterialCatalog = dgvObject.Item(3, e.RowIndex).Value.ToString
                  Dim tpdb As New cTPSQLDB.cTPSQLDB(TPDBPath)
                  Dim materialProps() As String
                  Dim dgvc As DataGridViewComboBoxCell = CType(dgvObject.Item(4, e.RowIndex), DataGridViewComboBoxCell)
                  If objInfo.MaterialCatalog = "" Or LCase(objInfo.MaterialCatalog) = "none" Then
                     dgvc.Value = Nothing
                     dgvc.Items.Clear()
                     Exit Sub
                  End If
                  materialProps = tpdb.GetMaterialProperties(objInfo.MaterialCatalog)
                  Dim iii As Integer
                  ' Clearing the value before the items keeps the cell from holding a value that
                  ' is no longer in its list.
                  dgvc.Value = Nothing
                  dgvc.Items.Clear()
                  If materialProps IsNot Nothing Then
                     For iii = 0 To materialProps.Length - 1
                        dgvc.Items.Add(materialProps(iii))
                     Next
                  End If
               Case 4 ' material property
                  objInfo.MaterialProperty = CType(dgvObject.Item(4, e.RowIndex).Value, String)

               Case 5 'type
                  ' A type change rebuilds column 6 of the row with edits turned off, so filling
                  ' that cell does not run the column 6 branch below. The header is shared by all
                  ' rows, so it shows the label for the type edited last. A type other than the
                  ' four listed changes nothing.
                  Dim tempdgvc As DataGridViewComboBoxCell = CType(dgvObject.Item(5, e.RowIndex), DataGridViewComboBoxCell)
                  If tempdgvc.Value = "Extrusion" Then
                     mManualUpdate = False
                     objInfo.ObjectType = ObjectTypes.Extrusion
                     dgvObject.Columns(6).HeaderText = "Length"
                     ' The old combo's value is cleared before the cell is replaced with a text
                     ' cell.
                     If TypeOf dgvObject.Item(6, e.RowIndex) Is DataGridViewComboBoxCell Then
                        tempdgvc = CType(dgvObject.Item(6, e.RowIndex), DataGridViewComboBoxCell)
                        tempdgvc.Value = Nothing
                     End If
                     dgvObject.Item(6, e.RowIndex) = New DataGridViewTextBoxCell
                     dgvObject.Item(6, e.RowIndex).ReadOnly = False
                     dgvObject.Item(6, e.RowIndex).Value = objInfo.ExtendLength.ToString
                     mManualUpdate = True
                  ElseIf tempdgvc.Value = "Biaxial" Then
                     mManualUpdate = False
                     objInfo.ObjectType = ObjectTypes.Biaxial
                     dgvObject.Columns(6).HeaderText = "Linked object"
                     dgvObject.Item(6, e.RowIndex) = New DataGridViewComboBoxCell
                     dgvObject.Item(6, e.RowIndex).ReadOnly = False
                     tempdgvc = CType(dgvObject.Item(6, e.RowIndex), DataGridViewComboBoxCell)
                     ' Every object except this one is listed as "Object n".
                     For Each oo As cObjectInfo In frmEditor2.CtrlDrawer1.ObjectInfo
                        If oo.ID <> CInt(dgvObject.Item(1, e.RowIndex).Value.ToString) Then
                           tempdgvc.Items.Add("Object " & oo.ID.ToString)
                        End If
                     Next
                     ' The saved LinkedObjectID is selected if it is in the list, otherwise the
                     ' first entry. Because edits are off, choosing that default does not run the
                     ' column 6 branch, so LinkedObjectID is not changed by it. An empty list
                     ' leaves the cell with no value.
                     If tempdgvc.Items.Count > 0 Then
                        If objInfo.LinkedObjectID <> -1 Then
                           For ci As Integer = 0 To tempdgvc.Items.Count - 1
                              If tempdgvc.Items(ci).ToString = "Object " & objInfo.LinkedObjectID Then
                                 tempdgvc.Value = tempdgvc.Items(ci)
                                 mManualUpdate = True
                                 Exit Sub
                              End If
                           Next
                        End If
                        tempdgvc.Value = tempdgvc.Items(0)
                     End If
                     mManualUpdate = True
                  ElseIf tempdgvc.Value = "RadialSymmetry" Then
                     mManualUpdate = False
                     objInfo.ObjectType = ObjectTypes.RadialSymmetry
                     dgvObject.Columns(6).HeaderText = "Steps"
                     If TypeOf dgvObject.Item(6, e.RowIndex) Is DataGridViewComboBoxCell Then
                        tempdgvc = CType(dgvObject.Item(6, e.RowIndex), DataGridViewComboBoxCell)
                        tempdgvc.Value = Nothing
                     End If
                     dgvObject.Item(6, e.RowIndex) = New DataGridViewTextBoxCell
                     dgvObject.Item(6, e.RowIndex).Value = objInfo.RevolveSteps.ToString
                     mManualUpdate = True

                  ElseIf tempdgvc.Value = "Revolve" Then
                     mManualUpdate = False
                     objInfo.ObjectType = ObjectTypes.Revolve
                     dgvObject.Columns(6).HeaderText = "Revolving axis"
                     dgvObject.Item(6, e.RowIndex) = New DataGridViewComboBoxCell
                     dgvObject.Item(6, e.RowIndex).ReadOnly = False
                     tempdgvc = CType(dgvObject.Item(6, e.RowIndex), DataGridViewComboBoxCell)
                     ' Only line segments (cLine) that belong to this object are listed, as
                     ' "Segment s @ Object o".
                     For Each oo As cSegment In frmEditor2.CtrlDrawer1.Segment
                        If oo.ObjectID = objInfo.ID AndAlso TypeOf oo Is cLine Then
                           tempdgvc.Items.Add("Segment " & oo.ID.ToString & " @ Object " & oo.ObjectID.ToString)
                        End If
                     Next
                     If tempdgvc.Items.Count > 0 Then
                        If objInfo.RevolveSegmentID <> -1 Then
                           For sid As Integer = 0 To tempdgvc.Items.Count - 1
                              ' The segment ID is read from character 8 up to the "@". For
                              ' "Segment 5 @ Object 2" the "@" is at position 11, so Mid gives " 5
                              ' " and CInt gives 5. Entries that fail to parse are skipped.
                              Dim atposition As Integer = InStr(tempdgvc.Items(sid).ToString, "@")
                              If atposition > 0 Then
                                 Try
                                    Dim xx As Integer = CInt(Mid(tempdgvc.Items(sid).ToString, 8, atposition - 8))
                                    If xx = objInfo.RevolveSegmentID Then
                                       tempdgvc.Value = tempdgvc.Items(sid)
                                       mManualUpdate = True
                                       Exit Sub
                                    End If
                                 Catch ex As Exception

                                 End Try
                              End If
                           Next
                        End If
                        tempdgvc.Value = tempdgvc.Items(0)
                     End If
                     mManualUpdate = True

                  End If

               Case 6
                  ' Column 6 is read according to the object's type, which was set earlier through
                  ' column 5.
                  Select Case objInfo.ObjectType
                     Case ObjectTypes.Biaxial
                        Dim tempstr As String = dgvObject.Item(6, e.RowIndex).Value.ToString
                        ' Entries look like "Object 12". Mid from character 7 gives " 12", and
                        ' Integer.Parse accepts the leading space, giving 12.
                        Dim linkedobjid As Integer = Integer.Parse(Mid(tempstr, 7))
                        objInfo.LinkedObjectID = linkedobjid
                     Case ObjectTypes.Extrusion
                        Try
                           objInfo.ExtendLength = CDbl(dgvObject.Item(6, e.RowIndex).Value)
                        Catch ex As Exception
                           ' Text that is not a number keeps the old length.
                        End Try
                     Case ObjectTypes.Revolve
                        Dim tempstr As String = dgvObject.Item(6, e.RowIndex).Value.ToString
                        Dim linkedsegmentid As Integer = -1
                        ' The ID is parsed as in the segment list above. Text with no "@", or with
                        ' an ID that cannot be converted, leaves RevolveSegmentID unchanged.
                        Dim atposition As Integer = InStr(tempstr, "@")
                        If atposition > 0 Then
                           Try
                              linkedsegmentid = CInt(Mid(tempstr, 8, atposition - 8))
                              objInfo.RevolveSegmentID = linkedsegmentid
                           Catch ex As Exception
                              linkedsegmentid = -1
                           End Try

                        End If
                     Case ObjectTypes.RadialSymmetry
                        ' Text that CInt cannot convert stores 0 steps.
                        Dim _steps As Integer = 0
                        Try
                           _steps = CInt(dgvObject.Item(6, e.RowIndex).Value.ToString)
                        Catch ex As Exception
                           _steps = 0
                        End Try
                        objInfo.RevolveSteps = _steps

                  End Select

               Case 7 'schmetic editor
                  ' Column 7 holds the object's own after-scheme, whether typed in or written back
                  ' from the scheme editor.
                  objInfo.AfterScheme = CStr(dgvObject.Item(7, e.RowIndex).Value)
            End Select
            Exit For

         End If
      Next

   End Sub

   Private Sub dgvObject_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvObject.ColumnWidthChanged
      ' frmOptimization_Shown puts the widths recorded here back, so dgvObjectWidth needs an entry
      ' for each column index.
      dgvObjectWidth(e.Column.Index) = e.Column.Width
   End Sub


   Private Sub dgvObject_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles dgvObject.CurrentCellDirtyStateChanged
      ' Committing on each dirty change makes CellValueChanged fire as soon as a combo or check
      ' cell changes, rather than when the cell loses focus.
      dgvObject.CommitEdit(DataGridViewDataErrorContexts.Commit)
   End Sub

   Private Sub btnBrowseModelFile_Click(ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles btnBrowseModelFile.Click
      FolderBrowserDialog1.ShowNewFolderButton = True
      ' Cancelling leaves txtPath as it was.
      If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
         Exit Sub
      End If
      txtPath.Text = FolderBrowserDialog1.SelectedPath
   End Sub
   ''' <summary>
   ''' Both getters return the text box contents exactly as typed, without any checks.
   ''' </summary>
   Public Function GetSavePath() As String
      Return txtPath.Text
   End Function
   Public Function GetFilePrefix() As String
      Return txtPrefix.Text
   End Function

   Private Sub dgvOperand_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
            Handles dgvOperand.CellMouseDown
      If e.Button = Windows.Forms.MouseButtons.Right Then
         ' The row under the pointer is stored for both buttons, and is -1 for a header click;
         ' only the right button opens the menu at the pointer.
         mCurrentMouseOnRowID = e.RowIndex
         Dim cellbound As Rectangle = dgvOperand.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
         mPopupMenuOperand.Show(dgvOperand, New Point(cellbound.Left + e.X, cellbound.Top + e.Y))
      Else
         mCurrentMouseOnRowID = e.RowIndex
      End If
   End Sub


End Class
