''' <summary>
''' Straight segment between the start and end points: EvaluateCurve returns just those two points
''' and refreshes the bounding box, and drawing, hit testing and Split all work from them.
''' </summary>
Public Class cLine
    Inherits cSegment

    ''' <summary>
    ''' SamplingPnt is ignored; a line always evaluates to exactly its two endpoints.
    ''' </summary>
    Overrides Function EvaluateCurve(Optional ByVal SamplingPnt As Integer = 100) As PointF()
        Dim pp(1) As PointF

        pp(0) = msPnt.Position
        pp(1) = mePnt.Position

        mOBB.UpdateOBB(pp)
        Return pp
    End Function

    Overrides Function IsOnCurve(ByVal Pnt As PointF) As Boolean
        Dim d1, d2, ds As Double

        ' A point lies on the segment when its distances to both ends add up to the segment
        ' length; the allowed excess is 0.2 × mDrawWidth / mCoord, so width 5 with mCoord 10 gives
        ' 0.1, and a zero-length segment never matches.
        d1 = dist(Pnt, msPnt.Position)
        d2 = dist(Pnt, mePnt.Position)
        ds = dist(msPnt.Position, mePnt.Position)

        If ds = 0 Then      'degenerated line segment to a point
            Return False
        End If

        If Math.Abs(d1 + d2 - ds) < 0.2 * mDrawWidth / mCoord Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stores the screen coordinates of the ends and calls UpdateCoordinate before the endpoints
    ''' are mapped to drawing points.
    ''' </summary>
    Overrides Sub DrawCurve(ByVal g As Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)
        msPntCoord = sPntCoord
        mePntCoord = ePntCoord

        Me.UpdateCoordinate()

        Dim P1, p2 As Point
        Using p As New Pen(mDrawColor)
            p.Width = mDrawWidth
            Dim pp() As PointF
            pp = EvaluateCurve()


            P1 = DataPntToDrawPnt(pp(0))
            p2 = DataPntToDrawPnt(pp(1))
            g.DrawLine(p, P1, p2)
        End Using
    End Sub

    Overrides Sub DrawHighlightCurve(ByVal g As Graphics, ByVal sPntCoord As System.Drawing.Point, ByVal ePntCoord As System.Drawing.Point)
        msPntCoord = sPntCoord
        mePntCoord = ePntCoord

        UpdateCoordinate()

        Dim P1, p2 As Point
        Using p As New Pen(mHighlightColor)
            p.Width = mHighlightDrawWidth
            Dim pp() As PointF
            pp = EvaluateCurve()


            P1 = DataPntToDrawPnt(pp(0))
            p2 = DataPntToDrawPnt(pp(1))
            g.DrawLine(p, P1, p2)
        End Using
    End Sub

    ''' <summary>
    ''' Both halves share the transform matrix and meet at SegPnt; only Curve1 takes the name.
    ''' </summary>
    Overrides Sub Split(ByVal SegPnt As cSegmentPoint, ByRef Curve1 As cSegment, ByRef Curve2 As cSegment)
        Curve1 = New cLine(mTransformMatrix)
        Curve2 = New cLine(mTransformMatrix)

        Curve1.Name = Name
        Curve1.StartSegPnt = StartSegPnt
        Curve1.EndSegPnt = SegPnt
        Curve2.StartSegPnt = SegPnt
        Curve2.EndSegPnt = EndSegPnt
        Curve1.ObjectID = Me.ObjectID
        Curve2.ObjectID = Me.ObjectID

    End Sub

    ''' <summary>
    ''' Only the matrix is stored here; the menu item named Line is checked through late binding on
    ''' Object.
    ''' </summary>
    Sub New(ByRef TransformMatrix)
        mTransformMatrix = TransformMatrix

        mType = "Line"

        'adjust the context menu
        Dim p As Object
        For Each p In mPopupMenu.Items
            If p.Name = "Line" Then
                p.Checked = True
            End If
        Next p
    End Sub

End Class
