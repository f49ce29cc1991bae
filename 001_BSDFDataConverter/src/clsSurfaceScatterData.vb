<Serializable()> _
Public Class clsSurfaceScatterData
    Private mSphereData As Collection = New Collection
    Private mNumOfSphereData As Integer = 0

    'get angle list of the incidnent angle belong to input B/BRDF data [Rotation Angle, Tile Angle]=[Theta, Phi] in degree
    'if mSphereData = 0 then function will return nothing
    Public Function GetIncAngle_INC() As Double()
        ' Returns each distinct incident angle once, in first-seen order. Angles within 0.001 of
        ' one already listed count as the same angle.
        If mSphereData.Count = 0 Then Return Nothing
        Dim IncAngle() As Double
        Dim Cnt1 As Integer = -1
        For iSph As Integer = 1 To mSphereData.Count
            Dim sphere As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            If Cnt1 = -1 Then
                Cnt1 += 1
                ReDim IncAngle(Cnt1)
                IncAngle(Cnt1) = sphere.IncidentAngle_Inc
            Else
                Dim FlagExist As Boolean = False
                For cnt As Integer = 0 To Cnt1
                    ' Matching uses a tolerance rather than equality, so 30.0 and 30.0004 collapse
                    ' into one entry.
                    If Math.Abs(sphere.IncidentAngle_Inc - IncAngle(cnt)) < 0.001 Then FlagExist = True
                Next
                If FlagExist = False Then
                    Cnt1 += 1
                    ReDim Preserve IncAngle(Cnt1)
                    IncAngle(Cnt1) = sphere.IncidentAngle_Inc
                End If
            End If
        Next

        GetIncAngle_INC = IncAngle
    End Function

    'get angle list of the azimuth angle belong to input B/BRDF data [Rotation Angle, Tile Angle]=[Theta, Phi] in degree
    'if mSphereData = 0 then function will return nothing
    Public Function GetAziAngle_INC(ByVal IncAngle As Double) As Double()
        If mSphereData.Count = 0 Then Return Nothing
        Dim AziAngle() As Double
        Dim Cnt1 As Integer = -1
        For iSph As Integer = 1 To mSphereData.Count
            Dim sphere As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            ' Only spheres whose incident angle is within 0.001 of IncAngle contribute. Their
            ' azimuths are deduplicated with the same tolerance.
            If -0.001 < sphere.IncidentAngle_Inc - IncAngle AndAlso sphere.IncidentAngle_Inc - IncAngle < 0.001 Then
                If Cnt1 = -1 Then
                    Cnt1 += 1
                    ReDim AziAngle(Cnt1)
                    AziAngle(Cnt1) = sphere.AzimuthAngle_Inc
                Else
                    Dim FlagExist As Boolean = False
                    For cnt As Integer = 0 To Cnt1
                        If Math.Abs(sphere.AzimuthAngle_Inc - AziAngle(cnt)) < 0.001 Then FlagExist = True
                    Next
                    If FlagExist = False Then
                        Cnt1 += 1
                        ReDim Preserve AziAngle(Cnt1)
                        AziAngle(Cnt1) = sphere.AzimuthAngle_Inc
                    End If
                End If
            End If
        Next

        ' Also returns Nothing when data exists but no sphere matches IncAngle.
        If Cnt1 = -1 Then Return Nothing
        GetAziAngle_INC = AziAngle
    End Function

    'return the number of sphere data belong to this instance
    Public Property NumOfSphereData() As Integer
        Get
            ' This counter is kept apart from mSphereData.Count. AddSphere, RemoveSphere and
            ' ClearSphereData keep the two in step.
            NumOfSphereData = mNumOfSphereData
        End Get
        Set(ByVal value As Integer)
            Me.mNumOfSphereData = value
        End Set
    End Property

    'get the specific sphere data from mSphereData
    'Variable "SliceID" means the number of added sequence
    Public Function SphereData(ByVal SliceID As Integer) As clsSphereData
        ' SliceID is a 1-based position, as Collection uses. Positions shift when AddSphere
        ' replaces an entry or RemoveSphere drops one.
        If SliceID <= mSphereData.Count Then
            Dim sphere As clsSphereData = mSphereData.Item(SliceID)
            Return sphere
        Else
            Return Nothing
        End If
    End Function

    'Get the specific Sphere data from mSphereData via [Rotation Angle, Tile Angle]=[Theta, Phi] in degree
    'When input parameter "IncAngle" or "AziAngle_Inc" is the only one to locate the collection, you will get the first Sphere datasheet.
    Public Function SphereData(ByVal IncAngle As Double, ByVal AziAngle_Inc As Double) As clsSphereData
        If mSphereData.Count = 0 Then Return Nothing
        ' Returns the first sphere that matches both angles within 0.001.
        For iSph As Integer = 1 To mSphereData.Count
            Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            If -0.001 < b.IncidentAngle_Inc - IncAngle AndAlso b.IncidentAngle_Inc - IncAngle < 0.001 AndAlso _
               -0.001 < b.AzimuthAngle_Inc - AziAngle_Inc AndAlso b.AzimuthAngle_Inc - AziAngle_Inc < 0.001 Then
                Return b
            End If
        Next
        Return Nothing
    End Function

    'Get the specific sphere data from mSphere collection via sphere name.
    Public Function SphereData(ByVal Str_Name As String) As clsSphereData
        If mSphereData.Count = 0 Then Return Nothing
        For iSph As Integer = 1 To mSphereData.Count
            Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            ' The first exact name match wins.
            If Str_Name = b.Name Then Return b
        Next
        Return Nothing
    End Function

    'Add new sphere data into the collection, replacing the one with the same incident angles.
    Public Sub AddSphere(ByVal NewSphere As clsSphereData)
        If mSphereData.Count = 0 Then
            mSphereData.Add(NewSphere)
            mNumOfSphereData = 1
        Else
            ' A sphere matching both incident angles within 0.001 is replaced. The old one is
            ' removed and the new one is appended at the end, so its position changes while the
            ' count stays the same.
            For iSph As Integer = 1 To mSphereData.Count
                Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
                If Math.Abs(b.IncidentAngle_Inc - NewSphere.IncidentAngle_Inc) < 0.001 AndAlso _
                   Math.Abs(b.AzimuthAngle_Inc - NewSphere.AzimuthAngle_Inc) < 0.001 Then
                    ' Returning right after Remove keeps the loop from reading past the shrunken
                    ' collection.
                    mSphereData.Remove(iSph)
                    mSphereData.Add(NewSphere)
                    Return
                End If
            Next

            mSphereData.Add(NewSphere)
            mNumOfSphereData += 1
        End If
    End Sub

    'Remove a sphere data the one of input from mSphereData via [Rotation Angle, Tile Angle]=[Theta, Phi] in degree
    Public Sub RemoveSphere(ByVal IncAngle As Double, ByVal AziAngle_Inc As Double)
        If mSphereData.Count = 0 Then
            mNumOfSphereData = 0
            Exit Sub
        End If

        ' Only the first match is removed. Exit Sub follows Remove, so the loop never runs on with
        ' a stale bound.
        For iSph As Integer = 1 To mSphereData.Count
            Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            If -0.001 < b.IncidentAngle_Inc - IncAngle AndAlso b.IncidentAngle_Inc - IncAngle < 0.001 AndAlso _
               -0.001 < b.AzimuthAngle_Inc - AziAngle_Inc AndAlso b.AzimuthAngle_Inc - AziAngle_Inc < 0.001 Then
                mSphereData.Remove(iSph)
                mNumOfSphereData -= 1
                Exit Sub
            End If
        Next
    End Sub

    'clear all sphere datasheet from memory.
    Public Sub ClearSphereData()
        mSphereData.Clear()
        mNumOfSphereData = 0
    End Sub

    Public Shared Function DataTypeConvertion(ByVal d As PointF, ByVal OriginDataType As clsSphereData.DataTypes, ByVal TargetDataType As clsSphereData.DataTypes) As PointF
        ' Y is scaled by the cosine of |X| in degrees. BSDF to another type multiplies, and any
        ' non-BSDF origin divides. For example, with X = 60 the cosine is 0.5, so BSDF Y = 2
        ' becomes 1, and 1 converts back to 2.
        If OriginDataType = TargetDataType Then Return d

        If OriginDataType = clsSphereData.DataTypes.BSDF Then
            DataTypeConvertion = New PointF(d.X, CSng(d.Y * Math.Cos(Math.PI * Math.Abs(d.X) / 180)))
        Else
            Dim a As Double = Math.Cos(Math.PI * Math.Abs(d.X) / 180)
            ' Near ±90 the cosine vanishes (cos 90° in Double is about 6e-17), so Y is set to 0
            ' instead of dividing.
            If Math.Abs(a) < 0.0000001 Then
                DataTypeConvertion = New PointF(d.X, 0.0!)
            Else
                DataTypeConvertion = New PointF(d.X, CSng(d.Y / Math.Cos(Math.PI * Math.Abs(d.X) / 180)))
            End If
        End If
    End Function

    'add a Sphere data via process the data type (BSDF <-> BTDF)
    'input data is depends on the other sphere data and that change the datatype of origin sphere input data
    'when we change the data type of the input data that is stroed as BSDF to BTDF,we have to verify the existance of the spike point (half retro-reflection beam in reversible)
    Public Sub AddSphereWithDataProcess_Fbd(ByVal OriginSphere As clsSphereData, ByVal Range_Fwd As Double, ByVal Range_Bck As Double, Optional ByVal NewDataType As clsSphereData.DataTypes = clsSphereData.DataTypes.BSDF)

        ' The new sphere keeps the origin's incident angles. AddSphere at the end therefore
        ' replaces the origin if it is stored in this instance.
        Dim SetSphere As clsSphereData = New clsSphereData(OriginSphere.IncidentAngle_Inc, OriginSphere.AzimuthAngle_Inc)
        SetSphere.RawDataType = NewDataType

        For iAzi As Integer = 0 To UBound(OriginSphere.GetAzimuth)
            Dim Slice As clsSliceData = New clsSliceData(OriginSphere.GetAzimuth(iAzi))
            ' Starting with one element lets ReDim Preserve grow from index 0. If the origin slice
            ' has no control points, InputX stays the single entry 0.
            Dim InputX() As Double = New Double(0) {}
            Dim InputY() As Double = New Double(0) {}

            Dim n As Integer = 0
            ' SliceObj is the same object as Slice, so setting its collection sets Slice's.
            ' Setting SliceObj to Nothing later only drops this second reference.
            Dim SliceObj As clsSliceData = Slice
            If OriginSphere.Slice(OriginSphere.GetAzimuth(iAzi)).CtrlPntCollection.Count > 0 Then
                'duplicate the control points data into new Ctrlpnt collection and change the data type 
                'by the NewDatatype. this action used theExtrapolation function 
                Dim NewCtrlPnts As Collection = New Collection
                If IsNothing(NewCtrlPnts) = False Then NewCtrlPnts.Clear()
                For iCtrlPnt As Integer = 1 To OriginSphere.Slice(OriginSphere.GetAzimuth(iAzi)).CtrlPntCollection.Count
                    Dim pnt As PointF = CType(OriginSphere.Slice(OriginSphere.GetAzimuth(iAzi)).CtrlPntCollection.Item(iCtrlPnt), PointF)
                    ' The first point becomes a zero-valued endpoint at -90. If it was not already
                    ' at -90, it is kept as well, subject to the forbidden check. With a single
                    ' control point only this branch runs, so no 90 endpoint is added.
                    If iCtrlPnt = 1 Then
                        If System.Math.Abs(pnt.X - (-90)) > 0.0001 Then
                            Dim NewPnt As PointF = New PointF(-90, 0.0) 'increase new control point thate is zero relfection point in the 3pi sphere
                            NewCtrlPnts.Add(NewPnt)

                            ReDim Preserve InputX(n)
                            InputX(n) = NewPnt.X
                            n = n + 1

                            'exception the leftest point (-90 degree Value) of the original control point 
                            'by the forbbiden area and replace to new control point list
                            If Range_Fwd = 0 And Range_Bck = 0 Then
                                NewCtrlPnts.Add(pnt)
                            Else
                                ' A point is dropped if it lies inside either cone, but its X
                                ' still goes into InputX below.
                                If ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Fwd, Range_Fwd, pnt, OriginSphere.GetAzimuth(iAzi)) = False And _
                                   ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Bck, Range_Bck, pnt, OriginSphere.GetAzimuth(iAzi)) = False Then
                                    NewCtrlPnts.Add(pnt)
                                End If
                            End If

                            ReDim Preserve InputX(n)
                            InputX(n) = pnt.X
                            n = n + 1

                        Else
                            Dim ExistPnt As PointF = New PointF(-90, 0.0) 'replace to new control point
                            NewCtrlPnts.Add(ExistPnt)
                            ReDim Preserve InputX(n)
                            InputX(n) = ExistPnt.X
                            n = n + 1
                        End If
                    ElseIf iCtrlPnt = OriginSphere.Slice(OriginSphere.GetAzimuth(iAzi)).CtrlPntCollection.Count Then
                        'End point
                        If System.Math.Abs(pnt.X - 90) > 0.0001 Then

                            'exception the rightest point (90 degree Value) of the original control point 
                            'by the forbbiden area and replace to new control point list
                            If Range_Fwd = 0 And Range_Bck = 0 Then
                                NewCtrlPnts.Add(pnt)
                            Else
                                If ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Fwd, Range_Fwd, pnt, OriginSphere.GetAzimuth(iAzi)) = False And _
                                   ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Bck, Range_Bck, pnt, OriginSphere.GetAzimuth(iAzi)) = False Then
                                    NewCtrlPnts.Add(pnt)
                                End If
                            End If

                            ' The last X is recorded before the appended 90 endpoint, so InputX
                            ' follows the same order as the points.
                            ReDim Preserve InputX(n)
                            InputX(n) = pnt.X
                            n = n + 1

                            Dim NewPnt As PointF = New PointF(90, 0.0) 'increase new control point thate is zero relfection point in the 3pi sphere
                            NewCtrlPnts.Add(NewPnt)

                            ReDim Preserve InputX(n)
                            InputX(n) = NewPnt.X
                            n = n + 1
                        Else
                            Dim ExistPnt As PointF = New PointF(90, 0.0) 'replace to new control point
                            NewCtrlPnts.Add(ExistPnt)
                            ReDim Preserve InputX(n)
                            InputX(n) = ExistPnt.X
                            n = n + 1
                        End If
                    Else
                        ' Interior X positions always enter InputX, even when the point itself is
                        ' dropped, so the rebuilt slice keeps every original X.
                        ReDim Preserve InputX(n)
                        InputX(n) = pnt.X
                        n = n + 1

                        'exception the point of the original control point 
                        'by the forbbiden area and replace to new control point list
                        If Range_Fwd = 0 And Range_Bck = 0 Then
                            NewCtrlPnts.Add(pnt)
                        Else
                            If ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Fwd, Range_Fwd, pnt, OriginSphere.GetAzimuth(iAzi)) = False And _
                               ForbiddenAreaCheck(OriginSphere.ForbiddenVector_Bck, Range_Bck, pnt, OriginSphere.GetAzimuth(iAzi)) = False Then
                                NewCtrlPnts.Add(pnt)
                            End If
                        End If
                    End If
                Next

                SliceObj.CtrlPntCollection = NewCtrlPnts
            End If
            SliceObj = Nothing

            ' CalculateLinear2 runs while the slice holds only the filtered points. The store loop
            ' below then reads InputY at every index of InputX.
            Slice.CalculateLinear2(InputX, InputY) 'replace data with type-shift to new data collection for control point

            ' This clears the same collection built above. It is then refilled with one converted
            ' point per InputX entry.
            Slice.CtrlPntCollection.Clear()
            For iStore As Integer = 0 To UBound(InputX)
                Dim d As PointF = New PointF(InputX(iStore), InputY(iStore))
                ' Conversion happens after CalculateLinear2, so that call sees values in the
                ' origin's data type.
                d = DataTypeConvertion(d, OriginSphere.RawDataType, NewDataType)
                Slice.CtrlPntCollection.Add(d)
            Next

            ' The ±1e10 sentinels survive when the radius is 0 or no sampled angle falls in the
            ' zone, marking a slice without bounds.
            Dim Pnt_Lbound As Double = -10000000000
            Dim Pnt_Ubound As Double = +10000000000

            GetFbdBoundPnts_Slice(OriginSphere.ForbiddenVector_Fwd, Range_Fwd, Pnt_Lbound, Pnt_Ubound, OriginSphere.GetAzimuth(iAzi))
            Slice.FbdLBound_Fwd = Pnt_Lbound
            Slice.FbdUBound_Fwd = Pnt_Ubound

            Pnt_Lbound = -10000000000
            Pnt_Ubound = +10000000000
            GetFbdBoundPnts_Slice(OriginSphere.ForbiddenVector_Bck, Range_Bck, Pnt_Lbound, Pnt_Ubound, OriginSphere.GetAzimuth(iAzi))
            Slice.FbdLBound_Bck = Pnt_Lbound
            Slice.FbdUBound_Bck = Pnt_Ubound

            SetSphere.AddSlice(Slice)
        Next

        ' Only these scalar properties are carried over; the slices were rebuilt above.
        SetSphere.Name = OriginSphere.Name
        SetSphere.IntegrateValue_Expect_ABg = OriginSphere.IntegrateValue_Expect_ABg
        SetSphere.Value_A = OriginSphere.Value_A
        SetSphere.Value_B = OriginSphere.Value_B
        SetSphere.Value_g = OriginSphere.Value_g

        SetSphere.ForbiddenRadius_Fwd = Range_Fwd
        SetSphere.ForbiddenRadius_Bck = Range_Bck

        SetSphere.UpdateFbdVec_Fwd()
        SetSphere.UpdateFbdVec_Bck()

        Me.AddSphere(SetSphere)

        If Not Dialog_SaveFile_Table Is Nothing Then
            Dialog_SaveFile_Table.Close()
        End If

        If Not Dialog_SaveFile_ABg Is Nothing Then
            Dialog_SaveFile_ABg.Close()
        End If
    End Sub

    'style to evaluate  to want forbidden area range ( in degree unit )
    'the area is circle and locate on the vector direction that is forbidden vector from vector parameter "vec0"
    Public Sub GetFbdBoundPnts_Slice(ByVal vec0 As MathTool.struVector, ByVal r As Double, ByRef Pnt_Lbound As Double, ByRef Pnt_Ubound As Double, ByVal azi As Double)
        ' A zero radius leaves the caller's bounds untouched.
        If r = 0 Then Exit Sub

        Dim ChkPntCltn As New Collection
        Dim PntCck As Double
        ' Samples theta at whole degrees from -90 to 90 (181 samples). A zone narrower than 1° can
        ' fall between samples and yield no bounds.
        For iChk As Integer = 0 To 360 / 2
            PntCck = -90 + iChk
            If Me.ForbiddenAreaCheck(vec0, r, PntCck, azi) = True Then
                ChkPntCltn.Add(PntCck)
            End If
        Next

        If ChkPntCltn.Count = 0 Then
            Exit Sub
        End If

        ' Bounds lie one degree outside the first and last hit and are clamped to ±90. For
        ' example, hits at 20..30 give 19 and 31. Any gap between hits ends up inside the bounds.
        Pnt_Lbound = ChkPntCltn.Item(1) - 1
        Pnt_Ubound = ChkPntCltn.Item(ChkPntCltn.Count) + 1

        If Pnt_Ubound > 90 Then Pnt_Ubound = 90
        If Pnt_Lbound < (-90) Then Pnt_Lbound = -90
    End Sub

    'style to evaluate  to want forbidden area range ( in degree unit )
    'the area is circle and locate on the vector direction that is forbidden vector from vector parameter "vec0"
    Public Function ForbiddenAreaCheck(ByVal vec0 As MathTool.struVector, ByVal r As Double, ByVal ThetaDegree As Double, ByVal azi As Double) As Boolean
        Dim azi_deg, varTheta_deg As Double
        ' A negative theta is the same polar angle on the opposite azimuth (azi + 180), so one
        ' signed slice from -90 to 90 covers a full plane.
        If ThetaDegree < 0 Then
            varTheta_deg = System.Math.Abs(ThetaDegree)
            azi_deg = 180 + azi
        Else
            varTheta_deg = ThetaDegree
            azi_deg = azi
        End If

        Dim vec1 As MathTool.struVector
        ' vec1 is a unit vector, so Acos of vec0 * vec1 gives the angle between them only when
        ' vec0 also has unit length.
        vec1.X = System.Math.Sin(Math.PI * varTheta_deg / 180) * System.Math.Cos(Math.PI * azi_deg / 180)
        vec1.Y = System.Math.Sin(Math.PI * varTheta_deg / 180) * System.Math.Sin(Math.PI * azi_deg / 180)
        vec1.Z = System.Math.Cos(Math.PI * varTheta_deg / 180)

        Dim theta = System.Math.Acos(vec0 * vec1) * 180 / Math.PI
        ' The comparison is strict, so a point exactly r degrees away counts as outside.
        If theta < r Then
            Return True
        End If

        Return False
    End Function

    'style to evaluate  to want forbidden area range ( in degree unit )
    'the area is circle and locate on the vector direction that is forbidden vector from vector parameter "vec0"
    Public Function ForbiddenAreaCheck(ByVal vec0 As MathTool.struVector, ByVal r As Double, ByVal d As PointF, ByVal azi As Double) As Boolean
        ' This is the same test as the Double overload, taking the angle from d.X. Keep the two
        ' overloads in step.
        Dim azi_deg, varTheta_deg As Double
        If d.X < 0 Then
            varTheta_deg = System.Math.Abs(d.X)
            azi_deg = 180 + azi
        Else
            varTheta_deg = d.X
            azi_deg = azi
        End If

        Dim vec1 As MathTool.struVector
        vec1.X = System.Math.Sin(Math.PI * varTheta_deg / 180) * System.Math.Cos(Math.PI * azi_deg / 180)
        vec1.Y = System.Math.Sin(Math.PI * varTheta_deg / 180) * System.Math.Sin(Math.PI * azi_deg / 180)
        vec1.Z = System.Math.Cos(Math.PI * varTheta_deg / 180)

        Dim theta = System.Math.Acos(vec0 * vec1) * 180 / Math.PI
        If theta < r Then
            Return True
        End If

        Return False
    End Function

    'change the value of the data point on specific sphere datasheet
    'Via function input parameter [Rotation Angle, Tile Angle]=[Theta, Phi] in degree , Azimuth on sphere collection, and X-axis Value of point,
    'you may change the Y-axis value of point of which on specific sphere datasheet.
    'if the data you want is not existing on data collection, the function will do nothing to original datasheet
    Public Sub UpdateSingleData(ByVal Theta As Double, ByVal Phi As Double, ByVal SphereAzimuth As Double, ByVal DataX As Double, ByVal NewDataY As Double)
        If mSphereData.Count = 0 Then
            mNumOfSphereData = 0
            Exit Sub
        End If

        ' Only the first sphere within 0.001 of both angles is updated. No match leaves everything
        ' unchanged.
        For iSph As Integer = 1 To mSphereData.Count
            Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            If -0.001 < b.IncidentAngle_Inc - Theta AndAlso b.IncidentAngle_Inc - Theta < 0.001 AndAlso _
               -0.001 < b.AzimuthAngle_Inc - Phi AndAlso b.AzimuthAngle_Inc - Phi < 0.001 Then
                b.UpdatePntData(SphereAzimuth, DataX, NewDataY)
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns an Object holding a Boolean. Returns False
    ''' when no sphere matches.
    ''' </summary>
    Public Function ChkSingleData_FbdZone(ByVal Theta As Double, ByVal Phi As Double, ByVal SphereAzimuth As Double, ByVal DataX As Double)
        If mSphereData.Count = 0 Then
            mNumOfSphereData = 0
            Return False
        End If

        For iSph As Integer = 1 To mSphereData.Count
            Dim b As clsSphereData = CType(mSphereData.Item(iSph), clsSphereData)
            If -0.001 < b.IncidentAngle_Inc - Theta AndAlso b.IncidentAngle_Inc - Theta < 0.001 AndAlso _
               -0.001 < b.AzimuthAngle_Inc - Phi AndAlso b.AzimuthAngle_Inc - Phi < 0.001 Then
                Return b.ChkPntData_FbdZone(SphereAzimuth, DataX)
            End If
        Next

        Return False
    End Function

    Public Function Clone() As clsSurfaceScatterData
        ' Deep copy through BinaryFormatter. Every object reachable from this instance must be
        ' serializable.
        Dim objFormatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = _
            New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim objStream As System.IO.MemoryStream = New System.IO.MemoryStream()

        objFormatter.Serialize(objStream, Me)
        ' Rewind so Deserialize reads from the start of the stream.
        objStream.Position = 0

        Clone = CType(objFormatter.Deserialize(objStream), Global.BSDF_DataConverter.clsSurfaceScatterData)
    End Function


End Class
