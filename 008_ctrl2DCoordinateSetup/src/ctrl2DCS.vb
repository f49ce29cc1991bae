' A user control that draws a world-coordinate rectangle on the picture box pbMap, with a
' draggable origin point and up-vector handle, and builds a matrix that maps world points into a
' frame whose Y axis follows the up vector. The range properties store the bounds, recompute the
' signed width and height, and repaint. Paint fits the map area with UpdateDrawingParameters,
' converts world points to pixels with XYtoPBPos, and saves the handle pixels in mPBO and mPBU.
' The mouse handlers hit-test those saved pixels, so dragging only works after a paint; a drag
' converts pixels back with PBPostoXY, updates the origin or up vector, repaints and raises the
' matching event.
Option Strict On
Option Explicit On
Imports System.Drawing.Drawing2D
Imports MathTool

Public Class ctrl2DCS
#Region "Members"
    'Wrold Coordianate
    Private mWidth As Double
    Private mHeight As Double
    Private mYup As Double
    Private mYdown As Double
    Private mXleft As Double
    Private mXright As Double

    ''' <summary>
    ''' Both are in world coordinates; mUpVector is a direction measured from mOrigin, not an
    ''' absolute point.
    ''' </summary>
    Private mOrigin As struPoint
    Private mUpVector As struPoint

    'PB Coordinate
    Private mPBO As Point
    Private mPBU As Point
    Private mCirSize As Integer = 5
    ''' <summary>
    ''' Size of the drawn map area in pixels, with mOffset placing it centred in pbMap.
    ''' </summary>
    Private mMapW As Integer
    Private mMapH As Integer
    Private mOffset As Point
    ' Moving
    Private mMovingO As Boolean
    Private mMovingU As Boolean
    Private mOnO As Boolean
    Private mOnU As Boolean

#End Region

#Region "Events"
    Public Event OriginPoingMoved()
    Public Event UpVectorMoved()

#End Region

#Region "Properites"


    ''' <summary>
    ''' Each range setter recomputes the span from both bounds. Setting one bound while the other
    ''' still holds its old value gives a temporary range, and each set repaints.
    ''' </summary>
    Public Property XLeft() As Double
        Get
            Return mXleft
        End Get
        Set(ByVal Value As Double)
            mXleft = Value
            mWidth = mXright - mXleft
            ShowCoordination()
        End Set
    End Property
    Public Property XRight() As Double
        Get
            Return mXright
        End Get
        Set(ByVal Value As Double)
            mXright = Value
            mWidth = mXright - mXleft
            ShowCoordination()
        End Set
    End Property
    Public Property YUp() As Double
        Get
            Return mYup
        End Get
        Set(ByVal Value As Double)
            mYup = Value
            mHeight = mYup - mYdown
            ShowCoordination()
        End Set
    End Property
    Public Property YDown() As Double
        Get
            Return mYdown
        End Get
        Set(ByVal Value As Double)
            mYdown = Value
            mHeight = mYup - mYdown
            ShowCoordination()
        End Set
    End Property
    ''' <summary>
    ''' Setting Origin or UpVector in code repaints and raises the same event as dragging the
    ''' handle.
    ''' </summary>
    Public Property Origin() As struPoint
        Get
            Return mOrigin
        End Get
        Set(ByVal Value As struPoint)
            mOrigin = Value
            ShowCoordination()
            RaiseEvent OriginPoingMoved()
        End Set
    End Property
    Public Property UpVector() As struPoint
        Get
            Return mUpVector
        End Get
        Set(ByVal Value As struPoint)
            mUpVector = Value
            ShowCoordination()
            RaiseEvent UpVectorMoved()
        End Set
    End Property
    ''' <summary>
    ''' The angle between the up vector and the world up direction, which is +Y when YUp &gt; YDown
    ''' and -Y otherwise, converted to degrees by 180/PI. It is negative when the vector's X leans
    ''' the same way as the width, toward XRight. For example, a 30-degree lean toward XRight gives
    ''' -30.
    ''' </summary>
    Public ReadOnly Property UpAngle() As Double
        Get
            Dim Ua As Double
            Ua = mUpVector.Angle(New struPoint(0, (Math.Sign(mHeight)) * 1)) * 180 / Math.PI
            'now Ua is angle from up direction
            If Math.Sign(mUpVector.X) = Math.Sign(mWidth) Then
                Return -Ua
            Else
                Return Ua
            End If
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Return a matrix which transfer WCS coordinates to new coordinates,
    ''' which Y is up direction, X is rotate 90 degree from up direciton point to right side.
    ''' </summary>
    ''' <returns>clsMatrix2D</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetTransMatrix() As clsMatrix2D
        Dim Mt As New clsMatrix2D(3, 3)
        Dim Mr As New clsMatrix2D(3, 3)

        ' Rotates by minus UpAngle, in radians.
        Dim Theta As Double = -1.0 * UpAngle * Math.PI / 180

        ' A 4x4 homogeneous rotation about Z; indices 0 to 3 are all filled, so the constructor
        ' argument 3 is the highest index.
        Mr.Expression(0, 0) = Math.Cos(Theta)
        Mr.Expression(0, 1) = -1.0 * Math.Sin(Theta)
        Mr.Expression(0, 2) = 0
        Mr.Expression(0, 3) = 0
        Mr.Expression(1, 0) = Math.Sin(Theta)
        Mr.Expression(1, 1) = Math.Cos(Theta)
        Mr.Expression(1, 2) = 0
        Mr.Expression(1, 3) = 0
        Mr.Expression(2, 0) = 0
        Mr.Expression(2, 1) = 0
        Mr.Expression(2, 2) = 1
        Mr.Expression(2, 3) = 0
        Mr.Expression(3, 0) = 0
        Mr.Expression(3, 1) = 0
        Mr.Expression(3, 2) = 0
        Mr.Expression(3, 3) = 1


        ' A translation by minus the origin, stored in the last column.
        Dim Mtr As New clsMatrix2D(3, 3)
        Mtr.Expression(0, 0) = 1.0
        Mtr.Expression(0, 1) = 0
        Mtr.Expression(0, 2) = 0
        Mtr.Expression(0, 3) = -mOrigin.X
        Mtr.Expression(1, 0) = 0
        Mtr.Expression(1, 1) = 1.0
        Mtr.Expression(1, 2) = 0
        Mtr.Expression(1, 3) = -mOrigin.Y
        Mtr.Expression(2, 0) = 0
        Mtr.Expression(2, 1) = 0
        Mtr.Expression(2, 2) = 1.0
        Mtr.Expression(2, 3) = 0
        Mtr.Expression(3, 0) = 0
        Mtr.Expression(3, 1) = 0
        Mtr.Expression(3, 2) = 0
        Mtr.Expression(3, 3) = 1.0

        Mt = Mtr * Mr

        Return Mt


    End Function
    ''' <summary>
    ''' Tranfer WCS xy to New coordinates coodinates
    ''' </summary>
    ''' <param name="XY">struPoint in WCS</param>
    ''' <returns>struPoint in new coordinates</returns>
    ''' <remarks></remarks>
    Public Function XYtoNewXY(ByVal XY As struPoint) As struPoint
        Dim Mt As clsMatrix2D = GetTransMatrix()
        Dim Mr As clsMatrix1D
        ' The point becomes the homogeneous row [x, y, 0, 1]; the first two entries of the product
        ' are the new coordinates.
        Dim Mp As New clsMatrix1D(3)
        Mp.Expression(0) = XY.X
        Mp.Expression(1) = XY.Y
        Mp.Expression(2) = 0.0
        Mp.Expression(3) = 1.0
        Mr = Mp * Mt
        Dim PR As New struPoint(Mr.Expression(0), Mr.Expression(1))
        Return PR

    End Function


