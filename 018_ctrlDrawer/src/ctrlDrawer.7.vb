' Turns the closed 2D segment profiles held in mSeg into text commands for an external solid
' modeler, and also saves, resets and checks the design and turns its view. Both script builders
' first call SortSegment to order an object's segments into one closed chain. Each segment then
' writes its own numbered sub-edges, and the builder gathers their names into a wire-body list
' sent in short pieces. GenerateExtrudeObjectInTP goes on to sweep that profile into a named
' solid, names its surfaces, and rotates it to match mRotationAxis and mNorm. Drawing helpers,
' file output and view rotation share the module-level pools and flags and finish by invalidating
' picCanvas.
#Region "Imports namespace"
Imports clsTPBasicClass.clsTPBasicClass
Imports System.IO
Imports MathTool
#End Region

Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region " Code added by the UserControl Designer "

#Region " Designer Variable Declarations "
#End Region


#End Region

    'Top Drawer specific

    'Drawing canvas specific




#Region "Build Objects"
    'Purpose: write the script that constructs the sheet body
    Private Sub BuildObjectSheet_Wirebody(ByRef DDE As clsTPBasicClass.clsTPBasicClass, ByVal objID As Integer, _
                                    Optional ByVal sheetName As String = "sheet", Optional ByVal reverse As Boolean = False, _
                                    Optional ByVal MajorObj As Boolean = True, Optional ByVal MajorObjID As Integer = -1)
        Dim i, j As Integer
        Dim newCnt As Integer = 0

        Dim idx1, idx2 As Integer

        Dim edgeCnt() As Integer
        Dim Pnt1 As PointF
        Dim seg1, seg2, seg As cSegment
        Dim cmd As String

        Dim edgeNm As String

        Dim l As New Collection

        Dim EndPnt1, EndPnt2 As PointF
        Dim penZheight, lensZheight As Double
        Dim factor1, minZheight, maxZheight, SegZheight As Double

        Dim s As Collection
        ' SortSegment needs at least one segment carrying objID, and that object's segments must
        ' close into one chain.
        s = SortSegment(objID)


        'Now figure out the major and minor objects
        seg1 = Nothing
        seg2 = Nothing

        ' A minor object is scaled against the major object's central heights. For example, if the
        ' major heights are 2 and 10 and this object's are 4 and 6, then maxZheight is 10,
        ' minZheight is 2, SegZheight is 4 and factor1 is 8/2 = 4.
        If Not MajorObj Then
            GetCentralSegments(MajorObjID, seg1, seg2)
            penZheight = seg1.GetYvalue(0)
            lensZheight = seg2.GetYvalue(0)
            maxZheight = Math.Max(penZheight, lensZheight)
            minZheight = Math.Min(penZheight, lensZheight)

            'now taking care of the current settings
            GetCentralSegments(objID, seg1, seg2)
            penZheight = seg1.GetYvalue(0)
            lensZheight = seg2.GetYvalue(0)
            SegZheight = Math.Min(penZheight, lensZheight)
            factor1 = (maxZheight - minZheight) / Math.Abs((penZheight - lensZheight))
        End If


        'include the central sheet
        GetCentralSegments(objID, seg1, seg2)
        penZheight = seg1.GetYvalue(0)
        lensZheight = seg2.GetYvalue(0)

        Dim secnd As Boolean = True 'false if start with lens
        Dim fstCnt, scndCnt As Integer
        ' Finds whichever central segment comes first in the sorted loop. It collects the segments
        ' from there up to and including the other central segment, then appends a line at x = 0
        ' from the last central height back to the first. This turns the partial chain in l into a
        ' closed outline.
        For idx1 = 1 To s.Count
            seg = s(idx1)
            If seg Is seg1 Then
                l.Add(seg)

                For idx2 = idx1 + 1 To s.Count
                    seg = s(idx2)
                    If seg Is seg2 Then
                        l.Add(seg)
                        Dim s2 As cSegment = seg

                        ' The closing line is built from the matched segment's TransformMatrix, so
                        ' it lies in that segment's local frame.
                        Dim ods As Drawing2D.Matrix = s2.TransformMatrix
                        Dim sp2 As cLine = New cLine(ods)
                        s2.TransformMatrix = ods

                        ' These end points use ID -1 and are created here only; they are not added
                        ' to mSegPnt.
                        sp2.StartSegPnt = New cSegmentPoint(-1)
                        sp2.StartSegPnt.Position = New PointF(0, lensZheight)
                        sp2.EndSegPnt = New cSegmentPoint(-1)
                        sp2.EndSegPnt.Position = New PointF(0, penZheight)
                        l.Add(sp2)
                        Exit For
                    Else
                        l.Add(seg)
                    End If
                Next

                Exit For
            ElseIf seg Is seg2 Then
                ' secnd records that the walk started at seg2 instead of seg1.
                secnd = False
                l.Add(seg)

                For idx2 = idx1 + 1 To s.Count
                    seg = s(idx2)
                    If seg Is seg1 Then
                        l.Add(seg)
                        Dim s2 As cSegment = seg

                        Dim ods As Drawing2D.Matrix = s2.TransformMatrix
                        Dim sp2 As cLine = New cLine(ods)
                        s2.TransformMatrix = ods

                        sp2.StartSegPnt = New cSegmentPoint(-1)
                        sp2.StartSegPnt.Position = New PointF(0, penZheight)
                        sp2.EndSegPnt = New cSegmentPoint(-1)
                        sp2.EndSegPnt.Position = New PointF(0, lensZheight)
                        l.Add(sp2)
                        Exit For
                    Else
                        l.Add(seg)
                    End If
                Next

                Exit For
            End If
        Next
        edgeCnt = Nothing

        cmd = ""

        ' Each segment of nonzero length gets its neighbours' joining points: the previous
        ' segment's end and the next segment's start, wrapping at both ends. With four items, for
        ' example, item 1 takes its points from items 4 and 2, and item 4 takes them from items 3
        ' and 1.
        For idx2 = 1 To l.Count
            edgeNm = "edge" & newCnt

            seg = l(idx2)
            ' Zero-length segments are skipped and do not advance newCnt, so the edge names stay
            ' contiguous from edge0. They can still act as neighbours in the lookup below.
            If seg.Length > 0 Then
                'specify the vertexes of the edge
                If idx2 = 1 Then
                    seg1 = l(l.Count)
                    EndPnt1 = seg1.EndSegPnt.Position
                    seg1 = l(2)
                    EndPnt2 = seg1.StartSegPnt.Position
                ElseIf idx2 = l.Count Then
                    seg1 = l(l.Count - 1)
                    EndPnt1 = seg1.EndSegPnt.Position
                    seg1 = l(1)
                    EndPnt2 = seg1.StartSegPnt.Position
                Else
                    seg1 = l(idx2 - 1)
                    EndPnt1 = seg1.EndSegPnt.Position
                    seg1 = l(idx2 + 1)
                    EndPnt2 = seg1.StartSegPnt.Position
                End If

                ' edgeCnt(k) holds how many sub-edges the segment defined under edgeNm. The loop
                ' that builds the list assumes those sub-edges are named edgeNm-1 through
                ' edgeNm-count.
                ReDim Preserve edgeCnt(newCnt)
                If MajorObj Then
                    edgeCnt(newCnt) = seg.GenerateEdge_wirebody(DDE, edgeNm, mUnit, EndPnt1, EndPnt2, False, 0, 0, 1, 0)
                Else
                    edgeCnt(newCnt) = seg.GenerateEdge_wirebody(DDE, edgeNm, mUnit, EndPnt1, EndPnt2, True, maxZheight, minZheight, factor1, SegZheight)
                End If

                newCnt += 1
            End If

        Next
        'Create the sheet object
        cmd = "(define " & sheetName & " (wire-body (list "
        DDE.SendCommand(cmd)


        cmd = ""
        For i = 0 To newCnt - 1
            For j = 1 To edgeCnt(i)
                cmd = cmd & "edge" & i & "-" & j & " "

                ' The command is flushed once it exceeds 64 characters, so each send stays short.
                ' The pieces only form valid syntax when taken together.
                If cmd.Length > 64 Then
                    DDE.SendCommand(cmd)
                    cmd = ""
                End If
            Next
        Next
        ' The three parentheses close the list, the wire-body and the define.
        cmd = cmd & ")))"
        DDE.SendCommand(cmd)
    End Sub

    Public Function GenerateExtrudeObjectInTP(ByVal objID As Integer, ByVal length As Single, Optional ByVal objnm As String = "") As String
        ' This client is created per call and closed on both return paths below.
        Dim DDE As New clsTPBasicClass.clsTPBasicClass(True, True)


        Dim newCnt As Integer = 0

        Dim i, j As Integer

        Dim edgeCnt() As Integer
        Dim seg As cSegment
        Dim cmd As String
        Dim edgeNm As String
        Dim s As Collection
        s = SortSegment(objID)

        edgeCnt = Nothing
        For i = 1 To s.Count
            edgeNm = "edge" & newCnt

            seg = s(i)
            ' As in the wire-body builder, zero-length segments write no edge and take no index.
            If seg.Length > 0 Then
                ReDim Preserve edgeCnt(newCnt)
                edgeCnt(newCnt) = seg.GenerateEdge(DDE, edgeNm, mUnit, False)
                newCnt += 1
            End If
        Next


        cmd = ""
        ' With no name given, objID 7, for example, yields the name Object 7.
        If objnm = "" Then objnm = "Object " & objID
        ' Backslashes are doubled and quotes escaped before wrapping the name in quotes. A name
        ' such as A"B therefore becomes "A\"B".
        Dim quotedNm As String = """" & objnm.Replace("\", "\\").Replace("""", "\""") & """"
        ' Any entity already holding this name is deleted first, so regenerating the object
        ' replaces it instead of adding a second one.
        cmd = "(entity:delete (entity:get-by-name " & quotedNm & "))"
        DDE.SendCommand(cmd)
        ' The planar sheet wraps the wire-body, so four closing parentheses are needed at the end.
        cmd = "(define sheet (sheet:planar-wire (wire-body (list "
        DDE.SendCommand(cmd)


        cmd = ""
        For i = 0 To newCnt - 1
            For j = 1 To edgeCnt(i)
                cmd = cmd & "edge" & i & "-" & j & " "

                If cmd.Length > 64 Then
                    DDE.SendCommand(cmd)
                    cmd = ""
                End If
            Next
        Next
        cmd = cmd & "))))"
        DDE.SendCommand(cmd)

        ' The sheet is shifted back by half the sweep before sweeping, which centres the solid on
        ' the profile plane. For example, with length 2 and mUnit 1, the shift is -10 and the
        ' sweep is 20, so the solid spans -10 to 10 in y.
        cmd = "(define trans (transform:translation (gvector 0 " & _CStr(-length * 10 ^ mUnit / 2) & " 0)))"
        DDE.SendCommand(cmd)
        cmd = "(entity:transform sheet trans)"
        DDE.SendCommand(cmd)

        ' Face index 0 of the sheet body is swept along the y vector.
        cmd = "(define sweep (sweep:law (tools:face-in-body 0 sheet) (gvector 0 " & _CStr(length * 10 ^ mUnit) & " 0)))"
        DDE.SendCommand(cmd)
        ' The swept solid takes the quoted name, and the later lookups by name rely on it.
        cmd = "(property:apply-name sweep " & quotedNm & ")"
        DDE.SendCommand(cmd)

        'now assign the surface boundary condition
        Dim segItm As cSegment
        ' Only segments of this object are visited. A segment is skipped only when it has neither
        ' a surface property (empty or <None>) nor a name.
        For Each segItm In mSeg
            If segItm.ObjectID = objID Then
                If segItm.SurfPropProperty = "" OrElse segItm.SurfPropProperty = "<None>" Then
                    If segItm.Name = "" Then
                        Continue For
                    End If
                End If

                'figure out the global location of the surface
                Dim oM As Drawing2D.Matrix = segItm.GetGlobaltoLocalConversionMatrix
                ' basept is the midpoint of the segment's end points after they are transformed by
                ' its conversion matrix.
                Dim pnts(1) As PointF
                pnts(0) = segItm.StartSegPnt.Position
                pnts(1) = segItm.EndSegPnt.Position
                oM.TransformPoints(pnts)
                Dim basept As PointF = New PointF((pnts(0).X + pnts(1).X) / 2, (pnts(0).Y + pnts(1).Y) / 2)

                Dim r As New c2DRay
                Dim surfCnt As Integer
                Dim segidx As Integer
                surfCnt = 0
                segidx = 0

                Dim bOK As Boolean
                Dim nmall As String = ""

                'get a ray going in y axis
                If TypeOf segItm Is cLine Then
                    r.Origin = New MathTool.struPoint(basept.X, basept.Y + 0.01)
                    r.Direction = New MathTool.struPoint(0, -1)
                    ' A line gets a single call over its transformed end points with index 0.
                    ApplyNameSurfaceProperty(DDE, pnts(0), pnts(1), segItm, surfCnt, objnm, 0, 0, True)
                ElseIf TypeOf segItm Is cSpline Then
                    Dim spln As cSpline = segItm
                    ' For a faceted spline, each consecutive pair of facet points is named, and
                    ' surfCnt counts only successful calls, so it serves as the next index.
                    If spln.IsFaceted Then
                        surfCnt = 0
                        Dim allPnts() As PointF = spln.GetLocalFacetedCurve
                        For ii As Integer = 0 To allPnts.Length - 2
                            bOK = ApplyNameSurfaceProperty(DDE, allPnts(ii), allPnts(ii + 1), spln, surfCnt, objnm, 0, 0, True)
                            If bOK Then surfCnt += 1
                        Next
                    ElseIf spln.IsFresnel Then
                        ' In a Fresnel curve, consecutive points whose X values differ by less
                        ' than 1e-5 mark a vertical step. For each step, the sloped run before it
                        ' is named once, at its middle pair, and then the step itself is named.
                        Dim allPnts() As PointF = spln.GetLocalFresnelCurve
                        Dim currpos As Integer
                        currpos = 0
                        surfCnt = 0

                        For ii As Integer = 0 To UBound(allPnts) - 1
                            If dist(CDbl(allPnts(ii).X), CDbl(allPnts(ii + 1).X)) < 0.00001 Then
                                'first facet
                                If ii = 0 Then
                                    bOK = ApplyNameSurfaceProperty(DDE, allPnts(0), allPnts(1), spln, surfCnt, objnm, 0, 0, True)
                                    If bOK Then surfCnt += 1

                                    currpos = 1
                                Else
                                    'second and on
                                    segidx = CInt(Fix(((currpos + ii) / 2)))

                                    bOK = ApplyNameSurfaceProperty(DDE, allPnts(segidx), allPnts(segidx + 1), spln, surfCnt, objnm, 0, 0, True)
                                    If bOK Then surfCnt += 1

                                    bOK = ApplyNameSurfaceProperty(DDE, allPnts(ii), allPnts(ii + 1), spln, surfCnt, objnm, 0, 0, True)
                                    If bOK Then surfCnt += 1

                                    currpos = ii + 1
                                End If
                            End If
                        Next

                        ' The run after the last step is named at its middle. For example, with
                        ' UBound 10 and currpos 7, segidx is 8 and pair (8,9) is named.
                        If currpos < UBound(allPnts) Then
                            segidx = CInt(Fix(((currpos + UBound(allPnts)) / 2)))
                            ApplyNameSurfaceProperty(DDE, allPnts(segidx), allPnts(segidx + 1), spln, surfCnt, objnm, 0, 0, True)
                        End If
                    Else
                        Dim allPnts() As PointF = spln.GetLocalCurve
                        'figure out which segment the initial ray is passing thru
                        'Then determine the orientation
                        surfCnt = 0
                        ' If the curve starts with a vertical pair, that pair is named with index
                        ' 0 and surfCnt becomes 1. The loop below then exits at its first crossing
                        ' without naming anything.
                        If dist(CDbl(allPnts(0).X), CDbl(allPnts(1).X)) < 0.00001 Then
                            'first facet
                            ApplyNameSurfaceProperty(DDE, allPnts(0), allPnts(1), spln, surfCnt, objnm, 0, 0, True)
                            surfCnt += 1
                        End If

                        For ii As Integer = 0 To allPnts.Length - 2
                            ' A pair crosses basept.X when its two X offsets have opposite signs
                            ' or one is zero. For example, with basept.X 3 and point X values 2
                            ' and 4, the product is -1. The first such pair is named with index
                            ' -1.
                            If (allPnts(ii).X - basept.X) * (allPnts(ii + 1).X - basept.X) <= 0 Then
                                If surfCnt <> 0 Then Exit For
                                ApplyNameSurfaceProperty(DDE, allPnts(ii), allPnts(ii + 1), spln, -1, objnm, 0, 0, True)

                                Exit For
                            End If
                        Next
                    End If

                End If
            End If
        Next

        ' The solid is turned to match the rotation axis. For the X axis, it rotates 90 degrees
        ' about y, and a second 90-degree turn about x is added only when the rotated unit Y is
        ' neither parallel nor anti-parallel to mNorm.
        If mRotationAxis = struVector.UnitX Then
            'first rotate around y axis 90 deg
            cmd = "(define trans1 (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
            DDE.SendCommand(cmd)

            Dim tm As New cTransformMatrix
            tm.RotateY(90)
            Dim v1 As struVector = struVector.UnitY

            Dim v2 As struVector = v1.Transform(tm)
            If Not struVector.IsAntiParallel(v2, mNorm) AndAlso Not struVector.IsParallel(v2, mNorm) Then
                'second rot around x axis
                cmd = "(define trans2 (transform:rotation (position 0 0 0) (gvector 1 0 0) 90))"
                DDE.SendCommand(cmd)
                cmd = "(define trans (transform:compose trans1 trans2))"
                DDE.SendCommand(cmd)
            Else
                ' set! rebinds the name trans, which the translation step above already defined,
                ' so the final transform command below always has a binding.
                cmd = "(set! trans trans1)"
                DDE.SendCommand(cmd)
            End If
        ElseIf mRotationAxis = struVector.UnitY Then
            'first rotate around x axis -90 deg
            cmd = "(define trans1 (transform:rotation (position 0 0 0) (gvector 1 0 0) -90))"
            DDE.SendCommand(cmd)

            Dim tm As New cTransformMatrix
            tm.RotateX(-90)
            Dim v1 As struVector = struVector.UnitY

            Dim v2 As struVector = v1.Transform(tm)
            ' The same test as in the X case decides whether the -90-degree turn about x is
            ' followed by a 90-degree turn about y.
            If Not struVector.IsAntiParallel(v2, mNorm) AndAlso Not struVector.IsParallel(v2, mNorm) Then
                'second rot around y axis
                cmd = "(define trans2 (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
                DDE.SendCommand(cmd)
                cmd = "(define trans (transform:compose trans1 trans2))"
                DDE.SendCommand(cmd)

            Else
                cmd = "(set! trans trans1)"
                DDE.SendCommand(cmd)
            End If
        Else
            Dim v1 As struVector = struVector.UnitY
            ' In this case a single 90-degree turn about z is used. When unit Y already lines up
            ' with mNorm, no transform is sent and the method returns early after closing the
            ' client.
            If Not struVector.IsAntiParallel(v1, mNorm) AndAlso Not struVector.IsParallel(v1, mNorm) Then
                cmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 90))"
                DDE.SendCommand(cmd)
            Else
                DDE.CloseDDE()
                Return objnm
            End If


        End If
        ' The entity is looked up by its applied name.
        cmd = "(entity:transform (entity:get-by-name " & quotedNm & ") trans)"
        DDE.SendCommand(cmd)


        DDE.CloseDDE()
        Return objnm
    End Function

    ''' <summary>
    ''' Starts from the first segment in mSeg with objID. It then repeatedly appends the segment
    ''' whose start point ID matches the current end point ID, stopping when the chain reaches the
    ''' first start point again. The While only ends when such a closed chain exists.
    ''' </summary>
    Private Function SortSegment(ByVal objID As Integer) As Collection
        Dim s As New Collection
        Dim seg As cSegment
        Dim s1 As cSegment = Nothing
        ' Collection order decides which segment heads the chain.
        For Each seg In mSeg
            If seg.ObjectID = objID Then
                s1 = seg
                Exit For
            End If
        Next

        Dim pntID As Integer
        pntID = s1.StartSegPnt.ID
        s.Add(s1)

        While s1.EndSegPnt.ID <> pntID
            For i As Integer = 1 To mSeg.Count
                seg = mSeg(i)
                If seg.StartSegPnt.ID = s1.EndSegPnt.ID And seg.ObjectID = objID Then
                    s.Add(seg)
                    s1 = seg
                    Exit For
                End If
            Next
        End While

        Return s
    End Function
#End Region

#Region "Ray Trace system"
    ''' <summary>
    ''' Flags that a ray trace is needed, updates the pickup segment points and requests a repaint.
    ''' </summary>
    Public Sub ReTrace()
        mNeedraytrace = True
        UpdatePickupSegPnts()
        picCanvas.Invalidate()
    End Sub

