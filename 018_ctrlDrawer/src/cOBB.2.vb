Partial Public Class cOBB
    ''' <summary>
    ''' Encloses the points: Left/Width span X, Top is the largest Y and Height is the (non-positive)
    ''' distance down to the smallest Y, which is the layout IsInside expects.
    ''' </summary>
    Public Sub UpdateOBB(ByVal pnts() As PointF)
        If pnts Is Nothing OrElse pnts.Length = 0 Then Exit Sub
        Dim minX, maxX, minY, maxY As Single
        minX = pnts(0).X : maxX = pnts(0).X : minY = pnts(0).Y : maxY = pnts(0).Y
        For Each p As PointF In pnts
            minX = Math.Min(minX, p.X) : maxX = Math.Max(maxX, p.X)
            minY = Math.Min(minY, p.Y) : maxY = Math.Max(maxY, p.Y)
        Next
        mBOX = New RectangleF(minX, maxY, maxX - minX, minY - maxY)
    End Sub
End Class
