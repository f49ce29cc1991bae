' A Windows Forms control that draws a CIE chromaticity diagram, as xy or u'v', into a cached
' background bitmap. The bitmap also carries named mark points, polygon areas, and optionally the
' Planckian locus with labelled isotherm ticks. Public mutators change the mark and area slot
' arrays and then call CreateBG, which redraws mBG; Paint copies mBG and draws the dragged line
' and the animated marker on top. Positions pass through two stages: chromaticity to picture pixel
' using the SetDiagram calibration, then picture pixel to control pixel using the paste size and
' shift that CreateBG computes. For this reason SetDiagram must run before CreateBG, and CreateBG
' must run before the mapping functions give control coordinates. Mouse handlers map the pointer
' back to chromaticity and raise events carrying RGB and CCT; a timer steps the animated marker
' through a copied color list.
Imports MathTool
Public Class ctrlColorCalculator

    ''' <summary>
    ''' A mark either wraps a clsColorInfo or holds a raw chromaticity in a stated type. The three
    ''' colour accessors choose their source from mCIEColorPoint.
    ''' </summary>
    Private Class cMarkPoint

        Private mVisiable As Boolean = True
        Private mDeleted As Boolean = False
        ''' <summary>
        ''' Set only by the raw-coordinate constructor. When it is True, ColorInfo is never assigned
        ''' and the stored mCIEPos decides position and colour.
        ''' </summary>
        Private mCIEColorPoint As Boolean = False
        Private mCIEPos As PointF
        Private mCIEType As CIETypes = CIETypes.CIExy

        Public Property Name() As String
        Public Property ColorInfo() As clsColorInfo
        Public Property Visiable() As Boolean
            Get
                Return mVisiable
            End Get
            Set(ByVal value As Boolean)
                mVisiable = value
            End Set
        End Property
        Public Property Deleted() As Boolean
            Get
                Return mDeleted
            End Get
            Set(ByVal value As Boolean)
                mDeleted = value
            End Set
        End Property
        Public Property MarkColor() As Color

        Public Sub New(ByVal Name As String, ByVal ColorInfo As clsColorInfo, ByVal MarkColor As Color)
            Me.Name = Name
            Me.ColorInfo = ColorInfo
            Me.MarkColor = MarkColor
        End Sub

        Public Sub New(ByVal Name As String, ByVal CIEType As CIETypes, ByVal CIEColor As PointF, ByVal MarkColor As Color)
            Me.Name = Name
            mCIEColorPoint = True
            mCIEPos = CIEColor
            mCIEType = CIEType
            Me.MarkColor = MarkColor
        End Sub

        ''' <summary>
        ''' Returns xy. A raw u'v' point is converted here, and CreateBG converts it back to u'v'
        ''' when that diagram is shown.
        ''' </summary>
        Public Function CIEXY() As PointF
            If mCIEColorPoint Then
                Select Case mCIEType
                    Case CIETypes.CIExy
                        Return mCIEPos
                    Case CIETypes.CIEupvp
                        Return clsColorInfo.GetCIExyByCIEupvp(mCIEPos)
                End Select
            End If
            Return ColorInfo.CIExy
        End Function
        ''' <summary>
        ''' Despite the name, this returns u'v' (the GetCIEupvp conversions), not 1960 uv.
        ''' </summary>
        Public Function CIEuv() As PointF
            If mCIEColorPoint Then
                Select Case mCIEType
                    Case CIETypes.CIExy
                        Return clsColorInfo.GetCIEupvpByCIExy(mCIEPos)
                    Case CIETypes.CIEupvp
                        Return mCIEPos
                End Select
            End If
            Return ColorInfo.CIEuv
        End Function
        ''' <summary>
        ''' Raw points get their colour from GetRGBbyCIExy through its ByRef outputs; u'v' points
        ''' are first turned into xy.
        ''' </summary>
        Public Function RGBColor() As Color
            Dim Rv, Gv, Bv As Integer
            If mCIEColorPoint Then
                Dim tCIEXY As PointF
                Select Case mCIEType
                    Case CIETypes.CIExy
                        clsColorInfo.GetRGBbyCIExy(mCIEPos.X, mCIEPos.Y, Rv, Gv, Bv)
                        Return Color.FromArgb(Rv, Gv, Bv)
                    Case CIETypes.CIEupvp
                        tCIEXY = clsColorInfo.GetCIExyByCIEupvp(mCIEPos)
                        clsColorInfo.GetRGBbyCIExy(tCIEXY.X, tCIEXY.Y, Rv, Gv, Bv)
                        Return Color.FromArgb(Rv, Gv, Bv)
                End Select
            End If
            Return ColorInfo.RGBColor
        End Function

    End Class

    ''' <summary>
    ''' An ordered list of vertices. CreateBG joins vertex 0 to the first and last vertices in
    ''' LineColor, and joins the rest in sequence with grey shades.
    ''' </summary>
    Private Class cPolygonArea
        Public Property Name() As String
        ''' <summary>
        ''' Replaces one vertex; Num must be within the current bounds, because the array is not
        ''' resized here.
        ''' </summary>
        Public Sub SetColorInfo(ByVal Num As Integer, ByVal ColorInfo As clsColorInfo)
            Me.mColorInfo(Num) = ColorInfo
        End Sub
        ''' <summary>
        ''' Reallocates to the input's size and copies each element, so the vertex count follows the
        ''' latest call.
        ''' </summary>
        Public Sub SetColorInfo(ByVal ColorInfo() As clsColorInfo)
            ReDim Me.mColorInfo(UBound(ColorInfo))
            For i As Integer = 0 To UBound(ColorInfo)
                Me.mColorInfo(i) = ColorInfo(i)
            Next
        End Sub
        Public Function GetColorInfo(ByVal Num As Integer, ByVal ColorInfo As clsColorInfo) As clsColorInfo
            Return Me.mColorInfo(Num)
        End Function
        ''' <summary>
        ''' Public so CreateBG can read its upper bound directly.
        ''' </summary>
        Public mColorInfo() As clsColorInfo
        Public Property Visiable() As Boolean = True
        Public Property Deleted() As Boolean = False
        Public Property LineColor() As Color

        Public Function CIEXY(ByVal Num As Integer) As PointF
            Return Me.mColorInfo(Num).CIExy
        End Function

        Public Function CIEuv(ByVal Num As Integer) As PointF
            Return Me.mColorInfo(Num).CIEuv
        End Function

        Public Function RGBColor(ByVal Num As Integer) As Color
            Return Me.mColorInfo(Num).RGBColor
        End Function

        Public Sub New(ByVal Name As String, ByVal ColorInfo() As clsColorInfo, ByVal LineColor As Color)
            Me.Name = Name
            ReDim Me.mColorInfo(UBound(ColorInfo))
            For i As Integer = 0 To UBound(ColorInfo)
                Me.mColorInfo(i) = ColorInfo(i)
            Next
            Me.LineColor = LineColor
        End Sub


    End Class

    Public Enum CIETypes
        CIExy
        CIEupvp
    End Enum

    ''' <summary>
    ''' Raised on every mouse move. The CIExy argument holds coordinates of the current diagram,
    ''' which are u'v' when CIEType is CIEupvp; RGB and CCT are always computed from xy.
    ''' </summary>
    Public Event UpdateColorInfo(ByVal PICPos As Point, ByVal CIExy As PointF, ByVal RGB As Color, ByVal CCT As Double)
    ''' <summary>
    ''' Raised on click, with the same coordinate convention as UpdateColorInfo.
    ''' </summary>
    Public Event ColorSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal CIEPos As System.Drawing.PointF, ByVal RGB As System.Drawing.Color, ByVal CCT As Double)

    Private mMarkRadius As Integer
    ''' <summary>
    ''' Counts slots ever allocated, not live marks: deleted slots stay in mMarkPnt and GetID hands
    ''' them out again.
    ''' </summary>
    Private mMarkPntNum As Integer
    Private mMarkPnt() As cMarkPoint

    ''' <summary>
    ''' Rainbow ends are stored in the coordinates of the diagram that was shown when they were set.
    ''' </summary>
    Private mRainbowSPos As PointF
    Private mRainbowEPos As PointF
    Private mDragingLine As Boolean 'It used to record the status of mouse dragging rainbow line.
    ''' <summary>
    ''' Becomes True on the first left press and is never reset here.
    ''' </summary>
    Private mLineExistence As Boolean

    Private mShowPlanckianLocus As Boolean

    ''' <summary>
    ''' Counts allocated polygon slots under the same reuse scheme as mMarkPntNum.
    ''' </summary>
    Private mPolygonAreaCount As Integer = 0
    Private mPolygonArea() As cPolygonArea

    Private mCIEType As CIETypes
    Private mCIEPic As Bitmap

    Public mFont As Font
    Private mBG As Bitmap
    ''' <summary>
    ''' Where the scaled diagram picture sits in the control, and its drawn size. Both are set by
    ''' CreateBG and used by both coordinate mappings.
    ''' </summary>
    Private mPasteShift As Point
    Private mPasteSize As Point
    ''' <summary>
    ''' Pixel, inside the unscaled picture, of chromaticity (0, 0). mCIESize pixels span mCIEMaxX
    ''' and mCIEMaxY.
    ''' </summary>
    Private mOrigin As Point
    Private mCIEMaxX As Double 'Max Value of CIEX which is reserved 
    Private mCIEMaxY As Double 'Max Value of CIEY which is reserved
    Private mCIESize As Point  'Region of CIE diagram
    Private mCIEPicWidth, mCIEPicHeight As Integer
    ''' <summary>
    ''' Switches between the xy and the u'v' diagram, with its picture and calibration.
    ''' </summary>
    Public Property CIEType() As CIETypes
        Get
            Return mCIEType
        End Get
        Set(ByVal value As CIETypes)
            ' Marks and polygons are re-plotted correctly because they hold xy. The stored rainbow
            ' ends are not converted, so they keep their numbers in the new diagram.
            mCIEType = value
            SetDiagram()
            CreateBG()
        End Set
    End Property

    Public Property ShowPlanckianLocus() As Boolean
        Get
            Return mShowPlanckianLocus
        End Get
        Set(ByVal value As Boolean)
            mShowPlanckianLocus = value
            CreateBG()
        End Set
    End Property

    Private mAnimationSpeed As Integer
    Private mAnimationCnt As Integer
    Private mShowAnimation As Boolean
    Private mAnimatedColor() As clsColorInfo
    ''' <summary>
    ''' Clamped to 1 through 10 ticks per second. For example, 5 gives a 200 ms interval; a value of
    ''' 0 is stored as 1.
    ''' </summary>
    Public Property AnimationSpeed() As Integer
        Get
            Return mAnimationSpeed
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then
                mAnimationSpeed = 1
            ElseIf value > 10 Then
                mAnimationSpeed = 10
            Else
                mAnimationSpeed = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter clones every element, so later changes to the caller's objects do not move the
    ''' marker. Nothing is ignored and the previous list is kept.
    ''' </summary>
    Public Property AnimatedColor() As clsColorInfo()
        Get
            Return mAnimatedColor
        End Get
        Set(ByVal value() As clsColorInfo)
            If value Is Nothing Then Exit Property
            ReDim mAnimatedColor(UBound(value))
            For i As Integer = 0 To UBound(mAnimatedColor)
                mAnimatedColor(i) = value(i).Clone
            Next
        End Set
    End Property
    Public Property ShowAnimatedColor() As Boolean
        Get
            Return mShowAnimation
        End Get
        Set(ByVal value As Boolean)
            mShowAnimation = value
            ' The interval is set only when the animation is switched on, so a new speed takes
            ' effect at the next enable. For example, 1000 / 3 is about 333.3 and is stored as
            ' 333. AnimatedColor must already be set, because Tick and Paint index it.
            If value Then Timer1.Interval = 1000 / mAnimationSpeed
            Timer1.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' The radius also sets the label offset in PrintTagString and the size of the animated marker.
    ''' </summary>
    Public Property MarkRadius() As Integer
        Get
            Return mMarkRadius
        End Get
        Set(ByVal value As Integer)
            mMarkRadius = value
            CreateBG()
        End Set
    End Property

    Public ReadOnly Property LineExistence() As Boolean
        Get
            Return mLineExistence
        End Get
    End Property

    ''' <summary>
    ''' Duplicate names are allowed; lookups by name find only the live mark with the lowest index.
    ''' </summary>
    Public Sub AddMarkPoint(ByVal Name As String, ByVal ColorInfo As clsColorInfo, ByVal MarkColor As Color)
        Dim ID As Integer = GetID()
        Me.mMarkPnt(ID) = New cMarkPoint(Name, ColorInfo, MarkColor)
        CreateBG()
    End Sub

    Public Sub AddMarkPoint(ByVal Name As String, ByVal CIEType As CIETypes, ByVal CIEColor As PointF, ByVal MarkColor As Color)
        Dim ID As Integer = GetID()
        Me.mMarkPnt(ID) = New cMarkPoint(Name, CIEType, CIEColor, MarkColor)
        CreateBG()
    End Sub

    ''' <summary>
    ''' Returns a slot for a new mark. On the first call the array is created and then grown to one
    ''' element (index 0). Later calls reuse the lowest Deleted slot; for example, with slots 0..2
    ''' and slot 1 deleted, 1 is returned and the array is not grown. Otherwise the array grows by
    ''' one and the new last index is returned.
    ''' </summary>
    Private Function GetID() As Integer
        If Me.mMarkPntNum = 0 Then
            ReDim Me.mMarkPnt(0)
        Else
            For i As Integer = 0 To Me.mMarkPnt.Length - 1
                If Me.mMarkPnt(i).Deleted Then Return i
            Next
        End If
        ReDim Preserve Me.mMarkPnt(Me.mMarkPntNum)
        Me.mMarkPntNum += 1
        Return Me.mMarkPnt.Length - 1
    End Function

    ''' <summary>
    ''' Matching ignores case. If Name contains "*" at position pos, only the first pos - 1
    ''' characters are compared, so "Lamp*" matches "lamp 2" and any text after the star is ignored.
    ''' Deleted slots never match, and -1 means no match.
    ''' </summary>
    Private Function GetID(ByVal Name As String) As Integer
        If Me.mMarkPntNum = 0 Then Return -1
        Dim pos As Integer = InStr(Name, "*")
        Dim i As Integer
        If pos > 0 Then
            For i = 0 To Me.mMarkPnt.Length - 1
                If Not Me.mMarkPnt(i).Deleted And LCase(Mid(Me.mMarkPnt(i).Name, 1, pos - 1)) = LCase(Mid(Name, 1, pos - 1)) Then Return i
            Next
            Return -1
        Else
            For i = 0 To Me.mMarkPnt.Length - 1
                If Not Me.mMarkPnt(i).Deleted And LCase(Me.mMarkPnt(i).Name) = LCase(Name) Then Return i
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Invalid or deleted IDs are ignored silently. For a mark created from a raw CIE point, the
    ''' stored coordinate still decides its position and colour after this call.
    ''' </summary>
    Public Sub UpdateMarkPoint(ByVal ID As Integer, ByVal ColorInfo As clsColorInfo)
        If ID < 0 Then Exit Sub
        If ID > Me.mMarkPnt.Length - 1 Then Exit Sub
        If Me.mMarkPnt(ID).Deleted Then Exit Sub
        Me.mMarkPnt(ID).ColorInfo = ColorInfo
        CreateBG()
    End Sub

    Public Sub UpdateMarkPoint(ByVal Name As String, ByVal ColorInfo As clsColorInfo)
        Dim tID As Integer = GetID(Name)
        If tID < 0 Then Exit Sub
        UpdateMarkPoint(tID, ColorInfo)
        CreateBG()
    End Sub

    Public Sub SetVisibility(ByVal ID As Integer, ByVal Visibility As Boolean)
        If ID < 0 Then Exit Sub
        If ID > Me.mMarkPnt.Length - 1 Then Exit Sub
        If Me.mMarkPnt(ID).Deleted Then Exit Sub
        Me.mMarkPnt(ID).Visiable = Visibility
        CreateBG()
    End Sub

    Public Sub SetVisibility(ByVal Name As String, ByVal Visibility As Boolean)
        Dim tID As Integer = GetID(Name)
        If tID < 0 Then Exit Sub
        SetVisibility(tID, Visibility)
    End Sub

    ''' <summary>
    ''' A soft delete: the slot stays in place, so the IDs of other marks do not change, and the
    ''' next AddMarkPoint may reuse this slot.
    ''' </summary>
    Public Sub DeleteMarkPoint(ByVal ID As Integer)
        If ID < 0 Then Exit Sub
        If ID > Me.mMarkPnt.Length - 1 Then Exit Sub
        If Me.mMarkPnt(ID).Deleted Then Exit Sub
        Me.mMarkPnt(ID).Deleted = True
        CreateBG()
    End Sub

    Public Sub DeleteMarkPoint(ByVal Name As String)
        Dim tID As Integer = GetID(Name)
        If tID < 0 Then Exit Sub
        DeleteMarkPoint(tID)
    End Sub

    ''' <summary>
    ''' Returns Num colours sampled evenly along the straight xy segment, with both ends included.
    ''' For example, with Num = 3 the step is Dist / 2: index 0 is the start, index 1 the midpoint,
    ''' and index 2 is taken from eCIExyPos itself. Num = 1 returns only the end colour.
    ''' </summary>
    Public Function GetColors(ByVal sCIExyPos As PointF, ByVal eCIExyPos As PointF, ByVal Num As Integer) As Color()
        Dim Dist As Double = Math.Sqrt((eCIExyPos.X - sCIExyPos.X) ^ 2 + (eCIExyPos.Y - sCIExyPos.Y) ^ 2)
        Dim DincX As Double
        DincX = Dist / (Num - 1)
        Dim Dir As New PointF((eCIExyPos.X - sCIExyPos.X) / Dist, (eCIExyPos.Y - sCIExyPos.Y) / Dist)
        Dim RGBs(Num - 1) As Color
        Dim R, G, B, i As Integer
        ' Ends that coincide give a single colour whatever Num is, because the direction cannot be
        ' normalised.
        If Dist < 1.0E-10 Then
            ReDim RGBs(0)
            clsColorInfo.GetRGBbyCIExy(sCIExyPos.X, sCIExyPos.Y, R, G, B)
            RGBs(0) = Color.FromArgb(R, G, B)
            Return RGBs
        End If
        For i = 1 To Num - 1
            clsColorInfo.GetRGBbyCIExy(sCIExyPos.X + (i - 1) * DincX * Dir.X, sCIExyPos.Y + (i - 1) * DincX * Dir.Y, R, G, B)
            RGBs(i - 1) = Color.FromArgb(R, G, B)
        Next
        clsColorInfo.GetRGBbyCIExy(eCIExyPos.X, eCIExyPos.Y, R, G, B)
        RGBs(Num - 1) = Color.FromArgb(R, G, B)
        Return RGBs
    End Function

    Public Function GetRainbow(ByVal Num As Integer) As Color()
        Try

            ' Any exception is reported as Nothing, so callers must check for Nothing before using
            ' the array. The line's ends are stored in the diagram's type, so u'v' ends are
            ' converted to xy first.
            If mCIEType = CIETypes.CIEupvp Then Return GetColors(clsColorInfo.GetCIExyByCIEupvp(Me.mRainbowSPos), clsColorInfo.GetCIExyByCIEupvp(Me.mRainbowEPos), Num)
            Return GetColors(Me.mRainbowSPos, Me.mRainbowEPos, Num)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' MarkColor becomes the area's line colour. At least two vertices are needed, because CreateBG
    ''' reads PntF(1).
    ''' </summary>
    Public Sub AddPolygonArea(ByVal Name As String, ByVal ColorInfo() As clsColorInfo, ByVal MarkColor As Color)
        Dim ID As Integer = GetTriangleID()
        Me.mPolygonArea(ID) = New cPolygonArea(Name, ColorInfo, MarkColor)
        CreateBG()
    End Sub

    ''' <summary>
    ''' Uses the same slot allocation and reuse as GetID, but for polygon areas.
    ''' </summary>
    Private Function GetTriangleID() As Integer
        If Me.mPolygonAreaCount = 0 Then
            ReDim Me.mPolygonArea(0)
        Else
            For i As Integer = 0 To Me.mPolygonArea.Length - 1
                If Me.mPolygonArea(i).Deleted Then Return i
            Next
        End If
        ReDim Preserve Me.mPolygonArea(Me.mPolygonAreaCount)
        Me.mPolygonAreaCount += 1
        Return Me.mPolygonArea.Length - 1
    End Function

    ''' <summary>
    ''' Uses the same case-insensitive, star-prefix matching as GetID(Name).
    ''' </summary>
    Private Function GetPolygonID(ByVal Name As String) As Integer
        If Me.mPolygonAreaCount = 0 Then Return -1
        Dim pos As Integer = InStr(Name, "*")
        Dim i As Integer
        If pos > 0 Then
            For i = 0 To Me.mPolygonArea.Length - 1
                If Not Me.mPolygonArea(i).Deleted And LCase(Mid(Me.mPolygonArea(i).Name, 1, pos - 1)) = LCase(Mid(Name, 1, pos - 1)) Then Return i
            Next
            Return -1
        Else
            For i = 0 To Me.mPolygonArea.Length - 1
                If Not Me.mPolygonArea(i).Deleted And LCase(Me.mPolygonArea(i).Name) = LCase(Name) Then Return i
            Next
        End If
        Return -1
    End Function

    Public Sub UpdatePolygonArea(ByVal ID As Integer, ByVal ColorInfo() As clsColorInfo)
        If ID < 0 Then Exit Sub
        If ID > Me.mPolygonArea.Length - 1 Then Exit Sub
        If Me.mPolygonArea(ID).Deleted Then Exit Sub
        Me.mPolygonArea(ID).SetColorInfo(ColorInfo)
        CreateBG()
    End Sub

    Public Sub UpdatePolygonArea(ByVal Name As String, ByVal ColorInfo() As clsColorInfo)
        Dim tID As Integer = GetPolygonID(Name)
        If tID < 0 Then Exit Sub
        UpdatePolygonArea(tID, ColorInfo)
        CreateBG()
    End Sub

    Public Sub SetPolygonVisibility(ByVal ID As Integer, ByVal Visibility As Boolean)
        If ID < 0 Then Exit Sub
        If ID > Me.mPolygonArea.Length - 1 Then Exit Sub
        If Me.mPolygonArea(ID).Deleted Then Exit Sub
        Me.mPolygonArea(ID).Visiable = Visibility
        CreateBG()
    End Sub

    Public Sub SetPolygonVisibility(ByVal Name As String, ByVal Visibility As Boolean)
        Dim tID As Integer = GetPolygonID(Name)
        If tID < 0 Then Exit Sub
        SetPolygonVisibility(tID, Visibility)
    End Sub

    Public Sub DeletePolygonArea(ByVal ID As Integer)
        If ID < 0 Then Exit Sub
        If ID > Me.mPolygonArea.Length - 1 Then Exit Sub
        If Me.mPolygonArea(ID).Deleted Then Exit Sub
        Me.mPolygonArea(ID).Deleted = True
        CreateBG()
    End Sub

    Public Sub DeletePolygonArea(ByVal Name As String)
        Dim tID As Integer = GetPolygonID(Name)
        If tID < 0 Then Exit Sub
        DeletePolygonArea(tID)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole background in layers: the diagram picture, the locus, the marks, then the
    ''' polygons.
    ''' </summary>
    Private Sub CreateBG()
        '(1) Claculate size of CIE picture in the form
        mBG = New Bitmap(Me.Width, Me.Height)
        Dim rPic As Single = CSng(mCIEPic.Width / mCIEPic.Height)
        Dim rForm As Single = CSng(mBG.Width / mBG.Height)
        Dim PicWidth, PicHeight As Integer
        ' The picture is fitted to the control with its aspect ratio kept and centred. For
        ' example, a 600x400 control with the 500x500 picture gives rForm 1.5 > 1, so the drawn
        ' size is 400x400 and the shift is (100, 0).
        If rForm > rPic Then
            PicHeight = mBG.Height
            PicWidth = CInt(PicHeight * rPic)
        Else
            PicWidth = mBG.Width
            PicHeight = CInt(PicWidth / rPic)
        End If
        mPasteSize.X = PicWidth
        mPasteSize.Y = PicHeight
        mPasteShift.X = CInt((mBG.Width - PicWidth) / 2)
        mPasteShift.Y = CInt((mBG.Height - PicHeight) / 2)
        '(2) Draw picture on the form's BG
        Dim g As Graphics = Graphics.FromImage(mBG)

        g.DrawImage(mCIEPic, mPasteShift.X, mPasteShift.Y, PicWidth, PicHeight)

        '(3) Draw plankian locus on the BG
        If mShowPlanckianLocus Then
            Dim CCTs() As Double = {2500, 3300, 5000, 7500, 10000}
            Dim Pnts(100) As Point
            ' 101 samples from 1667 K to 25000 K in steps of about 233.3 K, matching the range
            ' GetPlanckianlocus covers.
            Dim Interval As Double = (25000 - 1667) / 100
            Dim Tem As Double
            For i As Integer = 1 To 101
                Tem = 1667 + (i - 1) * Interval
                If Me.mCIEType = CIETypes.CIExy Then
                    ' GetPICPosFromCIExy expects coordinates of the current diagram, so in u'v'
                    ' mode each xy point is converted first.
                    Pnts(i - 1) = GetPICPosFromCIExy(GetPlanckianlocus(Tem))
                Else
                    Pnts(i - 1) = GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(GetPlanckianlocus(Tem)))
                End If
            Next
            g.DrawLines(Pens.Gray, Pnts)
            Dim CiePointF, CiePointK As PointF
            Dim ipf As Font = New Font("arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
            Dim TextSize As SizeF
            For i As Integer = 0 To UBound(CCTs)
                ' Each tick is 0.02 long in 1960 uv. Its label is centred above P1, the end on the
                ' upper side of the locus.
                GetIsoThermCIExy(CCTs(i), 0.02, CiePointF, CiePointK)
                If Me.mCIEType = CIETypes.CIExy Then
                    g.DrawLine(Pens.Gray, GetPICPosFromCIExy(CiePointF), GetPICPosFromCIExy(CiePointK))
                Else
                    g.DrawLine(Pens.Gray, GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(CiePointF)), GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(CiePointK)))
                End If
                Dim tPnt As Point
                If Me.mCIEType = CIETypes.CIExy Then
                    tPnt = GetPICPosFromCIExy(CiePointF)
                Else
                    tPnt = GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(CiePointF))
                End If
                TextSize = g.MeasureString(Format(CCTs(i), "0k"), ipf)
                g.DrawString(Format(CCTs(i), "0K"), ipf, Brushes.Gray, tPnt.X - (TextSize.Width / 2), tPnt.Y - TextSize.Height)
            Next
        End If

        '(4) Draw mark points on the BG
        If Me.mMarkPntNum > 0 Then
            Dim pen As Pen
            Dim Pnt As Point
            Dim id As Integer
            ' Each live, visible mark is drawn as a circle of radius mMarkRadius with a 2 px pen,
            ' and its name is placed beside it.
            For id = 0 To Me.mMarkPnt.Length - 1
                If Not Me.mMarkPnt(id).Deleted AndAlso Me.mMarkPnt(id).Visiable Then
                    pen = New Pen(Me.mMarkPnt(id).MarkColor, 2)
                    If Me.mCIEType = CIETypes.CIExy Then
                        Pnt = GetPICPosFromCIExy(Me.mMarkPnt(id).CIEXY)
                    Else
                        Pnt = GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(Me.mMarkPnt(id).CIEXY))
                    End If
                    g.DrawEllipse(pen, Pnt.X - Me.mMarkRadius, Pnt.Y - Me.mMarkRadius, 2 * Me.mMarkRadius, 2 * Me.mMarkRadius)
                    PrintTagString(g, Me.mMarkPnt(id).Name, Pnt)
                End If
            Next
        End If

        '(5) Draw triangles on the BG
        If mPolygonAreaCount > 0 Then
            Dim LinePen As Pen
            Dim PntF() As PointF
            Dim i, id, tColor As Integer

            For id = 0 To Me.mPolygonArea.Length - 1
                If Not Me.mPolygonArea(id).Deleted AndAlso Me.mPolygonArea(id).Visiable Then
                    LinePen = New Pen(Me.mPolygonArea(id).LineColor, 2)
                    ReDim PntF(UBound(Me.mPolygonArea(id).mColorInfo))
                    For i = 0 To UBound(Me.mPolygonArea(id).mColorInfo)
                        If Me.mCIEType = CIETypes.CIExy Then
                            PntF(i) = GetPICPosFromCIExy(Me.mPolygonArea(id).CIEXY(i))
                        Else
                            PntF(i) = GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(Me.mPolygonArea(id).CIEXY(i)))
                        End If
                    Next

                    ' Vertex 0 is joined to vertex 1 and to the last vertex in LineColor, which
                    ' closes the outline.
                    g.DrawLine(LinePen, PntF(0), PntF(1))
                    g.DrawLine(LinePen, PntF(0), PntF(UBound(Me.mPolygonArea(id).mColorInfo)))
                    Dim Area__Color As New Pen(Me.mPolygonArea(id).LineColor, 2)
                    ' The remaining consecutive edges darken toward black. For 4 vertices the
                    ' divisor is 2, so edge 1-2 gets 255 - CInt(127.5) = 127 and edge 2-3 gets 0.
                    ' A triangle has only edge 1-2, which is black.
                    For i = 1 To UBound(Me.mPolygonArea(id).mColorInfo) - 1
                        tColor = 255 - CInt(i / (PntF.Length - 2) * 255)
                        Area__Color.Color = Color.FromArgb(tColor, tColor, tColor)
                        g.DrawLine(Area__Color, PntF(i), PntF(i + 1))
                    Next
                End If
            Next
        End If

        '(8) Close
        g.Dispose()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Piecewise cubic approximation of the Planckian locus in xy: x is a cubic in 1000/T, and y is
    ''' a cubic in x with branches split at 2222 K and 4000 K. For example, T = 4000 gives x ≈
    ''' -0.04728 + 0.13169 + 0.05566 + 0.24039 ≈ 0.3805. Outside 1667 K to 25000 K both values stay
    ''' 0, so (0, 0) is returned.
    ''' </summary>
    Public Function GetPlanckianlocus(ByVal Tem As Double) As PointF
        Dim CIEx As Double
        If Tem >= 1667 AndAlso Tem < 4000 Then
            CIEx = -0.2661239 * (10 ^ 9 / Tem ^ 3) - 0.234358 * (10 ^ 6 / Tem ^ 2) + 0.8776956 * (1000 / Tem) + 0.17991
        ElseIf Tem >= 4000 AndAlso Tem <= 25000 Then
            CIEx = -3.0258469 * (10 ^ 9 / Tem ^ 3) + 2.1070379 * (10 ^ 6 / Tem ^ 2) + 0.2226347 * (1000 / Tem) + 0.24039
        End If
        Dim CIEy As Double
        If Tem >= 1667 AndAlso Tem < 2222 Then
            CIEy = -1.1063814 * CIEx ^ 3 - 1.3481102 * CIEx ^ 2 + 2.18555832 * CIEx - 0.20219683
        ElseIf Tem >= 2222 AndAlso Tem < 4000 Then
            CIEy = -0.9549476 * CIEx ^ 3 - 1.37418593 * CIEx ^ 2 + 2.09137015 * CIEx - 0.16748867
        ElseIf Tem >= 4000 AndAlso Tem <= 25000 Then
            CIEy = 3.081758 * CIEx ^ 3 - 5.8733867 * CIEx ^ 2 + 3.75112997 * CIEx - 0.370001483
        End If
        Return New PointF(CIEx, CIEy)
    End Function

    ''' <summary>
    ''' Inverse of GetPICPosFromCIExy, giving coordinates of the current diagram. It removes the
    ''' paste shift, scales to picture pixels, subtracts the origin and flips y. For example, in a
    ''' 600x400 control, (300, 200) becomes (200, 200), then (250, 250), then (200, -200), and
    ''' finally (0.45, 0.45) in xy. Intermediate values are stored as Integer, so results land on
    ''' pixel steps.
    ''' </summary>
    Public Function GetCIExyFromPICPos(ByVal pos As Point) As PointF
        Dim CIEPos As PointF
        Dim tx As Integer = pos.X - mPasteShift.X
        Dim ty As Integer = pos.Y - mPasteShift.Y
        tx = tx * mCIEPicWidth / mPasteSize.X
        ty = ty * mCIEPicHeight / mPasteSize.Y
        tx -= mOrigin.X
        ty -= mOrigin.Y
        CIEPos.X = tx * mCIEMaxX / mCIESize.X
        CIEPos.Y = -ty * mCIEMaxY / mCIESize.Y
        Return CIEPos
    End Function

    ''' <summary>
    ''' Picture calibration first, then the paste scale and shift from CreateBG. Any exception, for
    ''' example when converting a non-finite value, leaves the default (0, 0).
    ''' </summary>
    Public Function GetPICPosFromCIExy(ByVal CIExy As PointF) As Point
        Dim CIExy2PICPos As Point
        Try
            Dim tx, ty As Integer
            tx = CInt(CIExy.X / mCIEMaxX * mCIESize.X + mOrigin.X)
            ty = CInt(-(CIExy.Y / mCIEMaxY) * mCIESize.Y + mOrigin.Y)
            tx = CInt(tx * mPasteSize.X / mCIEPicWidth + mPasteShift.X)
            ty = CInt(ty * mPasteSize.Y / mCIEPicHeight + mPasteShift.Y)
            CIExy2PICPos = New Point(tx, ty)
        Catch ex As Exception
        End Try
        Return CIExy2PICPos
    End Function

    ''' <summary>
    ''' Labels in the left half of the control go to the right of the point, and labels in the right
    ''' half go to its left. Both sit 1.5 radii from the point and are centred vertically on it.
    ''' </summary>
    Private Sub PrintTagString(ByVal g As Graphics, ByVal TagString As String, ByVal RefLoc As Point)
        Dim PicPos As Point
        Dim TextSize As SizeF = g.MeasureString(TagString, Me.mFont)
        If RefLoc.X < (Me.Width / 2) Then
            PicPos.X = RefLoc.X + mMarkRadius * 1.5
            PicPos.Y = RefLoc.Y - TextSize.Height / 2
            g.DrawString(TagString, Me.mFont, System.Drawing.Brushes.Black, PicPos.X, PicPos.Y)
        Else
            PicPos.X = RefLoc.X - mMarkRadius * 1.5 - TextSize.Width
            PicPos.Y = RefLoc.Y - TextSize.Height / 2
            g.DrawString(TagString, Me.mFont, System.Drawing.Brushes.Black, PicPos.X, PicPos.Y)
        End If
    End Sub

    ''' <summary>
    ''' The clicked position is reported in diagram coordinates, while RGB and CCT are derived from
    ''' xy, converted first in u'v' mode.
    ''' </summary>
    Private Sub ctrlColorCalculator_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim CII As PointF = GetCIExyFromPICPos(e.Location)
        Dim B, G, R As Integer
        Dim RGB As Color
        Dim CII2 As PointF
        If mCIEType = CIETypes.CIExy Then
            clsColorInfo.GetRGBbyCIExy(CII.X, CII.Y, R, G, B)
        Else
            CII2 = clsColorInfo.GetCIExyByCIEupvp(CII)
            clsColorInfo.GetRGBbyCIExy(CII2.X, CII2.Y, R, G, B)
        End If
        RGB = Color.FromArgb(R, G, B)
        Dim CCT As Double
        If mCIEType = CIETypes.CIExy Then
            CCT = clsColorInfo.GetCCTbyCIExy(CII.X, CII.Y)
        Else
            CII2 = clsColorInfo.GetCIExyByCIEupvp(CII)
            CCT = clsColorInfo.GetCCTbyCIExy(CII2.X, CII2.Y)
        End If
        RaiseEvent ColorSelected(Me, e, CII, RGB, CCT)
    End Sub

    Private Sub ctrlColorCalculator_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' A left drag draws the rainbow line; both ends start at the pointer.
        If e.Button <> MouseButtons.Left Then Exit Sub
        mRainbowSPos = GetCIExyFromPICPos(e.Location)
        mRainbowEPos = mRainbowSPos
        mDragingLine = True
        ' From now on Paint may draw the line, once it is longer than 2 pixels.
        mLineExistence = True
    End Sub

    ''' <summary>
    ''' The event is raised whether or not a drag is in progress. During a drag the line's end
    ''' follows the pointer and the control is repainted.
    ''' </summary>
    Private Sub ctrlColorCalculator_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim CII As PointF = GetCIExyFromPICPos(e.Location)
        Dim CII2 As PointF
        Dim B, G, R As Integer
        If mCIEType = CIETypes.CIExy Then
            clsColorInfo.GetRGBbyCIExy(CII.X, CII.Y, R, G, B)
        Else
            CII2 = clsColorInfo.GetCIExyByCIEupvp(CII)
            clsColorInfo.GetRGBbyCIExy(CII2.X, CII2.Y, R, G, B)
        End If
        Dim RGB As Color = Color.FromArgb(R, G, B)
        Dim CCT As Double
        If mCIEType = CIETypes.CIExy Then
            CCT = clsColorInfo.GetCCTbyCIExy(CII.X, CII.Y)
        Else
            CII2 = clsColorInfo.GetCIExyByCIEupvp(CII)
            CCT = clsColorInfo.GetCCTbyCIExy(CII2.X, CII2.Y)
        End If
        RaiseEvent UpdateColorInfo(e.Location, CII, RGB, CCT)
        If mDragingLine Then
            mRainbowEPos = CII
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Releasing the button only stops tracking; the line stays and GetRainbow still samples it.
    ''' </summary>
    Private Sub ctrlColorCalculator_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If mDragingLine = False Then Exit Sub
        mDragingLine = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The cached background is copied first, so the line and the animated marker are redrawn on
    ''' every repaint without rebuilding mBG.
    ''' </summary>
    Private Sub ctrlColorCalculator_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If mBG Is Nothing Then Exit Sub
        e.Graphics.DrawImage(Me.mBG, New Point(0, 0))

        Dim PPnt, CPnt As Point
        CPnt = GetPICPosFromCIExy(mRainbowSPos)
        PPnt = GetPICPosFromCIExy(mRainbowEPos)
        Dim RainbowLine As Pen = New Pen(Color.Black)
        If Math.Sqrt((PPnt.X - CPnt.X) ^ 2 + (PPnt.Y - CPnt.Y) ^ 2) > 2 And mLineExistence Then e.Graphics.DrawLine(RainbowLine, CPnt, PPnt)
        If Me.mShowAnimation Then
            ' The marker's grey runs from 255 at index 0 to 0 at the last index. Its label shows 1
            ' - index / (count - 1); for example, with 5 colours, index 1 shows 75.0%.
            Dim c As Integer = (Me.mAnimatedColor.Length - 1 - mAnimationCnt) * 255 / (Me.mAnimatedColor.Length - 1)
            Dim cc As Color = Color.FromArgb(c, c, c)
            RainbowLine = New Pen(cc, 2)
            Dim Pnt As Point = GetPICPosFromCIExy(Me.mAnimatedColor(mAnimationCnt).CIExy)
            If Me.mCIEType = CIETypes.CIEupvp Then Pnt = GetPICPosFromCIExy(clsColorInfo.GetCIEupvpByCIExy(Me.mAnimatedColor(mAnimationCnt).CIExy))
            e.Graphics.DrawEllipse(RainbowLine, Pnt.X - Me.mMarkRadius, Pnt.Y - Me.mMarkRadius, 2 * Me.mMarkRadius, 2 * Me.mMarkRadius)
            PrintTagString(e.Graphics, Format(1 - mAnimationCnt / (Me.mAnimatedColor.Length - 1), "0.0%"), Pnt)
        End If

    End Sub

    Private Sub ctrlColorCalculator_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        CreateBG()
    End Sub

    ''' <summary>
    ''' The control repaints with the current index and then advances it, wrapping to 0 after the
    ''' last colour.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Refresh()
        mAnimationCnt = (mAnimationCnt + 1) Mod mAnimatedColor.Length
    End Sub

    Private Sub ctrlColorCalculator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Public Sub New()
        mFont = New Font("Arial", 8.25!, FontStyle.Regular, GraphicsUnit.Point)
        mMarkRadius = 4
        mAnimationSpeed = 5
        ' SetDiagram must run before InitializeComponent and CreateBG. Setting the size can raise
        ' SizeChanged, whose handler calls CreateBG, and CreateBG reads mCIEPic.
        SetDiagram()
        InitializeComponent()
        CreateBG()
    End Sub

    ''' <summary>
    ''' The diagram picture and its pixel calibration for the current CIEType. The picture is a blank
    ''' placeholder (the diagram art is not in the repository): 500 x 500 pixels with chromaticity
    ''' (0, 0) at pixel (50, 450) and 400 pixels for 0.9 (xy) or 0.7 (u'v').
    ''' </summary>
    Private Sub SetDiagram()
        mCIEPic = New Bitmap(500, 500)
        Dim g As Graphics = Graphics.FromImage(mCIEPic)
        g.Clear(Color.White)
        g.Dispose()
        mCIEPicWidth = mCIEPic.Width
        mCIEPicHeight = mCIEPic.Height
        ' These are picture pixels; CreateBG and the mapping functions scale them to control
        ' pixels.
        mOrigin = New Point(50, 450)
        mCIESize = New Point(400, 400)
        If mCIEType = CIETypes.CIExy Then
            mCIEMaxX = 0.9 : mCIEMaxY = 0.9
        Else
            mCIEMaxX = 0.7 : mCIEMaxY = 0.7
        End If
    End Sub

    ''' <summary>
    ''' The two ends, in xy, of an isotherm tick of Length (CIE 1960 uv units) through the Planckian
    ''' point at CCT: the isotherm is normal to the locus in uv. P1 is the end above the locus.
    ''' </summary>
    Private Sub GetIsoThermCIExy(ByVal CCT As Double, ByVal Length As Double, ByRef P1 As PointF, ByRef P2 As PointF)
        Dim c As PointF = clsColorInfo.GetCIEuvByCIExy(GetPlanckianlocus(CCT))
        ' The tangent is estimated by a central difference between 0.99 and 1.01 times the CCT,
        ' both mapped to 1960 uv.
        Dim a As PointF = clsColorInfo.GetCIEuvByCIExy(GetPlanckianlocus(CCT * 0.99))
        Dim b As PointF = clsColorInfo.GetCIEuvByCIExy(GetPlanckianlocus(CCT * 1.01))
        Dim tx As Double = b.X - a.X, ty As Double = b.Y - a.Y
        Dim l As Double = Math.Sqrt(tx * tx + ty * ty)
        ' Rotating the tangent by 90° gives the normal, scaled to half the tick length on each
        ' side of the locus point.
        Dim nx As Double = -ty / l * Length / 2, ny As Double = tx / l * Length / 2
        ' The sign is fixed so that P1 is the end with the larger v.
        If ny < 0 Then nx = -nx : ny = -ny
        P1 = clsColorInfo.GetCIExyByCIEuv(New PointF(c.X + nx, c.Y + ny))
        P2 = clsColorInfo.GetCIExyByCIEuv(New PointF(c.X - nx, c.Y - ny))
    End Sub

End Class