#End Region

#Region "Privates"
    ''' <summary>
    ''' Linear search by ID. It returns Nothing when no entry matches, and the GoTo skips that
    ''' return when one does.
    ''' </summary>
    Private Function GetObject(ByVal ID As Integer) As cObjectInfo
        Dim objInfo As cObjectInfo
        Dim obj As cObjectInfo

        For Each obj In mObjData
            If obj.ID = ID Then
                objInfo = obj
                GoTo OUTT
            End If
        Next

        Return Nothing

OUTT:
        Return objInfo
    End Function

    ''' <summary>
    ''' The arrowhead is drawn at the midpoint of the ray with a fixed length of 5.
    ''' </summary>
    Private Sub DrawRayArrow(ByVal g As Graphics, ByVal sPnt As Point, ByVal ePnt As Point)
        Dim p As Pen

        Dim mdPnt As Point
        mdPnt = New Point((sPnt.X + ePnt.X) / 2, (sPnt.Y + ePnt.Y) / 2)
        p = New Pen(mRayColor, mRayWidth)

        DrawArrow(g, sPnt, mdPnt, p, 5)
    End Sub

    ''' <summary>
    ''' The angle is measured clockwise from screen-up, because screen y grows downward. For
    ''' example, sPnt (0,10) and ePnt (10,10) give Atan2(10,0), which is 90 degrees. The 5-pixel
    ''' template is scaled, rotated by that angle and moved to ePnt.
    ''' </summary>
    Private Sub DrawArrow(ByVal g As Graphics, ByVal sPnt As Point, ByVal ePnt As Point, ByVal p As Pen, ByVal Length As Integer)
        Dim pCnt As Point = ePnt
        Dim mat As New Drawing2D.Matrix
        Dim angle As Single
        angle = Math.Atan2(ePnt.X - sPnt.X, sPnt.Y - ePnt.Y)
        angle = angle * 180 / Math.PI
        mat.Translate(pCnt.X, pCnt.Y)
        mat.Rotate(angle)
        Dim pts() As Point
        ' Clone gives a separate array, so scaling leaves the mArrow template unchanged.
        pts = mArrow.Clone

        'scale from 5 pixel length to Length pixel length
        Dim factor As Single
        ' For example, Length 10 gives factor 2, doubling every template coordinate.
        factor = Length / 5
        For i As Integer = 0 To pts.Length - 1
            pts(i).X = pts(i).X * factor
            pts(i).Y = pts(i).Y * factor
        Next

        mat.TransformPoints(pts)
        g.DrawLines(p, pts)
    End Sub


