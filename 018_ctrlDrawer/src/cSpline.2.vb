Imports System.Drawing.Drawing2D

Partial Public Class cSpline
    ''' <summary>
    ''' Inverse of GetControlPointDistance: puts the control point at Distance from the start point
    ''' along the local axis its MovingMode allows (X or Y). Other modes leave it where it is.
    ''' </summary>
    Public Sub SetControlPoint(ByVal CtrlPnt As cSegmentPoint, ByVal Distance As Double)
        Dim m As Matrix = GetGlobaltoLocalConversionMatrix()
        Dim p() As PointF = {msPnt.Position, CtrlPnt.Position}
        m.TransformPoints(p)
        Select Case CtrlPnt.MovingMode
            Case cSegmentPoint.MovingModes.Xonly
                p(1).X = CSng(p(0).X + Distance)
            Case cSegmentPoint.MovingModes.Yonly
                p(1).Y = CSng(p(0).Y + Distance)
            Case Else
                Exit Sub
        End Select
        m.Invert()
        m.TransformPoints(p)
        CtrlPnt.Position = p(1)
    End Sub

    ''' <summary>
    ''' Samples the shape from GetLocalY at evenly spaced local X between the end points. Used by
    ''' the sphere, ellipse and conic, whose shape is given by their formula rather than a spline.
    ''' </summary>
    Protected Function EvaluateShape(ByVal SamplingPnt As Integer) As PointF()
        If SamplingPnt < 2 Then SamplingPnt = 2
        Dim tm As Matrix = GetGlobaltoLocalConversionMatrix()
        Dim ends() As PointF = {msPnt.Position, mePnt.Position}
        tm.TransformPoints(ends)
        Dim xs(SamplingPnt - 1) As Double
        For i As Integer = 0 To SamplingPnt - 1
            xs(i) = ends(0).X + (ends(1).X - ends(0).X) * i / (SamplingPnt - 1)
        Next
        ' GetLocalY may shift or mirror the array it is given, so it gets a copy.
        Dim ys() As Double = GetLocalY(CType(xs.Clone(), Double()))
        ReDim mCurve(SamplingPnt - 1)
        For i As Integer = 0 To SamplingPnt - 1
            If ys Is Nothing OrElse Double.IsNaN(ys(i)) Then
                mCurve(i) = New PointF(CSng(xs(i)), ends(0).Y)
            Else
                mCurve(i) = New PointF(CSng(xs(i)), CSng(ys(i)))
            End If
        Next
        mLocalCurve = mCurve.Clone()
        mOBB.UpdateOBB(mCurve)
        tm.Invert()
        tm.TransformPoints(mCurve)
        Return mCurve.Clone()
    End Function

    ''' <summary>
    ''' The curve as seen from the start point: a dense local polyline ordered start to end.
    ''' </summary>
    Private Function GetDenseLocalCurve() As PointF()
        Dim pts() As PointF = EvaluateCurve(200)
        If dist(pts(0), msPnt.Position) > dist(pts(UBound(pts)), msPnt.Position) Then System.Array.Reverse(pts)
        GetGlobaltoLocalConversionMatrix().TransformPoints(pts)
        Return pts
    End Function

    Private Shared Function InterpolateAtX(ByVal pts() As PointF, ByVal x As Double) As PointF
        For i As Integer = 0 To UBound(pts) - 1
            If (pts(i).X - x) * (pts(i + 1).X - x) <= 0 Then
                If pts(i + 1).X = pts(i).X Then Return New PointF(CSng(x), pts(i).Y)
                Dim t As Double = (x - pts(i).X) / (pts(i + 1).X - pts(i).X)
                Return New PointF(CSng(x), CSng(pts(i).Y + t * (pts(i + 1).Y - pts(i).Y)))
            End If
        Next
        Return New PointF(CSng(x), pts(UBound(pts)).Y)
    End Function

    ''' <summary>
    ''' The curve replaced by FacetSegNum straight facets, start to end in global coordinates.
    ''' EqualProjectedWidth spaces the facet corners evenly along the chord, EqualLength evenly
    ''' along the curve.
    ''' </summary>
    Public Function GetFacetedCurve() As PointF()
        Dim lc() As PointF = GetDenseLocalCurve()
        Dim n As Integer = Math.Max(1, Math.Abs(mFacetSegNum))
        Dim res(n) As PointF
        If mFacetMethod = FacetizingMethods.EqualLength Then
            Dim cum(UBound(lc)) As Double
            For i As Integer = 1 To UBound(lc)
                cum(i) = cum(i - 1) + dist(lc(i - 1), lc(i))
            Next
            Dim j As Integer = 0
            For k As Integer = 0 To n
                Dim target As Double = cum(UBound(lc)) * k / n
                Do While j < UBound(lc) - 1 AndAlso cum(j + 1) < target
                    j += 1
                Loop
                Dim seglen As Double = cum(j + 1) - cum(j)
                Dim t As Double = 0
                If seglen > 0 Then t = Math.Min(1, Math.Max(0, (target - cum(j)) / seglen))
                res(k) = New PointF(CSng(lc(j).X + t * (lc(j + 1).X - lc(j).X)), CSng(lc(j).Y + t * (lc(j + 1).Y - lc(j).Y)))
            Next
        Else
            For k As Integer = 0 To n
                res(k) = InterpolateAtX(lc, lc(0).X + (lc(UBound(lc)).X - lc(0).X) * k / n)
            Next
        End If
        res = ConvertLocalPositionToGlobalPosition(res)
        res(0) = msPnt.Position
        res(n) = mePnt.Position
        Return res
    End Function

    ''' <summary>
    ''' Local Y of the curve at the given local X values, read back through GetLocalY.
    ''' </summary>
    Private Function ProfileHeights(ByVal xs() As Double) As Double()
        Dim ys() As Double = GetLocalY(CType(xs.Clone(), Double()))
        If ys Is Nothing Then
            Dim lc() As PointF = GetDenseLocalCurve()
            ReDim ys(UBound(xs))
            For i As Integer = 0 To UBound(xs)
                ys(i) = InterpolateAtX(lc, xs(i)).Y
            Next
        End If
        Return ys
    End Function

    ''' <summary>
    ''' Joins the Fresnel zones (local points) into one profile. A Triangle type keeps only the ends
    ''' of each zone. Consecutive zones meet in a vertical step (same X). The local profile is kept
    ''' in mLocalFresnelCurve and the global one is returned.
    ''' </summary>
    Private Function FinishFresnelCurve(ByVal zones As List(Of List(Of PointF))) As PointF()
        Dim all As New List(Of PointF)
        For Each z As List(Of PointF) In zones
            If z.Count = 0 Then Continue For
            If mFresnelType = FresnelTypes.Triangle Then
                all.Add(z(0))
                If z.Count > 1 Then all.Add(z(z.Count - 1))
            Else
                all.AddRange(z)
            End If
        Next
        mLocalFresnelCurve = all.ToArray()
        Return ConvertLocalPositionToGlobalPosition(mLocalFresnelCurve)
    End Function

    Private Sub GetLocalEnds(ByRef xs As Double, ByRef xe As Double, ByRef ys As Double)
        Dim p() As PointF = {msPnt.Position, mePnt.Position}
        GetGlobaltoLocalConversionMatrix().TransformPoints(p)
        xs = p(0).X : xe = p(1).X : ys = p(0).Y
    End Sub

    ''' <summary>
    ''' PrismNumber zones of equal width. Each zone keeps the curve's shape, lowered so that its end
    ''' nearer the chord sits on the chord.
    ''' </summary>
    Protected Function GetFresnelCurve_EquaWidth() As PointF()
        Dim xs, xe, y0 As Double
        GetLocalEnds(xs, xe, y0)
        Dim n As Integer = Math.Max(1, mPrismNum)
        Dim m As Integer = Math.Max(2, mFresnelMinorSegNum)
        Dim zones As New List(Of List(Of PointF))
        For z As Integer = 0 To n - 1
            Dim x(m) As Double
            For i As Integer = 0 To m
                x(i) = xs + (xe - xs) * (z + i / m) / n
            Next
            Dim y() As Double = ProfileHeights(x)
            Dim base As Double = y(0) - y0
            If Math.Abs(y(m) - y0) < Math.Abs(base) Then base = y(m) - y0
            Dim zone As New List(Of PointF)
            For i As Integer = 0 To m
                zone.Add(New PointF(CSng(x(i)), CSng(y(i) - base)))
            Next
            zones.Add(zone)
        Next
        Return FinishFresnelCurve(zones)
    End Function

    ''' <summary>
    ''' Folds the height above the chord into steps of FoldHeight (FresnelizeProfile). Where the
    ''' fold changes, the crossing is found and a vertical step is put in.
    ''' </summary>
    Private Function FoldedFresnelCurve(ByVal FoldHeight As Double) As PointF()
        Dim xs, xe, y0 As Double
        GetLocalEnds(xs, xe, y0)
        Dim n As Integer = Math.Max(100, mPrismNum * Math.Max(2, mFresnelMinorSegNum) * 4)
        Dim x(n) As Double
        For i As Integer = 0 To n
            x(i) = xs + (xe - xs) * i / n
        Next
        Dim y() As Double = ProfileHeights(x)
        Dim zones As New List(Of List(Of PointF))
        Dim zone As New List(Of PointF)
        zones.Add(zone)
        If FoldHeight <= 0 Then
            For i As Integer = 0 To n
                zone.Add(New PointF(CSng(x(i)), CSng(y(i))))
            Next
            Return FinishFresnelCurve(zones)
        End If
        ' The fold works on the side the curve bulges to.
        Dim sgn As Double = 1, hmax As Double = 0
        For i As Integer = 0 To n
            If Math.Abs(y(i) - y0) > Math.Abs(hmax) Then hmax = y(i) - y0
        Next
        If hmax < 0 Then sgn = -1
        Dim h, shift, lastH, lastShift As Double
        For i As Integer = 0 To n
            h = sgn * (y(i) - y0)
            Dim folded As Double = FresnelizeProfile(h, FoldHeight, shift)
            If i > 0 AndAlso Math.Abs(shift - lastShift) > FoldHeight / 2 AndAlso h <> lastH Then
                Dim level As Double
                If h > lastH Then level = -shift Else level = FoldHeight - shift
                Dim t As Double = Math.Min(1, Math.Max(0, (level - lastH) / (h - lastH)))
                Dim xc As Single = CSng(x(i - 1) + t * (x(i) - x(i - 1)))
                zone.Add(New PointF(xc, CSng(y0 + sgn * (level + lastShift))))
                zone = New List(Of PointF)
                zones.Add(zone)
                zone.Add(New PointF(xc, CSng(y0 + sgn * (level + shift))))
            End If
            zone.Add(New PointF(CSng(x(i)), CSng(y0 + sgn * folded)))
            lastH = h : lastShift = shift
        Next
        Return FinishFresnelCurve(zones)
    End Function

    ''' <summary>
    ''' Zones of equal height: the profile folded every FresnelHeight.
    ''' </summary>
    Protected Function GetFresnelCurve_EquaHeight() As PointF()
        Return FoldedFresnelCurve(mFresnelHeight)
    End Function

    ''' <summary>
    ''' Diffractive profile: the height folded every Fringe (one phase period).
    ''' </summary>
    Protected Function GetFresnelCurve_DOE() As PointF()
        Return FoldedFresnelCurve(mFringe)
    End Function
End Class
