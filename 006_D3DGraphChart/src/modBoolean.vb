' Computes the intersection, union or difference of two Direct3D meshes and returns the result as
' one triangle index list and one vertex array. Each public entry point runs the same pipeline
' over the module's Private fields. It reads both meshes, records where every pair of triangles
' meets, and subdivides faces until each holds a simple pattern of intersection points. It then
' tags every vertex as inside or outside the other mesh, merges B's vertices into A's array, cuts
' faces along the intersection, and sorts faces with CheckFaces. The operations differ only in
' which face groups they keep, plus flipping B's kept faces for difference, and finally unused
' vertices are dropped and normals rebuilt. Every step reads and rewrites the shared fields, so
' the steps must run in this order and two calls must not overlap.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Module modBoolean


    ''' <summary>
    ''' Vertices of mesh A. SplitTriangle grows it, MergeVertexBuffer appends B's vertices to it,
    ''' and the vertices made by SegmentFaces are appended last, so by the end it is the single
    ''' buffer handed back as vbOut.
    ''' </summary>
    Private vbA() As CustomVertex.PositionNormalColored
    ''' <summary>
    ''' Vertices of mesh B. SplitTriangle grows it during splitting, and MergeVertexBuffer copies it
    ''' into vbA and then sets it to Nothing.
    ''' </summary>
    Private vbB() As CustomVertex.PositionNormalColored
    ''' <summary>
    ''' Triangle list for A, where face f uses entries 3f, 3f+1 and 3f+2. Because the entries are
    ''' Short, no vertex index may exceed 32767, so the grown vertex count must stay within that.
    ''' </summary>
    Private ibA() As Short
    ''' <summary>
    ''' Triangle list for B. Before MergeVertexBuffer it indexes vbB; afterwards every entry is
    ''' shifted to index vbA, which is why SegmentFaces reads B's positions from vbA.
    ''' </summary>
    Private ibB() As Short
    ''' <summary>
    ''' One PointMeshTest result per vertex of vbA. B's statuses are appended after the merge and
    ''' those of SegmentFaces' vertices after that, so entry k keeps describing vbA(k) up to
    ''' CheckFaces.
    ''' </summary>
    Private vAStatus() As Short
    ''' <summary>
    ''' Statuses of B's vertices tested against mesh A, appended onto vAStatus right after the
    ''' merge.
    ''' </summary>
    Private vBStatus() As Short


    ''' <summary>
    ''' One flag per current face, filled by CheckIfSplitDone and read by SplitFaces. The callers
    ''' resize these arrays after every split pass because the face count changes.
    ''' </summary>
    Private NeedSplitA() As Boolean
    Private NeedSplitB() As Boolean

    'pool contained intersections for faces
    Private isectPoolA() As Collection
    ''' <summary>
    ''' Per-face Collections of intersection points, in the same order as the faces of the index
    ''' buffer. Entries come in pairs: each odd 1-based position holds the Short type from
    ''' CheckIsectType, and the next even position holds the Vector3 point.
    ''' </summary>
    Private isectPoolB() As Collection
    ''' <summary>
    ''' Per-face Collections of intersection segments, stored as consecutive Vector3 endpoint pairs.
    ''' SplitFaces clips these segments to each sub-triangle to rebuild the point pools.
    ''' </summary>
    Private linePoolA() As Collection
    Private linePoolB() As Collection

    'pool added vertice
    Private commonAddedVB() As CustomVertex.PositionNormalColored
    ''' <summary>
    ''' Status for each vertex in commonAddedVB, kept index for index with it so both can be
    ''' appended to vbA and vAStatus together.
    ''' </summary>
    Private commonAddedVBStatus() As Short
    ''' <summary>
    ''' Offset that turns a position in commonAddedVB into a vertex index in the final vbA. It is
    ''' set to vbA.Length after the merge because commonAddedVB is appended after all existing
    ''' vertices.
    ''' </summary>
    Private VBIDShift As Integer = 0

    ''' <summary>
    ''' The two input meshes, kept so SegmentFaces can test the helper vertex it builds inside a
    ''' face against the opposite mesh.
    ''' </summary>
    Private mMeshA As Mesh
    Private mMeshB As Mesh

    ''' <summary>
    ''' Keeps the faces of A that CheckFaces places inside B and the faces of B inside A, which
    ''' gives the shared volume. ibOut and vbOut are overwritten.
    ''' </summary>
    Public Sub BooleanIntersect(ByRef MeshA As Mesh, ByRef MeshB As Mesh, ByRef ibOut() As Short, ByRef vbOut() As CustomVertex.PositionNormalColored)
        mMeshA = MeshA
        mMeshB = MeshB

        'read buffer from Meshs
        ReadMeshBuffer(MeshA, ibA, vbA)
        ' Both meshes must be read first, since FindintersectionsForAllFaces indexes ibA, vbA, ibB
        ' and vbB directly.
        ReadMeshBuffer(MeshB, ibB, vbB)

        '######## generate intersection data

        'calculate intersections for all face
        Call FindintersectionsForAllFaces()
        '##########  split faces and lines if needed

        'split faces 
        ReDim NeedSplitA(ibA.Length / 3 - 1)
        ReDim NeedSplitB(ibB.Length / 3 - 1)
        ' Each pass recomputes the flags inside CheckIfSplitDone, and then SplitFaces quarters
        ' every flagged face. The loop ends only when no face of either mesh meets needSplit's
        ' condition.
        While CheckIfSplitDone() = False
            Call SplitFaces()
            ' SplitFaces changes the face count, so the flag arrays are resized before the next
            ' check. For example, 4 faces with one of them split become 3 + 4 = 7 faces, so
            ' NeedSplitA gets 7 entries.
            ReDim NeedSplitA(ibA.Length / 3 - 1)
            ReDim NeedSplitB(ibB.Length / 3 - 1)
        End While

        '############ check if faces A are inside or outside of Mesh B

        Call CheckVerticewithMesh(vbA, vAStatus, MeshB)
        ' Status is taken after splitting, so midpoint vertices are tested too, and before the
        ' merge, while vbA and vbB still hold only their own mesh's vertices.
        Call CheckVerticewithMesh(vbB, vBStatus, MeshA)

        '#### merge vertex buffer
        Call MergeVertexBuffer(ibA, vbA, ibB, vbB)
        ' After the merge vbA holds A's vertices and then B's, so appending B's statuses in the
        ' same order keeps vAStatus aligned with vbA.
        Call AppendArray(vAStatus, vBStatus)

        ' Cleared so SegmentFaces starts with no added vertices. GetNewVertexID searches this
        ' array, and leftovers from an earlier call would be matched and given wrong indices.
        commonAddedVB = Nothing
        commonAddedVBStatus = Nothing
        ' Vertices added during SegmentFaces get index VBIDShift plus their position in
        ' commonAddedVB. With a merged vbA of 40 vertices, the third added vertex becomes index
        ' 42.
        VBIDShift = vbA.Length

        '########## segment faces
        Call SegmentFaces()
        '############# append vertice
        AppendArray(vbA, commonAddedVB)
        ' Appending both arrays in this order makes the indices SegmentFaces already wrote into
        ' ibA and ibB valid, and keeps vAStatus aligned with vbA.
        Call AppendArray(vAStatus, commonAddedVBStatus)

        '############ check faces

        Dim InsideA() As Short = Nothing
        Dim OutsideA() As Short = Nothing
        Dim InSectA() As Short = Nothing

        Dim InsideB() As Short = Nothing
        Dim OutsideB() As Short = Nothing
        Dim InSectB() As Short = Nothing


        ' CheckFaces sorts the faces of an index buffer into inside, outside and crossing groups
        ' using the vertex statuses. The three operations differ only in which groups they keep.
        CheckFaces(ibA, vAStatus, InsideA, OutsideA, InSectA, True, True)
        ' vAStatus is passed for B as well, because after the merge it covers B's vertices too and
        ' ibB already indexes that merged range.
        CheckFaces(ibB, vAStatus, InsideB, OutsideB, InSectB, True, True)

        '##############   export face's index
        ibOut = Nothing
        ' Intersection keeps only the inside groups of both meshes; the outside and crossing
        ' groups are discarded.
        AppendArray(ibOut, InsideA)
        AppendArray(ibOut, InsideB)

        '########## remove vertices if they're not seen in the index buffer
        Call Reducebuffer(ibOut, vbA)

        '########## calculate normals
        Call ComputeNormals(ibOut, vbA)


        ' vbOut now holds only vertices referenced by ibOut, renumbered by Reducebuffer and given
        ' normals by ComputeNormals. Reducebuffer must run first so every vertex has at least one
        ' face when normals are averaged.
        vbOut = vbA     'update common vertex

    End Sub

    ''' <summary>
    ''' Runs the same pipeline as BooleanIntersect but keeps the faces of each mesh that lie outside
    ''' the other, which gives the outer surface of the union.
    ''' </summary>
    Public Sub BooleanAdd(ByRef MeshA As Mesh, ByRef MeshB As Mesh, ByRef ibOut() As Short, ByRef vbOut() As CustomVertex.PositionNormalColored)
        mMeshA = MeshA
        mMeshB = MeshB

        'read buffer from Meshs
        ReadMeshBuffer(MeshA, ibA, vbA)
        ReadMeshBuffer(MeshB, ibB, vbB)

        '######## generate intersection data

        'calculate intersections for all face
        Call FindintersectionsForAllFaces()
        '##########  split faces and lines if needed

        'split faces 
        ReDim NeedSplitA(ibA.Length / 3 - 1)
        ReDim NeedSplitB(ibB.Length / 3 - 1)
        While CheckIfSplitDone() = False
            Call SplitFaces()
            ReDim NeedSplitA(ibA.Length / 3 - 1)
            ReDim NeedSplitB(ibB.Length / 3 - 1)
        End While

        '############ check if faces A are inside or outside of Mesh B

        Call CheckVerticewithMesh(vbA, vAStatus, MeshB)
        Call CheckVerticewithMesh(vbB, vBStatus, MeshA)

        '#### merge vertex buffer
        Call MergeVertexBuffer(ibA, vbA, ibB, vbB)
        Call AppendArray(vAStatus, vBStatus)

        commonAddedVB = Nothing
        commonAddedVBStatus = Nothing
        VBIDShift = vbA.Length

        '########## segment faces
        Call SegmentFaces()
        '############# append vertice
        AppendArray(vbA, commonAddedVB)
        Call AppendArray(vAStatus, commonAddedVBStatus)

        '############ check faces

        Dim InsideA() As Short = Nothing
        Dim OutsideA() As Short = Nothing
        Dim InSectA() As Short = Nothing

        Dim InsideB() As Short = Nothing
        Dim OutsideB() As Short = Nothing
        Dim InSectB() As Short = Nothing


        CheckFaces(ibA, vAStatus, InsideA, OutsideA, InSectA, True, True)
        CheckFaces(ibB, vAStatus, InsideB, OutsideB, InSectB, True, True)

        '##############   export face's index
        ibOut = Nothing
        ' Union keeps only the two outside groups; faces lying inside the other mesh are dropped.
        AppendArray(ibOut, OutsideA)
        AppendArray(ibOut, OutsideB)

        '########## remove vertices if they're not seen in the index buffer
        Call Reducebuffer(ibOut, vbA)

        '########## calculate normals
        Call ComputeNormals(ibOut, vbA)


        vbOut = vbA     'update common vertex

    End Sub

    ''' <summary>
    ''' Runs the same pipeline again, keeping A's faces outside B plus B's faces inside A. B's kept
    ''' faces form the walls of the cavity that B cuts out of A.
    ''' </summary>
    Public Sub BooleanSubtract(ByRef MeshA As Mesh, ByRef MeshB As Mesh, ByRef ibOut() As Short, ByRef vbOut() As CustomVertex.PositionNormalColored)
        mMeshA = MeshA
        mMeshB = MeshB

        'read buffer from Meshs
        ReadMeshBuffer(MeshA, ibA, vbA)
        ReadMeshBuffer(MeshB, ibB, vbB)

        '######## generate intersection data

        'calculate intersections for all face
        Call FindintersectionsForAllFaces()
        '##########  split faces and lines if needed

        'split faces 
        ReDim NeedSplitA(ibA.Length / 3 - 1)
        ReDim NeedSplitB(ibB.Length / 3 - 1)
        While CheckIfSplitDone() = False
            Call SplitFaces()
            ReDim NeedSplitA(ibA.Length / 3 - 1)
            ReDim NeedSplitB(ibB.Length / 3 - 1)
        End While

        '############ check if faces A are inside or outside of Mesh B

        Call CheckVerticewithMesh(vbA, vAStatus, MeshB)
        Call CheckVerticewithMesh(vbB, vBStatus, MeshA)

        '#### merge vertex buffer
        Call MergeVertexBuffer(ibA, vbA, ibB, vbB)
        Call AppendArray(vAStatus, vBStatus)

        commonAddedVB = Nothing
        commonAddedVBStatus = Nothing
        VBIDShift = vbA.Length

        '########## segment faces
        Call SegmentFaces()
        '############# append vertice
        AppendArray(vbA, commonAddedVB)
        Call AppendArray(vAStatus, commonAddedVBStatus)

        '############ check faces

        Dim InsideA() As Short = Nothing
        Dim OutsideA() As Short = Nothing
        Dim InSectA() As Short = Nothing

        Dim InsideB() As Short = Nothing
        Dim OutsideB() As Short = Nothing
        Dim InSectB() As Short = Nothing


        CheckFaces(ibA, vAStatus, InsideA, OutsideA, InSectA, True, True)
        CheckFaces(ibB, vAStatus, InsideB, OutsideB, InSectB, True, True)

        '##############   export face's index
        ibOut = Nothing
        ' Difference keeps A's outside faces as the remaining outer surface.
        AppendArray(ibOut, OutsideA)
        ' B's inside faces are kept with reversed winding. ComputeNormals derives normals from
        ' winding, so this turns them toward the cavity instead of away from it.
        InsideB = FlipFaces(InsideB)        'flip the inside face of b, must do this
        AppendArray(ibOut, InsideB)

        '########## remove vertices if they're not seen in the index buffer
        Call Reducebuffer(ibOut, vbA)

        '########## calculate normals
        Call ComputeNormals(ibOut, vbA)


        vbOut = vbA     'update common vertex

    End Sub

    ''' <summary>
    ''' Returns a new index buffer with the second and third index of every triangle swapped, which
    ''' reverses the winding and so the direction of the face normal. The input array is not
    ''' modified, and its length must be a multiple of three.
    ''' </summary>
    Private Function FlipFaces(ByRef originIndexBuffer() As Short) As Short()
        Dim FlippedIndexBuffer(UBound(originIndexBuffer)) As Short      ' newtirces must be three

        Dim i As Integer
        ' Example: triangle (4, 7, 9) becomes (4, 9, 7). If those vertices sit at (0,0,0), (1,0,0)
        ' and (0,1,0), the cross-product normal changes from (0,0,1) to (0,0,-1).
        For i = 0 To originIndexBuffer.Length / 3 - 1
            FlippedIndexBuffer(i * 3 + 0) = originIndexBuffer(i * 3 + 0)
            FlippedIndexBuffer(i * 3 + 1) = originIndexBuffer(i * 3 + 2)
            FlippedIndexBuffer(i * 3 + 2) = originIndexBuffer(i * 3 + 1)
        Next
        Return FlippedIndexBuffer
    End Function

    '
    '############################################################################################
    Private Sub MergeVertexBuffer(ByRef ibA() As Short, ByRef vbA() As CustomVertex.PositionNormalColored, ByRef ibB() As Short, ByRef vbB() As CustomVertex.PositionNormalColored)
        ' Appends B's vertices to the end of vbA and rewrites ibB to index the combined array. ibA
        ' needs no change because A's vertices keep their positions. The method returns at once if
        ' ibB is Nothing.
        If ibB Is Nothing Then Exit Sub
        Dim vbAStartID As Integer
        Dim i As Integer

        vbAStartID = vbA.Length

        ' Grows vbA by vbB.Length while keeping A's vertices at their old indices.
        ReDim Preserve vbA(vbAStartID + vbB.Length - 1)
        For i = 0 To vbB.Length - 1
            vbA(vbAStartID + i) = vbB(i)    '###########
            ' Every copied B vertex takes the color of vbA(1), so vbA must hold at least two
            ' vertices; the merged buffer then shows one color for both meshes.
            vbA(vbAStartID + i).Color = vbA(1).Color  'copy color
        Next

        Dim ibAStartID As Integer
        ibAStartID = ibA.Length

        ' Shifts every B index by A's original vertex count. With 8 vertices in A, B's index 3
        ' becomes 11, which is where that vertex now sits in vbA.
        For i = 0 To ibB.Length - 1     'shift triangle id
            ibB(i) = ibB(i) + vbAStartID      '######
        Next

        ' vbB is passed ByRef from the module field, so this clears the field, and later steps
        ' must read B's vertices through vbA.
        vbB = Nothing
    End Sub

    '############################################################################################
    Private Sub FindintersectionsForAllFaces()

        ' Tests every face of A against every face of B, so the cost grows with the product of the
        ' two face counts. For each pair that meets, it stores the crossing segments in the line
        ' pools and the classified, de-duplicated points in the point pools, both keyed by face
        ' index.
        Dim bIsectsBool As Boolean
        Dim tmpisects() As Vector3
        Dim trivertssA(2) As Vector3
        Dim trivertssB(2) As Vector3

        Dim i As Integer
        Dim k As Integer
        Dim P As Integer
        Dim q As Integer

        Dim vtype As Short
        Dim dTemp As Boolean

        tmpisects = Nothing

        ' Fresh pools sized to the current face counts replace any from an earlier call, and they
        ' keep pool index equal to face index.
        ReDim isectPoolA(ibA.Length / 3 - 1)
        ReDim isectPoolB(ibB.Length / 3 - 1)
        ReDim linePoolA(ibA.Length / 3 - 1)
        ReDim linePoolB(ibB.Length / 3 - 1)

        For i = 0 To UBound(isectPoolA)
            isectPoolA(i) = New Collection
            linePoolA(i) = New Collection
        Next

        For i = 0 To UBound(isectPoolB)
            isectPoolB(i) = New Collection
            linePoolB(i) = New Collection
        Next

        ' The positions of face P are read once and reused for every face q of B.
        For P = 0 To ibA.Length / 3 - 1
            For k = 0 To 2
                trivertssA(k) = vbA(ibA(P * 3 + k)).Position
            Next
            For q = 0 To ibB.Length / 3 - 1
                For k = 0 To 2
                    trivertssB(k) = vbB(ibB(q * 3 + k)).Position
                Next

                'calculate intersection for 2 triangle
                bIsectsBool = TriangleTriangleIntersection(trivertssA, trivertssB, dTemp, tmpisects)

                ' When the triangles meet, tmpisects holds the points returned by
                ' TriangleTriangleIntersection, and their order defines the segments stored below.
                If bIsectsBool Then     'if intersection exists

                    If tmpisects.Length > 2 Then
                        'for some weired case when 2 trianges have common edge
                    End If

                    '########################## this part should clean up intersection lines
                    'find out if lines on 2 faces are fully insected
                    'and store intersect lines
                    For i = 0 To UBound(tmpisects) - 1
                        ' Consecutive points form segments, so n points give n-1 segments (two
                        ' points give one). Each segment is written to both faces so SplitFaces
                        ' can later clip it on either side.
                        linePoolA(P).Add(tmpisects(i))
                        linePoolA(P).Add(tmpisects(i + 1))
                        linePoolB(q).Add(tmpisects(i))
                        linePoolB(q).Add(tmpisects(i + 1))
                    Next

                    ' Each point is classified separately against each face, since a point can lie
                    ' on an edge of one triangle and inside the other.
                    For k = 0 To UBound(tmpisects)
                        ''''# this section find out if Pnt resides on verti or edge or neither of face A
                        vtype = CheckIsectType(tmpisects(k), trivertssA)
                        If vtype <> -100 Then
                            Call AddIsect(isectPoolA(P), vtype, tmpisects(k))
                        Else
                            ' CheckIsectType returns -100 only when the point is on no vertex,
                            ' edge or interior of this face. In that case the whole operation
                            ' stops with an exception instead of storing the point.
                            Throw New Exception("wrong catagory")
                        End If

                        ''''# this section find out if Pnt resides on verti or edge or neither of face B
                        vtype = CheckIsectType(tmpisects(k), trivertssB)
                        If vtype <> -100 Then
                            Call AddIsect(isectPoolB(q), vtype, tmpisects(k))
                        Else
                            Throw New Exception("wrong catagory")
                        End If
                    Next
                End If
            Next
        Next

    End Sub
    '############################################################################################
    Private Function CheckIsectType(ByVal pos As Vector3, ByVal verts() As Vector3) As Short

        ' Classifies a point against a triangle. It returns -1, -2 or -3 for vertex 0, 1 or 2; 1,
        ' 2 or 3 for edges v0-v1, v1-v2 and v2-v0; 0 for the interior; and -100 for none of these.
        ' The tolerances are those of PointPointTest, PointLineTest and PointTriangleTest.
        Dim i As Integer

        ' Vertices are tested before edges because a corner lies on two edges. Without this order,
        ' a corner point would be reported as an edge point and counted by needSplit.
        For i = 0 To 2
            If PointPointTest(pos, verts(i)) Then Return -CShort(i + 1) 'the position is on a verctice
        Next

        ' Edge i runs from vertex i to vertex (i + 1) Mod 3, so i = 2 gives the closing edge v2-v0
        ' and returns 3.
        For i = 0 To 2
            If PointLineTest(pos, verts(i), verts((i + 1) Mod 3)) Then Return CShort(i + 1)  'the position is on an edge
        Next

        If PointTriangleTest(pos, verts(0), verts(1), verts(2)) = True Then
            Return 0
        End If
        ' -100 is the only failure value, and every caller treats it as an error.
        Return -100

    End Function

    '############################################################################################
    Private Sub AddIsect(ByRef isectPool As Collection, ByVal vtype As Short, ByVal Pos As Vector3)
        ' Appends a type and a point to a face's pool unless a stored point lies closer than
        ' 0.001; in that case nothing is added and the earlier type is kept. For example, with
        ' (1,0,0) stored, (1.0005,0,0) is dropped because the distance 0.0005 is under 0.001.
        Dim i As Integer
        Dim Vpos As Vector3
        ' Starting at 2 and stepping by 2 visits only the Vector3 entries of the type and point
        ' pairs.
        For i = 2 To isectPool.Count Step 2     'remove duplicate
            Vpos = CType(isectPool(i), Vector3)
            If (Vpos - Pos).Length < 0.001 Then Exit Sub
        Next

        ' The type goes first and the point second, which is the layout needSplit and the loop
        ' above step through by twos.
        isectPool.Add(vtype)
        isectPool.Add(Pos)
    End Sub

    '############################################################################################
    Private Function CheckIfSplitDone() As Boolean

        ' Fills NeedSplitA and NeedSplitB for every current face, and returns True only when no
        ' face of either mesh needs splitting. The flag arrays must already have one entry per
        ' face, which the callers ensure by resizing them before each call.
        Dim i As Integer
        CheckIfSplitDone = True
        For i = 0 To isectPoolA.Length - 1
            NeedSplitA(i) = needSplit(isectPoolA(i))
            If NeedSplitA(i) Then
                CheckIfSplitDone = False
            End If
        Next

        For i = 0 To isectPoolB.Length - 1
            NeedSplitB(i) = needSplit(isectPoolB(i))
            If NeedSplitB(i) Then
                CheckIfSplitDone = False
            End If
        Next

    End Function

    '############################################################################################
    Private Function needSplit(ByRef isectCollection As Collection) As Boolean
        ' A face with no recorded points never needs splitting. Otherwise, the counts below decide
        ' whether its points form a pattern that SegmentFaces can triangulate.
        If isectCollection.Count = 0 Then Return False

        Dim ItmpisectType(2) As Short    'segment appeared times for 3 lines
        Dim ipntCount As Short = 0   'points inside the face
        Dim iedgeCount As Short      'points on the lines
        Dim i As Integer

        Dim iisectType As Short      'temproay variable
        iedgeCount = 0
        ' Only the odd positions hold types. Vertex types (-1 to -3) fall through both branches
        ' and are not counted.
        For i = 1 To isectCollection.Count Step 2
            iisectType = isectCollection(i)
            If iisectType = 0 Then    'if it's inside the face
                ipntCount = ipntCount + 1
            ElseIf iisectType > 0 Then    'if it's on a line
                ItmpisectType(iisectType - 1) += 1
                iedgeCount += 1
            End If
        Next

        ' A face must be split when it has two or more interior points, two or more points on one
        ' edge, or more than two edge points in all. Example: types 1, 2, 0 put one point on each
        ' of two edges plus one interior point, so the face passes; types 1, 1 put two points on
        ' edge 1, so it must split.
        If ipntCount > 1 OrElse ItmpisectType(0) > 1 OrElse ItmpisectType(1) > 1 OrElse ItmpisectType(2) > 1 OrElse iedgeCount > 2 Then
            'in a valid segment of a face
            ' p--------------------
            '   |                 |
            '   |                 |
            ' p--------------------

            ' it's possible to find out if this face is vertex or line segment by checking vertices number and intersections
            '  in the triangle
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Rebuilds A and then B. Each flagged face is replaced by four sub-triangles from
    ''' SplitTriangle, and each unflagged face is copied together with its pools. A sub-triangle's
    ''' pools are rebuilt by clipping the parent's stored segments to it, so the parent's original
    ''' points are not carried over. The new index buffer and pools are filled in the same face
    ''' order, which keeps pool index equal to face index.
    ''' </summary>
    Private Sub SplitFaces()
        Dim tmpNewIntexBufferA() As Short
        Dim tmpNewisectPoolA() As Collection
        Dim tmpNewlinePoolA() As Collection

        Dim tmpNewIntexBufferB() As Short
        Dim tmpNewisectPoolB() As Collection
        Dim tmpNewlinePoolB() As Collection

        Dim vt1ID As Integer
        Dim vt2ID As Integer
        Dim vt3ID As Integer
        Dim i As Integer

        Dim newib() As Short
        Dim tmptriA() As Collection
        Dim tmplineA() As Collection
        Dim tmptriB() As Collection
        Dim tmplineB() As Collection

        Dim isectV1 As Vector3
        Dim isectV2 As Vector3

        Dim tmpPntStore() As Vector3
        Dim tmpnewVertGroup() As Vector3
        Dim segmentLine As Boolean

        Dim comparisment As Short
        Dim i1 As Short

        Dim j As Integer
        Dim k As Integer


        tmpNewIntexBufferA = Nothing
        tmpNewisectPoolA = Nothing
        tmpNewlinePoolA = Nothing

        tmpNewIntexBufferB = Nothing
        tmpNewisectPoolB = Nothing
        tmpNewlinePoolB = Nothing

        ' NeedSplitA must match the current face count of ibA; CheckIfSplitDone sets it just
        ' before this call.
        For i = 0 To NeedSplitA.Length - 1
            If NeedSplitA(i) Then 'if it should be split
                vt1ID = ibA(i * 3 + 0)  'get original 3 vertices
                vt2ID = ibA(i * 3 + 1)
                vt3ID = ibA(i * 3 + 2)

                ' SplitTriangle appends three midpoint vertices to vbA and returns twelve indices
                ' describing four faces.
                Call SplitTriangle(vt1ID, vt2ID, vt3ID, newib, vbA) 'split triangle into 4 part append to new index buffer

                AppendArray(tmpNewIntexBufferA, newib)
                ReDim tmptriA(3)
                ReDim tmplineA(3)

                ' Every segment the parent face held is clipped to each of the four sub-triangles;
                ' a segment that misses a sub-triangle adds nothing to it.
                For j = 0 To 3
                    tmptriA(j) = New Collection
                    tmplineA(j) = New Collection
                    For k = 1 To linePoolA(i).Count Step 2      'for all linetri, process these point in 
                        'this part loops for new triangle in smaller size

                        'intersect separate smaller faces with main lines
                        'calulate line triangle intersect
                        'store result tmpisectPnt
                        isectV1 = linePoolA(i)(k)
                        isectV2 = linePoolA(i)(k + 1)
                        ReDim tmpPntStore(1)
                        ReDim tmpnewVertGroup(3)


                        ' Sub-triangle j uses newib entries 3j to 3j+2.
                        For i1 = 0 To 2
                            tmpnewVertGroup(i1) = vbA(newib(j * 3 + i1)).Position
                        Next    'store tirangle vert-pos to tmpnewVertGroup

                        ' this part calculate intersection result and put it into to isectPool
                        'loop for calculating intersection for ONE line and ONE of 4 triangles splits
                        'store result tmpisectPnt in tmpPntStore in vt format
                        segmentLine = LineTriangleIntersections(isectV1, isectV2, tmpnewVertGroup(0), tmpnewVertGroup(1), tmpnewVertGroup(2), tmpPntStore(0), tmpPntStore(1))

                        ' LineTriangleIntersections writes the clipped endpoints into tmpPntStore.
                        ' On a hit, the clipped segment is kept for later splits and both
                        ' endpoints are classified against the sub-triangle.
                        If segmentLine Then
                            tmplineA(j).Add(tmpPntStore(0))
                            tmplineA(j).Add(tmpPntStore(1))
                            ' Each endpoint is added separately, so AddIsect drops it if it lies
                            ' within 0.001 of an endpoint of another clipped segment.
                            For comparisment = 0 To 1
                                i1 = CheckIsectType(tmpPntStore(comparisment), tmpnewVertGroup)
                                If i1 = -100 Then
                                    Throw New Exception("invalid intersection type")
                                End If
                                Call AddIsect(tmptriA(j), i1, tmpPntStore(comparisment))
                            Next

                        End If

                    Next
                Next
                ' The four new pools are appended together, matching the order of the twelve
                ' indices appended above.
                Call AppendArray(tmpNewisectPoolA, tmptriA)   '###########
                Call AppendArray(tmpNewlinePoolA, tmplineA)   '###########

            Else
                ' An unflagged face keeps its three indices and moves its existing pool
                ' Collections to its new position, so its points are not recomputed.
                Call AppendArray(tmpNewIntexBufferA, ibA, i * 3, 3)   '###########
                Call AppendArray(tmpNewisectPoolA, isectPoolA, i, 1)   '###########
                Call AppendArray(tmpNewlinePoolA, linePoolA, i, 1)  '###########
            End If
        Next

        ' The rebuilt arrays replace the fields; ibA grows by nine indices for each face that was
        ' split.
        ibA = tmpNewIntexBufferA.Clone
        isectPoolA = tmpNewisectPoolA.Clone
        linePoolA = tmpNewlinePoolA.Clone

        tmpNewIntexBufferA = Nothing
        tmpNewisectPoolA = Nothing
        tmpNewlinePoolA = Nothing

        ' B is processed the same way against vbB, which still holds B's own vertices here because
        ' the merge comes later.
        For i = 0 To NeedSplitB.Length - 1
            If NeedSplitB(i) Then 'if it should be split
                vt1ID = ibB(i * 3 + 0)  'get original 3 vertices
                vt2ID = ibB(i * 3 + 1)
                vt3ID = ibB(i * 3 + 2)

                Call SplitTriangle(vt1ID, vt2ID, vt3ID, newib, vbB) 'split triangle into 4 part append to new index buffer

                AppendArray(tmpNewIntexBufferB, newib)
                ReDim tmptriB(3)
                ReDim tmplineB(3)

                For j = 0 To 3
                    tmptriB(j) = New Collection
                    tmplineB(j) = New Collection
                    For k = 1 To linePoolB(i).Count Step 2      'for all linetri, process these point in 
                        'this part loops for new triangle in smaller size

                        'intersect separate smaller faces with main lines
                        'calulate line triangle intersect
                        'store result tmpisectPnt
                        isectV1 = linePoolB(i)(k)
                        isectV2 = linePoolB(i)(k + 1)
                        ReDim tmpPntStore(1)
                        ReDim tmpnewVertGroup(3)


                        For i1 = 0 To 2
                            tmpnewVertGroup(i1) = vbB(newib(j * 3 + i1)).Position
                        Next    'store tirangle vert-pos to tmpnewVertGroup

                        '### this part calculate intersection result and put it into to isectPool 
                        '### loop for ONE line and ONE of 4 triangles splits
                        '### result is stored in tmpPntStore
                        segmentLine = LineTriangleIntersections(isectV1, isectV2, tmpnewVertGroup(0), tmpnewVertGroup(1), tmpnewVertGroup(2), tmpPntStore(0), tmpPntStore(1))

                        If segmentLine Then
                            tmplineB(j).Add(tmpPntStore(0))
                            tmplineB(j).Add(tmpPntStore(1))
                            For comparisment = 0 To 1
                                ' it's used to tell if the intersection point is on VB or at the edge of VB of the triangle
                                i1 = CheckIsectType(tmpPntStore(comparisment), tmpnewVertGroup)   'check if the point is isect type
                                If i1 = -100 Then
                                    Throw New Exception("invalid intersection type")
                                End If
                                Call AddIsect(tmptriB(j), i1, tmpPntStore(comparisment))
                            Next

                        End If

                    Next
                Next
                Call AppendArray(tmpNewisectPoolB, tmptriB)   '###########
                Call AppendArray(tmpNewlinePoolB, tmplineB)

            Else
                Call AppendArray(tmpNewIntexBufferB, ibB, i * 3, 3)
                Call AppendArray(tmpNewisectPoolB, isectPoolB, i, 1)
                Call AppendArray(tmpNewlinePoolB, linePoolB, i, 1)
            End If
        Next

        '###################################################################



        ibB = tmpNewIntexBufferB.Clone
        isectPoolB = tmpNewisectPoolB.Clone
        linePoolB = tmpNewlinePoolB.Clone

    End Sub

    ''' <summary>
    ''' Splits one triangle at its edge midpoints into four, appending three vertices to vb and
    ''' writing the new faces' indices to newib. Each call appends its own midpoints, even where a
    ''' neighbouring face has already added a vertex at the same point.
    ''' </summary>
    Private Sub SplitTriangle(ByVal V1ID As Integer, ByVal V2ID As Integer, ByVal V3ID As Integer, ByRef newib() As Short, ByRef vb() As CustomVertex.PositionNormalColored)
        Dim vbStartID As Integer
        ' newib is replaced with twelve entries, three for each new face.
        ReDim newib(11)   'each contains 4 faces

        vbStartID = vb.Length
        ' The new vertices occupy vbStartID, vbStartID+1 and vbStartID+2, and are the midpoints of
        ' V1-V2, V2-V3 and V1-V3.
        ReDim Preserve vb(vbStartID + 3 - 1)

        ' Example: V1 (0,0,0), V2 (2,0,0) and V3 (0,2,0) give midpoints (1,0,0), (1,1,0) and
        ' (0,1,0). Color is copied from one end and the normal is averaged, though ComputeNormals
        ' replaces all normals at the end.
        vb(vbStartID + 0).Position = 0.5 * (vb(V1ID).Position + vb(V2ID).Position)

        vb(vbStartID + 0).Color = vb(V1ID).Color
        vb(vbStartID + 0).Normal = 0.5 * (vb(V1ID).Normal + vb(V2ID).Normal)

        vb(vbStartID + 1).Position = 0.5 * (vb(V2ID).Position + vb(V3ID).Position)
        vb(vbStartID + 1).Color = vb(V2ID).Color
        vb(vbStartID + 1).Normal = 0.5 * (vb(V2ID).Normal + vb(V3ID).Normal)

        vb(vbStartID + 2).Position = 0.5 * (vb(V1ID).Position + vb(V3ID).Position)
        vb(vbStartID + 2).Color = vb(V1ID).Color
        vb(vbStartID + 2).Normal = 0.5 * (vb(V1ID).Normal + vb(V3ID).Normal)

        ' create 4 additional triangle index
        newib(0) = V1ID
        ' With m12, m23 and m13 the three midpoints, the corner faces (V1,m12,m13), (m12,V2,m23)
        ' and (m23,V3,m13) and the middle face (m13,m12,m23) all keep the parent's winding, so
        ' their normals point the same way.
        newib(1) = vbStartID + 0
        newib(2) = vbStartID + 2

        newib(3) = vbStartID + 0
        newib(4) = V2ID
        newib(5) = vbStartID + 1

        newib(6) = vbStartID + 1
        newib(7) = V3ID
        newib(8) = vbStartID + 2

        newib(9) = vbStartID + 2
        newib(10) = vbStartID + 0
        newib(11) = vbStartID + 1

    End Sub

    ''' <summary>
    ''' Replaces the status array with one PointMeshTest result per vertex, each position tested
    ''' against the other mesh. The array is sized to the vertex count at the time of the call.
    ''' </summary>
    Private Sub CheckVerticewithMesh(ByRef vba() As CustomVertex.PositionNormalColored, ByRef VerticeAStatus() As Short, ByRef MeshB As Mesh)
        ReDim VerticeAStatus(vba.Length - 1)

        For i As Integer = 0 To vba.Length - 1
            VerticeAStatus(i) = PointMeshTest(vba(i).Position, MeshB)
        Next
    End Sub


    ''' <summary>
    ''' this function seperate triangle to new sitiuation
    '''   tri seperated by vert are ----> Don't change
    '''   tri seperated by line are ----> RESET VERT, new triangle have to be calculated
    ''' </summary>
    Private Sub SegmentFaces()
        ' Cuts each face that has recorded points into smaller triangles that have those points as
        ' vertices, choosing a pattern from ClassifySegment's code. New vertices go to
        ' commonAddedVB and are indexed as VBIDShift plus their position there, so ibA and ibB may
        ' refer past the end of vbA until the caller appends commonAddedVB. A is processed before
        ' B, so B can reuse A's new vertices through GetNewVertexID.
        Dim newindexbuf() As Short
        Dim triVertID() As Integer
        Dim i As Integer

        Dim tmpvtintPnt As New CustomVertex.PositionNormalColored
        Dim tmplclSegmentIndexBuf() As Short = Nothing
        ' One vertex value is reused for every added vertex, so all of them take vbA(0)'s color.
        ' Its normal carries over between uses, but ComputeNormals overwrites every normal later.
        tmpvtintPnt.Color = vbA(0).Color

        Dim j As Integer
        Dim edgeID1 As Integer
        Dim edgeID2 As Integer
        Dim EdgeID As Integer

        Dim vertID As Integer
        Dim vtinsidePnt As Vector3

        Dim k As Integer

        Dim resultVtPos1 As Vector3

        Dim nb2, nb3 As Integer
        Dim tmpinsideVID As Integer
        Dim tmpinsideVIDt1 As Integer
        Dim tmpinsideVIDt2 As Integer


        ''' this part might have to add some node vert when the triangle intsect with a vert or a edge
        '''
        For i = 0 To ibA.Length / 3 - 1
            ' Faces whose pool is missing or empty are copied unchanged in the Else branch.
            If isectPoolA(i) IsNot Nothing AndAlso isectPoolA(i).Count > 0 Then     ' if this face have intersection
                Select Case ClassifySegment(isectPoolA(i))
                    ' An interior point is present, so it becomes a new vertex and the face is
                    ' fanned around it.
                    Case 1, 2  'total inside of triangle
                        '############################################
                        'face:
                        'v1-------------------v2
                        '  \               /
                        '   \             /
                        '    \  ( in) . /
                        '      v3     v0
                        ' only vertices in triangle are newpoints
                        'this part find the inside point v0 and use it as trinagle lines.
                        'likely:
                        'v1-------------------v2
                        '  \               /
                        '   \             /
                        '    \     *     /
                        '     / v0   \ /
                        '    / /       \
                        '   / /( IN)    \
                        '  / /            \
                        ' v1 -------------- v0

                        nb2 = GetInsidePntID(isectPoolA(i)) 'get inner side of the triangle
                        ' GetInsidePntID gives the Collection index of the interior point; -1
                        ' means none was found.
                        If nb2 = -1 Then Throw New Exception("invalid inside pnt id")

                        vtinsidePnt = isectPoolA(i)(nb2)    '######
                        tmpvtintPnt.Position = vtinsidePnt  'store position to  tmptntPnt
                        ' The interior vertex gets status 0, the value given here to vertices
                        ' lying on the intersection, and its index is VBIDShift plus its position
                        ' in commonAddedVB.
                        vertID = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift    'append new vert
                        AppendArray(commonAddedVBStatus, CType(0, Short))

                        Dim vCount As Integer
                        Dim itriIndex As Integer
                        Dim edgpntID As Integer

                        vCount = 0
                        ' check loop
                        For itriIndex = 0 To 2        'make 3 vertices outside in 1 triangle
                            ReDim Preserve triVertID(vCount)
                            triVertID(vCount) = ibA(i * 3 + itriIndex)
                            vCount += 1

                            edgpntID = GetEdgePntID(isectPoolA(i), itriIndex + 1)

                            'if this face have a point on containing edge
                            If edgpntID > 0 Then
                                tmpvtintPnt.Position = isectPoolA(i)(edgpntID)
                                ReDim Preserve triVertID(vCount)
                                triVertID(vCount) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                AppendArray(commonAddedVBStatus, CType(0, Short))
                                vCount += 1
                            End If
                        Next

                        ' Repeating the first corner closes the ring.
                        ReDim Preserve triVertID(vCount)      'store first vertice
                        triVertID(vCount) = ibA(i * 3 + 0)

                        ' A ring of n+1 entries gives n triangles. Example: a point e on edge 1
                        ' gives the ring v0, e, v1, v2, v0 with UBound 4, so twelve indices form
                        ' (v0,e,c), (e,v1,c), (v1,v2,c) and (v2,v0,c), where c is the interior
                        ' vertex.
                        ReDim newindexbuf(UBound(triVertID) * 3 - 1)
                        For j = 0 To UBound(triVertID) - 1
                            newindexbuf(j * 3) = triVertID(j)
                            newindexbuf(j * 3 + 1) = triVertID(j + 1)
                            newindexbuf(j * 3 + 2) = vertID
                        Next

                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########

                    Case 3 'total outside of triangle
                        Call AppendArray(tmplclSegmentIndexBuf, ibA, i * 3, 3)

                    ' Exactly one edge holds a point, so that point becomes a vertex and the face
                    ' is cut into two triangles from it to the opposite corner.
                    Case 4 'with 1 edge only, easiest case

                        ' Finds the first edge, checked in order 1 to 3, that holds a point;
                        ' edgeID2 records which edge it is.
                        For edgeID1 = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolA(i), edgeID1)
                            If EdgeID > 0 Then
                                edgeID2 = edgeID1
                                Exit For
                            End If
                        Next
                        ' If no edge holds a point, EdgeID keeps the last lookup's result, and a
                        ' negative value raises an exception.
                        If EdgeID < 0 Then  'if edgeid not found then exit
                            Throw New Exception("invalid edgeid")
                        End If

                        tmpvtintPnt.Position = isectPoolA(i)(EdgeID)    'isect edge do have to be split, vertex add once here
                        vertID = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                        AppendArray(commonAddedVBStatus, CType(0, Short))
                        ReDim newindexbuf(5)

                        ' A cut on edge 1 (v0-v1) gives (v0,p,v2) and (p,v1,v2); edge 2 (v1-v2)
                        ' gives (v0,v1,p) and (v0,p,v2); edge 3 (v2-v0) gives (v0,v1,p) and
                        ' (v1,v2,p). Each pair keeps the parent's winding.
                        Select Case edgeID2
                            Case 1
                                newindexbuf(0) = ibA(i * 3 + 0) 'add triangles in 3 node feasion
                                newindexbuf(1) = vertID
                                newindexbuf(2) = ibA(i * 3 + 2)

                                newindexbuf(3) = vertID
                                newindexbuf(4) = ibA(i * 3 + 1)
                                newindexbuf(5) = ibA(i * 3 + 2)

                            Case 2
                                newindexbuf(0) = ibA(i * 3 + 0)
                                newindexbuf(1) = ibA(i * 3 + 1)
                                newindexbuf(2) = vertID

                                newindexbuf(3) = ibA(i * 3 + 0)
                                newindexbuf(4) = vertID
                                newindexbuf(5) = ibA(i * 3 + 2)

                            Case 3
                                newindexbuf(0) = ibA(i * 3 + 0)
                                newindexbuf(1) = ibA(i * 3 + 1)
                                newindexbuf(2) = vertID

                                newindexbuf(3) = ibA(i * 3 + 1)
                                newindexbuf(4) = ibA(i * 3 + 2)
                                newindexbuf(5) = vertID

                        End Select
                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########

                    ' Two edges hold points, so the intersection crosses the face from one edge to
                    ' the other, leaving a corner triangle and a four-sided remainder.
                    Case 5  'with 2 edges seems to be most usual and complicated case
                        Dim lineSegID(2) As Short
                        Dim edgePos(2) As Vector3
                        Dim segmentLineID As Integer
                        Dim ssegmentLine As Boolean
                        Dim newIndexShift As Integer

                        'loop to get 2 segments vertex
                        segmentLineID = -1
                        ' lineSegID gets a new vertex for each edge point and -1 for the empty
                        ' edge, and segmentLineID names the empty edge. edgePos keeps the two
                        ' points for the line test.
                        For k = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolA(i), k)
                            If EdgeID > 0 Then
                                tmpvtintPnt.Position = isectPoolA(i)(EdgeID)
                                lineSegID(k - 1) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                AppendArray(commonAddedVBStatus, CType(0, Short))
                                edgePos(k - 1) = tmpvtintPnt.Position
                            Else
                                segmentLineID = k
                                lineSegID(k - 1) = -1
                            End If
                        Next

                        ' Fifteen indices hold five triangles; the branches without a helper point
                        ' resize to nine indices for three triangles.
                        ReDim newindexbuf(14)
                        Select Case segmentLineID
                            Case 1
                                ' Empty edge v0-v1: the line from v0 to the point on edge v1-v2 is
                                ' intersected with the line from v1 to the point on edge v2-v0.
                                ' This gives a helper point X inside the four-sided part.
                                ssegmentLine = LineLineIntersection(vbA(ibA(i * 3)).Position, edgePos(1), vbA(ibA(i * 3 + 1)).Position, edgePos(2), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    newIndexShift = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    ' X is a construction point rather than a recorded
                                    ' intersection point, so its status comes from a direct
                                    ' PointMeshTest against mesh B instead of being set to 0.
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshB), Short))

                                    ' With e2 and e3 the points on edges v1-v2 and v2-v0, the
                                    ' triangles around X are (e3,v0,X), (v0,v1,X), (v1,e2,X) and
                                    ' (e2,e3,X), plus the corner triangle (v2,e3,e2).
                                    newindexbuf(0) = lineSegID(2)
                                    newindexbuf(1) = ibA(i * 3 + 0)
                                    newindexbuf(2) = newIndexShift

                                    newindexbuf(3) = ibA(i * 3 + 0)
                                    newindexbuf(4) = ibA(i * 3 + 1)
                                    newindexbuf(5) = newIndexShift

                                    newindexbuf(6) = ibA(i * 3 + 1)
                                    newindexbuf(7) = lineSegID(1)
                                    newindexbuf(8) = newIndexShift

                                    newindexbuf(9) = lineSegID(1)
                                    newindexbuf(10) = lineSegID(2)
                                    newindexbuf(11) = newIndexShift

                                    newindexbuf(12) = ibA(i * 3 + 2)
                                    newindexbuf(13) = lineSegID(2)
                                    newindexbuf(14) = lineSegID(1)

                                Else    'no intersection case
                                    ' Without X, the four-sided part v0, v1, e2, e3 is cut into
                                    ' (v0,v1,e3) and (v1,e2,e3), and the corner triangle
                                    ' (e2,v2,e3) is added.
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibA(i * 3 + 0)
                                    newindexbuf(1) = ibA(i * 3 + 1)
                                    newindexbuf(2) = lineSegID(2)
                                    newindexbuf(3) = ibA(i * 3 + 1)
                                    newindexbuf(4) = lineSegID(1)
                                    newindexbuf(5) = lineSegID(2)

                                    newindexbuf(6) = lineSegID(1)
                                    newindexbuf(7) = ibA(i * 3 + 2)
                                    newindexbuf(8) = lineSegID(2)

                                End If

                            Case 2
                                ' Empty edge v1-v2: the lines from v1 to e3 and from v2 to e1 are
                                ' intersected, where e1 lies on v0-v1 and e3 on v2-v0. The corner
                                ' triangle is (v0,e1,e3).
                                ssegmentLine = LineLineIntersection(vbA(ibA(i * 3 + 1)).Position, edgePos(2), vbA(ibA(i * 3 + 2)).Position, edgePos(0), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    ' Here the helper vertex gets the face's unnormalized
                                    ' cross-product normal from GetNorm, which ComputeNormals
                                    ' replaces at the end.
                                    tmpvtintPnt.Normal = GetNorm(i * 3 + 0, i * 3 + 1, i * 3 + 2, ibA, vbA)
                                    newIndexShift = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshB), Short))

                                    newindexbuf(0) = lineSegID(0)
                                    newindexbuf(1) = ibA(i * 3 + 1)
                                    newindexbuf(2) = newIndexShift

                                    newindexbuf(3) = ibA(i * 3 + 1)
                                    newindexbuf(4) = ibA(i * 3 + 2)
                                    newindexbuf(5) = newIndexShift

                                    newindexbuf(6) = ibA(i * 3 + 2)
                                    newindexbuf(7) = lineSegID(2)
                                    newindexbuf(8) = newIndexShift

                                    newindexbuf(9) = lineSegID(2)
                                    newindexbuf(10) = lineSegID(0)
                                    newindexbuf(11) = newIndexShift

                                    newindexbuf(12) = ibA(i * 3 + 0)
                                    newindexbuf(13) = lineSegID(0)
                                    newindexbuf(14) = lineSegID(2)
                                Else    'no intersection case
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibA(i * 3 + 0)
                                    newindexbuf(1) = lineSegID(0)
                                    newindexbuf(2) = lineSegID(2)

                                    newindexbuf(3) = lineSegID(0)
                                    newindexbuf(4) = ibA(i * 3 + 2)
                                    newindexbuf(5) = lineSegID(2)

                                    newindexbuf(6) = lineSegID(0)
                                    newindexbuf(7) = ibA(i * 3 + 1)
                                    newindexbuf(8) = ibA(i * 3 + 2)
                                End If

                            Case 3
                                ' Empty edge v2-v0: the lines from v0 to e2 and from v2 to e1 are
                                ' intersected, and the corner triangle is (v1,e2,e1).
                                ssegmentLine = LineLineIntersection(vbA(ibA(i * 3 + 0)).Position, edgePos(1), vbA(ibA(i * 3 + 2)).Position, edgePos(0), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    tmpvtintPnt.Normal = GetNorm(i * 3 + 0, i * 3 + 1, i * 3 + 2, ibA, vbA)
                                    newIndexShift = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshB), Short))

                                    newindexbuf(0) = lineSegID(1)
                                    newindexbuf(1) = ibA(i * 3 + 2)
                                    newindexbuf(2) = newIndexShift

                                    newindexbuf(3) = ibA(i * 3 + 2)
                                    newindexbuf(4) = ibA(i * 3 + 0)
                                    newindexbuf(5) = newIndexShift

                                    newindexbuf(6) = ibA(i * 3 + 0)
                                    newindexbuf(7) = lineSegID(0)
                                    newindexbuf(8) = newIndexShift

                                    newindexbuf(9) = lineSegID(0)
                                    newindexbuf(10) = lineSegID(1)
                                    newindexbuf(11) = newIndexShift

                                    newindexbuf(12) = ibA(i * 3 + 1)
                                    newindexbuf(13) = lineSegID(1)
                                    newindexbuf(14) = lineSegID(0)
                                Else
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibA(i * 3 + 0)
                                    newindexbuf(1) = lineSegID(0)
                                    newindexbuf(2) = ibA(i * 3 + 2)
                                    newindexbuf(3) = lineSegID(0)
                                    newindexbuf(4) = lineSegID(1)
                                    newindexbuf(5) = ibA(i * 3 + 2)
                                    newindexbuf(6) = lineSegID(0)
                                    newindexbuf(7) = ibA(i * 3 + 1)
                                    newindexbuf(8) = lineSegID(1)
                                End If
                        End Select
                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########
                    ' All three edges hold points, so the face is cut into three corner triangles
                    ' and a middle triangle joining the points. An edge without a point raises an
                    ' exception.
                    Case 6 'with 3 segment line intersecting into 1 node
                        Dim LineNodeID(2) As Short
                        For edgeID1 = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolA(i), edgeID1)
                            If EdgeID > 0 Then
                                tmpvtintPnt.Position = isectPoolA(i)(EdgeID)
                                LineNodeID(edgeID1 - 1) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                AppendArray(commonAddedVBStatus, CType(0, Short))
                            Else
                                Throw New Exception("Fail in face segmentation case 6")
                            End If
                        Next

                        ' With n1, n2 and n3 on edges v0-v1, v1-v2 and v2-v0, the new faces are
                        ' (v0,n1,n3), (n1,n2,n3), (n1,v1,n2) and (n2,v2,n3).
                        ReDim newindexbuf(11)
                        newindexbuf(0) = ibA(i * 3 + 0)
                        newindexbuf(1) = LineNodeID(0)
                        newindexbuf(2) = LineNodeID(2)

                        newindexbuf(3) = LineNodeID(0)
                        newindexbuf(4) = LineNodeID(1)
                        newindexbuf(5) = LineNodeID(2)

                        newindexbuf(6) = LineNodeID(0)
                        newindexbuf(7) = ibA(i * 3 + 1)
                        newindexbuf(8) = LineNodeID(1)

                        newindexbuf(9) = LineNodeID(1)
                        newindexbuf(10) = ibA(i * 3 + 2)
                        newindexbuf(11) = LineNodeID(2)

                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########
                    ' Any other code appends nothing, so the face is absent from the new ibA.
                    Case Else
                End Select
            Else
                ' Faces without recorded points keep their three indices.
                AppendArray(tmplclSegmentIndexBuf, ibA, i * 3, 3)   '###########
            End If
        Next

        ' ibA now refers to indices up to VBIDShift plus the length of commonAddedVB, which are
        ' valid only once the caller appends commonAddedVB to vbA.
        ibA = tmplclSegmentIndexBuf.Clone
        tmplclSegmentIndexBuf = Nothing
        ' updated mesh vertex pool


        For i = 0 To ibB.Length / 3 - 1

            ' No Nothing check is made here; each B pool entry is a Collection created by
            ' FindintersectionsForAllFaces or SplitFaces.
            If isectPoolB(i).Count > 0 Then
                Select Case ClassifySegment(isectPoolB(i))
                    Case 1, 2  'total inside of triangle
                        '############################################
                        'face:
                        'v1-------------------v2
                        '  \               /
                        '   \             /
                        '    \  ( in) . /
                        '      v3     v0

                        ' only vertices in triangle are newpoints

                        'likely:
                        'v1-------------------v2
                        '  \               /
                        '   \             /
                        '    \     *     /
                        '     / v0   \ /
                        '    / /       \
                        '   / /( IN)    \
                        '  / /            \
                        ' v1 -------------- v0

                        nb3 = GetInsidePntID(isectPoolB(i))
                        If nb3 = -1 Then Throw New Exception("invalid inside pnt id")

                        vtinsidePnt = isectPoolB(i)(nb3)
                        ' A point already added in the A pass and matched by PointPointTest is
                        ' reused, so both meshes share one vertex there; only an unmatched point
                        ' gets a new vertex.
                        vertID = GetNewVertexID(vtinsidePnt)
                        If vertID < 0 Then
                            tmpvtintPnt.Position = vtinsidePnt
                            tmpinsideVID = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                            AppendArray(commonAddedVBStatus, CType(0, Short))
                        Else
                            tmpinsideVID = vertID
                        End If

                        Dim vCount As Integer
                        Dim itriIndex As Integer
                        Dim edgpntID As Integer

                        vCount = 0
                        ' check loop
                        For itriIndex = 0 To 2        'make 3 vertices outside in 1 triangle
                            ReDim Preserve triVertID(vCount)
                            triVertID(vCount) = ibB(i * 3 + itriIndex)
                            vCount += 1

                            edgpntID = GetEdgePntID(isectPoolB(i), itriIndex + 1)

                            'if this face have a point on containing edge
                            If edgpntID > 0 Then
                                tmpvtintPnt.Position = isectPoolB(i)(edgpntID)
                                ' Edge points are looked up the same way, and vCount advances in
                                ' both branches, so the ring keeps every edge point whether it is
                                ' new or reused.
                                vertID = GetNewVertexID(tmpvtintPnt.Position)
                                ReDim Preserve triVertID(vCount)
                                If vertID < 0 Then
                                    triVertID(vCount) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(0, Short))
                                    vCount += 1
                                Else
                                    triVertID(vCount) = vertID
                                    vCount += 1
                                End If
                            End If
                        Next

                        ReDim Preserve triVertID(vCount)      'store first vertice
                        triVertID(vCount) = ibB(i * 3 + 0)

                        ReDim newindexbuf(UBound(triVertID) * 3 - 1)
                        For j = 0 To UBound(triVertID) - 1
                            newindexbuf(j * 3) = triVertID(j)
                            newindexbuf(j * 3 + 1) = triVertID(j + 1)
                            newindexbuf(j * 3 + 2) = tmpinsideVID
                        Next

                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########

                    Case 3 'total outside of triangle
                        Call AppendArray(tmplclSegmentIndexBuf, ibB, i * 3, 3)

                    Case 4 'with 1 edge only, easiest case

                        For edgeID1 = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolB(i), edgeID1)
                            If EdgeID > 0 Then
                                edgeID2 = edgeID1
                                Exit For
                            End If
                        Next
                        If EdgeID < 0 Then  'if edgeid not found then exit
                            Throw New Exception("invalid edgeid")
                        End If
                        tmpvtintPnt.Position = isectPoolB(i)(EdgeID)    '####### edge pnt exist = node needed
                        ' The single edge point is reused from the A pass when one matches;
                        ' otherwise it is added with status 0.
                        vertID = GetNewVertexID(tmpvtintPnt.Position)
                        If vertID < 0 Then
                            tmpinsideVIDt2 = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                            AppendArray(commonAddedVBStatus, CType(0, Short))
                        Else
                            tmpinsideVIDt2 = vertID
                        End If

                        ReDim newindexbuf(5)
                        Select Case edgeID2
                            Case 1
                                newindexbuf(0) = ibB(i * 3 + 0) 'add triangles in 3 node feasion
                                newindexbuf(1) = tmpinsideVIDt2
                                newindexbuf(2) = ibB(i * 3 + 2)
                                newindexbuf(3) = tmpinsideVIDt2
                                newindexbuf(4) = ibB(i * 3 + 1)
                                newindexbuf(5) = ibB(i * 3 + 2)

                            Case 2
                                newindexbuf(0) = ibB(i * 3 + 0)
                                newindexbuf(1) = ibB(i * 3 + 1)
                                newindexbuf(2) = tmpinsideVIDt2

                                newindexbuf(3) = ibB(i * 3 + 0)
                                newindexbuf(4) = tmpinsideVIDt2
                                newindexbuf(5) = ibB(i * 3 + 2)

                            Case 3
                                newindexbuf(0) = ibB(i * 3 + 0)
                                newindexbuf(1) = ibB(i * 3 + 1)
                                newindexbuf(2) = tmpinsideVIDt2

                                newindexbuf(3) = ibB(i * 3 + 1)
                                newindexbuf(4) = ibB(i * 3 + 2)
                                newindexbuf(5) = tmpinsideVIDt2

                        End Select
                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########

                    Case 5  'with 2 edges seems to be most usual and complicated case
                        Dim lineSegID(2) As Short
                        Dim edgePos(2) As Vector3
                        Dim segmentLineID As Integer
                        Dim ssegmentLine As Boolean

                        'loop to get 2 segments vertex
                        segmentLineID = -1
                        ' In this case the edge points are added as new vertices without the
                        ' GetNewVertexID lookup used in the other cases.
                        For k = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolB(i), k)
                            If EdgeID > 0 Then
                                tmpvtintPnt.Position = isectPoolB(i)(EdgeID)
                                lineSegID(k - 1) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                AppendArray(commonAddedVBStatus, CType(0, Short))
                                edgePos(k - 1) = tmpvtintPnt.Position
                            Else
                                segmentLineID = k
                                lineSegID(k - 1) = -1
                            End If
                        Next

                        ReDim newindexbuf(14)
                        Select Case segmentLineID
                            Case 1
                                ' B's positions are read from vbA because the merge shifted ibB
                                ' into vbA's index range, and the helper vertex below is tested
                                ' against mesh A.
                                ssegmentLine = LineLineIntersection(vbA(ibB(i * 3)).Position, edgePos(1), vbA(ibB(i * 3 + 1)).Position, edgePos(2), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    tmpinsideVIDt1 = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshA), Short))

                                    newindexbuf(0) = lineSegID(2)
                                    newindexbuf(1) = ibB(i * 3 + 0)
                                    newindexbuf(2) = tmpinsideVIDt1

                                    newindexbuf(3) = ibB(i * 3 + 0)
                                    newindexbuf(4) = ibB(i * 3 + 1)
                                    newindexbuf(5) = tmpinsideVIDt1

                                    newindexbuf(6) = ibB(i * 3 + 1)
                                    newindexbuf(7) = lineSegID(1)
                                    newindexbuf(8) = tmpinsideVIDt1

                                    newindexbuf(9) = lineSegID(1)
                                    newindexbuf(10) = lineSegID(2)
                                    newindexbuf(11) = tmpinsideVIDt1

                                    newindexbuf(12) = ibB(i * 3 + 2)
                                    newindexbuf(13) = lineSegID(2)
                                    newindexbuf(14) = lineSegID(1)

                                Else    'no intersection case
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibB(i * 3 + 0)
                                    newindexbuf(1) = ibB(i * 3 + 1)
                                    newindexbuf(2) = lineSegID(2)
                                    newindexbuf(3) = ibB(i * 3 + 1)
                                    newindexbuf(4) = lineSegID(1)
                                    newindexbuf(5) = lineSegID(2)

                                    newindexbuf(6) = lineSegID(1)
                                    newindexbuf(7) = ibB(i * 3 + 2)
                                    newindexbuf(8) = lineSegID(2)

                                End If

                            Case 2
                                ssegmentLine = LineLineIntersection(vbA(ibB(i * 3 + 1)).Position, edgePos(2), vbA(ibB(i * 3 + 2)).Position, edgePos(0), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    tmpinsideVIDt1 = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshA), Short))

                                    newindexbuf(0) = lineSegID(0)
                                    newindexbuf(1) = ibB(i * 3 + 1)
                                    newindexbuf(2) = tmpinsideVIDt1

                                    newindexbuf(3) = ibB(i * 3 + 1)
                                    newindexbuf(4) = ibB(i * 3 + 2)
                                    newindexbuf(5) = tmpinsideVIDt1

                                    newindexbuf(6) = ibB(i * 3 + 2)
                                    newindexbuf(7) = lineSegID(2)
                                    newindexbuf(8) = tmpinsideVIDt1

                                    newindexbuf(9) = lineSegID(2)
                                    newindexbuf(10) = lineSegID(0)
                                    newindexbuf(11) = tmpinsideVIDt1

                                    newindexbuf(12) = ibB(i * 3 + 0)
                                    newindexbuf(13) = lineSegID(0)
                                    newindexbuf(14) = lineSegID(2)
                                Else    'no intersection case
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibB(i * 3 + 0)
                                    newindexbuf(1) = lineSegID(0)
                                    newindexbuf(2) = lineSegID(2)

                                    newindexbuf(3) = lineSegID(0)
                                    newindexbuf(4) = ibB(i * 3 + 2)
                                    newindexbuf(5) = lineSegID(2)

                                    newindexbuf(6) = lineSegID(0)
                                    newindexbuf(7) = ibB(i * 3 + 1)
                                    newindexbuf(8) = ibB(i * 3 + 2)
                                End If

                            Case 3
                                ssegmentLine = LineLineIntersection(vbA(ibB(i * 3 + 0)).Position, edgePos(1), vbA(ibB(i * 3 + 2)).Position, edgePos(0), resultVtPos1)

                                If ssegmentLine Then
                                    tmpvtintPnt.Position = resultVtPos1
                                    tmpinsideVIDt1 = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(PointMeshTest(resultVtPos1, mMeshA), Short))

                                    newindexbuf(0) = lineSegID(1)
                                    newindexbuf(1) = ibB(i * 3 + 2)
                                    newindexbuf(2) = tmpinsideVIDt1

                                    newindexbuf(3) = ibB(i * 3 + 2)
                                    newindexbuf(4) = ibB(i * 3 + 0)
                                    newindexbuf(5) = tmpinsideVIDt1

                                    newindexbuf(6) = ibB(i * 3 + 0)
                                    newindexbuf(7) = lineSegID(0)
                                    newindexbuf(8) = tmpinsideVIDt1

                                    newindexbuf(9) = lineSegID(0)
                                    newindexbuf(10) = lineSegID(1)
                                    newindexbuf(11) = tmpinsideVIDt1

                                    newindexbuf(12) = ibB(i * 3 + 1)
                                    newindexbuf(13) = lineSegID(1)
                                    newindexbuf(14) = lineSegID(0)
                                Else
                                    ReDim newindexbuf(8)

                                    newindexbuf(0) = ibB(i * 3 + 0)
                                    newindexbuf(1) = lineSegID(0)
                                    newindexbuf(2) = ibB(i * 3 + 2)
                                    newindexbuf(3) = lineSegID(0)
                                    newindexbuf(4) = lineSegID(1)
                                    newindexbuf(5) = ibB(i * 3 + 2)
                                    newindexbuf(6) = lineSegID(0)
                                    newindexbuf(7) = ibB(i * 3 + 1)
                                    newindexbuf(8) = lineSegID(1)
                                End If
                        End Select
                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########

                    Case 6 'with 3 segment line intersecting into 1 node
                        Dim LineNodeID(2) As Short
                        For edgeID1 = 1 To 3
                            EdgeID = GetEdgePntID(isectPoolB(i), edgeID1)
                            If EdgeID > 0 Then
                                tmpvtintPnt.Position = isectPoolB(i)(EdgeID)
                                vertID = GetNewVertexID(tmpvtintPnt.Position)

                                If vertID < 0 Then
                                    LineNodeID(edgeID1 - 1) = AppendArray(commonAddedVB, tmpvtintPnt) + VBIDShift
                                    AppendArray(commonAddedVBStatus, CType(0, Short))
                                Else
                                    LineNodeID(edgeID1 - 1) = vertID
                                End If
                            Else
                                Throw New Exception("Fail in face segmentation case 6")
                            End If
                        Next

                        ReDim newindexbuf(11)
                        newindexbuf(0) = ibB(i * 3 + 0)
                        newindexbuf(1) = LineNodeID(0)
                        newindexbuf(2) = LineNodeID(2)

                        newindexbuf(3) = LineNodeID(0)
                        newindexbuf(4) = LineNodeID(1)
                        newindexbuf(5) = LineNodeID(2)

                        newindexbuf(6) = LineNodeID(0)
                        newindexbuf(7) = ibB(i * 3 + 1)
                        newindexbuf(8) = LineNodeID(1)

                        newindexbuf(9) = LineNodeID(1)
                        newindexbuf(10) = ibB(i * 3 + 2)
                        newindexbuf(11) = LineNodeID(2)

                        AppendArray(tmplclSegmentIndexBuf, newindexbuf)   '###########


                    ' As in the A pass, any other code appends nothing and drops the face.
                    Case Else
                End Select
            Else
                AppendArray(tmplclSegmentIndexBuf, ibB, i * 3, 3)   '###########
            End If
        Next

        ' Like ibA, ibB is valid only once commonAddedVB has been appended to vbA.
        ibB = tmplclSegmentIndexBuf.Clone

    End Sub
