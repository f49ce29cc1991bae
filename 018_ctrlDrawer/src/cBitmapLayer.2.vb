Imports System.Drawing.Imaging

Partial Public Class cBitmapLayer
    ''' <summary>
    ''' The origin is the picture's centre. Corners 2 to 5 are placed at (-W/2,-H/2), (W/2,-H/2),
    ''' (W/2,H/2) and (-W/2,H/2) in the layer frame, turned by Theta about the origin.
    ''' </summary>
    Private Sub UpdateCornerPoints()
        Dim pts() As PointF = {New PointF(-mWidth / 2, -mHeight / 2), New PointF(mWidth / 2, -mHeight / 2), _
                               New PointF(mWidth / 2, mHeight / 2), New PointF(-mWidth / 2, mHeight / 2)}
        mM.TransformPoints(pts)
        For i As Integer = 0 To 3
            mCorner(i).Position = pts(i)
            mCorner(i).ScalingFactor = mScalingFactor
        Next
        mOrigin.ScalingFactor = mScalingFactor
        mUpPoint.ScalingFactor = mScalingFactor
    End Sub

    Private Function ToDrawPos(ByVal p As PointF, ByVal OriginPix As Point) As Point
        Return New Point(CInt(OriginPix.X + (p.X - mOrigin.Position.X) / mScalingFactor), CInt(OriginPix.Y - (p.Y - mOrigin.Position.Y) / mScalingFactor))
    End Function

    ''' <summary>
    ''' Draws the picture with its opacity, centred on OriginPix, at the layer's own scaling factor.
    ''' </summary>
    Public Sub DrawBitmap(ByVal g As Graphics, ByVal OriginPix As Point)
        If mBG Is Nothing Then Exit Sub
        Dim state As Drawing2D.GraphicsState = g.Save()
        g.TranslateTransform(OriginPix.X, OriginPix.Y)
        ' Theta turns counter-clockwise in data space, which is clockwise-negative on screen.
        g.RotateTransform(CSng(-Theta))
        Dim cm As New ColorMatrix()
        cm.Matrix33 = mOpacity
        Dim ia As New ImageAttributes()
        ia.SetColorMatrix(cm)
        Dim w As Integer = CInt(mWidth / mScalingFactor), h As Integer = CInt(mHeight / mScalingFactor)
        g.DrawImage(mBG, New Rectangle(-w \ 2, -h \ 2, w, h), 0, 0, mBG.Width, mBG.Height, GraphicsUnit.Pixel, ia)
        g.Restore(state)
    End Sub

    ''' <summary>
    ''' Draws the picture, its outline and the handles used to move, turn and size it.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal OriginPix As Point)
        DrawBitmap(g, OriginPix)
        Dim pts(3) As Point
        For i As Integer = 0 To 3
            pts(i) = ToDrawPos(mCorner(i).Position, OriginPix)
        Next
        g.DrawPolygon(Pens.Gray, pts)
        g.DrawLine(Pens.Gray, OriginPix, ToDrawPos(mUpPoint.Position, OriginPix))
        mOrigin.DrawPoint(g, OriginPix)
        mUpPoint.DrawPoint(g, ToDrawPos(mUpPoint.Position, OriginPix))
        For i As Integer = 0 To 3
            mCorner(i).DrawPoint(g, pts(i))
        Next
    End Sub
End Class
