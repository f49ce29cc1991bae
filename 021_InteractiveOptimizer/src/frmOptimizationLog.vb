' Keeps a grid log of optimization evaluations, one row per evaluated variable vector, and lets
' the user preview result bitmaps, push a logged vector back into the model, save and reload the
' log, and plot an error trend. A caller brackets each evaluation with LogStart and LogEnd:
' LogStart adds a row and starts Timer1, whose ticks animate the Err cell, and LogEnd stops the
' timer and writes the error or "Invalid". mMinErr and mMinRowID track the lowest-error row,
' painted white on red, and ClearLog resets them. flist holds bitmap paths shared by the click
' handlers, SetFlist and TrackBar1. The trend chart plots one row of ErrValue coloured by
' OptOperationType, which SaveLogFile writes and LoadLogFile reads back.
Imports System.IO
Public Class frmOptimizationLog
    ''' <summary>
    ''' Holds 0 until ClearLog sets it to 1.0E+20, so with non-negative errors LogEnd marks a
    ''' minimum only after ClearLog has run.
    ''' </summary>
    Dim mMinErr As Double
    ''' <summary>
    ''' Zero-based grid row index of the row currently painted as the minimum, or -1 when no row is
    ''' marked.
    ''' </summary>
    Dim mMinRowID As Integer = -1
    ''' <summary>
    ''' Paths from the last wildcard search; TrackBar1's value is used directly as an index into
    ''' this list.
    ''' </summary>
    Dim flist As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

#Region "Main Form"
    Private Sub frmOptimizationLog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Define variable table
        With dgvLog

            ' Four text columns in the order ID, Err, Var., Time; AddLog, UpdateModel and the
            ' click handlers address them by index, with Err at 1 and the variable text at 2.
            .Columns.AddRange(New DataGridViewColumn() {New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn,
                                                      New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn})
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            .AllowUserToAddRows = False

            .Columns(0).Name = "ID"
            .Columns(0).Width = 30
            .Columns(0).ReadOnly = True
            .Columns(1).Name = "Err"
            .Columns(1).Width = 80
            .Columns(1).ReadOnly = True
            .Columns(2).Name = "Var."
            .Columns(2).Width = 250
            .Columns(2).ReadOnly = True
            .Columns(3).Name = "Time"
            .Columns(3).Width = 100
            .Columns(3).ReadOnly = True
        End With


        ' Add pop-up menu
        mPopupMenu.Items.Clear()
        Dim pmenu As New ToolStripMenuItem
        pmenu.Name = "Update model"
        pmenu.Text = "Update model"
        pmenu.Checked = False
        pmenu.Enabled = True
        pmenu.Visible = True
        pmenu.CheckOnClick = False
        ' UpdateModel reads the grid's current cell, which dgvLog_CellMouseDown sets on a
        ' right-click before it shows this menu.
        AddHandler pmenu.Click, AddressOf UpdateModel
        mPopupMenu.Items.Add(pmenu)

        'Setup color
        c2dTrendChart._Frame_Color = c2dTrendChart.Parent.BackColor
        tabPgGraph.BackColor = TrackBar1.BackColor


        ' The swatches show the same colours UpdateTrendChart gives to each operation code's chart
        ' marks.
        pbColor_Init.BackColor = mColorInitial
        pbColor_Reflection.BackColor = mColorReflection
        pbColor_Expansion.BackColor = mColorExpansion
        pbColor_Contraction.BackColor = mColorContraction
        pbColor_Shrinkage.BackColor = mColorShrinkage

    End Sub
    ''' <summary>
    ''' These fields are initialised when the form is constructed, so they already hold their values
    ''' when Load runs above.
    ''' </summary>
    Private mPopupMenu As New ContextMenuStrip
    Private mColorInitial As Color = Color.Gray
    Private mColorReflection As Color = Color.Pink
    Private mColorExpansion As Color = Color.Red
    Private mColorContraction As Color = Color.Blue
    Private mColorShrinkage As Color = Color.Green

    Private Sub UpdateModel(sender As Object, e As EventArgs)
        ' Reads the Var. text of the current row, e.g. "{1.5,2,0.25}".
        Dim s As String = dgvLog.Item(2, dgvLog.CurrentCell.RowIndex).Value
        If s Is Nothing Then Exit Sub
        s = s.Replace("{", "")
        s = s.Replace("}", "")

        ' With the braces removed, "1.5,2,0.25" splits into three strings, which become
        ' vlist(0..2) = 1.5, 2, 0.25.
        Dim varlist() As String = s.Split((","))
        Dim vlist(UBound(varlist)) As Double
        For i = 0 To UBound(varlist)
            ' Parsed as Double, so every logged decimal reaches the model.
            vlist(i) = CType(varlist(i), Double)
        Next

        ' Yes hands the whole vector to frmOptimization.CreateModel, No only writes the values
        ' into the existing variables, and Cancel changes nothing.
        Dim rst = MsgBox("Do you also want to create the current selected model into SollaTor?", MsgBoxStyle.YesNoCancel, "Question")
        If rst = MsgBoxResult.Yes Then
            frmOptimization.CreateModel(vlist)
        ElseIf rst = MsgBoxResult.No Then
            'Only update value
            Dim varcol As Collection = frmEditor2.CtrlDrawer1.GetVariables
            Dim vitem As ctrlDrawer.cVariableItem
            ' The collection is 1-based, so item i takes vlist(i - 1); logged values are matched
            ' to variables purely by position.
            For i = 1 To varcol.Count
                vitem = CType(varcol(i), ctrlDrawer.cVariableItem)
                frmEditor2.CtrlDrawer1.SetValue(vitem.TargetObject, vitem.VariableType, vlist(i - 1), "")
            Next
        Else
            Exit Sub
        End If

        Exit Sub

    End Sub