#End Region

    ''' <summary>
    ''' Overwrites fName as ASCII text. Tagged header sections, each followed by a single value
    ''' line, come first, then every pool in a fixed order.
    ''' </summary>
    Public Sub SaveFile(ByVal fName As String)
        Dim t As StreamWriter

        t = New StreamWriter(fName, False, System.Text.Encoding.ASCII)

        Dim outstring As String
        outstring = ""

        outstring = "[ScreenLocation]"
        t.WriteLine(outstring)
        outstring = _CStr(mLocation.X) & "," & _CStr(mLocation.Y)
        t.WriteLine(outstring)

        outstring = "[ScreenSize]"
        t.WriteLine(outstring)
        outstring = _CStr(mSize.Width) & "," & _CStr(mSize.Height)
        t.WriteLine(outstring)

        outstring = "[EnvRI]"
        t.WriteLine(outstring)
        outstring = _CStr(mEnvRI)
        t.WriteLine(outstring)

        outstring = "[Unit]"
        t.WriteLine(outstring)
        t.WriteLine(CStr(mUnit))

        outstring = "[RotationAxis]"
        t.WriteLine(outstring)
        t.WriteLine(CStr(SymmetricAxis))

        outstring = "[NormalAxis]"
        t.WriteLine(outstring)
        t.WriteLine(mNorm.ToString)

        outstring = "[UpAxis]"
        t.WriteLine(outstring)
        t.WriteLine(mUp.ToString)

        outstring = "[RotationAxisDirection]"
        t.WriteLine(outstring)
        t.WriteLine(CStr(mRotationAxisDir))

        Dim i, j As Integer

        For i = 1 To mSegPnt.Count
            Dim s As cSegmentPoint
            s = mSegPnt(i)
            outstring = s.ToString
            ' Write adds no line break, so each ToString must end its own lines.
            t.Write(outstring)
        Next

        For j = 1 To mSeg.Count
            Dim s As cSegment
            s = mSeg(j)
            outstring = s.ToString
            t.Write(outstring)
        Next

        For j = 1 To mObjData.Count
            Dim obj As cObjectInfo
            obj = mObjData(j)
            outstring = obj.ToString
            t.Write(outstring)
        Next

        For j = 1 To mVariablePool.Count
            Dim v As cVariableItem
            v = mVariablePool(j)
            outstring = v.ToString
            t.Write(outstring)
        Next

        For j = 1 To mPickupPool.Count
            Dim p As cPickupItem
            p = mPickupPool(j)
            outstring = p.ToString
            t.Write(outstring)
        Next

        For j = 1 To mRayPool.Count
            Dim r As c2DRay
            r = mRayPool(j)
            outstring = r.ToString
            t.Write(outstring)
        Next

        t.Close()
    End Sub

    ''' <summary>
    ''' Empties every pool and resets the counters, then retraces so the canvas redraws the empty
    ''' design. mObjCnt restarts at -1, while the other counters restart at 0.
    ''' </summary>
    Public Sub NewDesign()

        mSeg.Clear()
        mSegCnt = 0

        mSegPnt.Clear()
        mSegPntCnt = 0


        mObjData.Clear()
        mObjCnt = -1

        mVariablePool.Clear()
        mPickupPool.Clear()
        mRayPool.Clear()
        ReTrace()

    End Sub

    Public Sub SetBitmapOpacity(ByVal opc As Single)
        ' Values outside 0 to 1 are ignored completely, with no repaint.
        If opc < 0 Then Exit Sub
        If opc > 1 Then Exit Sub

        If mBMLayer IsNot Nothing Then
            mBMLayer.Opacity = opc
        End If
        mNeedRefreshBitmap = True
        picCanvas.Invalidate()

    End Sub

    ''' <summary>
    ''' Each unordered pair of segments is tested once. If no pair overlaps, the function falls
    ''' through and returns the Boolean default, False.
    ''' </summary>
    Public Function IsModelOverlapping() As Boolean
        For i As Integer = 1 To mSeg.Count
            For j As Integer = i + 1 To mSeg.Count
                If CheckSegmentOverlapping(mSeg(i), mSeg(j)) Then Return True
            Next
        Next
    End Function

    ''' <summary>
    ''' Each segment is sampled as a 100-point polyline, and every piece of one is tested against
    ''' every piece of the other.
    ''' </summary>
    Private Function CheckSegmentOverlapping(ByVal seg1 As cSegment, ByVal seg2 As cSegment) As Boolean
        Dim obb1, obb2 As cOBB
        Dim rect1, rect2 As RectangleF
        obb1 = seg1.OBB
        obb2 = seg2.OBB
        rect1 = obb1.OBB
        rect2 = obb2.OBB

        Dim pnts1(), pnts2() As PointF
        ' For a Fresnel spline, EvaluateCurve is called first and its result discarded. The
        ' Fresnel points are read afterwards.
        If seg1.IsFresnel Then
            seg1.EvaluateCurve(100)
            Dim spln1 As cSpline = seg1
            pnts1 = spln1.GetFresnelCurve
        Else
            pnts1 = seg1.EvaluateCurve(100)
        End If

        If seg2.IsFresnel Then
            seg2.EvaluateCurve(100)
            Dim spln1 As cSpline = seg2
            pnts2 = spln1.GetFresnelCurve
        Else
            pnts2 = seg2.EvaluateCurve(100)
        End If

        Dim pnt As PointF

        For i As Integer = 0 To UBound(pnts1) - 1
            For j As Integer = 0 To UBound(pnts2) - 1
                If LineLineIntersection(pnts1(i), pnts1(i + 1), pnts2(j), pnts2(j + 1), pnt) Then
                    'these is a intersection. Check if is coincident with linking end point
                    If seg1.EndSegPnt.ID = seg2.StartSegPnt.ID Then
                        If dist(seg1.EndSegPnt.Position, pnt) > 0.001 Then Return True
                    ElseIf seg1.StartSegPnt.ID = seg2.EndSegPnt.ID Then
                        If dist(seg2.EndSegPnt.Position, pnt) > 0.001 Then Return True
                    Else
                        'no shared seg point
                        Return True
                    End If
                End If
            Next
        Next

        Return False
    End Function

