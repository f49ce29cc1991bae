' Builds triangle geometry for a 3D arrow, made of a polygonal shaft with a flat end cap and a
' cone tip with its own base disk, and turns polar profile samples into Cartesian points. The
' clsArrowPlotEngine constructor stores every size and angle and then calls CreateLogVerts and
' CreateAwlVerts once. Each of these builds its part along local +Z, rotates it to the requested
' direction, shifts it out from the origin and finally turns it about Z for the chosen zero axis.
' The results sit in public vertex arrays with matching triangle counts, and GenerateVertexList
' flattens their positions into one point list. ProfileData packs (R, theta, fai) samples for one
' fai angle into Vector3 components, and CreateXYZData, which must run after its constructor,
' fills the Cartesian array from them.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports D3DGraphChart.D3DGraphicChart

Public Class clsArrowPlotEngine
    ''' <summary>
    ''' Vertex arrays come in pairs: LogVerts/LogBVerts hold the shaft sides and the shaft's end
    ''' cap, and AwlVerts/AwlBVerts hold the cone's slanted sides and its base disk. Each PrimNum
    ''' field counts triangles, and its array holds three vertices per triangle.
    ''' </summary>
    Public LogVerts() As CustomVertex.PositionNormalColored
    Public LogPrimNum As Integer
    Public LogBVerts() As CustomVertex.PositionNormalColored
    Public LogBPrimNum As Integer

    Public AwlVerts() As CustomVertex.PositionNormalColored
    Public AwlPrimNum As Integer
    Public AwlBVerts() As CustomVertex.PositionNormalColored
    Public AwlBPrimNum As Integer
    Private mArrowColor As System.Drawing.Color
    Private mDirectionThetaDeg As Double
    Private mDirectionPhiDeg As Double
    ''' <summary>
    ''' Base point of the arrow. The constructor computes it once from Distance and the direction
    ''' angles as they were passed in, and both builders add it after rotating.
    ''' </summary>
    Private mOriginalPntShiftVector As Vector3
    Private mNside As Integer
    Private mLogR As Double
    Private mLogL As Double
    Private mAwlR As Double
    Private mAwlL As Double
    Private mPolarZeroAxis As PolarZeroAxis
    'Solidopenaperture=true,hollowopenaperture=false
    Private mSolidOrLineStru As Boolean

    ''' <summary>
    ''' Setters in this class only store the value. The vertex arrays are built once in the
    ''' constructor, so a later change here does not reach the geometry unless a new instance is
    ''' made.
    ''' </summary>
    Public Property ArrowColor() As System.Drawing.Color
        Get
            Return mArrowColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mArrowColor = Value
        End Set
    End Property

    'ininteval:-180~180
    Public Property DirectionThetaDeg() As Double
        Get
            ' After construction this returns the value as reduced by the builders' wrap loop, so
            ' 200 passed in reads back as 20.
            Return mDirectionThetaDeg
        End Get
        Set(ByVal Value As Double)
            mDirectionThetaDeg = Value
        End Set
    End Property
    'ininteval:0~360
    Public Property DirectionPhiDeg() As Double
        Get
            Return mDirectionPhiDeg
        End Get
        Set(ByVal Value As Double)
            mDirectionPhiDeg = Value
        End Set
    End Property
    ''' <summary>
    ''' Number of faces around both shaft and cone. With 0, every ReDim gives a zero-length array
    ''' and every loop is skipped, so the arrow has no geometry.
    ''' </summary>
    Public Property Nside() As Integer
        Get
            Return mNside
        End Get
        Set(ByVal Value As Integer)
            mNside = Value
        End Set
    End Property
    Public Property LogR() As Double
        Get
            Return mLogR
        End Get
        Set(ByVal Value As Double)
            mLogR = Value
        End Set
    End Property
    Public Property LogL() As Double
        Get
            Return mLogL
        End Get
        Set(ByVal Value As Double)
            mLogL = Value
        End Set
    End Property
    Public Property AwlR() As Double
        Get
            Return mAwlR
        End Get
        Set(ByVal Value As Double)
            mAwlR = Value
        End Set
    End Property
    Public Property AwlL() As Double
        Get
            Return mAwlL
        End Get
        Set(ByVal Value As Double)
            mAwlL = Value
        End Set
    End Property
    Public Property SolidOrLineStru() As Boolean
        Get
            Return mSolidOrLineStru
        End Get
        Set(ByVal Value As Boolean)
            mSolidOrLineStru = Value
        End Set
    End Property
    ''' <summary>
    ''' Arrow with an Nside-sided shaft (radius LogR, length LogL) and cone tip (radius AwlR,
    ''' length AwlL), pointing along DirectionThetaDeg/DirectionPhiDeg with its base Distance out
    ''' from the origin in that direction. The geometry is built at once.
    ''' </summary>
    Public Sub New(ByVal Nside As Integer, ByVal LogR As Double, ByVal LogL As Double, ByVal AwlR As Double, ByVal AwlL As Double, ByVal ArrowColor As System.Drawing.Color, ByVal Distance As Double, ByVal DirectionThetaDeg As Double, ByVal DirectionPhiDeg As Double, ByVal SolidOrLineStru As Boolean, ByVal ZeroAxis As PolarZeroAxis)
        mNside = Nside
        mLogR = LogR
        mLogL = LogL
        mAwlR = AwlR
        mAwlL = AwlL
        mArrowColor = ArrowColor
        mDirectionThetaDeg = DirectionThetaDeg
        mDirectionPhiDeg = DirectionPhiDeg
        mSolidOrLineStru = SolidOrLineStru
        mPolarZeroAxis = ZeroAxis
        ' Spherical to Cartesian, with theta measured from +Z and phi around Z. Theta 90, phi 0
        ' and Distance 5 give about (5, 0, 0).
        Dim t As Double = DirectionThetaDeg / 180 * Math.PI
        Dim p As Double = DirectionPhiDeg / 180 * Math.PI
        mOriginalPntShiftVector = New Vector3(Distance * Math.Sin(t) * Math.Cos(p), Distance * Math.Sin(t) * Math.Sin(p), Distance * Math.Cos(t))
        ' Must come after all field assignments above, since both builders read them.
        ReCreateVerts()
    End Sub

    Private Sub ReCreateVerts()
        CreateLogVerts()
        CreateAwlVerts()
    End Sub
 
    Private Sub CreateLogVerts()
        Dim ThetaRad As Double = 0D
        Dim Vec1, Vec2, Plain As Vector3
        Dim i As Integer
        ' Two triangles per side face form one rectangle; the cap needs one triangle per side.
        LogPrimNum = mNside * 2
        LogBPrimNum = mNside
        ReDim LogVerts(LogPrimNum * 6 - 1)
        ReDim LogBVerts(LogBPrimNum * 3 - 1)

        Dim X1, X2, Y1, Y2 As Double
        For i = 0 To mNside - 1
            ThetaRad = 2 * Math.PI * (i / mNside)
            X1 = mLogR * Math.Cos(ThetaRad)
            Y1 = mLogR * Math.Sin(ThetaRad)
            ThetaRad = 2 * Math.PI * ((i + 1) / mNside)
            ' The last side closes the ring at angle 0 exactly, so its far edge reuses the first
            ' side's coordinates instead of a rounded cos/sin of 2*PI. With Nside = 4 the sides
            ' span 0-90, 90-180, 180-270 and 270-0 degrees.
            If i = mNside - 1 Then
                ThetaRad = 0
            End If
            X2 = mLogR * Math.Cos(ThetaRad)
            Y2 = mLogR * Math.Sin(ThetaRad)

            ' First triangle of the side: top at angle 1, bottom at angle 1, bottom at angle 2.
            LogVerts(i * 6).Position = New Vector3(X1, Y1, mLogL)
            LogVerts(i * 6 + 1).Position = New Vector3(X1, Y1, 0)
            LogVerts(i * 6 + 2).Position = New Vector3(X2, Y2, 0)
            LogVerts(i * 6).Color = mArrowColor.ToArgb
            LogVerts(i * 6 + 1).Color = mArrowColor.ToArgb
            LogVerts(i * 6 + 2).Color = mArrowColor.ToArgb
            Vec1 = LogVerts(i * 6).Position - LogVerts(i * 6 + 1).Position
            Vec2 = LogVerts(i * 6).Position - LogVerts(i * 6 + 2).Position
            ' Normal comes from the cross product of the two edges leaving the first vertex, and
            ' all three vertices share it, so each face shades flat.
            Plain = Vector3.Normalize(Vector3.Cross(Vec1, Vec2))
            LogVerts(i * 6).Normal = Plain
            LogVerts(i * 6 + 1).Normal = Plain
            LogVerts(i * 6 + 2).Normal = Plain

            ' Second triangle: top at angle 2, top at angle 1, bottom at angle 2. Together with
            ' the first it covers the rectangle between the two angles.
            LogVerts(i * 6 + 3).Position = New Vector3(X2, Y2, mLogL)
            LogVerts(i * 6 + 4).Position = New Vector3(X1, Y1, mLogL)
            LogVerts(i * 6 + 5).Position = New Vector3(X2, Y2, 0)
            LogVerts(i * 6 + 3).Color = mArrowColor.ToArgb
            LogVerts(i * 6 + 4).Color = mArrowColor.ToArgb
            LogVerts(i * 6 + 5).Color = mArrowColor.ToArgb
            Vec1 = LogVerts(i * 6 + 3).Position - LogVerts(i * 6 + 4).Position
            Vec2 = LogVerts(i * 6 + 3).Position - LogVerts(i * 6 + 5).Position
            Plain = Vector3.Normalize(Vector3.Cross(Vec1, Vec2))
            LogVerts(i * 6 + 3).Normal = Plain
            LogVerts(i * 6 + 4).Normal = Plain
            LogVerts(i * 6 + 5).Normal = Plain

            ' Cap fan is centred on the local origin, which becomes the arrow's base point after
            ' the shift.
            LogBVerts(i * 3).Position = New Vector3(0, 0, 0)
            LogBVerts(i * 3 + 1).Position = New Vector3(X1, Y1, 0)
            LogBVerts(i * 3 + 2).Position = New Vector3(X2, Y2, 0)
            LogBVerts(i * 3).Color = mArrowColor.ToArgb
            LogBVerts(i * 3 + 1).Color = mArrowColor.ToArgb
            LogBVerts(i * 3 + 2).Color = mArrowColor.ToArgb
            Vec1 = LogBVerts(i * 3).Position - LogBVerts(i * 3 + 1).Position
            Vec2 = LogBVerts(i * 3).Position - LogBVerts(i * 3 + 2).Position
            Plain = Vector3.Normalize(Vector3.Cross(Vec1, Vec2))
            LogBVerts(i * 3).Normal = Plain
            LogBVerts(i * 3 + 1).Normal = Plain
            LogBVerts(i * 3 + 2).Normal = Plain
        Next

        ' Skipped when both angles are zero, so the arrow stays along +Z; negative angles pass
        ' through unchanged.
        If (mDirectionThetaDeg <> 0 Or mDirectionPhiDeg <> 0) Then
            ' Theta is reduced first, then phi, until neither exceeds its limit. Theta 370 becomes
            ' 190 and then 10, and phi 725 becomes 365 and then 5. The fields themselves are
            ' overwritten.
            Do
                If mDirectionThetaDeg > 180 Then
                    mDirectionThetaDeg = mDirectionThetaDeg - 180
                ElseIf mDirectionPhiDeg > 360 Then
                    mDirectionPhiDeg = mDirectionPhiDeg - 360
                Else
                    Exit Do
                End If
            Loop

            Dim matThetaRotate As New Matrix
            Dim matFaiRotate As New Matrix
            ' With Direct3D's row-vector matrices, RotationY then RotationZ carries local +Z to
            ' (sinT cosP, sinT sinP, cosT), the same form as the shift vector, so the shaft points
            ' away from the origin. Theta 90 and phi 90 turn +Z into +X and then +Y. Swapping the
            ' two transforms would give a different direction.
            matThetaRotate = Matrix.RotationY(mDirectionThetaDeg / 180 * Math.PI)
            matFaiRotate = Matrix.RotationZ(mDirectionPhiDeg / 180 * Math.PI)
            Dim kk As Integer
            For kk = 0 To UBound(LogVerts)
                LogVerts(kk).Position = Vector3.TransformCoordinate(LogVerts(kk).Position, matThetaRotate)
                LogVerts(kk).Position = Vector3.TransformCoordinate(LogVerts(kk).Position, matFaiRotate)
            Next
            For kk = 0 To UBound(LogBVerts)
                LogBVerts(kk).Position = Vector3.TransformCoordinate(LogBVerts(kk).Position, matThetaRotate)
                LogBVerts(kk).Position = Vector3.TransformCoordinate(LogBVerts(kk).Position, matFaiRotate)
            Next
        End If

        Dim kkki As Integer
        For kkki = 0 To UBound(LogVerts)
            ' The shift is added after rotating, so the base lands on the shift point instead of
            ' being swung around by the rotations.
            LogVerts(kkki).Position = LogVerts(kkki).Position + mOriginalPntShiftVector
        Next
        For kkki = 0 To UBound(LogBVerts)
            LogBVerts(kkki).Position = LogBVerts(kkki).Position + mOriginalPntShiftVector
        Next


        ' Last step turns the whole shifted arrow about the world Z axis by 90, 180 or 270
        ' degrees; PositiveXAxis leaves positions as they are.
        If mPolarZeroAxis <> PolarZeroAxis.PositiveXAxis Then
            Dim matPolarAxisRotate As New Matrix
            Select Case mPolarZeroAxis
                Case PolarZeroAxis.PositiveYAxis
                    matPolarAxisRotate = Matrix.RotationZ(90 / 180 * Math.PI)
                Case PolarZeroAxis.NegativeXAxis
                    matPolarAxisRotate = Matrix.RotationZ(180 / 180 * Math.PI)
                Case PolarZeroAxis.NegativeYAxis
                    matPolarAxisRotate = Matrix.RotationZ(270 / 180 * Math.PI)
            End Select
            Dim kk As Integer
            For kk = 0 To UBound(LogVerts)
                LogVerts(kk).Position = Vector3.TransformCoordinate(LogVerts(kk).Position, matPolarAxisRotate)
            Next
            For kk = 0 To UBound(LogBVerts)
                LogBVerts(kk).Position = Vector3.TransformCoordinate(LogBVerts(kk).Position, matPolarAxisRotate)
            Next
        End If

    End Sub
    Private Sub CreateAwlVerts()
        Dim ThetaRad As Double = 0D
        Dim Vec1, Vec2, Plain As Vector3
        Dim i As Integer
        ' The cone needs one triangle per side for its slant and one per side for its base disk.
        AwlPrimNum = mNside
        AwlBPrimNum = mNside

        ReDim AwlVerts(AwlPrimNum * 3 - 1)
        ReDim AwlBVerts(AwlBPrimNum * 3 - 1)
        Dim X1, X2, Y1, Y2 As Double
        For i = 0 To mNside - 1
            ThetaRad = 2 * Math.PI * (i / mNside)
            X1 = mAwlR * Math.Cos(ThetaRad)
            Y1 = mAwlR * Math.Sin(ThetaRad)
            ThetaRad = 2 * Math.PI * ((i + 1) / mNside)
            If i = mNside - 1 Then
                ThetaRad = 0
            End If
            X2 = mAwlR * Math.Cos(ThetaRad)
            Y2 = mAwlR * Math.Sin(ThetaRad)
            'on console
            AwlVerts(i * 3).Position = New Vector3(0, 0, mLogL + mAwlL)
            ' Apex sits AwlL beyond the shaft's far end, and the rim ring of radius AwlR lies in
            ' the plane LogL, where the shaft's top edge ends.
            AwlVerts(i * 3 + 1).Position = New Vector3(X1, Y1, mLogL)
            AwlVerts(i * 3 + 2).Position = New Vector3(X2, Y2, mLogL)
            AwlVerts(i * 3).Color = mArrowColor.ToArgb
            AwlVerts(i * 3 + 1).Color = mArrowColor.ToArgb
            AwlVerts(i * 3 + 2).Color = mArrowColor.ToArgb


            'off console
            AwlBVerts(i * 3).Position = New Vector3(0, 0, mLogL)
            ' Base disk fans from the axis point at LogL out to the rim, in the same plane as the
            ' shaft's top edge.
            AwlBVerts(i * 3 + 1).Position = New Vector3(X1, Y1, mLogL)
            AwlBVerts(i * 3 + 2).Position = New Vector3(X2, Y2, mLogL)
            AwlBVerts(i * 3).Color = mArrowColor.ToArgb
            AwlBVerts(i * 3 + 1).Color = mArrowColor.ToArgb
            AwlBVerts(i * 3 + 2).Color = mArrowColor.ToArgb

            'on console
            Vec1 = AwlVerts(i * 3).Position - AwlVerts(i * 3 + 1).Position
            Vec2 = AwlVerts(i * 3).Position - AwlVerts(i * 3 + 2).Position
            Plain = Vector3.Normalize(Vector3.Cross(Vec1, Vec2))
            AwlVerts(i * 3).Normal = Plain
            AwlVerts(i * 3 + 1).Normal = Plain
            AwlVerts(i * 3 + 2).Normal = Plain

            'off console
            Vec1 = AwlBVerts(i * 3).Position - AwlBVerts(i * 3 + 1).Position
            Vec2 = AwlBVerts(i * 3).Position - AwlBVerts(i * 3 + 2).Position
            Plain = Vector3.Normalize(Vector3.Cross(Vec1, Vec2))
            AwlBVerts(i * 3).Normal = Plain
            AwlBVerts(i * 3 + 1).Normal = Plain
            AwlBVerts(i * 3 + 2).Normal = Plain
        Next

        ' CreateLogVerts has already reduced the fields to at most 180 and 360, so this loop exits
        ' on its first pass and both parts get the same rotations.
        If (mDirectionThetaDeg <> 0 Or mDirectionPhiDeg <> 0) Then
            Do
                If mDirectionThetaDeg > 180 Then
                    mDirectionThetaDeg = mDirectionThetaDeg - 180
                ElseIf mDirectionPhiDeg > 360 Then
                    mDirectionPhiDeg = mDirectionPhiDeg - 360
                Else
                    Exit Do
                End If
            Loop

            Dim matThetaRotate As New Matrix
            Dim matFaiRotate As New Matrix
            matThetaRotate = Matrix.RotationY(mDirectionThetaDeg / 180 * Math.PI)
            matFaiRotate = Matrix.RotationZ(mDirectionPhiDeg / 180 * Math.PI)
            Dim kk As Integer
            For kk = 0 To UBound(AwlVerts)
                AwlVerts(kk).Position = Vector3.TransformCoordinate(AwlVerts(kk).Position, matThetaRotate)
                AwlVerts(kk).Position = Vector3.TransformCoordinate(AwlVerts(kk).Position, matFaiRotate)
            Next
            For kk = 0 To UBound(AwlBVerts)
                AwlBVerts(kk).Position = Vector3.TransformCoordinate(AwlBVerts(kk).Position, matThetaRotate)
                AwlBVerts(kk).Position = Vector3.TransformCoordinate(AwlBVerts(kk).Position, matFaiRotate)
            Next
        End If

        Dim kkk As Integer
        For kkk = 0 To UBound(AwlVerts)
            ' The same shift as the shaft keeps the cone sitting on the shaft's top.
            AwlVerts(kkk).Position = AwlVerts(kkk).Position + mOriginalPntShiftVector
        Next

        For kkk = 0 To UBound(AwlBVerts)
            AwlBVerts(kkk).Position = AwlBVerts(kkk).Position + mOriginalPntShiftVector
        Next

        ' The same zero-axis rotation as the shaft, so both parts share one overall transform.
        If mPolarZeroAxis <> PolarZeroAxis.PositiveXAxis Then
            Dim matPolarAxisRotate As New Matrix
            Select Case mPolarZeroAxis
                Case PolarZeroAxis.PositiveYAxis
                    matPolarAxisRotate = Matrix.RotationZ(90 / 180 * Math.PI)
                Case PolarZeroAxis.NegativeXAxis
                    matPolarAxisRotate = Matrix.RotationZ(180 / 180 * Math.PI)
                Case PolarZeroAxis.NegativeYAxis
                    matPolarAxisRotate = Matrix.RotationZ(270 / 180 * Math.PI)
            End Select
            Dim kk As Integer
            For kk = 0 To UBound(AwlVerts)
                AwlVerts(kk).Position = Vector3.TransformCoordinate(AwlVerts(kk).Position, matPolarAxisRotate)
            Next
            For kk = 0 To UBound(AwlBVerts)
                AwlBVerts(kk).Position = Vector3.TransformCoordinate(AwlBVerts(kk).Position, matPolarAxisRotate)
            Next
        End If


    End Sub
    ''' <summary>
    ''' Returns positions only, without colors or normals, in this order: shaft cap, shaft
    ''' triangles, shaft side corners, cone base, cone sides. The arrays are filled by the
    ''' constructor, so any instance can call it.
    ''' </summary>
    Public Function GenerateVertexList() As Vector3()
        Dim VertexAround As Integer
        Dim VertexNumber As Integer
        Dim PntList() As Vector3
        Dim i, j, k, l, m As Integer

        ' Each shaft side gives seven points: three from the triangle pass and four from the
        ' quad pass below. With Nside = 8 this is 7*8 + 3*8 + 3*8 + 3*8 = 128 points. Any change
        ' to the loops below must keep this total in step.
        VertexNumber = (LogPrimNum \ 2) * 7 + LogBPrimNum * 3 + AwlPrimNum * 3 + AwlBPrimNum * 3

        ReDim PntList(VertexNumber - 1)
        VertexAround = 0
        For j = 0 To LogBPrimNum * 3 - 1
            PntList(VertexAround) = LogBVerts(j).Position
            VertexAround = VertexAround + 1
        Next
        ' Per side this copies the first triangle: (X1,Y1,LogL), (X1,Y1,0), (X2,Y2,0) in local
        ' terms.
        For k = 0 To LogPrimNum \ 2 - 1
            PntList(VertexAround) = LogVerts(k * 6).Position
            VertexAround = VertexAround + 1
            PntList(VertexAround) = LogVerts(k * 6 + 1).Position
            VertexAround = VertexAround + 1
            PntList(VertexAround) = LogVerts(k * 6 + 2).Position
            VertexAround = VertexAround + 1
        Next
        ' The second shaft pass emits four points per side in the order 1, 2, 0, 3.
        For l = 0 To LogPrimNum \ 2 - 1
            ' This order gives the bottom edge then the top edge: (X1,Y1,0), (X2,Y2,0),
            ' (X1,Y1,LogL), (X2,Y2,LogL). Vertices 4 and 5 repeat corners and are not copied.
            PntList(VertexAround) = LogVerts(l * 6 + 1).Position
            VertexAround = VertexAround + 1
            PntList(VertexAround) = LogVerts(l * 6 + 2).Position
            VertexAround = VertexAround + 1
            PntList(VertexAround) = LogVerts(l * 6 + 0).Position
            VertexAround = VertexAround + 1
            PntList(VertexAround) = LogVerts(l * 6 + 3).Position
            VertexAround = VertexAround + 1
        Next

        For i = 0 To AwlBPrimNum * 3 - 1
            PntList(VertexAround) = AwlBVerts(i).Position
            VertexAround = VertexAround + 1
        Next
        For m = 0 To AwlPrimNum * 3 - 1
            PntList(VertexAround) = AwlVerts(m).Position
            VertexAround = VertexAround + 1
        Next
        ' VertexAround ends equal to VertexNumber only while the loops match the size formula.
        ' More points would throw IndexOutOfRangeException, and fewer would leave zero vectors at
        ' the end.
        GenerateVertexList = PntList
    End Function

  
End Class

''' <summary>
''' One profile at a fixed fai angle. Each sample is kept as a Vector3 whose X is R, Y is theta in
''' radians and Z is fai in radians, stored as Single.
''' </summary>
Public Class ProfileData
    Public mFaiRad As Double
    Public mSamplingPntCount As Integer
    Public mDataPntOnSphere() As Vector3
    Public mDataPntOnXYZ() As Vector3

    ''' <summary>
    ''' ThetaDegList must have at least one element, and RList at least as many as ThetaDegList;
    ''' otherwise indexing throws.
    ''' </summary>
    Public Sub New(ByVal ThetaDegList() As Double, ByVal FaiDeg As Double, ByVal RList() As Double)
        mFaiRad = FaiDeg * Math.PI / 180
        mSamplingPntCount = ThetaDegList.Length
        'ThetaList(0)=0'Fai=90 Degree is Pnt'ThetaList(UBound(ThetaList)=180,Fai=90 Degree is Pnt
        Dim i As Integer
        ' An exact comparison with 180 decides whether the profile already reaches the -Z pole.
        If ThetaDegList(ThetaDegList.Length - 1) = 180 Then
            ReDim mDataPntOnSphere(mSamplingPntCount - 1)
            ReDim mDataPntOnXYZ(mSamplingPntCount - 1)
            For i = 0 To mSamplingPntCount - 1
                mDataPntOnSphere(i).X = RList(i)
                mDataPntOnSphere(i).Y = ThetaDegList(i) * Math.PI / 180
                mDataPntOnSphere(i).Z = FaiDeg * Math.PI / 180
            Next
        Else
            'if the last point is not 180 then add a 180 poing is the list.
            ReDim mDataPntOnSphere(mSamplingPntCount)
            ' One extra slot in both arrays holds the closing point added below.
            ReDim mDataPntOnXYZ(mSamplingPntCount)
            For i = 0 To mSamplingPntCount - 1
                mDataPntOnSphere(i).X = RList(i)
                mDataPntOnSphere(i).Y = ThetaDegList(i) * Math.PI / 180
                mDataPntOnSphere(i).Z = FaiDeg * Math.PI / 180
            Next
            ' R = 0 at theta PI closes the profile at the origin; mSamplingPntCount still holds
            ' the input count.
            mDataPntOnSphere(mSamplingPntCount).X = 0
            mDataPntOnSphere(mSamplingPntCount).Y = 180 / 180 * Math.PI
            mDataPntOnSphere(mSamplingPntCount).Z = FaiDeg * Math.PI / 180
        End If
    End Sub

    ''' <summary>
    ''' R is divided by NormalizedFactor before the spherical conversion, so a factor of 0 gives
    ''' infinities or NaN. R = 2, theta 90, fai 0 and factor 2 give about (1, 0, 0).
    ''' </summary>
    Public Sub CreateXYZData(ByVal NormalizedFactor As Double)
        'X=R*Sin(Theta)*Cos(Fai)
        'Y=R*Sin(Theta)*Sin(Fai)
        'Z=R*Cos(Theta)
        Dim i As Integer
        ' Only the input samples are converted. An appended closing slot keeps its default zero
        ' vector, which is what R = 0 would convert to anyway.
        For i = 0 To mSamplingPntCount - 1
            mDataPntOnXYZ(i).X = mDataPntOnSphere(i).X / NormalizedFactor * Math.Sin(mDataPntOnSphere(i).Y) * Math.Cos(mDataPntOnSphere(i).Z)
            mDataPntOnXYZ(i).Y = mDataPntOnSphere(i).X / NormalizedFactor * Math.Sin(mDataPntOnSphere(i).Y) * Math.Sin(mDataPntOnSphere(i).Z)
            mDataPntOnXYZ(i).Z = mDataPntOnSphere(i).X / NormalizedFactor * Math.Cos(mDataPntOnSphere(i).Y)
        Next
    End Sub

End Class
