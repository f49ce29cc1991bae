Imports System.IO
Imports clsTPBasicClass.TPBasicClass
Imports ctrlDrawer

Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

#Region "Grid templates"

    ''' <summary>
    ''' Operand columns: 0 type, 1 summary, 2 weight, 3 entity, 4 region, 5 target.
    ''' </summary>
    Private Sub SetdgvOperandTemplate()
        If dgvOperandWidth Is Nothing Then dgvOperandWidth = New Integer() {90, 80, 50, 90, 90, 120}
        With dgvOperand
            .Columns.Clear()
            .AllowUserToAddRows = False
            Dim cboType As New DataGridViewComboBoxColumn
            cboType.Items.AddRange(New Object() {"Flux", "Irradiance", "Intensity", "CIEu'v'", "CIExy", "Irr Profile", "Can Profile"})
            .Columns.AddRange(New DataGridViewColumn() {cboType, New DataGridViewComboBoxColumn, New DataGridViewTextBoxColumn,
                New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn})
            Dim names() As String = {"Type", "Summary", "Weight", "Entity", "Region", "Target"}
            For i As Integer = 0 To 5
                .Columns(i).HeaderText = names(i)
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(i).Width = dgvOperandWidth(i)
            Next
            .Columns(4).ReadOnly = True
            .Columns(5).ReadOnly = True
        End With
    End Sub

    ''' <summary>
    ''' Object columns: 0 create, 1 ID, 2 name, 3 material catalog, 4 material property, 5 type,
    ''' 6 type parameter, 7 after-scheme. Row 0 carries only the scheme run before any object.
    ''' </summary>
    Private Sub SetdgvObjectTemplate()
        If dgvObjectWidth Is Nothing Then dgvObjectWidth = New Integer() {50, 40, 80, 90, 90, 100, 100, 120}
        With dgvObject
            .Columns.Clear()
            .AllowUserToAddRows = False
            Dim cboType As New DataGridViewComboBoxColumn
            cboType.Items.AddRange(New Object() {"RadialSymmetry", "Biaxial", "Extrusion", "Revolve"})
            .Columns.AddRange(New DataGridViewColumn() {New DataGridViewCheckBoxColumn, New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn,
                New DataGridViewComboBoxColumn, New DataGridViewComboBoxColumn, cboType, New DataGridViewTextBoxColumn, New DataGridViewTextBoxColumn})
            Dim names() As String = {"Create", "ID", "Name", "Mat. Catalog", "Mat. Property", "Type", "Parameter", "After-scheme"}
            For i As Integer = 0 To 7
                .Columns(i).HeaderText = names(i)
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(i).Width = dgvObjectWidth(i)
            Next
            .Columns(1).ReadOnly = True
            .Rows.Add()
            For i As Integer = 0 To 6
                .Item(i, 0).ReadOnly = True
            Next
            ' Not a number, so the lookups by ID in column 1 pass over this row.
            .Item(1, 0).Value = "-"
            .Item(2, 0).Value = "Pre-scheme"
            .Item(7, 0).Value = PreScheme
        End With
    End Sub

    ''' <summary>
    ''' VarPool is the editor's own variable pool, so variables added here stay in the design, and
    ''' the grid shows them: 0 name, 1 target, 2 type, 3 value, 4 lower, 5 upper limit. Only
    ''' user-defined rows can be edited here.
    ''' </summary>
    Public Sub UpdateVarList()
        If dgvVarListWidth Is Nothing Then dgvVarListWidth = New Integer() {70, 90, 80, 50, 50, 50}
        Dim keep As Boolean = mManualUpdate
        mManualUpdate = False
        With dgvVarList
            If .ColumnCount = 0 Then
                .AllowUserToAddRows = False
                Dim names() As String = {"Name", "Target", "Type", "Value", "Lower", "Upper"}
                For i As Integer = 0 To 5
                    .Columns.Add(names(i), names(i))
                    .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                    .Columns(i).Width = dgvVarListWidth(i)
                Next
            End If
            .Rows.Clear()
            VarPool = frmEditor2.CtrlDrawer1.GetVariables()
            For Each v As cVariableItem In VarPool
                Dim r As Integer = .Rows.Add()
                Dim user As Boolean = v.VariableType = cVariableItem.VariableItem.UserDefinedVariable
                .Item(0, r).Value = v.Description
                If v.TargetObject IsNot Nothing Then .Item(1, r).Value = TypeName(v.TargetObject) & " " & v.TargetObject.ID.ToString
                .Item(2, r).Value = If(user, "User-defined", v.VariableType.ToString)
                .Item(3, r).Value = v.Value
                .Item(4, r).Value = v.Lowerlimit
                .Item(5, r).Value = v.Upperlimit
                .Rows(r).ReadOnly = Not user
                .Item(1, r).ReadOnly = True
                .Item(2, r).ReadOnly = True
            Next
        End With
        mManualUpdate = keep
    End Sub

    ''' <summary>
    ''' One row per object of the editor after the pre-scheme row. Setting the type last builds
    ''' column 6 through dgvObject_CellValueChanged.
    ''' </summary>
    Public Sub UpdatedgvObject()
        If dgvObject.ColumnCount = 0 Then SetdgvObjectTemplate()
        Dim keep As Boolean = mManualUpdate
        mManualUpdate = False
        Dim catalogs() As String = Nothing
        Try
            catalogs = New cTPSQLDB.cTPSQLDB(TPDBPath).GetMaterialCatalogs()
        Catch ex As Exception
            ' Without the host's database only the stored names are offered.
        End Try
        With dgvObject
            While .RowCount > 1
                .Rows.RemoveAt(1)
            End While
            .Item(7, 0).Value = PreScheme
            For Each o As cObjectInfo In frmEditor2.CtrlDrawer1.ObjectInfo
                Dim r As Integer = .Rows.Add()
                .Item(0, r).Value = o.NeedCreate
                .Item(1, r).Value = o.ID
                .Item(2, r).Value = o.Name
                Dim cat As DataGridViewComboBoxCell = CType(.Item(3, r), DataGridViewComboBoxCell)
                If catalogs IsNot Nothing Then cat.Items.AddRange(catalogs)
                If o.MaterialCatalog <> "" AndAlso Not cat.Items.Contains(o.MaterialCatalog) Then cat.Items.Add(o.MaterialCatalog)
                If o.MaterialCatalog <> "" Then cat.Value = o.MaterialCatalog
                Dim prop As DataGridViewComboBoxCell = CType(.Item(4, r), DataGridViewComboBoxCell)
                If o.MaterialProperty <> "" Then
                    prop.Items.Add(o.MaterialProperty)
                    prop.Value = o.MaterialProperty
                End If
                .Item(7, r).Value = o.AfterScheme
                mManualUpdate = True
                .Item(5, r).Value = o.ObjectType.ToString
                mManualUpdate = False
            Next
        End With
        mManualUpdate = keep
    End Sub