#Region "helper functions"

    ''' <summary>
    ''' here is the helper function
    ''' </summary>
    Private Function GetNorm(ByVal V1 As Vector3, ByVal V2 As Vector3, ByVal V3 As Vector3) As Vector3
        ' Returns the cross product of V2-V1 and V3-V1. Its length is twice the triangle's area
        ' and its direction follows the winding, so (0,0,0), (1,0,0), (0,1,0) gives (0,0,1).
        Dim v12 As Vector3
        Dim v13 As Vector3

        v12 = V2 - V1
        v13 = V3 - V1
        Return Vector3.Cross(v12, v13)
    End Function

    '############################################################################################
    Private Function GetNorm(ByVal V1norm As Vector3, ByVal V2norm As Vector3) As Vector3
        ' Averages two normals without renormalizing the result.
        Return 0.5 * (V1norm + V2norm)
    End Function

    '############################################################################################
    Private Function GetNorm(ByVal V1ID As Integer, ByVal V2ID As Integer, ByVal V3ID As Integer, ByRef ib() As Short, ByRef vb() As CustomVertex.PositionNormalColored) As Vector3
        ' The three arguments are positions in ib, not vertex indices, so each one is looked up
        ' through ib before vb is read.
        Dim v1 As Vector3
        Dim v2 As Vector3
        Dim v3 As Vector3

        v1 = vb(ib(V1ID)).Position
        v2 = vb(ib(V2ID)).Position
        v3 = vb(ib(V3ID)).Position

        Return GetNorm(v1, v2, v3)
    End Function

    '############################################################################################
    Private Function GetNorm(ByVal V1ID As Integer, ByVal V2ID As Integer, ByRef ib() As Short, ByRef vb() As CustomVertex.PositionNormalColored) As Vector3
        ' Uses the same lookup through ib, averaging the two vertices' stored normals.
        Dim v1 As Vector3
        Dim v2 As Vector3

        v1 = vb(ib(V1ID)).Normal
        v2 = vb(ib(V2ID)).Normal

        Return GetNorm(v1, v2)

    End Function


    '############################################################################################
    Private Function GetNewVertexID(ByVal pos As Vector3) As Integer
        ' Returns the final vertex index of the first added vertex that PointPointTest matches
        ' with pos. It returns -1 when nothing matches or nothing has been added yet.
        Dim i As Integer
        If commonAddedVB Is Nothing Then Return -1
        For i = 0 To commonAddedVB.Length - 1
            If PointPointTest(pos, commonAddedVB(i).Position) Then
                Return VBIDShift + i
            End If
        Next
        Return -1
    End Function
#End Region

    '############################################################################################
    Private Sub Reducebuffer(ByRef ib() As Short, ByRef vb() As CustomVertex.PositionNormalColored)
        ' Drops vertices that no index refers to and renumbers ib to match, keeping the remaining
        ' vertices in their original order. If ib is empty, vb becomes Nothing.
        Dim vertIDtable(vb.Length - 1) As Integer
        Dim vertUseTable(vb.Length - 1) As Boolean
        Dim vertID As Integer
        Dim revvb() As CustomVertex.PositionNormalColored
        Dim i As Integer
        Dim j As Integer
        ' Marks each vertex used by at least one index; an index outside vb raises an exception
        ' here.
        For i = 0 To ib.Length - 1
            vertUseTable(ib(i)) = True
        Next

        vertID = 0
        revvb = Nothing

        ' Example: five vertices with only 0, 2 and 4 used give revvb = v0, v2, v4 and the map 0
        ' to 0, 2 to 1, 4 to 2.
        For j = 0 To vb.Length - 1
            If vertUseTable(j) Then
                ReDim Preserve revvb(vertID)
                revvb(vertID) = vb(j)
                vertIDtable(j) = vertID
                vertID += 1
            End If
        Next

        ' Indices are rewritten through the map; every index was marked above, so each has a valid
        ' entry.
        For i = 0 To ib.Length - 1
            ib(i) = vertIDtable(ib(i))
        Next

        vb = revvb

    End Sub

    '############################################################################################
    ''' <summary>
    ''' This function will calculate normals
    ''' normal of each vertex is the average of the normals of the faces that use it
    ''' </summary>
    ''' <param name="ib"></param>
    ''' <param name="vb"></param>
    Private Sub ComputeNormals(ByRef ib() As Short, ByRef vb() As CustomVertex.PositionNormalColored)
        ' Sets each vertex normal to the normalized sum of the cross-product normals of the faces
        ' using that vertex. The face normals are not normalized first, so larger faces weigh
        ' more.
        Dim i As Integer
        Dim j As Integer
        Dim normstore() As Vector3
        Dim normcount() As Integer
        Dim norm() As Vector3


        ReDim normstore(vb.Length - 1)
        ReDim normcount(vb.Length - 1)
        ReDim norm(ib.Length / 3 - 1)

        For i = 0 To ib.Length / 3 - 1
            ' Each face's normal is added to all three of its vertices, and their use counts go up
            ' by one.
            norm(i) = GetNorm(vb(ib(i * 3 + 0)).Position, vb(ib(i * 3 + 1)).Position, vb(ib(i * 3 + 2)).Position)

            For j = 0 To 2
                normstore(ib(i * 3 + j)) += norm(i)
                normcount(ib(i * 3 + j)) += 1
            Next
        Next

        For i = 0 To vb.Length - 1
            ' Dividing by the count does not change the direction that Normalize keeps. A vertex
            ' used by no face would have a count of zero, which is why callers run Reducebuffer
            ' first.
            vb(i).Normal = (1 / normcount(i)) * normstore(i)
            vb(i).Normal.Normalize()
        Next
    End Sub

End Module
