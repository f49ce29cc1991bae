''' <summary>
''' Picture box that zooms (wheel, at the pointer) and pans (left drag) its image; a double click
''' or ZoomAll fits the whole image. ShowMap adds an overview of the image with the part in view.
''' </summary>
Public Class ctrlZoomPictureBox
    Inherits UserControl

    Private mImage As Image
    Private mRatio As Single = 1
    Private mOffset As PointF
    Private mShowMap As Boolean
    Private mDragFrom As Point
    Private mDragging As Boolean

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>The image shown; Nothing shows an empty box. Zoom and position are kept.</summary>
    Public Property Image() As Image
        Get
            Return mImage
        End Get
        Set(ByVal value As Image)
            mImage = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Screen pixels per image pixel; setting it zooms about the centre of the box.</summary>
    Public Property ScalingRatio() As Single
        Get
            Return mRatio
        End Get
        Set(ByVal value As Single)
            ZoomAt(New PointF(ClientSize.Width / 2.0F, ClientSize.Height / 2.0F), value)
        End Set
    End Property

    ''' <summary>Shows an overview of the whole image in the lower right corner.</summary>
    Public Property ShowMap() As Boolean
        Get
            Return mShowMap
        End Get
        Set(ByVal value As Boolean)
            mShowMap = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Fits the whole image into the box, centred.</summary>
    Public Sub ZoomAll()
        If mImage Is Nothing OrElse mImage.Width = 0 OrElse mImage.Height = 0 Then Exit Sub
        mRatio = Math.Min(ClientSize.Width / CSng(mImage.Width), ClientSize.Height / CSng(mImage.Height))
        If mRatio <= 0 Then mRatio = 1
        mOffset = New PointF((ClientSize.Width - mImage.Width * mRatio) / 2, (ClientSize.Height - mImage.Height * mRatio) / 2)
        Invalidate()
    End Sub

    ''' <summary>Zooms to Ratio keeping the image point under Pos in place.</summary>
    Private Sub ZoomAt(ByVal Pos As PointF, ByVal Ratio As Single)
        If Ratio <= 0 Then Exit Sub
        mOffset = New PointF(Pos.X - (Pos.X - mOffset.X) * Ratio / mRatio, Pos.Y - (Pos.Y - mOffset.Y) * Ratio / mRatio)
        mRatio = Ratio
        Invalidate()
    End Sub

    ''' <summary>The image pixel under a point of the box.</summary>
    Private Function ImagePoint(ByVal Pos As Point) As PointF
        Return New PointF((Pos.X - mOffset.X) / mRatio, (Pos.Y - mOffset.Y) / mRatio)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If mImage Is Nothing Then Exit Sub
        Dim g As Graphics = e.Graphics
        g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
        g.DrawImage(mImage, New RectangleF(mOffset.X, mOffset.Y, mImage.Width * mRatio, mImage.Height * mRatio))
        If Not mShowMap Then Exit Sub
        ' Overview: at most a quarter of the box, with the part in view outlined in red.
        Dim s As Single = Math.Min(ClientSize.Width / 4.0F / mImage.Width, ClientSize.Height / 4.0F / mImage.Height)
        Dim map As New RectangleF(ClientSize.Width - mImage.Width * s - 4, ClientSize.Height - mImage.Height * s - 4, mImage.Width * s, mImage.Height * s)
        g.InterpolationMode = Drawing2D.InterpolationMode.Bilinear
        g.DrawImage(mImage, map)
        g.DrawRectangle(Pens.Black, map.X, map.Y, map.Width, map.Height)
        Dim tl As PointF = ImagePoint(Point.Empty), br As PointF = ImagePoint(New Point(ClientSize.Width, ClientSize.Height))
        Dim view As RectangleF = RectangleF.Intersect(map, New RectangleF(map.X + tl.X * s, map.Y + tl.Y * s, (br.X - tl.X) * s, (br.Y - tl.Y) * s))
        g.DrawRectangle(Pens.Red, view.X, view.Y, view.Width, view.Height)
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ZoomAt(e.Location, mRatio * CSng(If(e.Delta > 0, 1.25, 0.8)))
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        mDragging = e.Button = MouseButtons.Left
        mDragFrom = e.Location
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not mDragging Then Exit Sub
        mOffset = New PointF(mOffset.X + e.X - mDragFrom.X, mOffset.Y + e.Y - mDragFrom.Y)
        mDragFrom = e.Location
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        mDragging = False
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        ZoomAll()
    End Sub
End Class
