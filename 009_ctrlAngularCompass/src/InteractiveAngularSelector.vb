Public Class InteractiveAngularSelector

    Private mBG As Bitmap   'background
    ''' <summary>
    ''' Never empty: it starts as {0}, ClearAngles resets it to {0}, and DeleteAngle never removes
    ''' index 0.
    ''' </summary>
    Private mAngle() As Single = {0}
    Private mBackColor As Color = Color.Black
    Private mSelectedID As Integer = 0
    Private mMouseOnID As Integer = 0
    Private mCompassRadius As Integer
    Private mOrigin As Point


    Public Sub New()
        InitializeComponent()
        AddHandler Me.Paint, AddressOf ctrlAngSelector_Paint
    End Sub


    Private Sub ctrlAngSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the compass is drawn; the callers add their own angles.
        DrawCompass()
    End Sub


    Public Property BackColor() As Color
        Get
            Return mBackColor
        End Get
        Set(ByVal newval As Color)
            mBackColor = newval
            Label_PV.BackColor = newval
            Call DrawCompass()
            Refresh()
        End Set
    End Property

    Public Property SelectedID() As Integer
        Get
            Return mSelectedID
        End Get
        Set(ByVal newID As Integer)
            mSelectedID = newID
            Call DrawCompass()
            Refresh()
            ' Raised even when the new ID equals the old one.
            RaiseEvent SelectedAzimuthAngleChanged()
        End Set
    End Property

    Property MouseOnID() As Integer
        Get
            Return Me.mMouseOnID
        End Get
        Set(ByVal value As Integer)
            Me.mMouseOnID = value
            Refresh()
            ' To be used for debugging
            Label_PV.Text = mMouseOnID.ToString
        End Set
    End Property

    Public Event SelectedAzimuthAngleChanged()
    Public Event NewAngleAdded(ByVal angle As Single)
    Public Event AngleRemoved(ByVal angle As Single)

    Sub AddAngle(ByVal ang As Single)

        ' An angle within 0.00001 of an existing one counts as a duplicate and is ignored.
        For i = 0 To mAngle.Length - 1
            If (Math.Abs(mAngle(i) - ang) < 0.00001) Then
                Exit Sub 'already in array, so leave.
            End If
        Next

        ' The selected and hovered lines keep their angle: each moves up one place when the new
        ' angle sorts before it.
        If mSelectedID >= 0 AndAlso mSelectedID < mAngle.Length AndAlso ang < mAngle(mSelectedID) Then mSelectedID += 1
        If mMouseOnID >= 0 AndAlso mMouseOnID < mAngle.Length AndAlso ang < mAngle(mMouseOnID) Then mMouseOnID += 1
        ReDim Preserve mAngle(mAngle.Length)
        mAngle(UBound(mAngle)) = ang
        ' The array stays ascending, and IDs are positions in this sorted order.
        Array.Sort(mAngle)

        DrawCompass()
        Me.Refresh()
        RaiseEvent NewAngleAdded(ang)
    End Sub
    Public Sub DeleteAngle(ByVal ang As Single)

        Dim i As Integer = Nothing
        Dim j As Integer = Nothing
        For i = 0 To mAngle.Length - 1
            If (Math.Abs(mAngle(i) - ang) < 0.00001) Then
                ' A match at index 0 is left in place, so the first entry stays.
                If i <> 0 Then
                    If i <> mAngle.Length - 1 Then
                        For j = i + 1 To mAngle.Length - 1
                            mAngle(j - 1) = mAngle(j)
                        Next
                        ReDim Preserve mAngle(mAngle.Length - 2)
                    Else
                        ReDim Preserve mAngle(mAngle.Length - 2)
                    End If
                    If i <= mSelectedID Then mSelectedID -= 1
                    If i <= mMouseOnID Then mMouseOnID -= 1
                    DrawCompass()
                    Me.Refresh()

                    'Raise the event
                    RaiseEvent AngleRemoved(ang)
                End If
                Exit For
            End If
        Next

    End Sub

    Public Function GetSelectAngle() As String
        Return mAngle(mSelectedID)
    End Function

    Public Function GetAngles() As Single()
        ' Callers get a copy and cannot change the stored angles.
        Return mAngle.Clone()
    End Function

    Public Sub ClearAngles()
        ReDim mAngle(0)
        mAngle(0) = 0
        mSelectedID = 0
        mMouseOnID = 0
        DrawCompass()
        Me.Refresh()
    End Sub

    Private Sub ctrlAngSelector_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If mMouseOnID = -1 Then Exit Sub

        mSelectedID = Me.mMouseOnID
        DrawCompass()
        Refresh()
        RaiseEvent SelectedAzimuthAngleChanged()
    End Sub

    Private Sub ctrlAngSelector_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        'tempMouseOnID keeps the previous value of mMouseOnID
        'to determine if mMouseOnID was changed or not. If yes -> repaint

        Dim tempMouseOnID As Integer = mMouseOnID

        ' Off a line, the last hovered index is kept rather than cleared.
        If (IsMouseOnLine(e.Location) <> -1) Then
            mMouseOnID = IsMouseOnLine(e.Location)
        End If

        ' To be used for debugging
        Label_PV.Text = mMouseOnID.ToString

        If tempMouseOnID <> mMouseOnID Then Me.Refresh()
    End Sub

    Private Sub ctrlAngSelector_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        DrawCompass()
        Me.Refresh()

    End Sub


    Private Function IsMouseOnLine(ByVal MousePos As Point) As Integer
        'returns ID of the line that the mouse is passing over
        Dim i As Integer
        Dim dist1 As Double, dist2 As Double
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double 'point on line
        Dim ang As Double 'angle of line

        'returns -1 if the mouse is not on a line, or the index of the line the mouse passes over
        For i = 0 To mAngle.Length - 1
            ang = mAngle(i) * Math.PI / 180
            'coordinates of the end point (ray line)
            x1 = mOrigin.X - mCompassRadius * Math.Sin(ang)
            y1 = mOrigin.Y - mCompassRadius * Math.Cos(ang)
            'coordinates of the second point in the line (origin)
            x2 = mOrigin.X
            y2 = mOrigin.Y

            dist1 = Math.Sqrt(Math.Pow((MousePos.X - x1), 2) + Math.Pow((MousePos.Y - y1), 2))
            dist2 = Math.Sqrt(Math.Pow((MousePos.X - x2), 2) + Math.Pow((MousePos.Y - y2), 2))
            ' The pointer lies on the segment from origin to tip when its two distances add up to
            ' the radius, within 0.5 px. With radius 100, a point halfway along gives 50 + 50 =
            ' 100.
            If (Math.Abs(dist1 + dist2 - mCompassRadius) < 0.5) Then
                Return i
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Renders the compass into mBG: one line per angle from the centre, 0 degrees up and angles
    ''' counter-clockwise (the convention IsMouseOnLine tests), the selected line highlighted.
    ''' </summary>
    Private Sub DrawCompass()
        If Me.Width <= 0 OrElse Me.Height <= 0 Then Exit Sub
        mOrigin = New Point(Me.Width \ 2, Me.Height \ 2)
        mCompassRadius = Math.Max(Math.Min(Me.Width, Me.Height) \ 2 - 10, 1)
        mBG = New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(mBG)
        g.Clear(mBackColor)
        g.DrawEllipse(Pens.DimGray, mOrigin.X - mCompassRadius, mOrigin.Y - mCompassRadius, 2 * mCompassRadius, 2 * mCompassRadius)
        For i As Integer = 0 To mAngle.Length - 1
            If i <> mSelectedID Then DrawAngleLine(g, i, Pens.Green)
        Next
        If mSelectedID >= 0 AndAlso mSelectedID < mAngle.Length Then DrawAngleLine(g, mSelectedID, New Pen(Color.Red, 2))
        g.Dispose()
    End Sub

    Private Sub DrawAngleLine(ByVal g As Graphics, ByVal ID As Integer, ByVal p As Pen)
        Dim ang As Double = mAngle(ID) * Math.PI / 180
        g.DrawLine(p, mOrigin.X, mOrigin.Y, CSng(mOrigin.X - mCompassRadius * Math.Sin(ang)), CSng(mOrigin.Y - mCompassRadius * Math.Cos(ang)))
    End Sub

    Private Sub ctrlAngSelector_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If mBG Is Nothing Then Exit Sub
        e.Graphics.DrawImage(mBG, 0, 0)
        If mMouseOnID >= 0 AndAlso mMouseOnID < mAngle.Length Then DrawAngleLine(e.Graphics, mMouseOnID, Pens.Yellow)
    End Sub

End Class
