' Shows the density map either as a grid or as a 3D surface, and keeps its cell sizes in step with
' the target and weight grids on frmTarget. It also sets the corners of the coordinate control
' from the chosen origin. It loads the free variables of the density equation into dgvVar, and
' evaluates that equation at every cell centre. The fields dencellwidth and dencellheight hold the
' drawn cell sizes and are shared between handlers. txtSizeX/txtSizeY give the physical map size,
' and txtCellX/txtCellY give the cell counts. btnLoadVar must fill dgvVar before btnGenVarDen
' reads it, and Ctrl2DCS1's corners supply the upper-left point used for the cell centres.
Imports TextureGeneratorLib.clsTexture
Imports TextureGeneratorLib.clsTexture.clsRegion
Imports MathTool
Imports ctrlGrid.ctrlGrid_TO
Imports ControL_GraphChart2D
Imports clsParser
Imports D3DGraphChart.MapCalculation

Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When ticked, builds node coordinates for the 3D control from the drawn cell sizes. The map
    ''' is centred on the origin and scaled so its longer side spans 10 units. For example, with
    ''' size 2 x 1 the shifts are -1 and -0.5 and the scale is 10/2 = 5. Two columns of width 1 then
    ''' give X = (-1 + 0.5) * 5 = -2.5 and -2.5 + (0.5 + 0.5) * 5 = 2.5. When unticked, it only
    ''' swaps which control is visible.
    ''' </summary>
    Private Sub chk3D_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk3D.CheckedChanged
        If chk3D.Checked Then
            'Set the range of the x, y, and z axis of the D3D graphic control.
            Dim MapDrawScale As Double
            Dim MapDrawShift As Double
            Dim MapDrawShift2 As Double
            Dim MapDrawX() As Double
            Dim MapDrawY() As Double
            Dim MapDrawZ(,) As Double
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            'Set up the D3D control if it is not initialized.
            If D3DMap.isInitialized = False Then
                'Locate on the location of the DensityMap
                D3DMap.Location = dgvDensityMap.Location
                D3DMap.Size = dgvDensityMap.Size
                ' Anchoring on all four sides lets the overlay resize with the form, the same way
                ' the grid it covers does.
                D3DMap.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
                D3DMap.Visible = True
                'Set up the D3DMap control. 
                With D3DMap
                    ' Device setup runs only the first time, because it is guarded by
                    ' isInitialized; later ticks reuse the same device.
                    .InitializeD3DDevice()
                    .ClearPopupMenu()
                    .UserOperation.AllowUserScale = True
                    .UserOperation.AllowUserTranslation = False
                    .Light = True
                End With
            End If

            'Draw the density map in D3D and the DensityMap is invisible if chk3D is checked. If it is unchecked, the D3D control is invisible and DensityMap is visible.
            With D3DMap
                .Visible = True
                ' Uses 16 colour levels from 0 to 10% above the grid's largest value, so the
                ' highest cell does not sit exactly on the top of the scale.
                .SetColorBar(D3DGraphChart.D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, dgvDensityMap.MaxValue * 1.1)

                'Modify
                ReDim MapDrawX(dgvDensityMap.ColumnCount - 1)
                ' One X per column, one Y per row, and a Z for each column and row pair.
                ReDim MapDrawY(dgvDensityMap.RowCount - 1)
                ReDim MapDrawZ(dgvDensityMap.ColumnCount - 1, dgvDensityMap.RowCount - 1)

                'Calculate the MapDrawXY: the unit of MapDraw is m at the begining.
                Try
                    MapDrawShift = -0.5 * CDbl(txtSizeX.Text)
                    MapDrawShift2 = -0.5 * CDbl(txtSizeY.Text)
                    ' Takes the larger of the two sizes so that the aspect ratio is kept: both
                    ' axes are multiplied by the same factor.
                    MapDrawScale = 10 / CDbl(Math.Max(CDbl(txtSizeX.Text), CDbl(txtSizeY.Text)))
                Catch ex As Exception
                    ' Non-numeric size text unticks the box, which shows the grid again.
                    chk3D.Checked = False
                    ' Leaving here skips all drawing with an unset scale. Unticking re-enters this
                    ' handler through its Else branch, which hides D3DMap again even though it was
                    ' made visible above.
                    Exit Sub
                End Try

                ' Refreshes the shared fields from the grid's current drawn sizes, so the 3D
                ' spacing follows any widths or heights the user has edited.
                dencellwidth = dgvDensityMap.GetCellDrawnWidth
                dencellheight = dgvDensityMap.GetCellDrawnHeight

                ' Each X is a column centre: the first lies half a width from the left edge, and
                ' each later centre adds half of the previous width plus half of its own.
                MapDrawX(0) = (MapDrawShift + 0.5 * dencellwidth(0)) * MapDrawScale
                For i = 1 To dgvDensityMap.ColumnCount - 1
                    MapDrawX(i) = MapDrawX(i - 1) + (0.5 * dencellwidth(i - 1) + 0.5 * dencellwidth(i)) * MapDrawScale
                Next
                ' Y is built from the bottom grid row upwards, so Y grows toward grid row 0. For 3
                ' rows, j = 1 uses the heights of rows 2 and 1.
                MapDrawY(0) = (MapDrawShift2 + 0.5 * dencellheight(dgvDensityMap.RowCount - 1)) * MapDrawScale
                For j = 1 To dgvDensityMap.RowCount - 1
                    MapDrawY(j) = MapDrawY(j - 1) + (0.5 * dencellheight(dgvDensityMap.RowCount - j) + 0.5 * dencellheight(dgvDensityMap.RowCount - 1 - j)) * MapDrawScale
                Next

                For i = 0 To dgvDensityMap.ColumnCount - 1
                    For j = 0 To dgvDensityMap.RowCount - 1
                        ' Flips the row index the same way as Y, so each Z lines up with its Y.
                        ' The factor of 5 exaggerates the surface height.
                        MapDrawZ(i, dgvDensityMap.RowCount - 1 - j) = 5 * dgvDensityMap.Expression(i, j)
                    Next
                Next
                .SetData(MapDrawX, MapDrawY, MapDrawZ)

                'Draw the density map in 3D.
                .PlotType = D3DGraphChart.D3DGraphicChart.PlotTypes.Cartesian

                Try
                    ' Drawing errors are swallowed; the grid is still hidden afterwards, so a
                    ' failed draw leaves an empty 3D view.
                    .Draw3DMap()
                Catch ex As Exception
                    'Do nothing
                End Try

            End With

            'Set the variables.
            dgvDensityMap.Visible = False

        Else
            ' Unticked: the grid takes over, and the 3D control keeps its device for the next
            ' tick.
            D3DMap.Visible = False
            dgvDensityMap.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Sets the bounds of Ctrl2DCS1 so that the origin falls where the radio buttons say. rbOrigin0
    ''' centres it; for a 4 x 2 map that gives XLeft -2, YUp 1, XRight 2, YDown -1. rbOrigin1 puts
    ''' the origin at the upper-left, rbOrigin2 at the upper-right, rbOrigin3 at the lower-left, and
    ''' the fallback case at the lower-right. If a size text fails to parse, the exception is
    ''' swallowed: properties assigned before the failing conversion keep their new values and the
    ''' rest keep their old ones.
    ''' </summary>
    Private Sub UpdateCSLeftUpperCornerValue()
        Try
            If rbOrigin0.Checked Then
                With Ctrl2DCS1
                    .XLeft = -0.5 * CDbl(txtSizeX.Text)
                    .YUp = 0.5 * CDbl(txtSizeY.Text)
                    .XRight = 0.5 * CDbl(txtSizeX.Text)
                    .YDown = -0.5 * CDbl(txtSizeY.Text)
                End With
            ElseIf rbOrigin1.Checked Then
                With Ctrl2DCS1
                    .XLeft = 0
                    .YUp = 0
                    .XRight = CDbl(txtSizeX.Text)
                    .YDown = -1 * CDbl(txtSizeY.Text)
                End With
            ElseIf rbOrigin2.Checked Then
                With Ctrl2DCS1
                    .XLeft = -1 * CDbl(txtSizeX.Text)
                    .YUp = 0
                    .XRight = 0
                    .YDown = -1 * CDbl(txtSizeY.Text)
                End With
            ElseIf rbOrigin3.Checked Then
                With Ctrl2DCS1
                    .XLeft = 0
                    .YUp = CDbl(txtSizeY.Text)
                    .XRight = CDbl(txtSizeX.Text)
                    .YDown = 0
                End With
            Else
                With Ctrl2DCS1
                    .XLeft = -1 * CDbl(txtSizeX.Text)
                    .YUp = CDbl(txtSizeY.Text)
                    .XRight = 0
                    .YDown = 0
                End With
            End If
        Catch excp As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the variable names out of the equation and drops x and y, matched without regard to
    ''' case, because those are the cell coordinates. It requires at least two remaining names, then
    ''' rebuilds dgvVar with one row of defaults per variable.
    ''' </summary>
    Private Sub btnLoadVar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadVar.Click
        Try
            'clsParser
            Dim p As New clsParser.clsParser
            Dim d As Double = 0.0

            'Get the variable name in the density map equation and load variables.
            Dim strVarName() As String
            Dim AllNames() As String
            Dim i As Integer  'Index of VarName
            'Get the variable name first.
            AllNames = p.GetVariableNames(Me.txtVarDenEq.Text)
            ' The parser returns Nothing when the equation has no names at all.
            If AllNames Is Nothing Then
                MsgBox("There is NO variable defined in the density equation.  Downhill simplex algorithm cannot be performed.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End If

            strVarName = Nothing
            i = 0
            ' The array grows one slot at a time and stays Nothing if every name was x or y; the
            ' check below catches that case.
            For j As Integer = 0 To UBound(AllNames)
                If (LCase(AllNames(j)) <> "x") And (LCase(AllNames(j)) <> "y") Then
                    ReDim Preserve strVarName(i)
                    strVarName(i) = AllNames(j)
                    i += 1
                End If
            Next
            If strVarName Is Nothing Then
                MsgBox("There is NO variable defined in the density equation.  Downhill simplex algorithm cannot be performed.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End If
            If strVarName.Length < 2 Then
                MsgBox("There are too less variable defined in the density equation.  Downhill simplex algorithm cannot be performed.", MsgBoxStyle.OkOnly, "Error")
                Exit Sub
            End If


            'Set up the matrix of variables
            'Row number and Column number and size of the data grid view control
            Dim dgvGrid As DataGridView = dgvVar
            dgvGrid.RowHeadersVisible = True
            ' Clearing the columns also clears every row, so reloading resets any values the user
            ' had typed back to the defaults.
            dgvGrid.Columns.Clear()
            For k As Integer = 1 To 6
                dgvGrid.Columns.Add(New DataGridViewTextBoxColumn)
            Next
            dgvGrid.AutoSizeRowsMode = Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
            dgvGrid.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomRight
            dgvGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter
            dgvGrid.MultiSelect = False

            dgvGrid.AllowUserToAddRows = False
            dgvGrid.AllowUserToDeleteRows = False

            'Column Name and Name of the data grid view
            dgvGrid.Columns(0).Name = "VarName"
            dgvGrid.Columns(0).HeaderText = "Var Name"
            dgvGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(0).ReadOnly = True
            dgvGrid.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            dgvGrid.Columns(1).Name = "InitValue"
            dgvGrid.Columns(1).HeaderText = "Initial Value"
            dgvGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            dgvGrid.Columns(2).Name = "LowerBound"
            dgvGrid.Columns(2).HeaderText = "Lower Bound"
            dgvGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            dgvGrid.Columns(3).Name = "UpperBound"
            dgvGrid.Columns(3).HeaderText = "Upper Bound"
            dgvGrid.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            dgvGrid.Columns(4).Name = "CharLength"
            dgvGrid.Columns(4).HeaderText = "Char. Length"
            dgvGrid.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            dgvGrid.Columns(5).Name = "Weight"
            dgvGrid.Columns(5).HeaderText = "Weights"
            dgvGrid.Columns(5).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvGrid.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomCenter

            'Set the default values.
            dgvGrid.RowCount = strVarName.Length
            ' The defaults are stored as text: initial value 0, bounds 0 to 100, characteristic
            ' length 0.001 and weight 1.
            For j As Integer = 0 To strVarName.Length - 1
                dgvGrid.Rows(j).HeaderCell.Value = CStr(j + 1)
                dgvGrid(0, j).Value = strVarName(j)
                dgvGrid(1, j).Value = "0.0"
                dgvGrid(2, j).Value = "0.0"
                dgvGrid(3, j).Value = "1e2"
                dgvGrid(4, j).Value = "1.0e-3"
                dgvGrid(5, j).Value = "1.0"
            Next

        Catch excp As Exception
            MsgBox(excp.Message, MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the density equation at the centre of every cell of a uniform grid, using the
    ''' initial values from dgvVar. The results go into dgvDensityMap, and the 3D view is redrawn if
    ''' it is showing.
    ''' </summary>
    Private Sub btnGenVarDen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenVarDen.Click
        'To generate the density map by modifing the variables.
        'The density region which is not covered by the control allowed region is set to zeros,
        'i.e., these cell's recipes are not generated.
        'Set up cell size.
        Dim ULX As Double = Ctrl2DCS1.XLeft
        ' The upper-left corner comes from Ctrl2DCS1, whose bounds UpdateCSLeftUpperCornerValue
        ' sets, so the choice of origin moves every cell centre.
        Dim ULY As Double = Ctrl2DCS1.YUp
        Try
            ' Cells are uniform here: size divided by count. This ignores any per-column widths
            ' that were edited in the headers.
            Dim DXCellOld As Double = CDbl(txtSizeX.Text) / CInt(txtCellX.Text)
            Dim DYCellOld As Double = CDbl(txtSizeY.Text) / CInt(txtCellY.Text)

            'clsParser
            Dim p As New clsParser.clsParser

            'Put the initial values into the variables.
            Dim InitVal(dgvVar.RowCount - 1) As Double
            ' The cell text is converted implicitly to Double; text that is not a number throws,
            ' and the error is shown by the outer MsgBox.
            For i As Integer = 0 To UBound(InitVal)
                InitVal(i) = dgvVar.Item(1, i).Value
            Next
            Dim f As Double
            For i As Integer = 0 To UBound(InitVal)
                ' Each call defines a variable in parser p by evaluating "name=value", so the
                ' evaluation of d below can see it.
                f = p.Evaluate(CStr(dgvVar(0, i).Value) & "=" & InitVal(i))
            Next

            'Get the density map equation.
            Dim d As String = Replace(txtVarDenEq.Text, "X", "x")  'Convert all x and y into non-capital case.
            ' Only capital X and Y are lowered, so that the equation matches the "x=" and "y="
            ' assignments made for each cell.
            d = Replace(d, "Y", "y")

            'Calculate the density value.
            Dim xCell As Integer
            Dim yCell As Integer
            Dim xP As New struPoint
            Dim xPN As New struPoint
            Dim func As Double
            Dim Den As Double
            For xCell = 0 To CInt(txtCellX.Text) - 1
                For yCell = 0 To CInt(txtCellY.Text) - 1
                    ' Cell centres step right from ULX and down from ULY. With ULX = -2 and a cell
                    ' width of 1, xCell = 0 gives x = -1.5.
                    xP = New struPoint(ULX + (xCell + 0.5) * DXCellOld, ULY - (yCell + 0.5) * DYCellOld)
                    ' The point is passed through Ctrl2DCS1.XYtoNewXY, and the result, not the raw
                    ' centre, is what the equation sees.
                    xPN = (Ctrl2DCS1.XYtoNewXY(xP))

                    func = 0.0  'Initialize the function
                    func = p.Evaluate("x=" & CStr(xPN.X))
                    func = p.Evaluate("y=" & CStr(xPN.Y))
                    'Calculate the density value.
                    Den = p.Evaluate(d)
                    ' The value is stored at (column, row); row 0 is the top row, because y
                    ' decreases as yCell grows.
                    dgvDensityMap.Expression(xCell, yCell) = Den
                Next
            Next

            'Display the density map in the 3D control if available.
            If D3DMap.Visible Then
                'Draw the density map in D3D.
                With D3DMap
                    .SetColorBar(D3DGraphChart.D3DGraphicChart.ColorModes.ColorBar_Abs, 16, 0, dgvDensityMap.MaxValue * 1.1)
                    'Modify
                    Dim MapDrawX(dgvDensityMap.ColumnCount - 1) As Double
                    Dim MapDrawY(dgvDensityMap.RowCount - 1) As Double
                    Dim MapDrawZ(dgvDensityMap.ColumnCount - 1, dgvDensityMap.RowCount - 1) As Double

                    For i As Integer = 0 To dgvDensityMap.ColumnCount - 1
                        ' Unlike chk3D, these are unscaled physical coordinates built from the
                        ' uniform cell size; AutoScale below fits them to the view.
                        MapDrawX(i) = ULX + (i + 0.5) * DXCellOld
                    Next
                    For j As Integer = dgvDensityMap.RowCount - 1 To 0 Step -1
                        ' The loop runs backwards so that MapDrawY ascends from the bottom row.
                        ' For 2 rows with ULY = 1 and a height of 1: j = 1 gives MapDrawY(0) =
                        ' -0.5, and j = 0 gives MapDrawY(1) = 0.5.
                        MapDrawY(dgvDensityMap.RowCount - 1 - j) = ULY - (j + 0.5) * DYCellOld
                    Next

                    For i As Integer = 0 To dgvDensityMap.ColumnCount - 1
                        For j As Integer = 0 To dgvDensityMap.RowCount - 1
                            ' Z takes the raw cell value here, without the factor of 5 used in
                            ' chk3D.
                            MapDrawZ(i, dgvDensityMap.RowCount - 1 - j) = dgvDensityMap.Expression(i, j)
                        Next
                    Next

                    .SetData(MapDrawX, MapDrawY, MapDrawZ)

                    'Setup the graph according to the variety of density function.
                    .AutoScale = True
                    .PlotType = D3DGraphChart.D3DGraphicChart.PlotTypes.Cartesian
                    .ShowIndicator = True  'in order not to display the left bottom error message.
                    .XTitle = "X Axis"
                    .YTitle = "Y Axis"
                    .ZTitle = "Z Value"

                    Try
                        ' As in chk3D, drawing errors are ignored so that the new grid values are
                        ' kept.
                        .Draw3DMap()

                    Catch ex As Exception
                        'Do nothing
                    End Try
                End With
            End If

        Catch excp As Exception
            MsgBox(excp.Message, MsgBoxStyle.OkOnly, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Column headers hold the column widths as text, and the widths must add up to txtSizeX. If
    ''' the last column was edited, column 0 takes the remainder; otherwise the last column does.
    ''' For example, size 10 with widths 3 and 4 leaves 3 for a third, last column.
    ''' </summary>
    Private Sub dgvDensityMap_ColumnHeaderValueChanged(ByVal sender As Object, ByVal ColID As Integer, ByVal NewValue As String) Handles dgvDensityMap.ColumnHeaderValueChanged
        'Update the column width array.
        Dim NC As Integer = dgvDensityMap.ColumnCount
        Dim DensityCellColWidth(NC - 1) As Double
        Dim TotalWidth As Double = 0
        Try
            If ColID = dgvDensityMap.ColumnCount - 1 Then
                For j As Integer = 1 To NC - 1
                    DensityCellColWidth(j) = CDbl(dgvDensityMap.GetColumnHeaderString(j))
                    TotalWidth += DensityCellColWidth(j)
                Next
                DensityCellColWidth(0) = CDbl(txtSizeX.Text) - TotalWidth
                ' The header shows the remainder before it is clamped, so a negative width stays
                ' visible there even though 0 is drawn.
                dgvDensityMap.SetColumnHeaderString(0, Format(DensityCellColWidth(0), "0.####"))
                If DensityCellColWidth(0) < 0 Then DensityCellColWidth(0) = 0  'Set the min value. The negative value is possible since there is only approximate result.
            Else
                For j As Integer = 0 To NC - 2
                    DensityCellColWidth(j) = CDbl(dgvDensityMap.GetColumnHeaderString(j))
                    TotalWidth += DensityCellColWidth(j)
                Next
                DensityCellColWidth(NC - 1) = CDbl(txtSizeX.Text) - TotalWidth
                dgvDensityMap.SetColumnHeaderString(NC - 1, Format(DensityCellColWidth(NC - 1), "0.####"))
                If DensityCellColWidth(NC - 1) < 0 Then DensityCellColWidth(NC - 1) = 0  'Set the min value. The negative value is possible since there is only approximate result.
            End If
        Catch ex As Exception
            ' If any header or the size fails to parse, nothing is applied, so the drawn widths
            ' stay as they were.
            Exit Sub
        End Try

        ' The same widths go to the target and weight grids on frmTarget so that their columns
        ' stay aligned with the density map.
        dgvDensityMap.SetCellDrawnWidth(DensityCellColWidth)
        dgvDensityMap.Refresh()

        With frmTarget
            .dgvTarget.SetCellDrawnWidth(DensityCellColWidth)
            .dgvTarget.Refresh()
            .dgvWeight.SetCellDrawnWidth(DensityCellColWidth)
            .dgvWeight.Refresh()
        End With
    End Sub

    Private Sub dgvDensityMap_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgvDensityMap.MouseDoubleClick

    End Sub

    Private Sub dgvDensityMap_MouseDown(sender As Object, e As MouseEventArgs) Handles dgvDensityMap.MouseDown

    End Sub

    ''' <summary>
    ''' Runs after the grid's row or column count changes. It writes the counts into
    ''' txtCellX/txtCellY, which btnGenVarDen reads, refreshes the shared drawn-size fields, and
    ''' resizes the grids on frmTarget to match.
    ''' </summary>
    Private Sub dgvDensityMap_RowColumnChanged(ByVal sender As Object) Handles dgvDensityMap.RowColumnChanged
        'Change the information in the Target and Weight concentrationMap forms and tell them their modules.
        txtCellX.Text = CStr(dgvDensityMap.ColumnCount)
        txtCellY.Text = CStr(dgvDensityMap.RowCount)

        Dim NC As Integer = dgvDensityMap.ColumnCount
        Dim NR As Integer = dgvDensityMap.RowCount

        dencellwidth = dgvDensityMap.GetCellDrawnWidth
        dencellheight = dgvDensityMap.GetCellDrawnHeight

        With frmTarget
            .txtColNum.Text = CStr(NC)
            .txtRowNum.Text = CStr(NR)

            ' Counts are assigned before the drawn sizes, which hold one entry per column or row
            ' of the density grid. CellWidth and CellHeight set 60 x 30 base cells, which the
            ' drawn sizes then follow.
            .dgvTarget.ColumnCount = NC
            .dgvTarget.RowCount = NR
            .dgvTarget.CellWidth = 60
            .dgvTarget.CellHeight = 30
            .dgvTarget.SetCellDrawnWidth(dencellwidth)
            .dgvTarget.SetCellDrawnHeight(dencellheight)
            .dgvTarget.Refresh()

            .dgvWeight.ColumnCount = NC
            .dgvWeight.RowCount = NR
            .dgvWeight.CellWidth = 60
            .dgvWeight.CellHeight = 30
            .dgvWeight.SetCellDrawnWidth(dencellwidth)
            .dgvWeight.SetCellDrawnHeight(dencellheight)
            .dgvWeight.Refresh()

            ' This control receives only the counts, not the drawn sizes.
            .ctrlUnused.ColumnCount = NC
            .ctrlUnused.RowCount = NR

            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Works like the column-header handler, but for row heights, which must add up to txtSizeY. If
    ''' the last row was edited, row 0 takes the remainder; otherwise the last row does. The result
    ''' is clamped at 0 and pushed to the target and weight grids.
    ''' </summary>
    Private Sub dgvDensityMap_RowHeaderValueChanged(ByVal sender As Object, ByVal RowID As Integer, ByVal NewValue As String) Handles dgvDensityMap.RowHeaderValueChanged
        'Update the Row Height array.
        Dim NR As Integer = dgvDensityMap.RowCount
        Dim DensityCellRowHeight(NR - 1) As Double
        Dim TotalHeight As Double = 0
        Try
            If RowID = dgvDensityMap.RowCount - 1 Then
                For j As Integer = 1 To NR - 1
                    DensityCellRowHeight(j) = CDbl(dgvDensityMap.GetRowHeaderString(j))
                    TotalHeight += DensityCellRowHeight(j)
                Next
                DensityCellRowHeight(0) = CDbl(txtSizeY.Text) - TotalHeight
                dgvDensityMap.SetRowHeaderString(0, Format(DensityCellRowHeight(0), "0.####"))
                If DensityCellRowHeight(0) < 0 Then DensityCellRowHeight(0) = 0  'Set the min value. The negative value is possible since there is only approximate result.
            Else
                For j As Integer = 0 To NR - 2
                    DensityCellRowHeight(j) = CDbl(dgvDensityMap.GetRowHeaderString(j))
                    TotalHeight += DensityCellRowHeight(j)
                Next
                DensityCellRowHeight(NR - 1) = CDbl(txtSizeY.Text) - TotalHeight
                dgvDensityMap.SetRowHeaderString(NR - 1, Format(DensityCellRowHeight(NR - 1), "0.####"))
                If DensityCellRowHeight(NR - 1) < 0 Then DensityCellRowHeight(NR - 1) = 0  'Set the min value. The negative value is possible since there is only approximate result.
            End If
        Catch ex As Exception
            ' A parse failure leaves the drawn heights unchanged everywhere.
            Exit Sub
        End Try

        dgvDensityMap.SetCellDrawnHeight(DensityCellRowHeight)
        dgvDensityMap.Refresh()

        With frmTarget
            .dgvTarget.SetCellDrawnHeight(DensityCellRowHeight)
            .dgvTarget.Refresh()
            .dgvWeight.SetCellDrawnHeight(DensityCellRowHeight)
            .dgvWeight.Refresh()
        End With
    End Sub

End Class