#Region "Everything related to unit systems"

    ''' <summary>
    ''' A resize changes the scaling factor, so the cached bitmap is marked for rebuilding.
    ''' </summary>
    Private Sub ctrlDrawer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        CalculateScalingFactor()
        mNeedRefreshBitmap = True
    End Sub
#End Region

    ''' <summary>
    ''' Plays an animation of 50 frames (i = 1, 3, ..., 99). Each frame scales for a fractional
    ''' direction between the current direction and the next one and turns mUp 90 degrees about
    ''' mNorm. After the animation, mUp is restored, the direction advances, and one final 90-degree
    ''' turn is applied.
    ''' </summary>
    Public Sub CWRotateSymmetricAxis()
        Dim t As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase

        Dim saveUp As struVector
        saveUp = mUp
        mShowCoordinate = False
        For i As Integer = 1 To 99 Step 2
            Me.CalculateScalingFactor(mRotationAxisDir + 0.01 * i)
            Dim tm As New cTransformMatrix
            tm.Rotate(90, mNorm)
            mUp = mUp.Transform(tm)

            picCanvas.Refresh()
            ' DoEvents lets each refreshed frame be processed before the next one starts.
            t.DoEvents()
        Next
        mShowCoordinate = True
        mUp = saveUp
        mRotationAxisDir += 1
        ' After NegX the direction wraps back to PosY.
        If mRotationAxisDir > ScreenDirs.NegX Then
            mRotationAxisDir = ScreenDirs.PosY
        End If

        ' Recomputes the scaling for the new whole-number direction after the animation.
        CalculateScalingFactor()
        Dim tm2 As New cTransformMatrix
        tm2.Rotate(90, mNorm)
        mUp = mUp.Transform(tm2)

        picCanvas.Invalidate()
    End Sub

    ''' <summary>
    ''' Turns mNorm 90 degrees about mRotationAxis. mUp turns with it only when the screen direction
    ''' is positive or negative X.
    ''' </summary>
    Public Sub RotateNormal()
        Dim tm As New cTransformMatrix

        tm.Rotate(90, mRotationAxis)
        mNorm = mNorm.Transform(tm)

        If mRotationAxisDir = ScreenDirs.NegX Or mRotationAxisDir = ScreenDirs.PosX Then
            mUp = mUp.Transform(tm)
        End If

        Dim v As struVector
        v = struVector.Cross(mRotationAxis, mNorm)
        ' Turning repeats until the cross product of the axis and the normal equals positive unit
        ' X, Y or Z. A result such as -Z therefore triggers another 90-degree step.
        Do While Not (v = struVector.UnitX Or v = struVector.UnitY Or v = struVector.UnitZ)
            mNorm = mNorm.Transform(tm)
            If mRotationAxisDir = ScreenDirs.NegX Or mRotationAxisDir = ScreenDirs.PosX Then
                mUp = mUp.Transform(tm)
            End If
            v = struVector.Cross(mRotationAxis, mNorm)
        Loop

        picCanvas.Invalidate()

    End Sub

    ''' <summary>
    ''' Returns the pool itself, not a copy, so any change a caller makes affects the control's
    ''' pickups.
    ''' </summary>
    Public Function GetPickups() As Collection
        Return mPickupPool
    End Function

End Class
