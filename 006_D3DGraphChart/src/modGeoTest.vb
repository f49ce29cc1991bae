' Geometry routines for testing and cutting one triangle mesh against another, plus the vector and
' array helpers they share. PointMeshTest classifies a point against a mesh by counting distinct
' hits along fixed rays. CheckInOutFaces drives the cut on index and vertex arrays such as
' ReadMeshBuffer produces: Checkintersections, CheckSplit and SplitFaces repeat until every face's
' intersection pool is simple, then each vertex gets a status, SegmentFaces cuts faces at the
' pooled points and CheckFaces sorts faces into in and out lists. Intersection pools are
' Collections of alternating tag and position items, and index, vertex and status arrays must stay
' parallel as they grow through AppendArray. Most tolerance tests share EPSILON, and mD3DDev must
' be assigned before a failed intersection can be drawn.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Module modGeoTest

    ''' <summary>
    ''' Eight fixed, unnormalized probe directions: the six axis directions plus (1,1,0) and
    ''' (-1,0,-1). PointMeshTest casts one ray along each in this order and can stop at the first
    ''' ray that settles the answer, so the order affects which ray decides.
    ''' </summary>
    Dim CastRays() As Vector3 = New Vector3() {New Vector3(1, 0, 0), New Vector3(0, 1, 0), New Vector3(0, 0, 1), New Vector3(-1, 0, 0), New Vector3(0, -1, 0), New Vector3(0, 0, -1), New Vector3(1, 1, 0), New Vector3(-1, 0, -1)}

    ''' <summary>
    ''' Graphics engine used only by Showintersection to draw a failing triangle pair; nothing in
    ''' this module assigns it, so callers must set it before Checkintersections can reach its
    ''' failure path.
    ''' </summary>
    Public mD3DDev As c3DGraphicEngine

    ''' <summary>
    ''' Absolute tolerance used for distances, area sums and dot products alike, so the same value
    ''' stands for a different physical size depending on the scale of the model coordinates.
    ''' </summary>
    Private Const EPSILON As Double = 0.00001 '//root of float

    ''' <summary>
    ''' Copies a mesh's buffers into arrays: the vertex buffer is read as NumberVertices consecutive
    ''' PositionNormalColored records and the index buffer as NumberFaces*3 16-bit indices, so the
    ''' mesh must use exactly that vertex layout and 16-bit indices or the reads fall out of step.
    ''' Both output arrays are reallocated, discarding whatever they held.
    ''' </summary>
    Sub ReadMeshBuffer(ByRef SrcMesh As Mesh, ByRef ibdata() As Short, ByRef vbdata() As CustomVertex.PositionNormalColored)
        Dim Stream As Microsoft.DirectX.GraphicsStream
        ' The vertex buffer is unlocked before the index buffer is locked, so only one lock is
        ' held at a time.
        Stream = SrcMesh.VertexBuffer.Lock(0, 0, 0)
        ReDim vbdata(0 To SrcMesh.NumberVertices - 1)

        Dim i As Integer
        For i = 0 To UBound(vbdata)
            vbdata(i) = CType(Stream.Read(GetType(CustomVertex.PositionNormalColored)), CustomVertex.PositionNormalColored)
        Next

        SrcMesh.VertexBuffer.Unlock()
        Stream.Dispose()

        Stream = SrcMesh.IndexBuffer.Lock(0, 0, LockFlags.None)
        ' Three indices per face; a mesh with no faces gives an empty array and the loop below
        ' does not run.
        ReDim ibdata(0 To SrcMesh.NumberFaces * 3 - 1)
        For i = 0 To UBound(ibdata)
            ibdata(i) = CShort(Stream.Read(GetType(Short)))
        Next
        SrcMesh.IndexBuffer.Unlock()
        Stream.Dispose()

    End Sub

    Function VectorToArray(ByVal vec As Vector3) As Double()
        Dim r(0 To 2) As Double
        r(0) = vec.X
        r(1) = vec.Y
        r(2) = vec.Z
        Return r
    End Function
    ''' <summary>
    ''' Reads only elements 0 to 2, so the input needs at least three, and narrows each Double to
    ''' Single with CSng; VectorToArray above is the widening direction.
    ''' </summary>
    Function ArrayToVector(ByVal v() As Double) As Vector3
        Dim r As New Vector3(CSng(v(0)), CSng(v(1)), CSng(v(2)))
        Return r
    End Function

    '        return 1
    '0------inside
    '       return -1
    '-------outside------------

    Public Function PointMeshTest(ByVal Pnt As Vector3, ByVal tMesh As Microsoft.DirectX.Direct3D.Mesh) As Integer

        ' By the code: 0 when some ray's nearest hit lies within EPSILON of Pnt, 1 as soon as any
        ' ray counts an even number of distinct hits, otherwise 1 if at most one ray hit anything
        ' and -1 if two or more rays hit and each saw an odd count. Example: if the first ray sees
        ' distinct hits at distances 2 and 5, the count 2 is even and 1 is returned without
        ' casting the other seven rays.
        Dim HitNum(0 To CastRays.Length - 1) As Short
        Dim allhits() As Microsoft.DirectX.Direct3D.IntersectInformation = Nothing
        Dim issec As Boolean
        Dim RayHitNum As Short = 0
        Dim i As Integer
        Dim NearestDistance As Double

        For i = 0 To CastRays.Length - 1
            ' Mesh.Intersect fills allhits with every crossing along the ray, measured in the
            ' mesh's own coordinates, so Pnt must already be in that space; the other overload
            ' transforms it first.
            issec = tMesh.Intersect(Pnt, CastRays(i), allhits)
            If issec Then
                HitNum(i) = CountHitNum(allhits, NearestDistance)
                RayHitNum += 1
                ' Checked before parity, so a ray that reports a surface hit returns 0 even when
                ' its count is even.
                If NearestDistance < EPSILON Then
                    Return 0
                End If
                If (HitNum(i) Mod 2) = 0 Then
                    Return 1
                End If
            End If
        Next
        ' Reached only when every ray that hit saw an odd count; a single such ray still gives 1,
        ' two or more give -1.
        If RayHitNum = 0 OrElse RayHitNum = 1 Then
            Return 1
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Same ray-parity test, but Pnt is first mapped into the mesh's space with TransMatrix. The
    ''' fallback differs: only zero hitting rays give 1, so one ray with an odd count is already
    ''' enough for -1.
    ''' </summary>
    Public Function PointMeshTest(ByVal Pnt As Vector3, ByVal TransMatrix As Matrix, ByVal tMesh As Microsoft.DirectX.Direct3D.Mesh) As Integer
        Dim HitNum(0 To CastRays.Length - 1) As Short
        Pnt = Vector3.TransformCoordinate(Pnt, TransMatrix)

        Dim allhits() As Microsoft.DirectX.Direct3D.IntersectInformation = Nothing
        Dim issec As Boolean
        Dim RayHitNum As Short = 0
        Dim i As Integer
        Dim NearestDistance As Double
        For i = 0 To CastRays.Length - 1
            issec = tMesh.Intersect(Pnt, CastRays(i), allhits)
            If issec Then
                RayHitNum += 1
                HitNum(i) = CountHitNum(allhits, NearestDistance)
                If NearestDistance < EPSILON Then
                    Return 0
                End If
                If (HitNum(i) Mod 2) = 0 Then
                    Return 1
                End If
            End If
        Next
        If RayHitNum = 0 Then
            Return 1
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Counts hits with distinct distances, so a ray crossing an edge or vertex shared by several
    ''' triangles counts once, and returns the smallest distance through NearestDistance. A hit
    ''' counts only if no later hit lies within EPSILON of it, so of each group of equal distances
    ''' only the last is counted. Example: distances 2.0, 2.0, 5.0 give r = 2 and NearestDistance
    ''' 2.0. Both callers call it only after Intersect reported a hit.
    ''' </summary>
    Private Function CountHitNum(ByVal allhits() As Microsoft.DirectX.Direct3D.IntersectInformation, ByRef NearestDistance As Double) As Short
        Dim CntCursor, CntCross As Integer
        Dim d1, d2 As Double
        Dim r As Short = 0
        Dim DistBefore As Boolean
        'For the case that two hits have the same distance but the same vertex
        NearestDistance = allhits(0).Dist
        For CntCursor = 0 To allhits.Length - 1
            d1 = allhits(CntCursor).Dist
            If d1 < NearestDistance Then
                NearestDistance = d1
            End If
            DistBefore = False
            For CntCross = CntCursor + 1 To allhits.Length - 1
                d2 = allhits(CntCross).Dist
                If System.Math.Abs(d1 - d2) < EPSILON Then
                    DistBefore = True
                    ' Setting the counter past the end stops the inner loop at the first match;
                    ' one matching later hit is enough to skip this one.
                    CntCross = allhits.Length
                End If
            Next
            If Not DistBefore Then
                r += 1
            End If
        Next

        Return r
    End Function

