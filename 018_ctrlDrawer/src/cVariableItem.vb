Partial Public Class cVariableItem
    ''' <summary>
    ''' Draws the limit range of a PosX or PosY variable on a segment point as a bar through the
    ''' point, with end ticks. Variables with both limits zero are unbounded and draw nothing.
    ''' </summary>
    Public Sub DrawVarBoundary(ByVal g As Graphics, ByVal proc As ProcRealPosToDrawPos)
        ConvertRealPostoDrawPos = proc
        If Not TypeOf mObj Is cSegmentPoint Then Exit Sub
        If mUpperlimit = 0 AndAlso mLowerlimit = 0 Then Exit Sub
        Dim pos As PointF = CType(mObj, cSegmentPoint).Position
        Dim p1, p2 As Point
        Select Case mVariableType
            Case VariableItem.PosX
                p1 = proc(New PointF(mLowerlimit, pos.Y))
                p2 = proc(New PointF(mUpperlimit, pos.Y))
            Case VariableItem.PosY
                p1 = proc(New PointF(pos.X, mLowerlimit))
                p2 = proc(New PointF(pos.X, mUpperlimit))
            Case Else
                Exit Sub
        End Select
        Dim pen As New Pen(Color.Orange)
        pen.DashStyle = Drawing2D.DashStyle.Dash
        g.DrawLine(pen, p1, p2)
        ' Ticks across the bar mark the two limits.
        Dim d As New PointF(p2.X - p1.X, p2.Y - p1.Y)
        Dim l As Single = CSng(Math.Sqrt(d.X * d.X + d.Y * d.Y))
        If l = 0 Then Exit Sub
        Dim n As New Point(CInt(-d.Y / l * 4), CInt(d.X / l * 4))
        g.DrawLine(Pens.Orange, p1.X - n.X, p1.Y - n.Y, p1.X + n.X, p1.Y + n.Y)
        g.DrawLine(Pens.Orange, p2.X - n.X, p2.Y - n.Y, p2.X + n.X, p2.Y + n.Y)
    End Sub

    ''' <summary>
    ''' As above, and marks the variable's initial value (the starting point of the optimization)
    ''' with a small cross.
    ''' </summary>
    Public Sub DrawVarBoundary(ByVal g As Graphics, ByVal initValue As Object, ByVal proc As ProcRealPosToDrawPos)
        DrawVarBoundary(g, proc)
        If initValue Is Nothing OrElse Not TypeOf mObj Is cSegmentPoint OrElse Not IsNumeric(initValue) Then Exit Sub
        Dim pos As PointF = CType(mObj, cSegmentPoint).Position
        Select Case mVariableType
            Case VariableItem.PosX : pos.X = CSng(initValue)
            Case VariableItem.PosY : pos.Y = CSng(initValue)
            Case Else : Exit Sub
        End Select
        Dim c As Point = proc(pos)
        g.DrawLine(Pens.Orange, c.X - 4, c.Y - 4, c.X + 4, c.Y + 4)
        g.DrawLine(Pens.Orange, c.X - 4, c.Y + 4, c.X + 4, c.Y - 4)
    End Sub
End Class
