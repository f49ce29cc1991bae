Imports System.ComponentModel

''' <summary>
''' Editable grid of Double values, Expression(column, row), with header strings (cell sizes),
''' drawn cell sizes, per-cell colours, and a colour map or contour plot of the values painted
''' behind the cells through clsDrawingContour.
''' </summary>
Public Class ctrlGridView
    Inherits DataGridView

    ''' <summary>NativeData shows the plain values; the others follow as contour modes
    ''' (ShowContourPlot(DisplayType - 1)): 0 = filled colour map, 1 = contour lines.</summary>
    Public Enum DisplayTypes
        NativeData
        Value
        CurrentDensityMap
    End Enum

    Public Event ColumnHeaderValueChanged(ByVal sender As Object, ByVal ColID As Integer, ByVal NewValue As String)
    Public Event RowHeaderValueChanged(ByVal sender As Object, ByVal RowID As Integer, ByVal NewValue As String)
    Public Event RowColumnChanged(ByVal sender As Object)

    Private mCellWidth As Integer = 30
    Private mCellHeight As Integer = 30
    Private mDrawnW() As Double = {}
    Private mDrawnH() As Double = {}
    Private mUnequal As Boolean
    Private mDisplayType As DisplayTypes = DisplayTypes.NativeData
    Private mContourMin As Double
    Private mContourMax As Double
    Private mContourSteps As Integer = 10
    Private mLogScale As Boolean
    Private mShowMap As Boolean
    Private mShowColorValue As Boolean = True
    Private mPopupMenuOn As Boolean
    Private mHeaderEditable As Boolean
    ' The map painted behind the cells: mode -1 none, 0 filled, 1 lines; Nothing until painted.
    Private mMapMode As Integer = -1
    Private mMapBmp As Bitmap
    Private mMapScale As Double = 1
    Private mHeaderEditor As TextBox
    Private mEditCol, mEditRow As Integer

    Public Sub New()
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeRows = False
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing
        SelectionMode = DataGridViewSelectionMode.CellSelect
        DefaultCellStyle.Format = "G5"
    End Sub

#Region "Properties"
    ''' <summary>The value of a cell; the default property, so grid(col, row) reads and writes it.</summary>
    Default Public Property Expression(ByVal col As Integer, ByVal row As Integer) As Double
        Get
            Dim v As Object = Rows(row).Cells(col).Value
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return CDbl(v)
        End Get
        Set(ByVal value As Double)
            Rows(row).Cells(col).Value = value
        End Set
    End Property

    ''' <summary>Largest cell value (0 for an empty grid).</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property MaxValue() As Double
        Get
            Dim m As Double = Double.MinValue
            For i As Integer = 0 To ColumnCount - 1
                For j As Integer = 0 To RowCount - 1
                    m = Math.Max(m, Expression(i, j))
                Next
            Next
            Return If(m = Double.MinValue, 0, m)
        End Get
    End Property

    ''' <summary>Background of one cell, or of every cell when no index is given.</summary>
    Public WriteOnly Property CellColor(Optional ByVal col As Integer = -1, Optional ByVal row As Integer = -1) As Color
        Set(ByVal value As Color)
            If col >= 0 Then
                Rows(row).Cells(col).Style.BackColor = value
                Exit Property
            End If
            For Each r As DataGridViewRow In Rows
                For Each c As DataGridViewCell In r.Cells
                    c.Style.BackColor = value
                Next
            Next
        End Set
    End Property

    ''' <summary>Pixel width of a cell; with UnequalCellDrawnSize it is the mean width.</summary>
    Public Property CellWidth() As Integer
        Get
            Return mCellWidth
        End Get
        Set(ByVal value As Integer)
            mCellWidth = value
            ApplyCellSizes()
        End Set
    End Property

    Public Property CellHeight() As Integer
        Get
            Return mCellHeight
        End Get
        Set(ByVal value As Integer)
            mCellHeight = value
            ApplyCellSizes()
        End Set
    End Property

    ''' <summary>Width of the row headers (the fixed column).</summary>
    Public Property FixCellWidth() As Integer
        Get
            Return RowHeadersWidth
        End Get
        Set(ByVal value As Integer)
            RowHeadersWidth = Math.Max(4, value)
        End Set
    End Property

    ''' <summary>Height of the column headers (the fixed row).</summary>
    Public Property FixCellHeight() As Integer
        Get
            Return ColumnHeadersHeight
        End Get
        Set(ByVal value As Integer)
            ColumnHeadersHeight = Math.Max(4, value)
        End Set
    End Property

    Public Property ShowFixCell() As Boolean
        Get
            Return RowHeadersVisible
        End Get
        Set(ByVal value As Boolean)
            RowHeadersVisible = value
            ColumnHeadersVisible = value
        End Set
    End Property

    ''' <summary>When True, cells are as wide and high as SetCellDrawnWidth/Height say, relative to their mean.</summary>
    Public Property UnequalCellDrawnSize() As Boolean
        Get
            Return mUnequal
        End Get
        Set(ByVal value As Boolean)
            mUnequal = value
            ApplyCellSizes()
        End Set
    End Property

    Public Property CellAlignment() As DataGridViewContentAlignment
        Get
            Return DefaultCellStyle.Alignment
        End Get
        Set(ByVal value As DataGridViewContentAlignment)
            DefaultCellStyle.Alignment = value
        End Set
    End Property

    Public Property FontColor() As Color
        Get
            Return DefaultCellStyle.ForeColor
        End Get
        Set(ByVal value As Color)
            DefaultCellStyle.ForeColor = value
        End Set
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            Return [ReadOnly]
        End Get
        Set(ByVal value As Boolean)
            [ReadOnly] = value
        End Set
    End Property

    ''' <summary>Double-clicking a header edits its string and raises Column/RowHeaderValueChanged.</summary>
    Public Property HeaderEditable() As Boolean
        Get
            Return mHeaderEditable
        End Get
        Set(ByVal value As Boolean)
            mHeaderEditable = value
        End Set
    End Property

    ''' <summary>Right-click menu to add or remove a row or column.</summary>
    Public Property PopupMenuOn() As Boolean
        Get
            Return mPopupMenuOn
        End Get
        Set(ByVal value As Boolean)
            mPopupMenuOn = value
            If value AndAlso ContextMenuStrip Is Nothing Then
                Dim m As New ContextMenuStrip
                m.Items.Add("Add column", Nothing, Sub() ChangeCount(1, 0))
                m.Items.Add("Add row", Nothing, Sub() ChangeCount(0, 1))
                m.Items.Add("Remove column", Nothing, Sub() ChangeCount(-1, 0))
                m.Items.Add("Remove row", Nothing, Sub() ChangeCount(0, -1))
                ContextMenuStrip = m
            ElseIf Not value Then
                ContextMenuStrip = Nothing
            End If
        End Set
    End Property

    ''' <summary>Shows a filled colour map of the values behind the cells even without ShowContourPlot.</summary>
    Public Property ShowMap() As Boolean
        Get
            Return mShowMap
        End Get
        Set(ByVal value As Boolean)
            mShowMap = value
            ResetMap()
        End Set
    End Property

    ''' <summary>Writes the values over a colour map; False leaves only the colours.</summary>
    Public Property ShowColorValue() As Boolean
        Get
            Return mShowColorValue
        End Get
        Set(ByVal value As Boolean)
            mShowColorValue = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Setting a contour type draws that plot; NativeData removes it.</summary>
    Public Property DisplayType() As DisplayTypes
        Get
            Return mDisplayType
        End Get
        Set(ByVal value As DisplayTypes)
            mDisplayType = value
            mMapMode = value - 1
            ResetMap()
        End Set
    End Property

    ''' <summary>Top of the colour scale; when not above ContourMinValue the data's range is used.</summary>
    Public Property ContourMaxValue() As Double
        Get
            Return mContourMax
        End Get
        Set(ByVal value As Double)
            mContourMax = value
            ResetMap()
        End Set
    End Property

    Public Property ContourMinValue() As Double
        Get
            Return mContourMin
        End Get
        Set(ByVal value As Double)
            mContourMin = value
            ResetMap()
        End Set
    End Property

    ''' <summary>Number of colour bands.</summary>
    Public Property ContourSteps() As Integer
        Get
            Return mContourSteps
        End Get
        Set(ByVal value As Integer)
            mContourSteps = Math.Max(1, value)
            ResetMap()
        End Set
    End Property

    Public Property DisplayInLogScale() As Boolean
        Get
            Return mLogScale
        End Get
        Set(ByVal value As Boolean)
            mLogScale = value
            ResetMap()
        End Set
    End Property