#Region "Mesh Segmentation"


    ''' <summary>
    ''' Cuts mesh A along its intersection with mesh B and sorts A's faces into ibAinB and ibAoutB.
    ''' iba is replaced and vba grows during the process, so the caller's arrays change. A's
    ''' vertices are mapped into B's space with TransAtoB, B's vertices are used as given, and found
    ''' points come back through TransBtoA. Returns False without filling the output lists when an
    ''' intersection point falls off A's face, otherwise True.
    ''' </summary>
    Private Function CheckInOutFaces(ByRef ibAinB() As Short, ByRef ibAoutB() As Short, ByRef iba() As Short, ByRef vba() As CustomVertex.PositionNormalColored, ByVal TransAtoB As Matrix, ByRef ibb() As Short, ByRef vbb() As CustomVertex.PositionNormalColored, ByVal TransBtoA As Matrix, ByVal MeshB As Mesh) As Boolean

        Dim Analysisdone As Boolean
        ' One pool and one flag per face of A; the face count is iba.Length / 3, so iba must hold
        ' whole triangles.
        Dim IsectPool(0 To CInt((iba.Length / 3) - 1)) As Collection
        Dim NeedCheck(0 To CInt((iba.Length / 3) - 1)) As Boolean
        Dim NeedSplit() As Boolean
        '*********************
        Dim i As Integer
        ' Every face starts flagged so the first pass tests all of A against B.
        For i = 0 To UBound(NeedCheck)
            NeedCheck(i) = True
        Next
        Analysisdone = False
        '*************************
        'Mesh segmentation
        '*************************
        While Analysisdone = False
            ' Each pass re-tests only flagged faces, which after a split are exactly the four
            ' children of every split face; unsplit faces keep their pools.
            If Checkintersections(NeedCheck, iba, vba, TransAtoB, IsectPool, ibb, vbb, TransBtoA) = -1 Then
                Return False
            End If

            ' Resized every pass because SplitFaces changes the face count, each split face
            ' becoming four.
            ReDim NeedSplit(0 To UBound(NeedCheck))
            If CheckSplit(IsectPool, NeedSplit, NeedCheck) Then
                ' This subdivision adds vertices without statuses; statuses for all vertices, old
                ' and new, are computed only once the loop ends.
                SplitFaces(NeedSplit, NeedCheck, iba, vba, IsectPool)
            Else
                Analysisdone = True
            End If
        End While


        '***************************
        'Faces classification
        '***************************
        Dim vaStatus(0 To vba.Length - 1) As Short
        For i = 0 To UBound(vaStatus)
            ' The transforming overload gives 0 on B's surface, 1 when a ray sees an even hit
            ' count and -1 otherwise; SegmentFaces later appends status 0 for every cut point it
            ' adds.
            vaStatus(i) = CShort(PointMeshTest(vba(i).Position, TransAtoB, MeshB))
        Next
        ' Needs the final pools and statuses from above, and must run before CheckFaces because it
        ' replaces iba with the cut faces that CheckFaces sorts.
        SegmentFaces(iba, vba, IsectPool, vaStatus)

        Dim ibOn() As Short = Nothing
        ' ibOn stays empty here because both optional flags default to True, sending faces with
        ' on-surface vertices to the in or out list.
        CheckFaces(iba, vaStatus, ibAinB, ibAoutB, ibOn)

        Return True
    End Function
    ''' <summary>
    ''' Sorts each triangle of ib by its three vertex statuses, counted by CheckVertStatus (positive
    ''' as out, negative as in, zero as on), and appends the face's three indices to ibIn, ibOut or
    ''' ibOn. The outputs are appended to, not cleared, and may start as Nothing. Example: statuses
    ''' (0, -1, -1) count one on and two in, so the face goes to ibIn when OIIin is True and to ibOn
    ''' otherwise.
    ''' </summary>
    Public Sub CheckFaces(ByRef ib() As Short, ByRef vbstatus() As Short, ByRef ibIn() As Short, ByRef ibOut() As Short, ByRef ibOn() As Short, Optional ByVal OIIin As Boolean = True, Optional ByVal OOOout As Boolean = True)


        Dim incnt, oncnt, outcnt As Integer

        Dim VertStatus(0 To 2) As Short
        Dim iFace, i As Integer
        For iFace = 0 To CInt((ib.Length / 3) - 1)
            For i = 0 To 2
                VertStatus(i) = vbstatus(ib(iFace * 3 + i))
            Next
            CheckVertStatus(VertStatus, incnt, outcnt, oncnt)
            If outcnt = 3 Then
                AppendArray(ibOut, ib, iFace * 3, 3)
            ElseIf incnt = 3 Then
                AppendArray(ibIn, ib, iFace * 3, 3)
            ElseIf oncnt > 0 And incnt = 3 - oncnt Then
                If OIIin Then
                    AppendArray(ibIn, ib, iFace * 3, 3)
                Else
                    AppendArray(ibOn, ib, iFace * 3, 3)
                End If
            ElseIf oncnt > 0 And outcnt = 3 - oncnt Then
                If OOOout Then
                    AppendArray(ibOut, ib, iFace * 3, 3)
                Else
                    AppendArray(ibOn, ib, iFace * 3, 3)
                End If
            ElseIf oncnt <> 3 Then
                If outcnt = 0 Then
                    AppendArray(ibIn, ib, iFace * 3, 3)
                Else
                    AppendArray(ibOut, ib, iFace * 3, 3)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For every flagged face of A, starts a fresh pool, maps its corners into B's space and
    ''' intersects it with each triangle of B through
    ''' modTriTriIntersection.TriangleTriangleIntersection. Each returned point is tagged relative
    ''' to A's face and stored in A's space through AddIsect. Returns -1 at the first point lying
    ''' off A's face, after drawing the pair, and 0 otherwise; faces tested before a failure keep
    ''' what they gathered.
    ''' </summary>
    Private Function Checkintersections(ByRef NeedCheck() As Boolean, ByRef ibA() As Short, ByRef vbA() As CustomVertex.PositionNormalColored, ByVal MAtoB As Matrix, ByRef IsectPool() As Collection, ByRef ibB() As Short, ByRef vbB() As CustomVertex.PositionNormalColored, ByVal MBtoA As Matrix) As Integer
        Dim isect As Boolean
        Dim coplanar As Boolean

        Dim vaA(0 To 2) As Vector3
        Dim vaB(0 To 2) As Vector3
        Dim vTriB(0 To 2) As Vector3
        Dim uA(0 To 2) As Double
        Dim uB(0 To 2) As Double
        Dim Intersectionpnt() As Vector3 = Nothing
        For i As Integer = 0 To UBound(NeedCheck)
            If NeedCheck(i) Then
                ' Replacing the pool discards earlier points; a flagged face is either new from
                ' the first pass or a child from SplitFaces, whose parent pool no longer applies.
                IsectPool(i) = New Collection

                For j As Integer = 0 To 2
                    vaA(j) = vbA(ibA(i * 3 + j)).Position
                    ' Only A's corners are transformed; B's triangle is read as stored, so every
                    ' test in this loop runs in B's coordinates.
                    vaB(j) = Vector3.TransformCoordinate(vaA(j), MAtoB)
                Next

                Dim iVBa As Integer
                Dim snewvb As Short
                ' ibB.Length / 3 is a Double division converted to the Integer loop bound, so ibB
                ' must hold whole triangles.
                For iVBa = 0 To ibB.Length / 3 - 1
                    vTriB(0) = vbB(ibB(iVBa * 3)).Position
                    vTriB(1) = vbB(ibB(iVBa * 3 + 1)).Position
                    vTriB(2) = vbB(ibB(iVBa * 3 + 2)).Position
                    isect = modTriTriIntersection.TriangleTriangleIntersection(vaB, vTriB, coplanar, Intersectionpnt)
                    If isect = True Then
                        For m As Integer = 0 To UBound(Intersectionpnt)
                            ' Tags: -1, -2, -3 for a point matching corner 0, 1, 2; 1, 2, 3 for a
                            ' point on edge 0-1, 1-2, 2-0; 0 for a point inside the face; -100
                            ' marks a point off the face and is never stored.
                            snewvb = 0
                            For ie As Integer = 0 To 2
                                ' Corners are tested before edges because a corner also lies on
                                ' two edges; this order gives it a corner tag. Setting ie to 3
                                ' ends the loop at the first match.
                                If PointPointTest(Intersectionpnt(m), vaB(ie)) Then
                                    snewvb = -(ie + 1)
                                    ie = 3
                                End If
                            Next
                            If snewvb = 0 Then
                                For ive As Integer = 0 To 2
                                    ' Edge ive runs from corner ive to corner (ive + 1) Mod 3, so
                                    ' tag 3 is the closing edge from corner 2 back to corner 0.
                                    If PointLineTest(Intersectionpnt(m), vaB(ive), vaB((ive + 1) Mod 3)) Then
                                        snewvb = ive + 1
                                        ive = 3
                                    End If
                                Next
                            End If
                            If snewvb = 0 Then
                                ' A point on no corner or edge must still pass the area test to be
                                ' tagged 0.
                                If Not PointTriangleTest(Intersectionpnt(m), vaB(0), vaB(1), vaB(2)) Then
                                    snewvb = -100
                                End If
                            End If
                            If snewvb <> -100 Then
                                ' Pools keep positions in A's coordinates so SegmentFaces can add
                                ' them straight to vba.
                                Dim tempPnt As Vector3 = Vector3.TransformCoordinate(Intersectionpnt(m), MBtoA)
                                AddIsect(IsectPool(i), snewvb, tempPnt)

                            Else
                                ' The failing pair is drawn with the first two returned points,
                                ' then the whole check is abandoned.
                                Showintersection(vaB(0), vaB(1), vaB(2), vTriB(0), vTriB(1), vTriB(2), Intersectionpnt(0), Intersectionpnt(1))
                                Return -1
                            End If

                        Next
                    End If
                Next
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Sets both flags of each face to the opposite of its subdivision criterion and returns True
    ''' if any face fails it. Faces that pass are cleared in NeedCheck so the next pass skips them;
    ''' an empty pool always passes.
    ''' </summary>
    Private Function CheckSplit(ByRef isectPool() As Collection, ByRef NeedSplit() As Boolean, ByRef NeedCheck() As Boolean) As Boolean

        Dim i As Integer
        Dim NeedDoSplit As Boolean
        NeedDoSplit = False

        For i = 0 To UBound(isectPool)
            If CheckSubdivisionCriterion(isectPool(i)) Then
                NeedSplit(i) = False
                NeedCheck(i) = False
            Else
                NeedSplit(i) = True
                NeedCheck(i) = True
                NeedDoSplit = True
            End If
        Next
        Return NeedDoSplit
    End Function

    ''' <summary>
    ''' Appends a tag and a position as two consecutive items, keeping tags at odd and positions at
    ''' even 1-based indices. A position within EPSILON of one already stored is dropped, so the
    ''' first tag recorded for a point wins. Example: a pool holding (1, P) that receives (-2, P')
    ''' with P' within EPSILON of P is left unchanged.
    ''' </summary>
    Private Sub AddIsect(ByRef isectPool As Collection, ByVal vtype As Short, ByVal Pos As Vector3)
        Dim i As Integer
        Dim tempVect3 As Vector3
        For i = 2 To isectPool.Count Step 2
            tempVect3 = isectPool.Item(i)
            If PointPointTest(tempVect3, Pos) Then
                Exit Sub
            End If
        Next
        isectPool.Add(vtype)
        isectPool.Add(Pos)
    End Sub

    ''' <summary>
    ''' Rebuilds the face list: each face marked in NeedSplit becomes the four triangles from
    ''' SplitTriangle, each flagged for checking with an empty pool, and every other face is copied
    ''' with its flag cleared and its pool kept. The arrays are built fresh and swapped in at the
    ''' end so face i of iba, NeedCheck and isectPool stay aligned. Example: three faces with only
    ''' face 1 marked give six faces: face 0, four children, face 2.
    ''' </summary>
    Private Sub SplitFaces(ByRef NeedSplit() As Boolean, ByRef NeedCheck() As Boolean, ByRef iba() As Short, ByRef vba() As CustomVertex.PositionNormalColored, ByRef isectPool() As Collection)

        Dim v1, v2, v3, i, m As Integer
        Dim newiba(), tempib() As Short
        Dim NewshouldCheck() As Boolean
        Dim newisectpool() As Collection
        For i = 0 To UBound(NeedSplit)
            If NeedSplit(i) = True Then
                v1 = iba(i * 3)
                v2 = iba(i * 3 + 1)
                v3 = iba(i * 3 + 2)
                SplitTriangle(v1, v2, v3, tempib, vba)
                AppendArray(newiba, tempib)
                Dim tempNCAll(0 To 3) As Boolean
                Dim tempColAll(0 To 3) As Collection
                For m = 0 To 3
                    tempNCAll(m) = True
                    tempColAll(m) = New Collection
                Next
                AppendArray(NewshouldCheck, tempNCAll)
                AppendArray(newisectpool, tempColAll)
            Else
                AppendArray(newiba, iba, i * 3, 3)
                AppendArray(NewshouldCheck, False)
                AppendArray(newisectpool, isectPool, i, 1)
            End If
        Next
        ' Assigning through the ByRef parameters replaces the caller's arrays; vba has already
        ' grown inside SplitTriangle.
        iba = newiba
        NeedCheck = NewshouldCheck
        isectPool = newisectpool

    End Sub

    ''' <summary>
    ''' Same rebuild as the overload above, but SplitTriangle also writes a PointMeshTest status for
    ''' each midpoint into vbastatus, resizing it to vba's new length, so statuses stay indexed like
    ''' vertices only if vbastatus had vba's length on entry.
    ''' </summary>
    Private Sub SplitFaces(ByRef NeedSplit() As Boolean, ByRef NeedCheck() As Boolean, ByRef iba() As Short, ByRef vba() As CustomVertex.PositionNormalColored, ByRef vbastatus() As Short, ByRef isectPool() As Collection, ByVal MatrixAtoB As Matrix, ByVal MeshB As Mesh)

        Dim v1, v2, v3, i, m As Integer
        Dim newiba(), tempib() As Short
        Dim NewshouldCheck() As Boolean
        Dim newisectpool() As Collection
        For i = 0 To UBound(NeedSplit)
            If NeedSplit(i) = True Then
                v1 = iba(i * 3)
                v2 = iba(i * 3 + 1)
                v3 = iba(i * 3 + 2)
                SplitTriangle(v1, v2, v3, tempib, vba, vbastatus, MatrixAtoB, MeshB)
                AppendArray(newiba, tempib)
                Dim tempNCAll(0 To 3) As Boolean
                Dim tempColAll(0 To 3) As Collection
                For m = 0 To 3
                    tempNCAll(m) = True
                    tempColAll(m) = New Collection
                Next
                AppendArray(NewshouldCheck, tempNCAll)
                AppendArray(newisectpool, tempColAll)
            Else
                AppendArray(newiba, iba, i * 3, 3)
                AppendArray(NewshouldCheck, False)
                AppendArray(newisectpool, isectPool, i, 1)
            End If
        Next
        iba = newiba
        NeedCheck = NewshouldCheck
        isectPool = newisectpool

    End Sub

    ''' <summary>
    ''' Cuts each face at the points in its pool and replaces iba with the result; faces with a
    ''' missing or empty pool are copied unchanged. Each added vertex copies vba(0), taking its
    ''' normal and color with a new position, so vba must be non-empty, and gets status 0 so vba and
    ''' vaStatus stay parallel. Pools must already satisfy CheckSubdivisionCriterion, since each
    ''' edge lookup takes only the first point tagged for that edge.
    ''' </summary>
    Private Sub SegmentFaces(ByRef iba() As Short, ByRef vba() As CustomVertex.PositionNormalColored, ByRef isectPool() As Collection, ByRef vaStatus() As Short)

        Dim TempVB As CustomVertex.PositionNormalColored = vba(0)
        Dim newiba() As Short = Nothing
        Dim Edgeid As Integer
        Dim tempVector3 As Vector3
        Dim newVbid As Integer
        Dim newSegIba() As Integer
        Dim i, ip, ic, ie, inseg As Integer
        Dim idxNINseg As Integer

        For i = 0 To CInt(iba.Length / 3 - 1)
            If isectPool(i) IsNot Nothing Then
                If isectPool(i).Count > 0 Then
                    ' ClassifySegment picks the pattern: 1 or 2 for one interior point, 3 for
                    ' corner points only, 4 to 6 for one to three edge points.
                    Select Case ClassifySegment(isectPool(i))
                        Case 1, 2
                            ' Cases 1 and 2 fan the face around the interior point: the loop below
                            ' walks corner 0, edge-1 point, corner 1, edge-2 point, corner 2,
                            ' edge-3 point, skipping absent edge points, and each consecutive pair
                            ' forms a triangle with the new vertex.
                            inseg = GetInsidePntID(isectPool(i))
                            If inseg = -1 Then Throw New Exception("invalid inside pnt id")
                            tempVector3 = isectPool(i).Item(inseg)
                            TempVB.Position = tempVector3
                            newVbid = AppendArray(vba, TempVB)
                            AppendArray(vaStatus, CShort(0))
                            ip = 0
                            For ie = 0 To 2

                                ' ReDim Preserve to index ip both grows the list and, at ip = 0,
                                ' trims whatever an earlier face left in newSegIba.
                                ReDim Preserve newSegIba(ip)
                                newSegIba(ip) = iba(i * 3 + ie)

                                ip += 1

                                'get edge pnt
                                Edgeid = GetEdgePntID(isectPool(i), ie + 1)
                                ' GetEdgePntID returns -1 when the edge has no point; a found item
                                ' index is at least 2.
                                If Edgeid > 0 Then
                                    tempVector3 = isectPool(i).Item(Edgeid)
                                    TempVB.Position = tempVector3
                                    ReDim Preserve newSegIba(ip)
                                    newSegIba(ip) = AppendArray(vba, TempVB)
                                    AppendArray(vaStatus, CShort(0))
                                    ip += 1
                                End If
                            Next

                            ' Closing the loop with corner 0 makes the last pair form the final
                            ' triangle.
                            ReDim Preserve newSegIba(ip)
                            newSegIba(ip) = iba(i * 3)

                            ' A loop of n entries gives n - 1 triangles. Example: no edge points
                            ' gives corners 0, 1, 2, 0 and three triangles; one point e on edge 1
                            ' gives 0, e, 1, 2, 0 and four.
                            Dim newSegFaces((newSegIba.Length - 1) * 3 - 1) As Short
                            For ic = 0 To newSegIba.Length - 2
                                '//face TempVB(newvbid)(congave all face out of the orignal face)
                                newSegFaces(ic * 3) = CShort(newSegIba(ic))
                                newSegFaces(ic * 3 + 1) = CShort(newSegIba(ic + 1))
                                newSegFaces(ic * 3 + 2) = CShort(newVbid)
                            Next
                            AppendArray(newiba, newSegFaces)
                        Case 3
                            ' Only corner-matching points: the face already meets B along its own
                            ' corners and is kept whole.
                            AppendArray(newiba, iba, i * 3, 3)
                        Case 4
                            ' Finds the edge holding the single point; setting iie to 4 stops at
                            ' the first. If none is found, Edgeid keeps the -1 from the last
                            ' lookup and the check below throws.
                            For iie As Integer = 1 To 3
                                Edgeid = GetEdgePntID(isectPool(i), iie)
                                If Edgeid > 0 Then
                                    idxNINseg = iie
                                    iie = 4
                                End If
                            Next
                            If Edgeid < 0 Then
                                Throw New Exception("invalid edgeid")
                            End If
                            tempVector3 = isectPool(i).Item(Edgeid)
                            TempVB.Position = tempVector3
                            newVbid = AppendArray(vba, TempVB)
                            AppendArray(vaStatus, CShort(0))
                            Dim newiba1(0 To 5) As Short
                            ' The face splits into two triangles sharing the new vertex p and the
                            ' corner opposite its edge. Example: a point on edge 1 (corners 0-1)
                            ' gives (0, p, 2) and (p, 1, 2).
                            Select Case idxNINseg
                                Case 1
                                    newiba1(0) = iba(i * 3)
                                    newiba1(1) = CShort(newVbid)
                                    newiba1(2) = iba(i * 3 + 2)
                                    newiba1(3) = CShort(newVbid)
                                    newiba1(4) = iba(i * 3 + 1)
                                    newiba1(5) = iba(i * 3 + 2)
                                Case 2
                                    newiba1(0) = iba(i * 3)
                                    newiba1(1) = iba(i * 3 + 1)
                                    newiba1(2) = CShort(newVbid)
                                    newiba1(3) = iba(i * 3)
                                    newiba1(4) = CShort(newVbid)
                                    newiba1(5) = iba(i * 3 + 2)
                                Case 3
                                    newiba1(0) = iba(i * 3)
                                    newiba1(1) = iba(i * 3 + 1)
                                    newiba1(2) = CShort(newVbid)
                                    newiba1(3) = iba(i * 3 + 1)
                                    newiba1(4) = iba(i * 3 + 2)
                                    newiba1(5) = CShort(newVbid)
                            End Select
                            AppendArray(newiba, newiba1)


                        Case 5
                            Dim newiba1(0 To 2) As Short
                            Dim opIdx As Integer = -1
                            ' newiba1(k) receives the new vertex for edge k + 1, or -1 for the one
                            ' edge without a point, whose number goes to opIdx.
                            For iie As Integer = 1 To 3
                                Edgeid = GetEdgePntID(isectPool(i), iie)
                                If Edgeid > 0 Then
                                    tempVector3 = isectPool(i).Item(Edgeid)
                                    TempVB.Position = tempVector3
                                    newiba1(iie - 1) = CShort(AppendArray(vba, TempVB))
                                    AppendArray(vaStatus, CShort(0))
                                Else
                                    opIdx = iie
                                    newiba1(iie - 1) = -1
                                End If
                            Next

                            Dim newiba2(0 To 8) As Short

                            ' Three triangles: the corner triangle on the side without a point and
                            ' a split of the remaining quadrilateral. Example: no point on edge 1,
                            ' p2 on edge 2 and p3 on edge 3 give (0, 1, p3), (1, p2, p3), (p2, 2,
                            ' p3).
                            Select Case opIdx
                                Case 1
                                    newiba2(0) = iba(i * 3)
                                    newiba2(1) = iba(i * 3 + 1)
                                    newiba2(2) = newiba1(2)

                                    newiba2(3) = iba(i * 3 + 1)
                                    newiba2(4) = newiba1(1)
                                    newiba2(5) = newiba1(2)

                                    newiba2(6) = newiba1(1)
                                    newiba2(7) = iba(i * 3 + 2)
                                    newiba2(8) = newiba1(2)

                                Case 2
                                    newiba2(0) = iba(i * 3)
                                    newiba2(1) = newiba1(0)
                                    newiba2(2) = newiba1(2)

                                    newiba2(3) = newiba1(0)
                                    newiba2(4) = iba(i * 3 + 2)
                                    newiba2(5) = newiba1(2)

                                    newiba2(6) = newiba1(0)
                                    newiba2(7) = iba(i * 3 + 1)
                                    newiba2(8) = iba(i * 3 + 2)

                                Case 3
                                    newiba2(0) = iba(i * 3)
                                    newiba2(1) = newiba1(0)
                                    newiba2(2) = iba(i * 3 + 2)

                                    newiba2(3) = newiba1(0)
                                    newiba2(4) = newiba1(1)
                                    newiba2(5) = iba(i * 3 + 2)

                                    newiba2(6) = newiba1(0)
                                    newiba2(7) = iba(i * 3 + 1)
                                    newiba2(8) = newiba1(1)
                            End Select
                            AppendArray(newiba, newiba2)


                        Case 6
                            Dim newiba1(0 To 2) As Short

                            For iie As Integer = 1 To 3
                                Edgeid = GetEdgePntID(isectPool(i), iie)
                                If Edgeid > 0 Then
                                    tempVector3 = isectPool(i).Item(Edgeid)
                                    TempVB.Position = tempVector3
                                    newiba1(iie - 1) = CShort(AppendArray(vba, TempVB))
                                    AppendArray(vaStatus, CShort(0))
                                Else
                                    ' ClassifySegment returns 6 for three edge points in total, so
                                    ' a missing edge here means two of them share one edge.
                                    Throw New Exception("Fail in face segmentation case 6")
                                End If
                            Next

                            ' Four triangles: one at each corner and the middle one joining the
                            ' three edge points, the same pattern SplitTriangle uses with
                            ' midpoints.
                            Dim newiba2(0 To 11) As Short

                            newiba2(0) = iba(i * 3)
                            newiba2(1) = newiba1(0)
                            newiba2(2) = newiba1(2)

                            newiba2(3) = newiba1(0)
                            newiba2(4) = newiba1(1)
                            newiba2(5) = newiba1(2)

                            newiba2(6) = newiba1(0)
                            newiba2(7) = iba(i * 3 + 1)
                            newiba2(8) = newiba1(1)

                            newiba2(9) = newiba1(1)
                            newiba2(10) = iba(i * 3 + 2)
                            newiba2(11) = newiba1(2)

                            AppendArray(newiba, newiba2)
                    End Select
                Else
                    AppendArray(newiba, iba, i * 3, 3)
                End If
            Else
                AppendArray(newiba, iba, i * 3, 3)
            End If


        Next

        ' iba is replaced here; vba and vaStatus were extended in place as vertices were added.
        iba = newiba

    End Sub

    ''' <summary>
    ''' Counts the pool's tags: tag 0 into OnVertexNum, tags -1 to -99 into InsideNum and positive
    ''' edge tags into NewPntNum. One tag-0 point gives 1 without edge points and 2 with them; no
    ''' tag-0 point gives 3, 4, 5 or 6 for zero to three edge points. Any other mix, such as two
    ''' tag-0 points, reaches the end without a Return and yields 0.
    ''' </summary>
    Function ClassifySegment(ByVal PntCollection As Collection) As Integer
        '//this function assume that the segment is triangulated
        Dim cnnum As Short
        Dim NewPntNum As Short
        Dim InsideNum As Short
        Dim OnVertexNum As Short
        OnVertexNum = 0
        NewPntNum = 0
        InsideNum = 0
        For i As Integer = 1 To PntCollection.Count Step 2

            cnnum = CShort(PntCollection.Item(i))
            If cnnum = 0 Then
                OnVertexNum += 1
            ElseIf cnnum < 0 And cnnum > -100 Then
                InsideNum += 1
            ElseIf cnnum > 0 Then
                NewPntNum += 1
            End If
        Next
        If OnVertexNum = 1 Then
            If NewPntNum = 0 Then
                Return 1
            ElseIf NewPntNum > 0 Then
                Return 2
            End If
        ElseIf OnVertexNum = 0 Then
            If NewPntNum = 0 Then
                Return 3
            ElseIf NewPntNum = 1 Then
                Return 4
            ElseIf NewPntNum = 2 Then
                Return 5
            ElseIf NewPntNum = 3 Then
                Return 6
            End If
        End If

    End Function

