' Models an elliptical arc defined by a start point, an end point and one control point. GetLocalY
' converts the three points into the local frame, derives the two semi-axes and stores them in
' mRadiusX and mRadiusY. The constructor's read-only parameters and GenerateEdge then read those
' stored radii. Split produces two ellipses that meet at the split point, each with a new midpoint
' control point. GenerateEdge sends the arc as scripted edge commands through the DDE object. It
' falls back to a straight edge when either radius is zero, and hands off to the fresnel or
' faceted generator when those flags are set.
Partial Public Class cEllipse
    Inherits cSpline

    ''' <summary>
    ''' Semi-axis lengths in local units, recomputed only as a side effect of GetLocalY; until it
    ''' runs again they keep their last values, which GenerateEdge and the radius parameters read as
    ''' they stand.
    ''' </summary>
    Private mRadiusX As Double
    Private mRadiusY As Double

    Public ReadOnly Property RadiusX() As Double
        Get
            Return mRadiusX
        End Get
    End Property

    ''' <summary>
    ''' Unlike RadiusX this can be set from outside, but GetLocalY overwrites it whenever it
    ''' recomputes the curve with a control point present.
    ''' </summary>
    Public Property RadiusY() As Double
        Get
            Return mRadiusY
        End Get
        Set(ByVal Value As Double)
            mRadiusY = Value
        End Set
    End Property

    Public Overrides Property StartSegPnt() As cSegmentPoint
        Get
            Return MyBase.StartSegPnt
        End Get
        Set(ByVal Value As cSegmentPoint)
            MyBase.StartSegPnt = Value
        End Set
    End Property

    Public Overrides Property EndSegPnt() As cSegmentPoint
        Get
            Return MyBase.EndSegPnt
        End Get
        Set(ByVal Value As cSegmentPoint)
            MyBase.EndSegPnt = Value
        End Set
    End Property

    Sub New(ByRef TransformMatrix)
        MyBase.New(TransformMatrix)
        mType = "Ellipse"

        ' Clears whatever items the menu holds and rebuilds it through the overriding
        ' InitPopupMenu, so the ellipse-specific hiding and checking is applied.
        mPopupMenu.Items.Clear()
        InitPopupMenu()

        ' Fresh start and end points are assigned here; the control point that shapes the arc is
        ' added separately, as Split does through AddCtrlPnt.
        msPnt = New cSegmentPoint(0)
        mePnt = New cSegmentPoint(0)


        'Parameters
        Dim p As cParameter
        ' Two read-only, non-variable parameters expose the radii, rounded to 6 decimals by
        ' GetParam0 and GetParam1, so a radius of 2.12345678 shows as 2.123457.
        p = New cParameter(AddressOf Me.GetParam0, Nothing)
        p.CanBeVariable = False
        p.Description = "Radius - H"
        p.Writable = False
        Dim p1 As cParameter
        p1 = New cParameter(AddressOf Me.GetParam1, Nothing)
        p1.CanBeVariable = False
        p1.Description = "Radius - V"
        p1.Writable = False

        mParameterCollection.Add(p)
        mParameterCollection.Add(p1)
    End Sub

    Private Function GetParam0() As Object
        Return Math.Round(mRadiusX, 6)
    End Function

    Private Function GetParam1() As Object
        Return Math.Round(mRadiusY, 6)
    End Function

    Protected Overrides Sub InitPopupMenu()
        MyBase.InitPopupMenu()

        Dim s() As String
        s = cSegment.GetAllAvaliableSegmentTypes()

        Dim p As Object
        Dim m As ToolStripMenuItem
        Dim j As Integer
        ' Hides the Add Control Point entry and, among items whose name matches a segment type,
        ' checks only the one named Ellipse and unchecks the rest; other items are left untouched.
        For Each p In mPopupMenu.Items
            If TypeOf p Is ToolStripMenuItem Then
                m = CType(p, ToolStripMenuItem)
                If m.Name = "Add Control Point" Then
                    m.Visible = False
                    Continue For
                End If
                For j = 0 To UBound(s)
                    If m.Name = s(j) Then
                        If m.Name = "Ellipse" Then
                            m.Checked = True
                        Else
                            m.Checked = False
                        End If
                    End If
                Next
            End If
        Next p
    End Sub

    ''' <summary>
    ''' Both halves share this curve's transform matrix and are given SegPnt, Curve1 as its end and
    ''' Curve2 as its start; the fresnel and facet settings are copied to each so both halves export
    ''' the same way.
    ''' </summary>
    Overrides Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)
        Curve1 = New cEllipse(mTransformMatrix)
        Curve2 = New cEllipse(mTransformMatrix)

        Curve1.Name = Name
        Curve1.StartSegPnt = StartSegPnt
        Curve1.EndSegPnt = SegPnt
        Curve2.StartSegPnt = SegPnt
        Curve2.EndSegPnt = EndSegPnt
        Curve1.ObjectID = Me.ObjectID
        Curve2.ObjectID = Me.ObjectID

        Curve1.IsFresnel = Me.IsFresnel
        Curve2.IsFresnel = Me.IsFresnel
        Curve1.IsFaceted = Me.IsFaceted
        Curve2.IsFaceted = Me.IsFaceted
        Curve1.FresnelingMethod = Me.FresnelingMethod
        Curve2.FresnelingMethod = Me.FresnelingMethod
        Curve1.FresnelType = Me.FresnelType
        Curve2.FresnelType = Me.FresnelType
        Curve1.Fringe = Me.Fringe
        Curve2.Fringe = Me.Fringe
        Curve1.FresnelHeight = Me.FresnelHeight
        Curve2.FresnelHeight = Me.FresnelHeight
        Curve1.FacetizingMethod = Me.FacetizingMethod
        Curve2.FacetizingMethod = Me.FacetizingMethod
        Curve1.FacetSegNum = Me.FacetSegNum
        Curve2.FacetSegNum = Me.FacetSegNum

        'insert the control point
        Dim CtrlPnt As New cSegmentPoint(1)
        CtrlPnt.Parent = Curve1
        CtrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        CtrlPnt.ScalingFactor = CType(GetCtrlPnt.Item(1), cSegmentPoint).ScalingFactor
        CtrlPnt.Position = New PointF((Curve1.StartSegPnt.Position.X + Curve1.EndSegPnt.Position.X) / 2, (Curve1.StartSegPnt.Position.Y + Curve1.EndSegPnt.Position.Y) / 2)
        CtrlPnt.Size = 4
        CtrlPnt.DrawColor = Color.Gray
        CtrlPnt.ObjectID = Curve1.ObjectID

        Dim PopupMenu As ContextMenuStrip
        ' The control point's own context menu is emptied, leaving it no menu actions.
        PopupMenu = CtrlPnt.PopupMenu
        PopupMenu.Items.Clear()

        Curve1.AddCtrlPnt(CtrlPnt)

        CtrlPnt = New cSegmentPoint(1)
        CtrlPnt.Parent = Curve2
        CtrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        CtrlPnt.ScalingFactor = CType(GetCtrlPnt.Item(1), cSegmentPoint).ScalingFactor
        CtrlPnt.Position = New PointF((Curve2.StartSegPnt.Position.X + Curve2.EndSegPnt.Position.X) / 2, (Curve2.StartSegPnt.Position.Y + Curve2.EndSegPnt.Position.Y) / 2)
        CtrlPnt.Size = 4
        CtrlPnt.DrawColor = Color.Gray
        CtrlPnt.ObjectID = Curve2.ObjectID

        PopupMenu = CtrlPnt.PopupMenu
        PopupMenu.Items.Clear()

        Curve2.AddCtrlPnt(CtrlPnt)
    End Sub
    ''' <summary>
    ''' Returns 1 on each path that sends commands itself; coordinates are multiplied by 10^unit, so
    ''' with unit 3 an X of 1.25 is written as 1250, and the data Y goes into the third position
    ''' coordinate with 0.0 in the second.
    ''' </summary>
    Public Overrides Function GenerateEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer, Optional ByVal reverse As Boolean = False) As Integer
        Dim strCMD As String = ""
        Dim ppATransform() As PointF
        Dim x1, y1, x2, y2 As Single
        Dim i As Integer


        ' A zero radius means the arc has collapsed to a line, so a linear edge from start to end
        ' is sent instead, with the two positions swapped when reverse is set.
        If (mRadiusY = 0 OrElse mRadiusX = 0) Then
            x1 = Math.Round(Me.msPnt.Position.X, 5)
            y1 = Math.Round(Me.msPnt.Position.Y, 5)
            x2 = Math.Round(Me.mePnt.Position.X, 5)
            y2 = Math.Round(Me.mePnt.Position.Y, 5)
            If Not reverse Then
                strCMD = "(define " & name & "-1 (edge:linear (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & ") (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & "))) "
            Else
                strCMD = "(define " & name & "-1 (edge:linear (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & ") (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & "))) "
            End If
            'send to DE
            DDE.SendCommand(strCMD)
            Return 1
        End If


        ' The fresnel and faceted generators receive only DDE, name and unit.
        If IsFresnel Then
            Return GenerateFresnelEdge(DDE, name, unit)
        ElseIf IsFaceted Then
            Return GenerateFacetedEdge(DDE, name, unit)
        End If


        ' The sampled points are rounded to 5 decimals, then the first and last are overwritten
        ' with the rounded start and end positions, so the spline ends exactly on the segment's
        ' endpoints whatever EvaluateCurve returned there.
        ppATransform = Me.EvaluateCurve(21)

        For i = 0 To ppATransform.Length - 1
            ppATransform(i).X = Math.Round(ppATransform(i).X, 5)
            ppATransform(i).Y = Math.Round(ppATransform(i).Y, 5)
        Next

        ppATransform(0).X = Math.Round(msPnt.Position.X, 5)
        ppATransform(0).Y = Math.Round(msPnt.Position.Y, 5)
        ppATransform(UBound(ppATransform)).X = Math.Round(mePnt.Position.X, 5)
        ppATransform(UBound(ppATransform)).Y = Math.Round(mePnt.Position.Y, 5)

        ' The spline is sent in pieces: the opening with the list, one position per sampled point,
        ' then the closing parentheses, which together make one define expression.
        strCMD = "(define " & name & "-1 (edge:spline (list "

        DDE.SendCommand(strCMD)

        For i = 0 To ppATransform.Length - 1
            strCMD = "(position " & _CStr(ppATransform(i).X * 10 ^ unit, 5) & " 0.0 " & _CStr(ppATransform(i).Y * 10 ^ unit, 5) & ")"
            DDE.SendCommand(strCMD)
        Next
        strCMD = ")))"
        DDE.SendCommand(strCMD)

        Return 1
    End Function


    ''' <summary>
    ''' Returns the profile from the method selected by mFresnelMethod; when the first two local
    ''' points share an X within 0.00001, the curve is treated as a mirror-image edge and processed
    ''' in trimmed form.
    ''' </summary>
    Public Overrides Function GetFresnelCurve() As PointF()
        Dim ppA() As PointF = Nothing
        If Math.Abs(mLocalCurve(0).X - mLocalCurve(1).X) < 0.00001 Then
            'mirror image edge
            Dim ppATemp() As PointF

            ' PointF is a structure, so the cloned array holds independent copies that survive the
            ' ReDim below and are used to restore mLocalCurve afterwards.
            ppATemp = mLocalCurve.Clone

            ' Drops the first and last points, so 23 points become the 21 taken from indexes 1 to
            ' 21, and the start and end positions are moved onto the new ends for the duration of
            ' the method call.
            ReDim mLocalCurve(UBound(mLocalCurve) - 2)
            Dim i As Integer

            For i = 1 To UBound(ppATemp) - 1
                mLocalCurve(i - 1) = ppATemp(i)
            Next

            Dim ppltmp As PointF
            Dim pplphTMP As PointF

            ppltmp = Me.msPnt.Position
            pplphTMP = Me.mePnt.Position

            Me.msPnt.Position = mLocalCurve(0)
            Me.mePnt.Position = mLocalCurve(UBound(mLocalCurve))


            Select Case mFresnelMethod
                Case FresnelizingMethods.DOE
                    ppA = Me.GetFresnelCurve_DOE()
                Case FresnelizingMethods.EquaWidth
                    ppA = Me.GetFresnelCurve_EquaWidth()
                Case FresnelizingMethods.EquaHeight
                    ppA = Me.GetFresnelCurve_EquaHeight()
            End Select


            ' Positions and the full local curve are restored before the result is wrapped, so
            ' callers see the segment unchanged.
            Me.msPnt.Position = ppltmp
            Me.mePnt.Position = pplphTMP

            ReDim mLocalCurve(UBound(ppATemp))
            For i = 0 To UBound(ppATemp)
                mLocalCurve(i) = ppATemp(i)
            Next

            Dim pp() As PointF

            ' The result is framed by the original start and end positions, giving ppA.Length + 2
            ' points.
            ReDim pp(ppA.Length + 1)

            pp(0) = Me.msPnt.Position
            For i = 1 To UBound(pp) - 1
                pp(i) = ppA(i - 1)
            Next
            pp(UBound(pp)) = Me.mePnt.Position

            Return pp
        Else
            Select Case mFresnelMethod
                Case FresnelizingMethods.DOE
                    ppA = Me.GetFresnelCurve_DOE()
                Case FresnelizingMethods.EquaWidth
                    ppA = Me.GetFresnelCurve_EquaWidth()
                Case FresnelizingMethods.EquaHeight
                    ppA = Me.GetFresnelCurve_EquaHeight()
            End Select

            Return ppA
        End If

    End Function


    ''' <summary>
    ''' Computes the local Y for each given local X from the start, control and end points converted
    ''' by the global-to-local matrix, and stores the semi-axes it derives.
    ''' </summary>
    Protected Overrides Function GetLocalY(ByVal localX() As Double) As Double()
        Dim i As Integer
        Dim dCenter, dTmp As Double
        Dim y() As Double

        ReDim y(UBound(localX))
        Dim mA As Drawing2D.Matrix

        mA = Me.GetGlobaltoLocalConversionMatrix


        Dim pp(2) As PointF

        ' Without a control point every X maps to the start point's local Y, a flat curve, and
        ' both radii are left as they were.
        If mControlPntCollection.Count = 0 Then 'circle 
            ReDim pp(0)
            pp(0) = msPnt.Position
            mA.TransformPoints(pp)

            For i = 0 To UBound(localX)
                y(i) = pp(0).Y
            Next
            Return y
        End If

        pp(0) = msPnt.Position
        pp(1) = CType(mControlPntCollection.Item(1), cSegmentPoint).Position
        pp(2) = mePnt.Position
        mA.TransformPoints(pp)


        Dim x0, cx As Double
        Dim sign, yA, yB As Double

        ' The centre takes its X from the control point and its Y, held in cx, from the mean of
        ' the endpoints' Ys; RadiusX is half the endpoint span in X.
        x0 = (pp(1).X)
        cx = (pp(0).Y + pp(2).Y) * 0.5
        mRadiusX = Math.Abs(pp(2).X - pp(0).X) * 0.5    'semi-axis length

        ' When dist reports the control and start Ys within 0.00001, RadiusY becomes 0 and the
        ' curve is flat at the start point's Y.
        If dist(pp(0).Y, pp(1).Y) < 0.00001 Then
            mRadiusY = 0

            For i = 0 To UBound(localX)
                y(i) = pp(0).Y
            Next
            Return y
        End If


        mRadiusY = Math.Abs(pp(1).Y - cx)

        sign = 1
        yA = 0
        yB = 0

        ' Because x0 is the control point's own X, dCenter works out to RadiusY squared, and sign
        ' picks the half of the ellipse nearer the control point, -1 when it lies below the
        ' centre.
        dCenter = mRadiusY ^ 2 * (1 - ((pp(1).X - x0) ^ 2) / mRadiusX ^ 2)

        If Math.Abs(dCenter) < 0.00001 Then
            dCenter = 0
        End If

        If dCenter >= 0 Then
            yA = Math.Sqrt(dCenter) + cx
            yB = cx - Math.Sqrt(dCenter)
            If dist(yA, pp(1).Y) > dist(yB, pp(1).Y) Then sign = -1
        Else
            Return Nothing
        End If

        ' Example: start (0,0), end (10,0) and control (5,3) give x0 5, cx 0, RadiusX 5, RadiusY 3
        ' and sign 1; at X 8 the term is 9 × (1 − 9/25) = 5.76, so Y is 2.4; terms within 0.00001
        ' of zero are clamped to 0.
        For i = 0 To UBound(localX)
            dTmp = mRadiusY ^ 2 * (1 - ((localX(i) - x0) ^ 2) / mRadiusX ^ 2)

            If Math.Abs(dTmp) < 0.00001 Then
                dTmp = 0
            End If

            y(i) = cx + sign * Math.Sqrt(dTmp)
        Next
        Return y
    End Function
End Class
