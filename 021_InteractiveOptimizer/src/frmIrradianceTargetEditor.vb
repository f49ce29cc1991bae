' Places a cross marker on a map picture, lets the user pick which of its two lines is active, and
' returns the control points read from a chart clicker. The mouse handlers share two flags:
' MouseMove sets the hover flag, MouseDown starts a drag only while hovering, and MouseUp ends it.
' Each state change calls Invalidate, which makes Paint redraw the marker. Apply stores the sorted
' control points, while Discard leaves ControlPoint as Nothing.
Imports clsTPBasicClass.TPBasicClass

Public Class frmIrradianceTargetEditor
    ''' <summary>
    ''' Map units run from -0.5 to 0.5 on each axis, with Y pointing up, so (0,0) is the centre of
    ''' the map.
    ''' </summary>
    Public CrossPosition As PointF
    Public ControlPoint() As PointF
    Public Horizontal As Boolean

    Private mMouseOnMark As Boolean
    Private mMovingMark As Boolean

    Private Sub picMap_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMap.MouseDown
        If mMouseOnMark Then mMovingMark = True
    End Sub

    Private Sub picMap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMap.MouseUp
        mMovingMark = False
    End Sub

    Private Sub picMap_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picMap.Paint
        e.Graphics.Clear(Color.Black)
        ' Converts map units to pixels and flips Y. For example, with a 200 by 100 client area and
        ' a cross at (0.25, 0.25), the point lands at pixel (150, 25).
        Dim pnt As Point = New Point(picMap.ClientSize.Width * (CrossPosition.X + 0.5), picMap.ClientSize.Height * (1 - (CrossPosition.Y + 0.5)))
        Dim pen As Pen
        ' The selected line is drawn red and 3 px wide; the other line is drawn gray and 1 px
        ' wide.
        If Horizontal Then
            pen = New Pen(Color.Red, 3)
            pen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(pen, 0, pnt.Y, picMap.ClientSize.Width, pnt.Y)
            pen.Dispose()
            pen = New Pen(Color.Gray, 1)
            pen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(pen, pnt.X, 0, pnt.X, picMap.ClientSize.Height)
            pen.Dispose()
        Else
            pen = New Pen(Color.Gray, 1)
            pen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(pen, 0, pnt.Y, picMap.ClientSize.Width, pnt.Y)
            pen.Dispose()
            pen = New Pen(Color.Red, 3)
            pen.DashStyle = Drawing2D.DashStyle.Dash
            e.Graphics.DrawLine(pen, pnt.X, 0, pnt.X, picMap.ClientSize.Height)
            pen.Dispose()
        End If
        ' The ring is drawn thicker while the mouse hovers over it, which shows that a drag can
        ' start.
        If mMouseOnMark Then
            pen = New Pen(Color.Green, 3)
        Else
            pen = New Pen(Color.Green)
        End If
        ' The 12 px circle around the cross matches the 6 px hover tolerance used in MouseMove.
        e.Graphics.DrawArc(pen, pnt.X - 6, pnt.Y - 6, 12, 12, 0, 360)
        pen.Dispose()
    End Sub

    Private Sub rbHorizontal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbHorizontal.CheckedChanged
        If rbHorizontal.Checked Then
            Horizontal = True
        Else
            Horizontal = False
        End If
        picMap.Invalidate()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim ctrlPnts() As PointF = CtlChartClicker1.GetCtrlPnt()
        ' The clicker points are passed through SortPointF before they are stored for the caller.
        ControlPoint = SortPointF(ctrlPnts)
        Me.Close()
    End Sub

    Private Sub btnDiscard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscard.Click
        ' Setting Nothing lets the caller tell a discard apart from an apply.
        ControlPoint = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' The marker is hovered within 6 px of the cross point and, while the button is held on it,
    ''' dragged: the cross follows the mouse in the map's -0.5..0.5 units.
    ''' </summary>
    Private Sub picMap_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picMap.MouseMove
        Dim w As Integer = picMap.ClientSize.Width, h As Integer = picMap.ClientSize.Height
        If mMovingMark Then
            ' Each ratio is clamped to 0..1, so dragging past an edge pins the cross at ±0.5. For
            ' example, e.X = 250 on a width of 200 gives 1.25, which clamps to 1 and becomes 0.5.
            CrossPosition = New PointF(CSng(Math.Min(Math.Max(e.X / w, 0), 1) - 0.5), CSng(0.5 - Math.Min(Math.Max(e.Y / h, 0), 1)))
            txtPosition.Text = "(" & CrossPosition.X.ToString & "," & CrossPosition.Y.ToString & ")"
        Else
            ' Uses the same pixel mapping as Paint and checks a 12 px square around the cross.
            Dim onMark As Boolean = Math.Abs(e.X - w * (CrossPosition.X + 0.5)) <= 6 AndAlso Math.Abs(e.Y - h * (0.5 - CrossPosition.Y)) <= 6
            ' The map is repainted only when the hover state flips, not on every mouse move.
            If onMark = mMouseOnMark Then Exit Sub
            mMouseOnMark = onMark
        End If
        picMap.Invalidate()
    End Sub

    Private Sub picMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picMap.Click

    End Sub
End Class