#End Region

#Region "Values, headers and sizes"
    ''' <summary>Takes the size and values of data(column, row).</summary>
    Public Sub SetValue(ByVal data(,) As Double)
        ColumnCount = UBound(data, 1) + 1
        RowCount = UBound(data, 2) + 1
        For i As Integer = 0 To UBound(data, 1)
            For j As Integer = 0 To UBound(data, 2)
                Rows(j).Cells(i).Value = data(i, j)
            Next
        Next
        ResetMap()
    End Sub

    ''' <summary>Removes every cell and the map.</summary>
    Public Sub Clear()
        RowCount = 0
        ColumnCount = 0
        ResetMap()
    End Sub

    Public Sub SetColumnHeaderString(ByVal col As Integer, ByVal text As String)
        Columns(col).HeaderText = text
    End Sub

    Public Function GetColumnHeaderString(ByVal col As Integer) As String
        Return Columns(col).HeaderText
    End Function

    Public Sub SetRowHeaderString(ByVal row As Integer, ByVal text As String)
        Rows(row).HeaderCell.Value = text
    End Sub

    Public Function GetRowHeaderString(ByVal row As Integer) As String
        Return CStr(Rows(row).HeaderCell.Value)
    End Function

    ''' <summary>Cells as Point(column, row); empty when none is selected.</summary>
    Public Function GetSelectedCellIndex() As Point()
        Dim ret As New List(Of Point)
        For Each c As DataGridViewCell In SelectedCells
            ret.Add(New Point(c.ColumnIndex, c.RowIndex))
        Next
        Return ret.ToArray
    End Function

    ''' <summary>The real widths of the columns (e.g. in mm); they set the drawn widths when UnequalCellDrawnSize is on.</summary>
    Public Sub SetCellDrawnWidth(ByVal widths() As Double)
        mDrawnW = CType(widths.Clone, Double())
        ApplyCellSizes()
    End Sub

    Public Sub SetCellDrawnHeight(ByVal heights() As Double)
        mDrawnH = CType(heights.Clone, Double())
        ApplyCellSizes()
    End Sub

    ''' <summary>One width per column; columns without one given count 1.</summary>
    Public Function GetCellDrawnWidth() As Double()
        Return Sized(mDrawnW, ColumnCount)
    End Function

    Public Function GetCellDrawnHeight() As Double()
        Return Sized(mDrawnH, RowCount)
    End Function

    Private Shared Function Sized(ByVal a() As Double, ByVal n As Integer) As Double()
        Dim ret(n - 1) As Double
        For i As Integer = 0 To n - 1
            ret(i) = If(i <= UBound(a), a(i), 1)
        Next
        Return ret
    End Function

    ''' <summary>Pixel sizes: CellWidth for every column, or the drawn widths scaled to a mean of CellWidth.</summary>
    Private Function PixelSizes(ByVal drawn() As Double, ByVal n As Integer, ByVal cell As Integer) As Integer()
        Dim d() As Double = Sized(drawn, n)
        Dim mean As Double = If(n > 0, d.Sum / n, 0)
        Dim ret(n - 1) As Integer
        For i As Integer = 0 To n - 1
            ret(i) = If(mUnequal AndAlso mean > 0, CInt(Math.Max(2, cell * d(i) / mean)), Math.Max(2, cell))
        Next
        Return ret
    End Function

    Private Sub ApplyCellSizes()
        Dim w() As Integer = PixelSizes(mDrawnW, ColumnCount, mCellWidth)
        Dim h() As Integer = PixelSizes(mDrawnH, RowCount, mCellHeight)
        For i As Integer = 0 To ColumnCount - 1
            Columns(i).Width = w(i)
        Next
        For j As Integer = 0 To RowCount - 1
            Rows(j).Height = h(j)
        Next
        ResetMap()
    End Sub

    Private Sub ChangeCount(ByVal dCol As Integer, ByVal dRow As Integer)
        ColumnCount = Math.Max(1, ColumnCount + dCol)
        RowCount = Math.Max(1, RowCount + dRow)
        RaiseEvent RowColumnChanged(Me)
    End Sub

    ''' <summary>Each cell takes the mean brightness (0..1) of its part of the picture times
    ''' maxValue; invert takes one minus the brightness. The picture is split as the cells are drawn.</summary>
    Public Sub ImportByBitmap(ByVal bmp As Bitmap, ByVal maxValue As Double, ByVal invert As Boolean)
        Dim cw() As Integer = PixelSizes(mDrawnW, ColumnCount, 100), rh() As Integer = PixelSizes(mDrawnH, RowCount, 100)
        Dim tw As Double = cw.Sum, th As Double = rh.Sum
        Dim x0 As Double = 0
        For i As Integer = 0 To ColumnCount - 1
            Dim y0 As Double = 0
            For j As Integer = 0 To RowCount - 1
                Dim sum As Double = 0, n As Integer = 0
                For x As Integer = CInt(Math.Floor(x0 / tw * bmp.Width)) To Math.Max(CInt(Math.Floor(x0 / tw * bmp.Width)), CInt(Math.Ceiling((x0 + cw(i)) / tw * bmp.Width)) - 1)
                    For y As Integer = CInt(Math.Floor(y0 / th * bmp.Height)) To Math.Max(CInt(Math.Floor(y0 / th * bmp.Height)), CInt(Math.Ceiling((y0 + rh(j)) / th * bmp.Height)) - 1)
                        If x >= bmp.Width OrElse y >= bmp.Height Then Continue For
                        Dim c As Color = bmp.GetPixel(x, y)
                        sum += (CInt(c.R) + c.G + c.B) / 765.0
                        n += 1
                    Next
                Next
                Dim b As Double = If(n > 0, sum / n, 0)
                Expression(i, j) = If(invert, 1 - b, b) * maxValue
                y0 += rh(j)
            Next
            x0 += cw(i)
        Next
    End Sub
