' A drawable profile segment whose shape is a conic section, described by a conic constant and a
' curvature. SetCCandCV goes from those two numbers to geometry: it solves the conic through the
' start point and moves control points 1 and 2 onto it. GetLocalY goes the other way: it refits
' the conic from the start point and the two control points, stores mCC and mCV, and samples local
' Y. Both work in local coordinates from GetGlobaltoLocalConversionMatrix, with X shifted so the
' end points sit symmetric about zero, and both expect control points 1 and 2 to exist, as Split
' creates them. GenerateEdge sends the sampled curve as edge definitions through the DDE object.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Partial Public Class cConic
    Inherits cSpline
    '表面與公式, 請見角錐曲面S.O.R
    Private mCC As Double
    ''' <summary>
    ''' Within this file mCC and mCV are assigned only by GetLocalY, so they hold the values of the
    ''' last fit, not those last passed to SetCCandCV.
    ''' </summary>
    Private mCV As Double

    '錐線常數
    Public ReadOnly Property ConicCostant() As Double
        Get
            ConicCostant = mCC
        End Get
    End Property

    '曲率
    Public ReadOnly Property Curvature() As Double
        Get
            Curvature = mCV
        End Get
    End Property

    Public Overrides Property StartSegPnt() As cSegmentPoint
        Get
            StartSegPnt = MyBase.StartSegPnt
        End Get
        Set(ByVal value As cSegmentPoint)
            ' The central point follows the real end points, not only the constructor's.
            If msPnt IsNot Nothing Then RemoveHandler msPnt.SegPntMoved, AddressOf UpdateCentralPnt
            MyBase.StartSegPnt = value
            If value IsNot Nothing Then AddHandler value.SegPntMoved, AddressOf UpdateCentralPnt
        End Set
    End Property
    Public Overrides Property EndSegPnt() As cSegmentPoint
        Get
            EndSegPnt = MyBase.EndSegPnt
        End Get
        Set(ByVal value As cSegmentPoint)
            ' The central point follows the real end points, not only the constructor's.
            If mePnt IsNot Nothing Then RemoveHandler mePnt.SegPntMoved, AddressOf UpdateCentralPnt
            MyBase.EndSegPnt = value
            If value IsNot Nothing Then AddHandler value.SegPntMoved, AddressOf UpdateCentralPnt
        End Set
    End Property

    ''' <summary>
    ''' Creates new start and end points and registers two writable parameters whose setters route
    ''' through SetCCandCV; no control points are made here, so GetLocalY takes its flat branch
    ''' until some are added.
    ''' </summary>
    Public Sub New(ByRef TransformMatrix As Object)
        MyBase.New(TransformMatrix)

        mType = "Conic"
        ' The items are cleared before InitPopupMenu rebuilds the menu through the base list and
        ' then adjusts it.
        mPopupMenu.Items.Clear()
        InitPopupMenu()

        msPnt = New cSegmentPoint(0)
        mePnt = New cSegmentPoint(0)
        ' Hooked directly on the fields because the overriding setters are not used here; later
        ' replacements go through StartSegPnt and EndSegPnt, which move the handler to the new
        ' point.
        AddHandler msPnt.SegPntMoved, AddressOf UpdateCentralPnt
        AddHandler mePnt.SegPntMoved, AddressOf UpdateCentralPnt

        Dim Prm0, Prm1 As cParameter

        Prm0 = New cParameter(AddressOf GetParam0, AddressOf SetParam0)
        Prm0.CanBeVariable = True
        Prm0.Description = "Conic constant"
        Prm0.Writable = True

        Prm1 = New cParameter(AddressOf GetParam1, AddressOf SetParam1)
        Prm1.CanBeVariable = True
        Prm1.Description = "Curvature"
        Prm1.Writable = True

        ' Adding order fixes the parameter order: conic constant first, then curvature.
        Call mParameterCollection.Add(Prm0)
        Call mParameterCollection.Add(Prm1)

    End Sub

    Protected Overrides Sub InitPopupMenu()
        Dim oItem As Object
        Dim pitem As ToolStripMenuItem
        Dim SegTypes() As String
        Dim i As Integer

        Call MyBase.InitPopupMenu()

        SegTypes = GetAllAvaliableSegmentTypes()

        For Each oItem In mPopupMenu.Items
            If TypeOf oItem Is ToolStripMenuItem Then
                pitem = oItem
                ' Hidden because GetLocalY and SetCCandCV read only control points 1 and 2, so
                ' extra control points would not change the shape.
                If pitem.Name = "Add Control Point" Then
                    pitem.Visible = False
                Else
                    ' Among items named after a segment type, only Conic is ticked; items with
                    ' other names keep their state.
                    For i = 0 To UBound(SegTypes)
                        If pitem.Name = SegTypes(i) Then
                            If pitem.Name = "Conic" Then
                                pitem.Checked = True
                            Else
                                pitem.Checked = False
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Private Function GetParam0() As Object
        ' Rounded to 6 decimals for display; the field itself keeps full precision.
        GetParam0 = Math.Round(mCC, 6)
    End Function

    Private Sub SetParam0(ByVal NewValue As Object)
        ' Keeps the current curvature; SetCCandCV only moves control points, so mCC changes when
        ' GetLocalY next refits.
        Call SetCCandCV(CDbl(NewValue), mCV)
    End Sub

    Private Function GetParam1() As Object
        GetParam1 = Math.Round(mCV, 6)
    End Function

    Private Sub SetParam1(ByVal NewValue As Object)
        Call SetCCandCV(mCC, CDbl(NewValue))
    End Sub

    ''' <summary>
    ''' Emits define commands named name-1, name-2 and so on, scaling coordinates by 10^unit and
    ''' writing each point as (position x 0.0 y). It returns the number of edges defined: 1 for a
    ''' straight segment or a plain spline, 3 when linear pieces bracket the spline, or the Fresnel
    ''' or faceted generator's result.
    ''' </summary>
    Public Overrides Function GenerateEdge(ByVal DDE As clsTPBasicClass.clsTPBasicClass, ByVal name As String, ByVal unit As Integer, Optional ByVal reverse As Boolean = False) As Integer
        Dim tempStr As String
        Dim SegNum As Integer
        Dim done As Boolean
        Dim Pnts() As PointF
        Dim i As Integer
        Dim x1, y1 As Single
        Dim x2, y2 As Single
        Dim j As Integer

        tempStr = ""

        '繪出曲線
        Pnts = EvaluateCurve(21)
        ' A two-point result means the curve is straight, so one linear edge joins the end points;
        ' reverse swaps their order in this branch.
        If UBound(Pnts) = 1 Then
            '為直線段
            x1 = System.Math.Round(msPnt.Position.X, 5)
            y1 = System.Math.Round(msPnt.Position.Y, 5)
            x2 = System.Math.Round(mePnt.Position.X, 5)
            y2 = System.Math.Round(mePnt.Position.Y, 5)
            If Not reverse Then
                tempStr = "(define " & name & "-1 (edge:linear (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & ") (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & "))) "
            Else
                tempStr = "(define " & name & "-1 (edge:linear (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & ") (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & "))) "
            End If
            Call DDE.SendCommand((tempStr))
            GenerateEdge = 1

            Exit Function
        ElseIf IsFresnel Then
            GenerateEdge = GenerateFresnelEdge(DDE, name, unit)
            Exit Function
        ElseIf IsFaceted Then
            GenerateEdge = GenerateFacetedEdge(DDE, name, unit)
            Exit Function
        End If
        ' Samples are rounded to 5 decimals and the first and last are replaced by the exact end
        ' point positions, so segments built on shared points meet at identical coordinates.
        For i = 0 To UBound(Pnts)
            Pnts(i).X = System.Math.Round(Pnts(i).X, 5)
            Pnts(i).Y = System.Math.Round(Pnts(i).Y, 5)
        Next
        Pnts(0).X = System.Math.Round(msPnt.Position.X, 5)
        Pnts(0).Y = System.Math.Round(msPnt.Position.Y, 5)
        Pnts(UBound(Pnts)).X = System.Math.Round(mePnt.Position.X, 5)
        Pnts(UBound(Pnts)).Y = System.Math.Round(mePnt.Position.Y, 5)

        '當有同一個點時
        done = False
        SegNum = 1
        ' When the first two samples' X values are within 1e-5 of each other, the first and last
        ' steps are sent as linear edges and the spline covers only the inner samples.
        If dist(Pnts(0).X, Pnts(1).X) < 0.00001 Then
            done = True
            x1 = Pnts(0).X
            y1 = Pnts(0).Y
            x2 = Pnts(1).X
            y2 = Pnts(1).Y
            tempStr = "(define " & name & "-" & SegNum & " (edge:linear (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & ") (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & "))) "
            Call DDE.SendCommand((tempStr))
            SegNum = SegNum + 1
        End If

        '繪線段
        tempStr = "(define " & name & "-" & SegNum & " (edge:spline (list "
        Call DDE.SendCommand((tempStr))
        ' With SegNum 1 this runs from index 0 to UBound; with SegNum 2 it runs from 1 to
        ' UBound-1, so the spline starts and ends where the linear edges do.
        For j = SegNum - 1 To UBound(Pnts) - SegNum + 1
            tempStr = "(position " & _CStr(Pnts(j).X * 10 ^ unit, 5) & " 0.0 " & _CStr(Pnts(j).Y * 10 ^ unit, 5) & ")"
            Call DDE.SendCommand((tempStr))
        Next
        tempStr = ")))"
        Call DDE.SendCommand((tempStr))
        SegNum = SegNum + 1

        If done Then
            x1 = Pnts(UBound(Pnts) - 1).X
            y1 = Pnts(UBound(Pnts) - 1).Y
            x2 = Pnts(UBound(Pnts)).X
            y2 = Pnts(UBound(Pnts)).Y
            tempStr = "(define " & name & "-" & SegNum & " (edge:linear (position " & _CStr(x1 * 10 ^ unit, 5) & " 0.0 " & _CStr(y1 * 10 ^ unit, 5) & ") (position " & _CStr(x2 * 10 ^ unit, 5) & " 0.0 " & _CStr(y2 * 10 ^ unit, 5) & "))) "
            Call DDE.SendCommand((tempStr))
            SegNum = SegNum + 1
        End If

        ' SegNum is one past the last edge number, so this is 1 or 3.
        GenerateEdge = SegNum - 1

    End Function

    ''' <summary>
    ''' Builds two conics that share SegPnt as their joint and copy this segment's ObjectID and
    ''' Fresnel and facet settings; only Curve1 takes the Name. Each half gets a control point at
    ''' the midpoint of its ends, limited to Y moves, and then a sub control point; adding them in
    ''' that order gives SetCCandCV and GetLocalY the items 1 and 2 they read.
    ''' </summary>
    Public Overrides Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)
        Dim ctrlPnt As cSegmentPoint
        Dim subCtrlPnt As cSegmentPoint
        Dim popmenu As ContextMenuStrip

        Curve1 = New cConic(mTransformMatrix)
        Curve2 = New cConic(mTransformMatrix)
        Curve1.Name = Name
        Curve1.StartSegPnt = StartSegPnt
        Curve1.EndSegPnt = SegPnt
        Curve2.StartSegPnt = SegPnt
        Curve2.EndSegPnt = EndSegPnt
        Curve1.ObjectID = ObjectID
        Curve2.ObjectID = ObjectID
        Curve1.IsFresnel = IsFresnel
        Curve2.IsFresnel = IsFresnel
        Curve1.IsFaceted = IsFaceted
        Curve2.IsFaceted = IsFaceted
        Curve1.FresnelingMethod = FresnelingMethod
        Curve2.FresnelingMethod = FresnelingMethod
        Curve1.FresnelType = FresnelType
        Curve2.FresnelType = FresnelType
        Curve1.Fringe = Fringe
        Curve2.Fringe = Fringe
        Curve1.FresnelHeight = FresnelHeight
        Curve2.FresnelHeight = FresnelHeight
        Curve1.FacetizingMethod = FacetizingMethod
        Curve2.FacetizingMethod = FacetizingMethod
        Curve1.FacetSegNum = FacetSegNum
        Curve2.FacetSegNum = FacetSegNum

        ctrlPnt = New cSegmentPoint(1)
        ctrlPnt.Parent = Curve1
        ctrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        ' The scaling factor comes from index 1 of this segment's GetCtrlPnt, so this segment
        ' needs control points before it is split.
        ctrlPnt.ScalingFactor = CType(GetCtrlPnt()(1), cSegmentPoint).ScalingFactor
        With Curve1
            ctrlPnt.Position = New PointF((.StartSegPnt.Position.X + .EndSegPnt.Position.X) / 2, (.StartSegPnt.Position.Y + .EndSegPnt.Position.Y) / 2)
        End With
        ctrlPnt.Size = 4
        ctrlPnt.DrawColor = Color.Gray
        ctrlPnt.ObjectID = Curve1.ObjectID
        popmenu = ctrlPnt.PopupMenu
        ' The control point's menu is emptied, leaving it no context actions.
        popmenu.Items.Clear()
        Call Curve1.AddCtrlPnt(ctrlPnt)

        subCtrlPnt = New cSegmentPoint(1)
        subCtrlPnt.Parent = Curve1
        subCtrlPnt.ScalingFactor = ctrlPnt.ScalingFactor
        ' Curve1's sub point lies halfway between its start and its mid control point.
        subCtrlPnt.Position = New PointF((Curve1.StartSegPnt.Position.X + ctrlPnt.Position.X) / 2, (Curve1.StartSegPnt.Position.Y + ctrlPnt.Position.Y) / 2)
        subCtrlPnt.Size = 4
        subCtrlPnt.DrawColor = Color.Gray
        subCtrlPnt.ObjectID = Curve1.ObjectID
        popmenu = subCtrlPnt.PopupMenu
        popmenu.Items.Clear()
        Call Curve1.AddCtrlPnt(subCtrlPnt)

        ctrlPnt = New cSegmentPoint(1)
        ctrlPnt.Parent = Curve2
        ctrlPnt.MovingMode = cSegmentPoint.MovingModes.Yonly
        ctrlPnt.ScalingFactor = CType(GetCtrlPnt()(1), cSegmentPoint).ScalingFactor
        With Curve2
            ctrlPnt.Position = New PointF((.StartSegPnt.Position.X + .EndSegPnt.Position.X) / 2, (.StartSegPnt.Position.Y + .EndSegPnt.Position.Y) / 2)
        End With
        ctrlPnt.Size = 4
        ctrlPnt.DrawColor = Color.Gray
        ctrlPnt.ObjectID = Curve2.ObjectID
        popmenu = ctrlPnt.PopupMenu
        popmenu.Items.Clear()
        Call Curve2.AddCtrlPnt(ctrlPnt)

        subCtrlPnt = New cSegmentPoint(1)
        subCtrlPnt.Parent = Curve2
        subCtrlPnt.ScalingFactor = ctrlPnt.ScalingFactor
        ' Curve2's sub point lies halfway between its end and its mid control point, mirroring
        ' Curve1.
        subCtrlPnt.Position = New PointF((Curve2.EndSegPnt.Position.X + ctrlPnt.Position.X) / 2, (Curve2.EndSegPnt.Position.Y + ctrlPnt.Position.Y) / 2)
        subCtrlPnt.Size = 4
        subCtrlPnt.DrawColor = Color.Gray
        subCtrlPnt.ObjectID = Curve2.ObjectID
        popmenu = subCtrlPnt.PopupMenu
        popmenu.Items.Clear()
        Call Curve2.AddCtrlPnt(subCtrlPnt)

    End Sub

    ''' <summary>
    ''' Moves control points 1 and 2 onto x^2 + (1+cc)y^2 - 2Ry + s1 = 0 in local coordinates, where
    ''' R = 1/cv. Point 1 goes to local X 0 and point 2 to half the start point's shifted X.
    ''' </summary>
    Public Sub SetCCandCV(ByVal cc As Double, ByVal cv As Double)
        '表面與公式, 請見角錐曲面S.O.R

        Dim c1, rCC As Double
        Dim EP As PointF
        Dim CP As PointF
        Dim CM As Matrix
        Dim PF(1) As PointF
        Dim ctrlPnt As cSegmentPoint
        Dim s1 As Double

        ' Zero curvature maps to R = 0 instead of dividing by zero.
        If cv = 0 Then
            rCC = 0
        Else
            rCC = 1 / cv
        End If

        c1 = 1 + cc

        CM = GetGlobaltoLocalConversionMatrix()
        PF(0) = msPnt.Position
        PF(1) = mePnt.Position
        CM.TransformPoints(PF)

        ' For example, local X values 2 and 6 give cvx 4, sign 1 and shifted X values -2 and 2.
        ' When both ends share X, sign is 0 and nothing shifts.
        Dim cvx As Single = (PF(0).X + PF(1).X) / 2
        Dim sign As Integer = System.Math.Sign(PF(1).X - PF(0).X)
        For i As Integer = 0 To UBound(PF)
            PF(i).X -= sign * cvx
        Next

        ' s1 is chosen so that the start point satisfies the conic: substituting its X and Y into
        ' x^2 + c1y^2 - 2Ry + s1 gives zero.
        s1 = 2 * rCC * PF(0).Y - c1 * PF(0).Y ^ 2 - PF(0).X ^ 2
        ' With c1 at 0 the equation is linear in y, y = (x^2 + s1)/(2R); with R also 0, both new
        ' points are placed at the start point's Y.
        If c1 = 0 Then
            If rCC = 0 Then
                CP = New PointF(0 + sign * cvx, PF(0).Y)
                EP = New PointF((PF(0).X + 0) / 2 + sign * cvx, CP.Y)
            Else
                Dim py As Single = 0
                Dim px As Single = s1 / (2 * rCC)
                CP = New PointF(0 + sign * cvx, px)
                py = PF(0).X / 2
                px = (py ^ 2 + s1) / (2 * rCC)
                EP = New PointF(py + sign * cvx, px)
            End If
        Else
            ' py and px are the two roots at the end point's X, and sign1 picks the branch whose
            ' root lies closer to the end point's Y. For example, cc 0 and cv 0.1 (R 10) with ends
            ' at (-4,0) and (4,0) give s1 -16, roots 20 and 0, and sign1 -1. Point 1 then lands at
            ' about (0,-0.77) and point 2 at about (-2,-0.58), on the circle centred at (0,10).
            Dim py As Double = (2 * rCC + System.Math.Sqrt(4 * rCC ^ 2 - 4 * c1 * (s1 + PF(1).X ^ 2))) / (2 * c1)
            Dim px As Double = (2 * rCC - System.Math.Sqrt(4 * rCC ^ 2 - 4 * c1 * (s1 + PF(1).X ^ 2))) / (2 * c1)
            Dim sign1 As Integer = 1
            If dist(py, PF(1).Y) < dist(px, PF(1).Y) Then
                sign1 = 1
            Else
                sign1 = -1
            End If
            Dim qy As Single = 0
            Dim qz1 As Single = 0
            Dim qz2 As Single = 4 * rCC ^ 2 - 4 * c1 * (s1 + qz1 ^ 2)
            ' A negative discriminant leaves qy unchanged: 0 for point 1, and point 1's Y for
            ' point 2.
            If (qz2 >= 0) Then
                qy = (2 * rCC + sign1 * System.Math.Sqrt(qz2)) / (2 * c1)
            End If
            CP = New PointF(qz1 + sign * cvx, qy)
            qz1 = PF(0).X / 2
            qz2 = 4 * rCC ^ 2 - 4 * c1 * (s1 + qz1 ^ 2)
            If (qz2 >= 0) Then
                qy = (2 * rCC + sign1 * System.Math.Sqrt(qz2)) / (2 * c1)
            End If
            EP = New PointF(qz1 + sign * cvx, qy)
        End If
        ' Adding sign*cvx back and applying the inverted matrix returns both points to global
        ' coordinates.
        PF(0) = CP
        PF(1) = EP
        CM.Invert()
        CM.TransformPoints(PF)

        ' Control points 1 and 2 must exist here, as Split creates them.
        ctrlPnt = mControlPntCollection(1)
        ctrlPnt.Position = PF(0)
        ctrlPnt = mControlPntCollection(2)
        ctrlPnt.Position = PF(1)

        ' The points this returns are not used here.
        EvaluateCurve(100)
    End Sub

    ''' <summary>
    ''' Returns local Y for each local X, refitting mCC and mCV on every call from the start point
    ''' and control points 1 and 2. The end point only sets the X shift and does not enter the fit.
    ''' </summary>
    Protected Overrides Function GetLocalY(ByVal localX() As Double) As Double()
        '表面與公式, 請見角錐曲面S.O.R
        Dim a, b, c, _Y2, _Y1 As Double
        Dim PF(3) As PointF
        Dim ctrlPnt As cSegmentPoint
        Dim Y(UBound(localX)) As Double
        Dim M As Matrix
        Dim MVectorPoint() As PointF = Nothing
        Dim CM As MathTool.clsMatrix2D

        ' (公式不適用)
        If mControlPntCollection.Count = 0 Then
            ReDim MVectorPoint(0)
            MVectorPoint(0) = msPnt.Position
            M = GetGlobaltoLocalConversionMatrix()
            M.TransformPoints(MVectorPoint)
            For i As Integer = 0 To UBound(localX)
                Y(i) = MVectorPoint(0).Y
            Next
            Return Y
        End If

        '加入 起終點,控制點
        ctrlPnt = mControlPntCollection(1)
        PF(1) = ctrlPnt.Position
        ctrlPnt = mControlPntCollection(2)
        PF(2) = ctrlPnt.Position

        ReDim MVectorPoint(3)
        MVectorPoint(0) = msPnt.Position
        MVectorPoint(1) = PF(1)
        MVectorPoint(2) = PF(2)
        MVectorPoint(3) = mePnt.Position


        M = GetGlobaltoLocalConversionMatrix()
        M.TransformPoints(MVectorPoint)

        Dim cvx As Single = (MVectorPoint(0).X + MVectorPoint(3).X) / 2
        Dim sign As Integer = System.Math.Sign(MVectorPoint(3).X - MVectorPoint(0).X)
        For i As Integer = 0 To 3
            MVectorPoint(i).X -= sign * cvx
        Next

        For i As Integer = 0 To UBound(localX)
            ' Arrays are references, so the caller's localX also holds the shifted values after
            ' the call.
            localX(i) -= sign * cvx
        Next

        'Solve c in y^2=c*(z^2+x^2)+d*z+e
        ' D(a11 , a12 , a13)
        '  (a21 , a22 , a23)
        '  (a31 , a32 , a33)
        ' D = a11 x a22 x a33 + a31 x a12 x a23 + a21 x a13 x a32 - a11 x a23 x a32 - a21 x a31 x a13 - a31 x a22 x a13
        CM = New MathTool.clsMatrix2D(2, 2)
        CM.Expression(0, 0) = MVectorPoint(0).Y ^ 2
        CM.Expression(1, 0) = MVectorPoint(0).Y
        CM.Expression(2, 0) = 1
        CM.Expression(0, 1) = MVectorPoint(1).Y ^ 2
        CM.Expression(1, 1) = MVectorPoint(1).Y
        CM.Expression(2, 1) = 1
        CM.Expression(0, 2) = MVectorPoint(2).Y ^ 2
        CM.Expression(1, 2) = MVectorPoint(2).Y
        CM.Expression(2, 2) = 1
        ' The three points fit x^2 = Ay^2 + By + C by Cramer's rule with a as the common
        ' denominator. Then c1 = -A, R = B/2 and c = -C, which is the form SetCCandCV uses.
        a = CM.Determinant()

        ' a is near zero when two of the three points share Y; the fit then has no unique
        ' solution, so the curve is flat at the start point's Y.
        If System.Math.Abs(a) < 0.000001 Then
            For j As Integer = 0 To UBound(localX)
                Y(j) = MVectorPoint(0).Y
            Next
            Return Y
        End If

        ' b = D(x^2 , z ,1)
        '     D(y^2 , z ,1)
        CM.Expression(0, 0) = MVectorPoint(0).X ^ 2
        CM.Expression(0, 1) = MVectorPoint(1).X ^ 2
        CM.Expression(0, 2) = MVectorPoint(2).X ^ 2
        b = -1 * CM.Determinant()
        CM.Expression(1, 0) = MVectorPoint(0).Y ^ 2
        CM.Expression(1, 1) = MVectorPoint(1).Y ^ 2
        CM.Expression(1, 2) = MVectorPoint(2).Y ^ 2
        _Y2 = CM.Determinant()
        ' c = D(x^2 , y^2 ,1)
        '     D(y^2 , z ,1)
        CM.Expression(2, 0) = MVectorPoint(0).Y
        CM.Expression(2, 1) = MVectorPoint(1).Y
        CM.Expression(2, 2) = MVectorPoint(2).Y
        _Y1 = -1 * CM.Determinant()

        ' For example, start (-2,1), point 1 (0,0), point 2 (-1,0.25) and end (2,1) give a =
        ' -0.1875, b = 0, _Y2 = 0.75 and _Y1 = 0. That yields mCC -1, mCV 0.5, rCC 2 and c 0, and
        ' the c1 = 0 branch below returns Y = x^2/4.
        mCC = b / a - 1
        ' A vanishing linear term leaves no finite radius, so curvature is reported as 0.
        If System.Math.Abs(_Y2) < 0.00000001 Then
            mCV = 0
        Else
            mCV = -2 * a / _Y2
        End If

        c = _Y1 / a

        ' (1+c)*x^2 - (2/cv)*x + (2c/cv-c-1)*z = 0
        ' a := (1+c)
        ' b := (2/cv)
        ' d = b^2 - 4*a*p
        ' p := (2c/cv-c-1)*z


        Dim c1 As Double = 1 + mCC
        ' Taken from the fit, not as 1 / mCV, since mCV is 0 when the fitted linear term is.
        Dim rCC As Double = -_Y2 / (2 * a)


        Dim py1 As Double = (2 * rCC + System.Math.Sqrt(4 * rCC ^ 2 - 4 * c1 * (c + MVectorPoint(1).X ^ 2))) / (2 * c1)
        Dim py2 As Double = (2 * rCC - System.Math.Sqrt(4 * rCC ^ 2 - 4 * c1 * (c + MVectorPoint(1).X ^ 2))) / (2 * c1)

        Dim sign1 As Integer = 1
        ' Unlike SetCCandCV, the branch chosen is the one passing nearer control point 1's Y at
        ' its X.
        If dist(py1, MVectorPoint(1).Y) < dist(py2, MVectorPoint(1).Y) Then
            sign1 = 1
        Else
            sign1 = -1
        End If

        Dim qz1 As Double = 0
        Dim qz2 As Double = 0
        For j As Integer = 0 To UBound(localX)
            qz1 = localX(j)
            qz2 = 4 * rCC ^ 2 - 4 * c1 * (c + qz1 ^ 2)

            ' With c1 = 0 (a parabola) the equation is linear in y, as in SetCCandCV. Where the
            ' discriminant is negative, X lies outside the conic and Y(j) stays 0.
            If c1 = 0 Then
                Y(j) = (qz1 ^ 2 + c) / (2 * rCC)
            ElseIf qz2 >= 0 Then
                Y(j) = (2 * rCC + sign1 * System.Math.Sqrt(qz2)) / (2 * c1)
            End If
        Next

        Return Y
    End Function

End Class