#Region "Show and Resize Control"

    Private Sub ctrl2DCS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pbMap.Location = New Point(0, 0)
        pbMap.Width = Me.ClientSize.Width
        pbMap.Height = Me.ClientSize.Height

    End Sub
    ''' <summary>
    ''' A new size on pbMap raises SizeChanged, which repaints.
    ''' </summary>
    Private Sub ctrl2DCS_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        pbMap.Width = Me.Width
        pbMap.Height = Me.Height

    End Sub
    ''' <summary>
    ''' Refresh repaints right away, so Paint has updated mPBO and mPBU before this returns.
    ''' </summary>
    Private Sub ShowCoordination()
        pbMap.Refresh()
    End Sub

#End Region

#Region "Drawing"
    ''' <summary>
    ''' Letterboxes the world aspect ratio inside pbMap. For example, a world of 200 by 100 (SX = 2)
    ''' in a 400 by 400 box (WINX = 1) gives mMapW = 400, mMapH = 200 and mOffset.Y = 100. The map
    ''' keeps one pixel scale for both axes.
    ''' </summary>
    Private Sub UpdateDrawingParameters()
        ' get map scale
        Dim SX As Single = CSng(Math.Abs(mWidth / mHeight))
        Dim WINX As Single = CSng(pbMap.Width / pbMap.Height)
        If SX > WINX Then
            mMapW = pbMap.Width
            mMapH = CInt(mMapW / SX)
            mOffset.X = 0
            mOffset.Y = CInt((pbMap.Height - mMapH) / 2)
        Else
            mMapH = pbMap.Height
            mMapW = CInt(mMapH * SX)
            mOffset.X = CInt((pbMap.Width - mMapW) / 2)
            mOffset.Y = 0

        End If
    End Sub
#End Region

#Region "Co-System Calculation"
    ''' <summary>
    ''' XLeft maps to the left edge of the map and YUp to its top; Y is negated because pixel Y
    ''' grows downward. For example, with X 0..10, Y 0..10 and a 100 by 100 map, (5, 2) gives SX =
    ''' 5, or 50 pixels, and SY = -8, or 80 pixels. The signed spans keep reversed ranges correct.
    ''' </summary>
    Private Function XYtoPBPos(ByVal XY As struPoint) As Point
        Dim SX As Double
        Dim SY As Double
        SX = XY.X - mXleft
        SY = XY.Y - mYup
        Dim XPos As Integer
        Dim YPos As Integer
        XPos = CInt(SX / mWidth * mMapW) + mOffset.X
        YPos = CInt(-SY / mHeight * mMapH) + mOffset.Y
        Dim PBPos As Point
        PBPos = New Point(XPos, YPos)
        Return PBPos

    End Function
    ''' <summary>
    ''' The inverse of XYtoPBPos: pixel (50, 80) in the example above returns (5, 2). Pixel rounding
    ''' makes a round trip only approximate.
    ''' </summary>
    Private Function PBPostoXY(ByVal PBPos As Point) As struPoint

        Dim SX As Integer
        Dim SY As Integer
        SX = PBPos.X - mOffset.X
        SY = PBPos.Y - mOffset.Y
        Dim X As Double = CDbl(SX) / CDbl(mMapW) * mWidth + mXleft
        Dim Y As Double = CDbl(-SY) / CDbl(mMapH) * mHeight + mYup
        Dim XY As New struPoint(X, Y)
        Return XY

    End Function


