''' <summary>
''' Plane geometry helpers, reachable unqualified through Imports MathTool.
''' </summary>
Public Module cMathTool
    ''' <summary>
    ''' True when segment p1-p2 meets segment p3-p4 (ends included); Isec then holds the meeting
    ''' point. Parallel segments give False.
    ''' </summary>
    Public Function LineLineIntersection(ByVal p1 As PointF, ByVal p2 As PointF, ByVal p3 As PointF, ByVal p4 As PointF, ByRef Isec As PointF) As Boolean
        Dim d1x As Double = p2.X - p1.X, d1y As Double = p2.Y - p1.Y
        Dim d2x As Double = p4.X - p3.X, d2y As Double = p4.Y - p3.Y
        Dim den As Double = d1x * d2y - d1y * d2x
        If den = 0 Then Return False
        Dim t As Double = ((p3.X - p1.X) * d2y - (p3.Y - p1.Y) * d2x) / den
        Dim u As Double = ((p3.X - p1.X) * d1y - (p3.Y - p1.Y) * d1x) / den
        If t < 0 OrElse t > 1 OrElse u < 0 OrElse u > 1 Then Return False
        Isec = New PointF(CSng(p1.X + t * d1x), CSng(p1.Y + t * d1y))
        Return True
    End Function
End Module
