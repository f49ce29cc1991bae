Option Strict Off
Imports Microsoft.DirectX
'=======================================================================================
' Triangle/triangle intersection tests.
'   If the triangles are not coplanar, the intersection line is returned in isect()
'   If the triangles are coplanar, the common triangle is returned in isect()
' See article "A Fast Triangle-Triangle Intersection Test",
' Journal of Graphics Tools, 2(2), 1997
'=======================================================================================
Module modTriTriIntersection

#Region " interface "
    '==============================================================================
    '   V()  first triangle: array of 3 3D vectors
    '   U()  second triangle: array of 3 3D vectors
    '
    '   result  -> True if an intersection was found
    '   coplanar -> True if the triangles are coplanar
    '   isect() for non-coplanar intersection returns two points of the intersection line
    '           for coplanar intersection returns the inner triangle
    Private Const EPSILON As Double = 0.0001

    ''' <summary>
    ''' Returns True only when an intersection is found. On a non-coplanar hit isect() holds two
    ''' segment ends; on a coplanar hit it holds three triangle corners. On every False path that
    ''' assigns isect, it is Nothing.
    ''' </summary>
    Public Function TriangleTriangleIntersection(V() As Vector3, U() As Vector3, ByRef coplanar As Boolean, ByRef isect() As Vector3) As Boolean

        Dim N1 As Vector3           ' plane normal of first triangle
        Dim d1 As Double            ' plane equation 1: N1.X+d1=0
        Dim du() As Double          ' distance of each vert of U triangle to plane of V triangle
        Dim nflag() As Double       ' product of distances of the two other verts
        Dim index As Integer        ' triangle vert number
        Dim flagnum As Integer      ' no of verts of U lying on plane of V
        Dim flags() As Integer      ' indexes of verts of U lying on plane of V
        Dim mindex As Integer       ' no of verts whose two other verts are on different sides
        Dim mindices() As Integer   ' indexes of those verts
        Dim SameSide As Boolean     ' all triangle verts are on the same side of plane

        ' compute plane equation of triangle(V1,V2,V3)
        Dim E1 As Vector3 = V(1) - V(0)
        Dim E2 As Vector3 = V(2) - V(0)
        N1 = Vector3.Cross(E1, E2)
        d1 = -Vector3.Dot(N1, V(0))

        ReDim du(2)

        flagnum = 0
        index = 0
        mindex = 0
        ReDim flags(0), mindices(0)

        ' compute distances of U1, U2 and U3 to the plane of triangle(V1,V2,V3)
        For index = 0 To 2
            ' N1 is not normalised, so du is the true distance times |N1|, which is twice the area
            ' of V. EPSILON is therefore relative to the size of V, not an absolute length.
            du(index) = Vector3.Dot(N1, U(index)) + d1
            ' Snapping to exactly 0 lets the sign tests below treat a vertex within EPSILON of the
            ' plane as lying on it, instead of leaving a tiny positive or negative product.
            If System.Math.Abs(du(index)) < EPSILON Then
                du(index) = 0
                ReDim Preserve flags(flagnum)
                flags(flagnum) = index
                flagnum += 1
                '  - triangle vert on plane of triangle(V1,V2,V3)
            End If
        Next

        ReDim nflag(2)

        ' compare signs of distance vals for reference  of triangle(V1,V2,V3)
        For index = 0 To 2
            ' nflag(i) < 0 means the edge opposite vertex i crosses the plane. Example: du = (0,
            ' 2, -3) gives flags = {0}, nflag(0) = -6, mindices = {0}, so edge U1-U2 crosses.
            nflag(index) = du((index + 1) Mod 3) * du((index + 2) Mod 3)
            ' nflag -> same sign if > 0, different sign if < 0
            If nflag(index) < 0 Then
                ReDim Preserve mindices(mindex)
                mindices(mindex) = index
                mindex += 1
            End If
        Next

        ' Math.Sign(0) is 0, so a vertex on the plane with the other two on one side does not
        ' count as same side; that case continues below.
        SameSide = du(0) <> 0 And System.Math.Sign(du(0)) = System.Math.Sign(du(1)) And System.Math.Sign(du(1)) = System.Math.Sign(du(2))
        If SameSide Then
            isect = Nothing
            coplanar = False
            Return False
        End If

        '==================================================================
        Dim bPointTriTestU(2) As Boolean
        Dim bPointTriTestV(2) As Boolean
        Dim rayPt As Vector3

        If du(0) = 0 And du(1) = 0 And du(2) = 0 Then
            ' ============= coplanar triangles test ================================
            '  There are 3 possiblilies if two triangles are coplanar:
            '       a) V intersected by U, V inside U
            '       b) U intersected by V, U inside V
            '       c) V and U boundries intersected
            Dim i As Integer
            For i = 0 To 2
                bPointTriTestU(i) = PointTriangleTest(U(i), V(0), V(1), V(2))
                bPointTriTestV(i) = PointTriangleTest(V(i), U(0), U(1), U(2))
            Next

            ' test a) all verts of U are inside triangle (V1 V2 V3)
            If bPointTriTestU(0) And bPointTriTestU(1) And bPointTriTestU(2) Then
                ReDim isect(2)

                For i = 0 To 2
                    isect(i) = U(i)
                Next

                coplanar = True
                Return True
            End If

            ' test b) all verts of V are inside triangle (U1 U2 U3)
            If bPointTriTestV(0) And bPointTriTestV(1) And bPointTriTestV(2) Then
                ReDim isect(2)
                For i = 0 To 2
                    isect(i) = V(i)
                Next

                coplanar = True
                Return True
            End If

            ' if we are not in case a) or b), there is case c)
            ' for V and U triangle boundries intersected
            Dim bLineTriRes As Boolean
            Dim isectPt0 As Vector3
            Dim isectPt1 As Vector3
            If Not (bPointTriTestU(0)) And Not (bPointTriTestU(1)) And Not (bPointTriTestU(2)) Then

                coplanar = False
                isect = Nothing
                Return False

            Else
                ' find all intersections of the edges of U with triangle V
                Dim nSect As Integer
                Dim np As Integer
                nSect = 0
                For np = 0 To 2
                    bLineTriRes = LineTriangleIntersections(U(np), U((np + 1) Mod 3), V(0), V(1), V(2), isectPt0, isectPt1)

                    If bLineTriRes Then
                        If isDuplicated(isect, isectPt0) < 0 Then
                            AppendArray(isect, isectPt0)
                        End If
                        If isDuplicated(isect, isectPt1) < 0 Then
                            AppendArray(isect, isectPt1)
                        End If
                    Else
                        ' An edge of U that the line test rejects aborts the whole call with an
                        ' exception rather than returning False.
                        Throw New System.Exception("unsuccess in finding intersections")
                    End If
                Next
            End If
        Else
            '----- non-coplanar triangles: compute intersection line

            ' one vert of U on plane of V, the other two on different sides
            If flagnum = 1 And mindex = 1 Then
                Dim rayDir As Vector3
                Dim rayOrg As Vector3 = U((mindices(0) + 1) Mod 3)
                rayDir = U((mindices(0) + 2) Mod 3) - rayOrg
                ReDim isect(1)
                If RayPlaneIntersection(rayOrg, rayDir, N1, V(0), rayPt) Then
                    Dim bLineRes As Boolean = LineTriangleIntersections(U(flags(0)), rayPt, V(0), V(1), V(2), isect(0), isect(1))
                    If bLineRes Then
                        Return True
                    End If
                    Return False
                End If
                Throw New System.Exception("unsuccess in finding intersections")
            End If

            ' two verts of U on plane of V
            If flagnum = 2 Then
                ReDim isect(1)
                Dim bEdgeRes As Boolean = LineTriangleIntersections(U(flags(0)), U(flags(1)), V(0), V(1), V(2), isect(0), isect(1))
                If bEdgeRes Then
                    Return True
                End If
                isect = Nothing
                Return False
            End If

            ' two edges of U cross the plane of V
            If mindex = 2 Then
                Dim planePts(1) As Vector3
                Dim edgeDir, edgeOrg As Vector3
                Dim bCrossRes As Boolean
                Dim iEdge As Integer
                For iEdge = 0 To 1
                    edgeOrg = U((mindices(iEdge) + 1) Mod 3)
                    edgeDir = U((mindices(iEdge) + 2) Mod 3) - edgeOrg
                    If Not RayPlaneIntersection(edgeOrg, edgeDir, N1, V(0), planePts(iEdge)) Then
                        Throw New System.Exception("fail in finding intersection")
                    End If
                Next
                ReDim isect(1)
                bCrossRes = LineTriangleIntersections(planePts(0), planePts(1), V(0), V(1), V(2), isect(0), isect(1))
                If bCrossRes Then
                    Return True
                End If
                isect = Nothing
                Return False
            End If

        End If

        ' This is reached when exactly one vertex touches the plane and the other two lie on one
        ' side (flagnum = 1, mindex = 0).
        Return False
    End Function

    ''' <summary>
    ''' C0, C1 and C2 (distances to the other triangle projected onto intersection line)
    ''' </summary>
    Public Function tri_tri_intersect_with_isectline(ByVal V0() As Double, ByVal V1() As Double, ByVal V2() As Double, _
                                                 ByVal U0() As Double, ByVal U1() As Double, ByVal U2() As Double, _
                                                 ByRef coplanar As Integer, _
                                                 ByRef isectpt1() As Double, ByRef isectpt2() As Double) As Integer

        ' V0, V1, V2 end points of triangle V
        ' U0, U1, U2 end points of triangle U
        Dim E1() As Double = New Double() {0, 0, 0}      ' vector from vertex to vertex of triangle
        ' Returns 1 on overlap and 0 otherwise. In the coplanar case the result comes from
        ' coplanar_tri_tri, and isectpt1 and isectpt2 are not assigned.
        Dim E2() As Double = New Double() {0, 0, 0}      ' vector from vertex to vertex of triangle
        Dim N1(2) As Double             ' plane normal vector
        Dim d1 As Double                ' plane constant d1=-N1.V0
        Dim du0 As Double               ' distance of U0 to V plane where du0=N1.U0+d1
        Dim du1 As Double               ' distance of U1 to V plane where du1=N1.U1+d1
        Dim du2 As Double               ' distance of U2 to V plane where du2=N1.U2+d1
        Dim du0du1 As Double
        Dim du0du2 As Double

        Dim N2(2) As Double
        Dim d2 As Double
        Dim dv0 As Double
        Dim dv1 As Double
        Dim dv2 As Double
        Dim dv0dv1 As Double
        Dim dv0dv2 As Double
        Dim D(2) As Double
        Dim isectA(1) As Double         ' interval of triangle V on intersection line
        Dim isectB(1) As Double         ' interval of triangle U on intersection line
        Dim isectpointA1() As Double = New Double() {0, 0, 0}
        Dim isectpointA2() As Double = New Double() {0, 0, 0}
        Dim isectpointB1() As Double = New Double() {0, 0, 0}
        Dim isectpointB2() As Double = New Double() {0, 0, 0}
        Dim b As Double
        Dim c As Double
        Dim index As Short

        ' compute plane of triangle V
        ' obtain directional vectors of 2 sides of triangle
        Substract(E1, V1, V0)
        Substract(E2, V2, V0)

        ' normal vector to the face of the triangle
        Cross(N1, E1, E2)

        ' plane constant d1 = -N1.V0
        d1 = -Dot(N1, V0)

        ' find distances of all three U verices from plane of V triangle
        du0 = Dot(N1, U0) + d1  ' plane equation 1: N1.X+d1=0
        du1 = Dot(N1, U1) + d1
        du2 = Dot(N1, U2) + d1

        ' Snapping near-zero distances to 0 makes the products below exactly zero for touching
        ' vertices, so touching counts as a possible hit, not as same side.
        If System.Math.Abs(du0) < EPSILON Then du0 = 0
        If System.Math.Abs(du1) < EPSILON Then du1 = 0
        If System.Math.Abs(du2) < EPSILON Then du2 = 0

        du0du1 = du0 * du1
        du0du2 = du0 * du2

        'if triangle U is on same side of the V plane -> no intersect
        If du0du1 > 0.0 And du0du2 > 0.0 Then Return 0

        ' same for the V triangle against the U plane
        Substract(E1, U1, U0)
        Substract(E2, U2, U0)

        ' normal plane of U triangle
        Cross(N2, E1, E2)

        ' d2 = -(N2 . U0)
        d2 = -Dot(N2, U0)

        ' compute the distance of the V points from the U plane
        dv0 = Dot(N2, V0) + d2
        dv1 = Dot(N2, V1) + d2
        dv2 = Dot(N2, V2) + d2

        If (System.Math.Abs(dv0) < EPSILON) Then dv0 = 0.0
        If (System.Math.Abs(dv1) < EPSILON) Then dv1 = 0.0
        If (System.Math.Abs(dv2) < EPSILON) Then dv2 = 0.0

        dv0dv1 = dv0 * dv1
        dv0dv2 = dv0 * dv2

        'if triangle V is on same side of the U plane -> no intersect
        If dv0dv1 > 0.0 And dv0dv2 > 0.0 Then Return 0

        ' compute direction of intersection line perpendicular to both normals
        Cross(D, N1, N2)

        Dim abnumber As Double
        Dim a() As Double = New Double() {0, 0, 0}

        ' compute an index to the largest component of D
        abnumber = System.Math.Abs(D(0))
        index = 0
        b = System.Math.Abs(D(1))
        c = System.Math.Abs(D(2))
        If b > abnumber Then
            abnumber = b
            index = 1
        End If
        If c > abnumber Then
            abnumber = c
            index = 2
        End If

        ' ==========================================================================
        ' project the vertices onto the largest component of D
        ' vp0, vp1, vp2 are the vertices of triangle V
        ' up0, up1, up2 are the vertices of triangle U
        Dim smallest1, smallest2 As Integer
        Dim up0, up1, up2 As Double
        Dim vp0 As Double = V0(index)
        Dim vp1 As Double = V1(index)
        Dim vp2 As Double = V2(index)
        up0 = U0(index)
        up1 = U1(index)
        up2 = U2(index)

        ' compute interval for triangle V, coplanar test
        coplanar = compute_intervals_isectline(V0, V1, V2, vp0, vp1, vp2, dv0, dv1, dv2, _
                    dv0dv1, dv0dv2, isectA(0), isectA(1), isectpointA1, isectpointA2)

        ' compute_intervals_isectline returns 1 only when dv0, dv1 and dv2 are all exactly zero
        ' after snapping.
        If coplanar <> 0 Then
            Return coplanar_tri_tri(N1, V0, V1, V2, U0, U1, U2)
        End If

        ' compute interval for triangle U
        compute_intervals_isectline(U0, U1, U2, up0, up1, up2, du0, du1, du2, _
            du0du1, du0du2, isectB(0), isectB(1), isectpointB1, isectpointB2)

        ' sort so that a<=b
        SORT2(isectA(0), isectA(1), smallest1)
        ' sort so that c<=d
        SORT2(isectB(0), isectB(1), smallest2)

        ' compare intervals
        If isectA(1) < isectB(0) Or isectB(1) < isectA(0) Then Return 0        '    if(b < c || d < a) return 0;

        ' at this point, the U and V triangles are overlapping

        If isectB(0) < isectA(0) Then
            If (smallest1 = 0) Then
                isectpt1 = isectpointA1
            Else
                isectpt1 = isectpointA2
            End If

            If isectB(1) < isectA(1) Then
                If (smallest2 = 0) Then
                    isectpt2 = isectpointB2
                Else
                    isectpt2 = isectpointB1
                End If
            Else
                If (smallest1 = 0) Then
                    isectpt2 = isectpointA2
                Else
                    isectpt2 = isectpointA1
                End If
            End If

        Else
            If (smallest2 = 0) Then
                isectpt1 = isectpointB1
            Else
                isectpt1 = isectpointB2
            End If

            If isectB(1) > isectA(1) Then
                If (smallest1 = 0) Then
                    isectpt2 = isectpointA2
                Else
                    isectpt2 = isectpointA1
                End If
            Else
                If (smallest2 = 0) Then
                    isectpt2 = isectpointB2
                Else
                    isectpt2 = isectpointB1
                End If
            End If
        End If
        Return 1

    End Function

    ' Vector utilities
    Private Sub Substract(ByRef dest() As Double, ByVal v1() As Double, ByVal v2() As Double)
        Dim i As Integer

        For i = 0 To 2
            dest(i) = v1(i) - v2(i)
        Next
    End Sub

    ''' <summary>
    ''' dest must not be the same array as v1 or v2, because later components read entries that were
    ''' already overwritten.
    ''' </summary>
    Private Sub Cross(ByRef dest() As Double, ByVal v1() As Double, ByVal v2() As Double)
        dest(0) = v1(1) * v2(2) - v1(2) * v2(1)
        dest(1) = v1(2) * v2(0) - v1(0) * v2(2)
        dest(2) = v1(0) * v2(1) - v1(1) * v2(0)
    End Sub

    Private Function Dot(ByVal v1() As Double, ByVal v2() As Double) As Double
        Return (v1(0) * v2(0) + v1(1) * v2(1) + v1(2) * v2(2))
    End Function

    Private Sub Add(ByRef dest() As Double, ByVal v1() As Double, ByVal v2() As Double)
        dest(0) = v1(0) + v2(0)
        dest(1) = v1(1) + v2(1)
        dest(2) = v1(2) + v2(2)
    End Sub

    Private Sub Mult(ByRef dest() As Double, ByVal v() As Double, ByVal factor As Double)
        Dim i As Integer

        For i = 0 To 2
            dest(i) = v(i) * factor
        Next
    End Sub

    ''' <summary>
    ''' smallest = 1 records that a and b were swapped.
    ''' </summary>
    Private Sub SORT2(ByRef a As Double, ByRef b As Double, ByRef smallest As Integer)
        ' sort so that a<=b

        If a > b Then
            Dim c As Double = a
            a = b
            b = c
            smallest = 1
        Else
            smallest = 0
        End If
    End Sub

    ''' <summary>
    ''' VTX0 is the vertex alone on its side of the plane. tmp = D0/(D0-D1) is the fraction along
    ''' VTX0-&gt;VTX1 where the signed distance reaches zero. Example: D0 = 2, D1 = -6 gives tmp =
    ''' 0.25. isect0 is that point's coordinate on the line, and isectpoint0 is the 3D point.
    ''' </summary>
    Private Sub isect2(ByVal VTX0() As Double, ByVal VTX1() As Double, ByVal VTX2() As Double, ByVal VV0 As Double, ByVal VV1 As Double, ByVal VV2 As Double, ByVal D0 As Double, ByVal D1 As Double, ByVal D2 As Double, ByRef isect0 As Double, ByRef isect1 As Double, ByRef isectpoint0() As Double, ByRef isectpoint1() As Double)
        Dim tmp As Double = D0 / (D0 - D1)
        Dim diff() As Double
        ReDim diff(2)

        isect0 = VV0 + (VV1 - VV0) * tmp

        Substract(diff, VTX1, VTX0)
        Mult(diff, diff, tmp)
        Add(isectpoint0, diff, VTX0)               ' isectpoint0 = diff + VTX0

        tmp = D0 / (D0 - D2)
        isect1 = VV0 + (VV2 - VV0) * tmp

        Substract(diff, VTX2, VTX0)
        Mult(diff, diff, tmp)
        Add(isectpoint1, VTX0, diff)               ' isectpoint1 = diff + VTX0

    End Sub

    ' partition 
    Private Function compute_intervals_isectline(ByVal VERT0() As Double, ByVal VERT1() As Double, ByVal VERT2() As Double, ByVal VV0 As Double, ByVal VV1 As Double, _
                    ByVal VV2 As Double, ByVal D0 As Double, ByVal D1 As Double, ByVal D2 As Double, ByVal D0D1 As Double, _
                    ByVal D0D2 As Double, ByRef isect0 As Double, ByRef isect1 As Double, ByRef isectpoint0() As Double, ByRef isectpoint1() As Double) As Integer

        ' Each branch puts the vertex that is alone on its side of the plane first. The last
        ' branches cover vertices lying on the plane. Returns 1 only when all three distances are
        ' zero.
        If D0D1 > 0.0 Then
            ' here we know that D0D2 <= 0.0
            ' that is D0, D1 are on same side of plane, D2 is on other or on the plane
            isect2(VERT2, VERT0, VERT1, VV2, VV0, VV1, D2, D0, D1, isect0, isect1, isectpoint0, isectpoint1)

        ElseIf D0D2 > 0.0 Then
            ' here we know that D0D1 <= 0.0
            isect2(VERT1, VERT0, VERT2, VV1, VV0, VV2, D1, D0, D2, isect0, isect1, isectpoint0, isectpoint1)

        ElseIf D1 * D2 > 0.0 Or D0 <> 0.0 Then
            ' here we know that D0D1 <= 0.0 or that D0 <> 0.0
            isect2(VERT0, VERT1, VERT2, VV0, VV1, VV2, D0, D1, D2, isect0, isect1, isectpoint0, isectpoint1)

        ElseIf D1 <> 0.0 Then
            isect2(VERT1, VERT0, VERT2, VV1, VV0, VV2, D1, D0, D2, isect0, isect1, isectpoint0, isectpoint1)

        ElseIf D2 <> 0.0 Then
            isect2(VERT2, VERT0, VERT1, VV2, VV0, VV1, D2, D0, D1, isect0, isect1, isectpoint0, isectpoint1)

        Else
            ' triangles are coplanar
            Return 1
        End If

        Return 0

    End Function

    ' coplanar tests
    Private Function coplanar_tri_tri(ByVal N() As Double, ByVal V0() As Double, ByVal V1() As Double, ByVal V2() As Double, ByVal U0() As Double, ByVal U1() As Double, ByVal U2() As Double) As Integer
        Dim A() As Double = New Double() {0, 0, 0}
        ' projection of the triangles in 3D onto 2D such that the area of
        ' the projection is maximized.
        Dim i0 As Short
        Dim i1 As Short
        Dim V0_1() As Double = New Double() {0, 0, 0}
        Dim V1_1() As Double = New Double() {0, 0, 0}
        ' first project onto an axis-aligned plane, that maximizes the area
        ' of the triangles, compute indices: i0,i1
        A(0) = System.Math.Abs(N(0))
        A(1) = System.Math.Abs(N(1))
        A(2) = System.Math.Abs(N(2))
        If (A(0) > A(1)) Then
            If (A(0) > A(2)) Then
                'A[0] is greatest
                i0 = 1
                i1 = 2
            Else
                i0 = 0
                i1 = 1  'A[2] is greatest
            End If
        ElseIf (A(2) > A(1)) Then
            i0 = 0
            i1 = 1 'A[2] is greatest
        Else
            i0 = 0
            i1 = 2  'A[1] is greatest
        End If

        ' test all edges of triangle 1 against the edges of triangle 2
        Dim Ax, Ay As Double
        Dim Bx, By As Double
        Dim Cx, Cy As Double
        Dim e, d, f As Double

        Dim index As Integer = 0
        Dim Dsmall() As Double = New Double() {0, 0, 0}
        Dim Esmall() As Double = New Double() {0, 0, 0}
        Dim Fsmall() As Double = New Double() {0, 0, 0}
        Dim VT() As Double
        Dim d1small() As Double
        Dim d2small() As Double
        Dim iverts As Integer
        ' Each edge of V is tested against each edge of U as 2D segments.
        For index = 0 To 2
            Select Case index
                Case 0
                    V0_1 = V0 : V1_1 = V1 : Fsmall = U0 : Dsmall = U1 : Esmall = U2
                Case 1
                    V0_1 = V1 : V1_1 = V2 : Fsmall = U0 : Dsmall = U1 : Esmall = U2
                Case 2
                    V0_1 = V2 : V1_1 = V0 : Fsmall = U0 : Dsmall = U1 : Esmall = U2
            End Select
            Ax = V1_1(i0) - V0_1(i0)
            Ay = V1_1(i1) - V0_1(i1)
            VT = New Double() {0, 0, 0}
            d1small = New Double() {0, 0, 0}
            d2small = New Double() {0, 0, 0}
            ' test edges of U against edge V0-V1
            For iverts = 0 To 2
                Select Case iverts
                    Case 0 : VT = V0_1 : d1small = U0 : d2small = U1
                    Case 1 : VT = V0_1 : d1small = U1 : d2small = U2
                    Case 2 : VT = V0_1 : d1small = U2 : d2small = U0
                End Select
                ' T1 INTERSECTS T2
                Bx = d1small(i0) - d2small(i0)
                By = d1small(i1) - d2small(i1)
                Cx = VT(i0) - d1small(i0)
                Cy = VT(i1) - d1small(i1)
                ' f is the cross product of the two edge directions. d/f and e/f are the positions
                ' along each edge. Both lying in [0,1] means the segments meet, and the sign split
                ' avoids dividing. Parallel edges give f = 0 and never count.
                f = Ay * Bx - Ax * By
                d = By * Cx - Bx * Cy
                If ((f > 0 And d >= 0 And d <= f) Or (f < 0 And d <= 0 And d >= f)) Then
                    e = Ax * Cy - Ay * Cx
                    If (f > 0) Then
                        If (e >= 0 And e <= f) Then Return 1
                    Else
                        If (e <= 0 And e >= f) Then Return 1
                    End If
                End If

            Next
        Next

        ' finally, test if tri1 is totally contained in tri2 or vice versa 
        ' ================================================================================
        ' if one triangle contains the other, a vertex of the smaller triangle
        ' is inside the larger triangle

        Dim Ax1 As Double, Ay1 As Double
        Dim point As Double, testpoint2 As Double, x2 As Double, y2 As Double

        ' is V0 inside of U0, U1, U2 or U0 inside of V0, V1, V2?
        For index = 0 To 1
            ' triangle#
            Select Case index
                Case 0
                    V0_1 = V0 : Fsmall = U0 : Dsmall = U1 : Esmall = U2
                Case 1
                    V0_1 = U0 : Fsmall = V0 : Dsmall = V1 : Esmall = V2
            End Select

            Ax1 = Dsmall(i1) - Fsmall(i1)
            Ay1 = -(Dsmall(i0) - Fsmall(i0))
            point = -Ax1 * Fsmall(i0) - Ay1 * Fsmall(i1)
            testpoint2 = Ax1 * V0_1(i0) + Ay1 * V0_1(i1) + point

            Ax1 = Esmall(i1) - Dsmall(i1)
            Ay1 = -(Esmall(i0) - Dsmall(i0))
            point = -Ax1 * Dsmall(i0) - Ay1 * Dsmall(i1)
            x2 = Ax1 * V0_1(i0) + Ay1 * V0_1(i1) + point

            Ax1 = Fsmall(i1) - Esmall(i1)
            Ay1 = -(Fsmall(i0) - Esmall(i0))
            point = -Ax1 * Esmall(i0) - Ay1 * Esmall(i1)
            y2 = Ax1 * V0_1(i0) + Ay1 * V0_1(i1) + point

            ' A vertex counts as inside only when all three edge-line values have the same strict
            ' sign. A vertex on an edge gives 0 here.
            If ((testpoint2 * x2 > 0) AndAlso (testpoint2 * y2 > 0)) Then
                Return 1
            End If

        Next

        Return 0
    End Function

#End Region

End Module