#End Region

#Region "Moving"
    Private Sub pbMap_LoadCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles pbMap.LoadCompleted
        pbMap.Width = Me.Width
        pbMap.Height = Me.Height

    End Sub
    ''' <summary>
    ''' A drag starts only if MouseMove has already flagged a hover; the origin takes precedence.
    ''' </summary>
    Private Sub pbMap_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbMap.MouseDown
        If mOnO Then
            mMovingO = True
        ElseIf mOnU Then
            mMovingU = True
        End If
    End Sub

    ''' <summary>
    ''' While dragging the up handle, the vector becomes pointer minus origin. Paint then redraws
    ''' the handle at a fixed length along that direction, not under the pointer.
    ''' </summary>
    Private Sub pbMap_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbMap.MouseMove
        If mMovingO Then
            mOrigin = PBPostoXY(e.Location)
            ShowCoordination()
            RaiseEvent OriginPoingMoved()
        ElseIf mMovingU Then
            Dim UpPoint As struPoint = PBPostoXY(e.Location)
            mUpVector = UpPoint - mOrigin
            ShowCoordination()
            RaiseEvent UpVectorMoved()
        Else
            ' Hover tests use a square of half-width mCirSize around each saved handle pixel.
            If e.X >= mPBO.X - mCirSize AndAlso e.X <= mPBO.X + mCirSize AndAlso e.Y >= mPBO.Y - mCirSize AndAlso e.Y <= mPBO.Y + mCirSize Then
                pbMap.Cursor = Cursors.Hand
                mOnO = True
            ElseIf e.X >= mPBU.X - mCirSize AndAlso e.X <= mPBU.X + mCirSize AndAlso e.Y >= mPBU.Y - mCirSize AndAlso e.Y <= mPBU.Y + mCirSize Then
                pbMap.Cursor = Cursors.Hand
                mOnU = True
            Else
                pbMap.Cursor = Cursors.Default
                mOnO = False
                mOnU = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Ends both drags and recomputes the hover flags at the release point.
    ''' </summary>
    Private Sub pbMap_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbMap.MouseUp
        mMovingO = False
        mMovingU = False
        If e.X >= mPBO.X - mCirSize AndAlso e.X <= mPBO.X + mCirSize AndAlso e.Y >= mPBO.Y - mCirSize AndAlso e.Y <= mPBO.Y + mCirSize Then
            pbMap.Cursor = Cursors.Hand
            mOnO = True
        ElseIf e.X >= mPBU.X - mCirSize AndAlso e.X <= mPBU.X + mCirSize AndAlso e.Y >= mPBU.Y - mCirSize AndAlso e.Y <= mPBU.Y + mCirSize Then
            pbMap.Cursor = Cursors.Hand
            mOnU = True
        Else
            pbMap.Cursor = Cursors.Default
            mOnO = False
            mOnU = False
        End If
    End Sub

