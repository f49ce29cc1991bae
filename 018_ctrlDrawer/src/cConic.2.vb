Imports System.Drawing.Drawing2D

Partial Public Class cConic
    ''' <summary>
    ''' The conic is sampled from its formula (GetLocalY), which also refits the conic constant and
    ''' the curvature.
    ''' </summary>
    Public Overrides Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As PointF()
        If mControlPntCollection.Count < 2 Then Return MyBase.EvaluateCurve(SamplingPnt)
        Return EvaluateShape(SamplingPnt)
    End Function

    ''' <summary>
    ''' Keeps the central control point (the first, on the conic's axis) halfway along the chord
    ''' when an end point moves. Its height above the chord is kept.
    ''' </summary>
    Private Sub UpdateCentralPnt(ByVal sender As cSegmentPoint)
        If mControlPntCollection Is Nothing OrElse mControlPntCollection.Count = 0 Then Exit Sub
        Dim ctrlPnt As cSegmentPoint = CType(mControlPntCollection.Item(1), cSegmentPoint)
        Dim m As Matrix = GetGlobaltoLocalConversionMatrix()
        Dim p() As PointF = {msPnt.Position, mePnt.Position, ctrlPnt.Position}
        m.TransformPoints(p)
        p(2).X = (p(0).X + p(1).X) / 2
        m.Invert()
        m.TransformPoints(p)
        ctrlPnt.Position = p(2)
    End Sub
End Class
