' Maps between pixel positions in a PictureBox showing a polar chart image and the chart's data
' values, where X is an angle and Y is read from the distance to the origin pixel. Two reference
' pixels around the origin are paired with known data values, and every reference setter reruns
' CalculateRefParameters so the reference angles, the zero-angle offset and the value-per-pixel
' factor stay in step. Reading goes from a box pixel through ConvertPBPosToImagePos to
' CalculateXYByImgPos, with CalculateXYByPBPos taking its angle from GetDegByRefPnt instead.
' Plotting goes through ConvertXYToImgPos, GetImgPnt and ConvertImagePosToPBPos. Image angles run
' clockwise from the 12 o'clock direction because image Y grows downward.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class clsPolarCoordinateInfo
    Inherits clsBaseCoordinateInfo

#Region "Property"
    ''' <summary>
    ''' Clockwise angle in degrees from 12 o'clock of RefPoint1 about the origin, from just above
    ''' -180 up to 180; a point straight right of the origin gives 90.
    ''' </summary>
    Private mRefAngle1 As Double
    ''' <summary>
    ''' Same angle for RefPoint2, from the same formula.
    ''' </summary>
    Private mRefAngle2 As Double

    ''' <summary>
    ''' Image angle at which the data angle would be zero, assuming data angle grows linearly with
    ''' image angle. With RefAngle1 = 0, RefAngle2 = 90, RefInput1.X = 30 and RefInput2.X = 120 it
    ''' becomes -30. CalculateXYByImgPos subtracts it before scaling.
    ''' </summary>
    Private mOffsetAngle As Double = 0
    'e.g. starting point of the angle is at the clock 1 hours space.
    '         NOT exact at clock 12. Good for Search Detail

#End Region

