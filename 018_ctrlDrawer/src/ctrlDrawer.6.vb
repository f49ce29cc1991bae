' Turns 2D profiles drawn on the control into named 3D bodies by sending Scheme-style text
' commands to an external modeler through a clsTPBasicClass connection, one SendCommand call per
' expression. GenerateRevolveObjectInTP builds a planar sheet from one object's segments and
' sweeps it 360 degrees about a chosen line. GenerateBiaxialObjectInTP skins a closed body through
' copies of two objects' profiles at 0, 90, 180, 270 and 360 degrees, keeps half of it and mirrors
' that half back. Both then find the face made by each named segment and name it or give it a
' surface property, turn the body to match mRotationAxis, and close the connection.
' CalculateObjectCentralHeight and GetCentralSegments supply the vertical scale used to fit the
' second profile to the first.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Drawing2D
Imports MathTool
Imports clsParser
Imports clsTPBasicClass

Partial Public Class ctrlDrawer
    Inherits System.Windows.Forms.UserControl

#Region "Import SollaTor interface functions"
#Region "Declaration of variables"

#End Region
#Region "Functions for importing the drawing into SollaTor"
    ''' <summary>
    ''' Returns the body name used in the modeler: objnm, or "Object " plus objID when objnm is
    ''' empty. A body with that name is deleted before the new one is made, so calling again
    ''' replaces it.
    ''' </summary>
    Public Function GenerateRevolveObjectInTP(ByVal objID As Integer, ByVal RotateSegID As Integer, Optional ByVal objnm As String = "") As String
        ' Each call opens its own connection and closes it with CloseDDE on every return path, so
        ' no modeler state is kept between calls except the named entities.
        Dim SollaTor As New clsTPBasicClass.clsTPBasicClass(True, True)
        Dim myCmd As String
        Dim i, j As Integer, segcnt As Integer
        Dim nearestX As Double, farestX As Double, lowestY As Double, highestY As Double
        Dim midpoint As PointF
        Dim directline As PointF
        Dim ln As cLine

        Dim pSeg As Collection
        pSeg = SortSegment(objID)       'Sort the segments by starting from the rotated segment to improve the efficiency of merging segments in the revolved object
        Dim lastNodes() As Integer = Nothing

        segcnt = 0
        ' With Option Strict Off, the untyped Collection item is converted to cSegment at run time
        ' when it is assigned.
        For i = 1 To pSeg.Count
            Dim EdgeName As String = "edge" & segcnt
            Dim pcSeg As cSegment = pSeg.Item(i)
            ' Zero-length segments get no edge, and segcnt counts only emitted edges, so the names
            ' stay consecutive: lengths 3, 0, 5 give edge0 and edge1.
            If pcSeg.Length > 0 Then
                ReDim Preserve lastNodes(segcnt)
                ' The return value is taken as the number of pieces GenerateEdge made under
                ' EdgeName; the list below refers to them as "edgeN-1" through "edgeN-k".
                lastNodes(segcnt) = pcSeg.GenerateEdge(SollaTor, EdgeName, mUnit, False)
                segcnt += 1
            End If
        Next

        nearestX = 1.0E+20
        farestX = -1.0E+20
        lowestY = 1.0E+20
        highestY = -1.0E+20

        Dim p As cSegment
        Dim obb As cOBB
        For Each p In pSeg
            obb = p.GetGlobalOBB()
            nearestX = Min(nearestX, obb.OBB.Left)
            farestX = Max(farestX, obb.OBB.Right)
            lowestY = Min(lowestY, obb.OBB.Bottom)
            highestY = Max(highestY, obb.OBB.Top)
        Next

        nearestX -= 1 : lowestY -= 1 : highestY += 1

        myCmd = ""
        If objnm = "" Then
            objnm = "Object " & objID
        End If

        ' The backslashes are placeholders that Replace turns into double quotes, so the name
        ' reaches the modeler as a string literal.
        myCmd = "(entity:delete (entity:get-by-name \" & objnm & "\))"
        myCmd = Replace(myCmd, "\", Chr(34))
        SollaTor.SendCommand(myCmd)

        ' This expression is sent in pieces: the opening here, then the edge names in chunks once
        ' the buffer passes 64 characters, and finally the four closing parentheses that close
        ' list, sheet:planar-edges, car and define.
        myCmd = "(define sheet (car (sheet:planar-edges (list "
        SollaTor.SendCommand(myCmd)

        myCmd = ""
        For i = 0 To segcnt - 1
            ' Example: lastNodes = {2, 1} sends "edge0-1 edge0-2 edge1-1 ".
            For j = 1 To lastNodes(i)
                myCmd &= "edge" & i & "-" & j & " "
                If myCmd.Length > 64 Then
                    SollaTor.SendCommand(myCmd)
                    myCmd = ""
                End If
            Next
        Next

        myCmd &= "))))"
        SollaTor.SendCommand(myCmd)

        ' The rotation segment is cast to cLine, so it has to be a straight segment of the
        ' drawing; any other segment type fails at the cast.
        ln = CType(GetSegByID(RotateSegID), cLine)
        ' The axis passes through the segment's midpoint and runs along it. Drawing X and Y are
        ' sent as the modeler's X and Z, with Y set to 0. Example: start (0,0) and end (0,4) give
        ' position 0 0 2·10^mUnit and gvector 0 0 4. Only the position is scaled by 10^mUnit,
        ' because the vector is just a direction.
        midpoint = New Drawing.PointF((ln.StartSegPnt.Position.X + ln.EndSegPnt.Position.X) / 2, (ln.StartSegPnt.Position.Y + ln.EndSegPnt.Position.Y) / 2)
        directline = New PointF(ln.EndSegPnt.Position.X - ln.StartSegPnt.Position.X, ln.EndSegPnt.Position.Y - ln.StartSegPnt.Position.Y)

        ' A sweep angle of 360 gives a full revolution, so the result is a closed solid of
        ' revolution.
        myCmd = "(define op (sweep:options \sweep_angle\ 360.000))"
        myCmd = Replace(myCmd, "\", Chr(34))
        SollaTor.SendCommand(myCmd)

        ' tools:face-in-body 0 takes the first face of the planar sheet as the profile to sweep.
        myCmd = "(define sweep (sweep:law (tools:face-in-body 0 sheet) (position " & _CStr(midpoint.X * 10 ^ mUnit, 5) & " 0 " & _CStr(midpoint.Y * 10 ^ mUnit, 5) & _
               ") (gvector " & _CStr(directline.X, 5) & " 0 " & _CStr(directline.Y, 5) & ") op))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(property:apply-name sweep \" & objnm & "\)"
        myCmd = Replace(myCmd, "\", Chr(34))
        SollaTor.SendCommand(myCmd)

        ' For each segment of this object, a ray is cast onto the swept body to find the face that
        ' segment produced. That face then gets the segment's name and surface property.
        For Each p In mSeg
            If p.ObjectID = objID Then
                'need to define the psudo surface to define the surface property before moving on to the next line
                'Create psudo surface if the surface is not defined for any line.  The surface property for the bottom surface is always required for the revolved object

                If p.SurfPropProperty <> "" AndAlso p.SurfPropProperty <> "<None>" Then
                ElseIf p.Name = "" Then
                    GoTo Nextp
                End If

                'This transformation reference is local to the global
                Dim trans As Drawing2D.Matrix = p.GetGlobaltoLocalConversionMatrix
                ' The endpoints are mapped with the segment's conversion matrix so the probe can
                ' be built in the segment's own frame. ConvertLocalRayToGlobalRay maps it back
                ' before it is sent.
                Dim pt(1) As Drawing.PointF : pt(0) = p.StartSegPnt.Position : pt(1) = p.EndSegPnt.Position
                trans.TransformPoints(pt)
                midpoint = New PointF((pt(0).X + pt(1).X) / 2, (pt(0).Y + pt(1).Y) / 2)
                Dim ray As New c2DRay
                Dim eV() As PointF, i0 As Integer
                Dim ee As cSpline
                ' For a line, the probe starts 0.1 above the local midpoint and points straight
                ' down (-Y), so it crosses the segment at its middle.
                If TypeOf p Is cLine Then
                    ray.Origin = New struPoint(CDbl(midpoint.X), midpoint.Y + 0.1)
                    ray.Direction = New struPoint(0.0#, -1)
                ElseIf TypeOf p Is cSpline Then
                    ee = CType(p, cSpline)
                    eV = ee.GetLocalCurve()
                    ' For a spline, the polyline span whose X range contains the midpoint is
                    ' found. The probe then starts 0.1 above the higher of that span's two
                    ' vertices, so it begins outside the curve at that X. If no span contains
                    ' midpoint.X, the ray is left as constructed.
                    For i0 = 0 To eV.Length - 2
                        If eV(i0).X <= midpoint.X AndAlso eV(i0 + 1).X >= midpoint.X Then
                            ray.Origin = New struPoint(CDbl(midpoint.X), Max(eV(i0).Y, eV(i0 + 1).Y) + 0.1)
                            ray.Direction = New struPoint(0, -1)
                            Exit For
                        End If
                    Next
                End If

                Dim newRay As c2DRay = p.ConvertLocalRayToGlobalRay(ray)
                ' The origin is scaled by 10^mUnit and placed in the X-Z plane like the profile.
                ' 0.01 is the pick radius, and only FACE entities of the body named objnm are
                ' returned. Here "/" is the quote placeholder.
                myCmd = "(define ref (ray:get-ents (position " & _CStr(newRay.Origin.X * 10 ^ mUnit) & " 0 " & _CStr(newRay.Origin.Y * 10 ^ mUnit) & ") (gvector " & _
                        _CStr(newRay.Direction.X) & " 0 " & _CStr(newRay.Direction.Y) & ") 0.01 /FACE/ (entity:get-by-name /" & objnm & "/)))"
                myCmd = Replace(myCmd, "/", Chr(34))
                SollaTor.SendCommand(myCmd)
                myCmd = "(length ref)"
                ' The reply to "(length ref)" is the number of faces hit, parsed as an integer.
                ' Only the first hit, (car ref), is named or given the surface property.
                Dim retstr As String = SollaTor.SendCommand(myCmd)
                If Integer.Parse(retstr) <> 0 Then
                    If p.Name <> "" Then
                        myCmd = "(property:apply-name (car ref) /" & p.Name & "/)"
                        myCmd = Replace(myCmd, "/", Chr(34))
                        SollaTor.SendCommand(myCmd)
                    End If

                    If p.SurfPropProperty <> "" AndAlso p.SurfPropProperty <> "<None>" Then
                        myCmd = "(property:apply-surface (car ref) (list /" & p.SurfPropProperty & "/ /" & p.SurfPropCatalog & "/))"
                        myCmd = Replace(myCmd, "/", Chr(34))
                        SollaTor.SendCommand(myCmd)
                    End If
                End If
Nextp:

            End If
        Next

        ' The body was built about the axis in the X-Z plane. For rotation axis UnitX it is turned
        ' 90 degrees about Y, and for UnitY it is turned -90 degrees about X. For any other axis
        ' it stays as built, and the method only refreshes the tree and returns.
        If mRotationAxis = MathTool.struVector.UnitX Then
            myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
        ElseIf mRotationAxis = MathTool.struVector.UnitY Then
            myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 1 0 0) -90))"
        Else
            myCmd = "(view:reload-system-tree)"
            SollaTor.SendCommand(myCmd)
            SollaTor.CloseDDE()
            Return objnm
        End If
        SollaTor.SendCommand(myCmd)
        myCmd = "(entity:transform (entity:get-by-name /" & objnm & "/) trans)"
        myCmd = Replace(myCmd, "/", Chr(34))
        SollaTor.SendCommand(myCmd)

        myCmd = "(view:reload-system-tree)"
        SollaTor.SendCommand(myCmd)

        SollaTor.CloseDDE()
        Return objnm
    End Function

    ''' <summary>
    ''' The result is named objnm, or "Object " plus objID_1 when objnm is empty. Any body already
    ''' carrying that name is deleted first.
    ''' </summary>
    Public Function GenerateBiaxialObjectInTP(ByVal objID_1 As Integer, ByVal objID_2 As Integer, Optional ByVal objnm As String = "") As String
        Dim SollaTor As New clsTPBasicClass.clsTPBasicClass(True, True)
        Dim myCmd As String

        myCmd = ""

        If objnm = "" Then
            objnm = "Object " & objID_1
        End If

        myCmd = "(entity:delete (entity:get-by-name \" & objnm & "\))"
        myCmd = Replace(myCmd, "\", Chr(34))
        SollaTor.SendCommand(myCmd)

        ' The objID_1 profile becomes wire sheet0. sheet2 is that wire turned 180 degrees about Z,
        ' and sheet4 is a plain copy used as the closing section at 360 degrees.
        BuildObjectSheet_Wirebody(SollaTor, objID_1, "sheet0", False, True, -1)

        myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 180))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define sheet2 (entity:transform (entity:copy sheet0) trans))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define sheet4 (entity:copy sheet0))"
        SollaTor.SendCommand(myCmd)

        ' The objID_2 profile is built with objID_1 passed as the last argument. It is then turned
        ' to 90 degrees (sheet1) and 270 degrees (sheet3) about Z.
        BuildObjectSheet_Wirebody(SollaTor, objID_2, "sheet", False, False, objID_1)

        myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 90.0))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define sheet1 (entity:transform sheet trans))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 180))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define sheet3 (entity:transform (entity:copy sheet1) trans))"
        SollaTor.SendCommand(myCmd)

        ' The wires are listed in angular order 0, 90, 180, 270, 360. Skinning through them
        ' therefore wraps all the way around Z and ends on a copy of the first section.
        myCmd = "(define myWires (list sheet0 sheet1 sheet2 sheet3 sheet4))"
        SollaTor.SendCommand(myCmd)

        ' The steps build the interface, align the wires, minimize twist and break them up, then
        ' build the body from it and delete the interface. The wire sheets are deleted afterwards
        ' because only myBody is kept.
        myCmd = "(define myInterface (slinterface:skinning myWires))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(slinterface:align-wires myInterface)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(slinterface:minimizetwist-wires myInterface)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(slinterface:breakup-wires myInterface)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(define myBody (slinterface:build-body myInterface))"
        SollaTor.SendCommand(myCmd)

        myCmd = "(slinterface:delete-interface myInterface)"
        SollaTor.SendCommand(myCmd)


        myCmd = "(entity:delete sheet0)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(entity:delete sheet1)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(entity:delete sheet2)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(entity:delete sheet3)"
        SollaTor.SendCommand(myCmd)

        myCmd = "(entity:delete sheet4)"
        SollaTor.SendCommand(myCmd)
        Dim nearestX As Double, farestX As Double, lowestY As Double, highestY As Double, _
            nearestX2 As Double, farestX2 As Double
        Dim Height, Height2, HeightRatio As Double
        nearestX = 1.0E+20
        farestX = -1.0E+20
        lowestY = 1.0E+20
        highestY = -1.0E+20
        nearestX2 = 1.0E+20
        farestX2 = -1.0E+20

        Dim origin1, origin2 As Double
        Dim y1, y2 As Double
        ' Each call returns the vertical distance between the object's two central segments and
        ' gives back their upper and lower Y. The lower Y (origin1, origin2) serves as each
        ' profile's base.
        Height = CalculateObjectCentralHeight(objID_1, y1, origin1)
        Height2 = CalculateObjectCentralHeight(objID_2, y2, origin2)
        ' HeightRatio scales objID_2's heights to objID_1's. Example: Height 10 and Height2 5 give
        ' a ratio of 2.
        HeightRatio = Height / Height2
        Dim p As cSegment
        Dim obb As cOBB
        For Each p In mSeg
            If p.ObjectID = objID_1 Then
                obb = p.GetGlobalOBB()
                nearestX = Min(nearestX, obb.OBB.Left)
                farestX = Max(farestX, obb.OBB.Right)
                lowestY = Min(lowestY, obb.OBB.Bottom)
                highestY = Max(highestY, obb.OBB.Top)
            ElseIf p.ObjectID = objID_2 Then
                obb = p.GetGlobalOBB()
                Dim y3, y4 As Double
                ' objID_2's Y values are mapped into objID_1's vertical frame. Example: origin1 0,
                ' origin2 3 and ratio 2 turn a top of 8 into (8−3)·2 = 10. Its X extent becomes
                ' the block's Y range.
                y4 = origin1 + (obb.OBB.Top - origin2) * HeightRatio
                y3 = origin1 + (obb.OBB.Bottom - origin2) * HeightRatio
                lowestY = Min(lowestY, y3)
                highestY = Max(highestY, y4)
                nearestX2 = Min(nearestX2, obb.OBB.Left)
                farestX2 = Max(farestX2, obb.OBB.Right)
            End If
        Next

        ' The block spans from one unit beyond objID_1's left edge to X = 0, with a one-unit
        ' margin on the other sides. Intersecting the body with it keeps only the X ≤ 0 side.
        nearestX -= 1 : farestX = 0 : lowestY -= 1 : highestY += 1
        nearestX2 -= 1 : farestX2 += 1
        myCmd = "(define block (solid:block (position " & _CStr(nearestX * 10 ^ mUnit) & " " & _CStr(nearestX2 * 10 ^ mUnit) & " " & _CStr(lowestY * 10 ^ mUnit) & _
            ") (position " & _CStr(farestX * 10 ^ mUnit) & " " & _CStr(farestX2 * 10 ^ mUnit) & " " & _CStr(highestY * 10 ^ mUnit) & ")))"
        SollaTor.SendCommand(myCmd)
        myCmd = "(define halfobject (bool:intersect myBody block))"
        SollaTor.SendCommand(myCmd)
        ' That half is copied, turned 180 degrees about Z and united with itself. The result is a
        ' body that matches itself under a half turn about Z.
        myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 180))"
        SollaTor.SendCommand(myCmd)
        myCmd = "(define halfobject_copy (entity:transform (entity:copy halfobject) trans))"
        SollaTor.SendCommand(myCmd)
        myCmd = "(define finalobject (bool:unite halfobject halfobject_copy))"
        SollaTor.SendCommand(myCmd)
        myCmd = "(property:apply-name finalobject \" & objnm & "\)"
        myCmd = Replace(myCmd, "\", Chr(34))
        SollaTor.SendCommand(myCmd)
        ' Faces are named only for objID_1 segments, with the same skip rule as in the revolve
        ' method. ApplyNameSurfaceProperty probes the span between the two points given; i counts
        ' its successful calls and is passed into each next call.
        For Each p In mSeg
            If p.ObjectID = objID_1 Then
                'need to define the psudo surface to define the surface property before moving on to the next line
                'Create psudo surface if the surface is not defined for any line.  The surface property for the bottom surface is always required for the revolved object

                If p.SurfPropProperty <> "" AndAlso p.SurfPropProperty <> "<None>" Then
                ElseIf p.Name = "" Then
                    GoTo Nextp1
                End If

                'This transformation reference is local to the global
                Dim trans As Drawing2D.Matrix = p.GetGlobaltoLocalConversionMatrix
                Dim pt(1) As Drawing.PointF : pt(0) = p.StartSegPnt.Position : pt(1) = p.EndSegPnt.Position
                trans.TransformPoints(pt)
                Dim midPoint As New Drawing.PointF((pt(0).X + pt(1).X) / 2, (pt(0).Y + pt(1).Y) / 2)
                Dim ray As New c2DRay
                Dim i As Integer = 0
                Dim found As Boolean = False
                If TypeOf p Is cLine Then
                    Dim j0 As Integer
                    j0 = -1
                    ' j0 takes the values −1 and 1, so each span is probed at −45 and +45 degrees.
                    ' This aims at the profile's copies on either side of the seam.
                    Do
                        found = ApplyNameSurfaceProperty(SollaTor, pt(0), pt(1), p, i, objnm, j0 * 45, 0, True)
                        If found Then i += 1
                        j0 += 2
                    Loop Until j0 > 1
                ElseIf TypeOf p Is cSpline Then
                    Dim spl As cSpline = CType(p, cSpline)
                    Dim eV() As PointF = Nothing, n As Integer, _
                        i0 As Integer, index As Integer, j0 As Integer

                    If spl.IsFaceted Then
                        eV = spl.GetLocalFacetedCurve()
                        ' A faceted spline has every facet span probed at ±45 degrees.
                        For i0 = 0 To eV.Length - 2
                            j0 = -1
                            Do
                                found = ApplyNameSurfaceProperty(SollaTor, eV(i0), eV(i0 + 1), spl, i, objnm, j0 * 45, 0, True)
                                If found Then i += 1
                                j0 += 2
                            Loop Until j0 > 1
                        Next
                    ElseIf spl.IsFresnel Then
                        ' On a Fresnel curve, a span whose two X values differ by less than 1e-05
                        ' counts as a vertical step. Each step is probed, together with the middle
                        ' span of the run before it, and n marks where the next run starts.
                        eV = spl.GetLocalFresnelCurve()
                        n = 0
                        i = 0
                        For i0 = 0 To UBound(eV) - 1
                            If dist(eV(i0).X, eV(i0 + 1).X) < 1.0E-05 Then
                                If i0 = 0 Then
                                    j0 = -1
                                    Do
                                        found = ApplyNameSurfaceProperty(SollaTor, eV(0), eV(1), spl, i, objnm, j0 * 45, 0, True)
                                        If found Then i += 1
                                        j0 += 2
                                    Loop Until j0 > 1
                                    n = 1
                                Else
                                    ' Fix truncates the mean. Example with steps at spans 0 and 4
                                    ' and UBound 8: span 0 is probed and n becomes 1; at span 4,
                                    ' index = Fix(5/2) = 2, so spans 2 and 4 are probed and n
                                    ' becomes 5.
                                    index = Fix((n + i0) / 2)
                                    j0 = -1
                                    Do
                                        found = ApplyNameSurfaceProperty(SollaTor, eV(index), eV(index + 1), spl, i, objnm, j0 * 45, 0, True)
                                        If found Then i += 1
                                        found = ApplyNameSurfaceProperty(SollaTor, eV(i0), eV(i0 + 1), spl, i, objnm, j0 * 45, 0, True)
                                        If found Then i += 1
                                        j0 += 2
                                    Loop Until j0 > 1
                                    n = i0 + 1
                                End If
                            End If
                        Next
                        ' Continuing that example, the run after the last step gives n = 5 < 8, so
                        ' index = Fix(13/2) = 6 and span 6 is probed.
                        If n < UBound(eV) Then
                            index = Fix((n + UBound(eV)) / 2)
                            j0 = -1
                            Do
                                found = ApplyNameSurfaceProperty(SollaTor, eV(index), eV(index + 1), spl, i, objnm, j0 * 45, 0, True)
                                If found Then i += 1
                                j0 = j0 + 2
                            Loop Until j0 > 1
                        End If
                    Else
                        eV = spl.GetLocalCurve()
                        i = 0
                        ' On a smooth spline, the first span is probed at ±45 degrees only when it
                        ' is vertical.
                        If dist(eV(0).X, eV(1).X) < 1.0E-05 Then
                            j0 = -1
                            Do
                                found = ApplyNameSurfaceProperty(SollaTor, eV(0), eV(1), spl, i, objnm, j0 * 45, 0, True)
                                If found Then i += 1
                                j0 = j0 + 2
                            Loop Until j0 > 1
                        End If
                        ' CInt rounds to the nearest integer, so a curve of 8 points gives index 3
                        ' (8/3 ≈ 2.67). That span is probed at 0 and 180 degrees, with j0 = 0 and
                        ' 1.
                        index = CInt(eV.Length / 3)
                        j0 = 0
                        Do
                            found = ApplyNameSurfaceProperty(SollaTor, eV(index), eV(index + 1), spl, i, objnm, j0 * 180, 0, True)
                            If found Then i += 1
                            j0 += 1
                        Loop Until j0 > 1
                    End If

                End If
Nextp1:
            End If
        Next
        ' The body is turned according to both mRotationAxis and mNorm. Axis Z with normal −Y is
        ' the frame it was built in, so that case returns with no transform. The two-step cases
        ' compose two quarter turns into one transform.
        If mRotationAxis = MathTool.struVector.UnitZ AndAlso mNorm = -1 * MathTool.struVector.UnitY Then
            SollaTor.CloseDDE()
            Return objnm
        ElseIf mRotationAxis = MathTool.struVector.UnitZ AndAlso mNorm = MathTool.struVector.UnitX Then
            myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 0 1) 90))"
        ElseIf mRotationAxis = MathTool.struVector.UnitX AndAlso mNorm = MathTool.struVector.UnitY Then
            myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
        ElseIf mRotationAxis = MathTool.struVector.UnitX AndAlso mNorm = -1 * MathTool.struVector.UnitZ Then
            myCmd = "(define trans1 (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
            SollaTor.SendCommand(myCmd)
            myCmd = "(define trans2 (transform:rotation (position 0 0 0) (gvector 1 0 0) 90))"
            SollaTor.SendCommand(myCmd)
            myCmd = "(define trans (transform:compose trans1 trans2))"
        ElseIf mRotationAxis = MathTool.struVector.UnitY AndAlso mNorm = MathTool.struVector.UnitZ Then
            myCmd = "(define trans (transform:rotation (position 0 0 0) (gvector 1 0 0) -90))"
        ElseIf mRotationAxis = MathTool.struVector.UnitY AndAlso mNorm = -1 * MathTool.struVector.UnitX Then
            myCmd = "(define trans1 (transform:rotation (position 0 0 0) (gvector 1 0 0) -90))"
            SollaTor.SendCommand(myCmd)
            myCmd = "(define trans2 (transform:rotation (position 0 0 0) (gvector 0 1 0) 90))"
            SollaTor.SendCommand(myCmd)
            myCmd = "(define trans (transform:compose trans1 trans2))"
        End If
        SollaTor.SendCommand(myCmd)
        myCmd = "(entity:transform (entity:get-by-name /" & objnm & "/) trans)"
        myCmd = Replace(myCmd, "/", Chr(34))
        SollaTor.SendCommand(myCmd)
        SollaTor.CloseDDE()

        Return objnm
    End Function

    ''' <summary>
    ''' Returns the vertical distance between the object's two central segments, each sampled with
    ''' GetYvalue(0), and passes back the larger and smaller Y through the ByRef arguments. The
    ''' object needs two such segments. Otherwise both come back as Nothing and the call on Cseg1
    ''' fails.
    ''' </summary>
    Private Function CalculateObjectCentralHeight(ByVal objID As Integer, ByRef maxYvalue As Double, ByRef minYvalue As Double) As Double

        Dim Cseg1 As cSegment = Nothing, Cseg2 As cSegment = Nothing
        GetCentralSegments(objID, Cseg1, Cseg2)

        Dim y1, y2 As Double
        y1 = Cseg1.GetYvalue(0)
        y2 = Cseg2.GetYvalue(0)
        minYvalue = Min(y1, y2)
        maxYvalue = Max(y1, y2)

        Return maxYvalue - minYvalue
    End Function

    ''' <summary>
    ''' Picks, in mSeg order, the first two segments of the object for which IsMirror holds between
    ''' the end and start points, and returns as soon as the second is found.
    ''' </summary>
    Private Sub GetCentralSegments(ByVal objID As Integer, ByRef CSeg1 As cSegment, ByRef CSeg2 As cSegment)
        Dim cnt As Integer = 0
        For Each p As cSegment In mSeg
            If p.ObjectID = objID Then
                If IsMirror(p.EndSegPnt, p.StartSegPnt) Then
                    If cnt = 0 Then
                        CSeg1 = p
                        cnt += 1
                    Else
                        CSeg2 = p
                        Exit Sub
                    End If
                End If
            End If
        Next

        ' Reached only when fewer than two matches were found, so a single match is discarded as
        ' well.
        CSeg1 = Nothing : CSeg2 = Nothing
    End Sub
#End Region
#End Region
End Class
