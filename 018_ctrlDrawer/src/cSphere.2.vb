Partial Public Class cSphere
    ''' <summary>
    ''' Sets the centre and radius of the circle through the start point, the control point and the
    ''' end point. The radius carries the sign of the bulge (positive toward local +Y, as SetRadius
    ''' takes it); a control point on the chord gives radius 0, a flat arc.
    ''' </summary>
    Private Sub UpdateCircle()
        Dim s As PointF = msPnt.Position, e As PointF = mePnt.Position
        Dim c As PointF = CType(mControlPntCollection.Item(1), cSegmentPoint).Position
        Dim d As Double = 2 * (s.X * (c.Y - e.Y) + c.X * (e.Y - s.Y) + e.X * (s.Y - c.Y))
        Dim p() As PointF = {s, c}
        GetGlobaltoLocalConversionMatrix().TransformPoints(p)
        If Math.Abs(d) < 0.0000001 OrElse Math.Abs(p(1).Y - p(0).Y) < 0.000001 Then
            mRadius = 0
            mCenter = New PointF((s.X + e.X) / 2, (s.Y + e.Y) / 2)
            Exit Sub
        End If
        Dim s2 As Double = s.X ^ 2 + s.Y ^ 2, c2 As Double = c.X ^ 2 + c.Y ^ 2, e2 As Double = e.X ^ 2 + e.Y ^ 2
        mCenter = New PointF(CSng((s2 * (c.Y - e.Y) + c2 * (e.Y - s.Y) + e2 * (s.Y - c.Y)) / d), _
                             CSng((s2 * (e.X - c.X) + c2 * (s.X - e.X) + e2 * (c.X - s.X)) / d))
        mRadius = Math.Sign(p(1).Y - p(0).Y) * dist(mCenter, s)
    End Sub

    Public Overrides Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As PointF()
        If mControlPntCollection.Count = 0 Then Return MyBase.EvaluateCurve(SamplingPnt)
        UpdateCircle()
        Return EvaluateShape(SamplingPnt)
    End Function
End Class
