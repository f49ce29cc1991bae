' Traces one 2D ray against one scene object and produces the ray that leaves it. Callers set
' TargetObject, IncidentRay and optionally EnvironmentRI, then call Trace, which dispatches on the
' object's runtime type to a box, straight-line or spline routine. Each routine writes the shared
' fields mOutRay and mResult, which are read back through OutgoingRay and Result. The line and
' spline routines move the ray into the object's local frame with its global-to-local matrix and
' find the nearest hit with RayLineIntersection. They then choose reflection, total internal
' reflection or refraction by Snell's law, and invert the same matrix to carry the outgoing ray
' back to global coordinates.
Imports MathTool
Imports System.Drawing.Drawing2D

Public Class c2DRaytrace
    ''' <summary>
    ''' Outcome of one Trace call; TIR is total internal reflection, and NoIntersection also covers
    ''' a missing object or ray.
    ''' </summary>
    Enum TraceResults
        Refracted
        Relfected
        TIR
        NoIntersection
    End Enum

    ''' <summary>
    ''' Scene object to hit; Trace routes cOBB, cLine and cSpline instances to their own routines.
    ''' </summary>
    Private mObject As Object
    ''' <summary>
    ''' mRay is the input ray in global coordinates; mOutRay is rebuilt by each routine and set to
    ''' Nothing when the line, box or spline is missed.
    ''' </summary>
    Private mRay, mOutRay As c2DRay
    Private mResult As TraceResults

    ''' <summary>
    ''' Refractive index of the surrounding medium, 1 after either constructor; it is the outside
    ''' index in every Snell's-law and critical-angle calculation below.
    ''' </summary>
    Private mEnvRI As Single

    Property EnvironmentRI() As Single
        Get
            Return mEnvRI
        End Get
        Set(ByVal value As Single)
            mEnvRI = value
        End Set
    End Property

    Property TargetObject() As Object
        Get
            Return mObject
        End Get
        Set(ByVal value As Object)
            mObject = value
        End Set
    End Property

    Property IncidentRay() As c2DRay
        Get
            Return mRay
        End Get
        Set(ByVal value As c2DRay)
            mRay = value
        End Set
    End Property

    ReadOnly Property OutgoingRay() As c2DRay
        Get
            Return mOutRay
        End Get
    End Property

    ReadOnly Property Result() As TraceResults
        Get
            Return mResult
        End Get
    End Property

    Sub New()
        mEnvRI = 1
    End Sub

    Sub New(ByVal Obj As Object, ByVal Ray As c2DRay)
        mEnvRI = 1
        mObject = Obj
        mRay = Ray
    End Sub

    Function Trace() As TraceResults
        If (mObject Is Nothing) OrElse (mRay Is Nothing) Then
            mResult = TraceResults.NoIntersection
            Return mResult
        End If

        ' cOBB is tested before cSegment, and among segments cLine before cSpline, so an object
        ' matching more than one test takes the first route.
        If TypeOf (mObject) Is cOBB Then
            Call Intersect_OBB()
            Return mResult
        ElseIf TypeOf mObject Is cSegment Then
            Dim s As cSegment = mObject
            If (TypeOf s Is cLine) Then
                Call Intersect_Line()
                Return mResult
            ElseIf (TypeOf s Is cSpline) Then
                Call Intersect_Spline()
                Return mResult
            End If
        End If
    End Function

    ''' <summary>
    ''' Works in the segment's local frame, where the code treats the segment as lying along X with
    ''' its normal along +Y: reflection only negates Y, and incidence angles are measured against
    ''' (0,1).
    ''' </summary>
    Private Sub Intersect_Line()
        Dim s As cLine = mObject
        Dim r As New c2DRay
        Dim m As Drawing2D.Matrix = s.GetGlobaltoLocalConversionMatrix
        Dim normal As Single
        Dim RI, critAngle As Single

        Dim ptLocal, isec, dir As struPoint
        Dim ptGlobal(1) As PointF
        ' The direction is converted as a second point, origin plus direction, so that after the
        ' transform their difference is the local direction with the translation cancelled.
        ptGlobal(0) = New PointF(mRay.Origin.X, mRay.Origin.Y)
        ptGlobal(1) = New PointF(mRay.Origin.X + mRay.Direction.X, mRay.Origin.Y + mRay.Direction.Y)
        m.TransformPoints(ptGlobal)
        dir = New struPoint(ptGlobal(1).X - ptGlobal(0).X, ptGlobal(1).Y - ptGlobal(0).Y)
        With r
            .Origin = New struPoint(ptGlobal(0).X, ptGlobal(0).Y)
            .Direction = dir
            .Wavelength = mRay.Wavelength
            .Flux = mRay.Flux
            ' Incidence angle is the angle between the local direction and the +Y normal.
            .InAngle = struPoint.Angle(dir, New struPoint(0, 1))
        End With

        ' The same array is reused for the segment ends, transformed into the same local frame as
        ' the ray.
        ReDim ptGlobal(1)
        ptGlobal(0) = s.StartSegPnt.Position
        ptGlobal(1) = s.EndSegPnt.Position
        m.TransformPoints(ptGlobal)

        Dim p1, p2 As struPoint
        p1 = Pointf2struPoint(ptGlobal(0))
        p2 = Pointf2struPoint(ptGlobal(1))

        Dim hit = RayLineIntersection(r, p1, p2, isec)
        ' After inversion m maps local to global; every branch below needs it to carry the hit
        ' point and outgoing direction back, so the local ray r must be finished before this step.
        m.Invert()
        If hit Then
            If s.IsReflector Then                   'ORIGIANL:  Private cirve reflector
                ' Mirror about the local X axis: a local direction (1,-2) becomes (1,2), and the
                ' out angle equals the in angle.
                dir = New struPoint(dir.X, dir.Y * -1)
                r.OutAngle = r.InAngle
                r.RayType = c2DRay.RayTypes.Reflected
                mOutRay = r.Clone
                ' Like the input, the outgoing direction is mapped as two points, hit and hit plus
                ' direction, and subtracted after the transform; the clone's origin and direction
                ' are then replaced with these global values.
                ptGlobal(0) = StruPoint2Pointf(isec)
                ptGlobal(1) = StruPoint2Pointf(isec + dir)
                m.TransformPoints(ptGlobal)
                mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - mOutRay.Origin
                mResult = TraceResults.Relfected
            Else                                    'ORIGINAL: RI >1 at start seg
                ' Angles from 0 to π/2 are handled as the ray leaving the segment's medium (index
                ' RI into mEnvRI); larger angles as the ray entering it.
                normal = struPoint.Angle(dir, New struPoint(0, 1))  '0-90
                r.InAngle = normal                                  'Bug find Jan 27 2015
                If ((normal) >= 0) And ((normal) <= Math.PI / 2) Then
                    RI = s.RefractiveIndex
                    ' Example: RI 1.5 and mEnvRI 1 give asin(0.667), about 0.73 rad (41.8°); any
                    ' incidence at or above that is reflected totally.
                    critAngle = Math.Asin(mEnvRI / RI)  'critical angle
                    If normal >= critAngle Then 'totla reflection
                        r.RayType = c2DRay.RayTypes.TIR
                        r.OutAngle = r.InAngle
                        dir = New struPoint(dir.X, dir.Y * -1)
                        mOutRay = r.Clone
                        ptGlobal(0) = StruPoint2Pointf(isec)
                        ptGlobal(1) = StruPoint2Pointf(isec + dir)
                        m.TransformPoints(ptGlobal)
                        mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                        mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - mOutRay.Origin
                        mResult = TraceResults.TIR

                    Else
                        Dim RefrAngle As Single
                        ' Snell's law from RI into mEnvRI: 30° incidence with RI 1.5 and mEnvRI 1
                        ' gives asin(0.75), about 48.6°.
                        RefrAngle = Math.Asin(RI * Math.Sin(normal) / (mEnvRI))
                        r.OutAngle = RefrAngle
                        r.RayType = c2DRay.RayTypes.Refracted
                        ' The new direction keeps the X sign of the local incoming ray and takes a
                        ' positive Y, so it continues on the +Y side of the segment.
                        dir = New struPoint(Math.Sign(r.Direction.X) * Math.Sin(RefrAngle), Math.Cos(RefrAngle))
                        mOutRay = r.Clone
                        ptGlobal(0) = StruPoint2Pointf(isec)
                        ptGlobal(1) = StruPoint2Pointf(isec + dir)
                        m.TransformPoints(ptGlobal)
                        mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                        mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - mOutRay.Origin
                        mResult = TraceResults.Refracted
                    End If

                Else                                'ORIGINAL:  RI <1 @ start seg
                    RI = s.RefractiveIndex
                    Dim RefrAngle As Single
                    ' π − normal turns the angle to +Y into the incidence angle against −Y; normal
                    ' 150° gives 30°, and with mEnvRI 1 and RI 1.5 the refracted angle is
                    ' asin(0.333), about 19.5°.
                    RefrAngle = Math.Asin(mEnvRI * Math.Sin(Math.PI - normal) / (RI))
                    r.OutAngle = RefrAngle
                    r.RayType = c2DRay.RayTypes.Refracted
                    ' Negative Y keeps the refracted ray travelling toward −Y, the way it was
                    ' heading.
                    dir = New struPoint(Math.Sign(r.Direction.X) * Math.Sin(RefrAngle), -1 * Math.Cos(RefrAngle))
                    mOutRay = r.Clone
                    ptGlobal(0) = StruPoint2Pointf(isec)
                    ptGlobal(1) = StruPoint2Pointf(isec + dir)
                    m.TransformPoints(ptGlobal)
                    mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                    mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - mOutRay.Origin
                    mResult = TraceResults.Refracted
                End If
            End If

        Else
            mOutRay = Nothing
            mResult = TraceResults.NoIntersection
        End If

    End Sub

    ''' <summary>
    ''' Tests the four box edges in the order top, right, bottom, left, each edge starting where the
    ''' previous one ended, and keeps the hit nearest the ray origin. The ray is used as given, with
    ''' no change of frame. minL starts at 1e20 when the top edge misses, so the final test against
    ''' 1e15 tells whether any edge was hit.
    ''' </summary>
    Private Sub Intersect_OBB()
        'Assuming ray is in LCS already
        Dim isec, finalIsec As struPoint
        Dim minL As Single
        Dim o As cOBB = mObject
        Dim p2, p1 As struPoint
        Dim hit As Boolean
        p1.X = o.OBB.Left
        p1.Y = o.OBB.Top
        p2.X = o.OBB.Right
        p2.Y = o.OBB.Top

        hit = RayLineIntersection(mRay, p1, p2, isec)
        If hit Then
            minL = struPoint.Length(isec - mRay.Origin)
            finalIsec = isec
        Else
            minL = 1.0E+20
        End If

        p1 = p2
        p2.X = p1.X
        p2.Y = o.OBB.Bottom
        hit = RayLineIntersection(mRay, p1, p2, isec)
        Dim l As Single
        If hit Then
            l = struPoint.Length(isec - mRay.Origin)
            If l < minL Then
                minL = l
                finalIsec = isec
            End If
        End If

        p1 = p2
        p2.X = o.OBB.Left
        p2.Y = p1.Y
        hit = RayLineIntersection(mRay, p1, p2, isec)
        Dim k As Single
        If hit Then
            k = struPoint.Length(isec - mRay.Origin)
            If k < minL Then
                minL = k
                finalIsec = isec
            End If
        End If

        p1 = p2
        p2.X = o.OBB.Left
        p2.Y = o.OBB.Top
        hit = RayLineIntersection(mRay, p1, p2, isec)
        Dim d As Single
        If hit Then
            d = struPoint.Length(isec - mRay.Origin)
            If d < minL Then
                minL = d
                finalIsec = isec
            End If
        End If
        ' A hit stops the ray at the box: the outgoing ray starts at the nearest hit with type
        ' Eliminated, while Result reports Refracted.
        If minL < 1.0E+15 Then
            mOutRay = mRay.Clone
            mOutRay.Origin = finalIsec
            mOutRay.RayType = c2DRay.RayTypes.Eliminated
            mResult = TraceResults.Refracted
        Else
            mResult = TraceResults.NoIntersection
            mOutRay = Nothing
        End If


    End Sub

    Private Sub Intersect_OBB(ByVal ray As c2DRay, ByVal box As cOBB, ByRef minL As Single, ByRef maxL As Single)

        minL = 1.0E+20
        maxL = -1.0E+20

        Dim isec, p1, p2 As struPoint
        p1.X = box.OBB.Left
        p1.Y = box.OBB.Top
        p2.X = box.OBB.Right
        p2.Y = box.OBB.Top

        Dim hit As Boolean = RayLineIntersection(ray, p1, p2, isec)
        Dim l As Single
        If hit Then
            l = struPoint.Length(isec - ray.Origin)
            minL = Math.Min(l, minL)
            maxL = Math.Max(l, maxL)
        End If

        p1 = p2
        p2.X = p1.X
        p2.Y = box.OBB.Bottom
        hit = RayLineIntersection(ray, p1, p2, isec)
        If hit Then
            l = struPoint.Length(isec - ray.Origin)
            minL = Math.Min(l, minL)
            maxL = Math.Max(l, maxL)
        End If

        p1 = p2
        p2.X = box.OBB.Left
        p2.Y = p1.Y
        hit = RayLineIntersection(ray, p1, p2, isec)
        If hit Then
            l = struPoint.Length(isec - ray.Origin)
            minL = Math.Min(l, minL)
            maxL = Math.Max(l, maxL)
        End If

        p1 = p2
        p2.X = box.OBB.Left
        p2.Y = box.OBB.Top
        hit = RayLineIntersection(ray, p1, p2, isec)
        If hit Then
            l = struPoint.Length(isec - ray.Origin)
            minL = Math.Min(l, minL)
            maxL = Math.Max(l, maxL)
        End If
    End Sub

    ''' <summary>
    ''' Solves Origin + t·Direction = LineEnd1 + t1·(LineEnd2 − LineEnd1) for t and t1 by Cramer's
    ''' rule, with a, b, c, d as the 2×2 coefficients and e, f as the right-hand side. Example:
    ''' origin (0,0), direction (1,0) and segment (2,−1)–(2,1) give det −2, t 2 and t1 0.5, so the
    ''' hit is (2,0). Isec is meaningful only when True is returned.
    ''' </summary>
    Private Function RayLineIntersection(ByVal ray As c2DRay, ByVal LineEnd1 As struPoint, ByVal LineEnd2 As struPoint, ByRef Isec As struPoint) As Boolean
        'syntax: int intersect2D_RayLine( Ray R, LineSeg L, Point* I )

        Dim s, r As struPoint ' R.Direction
        r = LineEnd2 - LineEnd1
        Dim det, detA, detB, t, t1, a, b, c, d, e, f As Single
        a = ray.Direction.X
        b = ray.Direction.Y

        c = -1 * r.X
        d = -1 * r.Y
        e = LineEnd1.X - ray.Origin.X
        f = LineEnd1.Y - ray.Origin.Y
        det = a * d - b * c            'determinant of coefficient matrix

        detA = e * d - c * f      'determinants of subsiduary matrices
        detB = a * f - e * b

        If Not det = 0 Then
            t = detA / det
            t1 = detB / det

            ' t ≤ 0 means the hit is at or behind the ray origin; t1 ≤ 0 means it is at or before
            ' LineEnd1. The far end is checked by IsBetweenLine below rather than by t1.
            If (t <= 0) Or (t1 <= 0) Then Return False
            ' Hits closer than 0.0001 along the ray are rejected, so a ray whose origin lies on
            ' the segment does not report that segment at its own origin.
            If Math.Abs(t) < 0.0001 Then
                Isec = New struPoint
                Return False

            ElseIf IsBetweenLine(LineEnd1, LineEnd2, ray.Origin + t * ray.Direction) = True Then
                Isec = ray.Origin + t * ray.Direction
                Return True
            Else
                Return False
            End If
        ElseIf (det = 0) And (detA = 0) And (detB = 0) Then
            ' With the origin on the segment, the hit is LineEnd2 when struPoint.IsParallel(r,
            ' direction) is True, otherwise LineEnd1.
            If IsBetweenLine(LineEnd1, LineEnd2, ray.Origin) Then
                If (struPoint.IsParallel(r, ray.Direction)) Then
                    Isec = LineEnd2
                    Return True
                Else
                    Isec = LineEnd1
                    Return True
                End If
            Else
                ' With the origin off the segment on the same line, an end is returned only when
                ' the parallel test and the distance order agree; otherwise there is no hit.
                Dim dist1, dist2 As Single
                dist1 = struPoint.Length(LineEnd1 - ray.Origin)
                dist2 = struPoint.Length(LineEnd2 - ray.Origin)
                If (struPoint.IsParallel(ray.Direction, r)) Then
                    If dist1 < dist2 Then
                        Isec = LineEnd1
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If dist1 > dist2 Then
                        Isec = LineEnd2
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Else
            ' Parallel but on a different line: no hit.
            Return False
        End If
    End Function

    ''' <summary>
    ''' By the triangle inequality, d1 + d2 equals l only when Pnt lies on the segment. Example: for
    ''' ends (0,0) and (2,0), point (1,0) gives 0 and passes, while (3,0) gives 2 and fails. The
    ''' 0.00001 tolerance is scaled by the segment length when that length exceeds one unit.
    ''' </summary>
    Private Function IsBetweenLine(ByVal LineEnd1 As struPoint, ByVal LineEnd2 As struPoint, ByVal Pnt As struPoint) As Boolean
        'Check whether a point is between to line ends of a line segment
        'Assume point is already within range
        Dim l, d1, d2 As Single
        d1 = struPoint.Length(Pnt - LineEnd1)
        d2 = struPoint.Length(Pnt - LineEnd2)
        l = struPoint.Length(LineEnd2 - LineEnd1)
        If (d1 + d2 - l) < 0.00001 * Math.Max(l, 1) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function StruPoint2Pointf(ByVal vec As struPoint) As PointF
        Dim p As New PointF(vec.X, vec.Y)
        Return p
    End Function

    Private Function Pointf2struPoint(ByVal vec As PointF) As struPoint
        Dim p As New struPoint(vec.X, vec.Y)
        Return p
    End Function

    Private X(), Y() As Double

    ''' <summary>
    ''' Treats the spline as a polyline: it takes the Fresnel, faceted or plain local curve in that
    ''' priority, uses each consecutive point pair as a segment, and keeps the nearest hit with that
    ''' segment's normal. The ray is moved into local coordinates and normalized first, because the
    ''' mirror and Refract formulas expect unit vectors.
    ''' </summary>
    Private Sub Intersect_Spline()
        Dim s As cSpline = mObject
        Dim counter As Integer
        Dim pnts() As PointF
        If s.IsFresnel Then
            pnts = s.GetLocalFresnelCurve
        ElseIf s.IsFaceted Then
            pnts = s.GetLocalFacetedCurve
        Else
            pnts = s.GetLocalCurve
        End If
        ' X and Y receive copies of the curve coordinates; ReDim sizes both to the point count.
        ReDim X(UBound(pnts)), Y(UBound(pnts))
        For counter = 0 To UBound(pnts)
            X(counter) = pnts(counter).X
            Y(counter) = pnts(counter).Y
        Next

        Dim m As Drawing2D.Matrix = s.GetGlobaltoLocalConversionMatrix
        Dim ptLocal As struPoint
        Dim ptGlobal() As PointF = New PointF() {StruPoint2Pointf(mRay.Origin), StruPoint2Pointf(mRay.Origin + mRay.Direction)}

        m.TransformPoints(ptGlobal)
        Dim r As c2DRay = mRay.Clone
        r.Origin = Pointf2struPoint(ptGlobal(0))
        r.Direction = Pointf2struPoint(ptGlobal(1)) - Pointf2struPoint(ptGlobal(0))
        r.Direction = struPoint.Normalize(r.Direction)

        Dim t = (X(0) - r.Origin.X) / r.Direction.X
        ptLocal = r.Origin + t * r.Direction
        Dim dX, dY, minL As Double
        dY = ptLocal.Y - Y(0)
        Dim hit As Boolean = False
        minL = 1.0E+20
        Dim isec, LineNormal As struPoint
        Dim tLine As Double
        Dim tempIsec As struPoint
        Dim segHit As Boolean
        ' A curve of n points gives n−1 segments; only a hit nearer than minL replaces isec and
        ' LineNormal.
        For counter = 1 To UBound(X)
            segHit = RayLineIntersection(r, Pointf2struPoint(pnts(counter - 1)), Pointf2struPoint(pnts(counter)), tempIsec)
            If segHit Then
                tLine = struPoint.Length(tempIsec - r.Origin)
                If tLine < minL Then
                    isec = tempIsec
                    minL = tLine
                    hit = True
                    If pnts(counter - 1).X = pnts(counter).X Then
                        LineNormal = New struPoint(-(pnts(counter).Y - pnts(counter - 1).Y), 0)
                    Else
                        ' (−dy, dx) is the segment direction turned 90°, so its side follows the
                        ' point order: segment (0,0)→(2,0) gives (0,2), normalized to (0,1).
                        LineNormal = New struPoint(-(pnts(counter).Y - pnts(counter - 1).Y), (pnts(counter).X - pnts(counter - 1).X))
                    End If
                    LineNormal.Normalize()
                End If
            End If
        Next

        ' From here m maps local to global for the outgoing points.
        m.Invert()
        If hit Then
            Dim InAng As Single
            InAng = struPoint.Angle(r.Direction, LineNormal)
            r.InAngle = InAng
            If s.IsReflector Then
                Dim k, reflect As struPoint
                Dim scalar As Single
                scalar = LineNormal.X * r.Direction.X + LineNormal.Y * r.Direction.Y
                ' Mirror formula D − 2(N·D)N: with N (0,1) and D (0.6,−0.8), N·D is −0.8 and the
                ' result is (0.6,0.8).
                reflect = -2 * LineNormal * scalar + r.Direction
                ptGlobal(0) = StruPoint2Pointf(isec)
                ptGlobal(1) = StruPoint2Pointf(isec + reflect)
                m.TransformPoints(ptGlobal)

                r.RayType = c2DRay.RayTypes.Reflected
                r.OutAngle = r.InAngle
                mOutRay = r.Clone
                mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - Pointf2struPoint(ptGlobal(0))
                mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                mResult = TraceResults.Relfected
                Return
            End If

            ' Incidence up to π/2 means direction and normal point the same way; this is handled
            ' as leaving the spline's medium, with TIR tested against asin(mEnvRI /
            ' RefractiveIndex). Other angles are handled as entering it.
            If (InAng >= 0) And (InAng <= Math.PI / 2) Then
                Dim critAngle As Single
                critAngle = Math.Asin(mEnvRI / s.RefractiveIndex)
                If InAng >= critAngle Then
                    Dim k, reflect As struPoint
                    Dim scalar As Single
                    scalar = LineNormal.X * r.Direction.X + LineNormal.Y * r.Direction.Y
                    reflect = -2 * LineNormal * scalar + r.Direction
                    ptGlobal(0) = StruPoint2Pointf(isec)
                    ptGlobal(1) = StruPoint2Pointf(isec + reflect)
                    ' For TIR the out angle is the angle between the reflected direction and the
                    ' normal.
                    r.OutAngle = struPoint.Angle(reflect, LineNormal)
                    r.RayType = c2DRay.RayTypes.TIR
                    m.TransformPoints(ptGlobal)
                    mOutRay = r.Clone
                    mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - Pointf2struPoint(ptGlobal(0))
                    mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                    mResult = TraceResults.TIR
                    Return
                Else
                    r.Direction.Normalize()
                    Dim k, refracted As struPoint
                    ' The normal is negated so it faces against the incident direction, as Refract
                    ' expects, and the indices run from RefractiveIndex to mEnvRI; the refraction
                    ' angle comes back through theta1 into r.OutAngle.
                    k = Refract(-1 * LineNormal, r.Direction, s.RefractiveIndex, mEnvRI, r.OutAngle)
                    refracted = k
                    ptGlobal(0) = StruPoint2Pointf(isec)
                    ptGlobal(1) = StruPoint2Pointf(isec + refracted)
                    r.RayType = c2DRay.RayTypes.Refracted
                    m.TransformPoints(ptGlobal)
                    mOutRay = r.Clone
                    mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - Pointf2struPoint(ptGlobal(0))
                    mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                    mResult = TraceResults.Refracted
                    Return
                End If
            Else
                r.Direction.Normalize()
                Dim k, refracted As struPoint
                ' Entering the medium: the normal already faces against the ray, and the indices
                ' run from mEnvRI to RefractiveIndex.
                k = Refract(LineNormal, r.Direction, mEnvRI, s.RefractiveIndex, r.OutAngle)
                refracted = k
                ptGlobal(0) = StruPoint2Pointf(isec)
                ptGlobal(1) = StruPoint2Pointf(isec + refracted)
                r.RayType = c2DRay.RayTypes.Refracted
                m.TransformPoints(ptGlobal)
                mOutRay = r.Clone
                mOutRay.Direction = Pointf2struPoint(ptGlobal(1)) - Pointf2struPoint(ptGlobal(0))
                mOutRay.Origin = Pointf2struPoint(ptGlobal(0))
                mResult = TraceResults.Refracted
                Return
            End If

        Else
            mOutRay = Nothing
            mResult = TraceResults.NoIntersection
        End If

    End Sub

    Private Function Refract(ByVal normal As struVector, ByVal incident As struVector, ByVal n1 As Double, ByVal n2 As Double, ByRef theta1 As Double) As struVector
        'normal, incident, and reflected vectors should all be unit length vectors
        Dim r = n1 / n2, c, a As Double
        a = normal * incident
        c = r * r * (1 - a * a)
        If c > 1 Then Return Nothing
        theta1 = Math.Asin(Math.Sqrt(c))
        Return (r * incident - (r + Math.Sqrt(1 - c)) * normal)
    End Function

    ''' <summary>
    ''' Vector Snell's law: with r = n1/n2 and a = N·I (negative when N faces against I), c is sin²
    ''' of the refraction angle and the result is r·I − (r·a + √(1 − c))·N. Example: n1 1, n2 1.5, N
    ''' (0,1), I (0.5,−0.866) give a −0.866, c 0.111 and about 19.5°. When c exceeds 1 there is no
    ''' transmitted ray, so the default struPoint is returned and theta1 is left unchanged.
    ''' </summary>
    Private Function Refract(ByVal normal As struPoint, ByVal incident As struPoint, ByVal n1 As Double, ByVal n2 As Double, ByRef theta1 As Double) As struPoint
        'normal, incident, and reflected vectors should all be unit length vectors
        Dim r = n1 / n2, c, a As Double
        a = normal * incident
        c = r * r * (1 - a * a)
        If c > 1 Then Return Nothing
        theta1 = Math.Asin(Math.Sqrt(c))
        Return (r * incident - (r * a + Math.Sqrt(1 - c)) * normal)
    End Function
End Class
