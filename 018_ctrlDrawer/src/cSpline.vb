' Represents a segment whose shape is a spline fitted through its start point, its end point and
' its control points. The fit is done in a local frame given by GetGlobaltoLocalConversionMatrix.
' EvaluateCurve is the hub: it fits the points, caches the local result in mLocalCurve and the
' global result in mCurve, and updates mOBB. Drawing, hit testing, Length and edge export read
' those caches or re-evaluate first. Drawing maps data points to screen points, edge export sends
' text commands through the DDE object with Fresnel and faceted variants, and Split hands control
' points to two new splines.
Option Strict Off
Option Explicit On
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports clsParser
Imports MathTool

Partial Public Class cSpline
    Inherits cSegment

    ''' <summary>
    ''' The screen end coordinates are stored and UpdateCoordinate runs before any data point is
    ''' converted with DataPntToDrawPnt.
    ''' </summary>
    Public Overrides Sub DrawCurve(ByVal g As System.Drawing.Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)

        msPntCoord = sPntCoord
        mePntCoord = ePntCoord
        Call UpdateCoordinate()

        Dim i As Integer
        Dim Pnts() As Drawing.Point
        Dim PntsData() As Drawing.PointF
        Dim p As Drawing.Pen
        Dim pLength As Double
        Dim samplingPntNo As Integer

        ' A value of -1 means the sample count follows the on-screen length. With Length 2.0 and
        ' mCoord 100 this gives 2*100/5 = 40 samples; short curves are raised to 10 and long ones
        ' capped at 1000. Length reads whatever mCurve was cached by the previous evaluation.
        If mCurvePoints = -1 Then
            ' Loop thru to generate curve base on length
            pLength = Me.Length()
            samplingPntNo = CInt(Max(10, Min(1000, pLength * mCoord / 5)))
            PntsData = Me.EvaluateCurve(samplingPntNo)
        Else
            PntsData = Me.EvaluateCurve(mCurvePoints)
        End If

        ReDim Pnts(UBound(PntsData))

        ' A failed conversion is swallowed for that point only, so the element keeps its default
        ' Point value and the loop goes on.
        For i = 0 To UBound(Pnts)
            Try
                Pnts(i) = DataPntToDrawPnt(PntsData(i))
            Catch ex As Exception
            End Try
        Next

        p = New Drawing.Pen(mDrawColor)
        p.Width = mDrawWidth

        ' Any exception from DrawLines is ignored so that the Fresnel or facet overlay is still
        ' attempted.
        Try
            g.DrawLines(p, Pnts)
        Catch ex As Exception
        End Try

        ' Fresnel takes precedence over faceting. The overlay reuses the same pen width in gray,
        ' is drawn after the main curve, and the pen is disposed only once both are done.
        If IsFresnel Then
            p.Color = Color.Gray

            Dim frPnts() As PointF
            frPnts = GetFresnelCurve()

            ReDim Pnts(UBound(frPnts))
            For i = 0 To UBound(Pnts)
                Pnts(i) = DataPntToDrawPnt(frPnts(i))
            Next

            g.DrawLines(p, Pnts)
        ElseIf IsFaceted Then
            p.Color = Color.Gray

            Dim frPnts() As PointF
            frPnts = GetFacetedCurve()

            ReDim Pnts(UBound(frPnts))
            For i = 0 To UBound(Pnts)
                Pnts(i) = DataPntToDrawPnt(frPnts(i))
            Next

            g.DrawLines(p, Pnts)
        End If
        p.Dispose()
    End Sub
    ''' <summary>
    ''' Same flow as DrawCurve, but with the highlight colour and width and without the exception
    ''' guards, so a conversion or DrawLines failure propagates to the caller.
    ''' </summary>
    Public Overrides Sub DrawHighlightCurve(ByVal g As System.Drawing.Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)

        msPntCoord = sPntCoord
        mePntCoord = ePntCoord
        Call UpdateCoordinate()

        Dim i As Integer
        Dim Pnts() As Drawing.Point
        Dim PntsData() As Drawing.PointF
        Dim p As Drawing.Pen
        Dim pLength As Double
        Dim samplingPntNo As Integer

        If mCurvePoints = -1 Then
            ' Loop thru 10 points and generate curve
            PntsData = Me.EvaluateCurve(10)

            ' Loop thru to generate curve base on length
            pLength = Me.Length()
            ' The 10-sample evaluation just above has already refreshed mCurve, so Length here
            ' measures that coarse polyline rather than an older cache.
            samplingPntNo = CInt(Max(10, Min(1000, pLength * mCoord / 5)))
            PntsData = Me.EvaluateCurve(samplingPntNo)
        Else
            PntsData = Me.EvaluateCurve(mCurvePoints)
        End If

        ReDim Pnts(UBound(PntsData))

        For i = 0 To UBound(Pnts)
            Pnts(i) = DataPntToDrawPnt(PntsData(i))
        Next

        p = New Drawing.Pen(mHighlightColor)
        p.Width = mHighlightDrawWidth

        g.DrawLines(p, Pnts)

        If IsFresnel Then
            p.Color = Color.Gray

            Dim frPnts() As PointF
            frPnts = GetFresnelCurve()

            ReDim Pnts(UBound(frPnts))
            For i = 0 To UBound(Pnts)
                Pnts(i) = DataPntToDrawPnt(frPnts(i))
            Next

            g.DrawLines(p, Pnts)
        ElseIf IsFaceted Then
            p.Color = Color.Gray

            Dim frPnts() As PointF
            frPnts = GetFacetedCurve()

            ReDim Pnts(UBound(frPnts))
            For i = 0 To UBound(Pnts)
                Pnts(i) = DataPntToDrawPnt(frPnts(i))
            Next

            g.DrawLines(p, Pnts)
        End If
        p.Dispose()
    End Sub
    Public Overrides Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As PointF()
        Dim prevPnt As cSegmentPoint
        Dim Sx As Double()
        Dim Sy As Double()
        Dim scanMode As Boolean
        scanMode = False
        ' Scan mode is chosen only when both end points have negative global X. The local X values
        ' are then mirrored about the end point's local X before fitting, and restored afterwards.
        If msPnt.Position.X < 0 And mePnt.Position.X < 0 Then scanMode = True

        Dim tm As Drawing2D.Matrix    'Transformation Matrix object
        tm = GetGlobaltoLocalConversionMatrix()

        Dim Temppoints As PointF()

        ' Without control points the curve is just the two end points, whatever SamplingPnt is.
        ' mCurve keeps them global and mLocalCurve holds the transformed copy.
        If mControlPntCollection.Count = 0 Then
            Dim vTemp(1) As PointF

            vTemp(0) = msPnt.Position
            vTemp(1) = mePnt.Position

            mCurve = vTemp.Clone()

            tm.TransformPoints(vTemp)

            mLocalCurve = vTemp.Clone()

            Return mCurve.Clone()
        End If

        ' Layout is index 0 = start, 1 = end, then the control points in collection order; the
        ' collection is 1-based. With 3 control points the array has indices 0 to 4.
        ReDim Temppoints(1 + mControlPntCollection.Count)    'Redimension to the correct size
        Temppoints(0) = msPnt.Position
        Temppoints(1) = mePnt.Position
        Dim pntidx As Integer
        For pntidx = 1 To mControlPntCollection.Count
            prevPnt = mControlPntCollection.Item(pntidx)
            Temppoints(1 + pntidx) = prevPnt.Position
        Next

        tm.TransformPoints(Temppoints)

        Dim refX As Single

        If scanMode Then
            refX = Temppoints(1).X

            For i As Integer = 0 To UBound(Temppoints)
                ' Example: with refX 5, a local X of 2 becomes 3 and the end point itself becomes
                ' 0.
                Temppoints(i).X = refX - Temppoints(i).X
            Next
        End If

        ReDim Sx(UBound(Temppoints))
        ReDim Sy(UBound(Temppoints))
        Dim idx As Integer
        Dim pnt As PointF
        For idx = 0 To UBound(Temppoints)
            pnt = Temppoints.GetValue(idx)
            Sx(idx) = pnt.X
            Sy(idx) = pnt.Y
        Next

        Dim fx As Double()
        Dim fy As Double()
        fx = Nothing
        fy = Nothing
        ' fx and fy are filled through the ByRef outputs from the points in the start, end, then
        ' control order.
        clsFitting.SplineFitting(Sx, Sy, SamplingPnt, fx, fy, 0, 0)

        If scanMode Then

            ' Mirroring again restores the original X, since refX - (refX - x) = x; with refX 5, 3
            ' goes back to 2.
            For i As Integer = 0 To UBound(fx)
                fx(i) = refX - fx(i)
            Next

            Dim iOrder As Integer()
            Dim oY As Double()
            ReDim iOrder(UBound(fx))
            ReDim oY(UBound(fx))
            For i As Integer = 0 To UBound(fx)
                iOrder(i) = i
                oY(i) = fy(i)
            Next

            ' Array.Sort sorts fx ascending and permutes iOrder in step. fy is then rebuilt from
            ' the saved oY copy, so each Y stays paired with its X.
            System.Array.Sort(fx, iOrder)

            For i As Integer = 0 To UBound(fx)
                fy(i) = oY(iOrder(i))
            Next
        End If

        ReDim mCurve(UBound(fx))
        For idx = 0 To UBound(fx)
            mCurve(idx).X = fx(idx)
            mCurve(idx).Y = fy(idx)
        Next

        ' The local copy is taken before the matrix is inverted, so mLocalCurve and the OBB stay
        ' in the local frame while mCurve is converted back to global in place.
        mLocalCurve = mCurve.Clone()

        mOBB.UpdateOBB(mCurve)

        tm.Invert()   'Invert matrix
        tm.TransformPoints(mCurve)

        ' A clone is returned so callers cannot alter the cached mCurve.
        Return mCurve.Clone()
    End Function
    ''' <summary>
    ''' Uses the triangle inequality. For a chord AB, |PA| + |PB| - |AB| is zero on the chord and
    ''' grows as P leaves it. The tolerance is 2*mDrawWidth/mCoord; width 1 and mCoord 100 give
    ''' 0.02. Only the cached global mCurve is tested, evaluated with 100 samples if absent.
    ''' </summary>
    Public Overrides Function IsOnCurve(ByVal Pnt As System.Drawing.PointF) As Boolean
        'Determine if the selected point is on current curve.
        'Parameters: pnt -- selected point
        'Return: True -- selected point on any point of the curve.
        '        False -- selected point is not on the curve.
        Dim i As Integer
        Dim curDist As Double
        Dim pnt1Dist As Double
        Dim pnt2Dist As Double

        If mCurve Is Nothing Then Call EvaluateCurve()

        For i = 0 To mCurve.Length - 2
            pnt1Dist = dist(Pnt, mCurve(i))
            pnt2Dist = dist(Pnt, mCurve(i + 1))
            curDist = dist(mCurve(i), mCurve(i + 1))

            If Abs(pnt1Dist + pnt2Dist - curDist) < 2 * mDrawWidth / mCoord Then Return True
        Next

        Return False
    End Function
    Public Overrides Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)
        'Split this curve at user specified point
        'Parameters: segPnt - the dividing point
        '            curve1 - ref to the first split segment
        '            curve2 - ref to the second split segment

        Curve1 = New cSpline(mTransformMatrix)
        ' Both children share this segment's transform matrix object and parent ObjectID. Only
        ' Curve1 takes the Name.
        Curve2 = New cSpline(mTransformMatrix)

        Curve1.Name = Name

        Curve1.StartSegPnt = StartSegPnt
        Curve1.EndSegPnt = SegPnt
        Curve2.StartSegPnt = SegPnt
        Curve2.EndSegPnt = EndSegPnt
        Curve1.ObjectID = ObjectID      'Set the parent segment ID of the children segments.
        Curve2.ObjectID = ObjectID
        Curve1.IsFresnel = IsFresnel
        Curve2.IsFresnel = IsFresnel
        Curve1.IsFaceted = IsFaceted
        Curve2.IsFaceted = IsFaceted
        Curve1.FresnelingMethod = Me.FresnelingMethod
        Curve2.FresnelingMethod = Me.FresnelingMethod
        Curve1.FresnelType = Me.FresnelType
        Curve2.FresnelType = Me.FresnelType
        Curve1.Fringe = Me.Fringe
        Curve2.Fringe = Me.Fringe
        Curve1.FresnelHeight = FresnelHeight
        Curve2.FresnelHeight = FresnelHeight
        Curve1.FacetizingMethod = Me.FacetizingMethod
        Curve2.FacetizingMethod = Me.FacetizingMethod
        Curve1.FacetSegNum = Me.FacetSegNum
        Curve2.FacetSegNum = Me.FacetSegNum

        ' With no control points the children get no SetCtrlPnt call.
        If mControlPntCollection.Count = 0 Then Exit Sub

        Dim Temppoints As PointF()
        Dim prevPnt As cSegmentPoint

        ' Layout is 0 = start, 1 = split point, 2 = end, 3 onward = control points. Temppoints
        ' index n therefore maps to collection item n - 2.
        ReDim Temppoints(2 + mControlPntCollection.Count)    'Redimension to the correct size
        Temppoints(0) = msPnt.Position
        Temppoints(1) = SegPnt.Position
        Temppoints(2) = mePnt.Position
        Dim pntIdx As Integer
        For pntIdx = 1 To mControlPntCollection.Count
            prevPnt = mControlPntCollection.Item(pntIdx)
            Temppoints(2 + pntIdx) = prevPnt.Position
        Next

        Dim tilt As Single
        tilt = GetTiltAngle()

        Dim tm As System.Drawing.Drawing2D.Matrix
        tm = New Drawing.Drawing2D.Matrix()
        ' Rotating by the tilt angle about the start point lines the segment up so control points
        ' can be assigned by X alone.
        tm.RotateAt(tilt, msPnt.Position)
        tm.TransformPoints(Temppoints)

        Dim newPnts1 As Collection
        Dim newPnts2 As Collection
        newPnts1 = New Collection
        newPnts2 = New Collection

        For pntIdx = 3 To Temppoints.Length - 1
            ' The comparisons are strict and assume X rises from start to split to end after
            ' rotation. With X values 0, 5 and 10, a control at 3 goes to Curve1, one at 7 goes to
            ' Curve2, and one at exactly 5 or outside 0 to 10 goes to neither.
            If (Temppoints(pntIdx).X > Temppoints(0).X) AndAlso (Temppoints(pntIdx).X < Temppoints(1).X) Then
                newPnts1.Add(mControlPntCollection.Item(pntIdx - 2))
            ElseIf (Temppoints(pntIdx).X > Temppoints(1).X) AndAlso (Temppoints(pntIdx).X < Temppoints(2).X) Then
                newPnts2.Add(mControlPntCollection.Item(pntIdx - 2))
            End If
        Next pntIdx

        Curve1.SetCtrlPnt(newPnts1)
        Curve2.SetCtrlPnt(newPnts2)
    End Sub
    ''' <summary>
    ''' Item order is Add Control Point, separator, base class items, separator, then the Fresnel
    ''' and Facet toggles, which flip their own check mark on click.
    ''' </summary>
    Protected Overrides Sub InitPopupMenu()

        Dim popmenu As Windows.Forms.ToolStripMenuItem
        Dim popseparator As Windows.Forms.ToolStripSeparator

        popmenu = New Windows.Forms.ToolStripMenuItem
        popmenu.Name = "Add Control Point"
        popmenu.Text = "Add Control Point"
        popmenu.Checked = False
        popmenu.Enabled = True
        popmenu.Visible = True
        AddHandler popmenu.Click, AddressOf Pop_AddCtrlPnt
        Me.mPopupMenu.Items.Add(popmenu)

        popseparator = New Windows.Forms.ToolStripSeparator()
        Me.mPopupMenu.Items.Add(popseparator)

        MyBase.InitPopupMenu()

        'add separator
        popseparator = New Windows.Forms.ToolStripSeparator()
        Me.mPopupMenu.Items.Add(popseparator)

        'Fresnel menu
        popmenu = New Windows.Forms.ToolStripMenuItem
        popmenu.Name = "Fresnel"
        popmenu.Text = "Fresnel"
        popmenu.Checked = False
        popmenu.Enabled = True
        popmenu.Visible = True
        popmenu.CheckOnClick = True
        AddHandler popmenu.Click, AddressOf Pop_Fresnel
        Me.mPopupMenu.Items.Add(popmenu)

        'Faceting menu
        popmenu = New Windows.Forms.ToolStripMenuItem
        popmenu.Name = "Facet"
        popmenu.Text = "Facet"
        popmenu.Checked = False
        popmenu.Enabled = True
        popmenu.Visible = True
        popmenu.CheckOnClick = True
        AddHandler popmenu.Click, AddressOf Pop_Facet
        Me.mPopupMenu.Items.Add(popmenu)

        Dim poptemp
        ' poptemp is late bound, which Option Strict Off allows, so .Name works on both menu items
        ' and separators. The item named "Spline" is not added here; it is expected among the base
        ' items and is checked to mark this segment type.
        For Each poptemp In mPopupMenu.Items
            If poptemp.Name = "Spline" Then
                poptemp.Checked = True
            End If
        Next poptemp
    End Sub
    ''' <summary>
    ''' Only the matrix reference and the type name are set; the points and control points are
    ''' assigned later through the base members.
    ''' </summary>
    Public Sub New(ByRef TransformMatrix As Object)
        mTransformMatrix = TransformMatrix
        mType = "Spline"
    End Sub
    Public Function GetLocalCurve() As PointF()
        ' Returns the cached array itself rather than a copy, unlike EvaluateCurve.
        If mLocalCurve Is Nothing Then EvaluateCurve()
        Return mLocalCurve
    End Function
    Public Function GetLocalFresnelCurve() As PointF()
        ' A single-line If covers every statement after Then, so both calls run only when the
        ' cache is empty.
        If mLocalFresnelCurve Is Nothing Then EvaluateCurve() : GetFresnelCurve()
        Return mLocalFresnelCurve
    End Function
    ''' <summary>
    ''' Nothing is cached here: the points from GetFacetedCurve are transformed with the
    ''' global-to-local matrix on every call.
    ''' </summary>
    Public Function GetLocalFacetedCurve() As PointF()
        Dim fpnts As PointF()
        fpnts = GetFacetedCurve()

        Dim lcMatrix As Matrix
        lcMatrix = GetGlobaltoLocalConversionMatrix()
        lcMatrix.TransformPoints(fpnts)
        Return fpnts
    End Function
    Public Overrides Function Length() As Double
        ' This function calculates the length of this segment
        Dim totalDist As Double
        Dim i As Integer

        ' The result depends on the sampling density of the last evaluation; only an empty cache
        ' triggers a 200-sample fit. Example: points (0,0), (3,4), (3,10) give 5 + 6 = 11.
        If mCurve Is Nothing Then EvaluateCurve(200)

        totalDist = 0

        For i = 0 To mCurve.Length - 2
            totalDist = totalDist + dist(mCurve(i), mCurve(i + 1))
        Next i

        Return totalDist
    End Function
    ''' <summary>
    ''' A straight segment is delegated to the base class. Fresnel takes precedence over faceting.
    ''' Otherwise a single spline edge named name-1 is defined through 20 fitted samples, and the
    ''' return value is that one edge.
    ''' </summary>
    Public Overrides Function GenerateEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer, Optional ByVal reverse As Boolean = False) As Integer
        Dim ctlPntCtr As Integer    'Control Point Counter
        Dim ctlPnt() As PointF    'Control Point Array
        Dim com As String    'DDE command

        If mControlPntCollection.Count = 0 Then
            Return MyBase.GenerateEdge(DDE, name, unit)
        End If

        If IsFresnel Then
            Return GenerateFresnelEdge(DDE, name, unit)
        ElseIf IsFaceted Then
            Return GenerateFacetedEdge(DDE, name, unit)
        End If

        ctlPnt = EvaluateCurve(20)

        For i As Integer = 0 To ctlPnt.Length - 1
            ctlPnt(i).X = Math.Round(ctlPnt.GetValue(i).X, 5)
            ctlPnt(i).Y = Math.Round(ctlPnt.GetValue(i).Y, 5)
        Next

        ' The fitted ends are replaced by the segment's own start and end positions, rounded the
        ' same way, so the exported ends match the end points exactly.
        ctlPnt(0).X = Math.Round(msPnt.Position.X, 5)
        ctlPnt(0).Y = Math.Round(msPnt.Position.Y, 5)
        ctlPnt(UBound(ctlPnt)).X = Math.Round(mePnt.Position.X, 5)
        ctlPnt(UBound(ctlPnt)).Y = Math.Round(mePnt.Position.Y, 5)

        'write edge 1
        com = ""
        com = "(define " & name & "-1 (edge:spline (list "
        DDE.SendCommand(com)

        For ctlPntCtr = 0 To ctlPnt.Length - 1
            ' Each position is sent as X, 0.0, Y scaled by 10^unit; with unit 3, X 1.23456 becomes
            ' 1234.56. The three closing parentheses sent afterwards close the list, edge:spline
            ' and define.
            com = "(position " & _CStr(ctlPnt(ctlPntCtr).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr).Y * 10 ^ unit, 5) & ")"
            DDE.SendCommand(com)
        Next
        com = ")))"
        DDE.SendCommand(com)

        Return 1

    End Function
    ''' <summary>
    ''' Refreshes the cached curve at 100 samples before asking for the Fresnel profile. The
    ''' function returns the number of edges defined, named name-1, name-2 and so on; a FresnelType
    ''' other than Triangle or Curved sends nothing and returns 0.
    ''' </summary>
    Protected Function GenerateFresnelEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer) As Integer
        Dim ctlPntCtr As Integer    'Control Point Counter
        Dim end_ As Integer
        Dim ctlPnt() As PointF    'Control Point Array
        Dim com As String    'DDE command
        Dim segCount As Integer

        EvaluateCurve(100)

        ctlPnt = GetFresnelCurve()

        For i As Integer = 0 To ctlPnt.Length - 1
            ctlPnt(i).X = Math.Round(ctlPnt.GetValue(i).X, 5)
            ctlPnt(i).Y = Math.Round(ctlPnt.GetValue(i).Y, 5)
        Next

        ctlPnt(0).X = Math.Round(msPnt.Position.X, 5)
        ctlPnt(0).Y = Math.Round(msPnt.Position.Y, 5)
        ctlPnt(UBound(ctlPnt)).X = Math.Round(mePnt.Position.X, 5)
        ctlPnt(UBound(ctlPnt)).Y = Math.Round(mePnt.Position.Y, 5)

        'write edge 1
        com = ""
        segCount = 0

        If FresnelType = cSegment.FresnelTypes.Triangle Then
            For ctlPntCtr = 0 To ctlPnt.Length - 2
                ' Pairs closer than 1e-6 are skipped without using a number, so the edge names
                ' stay contiguous.
                If dist(ctlPnt(ctlPntCtr), ctlPnt(ctlPntCtr + 1)) > 0.000001 Then
                    'If only a slope then write an edge
                    segCount = segCount + 1
                    com = "(define " & name & "-" & segCount & " (edge:linear (position " & _CStr(ctlPnt(ctlPntCtr).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr).Y * 10 ^ unit, 5) & ") "
                    com = com & "(position " & _CStr(ctlPnt(ctlPntCtr + 1).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr + 1).Y * 10 ^ unit, 5) & ")))"
                    DDE.SendCommand(com)
                End If
            Next
        ElseIf FresnelType = cSegment.FresnelTypes.Curved Then
            For ctlPntCtr = 0 To ctlPnt.Length - 2
                ' Consecutive points sharing X within 1e-5 form a vertical step and become a
                ' linear edge. Any other point starts a sloped run that becomes one spline edge.
                If Math.Abs(ctlPnt(ctlPntCtr).X - ctlPnt(ctlPntCtr + 1).X) < 0.00001 Then
                    'If are pointing at the same point then write a slope
                    If dist(ctlPnt(ctlPntCtr), ctlPnt(ctlPntCtr + 1)) > 0.000001 Then
                        'If only a slope then write an edge

                        segCount = segCount + 1

                        com = "(define " & name & "-" & segCount & " (edge:linear (position " & _CStr(ctlPnt(ctlPntCtr).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr).Y * 10 ^ unit, 5) & ") "
                        com = com & "(position " & _CStr(ctlPnt(ctlPntCtr + 1).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr + 1).Y * 10 ^ unit, 5) & ")))"
                        DDE.SendCommand(com)
                    End If
                Else
                    'A slope is found.

                    segCount = segCount + 1

                    end_ = -1

                    ' Searches for the next vertical step. Setting j to ctlPnt.Length pushes the
                    ' counter past its limit and ends the For loop early. end_ is the index where
                    ' that step begins.
                    For j As Integer = ctlPntCtr + 1 To ctlPnt.Length - 2
                        If Math.Abs(ctlPnt(j).X - ctlPnt(j + 1).X) < 0.00001 Then
                            end_ = j
                            j = ctlPnt.Length
                        End If
                    Next

                    If end_ = -1 Then
                        end_ = ctlPnt.Length - 1
                    End If

                    'write edge start 
                    com = "(define " & name & "-" & segCount & " (edge:spline (list "
                    DDE.SendCommand(com)

                    For i As Integer = ctlPntCtr To end_
                        com = "(position " & _CStr(ctlPnt(i).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(i).Y * 10 ^ unit, 5) & ") "
                        DDE.SendCommand(com)
                    Next

                    com = ")))"
                    DDE.SendCommand(com)

                    ' The loop's Next adds 1, so scanning resumes at end_. Example: if points 0 to
                    ' 2 slope and 2 to 3 is vertical, a spline runs through 0, 1 and 2, then 2 to
                    ' 3 is emitted as linear. When the run reaches the last point, the counter
                    ' passes the bound and the loop ends.
                    ctlPntCtr = end_ - 1
                End If
            Next
        End If

        Return segCount

    End Function
    ''' <summary>
    ''' Every consecutive pair of facet points farther apart than 1e-6 becomes one linear edge. The
    ''' return value is the number of edges defined.
    ''' </summary>
    Protected Function GenerateFacetedEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer) As Integer
        Dim ctlPntCtr As Integer    'Control Point Counter
        Dim ctlPnt() As PointF    'Control Point Array
        Dim com As String    'DDE command
        Dim segCount As Integer

        ctlPnt = GetFacetedCurve()

        For i As Integer = 0 To ctlPnt.Length - 1
            ctlPnt(i).X = Math.Round(ctlPnt.GetValue(i).X, 5)
            ctlPnt(i).Y = Math.Round(ctlPnt.GetValue(i).Y, 5)
        Next

        ctlPnt(0).X = Math.Round(msPnt.Position.X, 5)
        ctlPnt(0).Y = Math.Round(msPnt.Position.Y, 5)
        ctlPnt(UBound(ctlPnt)).X = Math.Round(mePnt.Position.X, 5)
        ctlPnt(UBound(ctlPnt)).Y = Math.Round(mePnt.Position.Y, 5)

        'write edge 1
        com = ""
        segCount = 0

        For ctlPntCtr = 0 To ctlPnt.Length - 2
            If dist(ctlPnt(ctlPntCtr), ctlPnt(ctlPntCtr + 1)) > 0.000001 Then
                'If only a slope then write an edge
                segCount = segCount + 1
                com = "(define " & name & "-" & segCount & " (edge:linear (position " & _CStr(ctlPnt(ctlPntCtr).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr).Y * 10 ^ unit, 5) & ") "
                com = com & "(position " & _CStr(ctlPnt(ctlPntCtr + 1).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ctlPnt(ctlPntCtr + 1).Y * 10 ^ unit, 5) & ")))"
                DDE.SendCommand(com)
            End If
        Next

        Return segCount

    End Function
    Public Overridable Function GetFresnelCurve() As PointF()

        ' Any method other than DOE, EquaWidth or EquaHeight leaves the return value as Nothing.
        Select Case mFresnelMethod
            Case FresnelizingMethods.DOE
                GetFresnelCurve = GetFresnelCurve_DOE()
            Case FresnelizingMethods.EquaWidth
                GetFresnelCurve = GetFresnelCurve_EquaWidth()
            Case FresnelizingMethods.EquaHeight
                GetFresnelCurve = GetFresnelCurve_EquaHeight()
        End Select

    End Function
    ''' <summary>
    ''' Folds a height into one fringe period and reports the offset applied through shift. Fringe
    ''' must be positive, or the loops never end. Example with Fringe 1: 2.5 gives 0.5 with shift
    ''' -2.0; 3 gives 1 with shift -2; -2.5 gives 0.5 with shift 3.0.
    ''' </summary>
    Private Function FresnelizeProfile(ByVal Height As Double, ByVal Fringe As Double, ByRef shift As Double) As Double
        Dim initialH As Double
        initialH = Height
        If Height >= 0 Then
            Do While Height > Fringe
                Height = Height - Fringe
            Loop

            If Height < 0 Then
                Height = Height + Fringe
            End If
        Else
            Do While Height < 0
                Height = Height + Fringe
            Loop
        End If

        shift = Height - initialH

        Return Height
    End Function
    ''' <summary>
    ''' Returns the spline's local Y at each requested local X, fitting the same start, end and
    ''' control points as EvaluateCurve. Without control points every answer is the start point's
    ''' local Y.
    ''' </summary>
    Protected Overridable Function GetLocalY(ByVal localX() As Double) As Double()
        If localX Is Nothing Then
            Return Nothing
        End If

        Dim prevPnt As cSegmentPoint
        Dim tPnts As PointF()
        Dim Py(UBound(localX)) As Double
        Dim scanMode As Boolean
        scanMode = False
        If msPnt.Position.X < 0 And mePnt.Position.X < 0 Then scanMode = True

        tPnts = Nothing
        Dim lcMatrix As Drawing2D.Matrix
        lcMatrix = GetGlobaltoLocalConversionMatrix()

        If mControlPntCollection.Count = 0 Then

            ReDim tPnts(0)
            tPnts(0) = msPnt.Position
            lcMatrix.TransformPoints(tPnts)
            For i As Integer = 0 To UBound(localX)
                Py(i) = tPnts(0).Y
            Next
            Return Py
        End If

        ReDim tPnts(1 + mControlPntCollection.Count)
        tPnts(0) = msPnt.Position
        tPnts(1) = mePnt.Position
        Dim pntIdx As Integer
        For pntIdx = 1 To mControlPntCollection.Count
            prevPnt = mControlPntCollection.Item(pntIdx)
            tPnts(1 + pntIdx) = prevPnt.Position
        Next

        lcMatrix.TransformPoints(tPnts)

        If scanMode Then
            Dim refX As Single

            refX = tPnts(1).X

            For i As Integer = 0 To UBound(tPnts)
                tPnts(i).X = refX - tPnts(i).X
            Next

            ' The requested X values are mirrored in place. Arrays are passed as references, so
            ' the caller's array holds mirrored values after return.
            For i As Integer = 0 To UBound(localX)
                localX(i) = refX - localX(i)
            Next
        End If

        Dim Tx(UBound(tPnts)) As Double
        Dim Ty(UBound(tPnts)) As Double
        For i As Integer = 0 To UBound(tPnts)
            Tx(i) = tPnts(i).X
            Ty(i) = tPnts(i).Y
        Next

        Dim fx As Double()
        Dim fy As Double()
        fx = Nothing
        fy = Nothing

        ' A single query is bracketed by a start-side X and an end-side X, with the query in the
        ' middle, and the middle result fy(1) is taken. In scan mode the end bracket is 0, the
        ' mirrored X of the end point.
        If Py.Length = 1 Then
            ReDim fx(2)

            If scanMode Then
                fx(0) = tPnts(1).X - tPnts(0).X
            Else
                fx(0) = tPnts(0).X
            End If

            For i As Integer = 1 To UBound(fx) - 1
                fx(i) = localX(i - 1)
            Next

            If scanMode Then
                fx(UBound(fx)) = 0
            Else
                fx(UBound(fx)) = tPnts(1).X
            End If

            clsFitting.SplineFitting(Tx, Ty, fx, fy)

            For i As Integer = 0 To UBound(Py)
                Py(i) = fy(1 + i)
            Next
        Else
            clsFitting.SplineFitting(Tx, Ty, localX, Py)
        End If

        Return Py
    End Function
    ''' <summary>
    ''' Both points are moved into the local frame. The signed offset along local X or Y, chosen by
    ''' MovingMode, is rounded to 6 decimals; any other mode returns 0. Example: start (1,2) and
    ''' control (4.5,3) with Xonly give 3.5.
    ''' </summary>
    Public Overridable Function GetControlPointDistance(ByVal CtrlPnt As cSegmentPoint) As Double
        ' Return the distance of the ctrlPnt from the Segment start point.
        Dim lcCnvtMatrix As Drawing2D.Matrix
        Dim Pnts(1) As PointF

        Pnts(0) = msPnt.Position
        Pnts(1) = CtrlPnt.Position

        lcCnvtMatrix = GetGlobaltoLocalConversionMatrix()

        lcCnvtMatrix.TransformPoints(Pnts)

        Select Case CtrlPnt.MovingMode
            Case cSegmentPoint.MovingModes.Xonly
                Return Math.Round(CDbl(Pnts(1).X - Pnts(0).X), 6)    'Return distance
            Case cSegmentPoint.MovingModes.Yonly
                Return Math.Round(CDbl(Pnts(1).Y - Pnts(0).Y), 6)    'Return distance
        End Select

        Return 0
    End Function
End Class
