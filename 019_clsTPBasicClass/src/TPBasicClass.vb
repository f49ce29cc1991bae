Public Module TPBasicClass

    ''' <summary>
    ''' Returns the points sorted by X in ascending order.
    ''' </summary>
    Public Function SortPointF(ByVal pnts() As PointF) As PointF()
        Return pnts.OrderBy(Function(p) p.X).ToArray
    End Function

End Module