#End Region

#Region "Basic Geometry Operations"
    ''' <summary>
    ''' Area test: S sums the cross-product lengths from the centroid to each pair of corners, twice
    ''' the triangle's area, and s0 does the same from Pos; Pos passes when they differ by less than
    ''' EPSILON, which holds inside or on the triangle and fails outside it or off its plane.
    ''' Example: for (0,0,0), (1,0,0), (0,1,0), S = 1; Pos (0.25,0.25,0) gives s0 = 1 and True, Pos
    ''' (1,1,0) gives s0 = 3 and False.
    ''' </summary>
    Public Function PointTriangleTest(ByVal Pos As Vector3, ByVal V1 As Vector3, ByVal V2 As Vector3, ByVal V3 As Vector3) As Boolean

        Dim S1, S2, S3, S As Double
        Dim Cent As Vector3 = 0.333333333333333 * (V1 + V2 + V3)
        Dim v1v As Vector3 = V1 - Cent
        Dim v2v As Vector3 = V2 - Cent
        Dim v3v As Vector3 = V3 - Cent

        S1 = Vector3.Cross(v1v, v2v).Length()
        S2 = Vector3.Cross(v2v, v3v).Length()
        S3 = Vector3.Cross(v3v, v1v).Length()

        S = S1 + S2 + S3
        'determine position


        v1v = V1 - Pos
        v2v = V2 - Pos
        v3v = V3 - Pos

        S1 = Vector3.Cross(v1v, v2v).Length()
        S2 = Vector3.Cross(v2v, v3v).Length()
        S3 = Vector3.Cross(v3v, v1v).Length()
        Dim s0 As Double = S1 + S2 + S3
        ' The tolerance is absolute on an area sum, so it is relatively much tighter for large
        ' triangles than for small ones.
        If Math.Abs(s0 - S) < EPSILON Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' True when the pool is simple enough to triangulate: at most one tag-0 point and at most
    ''' one edge point on each edge. Vertex tags are ignored. Positive tags must be 1 to 3, since they
    ''' index vstatus.
    ''' </summary>
    Private Function CheckSubdivisionCriterion(ByRef isectCollection As Collection) As Boolean


        Dim vstatus(0 To 2) As Short
        Dim cnnum As Short
        Dim NewVertNum, OnVertNum As Short
        NewVertNum = 0
        OnVertNum = 0


        For i As Integer = 1 To isectCollection.Count Step 2
            cnnum = CShort(isectCollection.Item(i))
            If cnnum = 0 Then
                OnVertNum += 1
            ElseIf cnnum > 0 Then
                vstatus(cnnum - 1) += 1
                NewVertNum += 1
            End If

        Next


        ' Example: tags 1, 2, 2 give vstatus (1, 2, 0), so edge 2 holds two points and the face is
        ' sent for splitting; tags 0 and 3 pass.
        If OnVertNum > 1 Or vstatus(0) > 1 Or vstatus(1) > 1 Or vstatus(2) > 1 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns the 1-based item index of the position paired with the first tag-0 entry, or -1 if
    ''' there is none.
    ''' </summary>
    Function GetInsidePntID(ByVal isectCollection As Collection) As Integer
        Dim getinside As Short
        For i As Integer = 1 To isectCollection.Count Step 2
            getinside = CShort(isectCollection.Item(i))
            If getinside = 0 Then
                Return i + 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same lookup for a given tag; any Short tag matches, though SegmentFaces passes only edge
    ''' tags 1 to 3.
    ''' </summary>
    Public Function GetEdgePntID(ByVal isectCollection As Collection, ByVal EdgeID As Short) As Integer
        Dim cncnt As Short
        For i As Integer = 1 To isectCollection.Count Step 2
            cncnt = CShort(isectCollection.Item(i))
            If cncnt = EdgeID Then
                Return i + 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Midpoint subdivision: appends the midpoints of edges 1-2, 2-3 and 1-3 at tempId, tempId + 1
    ''' and tempId + 2 and writes the four triangles listed below into newib. Each midpoint's status
    ''' is PointMeshTest of its position after TransformMatrix, using the non-transforming overload.
    ''' New vertices get position and color only; their normals keep the zero default from ReDim
    ''' Preserve. Ids are stored with CShort, which throws once an id passes 32767.
    ''' </summary>
    Private Sub SplitTriangle(ByVal V1ID As Integer, ByVal V2ID As Integer, ByVal V3ID As Integer, ByRef newib() As Short, ByRef vbPool() As CustomVertex.PositionNormalColored, ByRef vbstatus() As Short, ByVal TransformMatrix As Matrix, ByRef CheckingMesh As Mesh)
        '//v1 v12 v13
        '//v12 v2 v23
        '//v23 v3 v13
        '//v12 v23 v13
        ReDim newib(0 To 11)
        Dim tempVect As Vector3
        Dim tempId As Integer
        tempId = vbPool.Length
        ReDim Preserve vbPool(0 To tempId + 3 - 1)
        ' vbstatus is sized from vbPool's old length, so it matches vbPool afterwards only if it
        ' did before.
        ReDim Preserve vbstatus(0 To tempId + 3 - 1)


        vbPool(tempId + 0).Position = 0.5 * (vbPool(V1ID).Position + vbPool(V2ID).Position)
        vbPool(tempId + 0).Color = vbPool(V1ID).Color
        tempVect = Vector3.TransformCoordinate(vbPool(tempId + 0).Position, TransformMatrix)
        vbstatus(tempId + 0) = CShort(PointMeshTest(tempVect, CheckingMesh))


        vbPool(tempId + 1).Position = 0.5 * (vbPool(V2ID).Position + vbPool(V3ID).Position)
        vbPool(tempId + 1).Color = vbPool(V2ID).Color
        tempVect = Vector3.TransformCoordinate(vbPool(tempId + 1).Position, TransformMatrix)
        vbstatus(tempId + 1) = CShort(PointMeshTest(tempVect, CheckingMesh))


        vbPool(tempId + 2).Position = 0.5 * (vbPool(V1ID).Position + vbPool(V3ID).Position)
        vbPool(tempId + 2).Color = vbPool(V1ID).Color
        tempVect = Vector3.TransformCoordinate(vbPool(tempId + 2).Position, TransformMatrix)
        vbstatus(tempId + 2) = CShort(PointMeshTest(tempVect, CheckingMesh))


        newib(0) = CShort(V1ID) : newib(1) = CShort(tempId + 0) : newib(2) = CShort(tempId + 2)
        newib(3) = CShort(tempId + 0) : newib(4) = CShort(V2ID) : newib(5) = CShort(tempId + 1)
        newib(6) = CShort(tempId + 1) : newib(7) = CShort(V3ID) : newib(8) = CShort(tempId + 2)
        newib(9) = CShort(tempId + 2) : newib(10) = CShort(tempId + 0) : newib(11) = CShort(tempId + 1)

    End Sub
    ''' <summary>
    ''' Same subdivision without statuses, reached from the splitting loop of CheckInOutFaces, which
    ''' computes all vertex statuses after splitting ends.
    ''' </summary>
    Private Sub SplitTriangle(ByVal V1ID As Integer, ByVal V2ID As Integer, ByVal V3ID As Integer, ByRef newib() As Short, ByRef vbPool() As CustomVertex.PositionNormalColored)
        '//v1 v12 v13
        '//v12 v2 v23
        '//v23 v3 v13
        '//v12 v23 v13
        ReDim newib(0 To 11)

        Dim tempId As Integer
        tempId = vbPool.Length

        ReDim Preserve vbPool(0 To tempId + 3 - 1)


        vbPool(tempId + 0).Position = 0.5 * (vbPool(V1ID).Position + vbPool(V2ID).Position)
        vbPool(tempId + 0).Color = vbPool(V1ID).Color

        vbPool(tempId + 1).Position = 0.5 * (vbPool(V2ID).Position + vbPool(V3ID).Position)
        vbPool(tempId + 1).Color = vbPool(V2ID).Color

        vbPool(tempId + 2).Position = 0.5 * (vbPool(V1ID).Position + vbPool(V3ID).Position)
        vbPool(tempId + 2).Color = vbPool(V1ID).Color


        newib(0) = CShort(V1ID) : newib(1) = CShort(tempId + 0) : newib(2) = CShort(tempId + 2)
        newib(3) = CShort(tempId + 0) : newib(4) = CShort(V2ID) : newib(5) = CShort(tempId + 1)
        newib(6) = CShort(tempId + 1) : newib(7) = CShort(V3ID) : newib(8) = CShort(tempId + 2)
        newib(9) = CShort(tempId + 2) : newib(10) = CShort(tempId + 0) : newib(11) = CShort(tempId + 1)

    End Sub

    ''' <summary>
    ''' Replaces everything the engine displays with two tetrahedra, green from int1 and the first
    ''' triangle, red from int2 and the second, centres the view on the first triangle's centroid
    ''' and renders once. Checkintersections passes A's face already in B's coordinates, so both
    ''' shapes share one frame.
    ''' </summary>
    Private Sub Showintersection(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByVal u1 As Vector3, ByVal u2 As Vector3, ByVal u3 As Vector3, ByVal int1 As Vector3, ByVal int2 As Vector3)


        mD3DDev.ClearGeometries()

        'add mesh that represent on-triangel
        Dim Cent As Vector3 = 0.3333333333 * (v1 + v2 + v3)
        mD3DDev.ScreenCenterVector = Cent
        mD3DDev.AddNewTetrahedron("t1", Matrix.Identity, int1, v1, v2, v3, System.Drawing.Color.Green)
        mD3DDev.AddNewTetrahedron("t2", Matrix.Identity, int2, u1, u2, u3, Color.Red)

        mD3DDev.Render()
    End Sub

    ''' <summary>
    ''' Solves for the segment parameters in the XY plane only, alpha along v1-v2 and beta along
    ''' u1-u2, rejects either outside 0 to 1, then requires the Z values at those parameters to
    ''' agree within EPSILON; isect is written only on success. Example: v (0,0,0)-(2,2,0) and u
    ''' (0,2,0)-(2,0,0) give alpha = -4 / -8 = 0.5, beta = 0.5 and isect (1,1,0).
    ''' </summary>
    Public Function LineLineIntersection(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal u1 As Vector3, ByVal u2 As Vector3, ByRef isect As Vector3) As Boolean
        'the line always pass through the second given point

        Dim alpha, beta As Double
        Dim DirV, DirU As Vector3
        Dim aValue, bValue As Double
        DirV = v2 - v1
        DirU = u2 - u1

        alpha = ((v1.Y - u1.Y) * DirU.X - (v1.X - u1.X) * DirU.Y) / (DirV.X * DirU.Y - DirV.Y * DirU.X)
        ' beta is recovered from the X components alone, reusing alpha.
        beta = (v1.X - u1.X + alpha * DirV.X) / DirU.X

        If alpha > 1 Or alpha < 0 Or beta > 1 Or beta < 0 Then
            Return False
        End If

        '//make sure there is intersection.The X, Y value are always equal, so we must check Z
        aValue = v1.Z + alpha * DirV.Z
        bValue = u1.Z + beta * DirU.Z
        If Math.Abs(aValue - bValue) < EPSILON Then
            isect = v1 + alpha * DirV
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clips segment p1-p2 to a triangle and returns the clipped ends in int1 and int2. If both
    ''' ends pass PointTriangleTest they are returned as they are. Otherwise the triangle's edges
    ''' are cut by the plane through the segment whose normal is Dir, candidates on both the segment
    ''' and their edge are collected, and each end outside the face is replaced by the candidate
    ''' nearest it. Returns False when nothing is collected.
    ''' </summary>
    Public Function LineTriangleIntersections(ByVal p1 As Vector3, ByVal p2 As Vector3, ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByRef int1 As Vector3, ByRef int2 As Vector3) As Boolean

        Dim i As Integer
        Dim dsts2, dsts1 As Double()
        Dim Dir As Vector3
        Dim dsts As New Vector3
        Dim P1inFace, p2inFace As Boolean
        Dim cnt As Short
        P1inFace = PointTriangleTest(p1, v1, v2, v3)
        p2inFace = PointTriangleTest(p2, v1, v2, v3)
        If P1inFace And p2inFace Then
            int1 = p1
            int2 = p2
            Return True
        End If
        Dim TNorm, Cont As Vector3
        Dim intersect As Boolean
        TNorm = Vector3.Cross(v2 - v1, v3 - v1)
        Cont = p1 - p2
        Dir = Vector3.Cross(TNorm, Cont)
        Dim Intpoints() As Vector3 = Nothing
        ' Dir near zero means the segment runs along the triangle normal, so it can meet the face
        ' in one point at most, found from its line and the triangle's plane.
        If Dir.Length < EPSILON Then
            '//parallel
            intersect = RayPlaneIntersection(p1, p2 - p1, TNorm, v1, dsts)
            If PointTriangleTest(dsts, v1, v2, v3) Then
                int1 = dsts
                int2 = dsts
                Return True
            Else
                Return False
            End If
        Else
            cnt = 0
            ' The plane with normal Dir through p2 contains the segment; where an edge's line
            ' crosses it is a candidate, kept only if it lies on both the segment and that edge.
            intersect = RayPlaneIntersection(v1, v2 - v1, Dir, p2, dsts)

            If intersect Then
                If PointLineTest(dsts, p1, p2) And PointLineTest(dsts, v1, v2) Then

                    ReDim Preserve Intpoints(0 To cnt)
                    Intpoints(cnt) = dsts
                    cnt += 1
                End If
            End If
            intersect = RayPlaneIntersection(v2, v3 - v2, Dir, p2, dsts)
            If intersect Then
                If PointLineTest(dsts, p1, p2) And PointLineTest(dsts, v2, v3) Then

                    ReDim Preserve Intpoints(0 To cnt)
                    Intpoints(cnt) = dsts
                    cnt += 1
                End If
            End If

            intersect = RayPlaneIntersection(v3, v1 - v3, Dir, p2, dsts)
            If intersect Then
                If PointLineTest(dsts, p1, p2) And PointLineTest(dsts, v1, v3) Then
                    ReDim Preserve Intpoints(0 To cnt)
                    Intpoints(cnt) = dsts
                    cnt += 1
                End If
            End If
        End If

        If Intpoints Is Nothing = True Then
            Return False
        End If

        ReDim dsts1(0 To UBound(Intpoints)), dsts2(0 To UBound(Intpoints))
        ' 10^20 starts the minimum search above any realistic distance.
        Dim dst1min As Double = 10 ^ 20
        Dim dst2min As Double = 10 ^ 20
        Dim mindst1number, mindst2number As Integer
        For i = 0 To UBound(Intpoints)
            dsts1(i) = (Intpoints(i) - p1).Length()
            If dsts1(i) < dst1min Then
                mindst1number = i
                dst1min = dsts1(i)
            End If

            dsts2(i) = (Intpoints(i) - p2).Length()
            If dsts2(i) < dst2min Then
                mindst2number = i
                dst2min = dsts2(i)
            End If
        Next
        ' An end already in the face is kept; int1 otherwise becomes the candidate nearest p1 and
        ' int2 the one nearest p2.
        If P1inFace And Not p2inFace Then
            int1 = p1
            int2 = Intpoints(mindst2number)
        ElseIf Not P1inFace And p2inFace Then
            int1 = Intpoints(mindst1number)
            int2 = p2
        Else
            int1 = Intpoints(mindst1number)
            int2 = Intpoints(mindst2number)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Intersects the line through rayOrigin along rayDir with the plane through v1, v2, v3 using
    ''' the unnormalized normal n: t = ((v1 - rayOrigin)·n) / (rayDir·n). t is not limited to
    ''' positive values, so points behind the origin are returned too. Example: origin (0,0,1),
    ''' direction (0,0,-1) and the plane through (0,0,0), (1,0,0), (0,1,0) give t = 1 and (0,0,0).
    ''' </summary>
    Public Function RayPlaneIntersection(ByVal rayOrigin As Vector3, ByVal rayDir As Vector3, ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByRef Intersection As Vector3) As Boolean

        Dim D As Double
        Dim Normal As Vector3

        Normal = Vector3.Cross(v2 - v1, v3 - v1)

        'Compute the intersection
        If Math.Abs(Vector3.Dot(Normal, rayDir)) < EPSILON Then
            ' Near-parallel is judged on the unnormalized dot product, so the cutoff depends on
            ' the lengths of both vectors; the origin is written back and False returned.
            Intersection = rayOrigin
            Return False 'no intersection exists
        End If

        D = -(Normal.X * v1.X + Normal.Y * v1.Y + Normal.Z * v1.Z)

        Dim t As Double
        ' ta and tb are Single, so both dot products are rounded to single precision before the
        ' division.
        Dim ta, tb As Single

        Dim P1V As Vector3 = v1 - rayOrigin

        ta = Vector3.Dot(P1V, Normal)
        tb = Vector3.Dot(rayDir, Normal)
        t = ta / tb
        Intersection = rayOrigin + t * rayDir
        Return True
    End Function
    ''' <summary>
    ''' Same line-plane intersection with the plane given by a normal and a point on it; the
    ''' parallel cutoff here is 0.000001 rather than EPSILON.
    ''' </summary>
    Public Function RayPlaneIntersection(ByVal rayOrigin As Vector3, ByVal rayDir As Vector3, ByVal norm As Vector3, ByVal p0 As Vector3, ByRef Intersection As Vector3) As Boolean
        If Math.Abs(Vector3.Dot(norm, rayDir)) < 0.000001 Then
            Intersection = rayOrigin
            Return False 'no intersection exists
        End If

        Dim D As Double = -Vector3.Dot(norm, p0)
        Dim t As Double
        Dim ta, tb As Single

        Dim P1V As Vector3 = p0 - rayOrigin

        ta = Vector3.Dot(P1V, norm)
        tb = Vector3.Dot(rayDir, norm)
        t = ta / tb
        Intersection = rayOrigin + t * rayDir
        Return True
    End Function