#End Region

#Region "Map"
    ''' <summary>Paints the values behind the cells: mode 0 a filled colour map, 1 contour lines.</summary>
    Public Sub ShowContourPlot(ByVal mode As Integer)
        mMapMode = mode
        ResetMap()
    End Sub

    Private Function MapMode() As Integer
        If mMapMode >= 0 Then Return mMapMode
        Return If(mShowMap, 0, -1)
    End Function

    Private Sub ResetMap()
        mMapBmp = Nothing
        Invalidate()
    End Sub

    ''' <summary>The values as a picture of the cell area (scaled down past 600 pixels), drawn by
    ''' clsDrawingContour on axes through the cell centres and the outer edges.</summary>
    Private Function RenderMap() As Bitmap
        Dim nc As Integer = ColumnCount, nr As Integer = RowCount
        If nc = 0 OrElse nr = 0 Then Return Nothing
        Dim xs(nc + 1) As Double, ys(nr + 1) As Double, z(nc + 1, nr + 1) As Double
        For i As Integer = 0 To nc - 1
            xs(i + 1) = xs(i) + Columns(i).Width / 2 + If(i > 0, Columns(i - 1).Width / 2, 0)
        Next
        xs(nc + 1) = xs(nc) + Columns(nc - 1).Width / 2
        For j As Integer = 0 To nr - 1
            ys(j + 1) = ys(j) + Rows(j).Height / 2 + If(j > 0, Rows(j - 1).Height / 2, 0)
        Next
        ys(nr + 1) = ys(nr) + Rows(nr - 1).Height / 2
        Dim lo As Double = Double.MaxValue, hi As Double = Double.MinValue
        For i As Integer = 0 To nc + 1
            For j As Integer = 0 To nr + 1
                Dim v As Double = Expression(Math.Min(nc - 1, Math.Max(0, i - 1)), Math.Min(nr - 1, Math.Max(0, j - 1)))
                If mLogScale Then v = Math.Log10(Math.Max(v, 1.0E-300))
                z(i, j) = v
                lo = Math.Min(lo, v) : hi = Math.Max(hi, v)
            Next
        Next
        If mContourMax > mContourMin Then
            lo = If(mLogScale, Math.Log10(Math.Max(mContourMin, 1.0E-300)), mContourMin)
            hi = If(mLogScale, Math.Log10(mContourMax), mContourMax)
        End If
        If Not hi > lo Then hi = lo + 1
        Dim levels(mContourSteps) As Double
        For k As Integer = 0 To mContourSteps
            levels(k) = lo + (hi - lo) * k / mContourSteps
        Next
        mMapScale = Math.Min(1, 600 / Math.Max(xs(nc + 1), ys(nr + 1)))
        Dim bmp As New Bitmap(Math.Max(1, CInt(xs(nc + 1) * mMapScale)), Math.Max(1, CInt(ys(nr + 1) * mMapScale)), Imaging.PixelFormat.Format32bppArgb)
        If MapMode() = 1 Then
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
            End Using
        End If
        Dim cont As New clsDrawingContour
        cont.ContourBitmap = bmp
        cont.XAxis = xs
        cont.YAxis = ys
        cont.ZValue = z
        cont.ContourInterval = levels
        If MapMode() = 1 Then cont.DrawContourLine() Else cont.DrawContour()
        Return bmp
    End Function

    Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
        MyBase.OnCellPainting(e)
        If e.Handled OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse MapMode() < 0 Then Exit Sub
        If mMapBmp Is Nothing Then mMapBmp = RenderMap()
        If mMapBmp Is Nothing Then Exit Sub
        Dim x As Integer = 0, y As Integer = 0
        For i As Integer = 0 To e.ColumnIndex - 1
            x += Columns(i).Width
        Next
        For j As Integer = 0 To e.RowIndex - 1
            y += Rows(j).Height
        Next
        Dim src As New RectangleF(CSng(x * mMapScale), CSng(y * mMapScale), CSng(e.CellBounds.Width * mMapScale), CSng(e.CellBounds.Height * mMapScale))
        e.Graphics.DrawImage(mMapBmp, e.CellBounds, src, GraphicsUnit.Pixel)
        If (e.State And DataGridViewElementStates.Selected) <> 0 Then
            Using b As New SolidBrush(Color.FromArgb(90, SystemColors.Highlight))
                e.Graphics.FillRectangle(b, e.CellBounds)
            End Using
        End If
        e.Paint(e.CellBounds, DataGridViewPaintParts.Border Or If(mShowColorValue, DataGridViewPaintParts.ContentForeground, DataGridViewPaintParts.None))
        e.Handled = True
    End Sub

    ''' <summary>The bitmap behind the cells, Nothing when no map is shown.</summary>
    Protected Function MapBitmap() As Bitmap
        If MapMode() < 0 Then Return Nothing
        If mMapBmp Is Nothing Then mMapBmp = RenderMap()
        Return mMapBmp
    End Function