#Region "Property Overrid (> 2014-01-0512)"
    ''' <summary>
    ''' Each setter stores the value and then reruns CalculateRefParameters, so the derived values
    ''' follow any single change; while references are still being set one by one, they come from a
    ''' half-set state until the last one arrives.
    ''' </summary>
    Public Overrides Property RefPoint1() As PointF
        Get
            Return mRefPnt1
        End Get
        Set(ByVal value As PointF)
            mRefPnt1 = value
            CalculateRefParameters()
        End Set
    End Property

    Public Overrides Property RefPoint2() As PointF
        Get
            Return mRefPnt2
        End Get
        Set(ByVal value As PointF)
            mRefPnt2 = value
            CalculateRefParameters()
        End Set
    End Property

    Public Overrides Property OriginPoint() As PointF
        Get
            Return mRefPnt0
        End Get
        Set(ByVal value As PointF)
            mRefPnt0 = value
            CalculateRefParameters()
        End Set
    End Property

    Public Overrides Property RefInput1() As PointF
        Get
            Return mRefInput1
        End Get
        Set(ByVal value As PointF)
            mRefInput1 = value
            CalculateRefParameters()
        End Set
    End Property

    Public Overrides Property RefInput2() As PointF
        Get
            Return mRefInput2
        End Get
        Set(ByVal value As PointF)
            mRefInput2 = value
            CalculateRefParameters()
        End Set
    End Property

    Public Overrides Property RefInput0() As PointF
        Get
            Return mRefInput0
        End Get
        Set(ByVal value As PointF)
            mRefInput0 = value
            CalculateRefParameters()
        End Set
    End Property

    ''' <summary>
    ''' Switching scale reruns the calculation because the factor means decades per pixel in log
    ''' mode and data units per pixel otherwise.
    ''' </summary>
    Public Overrides Property YLogScale() As Boolean
        Get
            Return mYLogScale
        End Get
        Set(ByVal value As Boolean)
            mYLogScale = value
            CalculateRefParameters()
        End Set
    End Property
#End Region

#Region "ReadOnly Property"
    ReadOnly Property RefAngle1() As Double
        Get
            Return mRefAngle1
        End Get
    End Property

    ReadOnly Property RefAngle2() As Double
        Get
            Return mRefAngle2
        End Get
    End Property
#End Region

#Region "Calculate methods"
    ''' <summary>
    ''' Recomputes both reference angles, the zero offset and mIntPerUnitLength from the current
    ''' references.
    ''' </summary>
    Private Sub CalculateRefParameters()
        Dim Errok As Boolean = False
        Dim TmpDistance As Double

        Try
            ' Atan covers only half a turn, so the sign of the X offset picks the half: left of
            ' the origin gives atan - 90, otherwise atan + 90. Traced: straight up gives 90 +
            ' atan(-infinity) = 0, right 90, down 180, left -90.
            If mRefPnt1.X - mRefPnt0.X < 0 Then
                mRefAngle1 = Math.Atan((mRefPnt1.Y - mRefPnt0.Y) / (mRefPnt1.X - mRefPnt0.X)) * 180.0 / Math.PI - 90
            Else
                mRefAngle1 = 180 + Math.Atan((mRefPnt1.Y - mRefPnt0.Y) / (mRefPnt1.X - mRefPnt0.X)) * 180.0 / Math.PI - 90
            End If
        Catch ex As Exception
            ' A failure on either angle skips the offset update below, so the previous offset
            ' stays in place.
            Errok = True
        End Try

        Try
            If mRefPnt2.X - mRefPnt0.X < 0 Then
                mRefAngle2 = Math.Atan((mRefPnt2.Y - mRefPnt0.Y) / (mRefPnt2.X - mRefPnt0.X)) * 180.0 / Math.PI - 90
            Else
                mRefAngle2 = 180 + Math.Atan((mRefPnt2.Y - mRefPnt0.Y) / (mRefPnt2.X - mRefPnt0.X)) * 180.0 / Math.PI - 90
            End If
        Catch ex As Exception
            Errok = True
        End Try

        If Errok = False Then
            ' Steps back from RefAngle1 by RefInput1.X data units at the image-degrees-per-unit
            ' rate set by the two references.
            mOffsetAngle = mRefAngle1 - mRefInput1.X * (mRefAngle2 - mRefAngle1) / (mRefInput2.X - mRefInput1.X)
        End If
        ' Difference of the two references' radii; when they are equal the factor cannot be
        ' derived and keeps its previous value.
        TmpDistance = Math.Sqrt((mRefPnt1.X - mRefPnt0.X) ^ 2 + (mRefPnt1.Y - mRefPnt0.Y) ^ 2) - Math.Sqrt((mRefPnt2.X - mRefPnt0.X) ^ 2 + (mRefPnt2.Y - mRefPnt0.Y) ^ 2)
        If TmpDistance <> 0 Then
            If mYLogScale = True Then
                Dim MaxV As Double
                Dim MinV As Double
                Dim TmpRefInput1 As Double
                Dim TmpRefInput2 As Double
                ' Log mode uses decades per pixel and always takes the result positive, so
                ' reference order does not matter. Values 1 and 100 at radii 50 and 150 give (2 -
                ' 0) / 100 = 0.02.
                TmpRefInput1 = Math.Log10(mRefInput1.Y)
                TmpRefInput2 = Math.Log10(mRefInput2.Y)
                MaxV = Math.Max(TmpRefInput1, TmpRefInput2)
                MinV = Math.Min(TmpRefInput1, TmpRefInput2)
                mIntPerUnitLength = (MaxV - MinV) / Math.Abs(TmpDistance)
            Else
                ' Data units per pixel of radius: RefInput1.Y = 10 at radius 100 and RefInput2.Y =
                ' 5 at radius 50 give (10 - 5) / 50 = 0.1.
                mIntPerUnitLength = (mRefInput1.Y - mRefInput2.Y) / TmpDistance
            End If
        End If
        ' A negative factor is clamped to zero, which makes the value constant along the radius
        ' and makes ConvertXYToImgPos produce an infinite or undefined radius.
        If mIntPerUnitLength < 0 Then
            mIntPerUnitLength = 0
        End If

    End Sub

    ''' <summary>
    ''' Undoes the centered, aspect-preserving fit of the image in the box, where one side fills the
    ''' box and the other is centered with equal margins. Returns (0,0) when either size is zero,
    ''' the same as the image's top-left corner.
    ''' </summary>
    Overrides Function ConvertPBPosToImagePos(ByVal TargetPic As PictureBox, ByVal Pnt As Point) As PointF
        'note , Pnt is the relative value in Top-Left point of PictureBox

        Dim TmpImgAR As Double, TmpScale As Double, TmpMargin As Double
        If mImgW = 0 Or mImgH = 0 Then
            Return New PointF(0, 0)
        End If
        If TargetPic.Width = 0 Or TargetPic.Height = 0 Then
            Return New PointF(0, 0)
        End If
        TmpImgAR = (TargetPic.Width / TargetPic.Height)
        ' Heights match in this branch, so the scale comes from heights and the margin sits left
        ' and right. With an image 200x100 in a 300x100 box the scale is 1 and the margin 50, so
        ' box point (150, 40) maps to image (100, 40).
        If TmpImgAR >= mImgAR Then
            '↑ The PictureBox layout is more like 'stand', compared with the image.
            '夾寬
            'Then we have to find the width margin.
            TmpScale = (mImgH / TargetPic.Height)
            TmpMargin = Math.Abs((TargetPic.Width - (mImgW / TmpScale)) / 2)
            Return New PointF(((Pnt.X - TmpMargin) * TmpScale), (Pnt.Y * TmpScale))
        Else
            '↑ The PictureBox layout is more like 'lie', compared with the image.
            '扁寬

            'Then we have to find the height margin.
            TmpScale = (mImgW / TargetPic.Width)
            ' Widths match here, and the leftover height is split evenly above and below.
            TmpMargin = Math.Abs((TargetPic.Height - (mImgH / TmpScale)) / 2)
            Return New PointF((Pnt.X * TmpScale), ((Pnt.Y - TmpMargin) * TmpScale))
        End If

    End Function

    ''' <summary>
    ''' Reverses ConvertPBPosToImagePos: divides by the same scale and adds the margin back, then
    ''' converts to whole pixels. Image (100, 40) from the example returns to box (150, 40).
    ''' </summary>
    Overrides Function ConvertImagePosToPBPos(ByVal TargetPic As PictureBox, ByVal imgPnt As PointF) As Point
        Dim TmpImgAR As Double, TmpScale As Double, TmpMargin As Double
        If mImgW = 0 Or mImgH = 0 Then
            Return New Point(0, 0)
        End If
        If TargetPic.Width = 0 Or TargetPic.Height = 0 Then
            Return New Point(0, 0)
        End If
        TmpImgAR = (TargetPic.Width / TargetPic.Height)

        ' A log-scale value of 0 puts the point at an infinite radius, so X or Y is infinite or NaN.
        If Double.IsInfinity(imgPnt.X) Or Double.IsInfinity(imgPnt.Y) Or Double.IsNaN(imgPnt.X) Or Double.IsNaN(imgPnt.Y) Then
            Return New Point(0, 0)
        End If

        If TmpImgAR >= mImgAR Then
            '↑ The PictureBox is 'vertical Stood'. compared with the image.
            '夾寬
            'Then we have to find the width margin.
            TmpScale = (mImgH / TargetPic.Height)
            TmpMargin = Math.Abs((TargetPic.Width - (mImgW / TmpScale)) / 2)
            Return New Point(imgPnt.X / TmpScale + TmpMargin, imgPnt.Y / TmpScale)
        Else
            '↑ The PictureBox is 'Horizontal' compared with the image.
            '扁寬
            'Then we have to find the Height margin.
            TmpScale = (mImgW / TargetPic.Width)
            TmpMargin = (TargetPic.Height - (mImgH / TmpScale)) / 2
            Return New Point(imgPnt.X / TmpScale, imgPnt.Y / TmpScale + TmpMargin)
        End If

    End Function

    ''' <summary>
    ''' Angle comes from the offset-based linear formula in CalculateXYByImgPos.
    ''' </summary>
    Overrides Function CalculateXYByPBPos2(ByVal Pic As System.Windows.Forms.PictureBox, ByVal PbPnt As System.Drawing.Point) As System.Drawing.PointF
        Dim TmpPnt As PointF = ConvertPBPosToImagePos(Pic, PbPnt)
        Return CalculateXYByImgPos(TmpPnt)
    End Function

    ''' <summary>
    ''' Same path as CalculateXYByPBPos2, but the angle is replaced below.
    ''' </summary>
    Overrides Function CalculateXYByPBPos(ByVal Pic As System.Windows.Forms.PictureBox, ByVal PbPnt As System.Drawing.Point) As System.Drawing.PointF
        Dim TmpPnt As PointF
        TmpPnt = ConvertPBPosToImagePos(Pic, PbPnt)
        CalculateXYByPBPos = CalculateXYByImgPos(TmpPnt)
        ' GetDegByRefPnt interpolates from the nearer reference and wraps the result, while the
        ' radial value from CalculateXYByImgPos is kept.
        CalculateXYByPBPos.X = GetDegByRefPnt(TmpPnt)
    End Function

    ''' <summary>
    ''' Converts an image pixel to a data angle and a data value.
    ''' </summary>
    Overrides Function CalculateXYByImgPos(ByVal imgPnt As PointF) As PointF
        Dim TmpL As Double
        Dim TmpD As Double

        Dim TmpAngle0 As Double
        Dim TmpAngle1 As Double
        Dim TmpAngle2 As Double

        Try
            ' Same half-turn split as the reference angles, then the offset is removed and image
            ' degrees are scaled to data units. With offset -30 and one unit per degree, a point
            ' straight right of the origin gives (90 + 30) * 1 = 120.
            If imgPnt.X - mRefPnt0.X < 0 Then
                TmpAngle0 = (Math.Atan((imgPnt.Y - mRefPnt0.Y) / (imgPnt.X - mRefPnt0.X)) * 180.0 / Math.PI - 90 - mOffsetAngle) * (mRefInput2.X - mRefInput1.X) / (mRefAngle2 - mRefAngle1)
            ElseIf imgPnt.X - mRefPnt0.X > 0 Then
                TmpAngle0 = (180 + Math.Atan((imgPnt.Y - mRefPnt0.Y) / (imgPnt.X - mRefPnt0.X)) * 180.0 / Math.PI - 90 - mOffsetAngle) * (mRefInput2.X - mRefInput1.X) / (mRefAngle2 - mRefAngle1)
            Else
                ' Points on the vertical line through the origin, the origin included, get angle 0
                ' instead of a formula value.
                TmpAngle0 = 0
            End If
        Catch ex As Exception
            Return New PointF(0, 0)
        End Try

        Try
            If mYLogScale = True Then
                ' TmpAngle1 holds the point's distance from the origin and TmpAngle2 a reference's
                ' distance. In log mode the reference with the smaller value is the anchor. With
                ' value 1 at radius 50 and factor 0.02, a point at radius 100 gives 10 ^ (0 + 50 *
                ' 0.02) = 10.
                TmpAngle1 = Math.Sqrt((imgPnt.X - mRefPnt0.X) ^ 2 + (imgPnt.Y - mRefPnt0.Y) ^ 2)
                If mRefInput1.Y < mRefInput2.Y Then
                    TmpAngle2 = Math.Sqrt((mRefPnt1.X - mRefPnt0.X) ^ 2 + (mRefPnt1.Y - mRefPnt0.Y) ^ 2)
                    TmpD = 10 ^ (Math.Log10(mRefInput1.Y) + (((TmpAngle1 - TmpAngle2))) * mIntPerUnitLength)
                Else
                    TmpAngle2 = Math.Sqrt((mRefPnt2.X - mRefPnt0.X) ^ 2 + (mRefPnt2.Y - mRefPnt0.Y) ^ 2)
                    TmpD = 10 ^ (Math.Log10(mRefInput2.Y) + (((TmpAngle1 - TmpAngle2))) * mIntPerUnitLength)
                End If
            Else
                ' Linear mode anchors at RefPoint1: value 10 at radius 100 with factor 0.1 gives
                ' 10 + (80 - 100) * 0.1 = 8 at radius 80.
                TmpAngle1 = Math.Sqrt((imgPnt.X - mRefPnt0.X) ^ 2 + (imgPnt.Y - mRefPnt0.Y) ^ 2)
                TmpAngle2 = Math.Sqrt((mRefPnt1.X - mRefPnt0.X) ^ 2 + (mRefPnt1.Y - mRefPnt0.Y) ^ 2)
                TmpD = CDbl(mRefInput1.Y) + (((TmpAngle1 - TmpAngle2))) * mIntPerUnitLength
            End If

        Catch ex As Exception
            Return New PointF(0, 0)
        End Try
        Return New PointF(CSng(TmpAngle0), CSng(TmpD))
    End Function

    ''' <summary>
    ''' Data to image pixel, then image pixel to box pixel.
    ''' </summary>
    Overrides Function ConvertXYToPBPos(ByVal TargetPic As System.Windows.Forms.PictureBox, ByVal DataPnt As System.Drawing.PointF) As System.Drawing.Point
        Dim TmpPnt As System.Drawing.PointF
        TmpPnt = ConvertXYToImgPos(DataPnt)
        ConvertXYToPBPos = ConvertImagePosToPBPos(TargetPic, TmpPnt)
    End Function

    ''' <summary>
    ''' Finds the radius for the data value, anchored at RefPoint1, then hands it to GetImgPnt with
    ''' the data angle for placement.
    ''' </summary>
    Overrides Function ConvertXYToImgPos(ByVal DataPnt As System.Drawing.PointF) As System.Drawing.PointF
        Dim TmpPnt As New PointF
        Dim TmpL1 As Double 'ref 12 point to origin length
        Dim TmpL2 As Double 'ref 3 point to origin length
        Dim TmpTotalAngle As Double
        Dim TmpUnitAngle As Double

        Dim TmpL As Double
        Dim TmpAngle As Double

        Dim TmpAngleSign As Integer '1 or -1

        TmpL1 = Math.Sqrt((mRefPnt1.X - mRefPnt0.X) ^ 2 + (mRefPnt1.Y - mRefPnt0.Y) ^ 2)
        TmpL2 = Math.Sqrt((mRefPnt2.Y - mRefPnt0.X) ^ 2 + (mRefPnt2.Y - mRefPnt0.Y) ^ 2)

        If (mRefPnt1.X - mRefPnt0.X) * (mRefAngle1 - mOffsetAngle) >= 0 Then
            TmpAngleSign = 1
        Else
            TmpAngleSign = -1
        End If
        TmpUnitAngle = Math.Abs((mRefAngle1 - mRefAngle2) / (mRefInput1.X - mRefInput2.X))

        If mYLogScale = False Then
            ' Reverses the linear reading: value 8 with RefInput1.Y = 10, radius 100 and factor
            ' 0.1 gives 100 + (8 - 10) / 0.1 = 80.
            TmpL = TmpL1 + (DataPnt.Y - (mRefInput1.Y)) / CDbl(mIntPerUnitLength)
        Else
            Dim TmpD1 As Double 'log-scale 12 reference value
            Dim TmpD2 As Double 'log-scale 3 reference value
            Dim TmpD As Double
            TmpD1 = Math.Log10(mRefInput1.Y)
            TmpD2 = Math.Log10(mRefInput2.Y)
            ' Math.Log10 returns negative infinity for 0 and NaN for negative values, and the
            ' radius inherits it.
            TmpD = Math.Log10(DataPnt.Y)
            TmpL = TmpL1 + (TmpD - TmpD1) / CDbl(mIntPerUnitLength)
        End If
        TmpPnt = GetImgPnt(DataPnt, TmpL)
        Return TmpPnt
    End Function

    ''' <summary>
    ''' Accepts the calibration only when the three reference pixels are pairwise at least 5 apart
    ''' and the three data references pairwise at least 0.00001 apart, as measured by Distance.
    ''' </summary>
    Overrides Function IsOK() As Boolean
        Dim TmpD As Double
        TmpD = Me.Distance(Me.mRefPnt0, Me.mRefPnt1)
        If TmpD < 5 Then
            Return False
        End If
        TmpD = Me.Distance(Me.mRefPnt0, Me.mRefPnt2)
        If TmpD < 5 Then
            Return False
        End If
        TmpD = Me.Distance(Me.mRefPnt1, Me.mRefPnt2)
        If TmpD < 5 Then
            Return False
        End If

        TmpD = Me.Distance(Me.mRefInput0, Me.mRefInput1)
        If TmpD < 0.00001 Then
            Return False
        End If
        TmpD = Me.Distance(Me.mRefInput0, Me.mRefInput2)
        If TmpD < 0.00001 Then
            Return False
        End If
        TmpD = Me.Distance(Me.mRefInput1, Me.mRefInput2)
        If TmpD < 0.00001 Then
            Return False
        End If
        Return True
    End Function