#End Region

#Region "Click"
    Private Sub pbMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbMap.Click
    End Sub
#End Region

    Private Sub pbMap_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbMap.Resize
    End Sub

    Private Sub pbMap_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbMap.SizeChanged
        ShowCoordination()
    End Sub

    Private Sub pbMap_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbMap.Paint
        Dim g As Graphics = e.Graphics
        g.Clear(Color.Black)
        ' Nothing to map while a range is empty (the defaults, or between two range setters).
        If mWidth = 0 OrElse mHeight = 0 Then Exit Sub
        UpdateDrawingParameters()
        Dim p As New Pen(Color.Gray)

        ' The width and height are reduced by one so the right and bottom edges stay inside the
        ' map.
        g.DrawRectangle(p, New Rectangle(mOffset, New Size(mMapW - 1, mMapH - 1)))
        ' Dashed world axes along Y = 0 and X = 0 across the full range. They lie outside the map
        ' when zero is outside the range.
        Dim Pin1 As Point = XYtoPBPos(New struPoint(mXleft, 0))
        Dim Pin2 As Point = XYtoPBPos(New struPoint(mXright, 0))

        p = New Pen(Color.LightGray)
        p.DashStyle = Drawing2D.DashStyle.Dash
        g.DrawLine(p, Pin1, Pin2)

        Pin1 = XYtoPBPos(New struPoint(0, mYup))
        Pin2 = XYtoPBPos(New struPoint(0, mYdown))
        g.DrawLine(p, Pin1, Pin2)
        'Draw origin Point
        mPBO = XYtoPBPos(mOrigin)

        Dim xleft As Double
        Dim yleft As Double
        Dim xright As Double
        Dim yright As Double

        ' Draws the line through the origin perpendicular to the up vector, with slope -Ux/Uy,
        ' from XLeft to XRight. For example, an up vector of (0, 1) gives a horizontal line at the
        ' origin's Y. When Uy is near zero, a vertical line through the origin is drawn instead,
        ' which avoids the division.
        If Math.Abs(mUpVector.Y) > 1.0E-10 Then
            xleft = mXleft
            yleft = -(mUpVector.X / mUpVector.Y) * (xleft - mOrigin.X) + mOrigin.Y
            xright = mXright
            yright = -(mUpVector.X / mUpVector.Y) * (xright - mOrigin.X) + mOrigin.Y
            Pin1 = XYtoPBPos(New struPoint(xleft, yleft))
            Pin2 = XYtoPBPos(New struPoint(xright, yright))
            g.DrawLine(Pens.Yellow, Pin1, Pin2)
        Else
            Pin1 = XYtoPBPos(New struPoint(mOrigin.X, mYup))
            Pin2 = XYtoPBPos(New struPoint(mOrigin.X, mYdown))
            g.DrawLine(Pens.Yellow, Pin1, Pin2)
        End If

        ' Places the up handle at |height| / 5 along the normalized up vector. Because both axes
        ' share one scale, it sits a fifth of mMapH from the origin whatever the vector's length.
        Dim L As Double = Math.Abs(mHeight / 5)
        Dim PO As struPoint = mOrigin + L * struPoint.Normalize(mUpVector)
        mPBU = XYtoPBPos(PO)
        g.DrawLine(Pens.Yellow, mPBO, mPBU)

        ' Each circle matches the hit box used by the mouse handlers.
        g.DrawEllipse(Pens.Yellow, mPBO.X - mCirSize, mPBO.Y - mCirSize, 2 * mCirSize, 2 * mCirSize)
        g.DrawEllipse(Pens.Yellow, mPBU.X - mCirSize, mPBU.Y - mCirSize, 2 * mCirSize, 2 * mCirSize)
    End Sub


End Class
