' Holds a bitmap placed on the drawing with draggable handle points: an origin, an up point whose
' direction from the origin sets the rotation, and four corners. Matrix mM translates to the
' origin and then rotates by Theta. Setting Origin or Size updates this state and calls
' UpdateCornerPoints. Deletion is reported through the DeleteBitmap event, raised from the
' origin's popup menu.
Imports System.Drawing.Drawing2D

Partial Public Class cBitmapLayer
    Private mOrigin As cSegmentPoint
    Private mUpPoint As cSegmentPoint
    Private mCorner(3) As cSegmentPoint
    Private mBG As Bitmap
    Private mWidth As Single
    Private mHeight As Single
    Private mM As Matrix
    Private mScalingFactor As Single
    Private mOpacity As Single = 1

    ''' <summary>
    ''' The up point starts 20·ScalingFactor along +Y from Pos, which makes Theta 0, so the initial
    ''' matrix needs only the translation.
    ''' </summary>
    Sub New(ByVal Pos As PointF, ByVal Width As Single, ByVal Height As Single, ByVal ScalingFactor As Single)
        Dim m As ContextMenuStrip
        mOrigin = New cSegmentPoint(0)
        mOrigin.Parent = Me
        mOrigin.Position = Pos
        mOrigin.Size = 3
        m = mOrigin.PopupMenu
        ' Only the origin keeps its first menu item, wired to deletion; the menus of the up point
        ' and the corners are emptied.
        AddHandler m.Items(0).Click, AddressOf Me.Pop_DeleteBitmap
        mUpPoint = New cSegmentPoint(1)
        mUpPoint.Position = New PointF(Pos.X, Pos.Y + 20 * ScalingFactor)
        mUpPoint.Parent = Me
        mUpPoint.Size = 3
        m = mUpPoint.PopupMenu
        m.Items.Clear()
        Dim i As Integer
        For i = 0 To 3
            ' Handle indices: origin 0, up point 1, corners 2 to 5.
            mCorner(i) = New cSegmentPoint(i + 2)
            mCorner(i).Size = 3
            mCorner(i).Parent = Me
            m = mCorner(i).PopupMenu
            m.Items.Clear()
        Next

        mWidth = Width
        mHeight = Height
        Me.ScalingFactor = ScalingFactor
        mM = New Matrix
        mM.Translate(mOrigin.Position.X, mOrigin.Position.Y)
        UpdateCornerPoints()
    End Sub

    Private Sub Pop_DeleteBitmap(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent DeleteBitmap(Me)
    End Sub

    Event DeleteBitmap(ByVal sender As cBitmapLayer)

    Property Opacity() As Single
        Get
            Return mOpacity
        End Get
        Set(ByVal value As Single)
            ' Values outside 0 to 1 are ignored and the old opacity is kept.
            If value < 0 Then Return
            If value > 1 Then Return
            mOpacity = value
        End Set
    End Property

    Property Picture() As Bitmap
        Get
            Return mBG
        End Get
        Set(ByVal value As Bitmap)
            ' The layer stores its own clone and disposes the bitmap it held before; the caller's
            ' bitmap is not disposed.
            Dim oldBG As Bitmap = mBG
            mBG = value.Clone
            If oldBG IsNot Nothing Then oldBG.Dispose()
        End Set
    End Property

    Property ScalingFactor() As Single
        Get
            Return mScalingFactor
        End Get
        Private Set(ByVal value As Single)
            mScalingFactor = value
        End Set
    End Property

    Property Origin() As PointF
        Get
            Return mOrigin.Position
        End Get
        Set(ByVal value As PointF)
            ' The up point moves by the same offset as the origin, so Theta is unchanged and the
            ' matrix is rebuilt as translate then rotate.
            Dim x, y As Single
            x = value.X - mOrigin.Position.X
            y = value.Y - mOrigin.Position.Y
            mOrigin.Position = value
            mUpPoint.Position = New PointF(mUpPoint.Position.X + x, mUpPoint.Position.Y + y)
            mM.Reset()
            mM.Translate(value.X, value.Y)
            mM.Rotate(Theta)
            UpdateCornerPoints()
        End Set
    End Property

    ReadOnly Property UpPoint() As PointF
        Get
            Return mUpPoint.Position
        End Get
    End Property

    ReadOnly Property Theta() As Double
        Get
            Dim dX, dY As Single
            dX = mUpPoint.Position.X - mOrigin.Position.X
            dY = mUpPoint.Position.Y - mOrigin.Position.Y
            ' Degrees, shifted so an up point straight along +Y gives 0: an up point at (0,20)
            ' from origin (0,0) gives 90 − 90 = 0, and one at (20,0) gives −90.
            Return Math.Atan2(dY, dX) * 180 / Math.PI - 90
        End Get
    End Property

    Property Size() As SizeF
        Get
            Return New SizeF(mWidth, mHeight)
        End Get
        Set(ByVal value As SizeF)
            mWidth = value.Width
            mHeight = value.Height
            UpdateCornerPoints()
        End Set
    End Property

    ReadOnly Property Width() As Single
        Get
            Return mWidth
        End Get
    End Property

    ReadOnly Property Height() As Single
        Get
            Return mHeight
        End Get
    End Property

    ''' <summary>
    ''' Checked in the order origin, up point, corners; the first handle under pos wins, and Nothing
    ''' is returned if none is hit.
    ''' </summary>
    Function IsOnPoint(ByVal pos As PointF) As cSegmentPoint
        If (mOrigin.IsOnPoint(pos)) Then
            Return mOrigin
        ElseIf mUpPoint.IsOnPoint(pos) Then
            Return mUpPoint
        Else
            Dim counter As Integer
            For counter = 0 To 3
                If mCorner(counter).IsOnPoint(pos) Then Return mCorner(counter)
            Next
        End If
        Return Nothing
    End Function
End Class
