' Shows and edits the properties of the item selected in frmEditor2.CtrlDrawer1 (a free segment
' point, a spline control point, a segment or a traced ray), plus the refractive indices of the
' environment and of each object, in two DataGridViews. UpdateProperty picks one of three column
' templates from the item's runtime type and fills dgvProperty row by row. Each row carries a
' label in column 0. The edit handlers later turn that label back into a property ID with
' GetTypeID or GetPickupTypeID, so the labels and those mappings must stay in step. Cell edits are
' written into the item, into its mirror curve when the drawer returns one, and into the drawer's
' variable and pickup lists, followed by a redraw or a ReTrace. The shared flag mManualInput is
' switched off while code fills grids or combo boxes, so the change handlers ignore programmatic
' writes and react only to the user.
Imports ctrlDrawer

Public Class frmProperty
    ''' <summary>
    ''' The item currently shown. Callers assign it and then call UpdateProperty. Every edit handler
    ''' casts it to the type its row implies, so it must remain the item the grid was last built
    ''' for.
    ''' </summary>
    Public EditingItem As Object
    ''' <summary>
    ''' Compared by reference only in UpdateSegmentPointPropertyGrid. UpdateProperty assigns it
    ''' after each grid build, so the first build for a newly assigned item takes the full rebuild
    ''' path.
    ''' </summary>
    Private mLastItem As Object  'Record the last entry item. When select new item, it will make a diff with this. If this is different from the new one, redraw the grid else just update it. 
    ''' <summary>
    ''' Searched by both IsVariable overloads to decide whether a row shows as Variable. It is
    ''' reassigned from CtrlDrawer1.GetVariables(EditingItem) after each mode change in column 2.
    ''' While it is Nothing, every row reads as not variable.
    ''' </summary>
    Public VariableList() As cVariableItem  'Get from the frmEditor2.ctrlDrawer1
    ''' <summary>
    ''' Set to False around programmatic grid and combo box updates. While it is False, the
    ''' CellValueChanged handlers and cboSelectedItem_SelectedIndexChanged return at once.
    ''' SetDgvIndexTemplate saves and restores the previous value instead of forcing True.
    ''' </summary>
    Private mManualInput As Boolean = True 'To prevent Raise Event
    ''' <summary>
    ''' A collection of cPickupItem that IsPickup scans by target reference and type. It is
    ''' refreshed from CtrlDrawer1.GetPickups after a pickup is added, or after a mode change
    ''' removes one.
    ''' </summary>
    Public PickupPool As Collection = New Collection 'Copy from ctrlDrawer1.Pickup to be display.

    'Property for the Dgv's
    Public dgvPropertyWidth_Template1() As Integer
    ''' <summary>
    ''' Column widths for each grid layout. Each array stays Nothing until its SetDgv routine first
    ''' runs and fills in defaults. The ColumnWidthChanged handlers write user resizes back, so
    ''' later rebuilds keep them. Template1 and Template3 hold five widths, Template2 holds eight
    ''' and dgvIndexWidth holds two.
    ''' </summary>
    Public dgvPropertyWidth_Template2() As Integer
    Public dgvPropertyWidth_Template3() As Integer
    Public dgvIndexWidth() As Integer

    ''' <summary>
    ''' Turns a user close into minimizing, so the form keeps its widths, lists and last item.
    ''' Closes for any other reason, such as application shutdown, go ahead.
    ''' </summary>
    Private Sub frmProperty_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub

    ''' <summary>
    ''' Builds the point layout first so the grid has columns before any item arrives, then fills
    ''' cboSelectedType. The order of those four names fixes the SelectedIndex values 0 to 3 that
    ''' UpdateProperty, UpdatecboSelectedItemItems and dgvProperty_ColumnWidthChanged rely on.
    ''' </summary>
    Private Sub frmProperty_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetDgvPropertyTemplate1()

        With Me.cboSelectedType
            .Items.Clear()
            .Items.AddRange(New String() {"Segment Point", "Segment", "Control Point", "Ray"})
        End With
        Me.tabProperty.SelectedIndex = 1
    End Sub

    ''' <summary>
    ''' Rebuilds dgvIndex as a two-column Description/Value grid. Setting each column Width raises
    ''' dgvIndex_ColumnWidthChanged, which writes into dgvIndexWidth, so the array is created with
    ''' defaults of 100 before any column exists.
    ''' </summary>
    Private Sub SetDgvIndexTemplate()
        ' Keeps the caller's flag value so this routine can run inside UpdateIndexGrid, which has
        ' already cleared it.
        Dim tmpMInput As Boolean = mManualInput
        mManualInput = False
        If dgvIndexWidth Is Nothing Then
            ReDim dgvIndexWidth(1)
            dgvIndexWidth(0) = 100
            dgvIndexWidth(1) = 100
        End If

        With Me.dgvIndex ' ReSet the dgv.
            .Columns.Clear()
            .RowHeadersVisible = False

            ' Plain text columns. Column 1 takes the typed numbers that dgvIndex_CellValueChanged
            ' reads back.
            .Columns.AddRange(New Windows.Forms.DataGridViewColumn() {New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn()})
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            .AllowUserToAddRows = False

            .Columns(0).Width = dgvIndexWidth(0)
            .Columns(0).Name = "Description"
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Only the value column is editable. The label in column 0 names the row: row 0 is the
            ' environment and later rows are objects.
            .Columns(0).ReadOnly = True

            .Columns(1).Width = dgvIndexWidth(1)
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(1).Name = "Value"
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        End With
        mManualInput = tmpMInput
    End Sub

    ''' <summary>
    ''' Builds the five-column layout for segment points and control points. The columns are label,
    ''' value, a Specified/Variable/Pickup combo box, then lower limit or pickup equation, then
    ''' upper limit. Clearing the columns also removes every row, so callers add rows only after
    ''' calling it.
    ''' </summary>
    Private Sub SetDgvPropertyTemplate1()
        Dim i As Integer
        ' Defaults of 100 are set only on first use. After that, the array holds the widths last
        ' reported by dgvProperty_ColumnWidthChanged.
        If dgvPropertyWidth_Template1 Is Nothing Then
            ReDim dgvPropertyWidth_Template1(4)
            For i = 0 To UBound(dgvPropertyWidth_Template1)
                dgvPropertyWidth_Template1(i) = 100
            Next i
        End If

        With Me.dgvProperty ' ReSet the dgv.
            .Columns.Clear()
            .RowHeadersVisible = False

            ' Column 2 is a combo box column, so each new row gets a combo box cell whose Items
            ' the fill code sets row by row.
            .Columns.AddRange(New Windows.Forms.DataGridViewColumn() {New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewComboBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn()})
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            .AllowUserToAddRows = False

            .Columns(0).Width = dgvPropertyWidth_Template1(0)
            .Columns(0).Name = "Description"
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).ReadOnly = True

            .Columns(1).Width = dgvPropertyWidth_Template1(1)
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(1).Name = "Value"
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(2).Width = dgvPropertyWidth_Template1(2)
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(2).Name = "Type"
            .Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(3).Width = dgvPropertyWidth_Template1(3)
            .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Column 3 is shared. It holds the lower limit when the row is a Variable and the
            ' equation text when the row is a Pickup, so its header is split over two lines.
            .Columns(3).Name = "Lower limit /" & vbLf & vbCr & "Pickup"
            .Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(4).Width = dgvPropertyWidth_Template1(4)
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(4).Name = "Upper limit"
            .Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

        End With
    End Sub

    ''' <summary>
    ''' Builds the eight-column ray history layout: node index, origin X and Y, direction X and Y,
    ''' ray type, and in and out angles. Every column is a text column, and only the node column is
    ''' read-only.
    ''' </summary>
    Private Sub SetDgvPropertyTemplate2()
        Dim i As Integer
        ' First-use defaults are 60 for the node column and 70 for each of the other seven.
        If dgvPropertyWidth_Template2 Is Nothing Then 'Setup the column width
            ReDim dgvPropertyWidth_Template2(7)
            dgvPropertyWidth_Template2(0) = 60
            For i = 1 To 7
                dgvPropertyWidth_Template2(i) = 70
            Next i
        End If

        With Me.dgvProperty ' ReSet the dgv.
            .Columns.Clear()
            .RowHeadersVisible = False

            For i = 0 To 7
                .Columns.Add(New DataGridViewTextBoxColumn())
            Next i
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            .AllowUserToAddRows = False

            .Columns(0).Width = dgvPropertyWidth_Template2(0)
            .Columns(0).Name = "Node"
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).ReadOnly = True

            .Columns(1).Width = dgvPropertyWidth_Template2(1)
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Headers are built from Xstr and Ystr in the same way as the position labels of the
            ' point grid.
            .Columns(1).Name = "Pos-" & Xstr
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(2).Width = dgvPropertyWidth_Template2(2)
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(2).Name = "Pos-" & Ystr
            .Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(3).Width = dgvPropertyWidth_Template2(3)
            .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(3).Name = "Dir-" & Xstr
            .Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(4).Width = dgvPropertyWidth_Template2(4)
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(4).Name = "Dir-" & Ystr
            .Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(5).Width = dgvPropertyWidth_Template2(5)
            .Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(5).Name = "Type"
            .Columns(5).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(6).Width = dgvPropertyWidth_Template2(6)
            .Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(6).Name = "In Angle"
            .Columns(6).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(7).Width = dgvPropertyWidth_Template2(7)
            .Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(7).Name = "Out Angle"
            .Columns(7).SortMode = DataGridViewColumnSortMode.NotSortable

        End With
    End Sub

    ''' <summary>
    ''' Builds the five-column layout for segments. All columns are plain text columns, and
    ''' UpdateSegmentPropertyGrid swaps single cells in columns 1 and 2 for combo box or check box
    ''' cells as each row needs.
    ''' </summary>
    Private Sub SetDgvPropertyTemplate3()
        Dim i As Integer
        If dgvPropertyWidth_Template3 Is Nothing Then
            ReDim dgvPropertyWidth_Template3(4)
            For i = 0 To UBound(dgvPropertyWidth_Template3)
                dgvPropertyWidth_Template3(i) = 100
            Next
        End If
        With Me.dgvProperty ' ReSet the dgv.
            .Columns.Clear()
            .RowHeadersVisible = False

            .Columns.AddRange(New Windows.Forms.DataGridViewColumn() {New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn(), New DataGridViewTextBoxColumn()})
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .MultiSelect = False
            .AllowUserToAddRows = False

            .Columns(0).Width = dgvPropertyWidth_Template3(0)
            .Columns(0).Name = "Description"
            .Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            .Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(0).ReadOnly = True

            .Columns(1).Width = dgvPropertyWidth_Template3(1)
            .Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(1).Name = "Value"
            .Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(2).Width = dgvPropertyWidth_Template3(2)
            .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' For parameter rows this column receives the same Specified/Variable/Pickup combo
            ' cells as Template1's Type column. For the fixed rows it is left locked.
            .Columns(2).Name = "Variable?"
            .Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(3).Width = dgvPropertyWidth_Template3(3)
            .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(3).Name = "Lower limit"
            .Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable

            .Columns(4).Width = dgvPropertyWidth_Template3(4)
            .Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Columns(4).Name = "Upper limit"
            .Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

        End With
    End Sub

    ''' <summary>
    ''' Called after EditingItem changes or moves. It sets the type combo box, fills dgvProperty
    ''' through the routine for that runtime type and records the item in mLastItem. The type tests
    ''' run in order, so an object matching more than one tested type takes the first branch.
    ''' mManualInput stays False for the whole refresh, so the value writes never reach the edit
    ''' handlers.
    ''' </summary>
    Public Sub UpdateProperty()
        mManualInput = False
        'Select the grid template and set the cboSelectedType
        If TypeOf EditingItem Is cSegmentPoint Then
            Dim tmpSegPnt As cSegmentPoint = EditingItem
            If tmpSegPnt.Parent Is Nothing Then
                ' Setting SelectedIndex raises cboSelectedType_SelectedIndexChanged only when the
                ' index differs, and that handler rebuilds cboSelectedItem. The index is set
                ' before the grid is built, so dgvProperty_ColumnWidthChanged stores widths in the
                ' array of the template being built.
                Me.cboSelectedType.SelectedIndex = 0
            Else
                ' A segment point with a parent is listed as a control point, at index 2.
                Me.cboSelectedType.SelectedIndex = 2
            End If
            UpdateSegmentPointPropertyGrid()
            mLastItem = EditingItem
        ElseIf TypeOf EditingItem Is cSegment Then
            Me.cboSelectedType.SelectedIndex = 1
            UpdateSegmentPropertyGrid()
            mLastItem = EditingItem
        ElseIf TypeOf EditingItem Is c2DRay Then
            Me.cboSelectedType.SelectedIndex = 3
            UpdateRayGrid()
            mLastItem = EditingItem
        ElseIf TypeOf EditingItem Is cObjectInfo Then 'Real Area Object.
            ' cObjectInfo leaves cboSelectedType unchanged and only empties the grid rows.
            UpdateObjectPropertyGrid()
            mLastItem = EditingItem
        ElseIf EditingItem Is Nothing Then
            ' With no item, the grid and both selectors are emptied. SelectedIndex -1 means no
            ' template array receives width changes.
            Me.dgvProperty.RowCount = 0
            Me.cboSelectedItem.Text = ""
            Me.cboSelectedItem.Items.Clear()
            Me.cboSelectedType.SelectedIndex = -1
        End If

        mManualInput = True
    End Sub

    Private Sub UpdateObjectPropertyGrid()
        ' Keeps the current columns and removes all rows.
        With Me.dgvProperty
            Dim tmpObj As cObjectInfo = EditingItem

            .Rows.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Shows a free segment point or a spline control point in Template1. It adds X and Y position
    ''' rows, plus a Distance row for a parented point whose MovingMode is Yonly. When the same
    ''' object is shown again, only the value cells are rewritten in place. Otherwise columns and
    ''' rows are rebuilt, and each row's mode is taken from VariableList first, then PickupPool, and
    ''' otherwise is Specified.
    ''' </summary>
    Private Sub UpdateSegmentPointPropertyGrid()
        With Me.dgvProperty
            Dim tmpSegPnt As cSegmentPoint = EditingItem
            ' A reference comparison with the item last shown. UpdateProperty assigns mLastItem
            ' only after this routine returns.
            If EditingItem Is mLastItem Then 'Can be update.
                'Update position.
                Try
                    .Item(1, 0).Value = tmpSegPnt.Position.X
                    .Item(1, 1).Value = tmpSegPnt.Position.Y
                    ' Row 2 exists only for a parented point that moves in Y only, as built below.
                    ' Any exception here, such as a missing row or a parent that does not cast to
                    ' cEllipse, drops through to the full rebuild.
                    If Not tmpSegPnt.Parent Is Nothing AndAlso TypeOf tmpSegPnt.Parent Is cSphere Then
                        Dim pSphere As cSphere = tmpSegPnt.Parent
                        .Item(1, 2).Value = pSphere.GetControlPointDistance(tmpSegPnt)
                    ElseIf Not tmpSegPnt.Parent Is Nothing AndAlso tmpSegPnt.MovingMode = cSegmentPoint.MovingModes.Yonly Then
                        Dim pEllipse As cEllipse = tmpSegPnt.Parent
                        .Item(1, 2).Value = pEllipse.GetControlPointDistance(tmpSegPnt)
                    End If
                    ' Skips the rebuild but still refreshes the object ID text at UpdateEnd.
                    GoTo UpdateEnd
                Catch ex As Exception
                End Try
            End If

            ' Full rebuild. Recreating the columns also drops every row before new rows are added.
            SetDgvPropertyTemplate1()
            Dim rowBase As Integer = 0
            Dim dgvcb As DataGridViewComboBoxCell

            .Rows.Clear()
            'Entry1. Pos-X
            .Rows.Add()
            .Item(0, rowBase).Value = "Position-" & Xstr
            .Item(1, rowBase).Value = tmpSegPnt.Position.X
            dgvcb = .Item(2, rowBase)
            ' Only XY points get an editable mode with three choices and an editable position.
            ' Other points show a single read-only Specified entry and a read-only position.
            If tmpSegPnt.MovingMode = cSegmentPoint.MovingModes.XY Then
                dgvcb.Items.AddRange(New String() {"Specified", "Variable", "Pickup"})
                dgvcb.ReadOnly = False
                .Item(1, rowBase).ReadOnly = False
            Else
                dgvcb.Items.Add("Specified")
                dgvcb.ReadOnly = True
                .Item(1, rowBase).ReadOnly = True
            End If
            ' A variable takes precedence. The pickup pool is searched only when no variable of
            ' type PosX exists.
            Dim tmpVar As cVariableItem = Me.IsVariable(cVariableItem.VariableItem.PosX)
            Dim tmpPickup As cPickupItem = Nothing
            If tmpVar Is Nothing Then
                tmpPickup = Me.IsPickup(cPickupItem.Types.PosX)
                If tmpPickup Is Nothing Then 'Not a Variable then specified
                    ' Specified: the limits show as 0 and are locked.
                    dgvcb.Value = dgvcb.Items(0).ToString
                    .Item(3, rowBase).Value = 0.0
                    .Item(4, rowBase).Value = 0.0
                    .Item(3, rowBase).ReadOnly = True
                    .Item(4, rowBase).ReadOnly = True
                Else 'Pickup
                    ' Pickup: column 3 holds the editable equation text and column 4 is blank and
                    ' locked. The equation is stored by dgvProperty_CellEndEdit when editing ends.
                    dgvcb.Value = dgvcb.Items(2).ToString
                    .Item(3, rowBase).Value = tmpPickup.PickupEq.ToString
                    .Item(4, rowBase).Value = ""
                    .Item(3, rowBase).ReadOnly = False
                    .Item(4, rowBase).ReadOnly = True
                End If
            Else 'Is a Variable, but does not checkif is pickup.
                ' Variable: both limits are shown and editable. Edits reach the cVariableItem
                ' through the column 3 and column 4 branches of dgvProperty_CellValueChanged.
                dgvcb.Value = dgvcb.Items(1).ToString
                .Item(3, rowBase).Value = tmpVar.Lowerlimit
                .Item(4, rowBase).Value = tmpVar.Upperlimit
                .Item(3, rowBase).ReadOnly = False
                .Item(4, rowBase).ReadOnly = False
            End If

            'Entry2. Pos-Y
            rowBase = rowBase + 1
            ' The Y row repeats the X row logic with the PosY IDs.
            .Rows.Add()
            .Item(0, rowBase).Value = "Position-" & Ystr
            .Item(1, rowBase).Value = tmpSegPnt.Position.Y
            dgvcb = .Item(2, rowBase)
            If tmpSegPnt.MovingMode = cSegmentPoint.MovingModes.XY Then
                dgvcb.Items.AddRange(New String() {"Specified", "Variable", "Pickup"})
                dgvcb.ReadOnly = False
                .Item(1, rowBase).ReadOnly = False
            Else
                dgvcb.Items.Add("Specified")
                dgvcb.ReadOnly = True
                .Item(1, rowBase).ReadOnly = True
            End If
            tmpVar = Me.IsVariable(cVariableItem.VariableItem.PosY)
            If tmpVar Is Nothing Then
                tmpPickup = Me.IsPickup(cPickupItem.Types.PosY)
                If tmpPickup Is Nothing Then
                    dgvcb.Value = dgvcb.Items(0).ToString
                    .Item(3, rowBase).Value = 0.0
                    .Item(4, rowBase).Value = 0.0
                    .Item(3, rowBase).ReadOnly = True
                    .Item(4, rowBase).ReadOnly = True
                Else
                    dgvcb.Value = dgvcb.Items(2).ToString
                    .Item(3, rowBase).Value = tmpPickup.PickupEq.ToString
                    .Item(4, rowBase).Value = ""
                    .Item(3, rowBase).ReadOnly = False
                    .Item(4, rowBase).ReadOnly = True
                End If
            Else
                dgvcb.Value = dgvcb.Items(1).ToString
                .Item(3, rowBase).Value = tmpVar.Lowerlimit
                .Item(4, rowBase).Value = tmpVar.Upperlimit
                .Item(3, rowBase).ReadOnly = False
                .Item(4, rowBase).ReadOnly = False
            End If

            ''Entry3. Entry of distance for Control point.
            If Not tmpSegPnt.Parent Is Nothing AndAlso tmpSegPnt.MovingMode = cSegmentPoint.MovingModes.Yonly Then
                ' The Distance label maps to SphereControlPointDistance in both GetTypeID and
                ' GetPickupTypeID, which is how edits to this row are routed.
                rowBase = rowBase + 1
                .Rows.Add()
                .Item(0, rowBase).Value = "Distance"

                ' Here the parent is read as cSpline, while the in-place update above reads it as
                ' cSphere or cEllipse. Each of those calls passes the point to
                ' GetControlPointDistance.
                Dim pSpline As cSpline = tmpSegPnt.Parent
                .Item(1, rowBase).Value = pSpline.GetControlPointDistance(tmpSegPnt)

                dgvcb = .Item(2, rowBase)
                ' The distance mode combo always offers all three choices and stays editable,
                ' unlike the position rows of non-XY points.
                dgvcb.Items.AddRange(New String() {"Specified", "Variable", "Pickup"})
                tmpVar = Me.IsVariable(cVariableItem.VariableItem.SphereControlPointDistance)
                If tmpVar Is Nothing Then
                    tmpPickup = Me.IsPickup(cPickupItem.Types.SphereControlPointDistance)
                    If tmpPickup Is Nothing Then
                        dgvcb.Value = dgvcb.Items(0).ToString
                        .Item(3, rowBase).Value = 0.0
                        .Item(4, rowBase).Value = 0.0
                        .Item(3, rowBase).ReadOnly = True
                        .Item(4, rowBase).ReadOnly = True
                    Else
                        dgvcb.Value = dgvcb.Items(2).ToString
                        .Item(3, rowBase).Value = tmpPickup.PickupEq.ToString
                        .Item(4, rowBase).Value = ""
                        .Item(3, rowBase).ReadOnly = False
                        .Item(4, rowBase).ReadOnly = True
                    End If
                Else
                    dgvcb.Value = dgvcb.Items(1).ToString
                    .Item(3, rowBase).Value = tmpVar.Lowerlimit
                    .Item(4, rowBase).Value = tmpVar.Upperlimit
                    .Item(3, rowBase).ReadOnly = False
                    .Item(4, rowBase).ReadOnly = False
                End If
            End If
UpdateEnd:
            ' Reached by both the in-place path and the rebuild path.
            Me.txtObjectID.Text = "Object " & tmpSegPnt.ObjectID
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds Template3 for a segment on every call. The fixed rows come first: name, curve type,
    ''' surface catalog, surface property and reflector. For splines, the Fresnel and facet rows
    ''' follow, their number depending on the flags. Then comes one row per entry in GetParameters.
    ''' Rows are appended with Rows.Add and addressed through rowBase, which each section advances
    ''' after filling its row. The label written in column 0 is the key that
    ''' dgvProperty_CellValueChanged resolves through GetTypeID.
    ''' </summary>
    Private Sub UpdateSegmentPropertyGrid(Optional ByVal Forceupdate As Boolean = False)
        With Me.dgvProperty
            Dim tmpSeg As cSegment = EditingItem

            If EditingItem Is mLastItem And Forceupdate = False Then
                ''Update is really not neccessary because every time when entry cell value is change, it will update to the ctrlDrawer automatically. <- Only the basic value (Not the property menu)
                ''The basic value actually no need to update.
            End If

            ' Column 1 cells are replaced row by row because every column of Template3 is a text
            ' column.
            SetDgvPropertyTemplate3()
            Dim rowBase As Integer = 0
            Dim dgvcb As DataGridViewComboBoxCell
            Dim dgvChkb As DataGridViewCheckBoxCell
            .Rows.Clear()

            'Name
            .Rows.Add()
            .Item(0, rowBase).Value = "Name"
            ' Each fixed row locks columns 2 to 4, because only parameter rows can be variables or
            ' pickups.
            .Item(1, rowBase) = New DataGridViewTextBoxCell
            .Item(1, rowBase).Value = tmpSeg.Name
            .Item(2, rowBase).ReadOnly = True
            .Item(3, rowBase).ReadOnly = True
            .Item(4, rowBase).ReadOnly = True

            rowBase = rowBase + 1
            .Rows.Add()
            .Item(0, rowBase).Value = "Curve Type"
            .Item(1, rowBase) = New DataGridViewComboBoxCell
            dgvcb = .Item(1, rowBase)
            BuildCurveTypeCombobox(dgvcb)
            ' Selects the list entry at the index GetTypeID returns for the segment's type, so the
            ' order in BuildCurveTypeCombobox must match those IDs.
            dgvcb.Value = dgvcb.Items(ctrlDrawer.ctrlDrawer.GetTypeID(tmpSeg.Type))
            .Item(2, rowBase).ReadOnly = True
            .Item(3, rowBase).ReadOnly = True
            .Item(4, rowBase).ReadOnly = True

            'SurfProp Catalog
            rowBase = rowBase + 1
            .Rows.Add()
            .Item(0, rowBase).Value = "SurfProp catalog"
            .Item(1, rowBase) = New DataGridViewComboBoxCell
            dgvcb = .Item(1, rowBase)
            ' Catalog names are read from the database at TPDBPath on every rebuild.
            Dim tmpDB As New cTPSQLDB.cTPSQLDB(TPDBPath)
            Dim surfPropCats() As String = tmpDB.GetSurfacePropertyCatalogs
            dgvcb.Value = Nothing
            dgvcb.Items.Clear()
            For i As Integer = 0 To surfPropCats.Length - 1
                dgvcb.Items.Add(surfPropCats(i))
            Next i
            ' An empty catalog is stored as Default. A catalog that is not in the list is also
            ' reset to Default, but the cell then shows entry 0. Building the grid can therefore
            ' change the segment's SurfPropCatalog.
            If tmpSeg.SurfPropCatalog = "" Then tmpSeg.SurfPropCatalog = "Default"
            Dim prefind As Boolean = False
            For i As Integer = 0 To surfPropCats.Length - 1
                If tmpSeg.SurfPropCatalog = surfPropCats(i) Then
                    dgvcb.Value = dgvcb.Items(i)
                    ' Moving i past the end stops the For loop after the first match.
                    i = surfPropCats.Length
                    prefind = True
                End If
            Next i
            If Not prefind Then
                tmpSeg.SurfPropCatalog = "Default"
                dgvcb.Value = dgvcb.Items(0)
            End If
            .Item(2, rowBase).ReadOnly = True
            .Item(3, rowBase).ReadOnly = True
            .Item(4, rowBase).ReadOnly = True

            'SurfProp Property
            rowBase = rowBase + 1
            .Rows.Add()
            .Item(0, rowBase).Value = "Surface Property"
            .Item(1, rowBase) = New DataGridViewComboBoxCell
            dgvcb = .Item(1, rowBase)
            ' The property list is read for the catalog as corrected above. The same empty and
            ' not-found handling follows, with <None> as the fallback value written to the
            ' segment.
            Dim surfProp() As String = tmpDB.GetSurfaceProperties(tmpSeg.SurfPropCatalog)
            dgvcb.Value = Nothing
            dgvcb.Items.Clear()
            For i As Integer = 0 To surfProp.Length - 1
                dgvcb.Items.Add(surfProp(i))
            Next i
            If tmpSeg.SurfPropProperty = "" Then tmpSeg.SurfPropProperty = "<None>"
            prefind = False
            For i As Integer = 0 To surfProp.Length - 1
                If tmpSeg.SurfPropProperty = surfProp(i) Then
                    dgvcb.Value = dgvcb.Items(i)
                    i = surfProp.Length
                    prefind = True
                End If
            Next i
            If Not prefind Then
                tmpSeg.SurfPropProperty = "<None>"
                dgvcb.Value = dgvcb.Items(0)
            End If
            .Item(2, rowBase).ReadOnly = True
            .Item(3, rowBase).ReadOnly = True
            .Item(4, rowBase).ReadOnly = True


            rowBase = rowBase + 1
            .Rows.Add()
            .Item(0, rowBase).Value = "Reflector?"
            .Item(1, rowBase) = New DataGridViewCheckBoxCell
            dgvChkb = .Item(1, rowBase)
            ' Check box rows send a Boolean back through CellValueChanged once
            ' CurrentCellDirtyStateChanged commits the click.
            dgvChkb.Value = tmpSeg.IsReflector
            .Item(2, rowBase).ReadOnly = True
            .Item(3, rowBase).ReadOnly = True
            .Item(4, rowBase).ReadOnly = True

            rowBase = rowBase + 1
            ' Fresnel and facet options appear only for cSpline segments.
            If TypeOf tmpSeg Is cSpline Then 'If is Spline, showing property about fresnel
                Dim tmpSpline As cSpline = tmpSeg
                .Rows.Add()
                .Item(0, rowBase).Value = "Fresnelized?"
                .Item(1, rowBase) = New DataGridViewCheckBoxCell
                dgvChkb = .Item(1, rowBase)
                dgvChkb.Value = tmpSeg.IsFresnel
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True

                rowBase = rowBase + 1
                ' With Fresnel off, the type and method rows are left out, and rowBase already
                ' points past the Fresnelized row.
                If dgvChkb.Value = False Then GoTo SkipFresnel

                .Rows.Add()
                .Item(0, rowBase).Value = "Fresnel Type"
                .Item(1, rowBase) = New DataGridViewComboBoxCell
                dgvcb = .Item(1, rowBase)
                BuildFresnelTypeCombobox(dgvcb)
                ' Selects by ID index, so the order in BuildFresnelTypeCombobox must match
                ' GetFresnelTypeID.
                dgvcb.Value = dgvcb.Items(ctrlDrawer.ctrlDrawer.GetFresnelTypeID(tmpSeg.FresnelType.ToString))
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True

                rowBase = rowBase + 1
                .Rows.Add()
                .Item(0, rowBase).Value = "Fresnelizing method"
                .Item(1, rowBase) = New DataGridViewComboBoxCell
                dgvcb = .Item(1, rowBase)
                BuildFresnelizingMethodCombobox(dgvcb)
                ' Selects by ID index, so the order in BuildFresnelizingMethodCombobox must match
                ' GetFresnelizingMethodID.
                dgvcb.Value = dgvcb.Items(ctrlDrawer.ctrlDrawer.GetFresnelizingMethodID(tmpSeg.FresnelingMethod.ToString))
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True


                ' The extra rows follow the method name read back from the combo. doe adds segment
                ' count and fringe, equawidth adds segment count, and equaheight adds height. Any
                ' other name adds no rows.
                Dim tmpstr As String = LCase(dgvcb.Value.ToString)
                Select Case tmpstr
                    Case "doe"
                        rowBase = rowBase + 1
                        .Rows.Add()
                        .Item(0, rowBase).Value = "Fresnel segment num."
                        .Item(1, rowBase) = New DataGridViewTextBoxCell
                        ' Labelled Fresnel segment num., which GetTypeID maps to PrismNum.
                        .Item(1, rowBase).Value = tmpSpline.PrismNumber
                        .Item(2, rowBase).ReadOnly = True
                        .Item(3, rowBase).ReadOnly = True
                        .Item(4, rowBase).ReadOnly = True

                        rowBase = rowBase + 1
                        .Rows.Add()
                        .Item(0, rowBase).Value = "Fresnel fringe"
                        .Item(1, rowBase) = New DataGridViewTextBoxCell
                        .Item(1, rowBase).Value = tmpSpline.Fringe
                        .Item(2, rowBase).ReadOnly = True
                        .Item(3, rowBase).ReadOnly = True
                        .Item(4, rowBase).ReadOnly = True
                        rowBase = rowBase + 1

                    Case "equawidth"
                        rowBase = rowBase + 1
                        .Rows.Add()
                        .Item(0, rowBase).Value = "Fresnel segment num."
                        .Item(1, rowBase) = New DataGridViewTextBoxCell
                        .Item(1, rowBase).Value = tmpSpline.PrismNumber
                        .Item(2, rowBase).ReadOnly = True
                        .Item(3, rowBase).ReadOnly = True
                        .Item(4, rowBase).ReadOnly = True
                        rowBase = rowBase + 1

                    Case "equaheight"
                        rowBase = rowBase + 1
                        .Rows.Add()
                        .Item(0, rowBase).Value = "Height"
                        .Item(1, rowBase) = New DataGridViewTextBoxCell
                        .Item(1, rowBase).Value = tmpSpline.FresnelHeight
                        .Item(2, rowBase).ReadOnly = True
                        .Item(3, rowBase).ReadOnly = True
                        .Item(4, rowBase).ReadOnly = True
                        rowBase = rowBase + 1

                End Select
SkipFresnel:
            End If

            ' The Facetizing method and Facet seg num rows appear only while Faceted? is checked.
            If TypeOf tmpSeg Is cSpline Then
                .Rows.Add()
                .Item(0, rowBase).Value = "Faceted?"
                .Item(1, rowBase) = New DataGridViewCheckBoxCell
                dgvChkb = .Item(1, rowBase)
                dgvChkb.Value = tmpSeg.IsFaceted
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True

                rowBase = rowBase + 1
                If dgvChkb.Value = False Then GoTo SkipFacet
                .Rows.Add()
                .Item(0, rowBase).Value = "Facetizing method"
                .Item(1, rowBase) = New DataGridViewComboBoxCell
                dgvcb = .Item(1, rowBase)
                BuildFacetizingMethodCombobox(dgvcb)
                ' Selects by ID index, so the order in BuildFacetizingMethodCombobox must match
                ' GetFacetizingMethodID.
                dgvcb.Value = dgvcb.Items(ctrlDrawer.ctrlDrawer.GetFacetizingMethodID(tmpSeg.FacetizingMethod.ToString))
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True

                rowBase = rowBase + 1
                .Rows.Add()
                .Item(0, rowBase).Value = "Facet seg num"
                .Item(1, rowBase) = New DataGridViewTextBoxCell
                .Item(1, rowBase).Value = tmpSeg.FacetSegNum.ToString
                .Item(2, rowBase).ReadOnly = True
                .Item(3, rowBase).ReadOnly = True
                .Item(4, rowBase).ReadOnly = True

                rowBase = rowBase + 1
SkipFacet:
            End If


            Dim j As Integer
            ' GetParameters is indexed from 1 here. Each parameter row shows its value, which is
            ' editable only when Writable. A parameter that CanBeVariable gets a mode combo, and
            ' Pickup is offered only when it CanBePickUp.
            For j = 1 To tmpSeg.GetParameters.Count
                Dim tmpParam As cParameter = tmpSeg.GetParameters(j)

                .Rows.Add()
                .Item(0, rowBase).Value = tmpParam.Description
                .Item(1, rowBase).Value = tmpParam.GetValue
                If tmpParam.Writable Then
                    .Item(1, rowBase).ReadOnly = False
                Else
                    .Item(1, rowBase).ReadOnly = True
                End If
                Dim tmpVar As cVariableItem
                If tmpParam.CanBeVariable Then
                    ' Parameter variables are looked up by description alone, whereas the point
                    ' rows search by type.
                    tmpVar = IsVariable(tmpParam.Description)
                    Dim dgvcb1 As New DataGridViewComboBoxCell
                    dgvcb1.Items.Add("Specified")
                    dgvcb1.Items.Add("Variable")
                    If tmpParam.CanBePickUp Then
                        dgvcb1.Items.Add("Pickup")
                    End If
                    .Item(2, rowBase) = dgvcb1
                    Dim tmpPickup As cPickupItem = Nothing
                    If tmpVar Is Nothing Then
                        ' The pickup type comes from the row label through GetPickupTypeID.
                        tmpPickup = IsPickup(GetPickupTypeID(.Item(0, rowBase).Value.ToString))
                        If tmpPickup Is Nothing Then
                            .Item(2, rowBase).Value = dgvcb1.Items(0)
                            .Item(3, rowBase).Value = 0.0
                            .Item(4, rowBase).Value = 0.0
                            .Item(3, rowBase).ReadOnly = True
                            .Item(4, rowBase).ReadOnly = True
                        Else
                            .Item(2, rowBase).Value = dgvcb1.Items(2)
                            ' Unlike the point grid, the locked upper-limit cell of a pickup
                            ' parameter shows 0 instead of being blank.
                            .Item(3, rowBase).Value = tmpPickup.PickupEq
                            .Item(4, rowBase).Value = 0.0
                            .Item(3, rowBase).ReadOnly = False
                            .Item(4, rowBase).ReadOnly = True
                        End If
                    Else
                        .Item(2, rowBase).Value = dgvcb1.Items(1)
                        .Item(3, rowBase).Value = tmpVar.Lowerlimit
                        .Item(4, rowBase).Value = tmpVar.Upperlimit
                        .Item(3, rowBase).ReadOnly = False
                        .Item(4, rowBase).ReadOnly = False
                    End If
                Else
                    ' Parameters that cannot be variables get a blank, locked text cell in column
                    ' 2 in place of a mode combo.
                    .Item(2, rowBase) = New DataGridViewTextBoxCell
                    .Item(2, rowBase).Value = ""
                    .Item(3, rowBase).Value = ""
                    .Item(4, rowBase).Value = ""
                    .Item(2, rowBase).ReadOnly = True
                    .Item(3, rowBase).ReadOnly = True
                    .Item(4, rowBase).ReadOnly = True
                End If
                rowBase = rowBase + 1
            Next j
            ' The object ID label is refreshed after the rows are in.
            Me.txtObjectID.Text = "Object " & tmpSeg.ObjectID
        End With
    End Sub

    ''' <summary>
    ''' Fills Template2 with one row per entry of the ray's RayHistory, so each row index equals its
    ''' history index. Angles are multiplied by 57.29577951308232, which is 180/π, so stored radians
    ''' show as degrees. For example, 0.5 radians shows as about 28.65.
    ''' </summary>
    Private Sub UpdateRayGrid()
        SetDgvPropertyTemplate2()
        Dim tmpRay As c2DRay = EditingItem
        Dim rayHis() As c2DRay = tmpRay.RayHistory
        Dim i As Integer
        With Me.dgvProperty
            .Rows.Clear()
            For i = 0 To UBound(rayHis)
                .Rows.Add()
                .Item(0, i).Value = i
                Dim tmpPoint As MathTool.struPoint = rayHis(i).Origin
                .Item(1, i).Value = tmpPoint.X
                .Item(2, i).Value = tmpPoint.Y
                tmpPoint = rayHis(i).Direction
                .Item(3, i).Value = tmpPoint.X
                .Item(4, i).Value = tmpPoint.Y
                .Item(5, i).Value = rayHis(i).RayType.ToString
                .Item(6, i).Value = 57.29577951308232 * rayHis(i).InAngle
                .Item(7, i).Value = 57.29577951308232 * rayHis(i).OutAngle
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds dgvIndex. Row 0 is the environment index, and each following row is one ObjectInfo
    ''' entry in enumeration order, labelled "Object " plus its ID. The counter i starts at its
    ''' default of 0.
    ''' </summary>
    Public Sub UpdateIndexGrid()
        ' Cleared before SetDgvIndexTemplate, which preserves it, and set again only after all
        ' values are in.
        mManualInput = False
        SetDgvIndexTemplate()
        Dim i As Integer
        With Me.dgvIndex
            .Rows.Clear()
            .Rows.Add()
            .Item(0, i).Value = "Env Index"
            .Item(1, i).Value = frmEditor2.CtrlDrawer1.EnvironmentRI
            i = i + 1
            Dim ObjInfo As cObjectInfo
            For Each ObjInfo In frmEditor2.CtrlDrawer1.ObjectInfo
                .Rows.Add()
                .Item(0, i).Value = "Object " & ObjInfo.ID
                .Item(1, i).Value = ObjInfo.RefractiveIndex
                i = i + 1
            Next
        End With
        mManualInput = True
    End Sub

    ''' <summary>
    ''' Stores a pickup equation when the user finishes editing column 3 of a row whose mode is
    ''' Pickup; CellValueChanged ignores that case. An invalid formula only raises a message, and
    ''' its text stays in the cell without being stored. A valid formula is added for EditingItem
    ''' under the pickup type from the row label, then the local PickupPool is refreshed and the
    ''' drawer retraces.
    ''' </summary>
    Private Sub dgvProperty_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProperty.CellEndEdit
        Dim tmp As Boolean
        tmp = dgvProperty.CurrentCell.ColumnIndex = 3 And LCase(dgvProperty.Item(2, dgvProperty.CurrentCell.RowIndex).Value) = "pickup"
        If tmp Then
            If Not frmEditor2.CtrlDrawer1.IsPickupStringValid(dgvProperty.CurrentCell.Value.ToString) Then
                MsgBox("The input formula is not valid, please check it again. ", MsgBoxStyle.OkOnly, "Error")
            Else
                frmEditor2.CtrlDrawer1.AddPickup(Me.EditingItem, GetPickupTypeID(dgvProperty.Item(0, dgvProperty.CurrentCell.RowIndex).Value.ToString), dgvProperty.CurrentCell.Value.ToString)
                PickupPool = frmEditor2.CtrlDrawer1.GetPickups

                frmEditor2.CtrlDrawer1.ReTrace()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends user edits in dgvProperty back to EditingItem or the drawer. It dispatches on the
    ''' column and row of CurrentCell: column 2 switches the row's mode, column 1 writes the value
    ''' for the property ID its label maps to, and columns 3 and 4 change a variable's limits.
    ''' e.RowIndex is used only inside the column 1 branch.
    ''' </summary>
    Private Sub dgvProperty_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProperty.CellValueChanged
        'PLEASE NOTE THAT FOR THE ROWS CONTAIN COMBOBOX, THE IT IS ALWAYS A BIT ADVANCE FROM THE OTHER TYPE OF CELLS.
        'E.G. THE next CELLVALUECHANGED WILL BE FIRE AFTER USER HAD SELECTED ANOTHER CELL.

        If Me.EditingItem Is Nothing Then Exit Sub 'No item select
        If Not mManualInput Then Exit Sub  'Manual input turn off by code instead of user
        If dgvProperty.CurrentCell Is Nothing Then Exit Sub
        If dgvProperty.CurrentCell.ColumnIndex = 2 Then  'Entry value combobox (Not the Value, so will not fire the Update of Value)
            Dim i As Integer = dgvProperty.CurrentCell.RowIndex
            ' The ID comes from the label. For parameter rows whose label GetTypeID does not list,
            ' it is UserDefinedVariable, and the label itself goes along as the variable
            ' description.
            Dim VarID As cVariableItem.VariableItem = GetTypeID(dgvProperty.Item(0, i).Value.ToString)
            Dim dgvCb As DataGridViewComboBoxCell = dgvProperty.CurrentCell
            Select Case LCase(dgvCb.Value.ToString)
                Case "variable" 'Create a variable from the entry.
                    ' Switching to Variable first drops any pickup on the same property, then
                    ' registers a variable with the current limit cells as its bounds. Those cells
                    ' hold 0 when the row was Specified.
                    frmEditor2.CtrlDrawer1.RemovePickup(Me.EditingItem, GetPickupTypeID(dgvProperty.Item(0, i).Value.ToString))
                    frmEditor2.CtrlDrawer1.AddVariable(Me.EditingItem, VarID, dgvProperty.Item(3, i).Value, dgvProperty.Item(4, i).Value, dgvProperty.Item(0, i).Value)
                    VariableList = frmEditor2.CtrlDrawer1.GetVariables(Me.EditingItem)  'Copy from ctrlDrawer1.Pickup to be display.
                    PickupPool = frmEditor2.CtrlDrawer1.GetPickups
                    dgvProperty.Item(3, i).ReadOnly = False
                    dgvProperty.Item(4, i).ReadOnly = False

                    frmEditor2.CtrlDrawer1.Invalidate()
                Case "pickup" 'Delete the corresponding item from the list and set to loc, could be specified or variable for default.
                    ' Switching to Pickup only removes the variable and unlocks column 3. The
                    ' pickup itself is created later by dgvProperty_CellEndEdit once an equation
                    ' is entered, which is why PickupPool is not refreshed here.
                    frmEditor2.CtrlDrawer1.RemoveVariable(Me.EditingItem, VarID, dgvProperty.Item(0, i).Value)
                    VariableList = frmEditor2.CtrlDrawer1.GetVariables(Me.EditingItem)  'Copy from ctrlDrawer1.Pickup to be display.
                    dgvProperty.Item(3, i).ReadOnly = False
                    dgvProperty.Item(4, i).ReadOnly = True
                    frmEditor2.CtrlDrawer1.Invalidate()
                Case Else 'Delete the corresponding item from the list and set to loc, could be specified or variable for default.
                    ' Specified, or any other text, removes both the variable and the pickup, then
                    ' resets both limits to 0 and locks them.
                    frmEditor2.CtrlDrawer1.RemoveVariable(Me.EditingItem, VarID, dgvProperty.Item(0, i).Value)
                    frmEditor2.CtrlDrawer1.RemovePickup(Me.EditingItem, GetPickupTypeID(dgvProperty.Item(0, i).Value.ToString))
                    VariableList = frmEditor2.CtrlDrawer1.GetVariables(Me.EditingItem)  'Copy from ctrlDrawer1.Pickup to be display.
                    PickupPool = frmEditor2.CtrlDrawer1.GetPickups
                    dgvProperty.Item(3, i).Value = 0.0
                    dgvProperty.Item(4, i).Value = 0.0
                    dgvProperty.Item(3, i).ReadOnly = True
                    dgvProperty.Item(4, i).ReadOnly = True
                    frmEditor2.CtrlDrawer1.Invalidate()
            End Select
        Else 'Entry Value cell
            'The only case that will fire the update value event is update the value. The combobox.
            If dgvProperty.CurrentCell.ColumnIndex = 1 Then 'DirectValue
                Dim tmpRow As Integer = e.RowIndex
                ' Each If below handles one ID and then leaves the handler, except the last three
                ' parameter cases.
                Dim tmpType As cVariableItem.VariableItem = GetTypeID(dgvProperty.Item(0, tmpRow).Value.ToString)
                ' A curve type change is passed to the drawer as the name selected in the combo.
                If tmpType = cVariableItem.VariableItem.CurveType Then
                    Dim tmpdgv As DataGridViewComboBoxCell = dgvProperty.CurrentCell
                    frmEditor2.CtrlDrawer1.SegmentChangeType(EditingItem, tmpdgv.Value.ToString)
                    Exit Sub
                End If
                ' Position text is converted to Single. Text that does not convert leaves the item
                ' unchanged while the cell still shows what was typed.
                If tmpType = cVariableItem.VariableItem.PosX Then
                    Dim tmpvar As Single
                    Try
                        tmpvar = dgvProperty.CurrentCell.Value
                        frmEditor2.CtrlDrawer1.SetValue(EditingItem, cVariableItem.VariableItem.PosX, tmpvar, "")
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    Exit Sub
                End If
                If tmpType = cVariableItem.VariableItem.PosY Then
                    Dim tmpvar As Single
                    Try
                        tmpvar = dgvProperty.CurrentCell.Value
                        frmEditor2.CtrlDrawer1.SetValue(EditingItem, cVariableItem.VariableItem.PosY, tmpvar, "")
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    Exit Sub
                End If
                ' Turning reflector on or off clears Fresnel on the segment and its mirror. It
                ' then rebuilds the grid with Forceupdate, so the Fresnel rows disappear, and
                ' retraces.
                If tmpType = cVariableItem.VariableItem.Reflector Then
                    Dim tmpvar As Boolean = dgvProperty.CurrentCell.Value
                    Dim tmpSeg As cSegment = Me.EditingItem
                    tmpSeg.IsReflector = tmpvar
                    tmpSeg.IsFresnel = False
                    'Update surface property
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSeg)
                    If Not tmpMirror Is Nothing Then
                        tmpMirror.IsReflector = tmpvar
                        tmpMirror.IsFresnel = False
                    End If
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' Fresnel and facet are kept apart: any Fresnel change clears IsFaceted on the
                ' spline and on its mirror. The rebuild adds or removes the Fresnel rows.
                If tmpType = cVariableItem.VariableItem.Fresnelized Then
                    Dim tmpvar As Boolean = dgvProperty.CurrentCell.Value
                    Dim tmpSpline As cSpline = Me.EditingItem
                    tmpSpline.IsFresnel = tmpvar
                    tmpSpline.IsFaceted = False
                    'Update surface property
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                    If Not tmpMirror Is Nothing Then
                        tmpMirror.IsFresnel = tmpvar
                        tmpMirror.IsFaceted = False
                    End If
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' The combo text is turned back into an ID with GetFresnelTypeID, and the rebuild
                ' then shows the matching entry.
                If tmpType = cVariableItem.VariableItem.FresnelType Then
                    Dim tmpvar As DataGridViewComboBoxCell = dgvProperty.CurrentCell
                    Dim tmpSpline As cSpline = Me.EditingItem
                    tmpSpline.FresnelType = ctrlDrawer.ctrlDrawer.GetFresnelTypeID(tmpvar.Value.ToString)
                    'Update surface property
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                    If Not tmpMirror Is Nothing Then tmpMirror.FresnelType = tmpSpline.FresnelType
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' The Fresnel segment count is parsed as an Integer. On failure the spline is
                ' unchanged. No rebuild follows because no rows depend on the count.
                If tmpType = cVariableItem.VariableItem.PrismNum Then
                    Dim tmpvar As Integer
                    Try
                        tmpvar = Integer.Parse(dgvProperty.CurrentCell.Value)
                        Dim tmpSpline As cSpline = Me.EditingItem
                        tmpSpline.PrismNumber = tmpvar
                        'Update surface property
                        Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                        If Not tmpMirror Is Nothing Then tmpMirror.PrismNumber = tmpvar
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    Exit Sub
                End If
                ' The fringe follows the same pattern as the segment count, converting to Single.
                If tmpType = cVariableItem.VariableItem.Fringe Then
                    Dim tmpvar As Single
                    Try
                        tmpvar = dgvProperty.CurrentCell.Value
                        Dim tmpSpline As cSpline = Me.EditingItem
                        tmpSpline.Fringe = tmpvar
                        'Update surface property
                        Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                        If Not tmpMirror Is Nothing Then tmpMirror.Fringe = tmpvar
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    Exit Sub
                End If
                ' A method change rebuilds the grid because the extra rows depend on the method
                ' name.
                If tmpType = cVariableItem.VariableItem.FresnelizingMethod Then
                    Dim tmpvar As DataGridViewComboBoxCell = dgvProperty.CurrentCell
                    Dim tmpSpline As cSpline = Me.EditingItem
                    tmpSpline.FresnelingMethod = ctrlDrawer.ctrlDrawer.GetFresnelizingMethodID(tmpvar.Value.ToString)
                    'Update surface property
                    Dim tmpMirror As cSpline = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                    If Not tmpMirror Is Nothing Then tmpMirror.FresnelingMethod = tmpSpline.FresnelingMethod
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' The height follows the same pattern, converting to Single.
                If tmpType = cVariableItem.VariableItem.FresnelHeight Then
                    Dim tmpvar As Single
                    Try
                        tmpvar = dgvProperty.CurrentCell.Value

                        Dim tmpSpline As cSpline = Me.EditingItem
                        tmpSpline.FresnelHeight = tmpvar
                        'Update surface property
                        Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                        If Not tmpMirror Is Nothing Then tmpMirror.FresnelHeight = tmpvar
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    Exit Sub
                End If
                ' The name is copied to the mirror, with no retrace.
                If tmpType = cVariableItem.VariableItem.Name Then
                    Dim tmpvar As String = dgvProperty.CurrentCell.Value
                    Dim tmpSeg As cSegment = Me.EditingItem
                    tmpSeg.Name = tmpvar
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSeg)
                    If Not tmpMirror Is Nothing Then tmpMirror.Name = tmpSeg.Name
                    Exit Sub
                End If
                ' A new catalog reloads the property list of the next row;
                ' UpdateSegmentPropertyGrid places the Surface Property row directly below the
                ' catalog row. The property is then reset to <None> on the segment and its mirror,
                ' and entry 0 is selected.
                If tmpType = cVariableItem.VariableItem.SurfPropCatalog Then
                    Dim tmpvar As String = dgvProperty.CurrentCell.Value.ToString
                    Dim tmpSeg As cSegment = Me.EditingItem
                    tmpSeg.SurfPropCatalog = tmpvar
                    'Update surface property
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSeg)
                    If Not tmpMirror Is Nothing Then tmpMirror.SurfPropCatalog = tmpSeg.SurfPropCatalog
                    'Need update surface Proprty combobox.
                    Dim dgvCB As DataGridViewComboBoxCell = dgvProperty.Item(1, e.RowIndex + 1)
                    dgvCB.Value = Nothing
                    Dim tmpDB As New cTPSQLDB.cTPSQLDB(TPDBPath)
                    Dim surfProp() As String = tmpDB.GetSurfaceProperties(tmpSeg.SurfPropCatalog)
                    dgvCB.Items.Clear()
                    For i As Integer = 0 To surfProp.Length - 1
                        dgvCB.Items.Add(surfProp(i))
                    Next i
                    tmpSeg.SurfPropProperty = "<None>"
                    If Not tmpMirror Is Nothing Then tmpMirror.SurfPropProperty = tmpSeg.SurfPropProperty
                    dgvCB.Value = dgvCB.Items(0)
                    Exit Sub
                End If
                ' A surface property is copied to the mirror without a retrace.
                If tmpType = cVariableItem.VariableItem.SurfProperty Then
                    Dim tmpvar As String = dgvProperty.CurrentCell.Value.ToString
                    Dim tmpSeg As cSegment = Me.EditingItem
                    tmpSeg.SurfPropProperty = tmpvar
                    'Update surface property
                    Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSeg)
                    If Not tmpMirror Is Nothing Then tmpMirror.SurfPropProperty = tmpSeg.SurfPropProperty
                    Exit Sub
                End If
                ' For control point distance, the parent is read as cSpline and the new distance
                ' is applied with SetControlPoint. The same distance goes to the mirror point on
                ' the mirror curve when both exist. A parse failure leaves everything unchanged.
                If tmpType = cVariableItem.VariableItem.SphereControlPointDistance Then
                    Dim tmpCtrlPnt As cSegmentPoint = Me.EditingItem
                    Dim pSpline As cSpline = tmpCtrlPnt.Parent
                    Dim pVar As Double
                    Try
                        pVar = Double.Parse(dgvProperty.CurrentCell.Value.ToString)
                        pSpline.SetControlPoint(tmpCtrlPnt, pVar)
                    Catch ex As Exception
                        Exit Sub
                    End Try
                    'Update mirror's control point (toward)
                    Dim tmpMirrorParent As cSpline = frmEditor2.CtrlDrawer1.GetMirrorCurve(pSpline)
                    Dim tmpMirrorCtrlPnt As cSegmentPoint = frmEditor2.CtrlDrawer1.GetMirrorPnt(tmpCtrlPnt)
                    If Not tmpMirrorParent Is Nothing AndAlso Not tmpMirrorCtrlPnt Is Nothing Then
                        tmpMirrorParent.SetControlPoint(tmpMirrorCtrlPnt, pVar)
                    End If
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' Turning facets on clears Fresnel, while turning them off leaves Fresnel as it
                ' is. The mirror gets the same treatment.
                If tmpType = cVariableItem.VariableItem.Faceted Then
                    Dim tmpvar As Boolean = dgvProperty.CurrentCell.Value
                    Dim tmpSpline As cSpline = EditingItem
                    tmpSpline.IsFaceted = tmpvar
                    If tmpvar Then tmpSpline.IsFresnel = False
                    'Update surface property
                    Dim tmpMirror As cSpline = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                    If Not tmpMirror Is Nothing Then
                        tmpMirror.IsFaceted = tmpvar
                        If tmpvar Then tmpMirror.IsFresnel = False
                    End If
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                If tmpType = cVariableItem.VariableItem.FacetizingMethod Then
                    Dim tmpvar As DataGridViewComboBoxCell = dgvProperty.CurrentCell
                    Dim tmpSpline As cSpline = Me.EditingItem
                    tmpSpline.FacetizingMethod = ctrlDrawer.ctrlDrawer.GetFacetizingMethodID(tmpvar.Value.ToString)
                    'Update surface property
                    Dim tmpMirror As cSpline = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                    If Not tmpMirror Is Nothing Then tmpMirror.FacetizingMethod = tmpSpline.FacetizingMethod
                    Me.UpdateSegmentPropertyGrid(True)
                    frmEditor2.CtrlDrawer1.ReTrace()
                    Exit Sub
                End If
                ' The facet count is converted implicitly to Integer. A failed conversion skips
                ' the rebuild and the retrace without a message.
                If tmpType = cVariableItem.VariableItem.FacetSegNum Then
                    Dim tmpSpline As cSpline = Me.EditingItem
                    Dim tmpvar As Integer = 0
                    Try
                        tmpvar = dgvProperty.CurrentCell.Value
                        tmpSpline.FacetSegNum = tmpvar
                        'Update surface property
                        Dim tmpMirror As cSegment = frmEditor2.CtrlDrawer1.GetMirrorCurve(tmpSpline)
                        If Not tmpMirror Is Nothing Then tmpMirror.FacetSegNum = tmpvar
                        Me.UpdateSegmentPropertyGrid(True)
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                    End Try
                    Exit Sub
                End If

                ' Sphere radius and the conic values set the first parameter whose description
                ' equals the row label. These three blocks have no Exit Sub, so control passes on
                ' to the remaining tests, which compare the same tmpType and so do not match.
                If tmpType = cVariableItem.VariableItem.SphereRadius Then
                    Dim tmpSphere As cSphere = Me.EditingItem
                    Dim tmpVar As Double
                    Try
                        tmpVar = dgvProperty.CurrentCell.Value
                        Dim prtparam As cParameter
                        For Each prtparam In tmpSphere.GetParameters
                            If prtparam.Description = dgvProperty.Item(0, tmpRow).Value.ToString Then
                                prtparam.SetValue(tmpVar)
                                Exit For
                            End If
                        Next
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                        Exit Sub
                    End Try
                End If
                If tmpType = cVariableItem.VariableItem.ConicConstant Then
                    Dim tmpCon As cConic = Me.EditingItem
                    Dim tmpVar As Double
                    Try
                        tmpVar = dgvProperty.CurrentCell.Value
                        Dim prtparam As cParameter
                        For Each prtparam In tmpCon.GetParameters
                            If prtparam.Description = dgvProperty.Item(0, tmpRow).Value.ToString Then
                                prtparam.SetValue(tmpVar)
                                Exit For
                            End If
                        Next
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                        Exit Sub
                    End Try
                End If
                If tmpType = cVariableItem.VariableItem.ConicCurvature Then
                    Dim tmpCon As cConic = Me.EditingItem
                    Dim tmpVar As Double
                    Try
                        tmpVar = dgvProperty.CurrentCell.Value
                        Dim prtparam As cParameter
                        For Each prtparam In tmpCon.GetParameters
                            If prtparam.Description = dgvProperty.Item(0, tmpRow).Value.ToString Then
                                prtparam.SetValue(tmpVar)
                                Exit For
                            End If
                        Next
                        frmEditor2.CtrlDrawer1.ReTrace()
                    Catch ex As Exception
                    End Try
                End If

            ElseIf dgvProperty.CurrentCell.ColumnIndex = 3 Then 'Lower Limit of the Variable.
                ' Limits are stored only for Variable rows. Pickup equations in column 3 are
                ' handled by CellEndEdit.
                If LCase(dgvProperty.Item(2, dgvProperty.CurrentCell.RowIndex).Value.ToString) <> "variable" Then Exit Sub
                Dim rowi As Integer = dgvProperty.CurrentCell.RowIndex
                Dim tmpVar As cVariableItem.VariableItem = GetTypeID(dgvProperty.Item(0, rowi).Value.ToString)
                Try
                    Dim ll As Single = dgvProperty.CurrentCell.Value
                    ' Found by type, and also by label when the type is UserDefinedVariable. If no
                    ' variable is found, the assignment throws and the Catch ends the handler.
                    Dim varItem As cVariableItem = Me.IsVariable(tmpVar, dgvProperty.Item(0, rowi).Value)
                    varItem.Lowerlimit = ll
                    ' Limit changes are followed by Invalidate only, with no ReTrace.
                    frmEditor2.CtrlDrawer1.Invalidate()
                    Exit Sub
                Catch ex As Exception
                    Exit Sub
                End Try
            ElseIf dgvProperty.CurrentCell.ColumnIndex = 4 Then 'Upper Limit of the Variable.
                ' Same as the column 3 branch, but for the upper limit.
                If LCase(dgvProperty.Item(2, dgvProperty.CurrentCell.RowIndex).Value.ToString) <> "variable" Then Exit Sub
                Dim rowi As Integer = dgvProperty.CurrentCell.RowIndex
                Dim tmpVar As cVariableItem.VariableItem = GetTypeID(dgvProperty.Item(0, rowi).Value.ToString)
                Try
                    Dim ll As Single = dgvProperty.CurrentCell.Value
                    Dim varItem As cVariableItem = Me.IsVariable(tmpVar, dgvProperty.Item(0, rowi).Value)
                    varItem.Upperlimit = ll
                    frmEditor2.CtrlDrawer1.Invalidate()
                    Exit Sub
                Catch ex As Exception
                    Exit Sub
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Committing on each dirty change makes a combo box or check box pick raise CellValueChanged
    ''' at once, instead of after the user leaves the cell.
    ''' </summary>
    Private Sub dgvProperty_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvProperty.CurrentCellDirtyStateChanged
        'Need call this even handler to allow showing the combobox value change.
        dgvProperty.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Turns a grid row label back into a property ID, comparing in lower case. The labels here
    ''' must match those written by the fill routines. For example, Position- followed by Xstr gives
    ''' PosX. Any label not listed, such as a parameter's own description, yields
    ''' UserDefinedVariable.
    ''' </summary>
    Private Function GetTypeID(ByVal description As String) As cVariableItem.VariableItem
        Select Case LCase(description)
            Case "position-" & LCase(Xstr)
                Return cVariableItem.VariableItem.PosX
            Case "position-" & LCase(Ystr)
                Return cVariableItem.VariableItem.PosY
            Case "curve type"
                Return cVariableItem.VariableItem.CurveType
            Case "reflector?"
                Return cVariableItem.VariableItem.Reflector
            Case "fresnelized?"
                Return cVariableItem.VariableItem.Fresnelized
            Case "fresnel type"
                Return cVariableItem.VariableItem.FresnelType
            Case "fresnel segment num."
                Return cVariableItem.VariableItem.PrismNum
            Case "fresnel fringe"
                Return cVariableItem.VariableItem.Fringe
            Case "fresnelizing method"
                Return cVariableItem.VariableItem.FresnelizingMethod
            Case "height"
                Return cVariableItem.VariableItem.FresnelHeight
            Case "name"
                Return cVariableItem.VariableItem.Name
            Case "surfprop catalog"
                Return cVariableItem.VariableItem.SurfPropCatalog
            Case "surface property"
                Return cVariableItem.VariableItem.SurfProperty
            Case "user-defined-variable"
                Return cVariableItem.VariableItem.UserDefinedVariable
            Case "distance"
                Return cVariableItem.VariableItem.SphereControlPointDistance
            Case "faceted?"
                Return cVariableItem.VariableItem.Faceted
            Case "facetizing method"
                Return cVariableItem.VariableItem.FacetizingMethod
            Case "facet seg num"
                Return cVariableItem.VariableItem.FacetSegNum
            Case "radius"
                Return cVariableItem.VariableItem.SphereRadius
            Case "conic constant"
                Return cVariableItem.VariableItem.ConicConstant
            Case "curvature"
                Return cVariableItem.VariableItem.ConicCurvature
            Case Else
                Return cVariableItem.VariableItem.UserDefinedVariable
        End Select
    End Function

    ''' <summary>
    ''' Same mapping for pickups, covering the six labels that can carry one. Any other label
    ''' reaches End Function and returns the default value of cPickupItem.Types.
    ''' </summary>
    Private Function GetPickupTypeID(ByVal description As String) As cPickupItem.Types
        Select Case LCase(description)
            Case "position-" & LCase(Xstr)
                Return cPickupItem.Types.PosX
            Case "position-" & LCase(Ystr)
                Return cPickupItem.Types.PosY
            Case "distance"
                Return cPickupItem.Types.SphereControlPointDistance
            Case "radius"
                Return cPickupItem.Types.Radius
            Case "conic constant"
                Return cPickupItem.Types.ConicConstant
            Case "curvature"
                Return cPickupItem.Types.ConicCurvature
        End Select
    End Function

    ''' <summary>
    ''' Appends the available segment type names in order. UpdateSegmentPropertyGrid selects by
    ''' index, so the entry positions must agree with GetTypeID.
    ''' </summary>
    Private Sub BuildCurveTypeCombobox(ByRef combo As DataGridViewComboBoxCell)
        Dim str() As String = ctrlDrawer.ctrlDrawer.GetAllAvaliableSegmentTypes
        Dim i As Integer
        For i = 0 To UBound(str)
            combo.Items.Add(str(i))
        Next
    End Sub

    ''' <summary>
    ''' Appends the Fresnel type names in the order GetFresnelTypeID indexes them.
    ''' </summary>
    Private Sub BuildFresnelTypeCombobox(ByRef combo As DataGridViewComboBoxCell)
        Dim str() As String = ctrlDrawer.ctrlDrawer.GetAllAvaliableFresnelTypes
        Dim i As Integer
        For i = 0 To UBound(str)
            combo.Items.Add(str(i))
        Next
    End Sub

    ''' <summary>
    ''' Appends the Fresnelizing method names in the order GetFresnelizingMethodID indexes them.
    ''' </summary>
    Private Sub BuildFresnelizingMethodCombobox(ByRef combo As DataGridViewComboBoxCell)
        Dim str() As String = ctrlDrawer.ctrlDrawer.GetAllAvaliableFresnelizingMethods
        Dim i As Integer
        For i = 0 To UBound(str)
            combo.Items.Add(str(i))
        Next
    End Sub

    ''' <summary>
    ''' Appends the facetizing method names in the order GetFacetizingMethodID indexes them.
    ''' </summary>
    Private Sub BuildFacetizingMethodCombobox(ByRef combo As DataGridViewComboBoxCell)
        Dim str() As String = ctrlDrawer.ctrlDrawer.GetAllAvaliableFacetizingMethods
        Dim i As Integer
        For i = 0 To UBound(str)
            combo.Items.Add(str(i))
        Next
    End Sub

    ''' <summary>
    ''' Returns the first variable in VariableList with the given type. Several variables can share
    ''' the UserDefinedVariable type, so for that type the description is compared too, ignoring
    ''' case. Returns Nothing when the list is unset or nothing matches.
    ''' </summary>
    Private Function IsVariable(ByVal type As cVariableItem.VariableItem, Optional ByVal desc As String = "") As cVariableItem
        If VariableList Is Nothing Then Return Nothing
        Dim tmpVar As cVariableItem
        For Each tmpVar In VariableList
            If tmpVar.VariableType = type Then
                If type = cVariableItem.VariableItem.UserDefinedVariable Then
                    If LCase(tmpVar.Description) = LCase(desc) Then
                        Return tmpVar
                    End If
                Else
                    Return tmpVar
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Overload that matches on description only, ignoring case. It serves parameter rows, whose
    ''' label is the description.
    ''' </summary>
    Private Function IsVariable(ByVal desc As String) As cVariableItem
        If VariableList Is Nothing Then Return Nothing
        Dim tmpVar As cVariableItem
        For Each tmpVar In VariableList
            If LCase(tmpVar.Description) = LCase(desc) Then
                Return tmpVar
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the pickup in PickupPool whose Target is the same object as EditingItem and whose
    ''' type matches. Pickups on other items with the same type are skipped.
    ''' </summary>
    Private Function IsPickup(ByVal type As cPickupItem.Types) As cPickupItem
        Dim pk As cPickupItem
        For Each pk In PickupPool
            If pk.Target Is Me.EditingItem And pk.Type = type Then
                Return pk
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies a refractive index typed by the user. Values that do not convert, or are below 1,
    ''' are ignored. Row 0 sets the environment index, and any other row index is used directly as
    ''' the key into ObjectInfo. Either way the drawer retraces.
    ''' </summary>
    Private Sub dgvIndex_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvIndex.CellValueChanged
        If Not mManualInput Then Exit Sub
        ' The row is taken from CurrentCell, the cell the user is editing.
        Dim i As Integer = dgvIndex.CurrentCell.RowIndex
        Dim tmpVar As Single
        Try
            tmpVar = dgvIndex.CurrentCell.Value
        Catch ex As Exception
            Exit Sub
        End Try
        If tmpVar < 1 Then Exit Sub
        If i = 0 Then
            frmEditor2.CtrlDrawer1.EnvironmentRI = tmpVar
            frmEditor2.CtrlDrawer1.ReTrace()
        Else
            Dim tmpObj As cObjectInfo = frmEditor2.CtrlDrawer1.ObjectInfo(i)
            tmpObj.RefractiveIndex = tmpVar
            frmEditor2.CtrlDrawer1.ReTrace()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the resized width for the next SetDgvIndexTemplate. It also fires while that routine
    ''' sets the widths, writing the same values back.
    ''' </summary>
    Private Sub dgvIndex_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvIndex.ColumnWidthChanged
        dgvIndexWidth(e.Column.Index) = e.Column.Width
    End Sub

    ''' <summary>
    ''' Commits at once so a typed index is applied without leaving the cell.
    ''' </summary>
    Private Sub dgvIndex_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvIndex.CurrentCellDirtyStateChanged
        dgvIndex.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Fires when the user or UpdateProperty changes the type, and refills the item list.
    ''' </summary>
    Private Sub cboSelectedType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSelectedType.SelectedIndexChanged
        UpdatecboSelectedItemItems()
    End Sub

    ''' <summary>
    ''' Fills cboSelectedItem with every item of the type chosen in cboSelectedType, using texts
    ''' such as "Segment 4" or "Control point 2 in Segment 4". It then selects the entry equal to
    ''' the text built for EditingItem. The selection is made with mManualInput off, so
    ''' cboSelectedItem_SelectedIndexChanged does not send it back to the drawer. When EditingItem
    ''' is of another type, the text is cleared and nothing is selected.
    ''' </summary>
    Public Sub UpdatecboSelectedItemItems()
        'Get the prefix of the selected editing object. 
        'Call this function after the cboSelectedItem.Clear and cboSelectItem.Add
        'to make the cboSelectedItem has the correct selection
        Dim strSel As String = ""
        If Not Me.EditingItem Is Nothing Then
            If TypeOf Me.EditingItem Is cSegmentPoint Then
                Dim tmpSegPnt As cSegmentPoint = Me.EditingItem
                If tmpSegPnt.Parent Is Nothing Then
                    ' For example, a point with ID 3 and no parent gives "Segment point 3"; the
                    ' same ID inside segment 5 gives "Control point 3 in Segment 5".
                    strSel = "Segment point " & tmpSegPnt.ID.ToString
                Else
                    Dim tmpSeg As cSegment = tmpSegPnt.Parent
                    strSel = "Control point " & tmpSegPnt.ID.ToString & " in Segment " & tmpSeg.ID.ToString
                End If
            ElseIf TypeOf Me.EditingItem Is cSegment Then
                Dim tmpSeg As cSegment = Me.EditingItem
                strSel = "Segment " & tmpSeg.ID.ToString
            ElseIf TypeOf Me.EditingItem Is c2DRay Then
                Dim tmpRay As c2DRay = Me.EditingItem
                strSel = "Ray " & tmpRay.ID.ToString
            End If
        End If

        With Me.cboSelectedItem
            .Text = ""
            Dim tmpstr As String = ""
            ' Stays -1 when EditingItem is not in the list just built.
            Dim selIndex As Integer = -1 'Check whether the selected item is in the correct type.
            Dim i As Integer = 0
            Select Case Me.cboSelectedType.SelectedIndex
                Case 0 'Segment point
                    Dim SegPntPool As Collection = frmEditor2.CtrlDrawer1.SegmentPoint
                    .Items.Clear()
                    Dim tmpSegPnt As cSegmentPoint
                    For Each tmpSegPnt In SegPntPool
                        ' Only free points are listed here; parented points are listed under
                        ' Control Point.
                        If tmpSegPnt.Parent Is Nothing Then
                            tmpstr = "Segment point " & tmpSegPnt.ID.ToString
                            .Items.Add(tmpstr)
                            If tmpstr = strSel Then selIndex = i
                            i = i + 1
                        End If
                    Next
                Case 1 'Segment
                    Dim selPool As Collection = frmEditor2.CtrlDrawer1.Segment
                    .Items.Clear()
                    Dim tmpSeg As cSegment
                    For Each tmpSeg In selPool
                        tmpstr = "Segment " & tmpSeg.ID.ToString
                        .Items.Add(tmpstr)
                        If tmpstr = strSel Then selIndex = i
                        i = i + 1
                    Next
                Case 2 'ControlPoint
                    Dim ctrlPntPool As Collection = frmEditor2.CtrlDrawer1.Segment
                    .Items.Clear()
                    Dim tmpSeg As cSegment
                    For Each tmpSeg In ctrlPntPool
                        ' Control points are listed for splines only, segment by segment, with i
                        ' counting across all of them so it matches the combo index.
                        If TypeOf tmpSeg Is cSpline Then
                            Dim cpoolPnt As Collection = tmpSeg.GetCtrlPnt()
                            Dim tmpCtrlPnt As cSegmentPoint
                            For Each tmpCtrlPnt In cpoolPnt
                                tmpstr = "Control point " & tmpCtrlPnt.ID.ToString & " in Segment " & tmpSeg.ID.ToString
                                .Items.Add(tmpstr)
                                If tmpstr = strSel Then selIndex = i
                                i = i + 1
                            Next
                        End If
                    Next
                Case 3 'Ray
                    Dim RayPool As Collection = frmEditor2.CtrlDrawer1.Raypool
                    .Items.Clear()
                    Dim tmpray As c2DRay
                    For Each tmpray In RayPool
                        tmpstr = "Ray " & tmpray.ID.ToString
                        .Items.Add(tmpstr)
                        If tmpstr = strSel Then selIndex = i
                        i = i + 1
                    Next
            End Select
            If selIndex <> -1 Then
                mManualInput = False
                .SelectedIndex = selIndex
                mManualInput = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' A user pick asks the drawer to switch its editing item, passing the chosen entry's text.
    ''' </summary>
    Private Sub cboSelectedItem_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSelectedItem.SelectedIndexChanged
        If Not mManualInput Then Exit Sub
        frmEditor2.CtrlDrawer1.ChangeEditingItem(Me.cboSelectedItem.Text)
    End Sub

    ''' <summary>
    ''' Stores the new width in the template array for the current type. Types 0 and 2 use
    ''' Template1, 3 uses Template2 and 1 uses Template3, the same choices UpdateProperty makes.
    ''' With no type selected, nothing is stored.
    ''' </summary>
    Private Sub dgvProperty_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles dgvProperty.ColumnWidthChanged
        Select Case Me.cboSelectedType.SelectedIndex
            Case 0, 2
                dgvPropertyWidth_Template1(e.Column.Index) = e.Column.Width
            Case 3
                dgvPropertyWidth_Template2(e.Column.Index) = e.Column.Width
            Case 1
                dgvPropertyWidth_Template3(e.Column.Index) = e.Column.Width
        End Select
    End Sub
End Class