#End Region

#Region "Operand errors"

    ''' <summary>
    ''' The map of an operand row: FileName, or the working map of the entity in column 3. The
    ''' region in column 4 ("left,top,right,bottom" as fractions of the map, "" for all of it) is
    ''' evaluated.
    ''' </summary>
    Private Function ReadOperandMap(ByVal RowID As Integer, ByVal FileName As String, ByVal prefix As String) As mapcalculate.clsMapcalculate
        If FileName = "" Then
            FileName = mDefaultWorkingPath & "\" & prefix & CStr(dgvOperand.Item(3, RowID).Value).Replace("/", "+") & ".txt"
        End If
        Dim map As New mapcalculate.clsMapcalculate(FileName)
        Dim region As String = CStr(dgvOperand.Item(4, RowID).Value)
        If region = "" Then
            map.StartCal()
        Else
            Dim v() As Double = Array.ConvertAll(region.Split(","c), Function(x) Double.Parse(x, Globalization.CultureInfo.InvariantCulture))
            Dim pts(3) As MathTool.struPoint
            pts(0).SetVec(CDbl(v(0)) * map.MapWidth, CDbl(v(1)) * map.MapHeight)
            pts(1).SetVec(CDbl(v(2)) * map.MapWidth, CDbl(v(1)) * map.MapHeight)
            pts(2).SetVec(CDbl(v(2)) * map.MapWidth, CDbl(v(3)) * map.MapHeight)
            pts(3).SetVec(CDbl(v(0)) * map.MapWidth, CDbl(v(3)) * map.MapHeight)
            map.StartCalRelPolygon(pts)
        End If
        Return map
    End Function

    Private Function OperandWeight(ByVal RowID As Integer) As Double
        Return Double.Parse(dgvOperand.Item(2, RowID).Value.ToString)
    End Function

    ''' <summary>
    ''' Weight times the squared distance of a colour from the target "(x,y)" in column 5.
    ''' </summary>
    Private Function ColourError(ByVal RowID As Integer, ByVal colour As MathTool.struPoint) As Double
        Dim t() As String = CStr(dgvOperand.Item(5, RowID).Value).Replace("(", "").Replace(")", "").Split(","c)
        Return OperandWeight(RowID) * ((colour.X - Double.Parse(t(0), Globalization.CultureInfo.InvariantCulture)) ^ 2 + (colour.Y - Double.Parse(t(1), Globalization.CultureInfo.InvariantCulture)) ^ 2)
    End Function

    ''' <summary>
    ''' Weight times the squared difference between the flux in the region and the target in
    ''' column 5.
    ''' </summary>
    Private Function CalculateFluxError(ByVal RowID As Integer, ByVal FileName As String) As Double
        Dim map As mapcalculate.clsMapcalculate = ReadOperandMap(RowID, FileName, "!irr_")
        Return OperandWeight(RowID) * (map.TotalFlux - CDbl(dgvOperand.Item(5, RowID).Value)) ^ 2
    End Function

    Private Function CalculateCIExyError(ByVal RowID As Integer, ByVal FileName As String) As Double
        Return ColourError(RowID, ReadOperandMap(RowID, FileName, "!ciexy_").AveragedCIExy)
    End Function

    Private Function CalculateCIEuvError(ByVal RowID As Integer, ByVal FileName As String) As Double
        Return ColourError(RowID, ReadOperandMap(RowID, FileName, "!cieuv_").AveragedCIEuv)
    End Function

