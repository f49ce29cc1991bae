''' <summary>
''' A ColumnCount x RowCount map of integer cell flags (e.g. the unused cells of a target). Cells
''' fill the control; a click toggles a cell between 0 and 1. Non-zero cells are drawn dark.
''' </summary>
Public Class ctrlGridMap
    Inherits UserControl

    Private mData(-1, -1) As Integer

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>Changing the count keeps the flags of the cells that remain; new cells are 0.</summary>
    Public Property ColumnCount() As Integer
        Get
            Return mData.GetLength(0)
        End Get
        Set(ByVal value As Integer)
            ResizeGrid(value, RowCount)
        End Set
    End Property

    Public Property RowCount() As Integer
        Get
            Return mData.GetLength(1)
        End Get
        Set(ByVal value As Integer)
            ResizeGrid(ColumnCount, value)
        End Set
    End Property

    Private Sub ResizeGrid(ByVal nc As Integer, ByVal nr As Integer)
        Dim d(Math.Max(0, nc) - 1, Math.Max(0, nr) - 1) As Integer
        For i As Integer = 0 To Math.Min(nc, ColumnCount) - 1
            For j As Integer = 0 To Math.Min(nr, RowCount) - 1
                d(i, j) = mData(i, j)
            Next
        Next
        mData = d
        Invalidate()
    End Sub

    ''' <summary>Takes the size and flags of data(column, row).</summary>
    Public Sub SetArrayData(ByVal data(,) As Integer)
        mData = CType(data.Clone, Integer(,))
        Invalidate()
    End Sub

    ''' <summary>A copy of the flags, (column, row).</summary>
    Public Function GetArrayData() As Integer(,)
        Return CType(mData.Clone, Integer(,))
    End Function

    Private Function CellRect(ByVal i As Integer, ByVal j As Integer) As RectangleF
        Dim w As Single = ClientSize.Width / CSng(ColumnCount), h As Single = ClientSize.Height / CSng(RowCount)
        Return New RectangleF(i * w + 1, j * h + 1, w - 2, h - 2)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        For i As Integer = 0 To ColumnCount - 1
            For j As Integer = 0 To RowCount - 1
                e.Graphics.FillRectangle(If(mData(i, j) <> 0, Brushes.DimGray, Brushes.White), CellRect(i, j))
            Next
        Next
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If ColumnCount = 0 OrElse RowCount = 0 Then Exit Sub
        Dim i As Integer = CInt(Math.Floor(e.X * ColumnCount / CDbl(ClientSize.Width)))
        Dim j As Integer = CInt(Math.Floor(e.Y * RowCount / CDbl(ClientSize.Height)))
        If i < 0 OrElse j < 0 OrElse i >= ColumnCount OrElse j >= RowCount Then Exit Sub
        mData(i, j) = If(mData(i, j) = 0, 1, 0)
        Invalidate()
    End Sub
End Class
