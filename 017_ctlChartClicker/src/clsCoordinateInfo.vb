' Converts between three coordinate spaces for clicking on a chart image: pixels in a PictureBox,
' pixels in the original image, and chart data values. The base class holds the calibration, which
' is the image size and two reference marks given as image pixel positions with their known data
' values, and it declares the conversion contract. The linear subclass undoes the centred,
' aspect-preserving fit of the image inside the box, then maps image pixels to data linearly on
' each axis. The composite calls chain these steps (box to image to data, and data to image to
' box), so the image width and height and both reference pairs must be set before any conversion
' gives a meaningful result.
Option Strict Off
Option Explicit On
Public Class clsLinearCoordinateInfo
    Inherits clsBaseCoordinateInfo

    ''' <summary>
    ''' Undoes the centred fit: the axis that limits the scale fills the box, and the other axis is
    ''' padded equally on both sides. Example: an 800x400 image in a 300x100 box gives box ratio 3
    ''' &gt;= 2, so Multiplier = 400/100 = 4, shown width = 200, offset = (300-200)/2 = 50, and box
    ''' point (150,50) maps to ((150-50)*4, 50*4) = (400,200), the image centre.
    ''' </summary>
    Public Overrides Function ConvertPBPosToImagePos(ByVal TargetPic As PictureBox, ByVal Pnt As Point) As PointF

        Dim TargetAR, Multiplier, offset As Double

        ' Guards against dividing by a zero image or box size; the origin is returned instead.
        If mImgW = 0 Or mImgH = 0 Then Return New PointF(0.0!, 0.0!)
        If TargetPic.Width = 0 Or TargetPic.Height = 0 Then Return New PointF(0.0!, 0.0!)

        TargetAR = TargetPic.Width / TargetPic.Height

        If TargetAR >= mImgAR Then
            ' == 限制于高度

            ' 比例放大倍数 ( Image = Result * Multiplier )
            Multiplier = mImgH / TargetPic.Height

            ' offset
            offset = Math.Abs((TargetPic.Width - mImgW / Multiplier) / 2)

            Return New PointF((Pnt.X - offset) * Multiplier, Pnt.Y * Multiplier)


        Else
            ' == 限制于宽度

            ' 比例放大倍数 ( Image = Result * Multiplier )
            Multiplier = mImgW / TargetPic.Width

            ' offset
            offset = Math.Abs((TargetPic.Height - mImgH / Multiplier) / 2)

            ' Example of the width-limited branch: an 800x400 image in a 200x200 box gives
            ' Multiplier = 4, shown height = 100, offset = 50, and (100,100) maps to (400,200).
            Return New PointF(Pnt.X * Multiplier, (Pnt.Y - offset) * Multiplier)

        End If

    End Function

    ''' <summary>
    ''' Inverse of ConvertPBPosToImagePos with the same branch choice; image (400,200) in the
    ''' 300x100 box example returns (400/4+50, 200/4) = (150,50).
    ''' </summary>
    Public Overrides Function ConvertImagePosToPBPos(ByVal TargetPic As PictureBox, ByVal imgPnt As PointF) As Point
        Dim TargetAR, Multiplier, offset As Double

        If mImgW = 0 Or mImgH = 0 Then Return New Point(0, 0)
        If TargetPic.Width = 0 Or TargetPic.Height = 0 Then Return New Point(0, 0)

        TargetAR = TargetPic.Width / TargetPic.Height

        If TargetAR >= mImgAR Then
            ' == 限制于高度

            ' 比例放大倍数 ( Image = Result * Multiplier )
            Multiplier = mImgH / TargetPic.Height

            ' offset
            offset = Math.Abs((TargetPic.Width - mImgW / Multiplier) / 2)

            ' With Option Strict Off, the Double arguments are narrowed to Integer by rounding to
            ' the nearest value, with halves going to the even number.
            Return New Point(imgPnt.X / Multiplier + offset, imgPnt.Y / Multiplier)


        Else
            ' == 限制于宽度

            ' 比例放大倍数 ( Image = Result * Multiplier )
            Multiplier = mImgW / TargetPic.Width

            ' offset
            offset = (TargetPic.Height - mImgH / Multiplier) / 2

            Return New Point(imgPnt.X / Multiplier, imgPnt.Y / Multiplier + offset)

        End If
    End Function

    ''' <summary>
    ''' Linear interpolation through the two reference marks, giving data units per image pixel on
    ''' each axis. Example: mark 1 at pixel (100,300) with data (0,0) and mark 2 at (500,100) with
    ''' data (10,50) give MultiX = 10/400 = 0.025 and MultiY = 50/-200 = -0.25, because image Y
    ''' grows downward; pixel (300,200) then gives (5,25).
    ''' </summary>
    Public Overrides Function CalculateXYByImgPos(ByVal ImgPnt As PointF) As PointF

        Dim MultiX, MultiY, X, Y As Double

        ' Callers can use IsOK first to make sure both reference pairs differ on each axis, so
        ' neither slope is degenerate.
        Try
            MultiX = (mRefInput2.X - mRefInput1.X) / (mRefPnt2.X - mRefPnt1.X)
            MultiY = (mRefInput2.Y - mRefInput1.Y) / (mRefPnt2.Y - mRefPnt1.Y)

            X = mRefInput1.X + (ImgPnt.X - mRefPnt1.X) * MultiX
            Y = mRefInput1.Y + (ImgPnt.Y - mRefPnt1.Y) * MultiY

            Return New PointF(X, Y)
        Catch ex As Exception
            Return New PointF(0.0!, 0.0!)
        End Try
    End Function

    ''' <summary>
    ''' Box pixel to data value in two steps; the data result is not rounded.
    ''' </summary>
    Public Overrides Function CalculateXYByPBPos(ByVal TargetPic As PictureBox, ByVal PbPnt As Point) As PointF

        Dim pImgPnt As PointF = ConvertPBPosToImagePos(TargetPic, PbPnt)
        Return CalculateXYByImgPos(pImgPnt)

    End Function

    ''' <summary>
    ''' Inverse of CalculateXYByImgPos; with the marks above, data (5,25) gives X = 5/0.025 = 200
    ''' and Y = 25/-0.25 = -100, so the image pixel is (300,200).
    ''' </summary>
    Public Overrides Function ConvertXYToImgPos(ByVal DataPnt As PointF) As PointF
        Dim Multix, MultiY, X, Y As Double


        Try

            ' Coincident reference pixels on either axis give the origin instead of a
            ' data-to-pixel mapping.
            If mRefPnt2.X - mRefPnt1.X = 0 Then Return New PointF(0.0!, 0.0!)
            If mRefPnt2.Y - mRefPnt1.Y = 0 Then Return New PointF(0.0!, 0.0!)

            Multix = (mRefInput2.X - mRefInput1.X) / (mRefPnt2.X - mRefPnt1.X)
            MultiY = (mRefInput2.Y - mRefInput1.Y) / (mRefPnt2.Y - mRefPnt1.Y)

            X = (DataPnt.X - mRefInput1.X) / Multix
            Y = (DataPnt.Y - mRefInput1.Y) / MultiY
            Return New PointF(mRefPnt1.X + X, mRefPnt1.Y + Y)

        Catch ex As Exception
            Return New PointF(0.0!, 0.0!)
        End Try


    End Function

    ''' <summary>
    ''' Data value to box pixel: data to image first, then the fit offset and scale, with the result
    ''' rounded to whole pixels.
    ''' </summary>
    Public Overrides Function ConvertXYToPBPos(ByVal TargetPic As PictureBox, ByVal DataPnt As PointF) As Point

        Dim pImgPnt As PointF = ConvertXYToImgPos(DataPnt)
        Return ConvertImagePosToPBPos(TargetPic, pImgPnt)

    End Function

    Public Overrides Function CalculateXYByPBPos2(ByVal Pic As System.Windows.Forms.PictureBox, ByVal PbPnt As System.Drawing.Point) As System.Drawing.PointF
        Dim X As Single
        Dim Y As Single
    End Function
End Class

''' <summary>
''' Stores the calibration shared by every coordinate mapping and implements the forbidden-area
''' helpers on top of the abstract conversions.
''' </summary>
Public MustInherit Class clsBaseCoordinateInfo

    ''' <summary>
    ''' The two reference marks as positions in original image pixels; mRefInput1 and mRefInput2
    ''' hold the data values at those marks.
    ''' </summary>
    Friend mRefPnt1 As PointF
    Friend mRefPnt2 As PointF
    ''' <summary>
    ''' Exposed through OriginPoint, while the matching data value is kept in mRefInput0 through
    ''' RefInput0.
    ''' </summary>
    Friend mRefPnt0 As PointF
    Friend mRefInput1 As PointF
    Friend mRefInput2 As PointF
    Friend mRefInput0 As PointF
    Friend mImgW As Integer
    Friend mImgH As Integer
    ''' <summary>
    ''' Width over height, recomputed by both size setters only while the height is nonzero, so it
    ''' stays zero until a height has been set.
    ''' </summary>
    Friend mImgAR As Double

    Friend mIntPerUnitLength As Double

    Friend mYLogScale As Boolean

    Public MustOverride Function ConvertPBPosToImagePos(ByVal TargetPic As PictureBox, ByVal Pnt As Point) As PointF

    Public MustOverride Function ConvertImagePosToPBPos(ByVal TargetPic As PictureBox, ByVal imgPnt As PointF) As Point

    Public MustOverride Function CalculateXYByImgPos(ByVal ImgPnt As PointF) As PointF

    Public MustOverride Function CalculateXYByPBPos(ByVal TargetPic As PictureBox, ByVal PbPnt As Point) As PointF

    Public MustOverride Function ConvertXYToImgPos(ByVal DataPnt As PointF) As PointF

    Public MustOverride Function ConvertXYToPBPos(ByVal TargetPic As PictureBox, ByVal DataPnt As PointF) As Point

    Public MustOverride Function CalculateXYByPBPos2(ByVal TargetPic As PictureBox, ByVal PbPnt As System.Drawing.Point) As System.Drawing.PointF

    Public Overridable Property RefPoint1() As PointF
        Set(ByVal value As PointF)
            mRefPnt1 = value
        End Set
        Get
            RefPoint1 = mRefPnt1
        End Get
    End Property

    Public Overridable Property RefPoint2() As PointF
        Set(ByVal value As PointF)
            mRefPnt2 = value
        End Set
        Get
            RefPoint2 = mRefPnt2
        End Get
    End Property

    Public Overridable Property RefInput1() As PointF
        Set(ByVal value As PointF)
            mRefInput1 = value
        End Set
        Get
            RefInput1 = mRefInput1
        End Get
    End Property

    Public Overridable Property RefInput2() As PointF
        Set(ByVal value As PointF)
            mRefInput2 = value
        End Set
        Get
            RefInput2 = mRefInput2
        End Get
    End Property

    Public Overridable Property RefInput0() As PointF
        Set(ByVal value As PointF)
            mRefInput0 = value
        End Set
        Get
            RefInput0 = mRefInput0
        End Get
    End Property

    Public Overridable Property OriginPoint() As PointF
        Set(ByVal value As PointF)
            mRefPnt0 = value
        End Set
        Get
            OriginPoint = mRefPnt0
        End Get
    End Property

    Public Overridable Property OriginalImageWidth() As Integer
        Set(ByVal value As Integer)
            mImgW = value
            ' Either setter may run first, because each one recomputes the ratio once both sizes
            ' are known.
            If mImgH <> 0 Then mImgAR = mImgW / mImgH
        End Set
        Get
            OriginalImageWidth = mImgW
        End Get
    End Property

    Public Overridable Property OriginalImageHeight() As Integer
        Set(ByVal value As Integer)
            mImgH = value
            If mImgH <> 0 Then mImgAR = mImgW / mImgH
        End Set
        Get
            OriginalImageHeight = mImgH
        End Get
    End Property

    Public Overridable ReadOnly Property ImageAspectRatio() As Double
        Get
            ImageAspectRatio = mImgAR
        End Get
    End Property

    Public Overridable Property YLogScale() As Boolean
        Set(ByVal value As Boolean)
            mYLogScale = value
        End Set
        Get
            YLogScale = mYLogScale
        End Get
    End Property

    ''' <summary>
    ''' A pair equal on either axis would make a slope zero or undefined, so all four differences
    ''' must be nonzero for a usable calibration.
    ''' </summary>
    Public Overridable Function IsOK() As Boolean
        If Me.RefPoint1.X = Me.RefPoint2.X Then Return False
        If Me.RefPoint1.Y = Me.RefPoint2.Y Then Return False
        If Me.RefInput1.X = Me.RefInput2.X Then Return False
        If Me.RefInput1.Y = Me.RefInput2.Y Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Boundaries come from the box position of data (0,0), so they follow the current calibration
    ''' and box size. If the conversions fall back to (0,0), case -1 covers the whole client area
    ''' and case 1 has zero width.
    ''' </summary>
    Public Overridable Function GetForbidenArea(ByVal pic As PictureBox, ByVal AllowedArea As Integer) As Rectangle
        Dim minPb As Point
        Dim maxpb As Point
        ' Forbids the region on one side of the screen column where data X is 0, over the full
        ' height. -1 forbids the right side and 1 the left; 2 forbids the rows below data Y = 0
        ' (the lower half of a polar chart); 0 or any other value gives an empty rectangle.
        Select Case AllowedArea
            Case 0
                Return New Rectangle(0, 0, 0, 0)
            Case -1
                minPb = Me.ConvertXYToPBPos(pic, New PointF(0, 0))
                Return New Rectangle(minPb.X, 0, pic.ClientSize.Width - minPb.X, pic.ClientSize.Height)
            Case 1
                maxpb = Me.ConvertXYToPBPos(pic, New PointF(0, 0))
                Return New Rectangle(0, 0, maxpb.X, pic.ClientSize.Height)
            Case 2
                minPb = Me.ConvertXYToPBPos(pic, New PointF(0, 0))
                Return New Rectangle(0, minPb.Y, pic.ClientSize.Width, pic.ClientSize.Height - minPb.Y)
        End Select
    End Function

    Public Overridable Function InForbidenarea(ByVal pic As PictureBox, ByVal PBPos As Point, ByVal AllowedArea As Integer) As Boolean
        ' The rectangle is rebuilt on every call, so a resize or a recalibration takes effect at
        ' once.
        Dim F As Rectangle = Me.GetForbidenArea(pic, AllowedArea)
        ' All four bounds are inclusive, so a point on the right or bottom edge counts as inside.
        ' The empty rectangle matches no pixel.
        If F.IsEmpty Then Return False
        If PBPos.X >= F.X AndAlso PBPos.X <= F.X + F.Width AndAlso _
            PBPos.Y >= F.Y AndAlso PBPos.Y <= F.Y + F.Height Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Straight-line (Euclidean) distance between two points in the same coordinate space.
    ''' </summary>
    Friend Function Distance(ByVal Pos1 As PointF, ByVal Pos2 As PointF) As Double

        Return Math.Sqrt((Math.Pow((Pos1.X - Pos2.X), 2.0#)) + Math.Pow((Pos1.Y - Pos2.Y), 2))

    End Function

End Class