#End Region

#Region "About Collection structure"


    ''' <summary>
    ''' Counters are reset first because CheckFaces reuses the same variables for every face.
    ''' Example: statuses (1, 0, -1) give outcnt 1, oncnt 1, incnt 1.
    ''' </summary>
    Private Sub CheckVertStatus(ByVal Vertstatus() As Short, ByRef incnt As Integer, ByRef outcnt As Integer, ByRef oncnt As Integer)
        Dim Cnt As Integer
        incnt = 0
        outcnt = 0
        oncnt = 0
        For Cnt = 0 To Vertstatus.Length - 1
            If Vertstatus(Cnt) > 0 Then
                outcnt += 1
            ElseIf Vertstatus(Cnt) < 0 Then
                incnt += 1
            Else
                oncnt += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each AppendArray overload grows DestArray with ReDim Preserve, treating Nothing as empty,
    ''' copies the new items to its end and returns the index of the first one; SegmentFaces uses
    ''' that index as a new vertex id. Here a Nothing newArray leaves DestArray unchanged and
    ''' returns its length minus one.
    ''' </summary>
    Public Function AppendArray(ByRef DestArray() As Short, ByVal newArray() As Short) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        If newArray Is Nothing Then Return idxStart - 1
        ReDim Preserve DestArray(0 To idxStart + newArray.Length - 1)
        For i = 0 To newArray.Length - 1
            DestArray(idxStart + i) = newArray(i)
        Next
        Return idxStart
    End Function
    ''' <summary>
    ''' Copies iLength items from iStart; with iStart = face * 3 and iLength 3 it copies one whole
    ''' triangle, as SplitFaces and SegmentFaces do.
    ''' </summary>
    Public Function AppendArray(ByRef DestArray() As Short, ByRef SrcArray() As Short, ByVal iStart As Integer, ByVal iLength As Integer) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart + iLength - 1)
        For i = 0 To iLength - 1
            DestArray(idxStart + i) = SrcArray(i + iStart)
        Next
        Return idxStart
    End Function
    ''' <summary>
    ''' The returned index is the new vertex's slot, which callers narrow with CShort for the index
    ''' arrays.
    ''' </summary>
    Public Function AppendArray(ByRef DestArray() As CustomVertex.PositionNormalColored, ByRef NewVertex As CustomVertex.PositionNormalColored) As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart)
        DestArray(idxStart) = NewVertex
        Return idxStart
    End Function

    Public Function AppendArray(ByRef DestArray() As CustomVertex.PositionNormalColored, ByVal newArray() As CustomVertex.PositionNormalColored) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        If newArray Is Nothing Then Return idxStart - 1
        ReDim Preserve DestArray(0 To idxStart + newArray.Length - 1)
        For i = 0 To newArray.Length - 1
            DestArray(idxStart + i) = newArray(i)
        Next
        Return idxStart
    End Function

    Public Function AppendArray(ByRef DestArray() As Boolean, ByRef NewArray() As Boolean) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart + NewArray.Length - 1)
        For i = 0 To NewArray.Length - 1
            DestArray(idxStart + i) = NewArray(i)
        Next
        Return idxStart
    End Function
    Public Function AppendArray(ByRef DestArray() As Boolean, ByVal Newvalue As Boolean) As Integer

        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart)
        DestArray(idxStart) = Newvalue

        Return idxStart
    End Function
    Public Function AppendArray(ByRef DestArray() As Short, ByVal Newvalue As Short) As Integer

        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart)
        DestArray(idxStart) = Newvalue

        Return idxStart
    End Function
    Public Function AppendArray(ByRef DestArray() As Integer, ByVal Newvalue As Integer) As Integer

        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart)
        DestArray(idxStart) = Newvalue

        Return idxStart
    End Function
    Public Function AppendArray(ByRef DestArray() As Boolean, ByRef NewArray() As Boolean, ByVal iStart As Integer, ByVal iLength As Integer) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart + iLength - 1)
        For i = 0 To iLength - 1
            DestArray(idxStart + i) = NewArray(iStart + i)
        Next
        Return idxStart
    End Function
    ''' <summary>
    ''' Copies Collection references, not contents, so destination and source share the same pools;
    ''' SplitFaces carries an unsplit face's pool over this way.
    ''' </summary>
    Public Function AppendArray(ByRef DestArray() As Collection, ByRef NewArray() As Collection) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart + NewArray.Length - 1)
        For i = 0 To NewArray.Length - 1
            DestArray(idxStart + i) = NewArray(i)
        Next
        Return idxStart
    End Function
    Public Function AppendArray(ByRef DestArray() As Collection, ByRef NewArray() As Collection, ByVal iStart As Integer, ByVal iLength As Integer) As Integer
        Dim i As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart + iLength - 1)
        For i = 0 To iLength - 1
            DestArray(idxStart + i) = NewArray(iStart + i)
        Next
        Return idxStart
    End Function
    ''' <summary>
    ''' Vector3 is a structure, so the value itself is stored in the new slot.
    ''' </summary>
    Public Function AppendArray(ByRef DestArray() As Vector3, ByRef NewValue As Vector3) As Integer
        Dim idxStart As Integer
        If DestArray Is Nothing Then
            idxStart = 0
        Else
            idxStart = DestArray.Length
        End If
        ReDim Preserve DestArray(0 To idxStart)
        DestArray(idxStart) = NewValue
        Return idxStart
    End Function

    ''' <summary>
    ''' Returns the index of the first pool point within EPSILON of value, or -1 when Pool is
    ''' Nothing or no point matches.
    ''' </summary>
    Public Function isDuplicated(ByVal Pool() As Vector3, ByVal value As Vector3) As Integer
        Dim i As Integer
        If Pool Is Nothing Then Return -1
        For i = 0 To Pool.Length - 1
            If PointPointTest(value, Pool(i)) Then
                Return i
            End If
        Next
        Return -1
    End Function

#End Region

#Region "Point Relations"

    ''' <summary>
    ''' Euclidean distance under EPSILON; the same test decides duplicate pool positions in AddIsect
    ''' and corner matches in Checkintersections.
    ''' </summary>
    Public Function PointPointTest(ByVal V1 As Vector3, ByVal V2 As Vector3) As Boolean
        If (V1 - V2).Length() < EPSILON Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Tests whether Pos lies on segment v1-v2: rejects Pos farther from v1 than v2 is, then places
    ''' a point at Pos's distance from v1 along the unit direction to v2 and accepts when it is
    ''' within EPSILON of Pos. Example: v1 (0,0,0), v2 (2,0,0): Pos (1,0,0) maps onto itself and
    ''' passes; Pos (0,1,0) maps to (1,0,0), about 1.41 away, and fails.
    ''' </summary>
    Public Function PointLineTest(ByVal Pos As Vector3, ByVal v1 As Vector3, ByVal v2 As Vector3) As Boolean

        Dim DirVect, DirV1, dirPV1 As Vector3

        Dim LenV1V2, LenPV As Double
        Dim IPntL As Vector3
        dirPV1 = Pos - v1
        DirV1 = v2 - v1
        LenV1V2 = DirV1.Length()
        DirV1.Normalize()
        LenPV = dirPV1.Length()
        If LenPV > LenV1V2 Then
            Return False
        End If

        IPntL = v1 + dirPV1.Length() * DirV1

        DirVect = IPntL - Pos
        If DirVect.Length() < EPSILON Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Compares the projections of Pos and V1 on the triangle's unnormalized normal, so the
    ''' effective distance tolerance is EPSILON divided by the normal's length, which is twice the
    ''' triangle's area.
    ''' </summary>
    Private Function PointPlaneTest(ByVal Pos As Vector3, ByVal V1 As Vector3, ByVal V2 As Vector3, ByVal V3 As Vector3) As Boolean
        Dim pd, fed As Double
        Dim triNorm As Vector3
        triNorm = Vector3.Cross(V2 - V1, V3 - V1)
        fed = -Vector3.Dot(triNorm, V1)
        pd = -Vector3.Dot(triNorm, Pos)

        If Math.Abs(pd - fed) < EPSILON Then
            Return True
        Else
            Return False
        End If

    End Function
#End Region

#Region "Structure Refinement"
    ''' <summary>
    ''' Walks the pool backward one tag-position pair at a time, expecting an even Count with
    ''' positions at even indices, and removes a pair whose position matches an earlier pair's
    ''' within EPSILON. A pool of fewer than two items holds at most one pair and is left alone.
    ''' </summary>
    Private Sub RemoveDuplicatedItem(ByRef Pool As Collection)

        If Pool.Count < 2 Then Exit Sub
        Dim CntEst, CntCest As Integer
        Dim CursorDirV, CestDirV As Vector3
        Dim CursorContV1 As Short
        For CntEst = Pool.Count To 1 Step -2
            CursorDirV = Pool.Item(CntEst)
            CursorContV1 = CShort(Pool.Item(CntEst - 1))
            For CntCest = CntEst - 2 To 1 Step -2
                CestDirV = Pool.Item(CntCest)
                If PointPointTest(CursorDirV, CestDirV) Then
                    ' The position is removed before its tag because removing the higher index
                    ' first leaves the lower index still pointing at the tag.
                    Pool.Remove(CntEst)
                    Pool.Remove(CntEst - 1)
                    CntEst = CntEst - 2

                End If
            Next
        Next

    End Sub


#End Region
End Module
