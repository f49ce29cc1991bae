Partial Public Class cEllipse
    ''' <summary>
    ''' The arc is sampled from its formula (GetLocalY), which also updates both radii.
    ''' </summary>
    Public Overrides Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As PointF()
        If mControlPntCollection.Count = 0 Then Return MyBase.EvaluateCurve(SamplingPnt)
        Return EvaluateShape(SamplingPnt)
    End Function
End Class