#End Region

#Region "Edit log"
    ''' <summary>
    ''' Resets minimum tracking to the sentinel 1.0E+20 and -1 so the first valid error logged
    ''' afterwards becomes the minimum, and clears the preview and file fields.
    ''' </summary>
    Sub ClearLog()
        dgvLog.Rows.Clear()
        mMinErr = 1.0E+20
        mMinRowID = -1

        zpbPreview.Image = Nothing
        zpbPreview.Refresh()
        txtFileName.Text = ""
        txtID.Text = ""
        txtPath.Text = ""
    End Sub

    ''' <summary>
    ''' Appends one row and returns the new row count, which is also the row's 1-based ID written
    ''' into column 0.
    ''' </summary>
    Function AddLog(err As Double, varlist() As Double) As Integer
        With dgvLog
            .Rows.Add()
            .Item(0, .RowCount - 1).Value = .RowCount
            ' "0.#######" keeps at most seven decimals and drops trailing zeros: 0.12345678
            ' becomes "0.1234568" and 2.5 becomes "2.5".
            .Item(1, .RowCount - 1).Value = Format(err, "0.#######")
            Dim s As String = "{"
            For i = 0 To UBound(varlist)
                s = s & Format(varlist(i), "0.#######") & ","
            Next
            ' Removes the trailing comma left by the loop, so {1, 2.5} is stored as "{1,2.5}", the
            ' form UpdateModel parses back.
            s = Mid(s, 1, Len(s) - 1)
            s = s & "}"
            .Item(2, .RowCount - 1).Value = s
            .Item(3, .RowCount - 1).Value = Now.ToString

            ' Once more than twelve rows exist, scrolls so the newest row sits ten rows below the
            ' top; with 20 rows the first displayed index becomes 9.
            If .RowCount - 1 - 10 > 1 Then .FirstDisplayedScrollingRowIndex = .RowCount - 1 - 10
        End With
        Return dgvLog.RowCount
    End Function


    ''' <summary>
    ''' Adds the row with a placeholder error of 0, then overwrites the Err cell with text whose
    ''' last character Timer1 toggles while the evaluation runs.
    ''' </summary>
    Function LogStart(varlist() As Double) As Integer
        AddLog(0, varlist)
        dgvLog.Item(1, dgvLog.RowCount - 1).Value = "Evaluating.../"
        Timer1.Enabled = True
        Return dgvLog.RowCount
    End Function

    ''' <summary>
    ''' Always writes to the last row, so each call must pair with the row added by the preceding
    ''' LogStart; returns the row count.
    ''' </summary>
    Function LogEnd(err As Double) As Integer
        'The simulation is completed
        Timer1.Enabled = False
        ' Errors above 1.0E+10 are shown as "Invalid" and never compete for the minimum.
        If err > 1.0E+10 Then
            'invalid
            dgvLog.Item(1, dgvLog.RowCount - 1).Value = "Invalid"

        Else

            ' Strict comparison, so on a tie the earlier row keeps the minimum mark.
            If err < mMinErr Then
                'Update the one with the minimum simulation error

                If mMinRowID <> -1 Then
                    'Reset previous to min mark
                    For j = 1 To dgvLog.ColumnCount
                        dgvLog.Item(j - 1, mMinRowID).Style.ForeColor = Color.Black
                        dgvLog.Item(j - 1, mMinRowID).Style.BackColor = Color.White
                    Next
                End If

                For j = 1 To dgvLog.ColumnCount
                    dgvLog.Item(j - 1, dgvLog.RowCount - 1).Style.ForeColor = Color.White
                    dgvLog.Item(j - 1, dgvLog.RowCount - 1).Style.BackColor = Color.Red
                    mMinRowID = dgvLog.RowCount - 1
                Next
                mMinErr = err
            End If

            dgvLog.Item(1, dgvLog.RowCount - 1).Value = Format(err, "0.#######")
        End If
        Return dgvLog.RowCount
    End Function

    ''' <summary>
    ''' Flips the last character of the last row's Err cell between "\" and "/", so "Evaluating.../"
    ''' alternates with "Evaluating...\"; DoEvents lets the grid repaint between ticks.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If dgvLog.RowCount < 1 Then Exit Sub
        Dim s, s1 As String

        s = dgvLog.Item(1, dgvLog.RowCount - 1).Value
        s1 = Mid(s, Len(s), 1)
        If s1 = "\" Then
            s = Mid(s, 1, Len(s) - 1) & "/"
        Else
            s = Mid(s, 1, Len(s) - 1) & "\"
        End If
        dgvLog.Item(1, dgvLog.RowCount - 1).Value = s
        My.Application.DoEvents()
    End Sub


    Private Sub dgvLog_CellMouseDown(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvLog.CellMouseDown
        ' A right-click makes the clicked cell current so UpdateModel reads that row; Math.Max
        ' turns the row header's column index -1 into 0.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex >= 0 Then dgvLog.CurrentCell = dgvLog.Item(Math.Max(e.ColumnIndex, 0), e.RowIndex)
        ' In SingleRun mode the preview is one fixed bitmap in the working path chosen by
        ' SingleRunResult, with no file list for the track bar.
        If SingleRun = True Then

            If e.Button = Windows.Forms.MouseButtons.Left Then
                'Update image
                Try
                    Dim fnm, ft As String
                    ' A non-numeric Err cell such as "Invalid" fails this conversion, and the
                    ' Catch clears the preview and disables TrackBar1.
                    Dim err As Double = CType(dgvLog.Item(1, e.RowIndex).Value, Double)
                    If err > 1.0E+10 Then
                        zpbPreview.Image = Nothing
                        Exit Sub
                    End If

                    fnm = frmOptimization.GetDefaultWorkingPath

                    ft = CType(SingleRunResult(e.RowIndex, 3), String)
                    ' If ft matches no case, fnm stays the bare working path; loading it throws
                    ' and the Catch clears the preview.
                    Select Case ft
                        Case "Candela"
                            fnm = frmOptimization.GetDefaultWorkingPath & "\" & "!candela_SingleRun.bmp"
                        Case "Irradiance"
                            fnm = frmOptimization.GetDefaultWorkingPath & "\" & "!irr_SingleRun.bmp"
                        Case "Flux"
                            ' Flux and Irradiance both show the same irradiance bitmap.
                            fnm = frmOptimization.GetDefaultWorkingPath & "\" & "!irr_SingleRun.bmp"
                        Case "CIE xy"
                            fnm = frmOptimization.GetDefaultWorkingPath & "\" & "!ciexy_SingleRun.bmp"
                        Case "CIE u'v'"
                            fnm = frmOptimization.GetDefaultWorkingPath & "\" & "!cieuv_SingleRun.bmp"
                    End Select

                    Dim bmp As Bitmap = LoadBitmapCopy(fnm)

                    SetPreviewImage(bmp)

                    txtFileName.Text = fnm
                    zpbPreview.ZoomAll()
                Catch ex As Exception
                    zpbPreview.Image = Nothing
                    TrackBar1.Enabled = False
                End Try
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                Dim r As Rectangle = dgvLog.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
                ' e.X and e.Y are relative to the clicked cell, so they are added to the cell's
                ' display rectangle to place the menu near the click.
                mPopupMenu.Show(Me, New Point(r.Left + e.X, r.Top + e.Y))
                Exit Sub
            Else
                Exit Sub
            End If
            Exit Sub

        End If

        ' Outside SingleRun mode, every bitmap for a row matches prefix & "*_" & ID & ".bmp"; with
        ' prefix "opt" and row index 4 the pattern is "opt*_5.bmp", matching e.g. "optA_5.bmp".
        If e.Button = Windows.Forms.MouseButtons.Left Then
            'Update image
            Try
                Dim fnm, fpath, prefix As String
                Dim err As Double = CType(dgvLog.Item(1, e.RowIndex).Value, Double)
                If err > 1.0E+10 Then
                    zpbPreview.Image = Nothing
                    Exit Sub
                End If
                fpath = frmOptimization.GetSavePath
                prefix = frmOptimization.GetFilePrefix
                fnm = prefix & "*_" & (e.RowIndex + 1) & ".bmp"

                flist = My.Computer.FileSystem.GetFiles( _
                           fpath, FileIO.SearchOption.SearchTopLevelOnly, fnm)
                TrackBar1.Enabled = True
                ' The track bar spans all matches; when none are found, flist(0) below throws and
                ' the Catch disables the bar.
                TrackBar1.Maximum = flist.Count - 1
                TrackBar1.Minimum = 0
                TrackBar1.Value = 0

                SetPreviewImage(LoadBitmapCopy(flist(0)))
                txtID.Text = (e.RowIndex + 1)
                txtPath.Text = Path.GetDirectoryName(flist(0))
                txtFileName.Text = Path.GetFileName(flist(0))
                zpbPreview.ZoomAll()
            Catch ex As Exception
                zpbPreview.Image = Nothing
                TrackBar1.Enabled = False
            End Try
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            Dim r As Rectangle = dgvLog.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True)
            mPopupMenu.Show(Me, New Point(r.Left + e.X, r.Top + e.Y))
            Exit Sub
        Else
            Exit Sub
        End If
        Exit Sub

    End Sub

    ''' <summary>
    ''' Repeats the normal-mode left-click preview for a click on the row header; in SingleRun mode
    ''' it does nothing.
    ''' </summary>
    Private Sub dgvLog_RowHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvLog.RowHeaderMouseClick
        If SingleRun = True Then Exit Sub

        'Update image
        Try
            Dim fnm, fpath, prefix As String
            Dim err As Double = CType(dgvLog.Item(1, e.RowIndex).Value, Double)
            If err > 1.0E+10 Then
                zpbPreview.Image = Nothing
                Exit Sub
            End If
            fpath = frmOptimization.GetSavePath
            prefix = frmOptimization.GetFilePrefix
            fnm = prefix & "*_" & (e.RowIndex + 1) & ".bmp"

            flist = My.Computer.FileSystem.GetFiles( _
                       fpath, FileIO.SearchOption.SearchTopLevelOnly, fnm)
            TrackBar1.Enabled = True
            TrackBar1.Maximum = flist.Count - 1
            TrackBar1.Minimum = 0
            TrackBar1.Value = 0

            SetPreviewImage(LoadBitmapCopy(flist(0)))
            txtID.Text = (e.RowIndex + 1)
            txtPath.Text = Path.GetDirectoryName(flist(0))
            txtFileName.Text = Path.GetFileName(flist(0))
            zpbPreview.ZoomAll()
        Catch ex As Exception
            zpbPreview.Image = Nothing
            TrackBar1.Enabled = False
        End Try
    End Sub

    Private Sub TrackBar1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles TrackBar1.ValueChanged
        ' flist stays Nothing until a search or SetFlist has filled it, and the handler returns
        ' early until then.
        If flist Is Nothing Then Exit Sub

        Dim s As String = flist(TrackBar1.Value)
        Dim bmp As Bitmap = LoadBitmapCopy(s)
        SetPreviewImage(bmp)
        txtFileName.Text = Path.GetFileName(s)
        zpbPreview.ZoomAll()
    End Sub

    ''' <summary>
    ''' A copy of the bitmap in fnm, so the file is not kept locked. FileShare.Delete lets other
    ''' processes delete or rename the file while it is open here.
    ''' </summary>
    Friend Function LoadBitmapCopy(fnm As String) As Bitmap
        ' The FileStream stays open until the Bitmap copy is made, since Image.FromStream needs
        ' its stream while the image is in use.
        Using fs As New FileStream(fnm, FileMode.Open, FileAccess.Read, FileShare.Delete)
            Using img As Image = Image.FromStream(fs)
                Return New Bitmap(img)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Swaps in the new image before disposing the old one, and skips disposal when both are the
    ''' same object, so the control never keeps a disposed image.
    ''' </summary>
    Private Sub SetPreviewImage(bmp As Image)
        Dim old As Image = zpbPreview.Image
        zpbPreview.Image = bmp
        If old IsNot Nothing AndAlso old IsNot bmp Then old.Dispose()
    End Sub

    ''' <summary>
    ''' Writes a header line, a timestamp, one tab-separated line per grid row, then the ErrValue
    ''' and OptOperationType blocks; appending by default lets several logs stack in one file, and
    ''' LoadLogFile keeps the last. An empty grid writes nothing.
    ''' </summary>
    Sub SaveLogFile(fnm As String, Optional ByVal append As Boolean = True)
        If dgvLog.RowCount = 0 Then Exit Sub

        Dim s As StreamWriter
        s = New StreamWriter(fnm, append, System.Text.Encoding.UTF8)
        s.WriteLine("[Optimization Log]")
        s.WriteLine(Now.ToString)
        For i = 1 To dgvLog.RowCount
            Dim str As String = ""
            For j = 0 To dgvLog.ColumnCount - 1
                str = str & dgvLog.Item(j, i - 1).Value.ToString & vbTab
            Next
            str = Mid(str, 1, Len(str) - 1)
            s.WriteLine(str)
        Next
        'write Err
        s.WriteLine("err=" & UBound(ErrValue, 1).ToString & "," & UBound(ErrValue, 2).ToString)
        For i = 0 To UBound(ErrValue, 1)
            Dim str As String = ""
            For j = 0 To UBound(ErrValue, 2)
                str = str & ErrValue(i, j).ToString & ","
            Next
            str = Mid(str, 1, Len(str) - 1)
            s.WriteLine(str)
        Next
        'write opt
        s.WriteLine("opt=" & UBound(OptOperationType, 1).ToString)
        Dim str1 = ""
        For i = 0 To UBound(OptOperationType, 1)
            str1 = str1 & OptOperationType(i).ToString & ","
        Next
        str1 = Mid(str1, 1, Len(str1) - 1)
        s.WriteLine(str1)
        s.Close()
    End Sub

    ''' <summary>
    ''' Skips everything before the first "[Optimization Log]" header and aborts with a message if
    ''' none is found.
    ''' </summary>
    Sub LoadLogFile(fnm As String)
        Dim s As StreamReader
        s = New StreamReader(fnm, System.Text.Encoding.UTF8)

        Dim typeFound As Boolean
        Dim str As String = ""
        typeFound = False
        Do Until s.EndOfStream
            str = s.ReadLine
            If str = "[Optimization Log]" Then
                typeFound = True
                Exit Do
            End If
        Loop
        If typeFound = False Then
            s.Close()
            MsgBox("Invalid log file, command aborted!", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        ' Discards the timestamp line that follows the header.
        str = s.ReadLine
        dgvLog.RowCount = 0
        ClearLog()
        ' Tracks the lowest numeric error among loaded rows for the marking done after the loop.
        Dim mMinErr As Double = 1.0E+20
        Dim mMinRowID As Integer = -1

        Do Until s.EndOfStream
            str = s.ReadLine

            ' A repeated header starts a later log that replaces what was read so far. Any line
            ' containing "err=" or "opt=" starts a block; every other line after the
            ' timestamp is read as a grid row.
            If str = "[Optimization Log]" Then
                str = s.ReadLine
                ClearLog()
                mMinErr = 1.0E+20
                mMinRowID = -1
            ElseIf InStr(str, "err=") > 0 Then
                Dim strArr() = Split(str, "=")
                Dim lenArr() = Split(strArr(1), ",")
                ' Bounds come from the header, so "err=2,4" allocates ErrValue(2, 4) and reads the
                ' next three lines of five values.
                ReDim ErrValue(Integer.Parse(lenArr(0)), Integer.Parse(lenArr(1)))
                For i = 0 To Integer.Parse(lenArr(0))
                    str = s.ReadLine
                    strArr = Split(str, ",")
                    For j = 0 To Integer.Parse(lenArr(1))
                        ErrValue(i, j) = Double.Parse(strArr(j))
                    Next
                Next


            ElseIf InStr(str, "opt=") > 0 Then
                Dim strArr() = Split(str, "=")
                ' "opt=4" allocates five codes and reads them all from the single next line.
                ReDim OptOperationType(Integer.Parse(strArr(1)))
                str = s.ReadLine
                strArr = Split(str, ",")
                For i = 0 To UBound(OptOperationType, 1)
                    OptOperationType(i) = Integer.Parse(strArr(i))
                Next
            Else
                Dim strArr() As String = str.Split(vbTab)
                If dgvLog.RowCount = 0 Then
                    ' The first grid row fixes the column count to its number of tab-separated
                    ' fields.
                    dgvLog.ColumnCount = strArr.Length
                End If
                dgvLog.Rows.Add()

                Dim v As Double
                Try
                    ' Rows whose Err text is not numeric, such as "Invalid", throw here and are
                    ' skipped for the minimum, but are still added to the grid.
                    v = Double.Parse(strArr(1))
                    If Double.Parse(strArr(1)) < mMinErr Then
                        mMinErr = Double.Parse(strArr(1))
                        mMinRowID = dgvLog.RowCount - 1
                    End If

                Catch ex As Exception

                End Try

                For i = 0 To strArr.Length - 1
                    dgvLog.Item(i, dgvLog.RowCount - 1).Value = strArr(i)
                Next
            End If
        Loop
        ' Paints the lowest-error row white on red, as LogEnd does.
        If mMinRowID > -1 Then
            'Mark the row with the minimum error
            For j = 1 To dgvLog.ColumnCount
                dgvLog.Item(j - 1, mMinRowID).Style.ForeColor = Color.White
                dgvLog.Item(j - 1, mMinRowID).Style.BackColor = Color.Red
            Next
        End If

        s.Close()
        ' Rebuilds the view list and redraws the chart from the ErrValue and OptOperationType just
        ' read.
        ResetTrendChart()
        UpdateTrendChart()
    End Sub
#End Region

#Region "trend chart"
    ''' <summary>
    ''' Removes curve 0 and refills the view list with "Sum" followed by each operand's column-0
    ''' text plus "|"; setting SelectedIndex to 0 raises SelectedIndexChanged, which redraws the
    ''' chart.
    ''' </summary>
    Sub ResetTrendChart()
        c2dTrendChart._DeleteCurve(0)

        'Add view items
        Dim s As String
        With frmOptimization.dgvOperand
            cboViewItem.Items.Clear()
            cboViewItem.Items.Add("Sum")
            For i = 1 To .RowCount
                If .Item(0, i - 1).Value IsNot Nothing Then
                    s = .Item(0, i - 1).Value + "|"
                    cboViewItem.Items.Add(s)
                End If
            Next
            cboViewItem.SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' The selected combo index is used directly as the ErrValue row, so ErrValue rows must follow
    ''' the combo order: "Sum" first, then the operands.
    ''' </summary>
    Sub UpdateTrendChart()
        If cboViewItem.SelectedIndex = -1 Then Exit Sub
        If cboViewItem.Items.Count = 0 Then Exit Sub
        If OptOperationType Is Nothing Then Exit Sub

        Dim ind As Integer = cboViewItem.SelectedIndex

        c2dTrendChart._DeleteCurve(0)
        Dim xa(UBound(ErrValue, 2)) As Double
        Dim ya(UBound(ErrValue, 2)) As Double
        For i = 0 To UBound(ErrValue, 2)
            ' X values are 1-based evaluation numbers: five ErrValue columns give x = 1 to 5.
            xa(i) = (i + 1)
            ya(i) = ErrValue(ind, i)
        Next


        c2dTrendChart._AddCurve(xa, ya, "")
        c2dTrendChart._EditMarkType(0, ControL_GraphChart2D.Chart2D.MarkTypes.Square)
        c2dTrendChart._EditMarkSize(0, 7)

        'Update mark color
        Dim markColor(UBound(OptOperationType, 1)) As Color
        For i = 0 To UBound(OptOperationType, 1)
            Select Case OptOperationType(i)
                Case 0 'init

                    ' Code 0 is drawn in gold, a colour with no swatch on the form.
                    markColor(i) = Color.Gold
                Case 1 'init simplex
                    markColor(i) = mColorInitial
                Case 2 'reflection
                    markColor(i) = mColorReflection
                Case 3 'expansion
                    markColor(i) = mColorExpansion
                Case 4 'contraction
                    markColor(i) = mColorContraction
                Case 5 'shrink
                    markColor(i) = mColorShrinkage
            End Select
        Next

        c2dTrendChart.AddMarkColorArray(0, markColor)
        c2dTrendChart.MarkUsingDifferentColor = True

        c2dTrendChart.Refresh()
    End Sub


    Private Sub cboViewItem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboViewItem.SelectedIndexChanged
        UpdateTrendChart()
    End Sub
#End Region

#Region "Public function"

    ''' <summary>
    ''' Lets other code fill flist from a folder and wildcard for TrackBar1_ValueChanged; it does
    ''' not change the track bar's range.
    ''' </summary>
    Public Sub SetFlist(fpath As String, Wildcards As String)
        flist = My.Computer.FileSystem.GetFiles( _
                       fpath, FileIO.SearchOption.SearchTopLevelOnly, Wildcards)
    End Sub
#End Region

End Class