#End Region

#Region "Another private calculate methods"

    ''' <summary>
    ''' Absolute clockwise angle from 12 o'clock in [0, 360), picked by quadrant so each Atan
    ''' argument stays finite, with the axes handled directly. A point 10 right of and 10 below the
    ''' origin gives 90 + 45 = 135; the origin itself falls into the first branch and gives 90.
    ''' </summary>
    Private Function GetAbsDegByImgPnt(ByVal ImgPnt As PointF) As Double
        If ImgPnt.X >= mRefPnt0.X And ImgPnt.Y <= mRefPnt0.Y Then
            If ImgPnt.Y = mRefPnt0.Y Then
                Return 90
            Else
                Return Math.Atan((ImgPnt.X - mRefPnt0.X) / (mRefPnt0.Y - ImgPnt.Y)) * 180 / Math.PI
            End If
        ElseIf ImgPnt.X >= mRefPnt0.X And ImgPnt.Y > mRefPnt0.Y Then
            If ImgPnt.X = mRefPnt0.X Then
                Return 180
            Else
                Return 90 + Math.Atan((ImgPnt.Y - mRefPnt0.Y) / (ImgPnt.X - mRefPnt0.X)) * 180 / Math.PI
            End If
        ElseIf ImgPnt.X < mRefPnt0.X And ImgPnt.Y >= mRefPnt0.Y Then
            If ImgPnt.Y = mRefPnt0.Y Then
                Return 270
            Else
                Return 180 + Math.Atan((mRefPnt0.X - ImgPnt.X) / (ImgPnt.Y - mRefPnt0.Y)) * 180 / Math.PI
            End If
        ElseIf ImgPnt.X < mRefPnt0.X And ImgPnt.Y < mRefPnt0.Y Then
            Return 270 + Math.Atan((mRefPnt0.Y - ImgPnt.Y) / (mRefPnt0.X - ImgPnt.X)) * 180 / Math.PI
        End If
    End Function

    ''' <summary>
    ''' Interpolates from whichever reference lies nearer in angle, so the reading is exact at both
    ''' references, and uses the wrap-aware differences from GetSharpInsideAngle.
    ''' </summary>
    Public Function GetDegByRefPnt(ByVal ImgPnt As PointF) As Double
        'The angle will be a bit different when displaying the parameters in the search detail part,
        '  which is for the users manaully adjust the content degree.
        Dim TmpInputAngle As Double
        'x12 Degree - x3 Degree
        Dim TmpRefImgAbsDegreeDiff As Double
        'RefInput12 Degree - RefInput3 Degree
        Dim TmpRefInputValueDiff As Double
        Dim TmpSign As Integer

        Dim TmpImgAbsDeg As Double
        Dim TmpRefImgAbsDegree1 As Double
        Dim TmpRefImgAbsDegree2 As Double

        Dim TmpRefImgDegDiff1 As Double
        Dim TmpRefImgDegDiff2 As Double
        Dim TmpInterpolationPercentage As Double
        Dim TmpInputValue As Double

        TmpRefImgAbsDegreeDiff = GetSharpInsideAngle(GetAbsDegByImgPnt(mRefPnt1), GetAbsDegByImgPnt(mRefPnt2))
        TmpRefInputValueDiff = GetSharpInsideAngle(mRefInput1.X, mRefInput2.X)
        TmpSign = 1
        ' TmpSign is -1 when data angles run the other way round from image angles, and the ratio
        ' below is data degrees per image degree. With RefPoint1 at 12 o'clock (input 0) and
        ' RefPoint2 at 3 o'clock (input 90), both differences are -90, so the sign is 1 and the
        ' ratio is 1.
        If TmpRefImgAbsDegreeDiff * TmpRefInputValueDiff < 0 Then
            TmpSign = -1
        End If
        TmpInterpolationPercentage = Math.Abs(TmpRefInputValueDiff / TmpRefImgAbsDegreeDiff)

        '3 point value based on origin
        TmpImgAbsDeg = GetAbsDegByImgPnt(ImgPnt)
        TmpRefImgAbsDegree1 = GetAbsDegByImgPnt(mRefPnt1)
        TmpRefImgAbsDegree2 = GetAbsDegByImgPnt(mRefPnt2)

        TmpRefImgDegDiff1 = GetSharpInsideAngle(TmpImgAbsDeg, TmpRefImgAbsDegree1)
        TmpRefImgDegDiff2 = GetSharpInsideAngle(TmpImgAbsDeg, TmpRefImgAbsDegree2)

        ' Ties go to RefPoint2. In the example, a point at absolute 30 is 30 from reference 1 and
        ' -60 from reference 2, giving 0 + 30 = 30. A point at absolute 200 is nearer reference 2
        ' (110 against -160), giving 200.
        If Math.Abs(TmpRefImgDegDiff1) >= Math.Abs(TmpRefImgDegDiff2) Then
            TmpInputValue = (mRefInput2.X + TmpSign * TmpInterpolationPercentage * TmpRefImgDegDiff2)
        Else
            TmpInputValue = (mRefInput1.X + TmpSign * TmpInterpolationPercentage * TmpRefImgDegDiff1)
        End If
        ' Wrapping turns that 200 into -160.
        TmpInputValue = ExportDegAdjustment(TmpInputValue)
        Return TmpInputValue

    End Function

    ''' <summary>
    ''' Signed difference Deg1 - Deg2 the short way round: when the plain gap is over 180, angles
    ''' above 180 are shifted down by 360 first. 350 and 10 give -10 - 10 = -20 instead of 340; for
    ''' 180 and 0 the gap is not over 180, so 180 is returned.
    ''' </summary>
    Private Function GetSharpInsideAngle(ByVal Deg1 As Double, ByVal Deg2 As Double) As Double

        If Math.Abs(Deg1 - Deg2) > 180 Then
            If Deg1 > 180 Then
                Deg1 = -1 * (360 - Deg1)
            End If
            If Deg2 > 180 Then
                Deg2 = -1 * (360 - Deg2)
            End If
        End If
        Return (Deg1 - Deg2)
    End Function

    ''' <summary>
    ''' Keeps a data angle within half a turn's worth of data units by wrapping once by a full turn.
    ''' With ratio 1, 200 exceeds maxv 180 and becomes -180 + 20 = -160, and -190 becomes 180 - 10 =
    ''' 170. A value more than one extra turn out is wrapped only once.
    ''' </summary>
    Private Function ExportDegAdjustment(ByVal Deg As Double) As Double
        'if it exceeds the max/min reference value. 
        'return "Max Deg - InvalidPart" or "Min Deg - InvalidPart
        Dim Result As Double
        Dim TmpSign As Integer
        'x12 Degree - x3 Degree
        Dim TmpRefImgAbsDegreeDiff As Double
        'RefInput12 Degree - RefInput3 Degree
        Dim TmpRefInputValueDiff As Double
        Dim TmpInterpolationPercentage As Double
        Dim maxv As Double
        Dim minV As Double

        Result = Deg


        TmpRefImgAbsDegreeDiff = GetSharpInsideAngle(GetAbsDegByImgPnt(mRefPnt1), GetAbsDegByImgPnt(mRefPnt2))
        TmpRefInputValueDiff = GetSharpInsideAngle(mRefInput1.X, mRefInput2.X)
        TmpInterpolationPercentage = Math.Abs(TmpRefInputValueDiff / TmpRefImgAbsDegreeDiff)
        maxv = 180 * TmpInterpolationPercentage
        minV = -180 * TmpInterpolationPercentage

        If Deg > 0 And Deg > maxv Then
            Result = minV + Math.Abs(maxv - Deg)
        End If
        If Deg < 0 And Deg < minV Then
            Result = maxv - Math.Abs(Deg - minV)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Places a point at radius L for data angle DataPnt.X by reversing GetDegByRefPnt through
    ''' probes. It reads the data angles one pixel right, up, left and down of the origin and picks
    ''' the one closest to the target. The remaining difference becomes image radians through the
    ''' ratio and sign, then the point is rotated from that axis.
    ''' </summary>
    Private Function GetImgPnt(ByVal DataPnt As PointF, ByVal L As Double) As PointF
        'offset 1 pixcel to gather the degree value.

        'x12 (Pixcel) Degree - x3 Degree
        Dim TmpRefImgAbsDegreeDiff As Double
        'RefInput12 (Reference value) Degree - RefInput3 Degree
        Dim TmpRefInputValueDiff As Double
        '-1 <= TmpSign <= 1
        Dim TmpSign As Integer
        'Ex. 180 - 360 = -1, then change the sign.
        Dim TmpRefImgAbsDegreeDiff12 As Double


        Dim TmpInputValue As Double
        Dim TmpInterpolationPercentage As Double
        Dim TmpImgAbsDeg As Double
        Dim TmpRefImgAbsDegree1 As Double
        Dim TmpRefImgAbsDegree2 As Double

        Dim TmpRefImgDegDiff1 As Double
        Dim TmpRefImgDegDiff2 As Double

        Dim TmpD1x As Double
        Dim TmpD1y As Double
        Dim TmpD2x As Double
        Dim TmpD2y As Double
        Dim TmpD3x As Double
        Dim TmpD3y As Double
        Dim TmpD4x As Double
        Dim TmpD4y As Double

        Dim TmpDeg1x As Double
        Dim TmpDeg1y As Double
        Dim TmpDeg2x As Double
        Dim TmpDeg2y As Double
        Dim TmpDeg3x As Double
        Dim TmpDeg3y As Double
        Dim TmpDeg4x As Double
        Dim TmpDeg4y As Double

        Dim TmpDiffX1 As Double
        Dim TmpDiffX2 As Double
        Dim TmpDiffY1 As Double
        Dim TmpDiffY2 As Double
        Dim TmpMinDiff As Double
        Dim TmpRad As Double

        TmpRefImgAbsDegreeDiff = GetSharpInsideAngle(GetAbsDegByImgPnt(mRefPnt1), GetAbsDegByImgPnt(mRefPnt2))
        TmpRefInputValueDiff = GetSharpInsideAngle(mRefInput1.X, mRefInput2.X)
        TmpSign = 1
        If TmpRefImgAbsDegreeDiff * TmpRefInputValueDiff < 0 Then
            TmpSign = -1
        End If
        TmpInterpolationPercentage = Math.Abs(TmpRefInputValueDiff / TmpRefImgAbsDegreeDiff)

        ' 4-point degree value:
        TmpDeg1x = GetDegByRefPnt(New PointF(mRefPnt0.X + 1, mRefPnt0.Y))
        ' Only the direction of each probe matters, so a one-pixel step is enough; in the 12 and 3
        ' o'clock example the probes read 90, 0, -90 and 180.
        TmpDeg1y = GetDegByRefPnt(New PointF(mRefPnt0.X, mRefPnt0.Y - 1))
        TmpDeg2x = GetDegByRefPnt(New PointF(mRefPnt0.X - 1, mRefPnt0.Y))
        TmpDeg2y = GetDegByRefPnt(New PointF(mRefPnt0.X, mRefPnt0.Y + 1))

        'find which input value difference is nearly
        'the input value that the user want to know.
        TmpDiffX1 = Math.Abs(TmpDeg1x - DataPnt.X)
        TmpDiffY1 = Math.Abs(TmpDeg1y - DataPnt.X)
        TmpDiffX2 = Math.Abs(TmpDeg2x - DataPnt.X)
        TmpDiffY2 = Math.Abs(TmpDeg2y - DataPnt.X)

        Dim gp As PointF
        gp = mRefPnt0
        ' When two axes tie for closest (an angle midway between them), the first branch that
        ' matches takes it; each branch turns from its own axis, so either gives the same point.
        If TmpDiffX1 <= TmpDiffY1 And TmpDiffX1 <= TmpDiffX2 And TmpDiffX1 <= TmpDiffY2 Then
            ' Target 60 picks the right-hand axis: TmpRad is 30 degrees, and moving right by L cos
            ' 30 and up by L sin 30 lands at absolute 60.
            TmpRad = TmpSign * (TmpDeg1x - DataPnt.X) / TmpInterpolationPercentage * Math.PI / 180
            'add x value. up right
            gp.X = mRefPnt0.X + L * Math.Cos(TmpRad)
            gp.Y = mRefPnt0.Y - L * Math.Sin(TmpRad)
        ElseIf TmpDiffX2 <= TmpDiffY1 And TmpDiffX2 <= TmpDiffX1 And TmpDiffX2 <= TmpDiffY2 Then
            ' Target -80 picks the left-hand axis: TmpRad is -10 degrees, putting the point 10
            ' degrees above leftward, at absolute 280, which reads back as -80.
            TmpRad = TmpSign * (TmpDeg2x - DataPnt.X) / TmpInterpolationPercentage * Math.PI / 180
            'minus x value. down left
            gp.X = mRefPnt0.X - L * Math.Cos(TmpRad)
            gp.Y = mRefPnt0.Y + L * Math.Sin(TmpRad)
        ElseIf TmpDiffY1 <= TmpDiffX1 And TmpDiffY1 <= TmpDiffX2 And TmpDiffY1 <= TmpDiffY2 Then
            ' Target 20 picks the upward axis: TmpRad is -20 degrees, so X = x0 + L sin 20 and Y =
            ' y0 - L cos 20, 20 degrees clockwise from 12 o'clock.
            TmpRad = TmpSign * (TmpDeg1y - DataPnt.X) / TmpInterpolationPercentage * Math.PI / 180
            'minus y value  down right
            gp.X = mRefPnt0.X - L * Math.Sin(TmpRad)
            gp.Y = mRefPnt0.Y - L * Math.Cos(TmpRad)
        ElseIf TmpDiffY2 <= TmpDiffX1 And TmpDiffY2 <= TmpDiffX2 And TmpDiffY2 <= TmpDiffY1 Then
            ' Target 170 picks the downward axis: TmpRad is 10 degrees, placing the point 10
            ' degrees short of straight down, at absolute 170.
            TmpRad = TmpSign * (TmpDeg2y - DataPnt.X) / TmpInterpolationPercentage * Math.PI / 180
            'plus y value.
            gp.X = mRefPnt0.X + L * Math.Sin(TmpRad)
            gp.Y = mRefPnt0.Y + L * Math.Cos(TmpRad)
        End If

        ' The origin comes back only when no branch matched, which happens when the differences
        ' are NaN.
        GetImgPnt = gp
    End Function
#End Region

End Class
