' Holds one measured scatter sphere as a collection of slices, one per azimuth. It turns them into
' a normalized 3-D distribution through MakeCandela, and also carries ABg parameters and
' forward/backward forbidden-zone geometry. Slices are added, replaced, looked up and edited by
' azimuth with a small tolerance, and stored in insertion order. MakeCandela sorts the azimuths
' itself, so callers need not add slices in order. Clone makes an independent copy through a
' binary serialization round trip.
Imports System.Runtime.Serialization.Formatters.Binary
Imports MathTool
Imports System.Math
Imports System.Drawing


''' <summary>
''' The Serializable attribute is what lets Clone work: BinaryFormatter serializes every field, so
''' each field type must also be serializable.
''' </summary>
<Serializable()> Public Class clsSphereData

    '--------- Methodology ------------
    '9/5/2014 1.確定是否在這區塊加入 "PoleDetermine.vb" 判斷式 
    '9/11/2014 2.在這區間中, 處理 "ABg" 及 "求面分佈的 "Candela" 物件".
    '11/19/2014 3.處理 "can't find data in flat table" 問題.
    '1/14/2015 4. Add property "Fbd_Vector_Bck and Fbd_Vector_Fwd" for showing forbidden area in BsdfView.
    '1/20/2015 5. Add "Name" for identifying.
    Public Enum DataTypes
        BSDF
        INTENSITY
    End Enum
    '''<comment> 儲存所有的切面資料 </comment>
#Region " Declaration "
    ''' <summary>
    ''' One-based Collection of clsSliceData. AddSlice keeps at most one slice per azimuth, using a
    ''' 1e-6 tolerance, but the order still follows insertion rather than azimuth.
    ''' </summary>
    Private mSliceData As New Collection
    Private mCandela As clsBSDFDistribute
    Private mCandela_Rebuild As clsBSDFDistribute

    ''' <remarks> 此項參數主要是為了算積分值去確定功率</remarks>
    Private mNormalIntensity As Double = 0.0 'cd
    Private mIncAngle_INC As Double
    Private mAziAngle_INC As Double
    Private mFbd_Radius_Fwd As Double
    Private mFbd_Vector_Fwd As struVector
    Private mFbd_Radius_Bck As Double
    Private mFbd_Vector_Bck As struVector

    ''' <remarks>  2015/1/20</remarks>
    Private mRawDataType As DataTypes = DataTypes.BSDF
    Private mIntVal_Exp As Double 'Add: 12/29/2014
    Private mValue_A As Double 'Add:12/29/2014
    Private mValue_B As Double 'Add:12/29/2014
    Private mValue_g As Double 'Add:12/29/2014
    Private mName As String 'Add:1/20/2015

#End Region

#Region " Construct "
    Public Sub New()

    End Sub

    Public Sub New(ByVal IncAngle_INC As Double, ByVal AziAngle_INC As Double)
        mIncAngle_INC = IncAngle_INC
        mAziAngle_INC = AziAngle_INC
    End Sub
#End Region

#Region " Property "
    ''' <remarks>  2015/1/20</remarks>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property


    ''' <remarks>  積分值, 實際上是: 預期的值看是如何選取</remarks>
    Public Property IntegrateValue_Expect_ABg() As Double
        Get
            Return mIntVal_Exp
        End Get
        Set(ByVal value As Double)
            mIntVal_Exp = value
        End Set
    End Property


    Public Property Value_A() As Double
        Get
            Return mValue_A
        End Get
        Set(ByVal value As Double)
            mValue_A = value
        End Set
    End Property


    Public Property Value_B() As Double
        Get
            Return mValue_B
        End Get
        Set(ByVal value As Double)
            mValue_B = value
        End Set
    End Property

    Public Property Value_g() As Double
        Get
            Return mValue_g
        End Get
        Set(ByVal value As Double)
            mValue_g = value
        End Set
    End Property

    Public Property RawDataType() As DataTypes
        Get
            Return mRawDataType
        End Get
        Set(ByVal value As DataTypes)
            mRawDataType = value
        End Set
    End Property

    Public Property ForbiddenRadius_Fwd() As Double
        Get
            Return mFbd_Radius_Fwd
        End Get
        Set(ByVal value As Double)
            mFbd_Radius_Fwd = value
        End Set
    End Property

    Public Property ForbiddenRadius_Bck() As Double
        Get
            Return mFbd_Radius_Bck
        End Get
        Set(ByVal value As Double)
            mFbd_Radius_Bck = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the unit vector for the incident direction from degrees, using (sin θ cos φ, sin θ
    ''' sin φ, cos θ). For example, incidence 30 and azimuth 0 give (0.5, 0, 0.866). It must be
    ''' called again after IncidentAngle_Inc or AzimuthAngle_Inc changes, because those setters do
    ''' not refresh the vector.
    ''' </summary>
    Public Sub UpdateFbdVec_Fwd()

        Me.mFbd_Vector_Fwd.X = Math.Sin(Math.PI * Me.mIncAngle_INC / 180.0) * Math.Cos(Math.PI * Me.mAziAngle_INC / 180.0)
        Me.mFbd_Vector_Fwd.Y = Math.Sin(Math.PI * Me.mIncAngle_INC / 180.0) * Math.Sin(Math.PI * Me.mAziAngle_INC / 180.0)
        Me.mFbd_Vector_Fwd.Z = Math.Cos(Math.PI * Me.mIncAngle_INC / 180.0)

    End Sub

    ''' <summary>
    ''' Same as the forward vector but with the azimuth turned by 180 degrees, so X and Y flip sign
    ''' while Z stays the same. Incidence 30 and azimuth 0 give about (-0.5, 0, 0.866).
    ''' </summary>
    Public Sub UpdateFbdVec_Bck()

        Me.mFbd_Vector_Bck.X = Math.Sin(Math.PI * Me.mIncAngle_INC / 180.0) * Math.Cos(Math.PI * (Me.mAziAngle_INC + 180.0) / 180.0)
        Me.mFbd_Vector_Bck.Y = Math.Sin(Math.PI * Me.mIncAngle_INC / 180.0) * Math.Sin(Math.PI * (Me.mAziAngle_INC + 180.0) / 180.0)
        Me.mFbd_Vector_Bck.Z = Math.Cos(Math.PI * Me.mIncAngle_INC / 180.0)

    End Sub

    Public Property ForbiddenVector_Fwd() As struVector
        Get

            Return mFbd_Vector_Fwd
        End Get
        Set(ByVal value As struVector)
            Me.mFbd_Vector_Fwd = value
        End Set
    End Property

    Public Property ForbiddenVector_Bck() As struVector
        Get
            Return mFbd_Vector_Bck
        End Get
        Set(ByVal value As struVector)
            mFbd_Vector_Bck = value
        End Set
    End Property

    Public Property IncidentAngle_Inc() As Double
        Get
            Return mIncAngle_INC
        End Get
        Set(ByVal value As Double)
            mIncAngle_INC = value
        End Set
    End Property

    Public Property AzimuthAngle_Inc() As Double
        Get
            Return mAziAngle_INC
        End Get
        Set(ByVal value As Double)
            mAziAngle_INC = value
        End Set
    End Property

    Public ReadOnly Property Candela() As clsBSDFDistribute
        Get
            Return mCandela
        End Get
    End Property

    Public Property Candela_Rebuild() As clsBSDFDistribute
        Get
            Return mCandela_Rebuild
        End Get
        Set(ByVal value As clsBSDFDistribute)
            mCandela_Rebuild = value
        End Set
    End Property

    Public Property NormalIntensity() As Double
        Get
            Return mNormalIntensity
        End Get
        Set(ByVal value As Double)
            mNormalIntensity = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' <note> 在此會如果 sliceID 比所得到的值還高時會 return null </note>
    ''' <remarks> 最高僅在1~count 之間</remarks>
    ''' </summary>
    ''' <param name="SliceID"></param>
    ''' <returns></returns>
#Region " Public Method "
    ''' <summary>
    ''' Index lookup is one-based over insertion order, not sorted azimuth. Any index above the
    ''' count returns Nothing instead of raising.
    ''' </summary>
    Public Function Slice(ByVal SliceID As Integer) As clsSliceData

        If SliceID <= mSliceData.Count Then
            Return mSliceData.Item(SliceID)
        End If

        Return Nothing

    End Function

    Public Function SliceCount()
        Return mSliceData.Count
    End Function

    ''' <summary>
    ''' Replaces a slice whose azimuth matches within 1e-6, otherwise appends, so duplicates by
    ''' azimuth never accumulate.
    ''' </summary>
    Public Sub AddSlice(ByVal NewSlice As clsSliceData)

        If mSliceData.Count = 0 Then
            mSliceData.Add(NewSlice)
            Return
        End If
        For SAdapterID = 1 To mSliceData.Count
            Dim A_Slice As clsSliceData = mSliceData.Item(SAdapterID)
            If Abs(A_Slice.Azimuth - NewSlice.Azimuth) < 0.000001 Then
                ' Removing and then adding moves the replacement to the end of the collection,
                ' which shifts the integer indices that Slice(Integer) sees for every later slice.
                mSliceData.Remove(SAdapterID)
                mSliceData.Add(NewSlice)
                Return
            End If
        Next SAdapterID
        mSliceData.Add(NewSlice)

    End Sub

    ''' <summary>
    ''' Removes only the first slice within 1e-6 of Azimuth and does nothing when none matches.
    ''' </summary>
    Public Sub RemoveSlice(ByVal Azimuth As Double)
        If mSliceData.Count = 0 Then Return
        For SAdapterID = 1 To mSliceData.Count
            Dim A_Slice As clsSliceData = mSliceData.Item(SAdapterID)
            If Abs(A_Slice.Azimuth - Azimuth) < 0.000001 Then
                mSliceData.Remove(SAdapterID)
                Return
            End If
        Next SAdapterID
    End Sub

    ''' <summary>
    ''' This lookup uses a looser 0.001 tolerance than AddSlice and RemoveSlice. A slice stored at
    ''' 10.0005 is found by Slice(10.0), yet AddSlice at 10.0 would append a second slice rather
    ''' than replace it.
    ''' </summary>
    Public Function Slice(ByVal Azimuth As Double) As clsSliceData
        If mSliceData.Count = 0 Then Return Nothing

        For SAdapterID = 1 To mSliceData.Count
            Dim A_Slice As clsSliceData = mSliceData.Item(SAdapterID)
            If Abs(A_Slice.Azimuth - Azimuth) < 0.001 Then
                Return A_Slice
            End If
        Next SAdapterID
        Return Nothing
    End Function

    Public Sub ClearSliceData()
        Me.mSliceData.Clear()
    End Sub

    ''' <summary>
    ''' Returns azimuths in collection order as a zero-based array, or Nothing when there are no
    ''' slices.
    ''' </summary>
    Public Function GetAzimuth() As Double()

        If mSliceData.Count = 0 Then Return Nothing
        Dim Azimuth(mSliceData.Count - 1) As Double

        For SlicID = 1 To mSliceData.Count
            Dim aSlice As clsSliceData = mSliceData.Item(SlicID)
            Azimuth(SlicID - 1) = aSlice.Azimuth
        Next SlicID
        Return Azimuth

    End Function

    ''' <summary>
    ''' 在使用面分佈物件是要先使用Adapter來設定
    ''' A,B,g分佈(屬於BSDF都可以用), 設定完後將之資料填入到球體中, 以資料創造面分佈
    ''' </summary>
    ''' <remarks> For Cal Candela Distribute</remarks>
    Public Sub MakeCandela(ByVal A As Double, ByVal B As Double, ByVal g As Double, _
                           Optional ByVal betaNum As Integer = 20, Optional ByVal aziNum As Integer = 36)
        '--------------------Method--------------------

        ' 2.預設原始資料先均為BSDF格式, 由球體自己轉
        ' 3.依照切面資料不同, 即角度起終點不同, 獨立開來考慮
        ' 4.先找出有多少切面
        ' 5.每一切面, 先對角度作切分6, 比如 -90~90度, 共181筆
        ' 6.找Max值, 此Max點是 Cand=1
        ' 7.找90之間點, 顯然只有181筆時可以作到 90度點
        ' 8.作正規化 arc_intensity / value, 之後全部一起組起來,給上0度, 180度 兩個切面值, 
        ' 9.再補BSDF的開始角度, 終止角度, 也就是第一筆與最後一筆
        ' 1.獨立先作初始 creationMode = BSDF : 設定完成
        ' 10.創建面分佈物件 
        '--------------------體--------------------
        If mSliceData.Count = 0 Then mCandela = Nothing : Return
        ' MakeCandela rebuilds mCandela from all slices; every early exit leaves it Nothing. Only
        ' the first slice's point count is checked, and it needs at least 3 control points. Each
        ' slice is then resampled to BSDF, scaled so its centre sample matches the first slice,
        ' split into two half-meridians and passed to clsBSDFDistribute.
        If Slice(1).CtrlPntCollection.Count < 3 Then mCandela = Nothing : Return

        '------------Variable Definition
        Dim arc_DataNum As Integer = 181 'for slice total data
        ' The first slice's point count picks the resampling density: fewer than 91 points use 181
        ' samples, otherwise 361. Every slice uses this same count.
        If Slice(1).CtrlPntCollection.Count < 91 Then
            arc_DataNum = 181
        Else
            arc_DataNum = 361
        End If
        ' 先作預定義
        Dim arc_Beta(CInt((arc_DataNum - 1) / 2)) As Double
        ' The columns hold each slice's azimuth, then each slice plus 180, then a closing 360.
        ' With two slices at 0 and 90 the row is [0, 90, 180, 270, 360].
        Dim arc_Azimuth(mSliceData.Count * 2) As Double

        ' Rows are beta samples from the centre outward, 91 or 181 of them; columns follow
        ' arc_Azimuth.
        Dim arc_Intensity(UBound(arc_Beta), UBound(arc_Azimuth)) As Double
        Dim slice_Azimuth As Double()
        Dim MaxValue As Double
        Dim arc_IntensityValue As Double() 'for a slice at a time
        Dim arc_BetaValue As Double() 'for a slice at a time
        Dim Normalfactor As Double = 1.0

        slice_Azimuth = GetAzimuth()
        ' Sorting makes the columns ascend in azimuth. Each sorted value is then looked up again
        ' through Slice(Double).
        Array.Sort(slice_Azimuth)  ' 首先要確定切面是要遞增排序的
        For SliceID As Integer = 1 To mSliceData.Count

            Dim curSlice As clsSliceData = Slice(slice_Azimuth(SliceID - 1))
            Try
                ' Any exception from the resampling or the clamp loop below abandons the whole
                ' build and leaves mCandela Nothing. Negative resampled intensities are clamped to
                ' zero.
                curSlice.CalculateLinear(arc_BetaValue, arc_IntensityValue, arc_DataNum, _
                                      Me.mRawDataType, clsSphereData.DataTypes.BSDF)

                Dim arcIntLength As Integer = arc_IntensityValue.Length - 1
                For ID As Integer = 0 To arcIntLength
                    If arc_IntensityValue(ID) < 0.0 Then arc_IntensityValue(ID) = 0.0
                Next
            Catch ex As Exception
                mCandela = Nothing
                Return
            End Try

            'Below we  find the 90 degree value for calculate Candela value
            Dim Center_ID As Integer = CInt((arc_DataNum - 1) / 2)
            ' The first slice's centre value becomes the reference, and each later slice is scaled
            ' to match it there. If the reference is 4.0 and a slice's centre is 2.0, that slice
            ' is doubled. A zero centre leaves the slice unscaled.
            If SliceID = 1 Then
                MaxValue = arc_IntensityValue(Center_ID)
            Else
                If arc_IntensityValue(Center_ID) <> 0.0 Then
                    Normalfactor = MaxValue / arc_IntensityValue(Center_ID)

                Else
                    Normalfactor = 1.0
                End If

            End If
            ' The samples from the centre to the end fill the column at the slice's own azimuth.
            For intensityID = 0 To UBound(arc_Beta)
                arc_Intensity(intensityID, SliceID - 1) = Normalfactor * _
                                      arc_IntensityValue(Center_ID + intensityID)
            Next intensityID
            ' The samples from the centre back to the start are mirrored into the column at
            ' azimuth + 180, so one slice supplies two half-meridians.
            For intensityID = 0 To UBound(arc_Beta)
                arc_Intensity(intensityID, CInt(UBound(arc_Azimuth) / 2 + (SliceID - 1))) = _
                                      Normalfactor * arc_IntensityValue(Center_ID - intensityID)
            Next intensityID

            arc_Azimuth(SliceID - 1) = curSlice.Azimuth
            arc_Azimuth(CInt(UBound(arc_Azimuth) / 2 + (SliceID - 1))) = 180.0 + curSlice.Azimuth

        Next SliceID
        ' The 360 column repeats column 0 so the distribution closes around the full circle.
        arc_Azimuth(UBound(arc_Azimuth)) = 360.0
        For intensityID = 0 To UBound(arc_Beta)
            arc_Intensity(intensityID, UBound(arc_Azimuth)) = arc_Intensity(intensityID, 0)
        Next intensityID

        ' Beta values are read outward from the centre, in whichever direction the resampled
        ' angles ascend.
        If arc_BetaValue(0) <= arc_BetaValue(UBound(arc_BetaValue)) Then
            For BetaID = 0 To UBound(arc_Beta)
                arc_Beta(BetaID) = arc_BetaValue(CInt((arc_DataNum - 1) / 2 + BetaID))
            Next BetaID
        Else
            For BetaID = 0 To UBound(arc_Beta)
                arc_Beta(BetaID) = arc_BetaValue(CInt((arc_DataNum - 1) / 2 - BetaID))
            Next BetaID
        End If


        ' Each call replaces any earlier distribution with a new object.
        Me.mCandela = New clsBSDFDistribute("BSDF", mIncAngle_INC, mAziAngle_INC)

        ' Three azimuth entries means exactly one slice (2 × 1 + 1). That case uses the ABg
        ' creation mode with A, B and g; two or more slices use ThetaPhi.
        If arc_Azimuth.Length = 3 Then
            mCandela.SetData(clsBSDFDistribute.CreationModes.ThetaABg, arc_Beta, arc_Azimuth, arc_Intensity, A, B, g, _
                             91, 361, betaNum, aziNum)
        Else
            mCandela.SetData(clsBSDFDistribute.CreationModes.ThetaPhi, arc_Beta, arc_Azimuth, arc_Intensity, _
                             91, 361, betaNum, aziNum)
        End If


    End Sub

    ''' <summary>
    ''' Sets the Y of the first control point whose X equals DataX within 1e-7, on the slice found
    ''' within 0.001 of Azimuth. It does nothing when no slice or point matches.
    ''' </summary>
    Public Sub UpdatePntData(ByVal Azimuth As Double, ByVal DataX As Double, ByVal DataY As Double)
        If mSliceData.Count = 0 Then Return

        Dim b_FindSlice As Boolean = False
        Dim oneSlice As clsSliceData
        For SAdapterID = 1 To mSliceData.Count
            oneSlice = mSliceData.Item(SAdapterID)
            If Abs(oneSlice.Azimuth - Azimuth) < 0.001 Then
                b_FindSlice = True
                Exit For
            End If
        Next SAdapterID
        If Not b_FindSlice Then Return

        Dim myData As Collection = oneSlice.CtrlPntCollection
        Dim currentData As PointF
        For myDataID = 1 To myData.Count
            Dim myObj = myData.Item(myDataID)
            ' PointF is a value type, so currentData is a copy. Changing its Y does nothing to the
            ' stored item until it is written back into the collection.
            currentData = CType(myObj, PointF)
            If Math.Abs(DataX - currentData.X) < 0.0000001 Then
                currentData.Y = DataY
                myData.Remove(myDataID)
                ' Reinserts the point at the index it was removed from, keeping the point
                ' order unchanged.
                If myDataID > myData.Count Then
                    myData.Add(currentData, CStr(myDataID))
                Else
                    myData.Add(currentData, CStr(myDataID), myDataID)
                End If
                Return
            End If
        Next myDataID

    End Sub

    ''' <summary> Add: 9/16/2014 </summary>
    ''' <param name="Azimuth"></param>
    ''' <param name="DataX"></param>
    ''' <returns></returns>
    ''' <remarks>檢查所給定的 切面及 Theta(DataX) 是否在fbd zone之內</remarks>
    Public Function ChkPntData_FbdZone(ByVal Azimuth As Double, ByVal DataX As Double)
        ' Returns a boxed Boolean: True when DataX lies inside, bounds included, either the
        ' forward or the backward forbidden range of the slice found within 0.001 of Azimuth. A
        ' range is ignored unless both of its bounds lie within -90 to 90. So bounds of -10 to 5
        ' with DataX 5 give True, while bounds of -100 to 5 are skipped.
        If mSliceData.Count = 0 Then Return False

        Dim b_FindSlice As Boolean = False
        Dim oneSlice As clsSliceData
        For SAdapterID = 1 To mSliceData.Count
            oneSlice = mSliceData.Item(SAdapterID)
            If Abs(oneSlice.Azimuth - Azimuth) < 0.001 Then
                b_FindSlice = True
                Exit For
            End If
        Next SAdapterID
        If Not b_FindSlice Then Return False

        If oneSlice.FbdLBound_Fwd >= -90.0 And oneSlice.FbdUBound_Fwd <= 90.0 Then
            If DataX <= oneSlice.FbdUBound_Fwd And DataX >= oneSlice.FbdLBound_Fwd Then
                Return True
            End If
        End If
        If oneSlice.FbdLBound_Bck >= -90.0 And oneSlice.FbdUBound_Bck <= 90.0 Then
            If DataX <= oneSlice.FbdUBound_Bck And DataX >= oneSlice.FbdLBound_Bck Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <remarks>Difficult to solve and mo need to create
    ''' it is only a support function for AddChartAdapter when in copy mode.
    ''' Add: 10/20/2014</remarks>
    Public Function Clone() As clsSphereData

        ' The round trip through BinaryFormatter gives a deep copy, so the clone's slices and
        ' distributions are separate objects from this instance's.
        Dim BinForm As New BinaryFormatter
        Dim MStream As New System.IO.MemoryStream
        BinForm.Serialize(MStream, Me)
        ' The stream is rewound because Deserialize reads from the current position, which is the
        ' end after Serialize.
        MStream.Position = 0

        Return CType(BinForm.Deserialize(MStream), clsSphereData)

    End Function

#End Region

End Class
