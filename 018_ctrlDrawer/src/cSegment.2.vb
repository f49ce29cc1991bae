Imports MathTool

Partial Public MustInherit Class cSegment
    ''' <summary>
    ''' The profile as it is exported: the Fresnel or faceted polyline when those are on, the
    ''' sampled curve for a curved segment, and the two end points for a straight one.
    ''' </summary>
    Protected Function GetProfilePolyline(ByRef smooth As Boolean) As PointF()
        smooth = False
        If TypeOf Me Is cSpline AndAlso mControlPntCollection.Count > 0 Then
            Dim spl As cSpline = CType(Me, cSpline)
            If mIsFresnel Then
                EvaluateCurve(100)
                Return spl.GetFresnelCurve()
            ElseIf mIsFaceted Then
                Return spl.GetFacetedCurve()
            End If
            smooth = True
            Return EvaluateCurve(50)
        End If
        Return New PointF() {msPnt.Position, mePnt.Position}
    End Function

    ''' <summary>
    ''' Y of the exported profile at global X (the central segments are read at X = 0). An X outside
    ''' the profile gives the start point's Y.
    ''' </summary>
    Public Function GetYvalue(ByVal x As Double) As Double
        Dim pts() As PointF = GetProfilePolyline(False)
        For i As Integer = 0 To UBound(pts) - 1
            If (pts(i).X - x) * (pts(i + 1).X - x) <= 0 Then
                If pts(i + 1).X = pts(i).X Then Return pts(i).Y
                Return pts(i).Y + (x - pts(i).X) * (pts(i + 1).Y - pts(i).Y) / (pts(i + 1).X - pts(i).X)
            End If
        Next
        Return msPnt.Position.Y
    End Function

    ''' <summary>
    ''' Inverse of GetGlobaltoLocalConversionMatrix applied to a ray: origin and direction go back
    ''' from the segment's local frame to global coordinates.
    ''' </summary>
    Public Function ConvertLocalRayToGlobalRay(ByVal ray As c2DRay) As c2DRay
        Dim m As Drawing2D.Matrix = GetGlobaltoLocalConversionMatrix()
        m.Invert()
        Dim pts() As PointF = {New PointF(CSng(ray.Origin.X), CSng(ray.Origin.Y)), _
                               New PointF(CSng(ray.Origin.X + ray.Direction.X), CSng(ray.Origin.Y + ray.Direction.Y))}
        m.TransformPoints(pts)
        Dim g As c2DRay = ray.Clone()
        g.Origin = New struPoint(pts(0).X, pts(0).Y)
        g.Direction = New struPoint(pts(1).X - pts(0).X, pts(1).Y - pts(0).Y)
        Return g
    End Function

    ''' <summary>
    ''' Bounding box of the exported profile in global coordinates.
    ''' </summary>
    Public Function GetGlobalOBB() As cOBB
        Dim box As New cOBB
        box.UpdateOBB(GetProfilePolyline(False))
        Return box
    End Function

    ''' <summary>
    ''' Sends the part of this segment that lies between EndPnt1 and EndPnt2 (measured along its
    ''' chord) as edges name-1..name-n for a wire body, and returns n. A central segment is so cut
    ''' at X = 0. With rescale, Y becomes minZ + (Y - segZ) * factor, which fits a minor profile to
    ''' the major one's central height. Curved parts go as one spline, Fresnel and faceted parts
    ''' and straight ones as lines.
    ''' </summary>
    Public Overridable Function GenerateEdge_wirebody(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer, _
                                                      ByVal EndPnt1 As PointF, ByVal EndPnt2 As PointF, ByVal rescale As Boolean, _
                                                      ByVal maxZ As Double, ByVal minZ As Double, ByVal factor As Double, ByVal segZ As Double) As Integer
        Dim smooth As Boolean
        Dim pts() As PointF = GetProfilePolyline(smooth)
        Dim m As Drawing2D.Matrix = GetGlobaltoLocalConversionMatrix()
        Dim ends() As PointF = {EndPnt1, EndPnt2, msPnt.Position, mePnt.Position}
        m.TransformPoints(pts)
        m.TransformPoints(ends)
        Dim a As Double = Math.Max(Math.Min(ends(0).X, ends(1).X), Math.Min(ends(2).X, ends(3).X))
        Dim b As Double = Math.Min(Math.Max(ends(0).X, ends(1).X), Math.Max(ends(2).X, ends(3).X))

        ' Clip the local polyline to a <= x <= b, adding the cut points.
        Dim kept As New List(Of PointF)
        For i As Integer = 0 To UBound(pts)
            Dim inside As Boolean = pts(i).X >= a - 0.000001 AndAlso pts(i).X <= b + 0.000001
            If i > 0 Then
                For Each cut As Double In New Double() {a, b}
                    If (pts(i - 1).X - cut) * (pts(i).X - cut) < 0 Then
                        Dim t As Double = (cut - pts(i - 1).X) / (pts(i).X - pts(i - 1).X)
                        kept.Add(New PointF(CSng(cut), CSng(pts(i - 1).Y + t * (pts(i).Y - pts(i - 1).Y))))
                    End If
                Next
            End If
            If inside Then kept.Add(pts(i))
        Next
        If kept.Count < 2 Then Return 0
        pts = kept.ToArray()
        m.Invert()
        m.TransformPoints(pts)
        Dim sc As Double = 10 ^ unit
        Dim pos(UBound(pts)) As String
        For i As Integer = 0 To UBound(pts)
            Dim y As Double = pts(i).Y
            If rescale Then y = minZ + (y - segZ) * factor
            pos(i) = "(position " & _CStr(Math.Round(pts(i).X, 5) * sc, 5) & " 0.0 " & _CStr(Math.Round(y, 5) * sc, 5) & ")"
        Next

        If smooth AndAlso pts.Length > 2 Then
            DDE.SendCommand("(define " & name & "-1 (edge:spline (list ")
            For i As Integer = 0 To UBound(pos)
                DDE.SendCommand(pos(i))
            Next
            DDE.SendCommand(")))")
            Return 1
        End If
        Dim cnt As Integer = 0
        For i As Integer = 0 To UBound(pos) - 1
            If pos(i) <> pos(i + 1) Then
                cnt += 1
                DDE.SendCommand("(define " & name & "-" & cnt & " (edge:linear " & pos(i) & " " & pos(i + 1) & "))")
            End If
        Next
        Return cnt
    End Function
End Class
