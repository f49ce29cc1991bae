' Builds a closed 3D candela surface from a grid of radii sampled over theta and phi angles. The
' constructor splits RList into one ProfileData per phi column. It then adds a final profile at
' 360 degrees that repeats column 0, so the surface closes. Every profile is converted to XYZ with
' one shared scale before CreateVerts fills Verts and PrimNum. The grid extremes found along the
' way also drive GetColor's rainbow mapping. The two linestrip functions pick the profiles nearest
' a requested phi and its opposite, join them into one cross-section line, and rotate it to the
' chosen zero axis.
Imports Microsoft.DirectX

''' <summary>
''' classifies 3D points in ploar coordinate to profiles.
''' </summary>
Partial Public Class clsCandelaPlotEngine

    Public mProfileCount As Integer
    ''' <summary>
    ''' Holds mProfileCount + 1 entries: one per phi column, plus the closing copy of column 0 at
    ''' index mProfileCount.
    ''' </summary>
    Public mProfile() As ProfileData

    ''' <summary>
    ''' Divisor for the scale passed to each profile; at its default of 1 the scale equals the grid
    ''' maximum.
    ''' </summary>
    Public mMaxValueR As Double = 1
    ''' <summary>
    ''' Extremes of the whole radius grid, kept for GetColor's rainbow normalisation.
    ''' </summary>
    Public mMaxRInArray As Double
    Public mMinRInArray As Double
    Public Verts() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored
    ''' <summary>
    ''' Primitive count, one per three entries of Verts.
    ''' </summary>
    Public PrimNum As Integer
    Public mColorMode As ColorMode = ColorMode.Ranbow
    ''' <summary>
    ''' Used only by the linestrip functions; PositiveXAxis means no rotation is applied.
    ''' </summary>
    Private mPolarZeroAxis As D3DGraphicChart.PolarZeroAxis = D3DGraphicChart.PolarZeroAxis.PositiveXAxis
    Public Sub New(ByVal ThetaDegList() As Double, ByVal FaiDegList() As Double, ByVal RList(,) As Double, ByVal MaxValueR As Double, Optional ByVal ZeroAxis As D3DGraphicChart.PolarZeroAxis = D3DGraphicChart.PolarZeroAxis.PositiveXAxis)
        Dim aScale As Double

        mPolarZeroAxis = ZeroAxis

        mProfileCount = FaiDegList.Length
        ' The upper bound is mProfileCount rather than mProfileCount - 1, which leaves room for
        ' the closing profile.
        ReDim mProfile(0 To mProfileCount)
        mMaxValueR = MaxValueR

        mMaxRInArray = GetMaxValueR(RList)
        mMinRInArray = GetMinValueR(RList)
        ' Example: a grid maximum of 250 with MaxValueR 500 gives a scale of 0.5 for every
        ' profile.
        aScale = mMaxRInArray / mMaxValueR
        Dim aRList(ThetaDegList.Length - 1) As Double
        Dim m, n, k As Integer
        For n = 0 To mProfileCount - 1
            For m = 0 To ThetaDegList.Length - 1
                ' RList is indexed (theta, phi), so column n becomes the radii of profile n.
                aRList(m) = RList(m, n)
            Next
            mProfile(n) = New ProfileData(ThetaDegList, FaiDegList(n), aRList)
            mProfile(n).CreateXYZData(aScale)
        Next
        ' Repeats column 0 as a profile at 360 degrees, so the last slice meets the first.
        For k = 0 To ThetaDegList.Length - 1
            aRList(k) = RList(k, 0)
        Next
        mProfile(mProfileCount) = New ProfileData(ThetaDegList, 360, aRList)
        mProfile(mProfileCount).CreateXYZData(aScale)
        CreateVerts()
        ' The division yields a Double, which is converted to Integer on assignment.
        PrimNum = Verts.Length / 3
    End Sub

    Private Function GetMaxValueR(ByVal Array(,) As Double) As Double
        ' Starts at 0, so a grid whose values are all negative reports a maximum of 0.
        Dim Max As Double = 0
        Dim Max1 As Double
        Dim j As Integer

        For i As Integer = 0 To UBound(Array, 1)
            For j = 0 To UBound(Array, 2)
                Max1 = Array(i, j)
                If Max < Max1 Then
                    Max = Max1
                End If


            Next j
        Next i
        GetMaxValueR = Max
    End Function
    Private Function GetMinValueR(ByVal Array(,) As Double) As Double
        ' Seeded from the first cell, so values of any sign are handled; an empty grid fails at
        ' this line.
        Dim Min As Double = Array(0, 0)
        Dim Min1 As Double
        Dim j As Integer

        For i As Integer = 0 To UBound(Array, 1)
            For j = 0 To UBound(Array, 2)
                Min1 = Array(i, j)
                If Min > Min1 Then
                    Min = Min1
                End If

            Next j
        Next i
        GetMinValueR = Min
    End Function
    Private Function GetColor(ByVal Value_R) As Microsoft.DirectX.Direct3D.ColorValue
        Dim Color1 As Microsoft.DirectX.Direct3D.ColorValue

        ' NaN radii are drawn black.
        If Single.IsNaN(Value_R) = True Then
            Dim aColor3 As New Microsoft.DirectX.Direct3D.ColorValue(0, 0, 0)
            Return aColor3
        End If

        ' In BW and NonColorDifference modes, Color1 is returned at its default value.
        Select Case mColorMode
            Case ColorMode.BW
            Case ColorMode.NonColorDifference
            Case ColorMode.Ranbow
                Dim m As Integer
                ' Extremes equal up to rounding (the values arrive as Single) would divide by
                ' zero or overflow m, so every value is shown green.
                If (mMaxRInArray - mMinRInArray) <= Math.Abs(mMaxRInArray) * 0.000001 Then
                    Color1 = New Microsoft.DirectX.Direct3D.ColorValue(0, &HFF, 0)
                Else
                    ' m spans 0 to 509: the lower half fades from blue into green and the upper
                    ' half from green into red. Example: with min 0 and max 10, a value of 7.5
                    ' gives m = 382 and colour (126, 129, 0), and a value of 2 gives m = 102 and
                    ' (0, 102, 154).
                    m = ((Value_R - mMinRInArray) / (mMaxRInArray - mMinRInArray)) * (255 * 2 - 1)
                    If m >= 256 Then
                        Color1 = New Microsoft.DirectX.Direct3D.ColorValue(m - 256, 255 - (m - 256), 0)
                    Else
                        Color1 = New Microsoft.DirectX.Direct3D.ColorValue(0, m, 256 - m)
                    End If
                End If
        End Select
        Return Color1
    End Function
    Function GetProfileLinestrip(ByVal Phi As Double) As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored()
        Dim NeibourDif As Double
        Dim n As Long
        Dim m As Integer
        Dim m1 As Integer
        Dim FaiRad As Double
        Dim VertNum As Integer
        Dim iii As Integer

        ' Sized from profile 0, so every profile is expected to have the same number of sampling
        ' points.
        VertNum = 2 * mProfile(0).mSamplingPntCount
        Dim aStrip(0 To VertNum - 1) As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalColored
        iii = 0
        n = System.Drawing.Color.DarkCyan.ToArgb
        m = 0
        m1 = 0

        NeibourDif = 1.0E+20
        FaiRad = Phi * Math.PI / 180
        ' Forward search: a match within 1e-5 rad stops at once; otherwise the nearest profile
        ' wins, with ties going to the lower index.
        For i As Integer = 0 To UBound(mProfile)
            If Math.Abs(FaiRad - mProfile(i).mFaiRad) < 0.00001 Then
                m = i
                Exit For
            ElseIf Math.Abs(FaiRad - mProfile(i).mFaiRad) < NeibourDif Then
                m = i
                NeibourDif = Math.Abs(FaiRad - mProfile(i).mFaiRad)
            End If
        Next
        ' Opposite azimuth. Example: Phi 270 gives 450 degrees, which wraps to 90. Phi 180 gives
        ' exactly 2π, which is not wrapped and matches the closing profile at 360 degrees.
        FaiRad = FaiRad + Math.PI
        If (FaiRad > Math.PI * 2) Then
            FaiRad = FaiRad - Math.PI * 2
        End If

        NeibourDif = 1.0E+20

        ' Searched backwards, so exact matches and ties prefer the higher index, such as the
        ' closing profile at 360 degrees.
        For i As Integer = UBound(mProfile) To 0 Step -1
            If Math.Abs(FaiRad - mProfile(i).mFaiRad) < 0.00001 Then
                m1 = i
                Exit For
            ElseIf Math.Abs(FaiRad - mProfile(i).mFaiRad) < NeibourDif Then
                m1 = i
                NeibourDif = Math.Abs(FaiRad - mProfile(i).mFaiRad)
            End If
        Next

        For j As Integer = 0 To mProfile(m).mSamplingPntCount - 1
            aStrip(iii).Position = mProfile(m).mDataPntOnXYZ(j)
            aStrip(iii).Normal = New Vector3(0, 0, 1)
            aStrip(iii).Color = n
            iii = iii + 1
        Next
        ' The opposite profile is walked in reverse, so the strip runs out along one half and back
        ' along the other as one continuous line.
        For j As Integer = mProfile(m1).mSamplingPntCount - 1 To 0 Step -1
            aStrip(iii).Position = mProfile(m1).mDataPntOnXYZ(j)
            aStrip(iii).Normal = New Vector3(0, 0, 1)
            aStrip(iii).Color = n
            iii = iii + 1
        Next
        ' Rotation happens after selection, so profile matching always uses the unrotated angles.
        If mPolarZeroAxis <> D3DGraphicChart.PolarZeroAxis.PositiveXAxis Then
            Dim aRotate As New Matrix
            Select Case mPolarZeroAxis
                Case D3DGraphicChart.PolarZeroAxis.PositiveYAxis
                    aRotate = Matrix.RotationZ(Math.PI / 2)
                Case D3DGraphicChart.PolarZeroAxis.NegativeXAxis
                    aRotate = Matrix.RotationZ(Math.PI)
                Case D3DGraphicChart.PolarZeroAxis.NegativeYAxis
                    aRotate = Matrix.RotationZ(3 * Math.PI / 2)
            End Select
            For i As Integer = 0 To UBound(aStrip)
                aStrip(i).Position = Vector3.TransformCoordinate(aStrip(i).Position, aRotate)
            Next
        End If
        Return aStrip
    End Function
    ''' <summary>
    ''' Same profile selection, point order and rotation as GetProfileLinestrip, but it returns bare
    ''' positions with no normal or colour; a change to one should be mirrored in the other.
    ''' </summary>
    Function GetProfileLinestripVector(ByVal Phi As Double) As Microsoft.DirectX.Vector3()
        Dim NeibourDif As Double
        Dim n As Long
        Dim m As Integer
        Dim m1 As Integer
        Dim FaiRad As Double
        Dim VertNum As Integer
        Dim iii As Integer

        VertNum = 2 * mProfile(0).mSamplingPntCount
        Dim aStrip(0 To VertNum - 1) As Vector3
        iii = 0
        n = System.Drawing.Color.DarkCyan.ToArgb
        m = 0
        m1 = 0

        NeibourDif = 1.0E+20
        FaiRad = Phi * Math.PI / 180
        For i As Integer = 0 To UBound(mProfile)
            If Math.Abs(FaiRad - mProfile(i).mFaiRad) < 0.00001 Then
                m = i
                Exit For
            ElseIf Math.Abs(FaiRad - mProfile(i).mFaiRad) < NeibourDif Then
                m = i
                NeibourDif = Math.Abs(FaiRad - mProfile(i).mFaiRad)
            End If
        Next
        FaiRad = FaiRad + Math.PI
        If (FaiRad > Math.PI * 2) Then
            FaiRad = FaiRad - Math.PI * 2
        End If

        NeibourDif = 1.0E+20

        For i As Integer = UBound(mProfile) To 0 Step -1
            If Math.Abs(FaiRad - mProfile(i).mFaiRad) < 0.00001 Then
                m1 = i
                Exit For
            ElseIf Math.Abs(FaiRad - mProfile(i).mFaiRad) < NeibourDif Then
                m1 = i
                NeibourDif = Math.Abs(FaiRad - mProfile(i).mFaiRad)
            End If
        Next

        For j As Integer = 0 To mProfile(m).mSamplingPntCount - 1
            aStrip(iii) = mProfile(m).mDataPntOnXYZ(j)
            iii = iii + 1
        Next
        For j As Integer = mProfile(m1).mSamplingPntCount - 1 To 0 Step -1
            aStrip(iii) = mProfile(m1).mDataPntOnXYZ(j)
            iii = iii + 1
        Next
        If mPolarZeroAxis <> D3DGraphicChart.PolarZeroAxis.PositiveXAxis Then
            Dim aRotate As New Matrix
            Select Case mPolarZeroAxis
                Case D3DGraphicChart.PolarZeroAxis.PositiveYAxis
                    aRotate = Matrix.RotationZ(Math.PI / 2)
                Case D3DGraphicChart.PolarZeroAxis.NegativeXAxis
                    aRotate = Matrix.RotationZ(Math.PI)
                Case D3DGraphicChart.PolarZeroAxis.NegativeYAxis
                    aRotate = Matrix.RotationZ(3 * Math.PI / 2)
            End Select
            For i As Integer = 0 To UBound(aStrip)
                aStrip(i) = Vector3.TransformCoordinate(aStrip(i), aRotate)
            Next
        End If
        Return aStrip
    End Function
End Class