#End Region

#Region "Targets"

    ''' <summary>
    ''' Puts the target of the current cell back into frmCandelaTargetEditor (the reverse of
    ''' ConvertCandelaTargetToString): the plane, and its points; two stored half-planes become
    ''' the negative and positive angles of the one plane.
    ''' </summary>
    Private Sub ConvertStringToCandelaTarget()
        Dim ang() As Double = Nothing, phi() As Double = Nothing, val(,) As Double = Nothing
        StringToArray(dgvOperand.CurrentCell.Value.ToString, ang, phi, val)
        If val Is Nothing Then Exit Sub
        With frmCandelaTargetEditor
            .InteractiveAngularSelector1.SelectedID = CInt(phi(0))
            .CtlChartClicker1.ClearCtrlPnt()
            For i As Integer = 0 To UBound(ang)
                If phi.Length = 2 AndAlso ang(i) > 0 Then .CtlChartClicker1.AddCtrlPnt(New PointF(-ang(i), val(1, i)), False)
                .CtlChartClicker1.AddCtrlPnt(New PointF(ang(i), val(0, i)), False)
            Next
            .ControlPoint = SortPointF(.CtlChartClicker1.GetCtrlPnt())
        End With
    End Sub

    ''' <summary>
    ''' The reverse of ConvertIrradianceTargetToString.
    ''' </summary>
    Private Sub ConvertStringToIrradianceTarget()
        Dim x, y As Double, dir As String = "", loc() As Double = Nothing, val() As Double = Nothing
        StringToArray(dgvOperand.CurrentCell.Value.ToString, x, y, dir, loc, val)
        If val Is Nothing Then Exit Sub
        With frmIrradianceTargetEditor
            .CrossPosition = New PointF(CSng(x), CSng(y))
            .txtPosition.Text = "(" & x.ToString & "," & y.ToString & ")"
            .rbHorizontal.Checked = (dir = "H")
            .rbVertical.Checked = (dir <> "H")
            .Horizontal = (dir = "H")
            .CtlChartClicker1.ClearCtrlPnt()
            For i As Integer = 0 To UBound(loc)
                .CtlChartClicker1.AddCtrlPnt(New PointF(CSng(loc(i)), CSng(val(i))), False)
            Next
            .ControlPoint = SortPointF(.CtlChartClicker1.GetCtrlPnt())
        End With
    End Sub

    Private Sub ArrayInsert(ByRef arr() As Double, ByVal index As Integer, ByVal value As Double)
        ReDim Preserve arr(arr.Length)
        For i As Integer = UBound(arr) To index + 1 Step -1
            arr(i) = arr(i - 1)
        Next
        arr(index) = value
    End Sub

#End Region

#Region "Setup file"

    ''' <summary>
    ''' Every named control below ctrl, grids included but not their inner parts.
    ''' </summary>
    Private Function GetAllControls(ByVal ctrl As Control) As Control()
        Dim lst As New List(Of Control)
        For Each c As Control In ctrl.Controls
            If c.Name <> "" Then lst.Add(c)
            If Not TypeOf c Is DataGridView Then lst.AddRange(GetAllControls(c))
        Next
        Return lst.ToArray()
    End Function

    Private Function GetControl(ByVal ctrl As Control, ByVal name As String) As Control
        If name = "" Then Return Nothing
        Dim found() As Control = ctrl.Controls.Find(name, True)
        If found.Length = 0 Then Return Nothing
        Return found(0)
    End Function

    ''' <summary>
    ''' Writes what LoadDataFromFile reads: "name=text" for a text box, and for a grid
    ''' "name=columns,rows" followed by one line per row of "(textbox)v", "(combo)v" or "(check)v"
    ''' cells joined by ",", with " " for an empty cell.
    ''' </summary>
    Private Sub SaveControlData(ByVal ctrl As Control, ByVal sw As StreamWriter)
        If TypeOf ctrl Is TextBox Then
            sw.WriteLine(ctrl.Name & "=" & ctrl.Text)
        ElseIf TypeOf ctrl Is DataGridView Then
            Dim dgv As DataGridView = CType(ctrl, DataGridView)
            sw.WriteLine(dgv.Name & "=" & dgv.ColumnCount & "," & dgv.RowCount)
            For i As Integer = 0 To dgv.RowCount - 1
                Dim cells As New List(Of String)
                For j As Integer = 0 To dgv.ColumnCount - 1
                    Dim cell As DataGridViewCell = dgv.Item(j, i)
                    Dim v As String = If(cell.Value Is Nothing OrElse cell.Value.ToString = "", " ", cell.Value.ToString)
                    If TypeOf cell Is DataGridViewComboBoxCell Then
                        cells.Add("(combo)" & v)
                    ElseIf TypeOf cell Is DataGridViewCheckBoxCell Then
                        cells.Add("(check)" & v)
                    Else
                        cells.Add("(textbox)" & v)
                    End If
                Next
                sw.WriteLine(String.Join(",", cells))
            Next
        End If
    End Sub

#End Region

End Class