#End Region

#Region "Grid events"
    Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
        MyBase.OnColumnAdded(e)
        e.Column.SortMode = DataGridViewColumnSortMode.NotSortable
        e.Column.ValueType = GetType(Double)
        ApplyCellSizes()
    End Sub

    Protected Overrides Sub OnRowsAdded(ByVal e As DataGridViewRowsAddedEventArgs)
        MyBase.OnRowsAdded(e)
        ApplyCellSizes()
    End Sub

    Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellValueChanged(e)
        If mMapBmp IsNot Nothing Then ResetMap()
    End Sub

    ''' <summary>Text that is not a number is refused and the cell keeps its value.</summary>
    Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As DataGridViewDataErrorEventArgs)
        e.Cancel = True
        e.ThrowException = False
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseDoubleClick(ByVal e As DataGridViewCellMouseEventArgs)
        MyBase.OnColumnHeaderMouseDoubleClick(e)
        If mHeaderEditable Then EditHeader(e.ColumnIndex, -1)
    End Sub

    Protected Overrides Sub OnRowHeaderMouseDoubleClick(ByVal e As DataGridViewCellMouseEventArgs)
        MyBase.OnRowHeaderMouseDoubleClick(e)
        If mHeaderEditable Then EditHeader(-1, e.RowIndex)
    End Sub

    ''' <summary>Opens a text box over the header of column col (row -1) or row row (col -1).</summary>
    Protected Sub EditHeader(ByVal col As Integer, ByVal row As Integer)
        mEditCol = col : mEditRow = row
        If mHeaderEditor Is Nothing Then
            mHeaderEditor = New TextBox
            AddHandler mHeaderEditor.KeyDown, Sub(s, k) If k.KeyCode = Keys.Enter Then CommitHeaderEdit()
            AddHandler mHeaderEditor.Leave, Sub() CommitHeaderEdit()
            Controls.Add(mHeaderEditor)
        End If
        mHeaderEditor.Bounds = GetCellDisplayRectangle(col, row, False)
        mHeaderEditor.Text = If(col >= 0, GetColumnHeaderString(col), GetRowHeaderString(row))
        mHeaderEditor.Visible = True
        mHeaderEditor.Focus()
    End Sub

    ''' <summary>Writes the edited header string and raises Column/RowHeaderValueChanged.</summary>
    Protected Sub CommitHeaderEdit()
        If mHeaderEditor Is Nothing OrElse Not mHeaderEditor.Visible Then Exit Sub
        mHeaderEditor.Visible = False
        Dim s As String = mHeaderEditor.Text
        If mEditCol >= 0 Then
            SetColumnHeaderString(mEditCol, s)
            RaiseEvent ColumnHeaderValueChanged(Me, mEditCol, s)
        Else
            SetRowHeaderString(mEditRow, s)
            RaiseEvent RowHeaderValueChanged(Me, mEditRow, s)
        End If
    End Sub
#End Region

End Class
