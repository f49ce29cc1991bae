''' <summary>
''' Collects azimuth slices of an intensity curve and combines them into a candela distribution over
''' theta and phi. AddSlice, RemoveSlice and the two Slice lookups manage the collection, matching
''' slices by azimuth. MakeCandela sorts the azimuths and splines each slice. It scales each curve
''' so its centre sample equals the first slice's, then mirrors each curve's lower half to azimuth +
''' 180. The result is kept in Candela, which is Nothing until MakeCandela succeeds and is reset to
''' Nothing whenever it fails.
''' </summary>
<Serializable()> Public Class clsSphereData
    Private mSliceData As New Collection
    Private mCandela As clsCandelaDistribute
    Private mNormalIntensity As Double = 0
    Private mFlux(,) As Double  ' first index is theta, 2nd index is phi
    Private mTheta(), mPhi() As Double

    ReadOnly Property Candela() As clsCandelaDistribute
        Get
            Return mCandela
        End Get
    End Property

    Property NormalIntensity() As Double
        Get
            Return mNormalIntensity
        End Get
        Set(ByVal value As Double)
            mNormalIntensity = value
        End Set
    End Property

    ''' <summary>
    ''' Looks a slice up by 1-based position; an index past the end returns Nothing, while zero or a
    ''' negative index goes to Collection.Item, which throws.
    ''' </summary>
    Function Slice(ByVal SliceID As Integer) As clsSliceData
        Dim tmp As clsSliceData
        If SliceID <= mSliceData.Count Then
            tmp = mSliceData.Item(SliceID)
            Return tmp
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Azimuths are unique within 1e-6: a matching slice is replaced, and the new one goes to the
    ''' end, so the collection is in insertion order, not azimuth order.
    ''' </summary>
    Sub AddSlice(ByVal NewSlice As clsSliceData)
        Dim tmp As clsSliceData
        Dim i As Integer

        If mSliceData.Count = 0 Then
            mSliceData.Add(NewSlice)
        Else
            For i = 1 To mSliceData.Count
                tmp = mSliceData.Item(i)
                If Math.Abs(tmp.Azimuth - NewSlice.Azimuth) < 0.000001 Then
                    ' Removing inside the loop is harmless because the method exits straight
                    ' after.
                    mSliceData.Remove(i)
                    mSliceData.Add(NewSlice)
                    Exit Sub
                End If
            Next
            mSliceData.Add(NewSlice)
        End If
    End Sub

    Sub RemoveSlice(ByVal Azimuth As Double)
        Dim tmp As clsSliceData
        Dim i As Integer

        If mSliceData.Count = 0 Then
            Exit Sub
        Else
            For i = 1 To mSliceData.Count
                tmp = mSliceData.Item(i)
                If Math.Abs(tmp.Azimuth - Azimuth) < 0.000001 Then
                    mSliceData.Remove(i)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses a 0.001 tolerance, looser than the 1e-6 of AddSlice and RemoveSlice, and returns the
    ''' first slice that matches.
    ''' </summary>
    Function Slice(ByVal Azimuth As Double) As clsSliceData
        Dim i As Integer
        Dim tmp As clsSliceData
        Slice = Nothing
        If mSliceData.Count = 0 Then Return Nothing
        For i = 1 To mSliceData.Count
            tmp = mSliceData.Item(i)
            If Math.Abs(tmp.Azimuth - Azimuth) < 0.001 Then
                Slice = tmp
                Exit Function
            End If
        Next
    End Function

    Sub ClearSliceData()
        mSliceData.Clear()
    End Sub

    ''' <summary>
    ''' Azimuths come back in collection order, or Nothing when there are no slices.
    ''' </summary>
    Function GetAzimuth() As Double()
        Dim tmp As clsSliceData
        Dim i As Integer
        Dim Azimuth() As Double

        If mSliceData.Count = 0 Then Return Nothing
        ReDim Azimuth(mSliceData.Count - 1)
        For i = 1 To mSliceData.Count
            tmp = mSliceData.Item(i)
            Azimuth(i - 1) = tmp.Azimuth
        Next
        GetAzimuth = Azimuth
    End Function

    ' calculate out polar dist. of source.
    ' here the lambetian component is assumed to be removed
    ' and the controlpnt are fitted with cubic spline keeping
    ' maxima position and the maximum value.
    Sub MakeCandela()
        Dim tmp As clsSliceData
        Dim i, j, bnd As Integer
        Dim theta(), phi(), Flux(,) As Double
        Dim xs(), ys() As Double
        Dim Azimuth(), curMaxVal, GFactor As Double
        Dim PntNum As Integer

        If mSliceData.Count = 0 Then
            mCandela = Nothing
            Exit Sub
        End If

        tmp = Me.Slice(1)
        ' Every slice needs three points for the spline; the first is checked here, the rest below.
        If tmp.CtrlPntCollection.Count < 3 Then
            mCandela = Nothing
            Exit Sub
        End If

        ' 61 samples give a centre index of 30 with 30 samples on each side, so theta gets 31
        ' entries (0 to 30).
        PntNum = 60 + 1
        ReDim theta((PntNum - 1) / 2)
        ' With n slices phi has 2n + 1 columns: 0 to n-1 for the azimuths, n to 2n-1 for azimuth +
        ' 180, and 2n for 360; for example, 3 slices give 7 columns.
        ReDim phi(mSliceData.Count * 2)
        ReDim Flux(UBound(theta), UBound(phi))
        Azimuth = GetAzimuth()
        Array.Sort(Azimuth)
        GFactor = 1
        ' Slices are fetched by sorted azimuth, so the phi columns come out in ascending azimuth
        ' order.
        For i = 1 To mSliceData.Count
            tmp = Me.Slice(Azimuth(i - 1))
            If tmp.CtrlPntCollection.Count < 3 Then
                mCandela = Nothing
                Exit Sub
            End If
            Try
                tmp.CalculateSpline(xs, ys, PntNum)
            Catch ex As Exception
                mCandela = Nothing
                Exit Sub
            End Try
            bnd = (PntNum - 1) / 2
            ' The first slice sets the reference centre value and each later slice is scaled to
            ' match it; for example, a centre of 50 against a reference of 100 gives GFactor 2,
            ' and a zero centre leaves the slice unscaled.
            If i = 1 Then
                curMaxVal = ys(bnd)
            ElseIf ys(bnd) <> 0 Then
                GFactor = curMaxVal / ys(bnd)
            Else
                GFactor = 1
            End If
            ' Theta index j takes ys(30 + j), the curve from its centre upward, for this azimuth's
            ' column.
            For j = 0 To UBound(theta)
                Flux(j, i - 1) = GFactor * ys(bnd + j)
            Next
            ' The curve from its centre downward, ys(30 - j), fills the column 180 degrees further
            ' round.
            For j = 0 To UBound(theta)
                Flux(j, CLng(UBound(phi) / 2 + i - 1)) = _
                                                GFactor * ys(bnd - j)
            Next
            phi(i - 1) = tmp.Azimuth
            phi(CLng(UBound(phi) / 2 + i - 1)) = 180 + tmp.Azimuth
        Next
        ' The closing 360 column repeats column 0 so that the distribution wraps around in phi.
        phi(UBound(phi)) = 360
        For j = 0 To UBound(theta)
            Flux(j, UBound(phi)) = Flux(j, 0)
        Next

        ' Theta values come from the last slice's xs, the only one still held; every slice is
        ' sampled with the same PntNum.
        For j = 0 To UBound(theta)
            theta(j) = xs(CLng((PntNum - 1) / 2 + j))
        Next
        mCandela = New clsCandelaDistribute(Flux, theta, phi, "source", _
                                                              19, 73)
    End Sub
End Class
