Imports System.IO
Imports BSDF_DataConverter.GlobalVariables
Imports MathTool
Partial Module subroutine
#Region "Support additional measured data format"
    ''' <summary>
    ''' Reads one measured block in the OPTIS-style layout. It starts after skipping lineNum lines.
    ''' A header line gives RowN and CloN. Next come CloN horizontal angles. Then come RowN rows,
    ''' and each row holds a vertical angle followed by its values. Results go into the three ByRef
    ''' arrays, and lineNum is advanced past every line consumed so the caller can continue from
    ''' there. The file must hold at least the counted numbers, because no loop checks for end of
    ''' file.
    ''' </summary>
    Private Sub GetMeasuredData_EachIncAng_OPTIS(ByVal FilePath As String, ByRef lineNum As Integer, ByRef HorizontalAngleList() As Double, ByRef VerticalAngList() As Double, ByRef CandelaData(,) As Double)

        ' Scratch buffer shared by the header-angle read and every row read. It grows one slot at
        ' a time with ReDim Preserve and is never shrunk. Slots past the current cntElement can
        ' hold values from an earlier row, but only indices below cntElement are read.
        Dim Data() As Double
        Using sr1 As New IO.StreamReader(FilePath)
        ' These lines are skipped without counting, because lineNum already includes them; only
        ' the ReadLine calls below increment it.
        For i As Integer = 0 To lineNum - 1 Step 1
            sr1.ReadLine()
        Next


        Dim RowN As Integer 'theta-dir division
        Dim CloN As Integer 'phi-dir division


        Dim sTmpData As String
        Dim arrayData() As String
        Dim element As Integer


        sTmpData = sr1.ReadLine
        lineNum += 1
        ' The header is split on single spaces without RemoveRedundantSpace, so RowN and CloN must
        ' be its first two tokens with no leading space. The implicit string-to-Integer conversion
        ' throws if they are not numeric.
        RowN = sTmpData.Split(" ")(0)
        CloN = sTmpData.Split(" ")(1)


        Dim cntElement As Integer

        cntElement = 0
        ' Collects exactly CloN numbers across as many lines as needed. Once the count is reached,
        ' Exit Do leaves the rest of that line unread, because the next read always starts with a
        ' fresh ReadLine.
        Do
            sTmpData = RemoveRedundantSpace(sr1.ReadLine, True, True)

            arrayData = sTmpData.Split(" ")

            'arrayDataを読み込み
            lineNum += 1
            For i As Integer = 0 To UBound(arrayData) Step 1
                ' Consecutive or trailing separators produce empty tokens; skipping them keeps
                ' empty strings out of _CDbl.
                If arrayData(i) = "" Then

                Else
                    ReDim Preserve Data(cntElement)

                    Data(cntElement) = _CDbl(arrayData(i))
                    cntElement += 1

                    If cntElement = CloN Then
                        Exit Do
                    End If
                End If
            Next
        Loop


        '水平角に対する配列の領域を確保
        ReDim HorizontalAngleList(0 To cntElement - 1)

        'Dataの中身をHorizontalAngleListに移動
        For i As Integer = 0 To cntElement - 1 Step 1
            HorizontalAngleList(i) = Data(i)
        Next

        ' The last horizontal angle chooses how the azimuth range is stored. A value of 360 is
        ' trimmed. A value between 180 and 360 is kept as is. A value of 180 or one between 0 and
        ' 180 is mirrored to 360. A last angle of 0, or one above 360, matches no branch, leaving
        ' CandelaData and VerticalAngList as passed in.
        If HorizontalAngleList(UBound(HorizontalAngleList)) = 360 Then

            ''cntElement個の水平角・天頂角が読み込まれた(1つは天頂角の値なので実際は-1).
            ''CloNだった変数を cntElement まで縮める
            CloN -= 1
            ' Dropping the trailing 360 entry leaves CloN distinct azimuths. The reduced CloN also
            ' sizes the first dimension of CandelaData.
            ReDim Preserve HorizontalAngleList(0 To CloN - 1)


            ReDim Preserve CandelaData(0 To CloN - 1, 0 To RowN - 1)
            For i As Integer = 0 To RowN - 1 Step 1
                cntElement = 0
                ' Each row needs CloN + 1 numbers: Data(0) is the vertical angle and Data(1..CloN)
                ' are the values for each horizontal angle. They land in CandelaData(horizontal
                ' index, vertical index). With CloN already reduced, only the first CloN values
                ' after the vertical angle are taken.
                Do
                    sTmpData = RemoveRedundantSpace(sr1.ReadLine, True, True)
                    arrayData = sTmpData.Split(" ")
                    '受け取ったデータのあるLineナンバーをインクリメント
                    lineNum += 1
                    For ii As Integer = 0 To UBound(arrayData) Step 1
                        If arrayData(ii) = "" Then
                            'do nothing
                        Else
                            ReDim Preserve Data(cntElement)
                            Data(cntElement) = _CDbl(arrayData(ii))
                            cntElement += 1
                        End If
                        '配列への値の要素数がカウントNで読み込んだ天頂角の数-1になったら
                        If cntElement = CloN + 1 Then
                            Exit Do
                        End If
                    Next
                Loop

                ReDim Preserve VerticalAngList(0 To i)
                VerticalAngList(i) = Data(0)

                For j As Integer = 1 To CloN Step 1
                    CandelaData(j - 1, i) = Data(j)
                Next

            Next

        ElseIf HorizontalAngleList(UBound(HorizontalAngleList)) < 360 And HorizontalAngleList(UBound(HorizontalAngleList)) > 180 Then
            ' Between 180 and 360 the measured azimuths are stored unchanged, one column per
            ' horizontal angle.
            ReDim Preserve CandelaData(0 To CloN - 1, 0 To RowN - 1)
            For i As Integer = 0 To RowN - 1 Step 1
                cntElement = 0
                Do
                    sTmpData = RemoveRedundantSpace(sr1.ReadLine, True, True)
                    arrayData = sTmpData.Split(" ")

                    '受け取ったデータのあるLineナンバーをインクリメント
                    lineNum += 1
                    For ii As Integer = 0 To UBound(arrayData) Step 1
                        If arrayData(ii) = "" Then

                        Else
                            ReDim Preserve Data(cntElement)

                            Data(cntElement) = _CDbl(arrayData(ii))
                            cntElement += 1
                        End If
                        '配列への値の要素数がカウントNで読み込んだ天頂角が"水平0度(先頭要素)+天頂角(6個)=計7個"になったら
                        If cntElement = CloN + 1 Then
                            Exit Do
                        End If
                    Next
                Loop

                ReDim Preserve VerticalAngList(0 To i)
                VerticalAngList(i) = Data(0)

                For j As Integer = 1 To CloN Step 1
                    CandelaData(j - 1, i) = Data(j)
                Next
            Next

        ElseIf HorizontalAngleList(UBound(HorizontalAngleList)) = 180 Then
            ' Mirrors a 0..180 range onto 0..360 without repeating 180. For example, CloN = 3 with
            ' angles 0, 90, 180 gives 4 slots; i = 1 writes slot 3 = 270 and i = 2 rewrites slot 2
            ' = 180, giving 0, 90, 180, 270.
            ReDim Preserve HorizontalAngleList(0 To 2 * (CloN - 1) - 1)
            For i As Integer = 1 To CloN - 1 Step 1
                HorizontalAngleList(2 * (CloN - 1) - i) = 360 - HorizontalAngleList(i)
            Next

            ReDim Preserve CandelaData(0 To 2 * (CloN - 1) - 1, 0 To RowN - 1)

            For i As Integer = 0 To RowN - 1
                cntElement = 0
                Do
                    sTmpData = RemoveRedundantSpace(sr1.ReadLine, True, True)
                    arrayData = sTmpData.Split(" ")

                    '受け取ったデータのあるLineナンバーをインクリメント
                    lineNum += 1
                    For ii As Integer = 0 To UBound(arrayData) Step 1
                        If arrayData(ii) = "" Then

                        Else
                            ReDim Preserve Data(cntElement)
                            Data(cntElement) = _CDbl(arrayData(ii))
                            cntElement += 1
                        End If
                        '配列への値の要素数がカウントNで読み込んだ天頂角が"水平0度(先頭要素)+天頂角(6個)=計7個"になったら
                        If cntElement = CloN + 1 Then
                            Exit Do
                        End If
                    Next
                Loop
                ReDim Preserve VerticalAngList(0 To i)
                VerticalAngList(i) = Data(0)

                For j As Integer = 1 To CloN Step 1
                    ' The 0 and 180 columns have no mirror partner. Every other column j is copied
                    ' to index 2(CloN-1)-1-(j-2). With CloN = 3, j = 2 (90) also fills index 3
                    ' (270).
                    If j = 1 Or j = CloN Then
                        CandelaData(j - 1, i) = Data(j)
                    Else
                        CandelaData(j - 1, i) = Data(j)
                        CandelaData(2 * (CloN - 1) - 1 - (j - 2), i) = Data(j)
                    End If
                Next
            Next

        ElseIf HorizontalAngleList(UBound(HorizontalAngleList)) < 180 And HorizontalAngleList(UBound(HorizontalAngleList)) > 0 Then
            ' When the last angle is below 180, that angle is also mirrored. For example, 0, 45,
            ' 90 with CloN = 3 gives 5 slots: i = 1 sets slot 4 = 315 and i = 2 sets slot 3 = 270,
            ' giving 0, 45, 90, 270, 315.
            ReDim Preserve HorizontalAngleList(0 To 2 * (CloN - 1))

            For i As Integer = 1 To CloN - 1
                HorizontalAngleList(2 * (CloN - 1) - (i - 1)) = 360 - HorizontalAngleList(i)
            Next

            ReDim Preserve CandelaData(0 To 2 * (CloN - 1), 0 To RowN - 1)

            For i As Integer = 0 To RowN - 1
                cntElement = 0
                Do

                    sTmpData = RemoveRedundantSpace(sr1.ReadLine, True, True)
                    arrayData = sTmpData.Split(" ")

                    '受け取ったデータのあるLineナンバーをインクリメント
                    lineNum += 1
                    For ii As Integer = 0 To UBound(arrayData) Step 1
                        If arrayData(ii) = "" Then

                        Else
                            ReDim Preserve Data(cntElement)

                            Data(cntElement) = _CDbl(arrayData(ii))
                            cntElement += 1
                        End If
                        '配列への値の要素数がカウントNで読み込んだ天頂角が"水平0度(先頭要素)+天頂角(6個)=計7個"になったら
                        If cntElement = CloN + 1 Then
                            Exit Do
                        End If
                    Next
                Loop
                ReDim Preserve VerticalAngList(0 To i)
                VerticalAngList(i) = Data(0)

                For j As Integer = 1 To CloN Step 1
                    ' Only the 0 column is left unmirrored here. Column j also goes to index
                    ' 2(CloN-1)-(j-2); with CloN = 3, j = 2 fills 4 and j = 3 fills 3.
                    If j = 1 Then
                        CandelaData(j - 1, i) = Data(j)
                    Else
                        CandelaData(j - 1, i) = Data(j)
                        CandelaData(2 * (CloN - 1) - (j - 2), i) = Data(j)
                    End If
                Next

            Next
        End If
        sr1.Close()

        End Using
    End Sub

#End Region


    '#####################################################
    '# Sub
    '#####################################################
    Sub GetThetaPhi_RC2OC(ByVal Theta_VecZenith As Double, ByVal Phi_VecZenith As Double, ByVal Theta_RC As Double, ByVal Phi_RC As Double,
                          ByRef Theta_OC As Double, ByRef Phi_OC As Double)
        'Angle between Rotated Coordinate and Original Coordinate
        '1.RCのZ軸を(Theta_VecZenith, Phi_VecZenith)の方向ベクトルとする
        '2.RCでのTheta_RC, Phi_RC方向の単位ベクトルを計算する.
        '3.1で定義した素ベクトルをOCで表現(内積)する.

        Dim theta_Z As Double = 0 + Theta_VecZenith
        Dim phi_Z As Double = 0 + Phi_VecZenith


        ' NORM_VEC is the unit direction at polar angle theta_Z and azimuth phi_Z, in degrees,
        ' measured from +Z.
        Dim NORM_VEC As New struVector
        NORM_VEC.X = Math.Sin(theta_Z * Math.PI / 180) * Math.Cos(phi_Z * Math.PI / 180)
        NORM_VEC.Y = Math.Sin(theta_Z * Math.PI / 180) * Math.Sin(phi_Z * Math.PI / 180)
        NORM_VEC.Z = Math.Cos(theta_Z * Math.PI / 180)
        '法線ベクトルを単位ベクトルにする(たぶん不要)
        NORM_VEC.Normalize()


        'NORM_VECと垂直な(Z軸)ベクトルを生成する
        'とりあず、NORM_VECのtheta_Z方向で計算
        Dim theta_P As Double = 90 + Theta_VecZenith
        ' Adding 90 to theta in the same azimuth plane makes V_VEC perpendicular to NORM_VEC.
        ' Their dot product reduces to cos(theta)cos(theta+90) + sin(theta)sin(theta+90) = cos 90
        ' = 0.
        Dim phi_P As Double = 0 + Phi_VecZenith
        Dim V_VEC As New struVector
        V_VEC.X = Math.Sin(theta_P * Math.PI / 180) * Math.Cos(phi_P * Math.PI / 180)
        V_VEC.Y = Math.Sin(theta_P * Math.PI / 180) * Math.Sin(phi_P * Math.PI / 180)
        V_VEC.Z = Math.Cos(theta_P * Math.PI / 180)
        '求めたZ軸のベクトル(V_VEC)を単位ベクトルにする
        V_VEC.Normalize()

        'ベクトルNORM_VECとベクトルV_VECとのなす角を
        'RC方向 Theta_RC, Phi_RC 回転させたものをNew_RC_VECとする.
        Dim rotatedVec_RC As struVector
        Dim Mat_RC As New clsMatrix1D(2)

        ' The resulting direction is already in original coordinates; only indices 0 to 2 of the
        ' result are read back into a vector.
        Mat_RC = Vector_Transform_Due2_NVec_UVec(NORM_VEC, V_VEC, Theta_RC, Phi_RC)
        rotatedVec_RC = New struVector(Mat_RC.Expression(0), Mat_RC.Expression(1), Mat_RC.Expression(2))


        'New_RC_VECをOCで表記する.
        Get_Polar_ThetaPhi_AngValue(rotatedVec_RC, Theta_OC, Phi_OC)

    End Sub


    ''' <summary>
    ''' Treats Up_Vec, Normal_Vec × Up_Vec and Normal_Vec as the local x, y and z axes. It maps the
    ''' local unit direction (ang_theta, ang_phi) back to original coordinates. For example,
    ''' ang_theta = 0 yields Normal_Vec, and ang_theta = 90 with ang_phi = 0 yields Up_Vec, up to
    ''' rounding.
    ''' </summary>
    Public Function Vector_Transform_Due2_NVec_UVec(ByVal Normal_Vec As struVector, ByVal Up_Vec As struVector, ByVal ang_theta As Double, ByVal ang_phi As Double) As clsMatrix1D
        'Up_Vecを移動後のUp_Vecとする.

        '   2つのベクトルに直行するVECを生成し, それを回転軸として, ang_thetaだけ回転させる.
        '           NORM_VEC と UP_VEC に直行するVECを生成し, それを回転軸として, transAng_theta だけ回転させる.
        Dim nor_v = New clsMatrix1D(Normal_Vec)
        Dim up_v = New clsMatrix1D(Up_Vec)
        Dim nX_v As New clsMatrix1D(struVector.Cross(New struVector(nor_v), New struVector(up_v)))

        'Ang0の大きさだけ回転変位行列で回転させる.
        Dim direct_rad = New clsMatrix1D(2)
        Dim TransMatrix = New clsMatrix2D(2, 2)

        direct_rad.Expression(0) = Math.Sin(ang_theta * Math.PI / 180) * Math.Cos(ang_phi * Math.PI / 180)
        direct_rad.Expression(1) = Math.Sin(ang_theta * Math.PI / 180) * Math.Sin(ang_phi * Math.PI / 180)
        direct_rad.Expression(2) = Math.Cos(ang_theta * Math.PI / 180)

        ' The three local axes fill the matrix as columns, so multiplying it by the local
        ' direction sums each axis weighted by that direction's components.
        TransMatrix.Expression(0, 0) = up_v.Expression(0)
        TransMatrix.Expression(1, 0) = up_v.Expression(1)
        TransMatrix.Expression(2, 0) = up_v.Expression(2)

        TransMatrix.Expression(0, 1) = nX_v.Expression(0)
        TransMatrix.Expression(1, 1) = nX_v.Expression(1)
        TransMatrix.Expression(2, 1) = nX_v.Expression(2)

        TransMatrix.Expression(0, 2) = nor_v.Expression(0)
        TransMatrix.Expression(1, 2) = nor_v.Expression(1)
        TransMatrix.Expression(2, 2) = nor_v.Expression(2)


        '求めたベクトルをOC(prgから表示している座標系)での結果として返す
        Return TransMatrix * direct_rad
    End Function


    Private Sub Get_Polar_ThetaPhi_AngValue(ByVal V0 As struVector, ByRef AngTheta As Double, ByRef AngPhi As Double)
        'VOへの変換は極角 theta, phi での表現を言っている
        '任意のVE→VO→VEnの変換におけるθφの値を求める.
        Dim Vec_Standard_direction As New struVector(0, 0, 1)

        ' Theta is the angle between V0 and +Z, converted from the radians that Angle is treated
        ' as returning.
        AngTheta = Rad2Deg(V0.Angle(Vec_Standard_direction))

        ' The quadrant branches work together with the +90 shift below to give the usual
        ' counter-clockwise azimuth from +X. When V0.X is 0 in the last branch, the Double
        ' division gives infinity, Atan gives 90, and the result is 270 - 90 = 180.
        If (V0.X >= 0 And V0.Y >= 0) Then
            If V0.X = 0 Then
                AngPhi = 360
            Else
                AngPhi = 270 + Rad2Deg(Math.Atan(Math.Abs(V0.Y / V0.X)))
            End If
        ElseIf (V0.X < 0 And V0.Y >= 0) Then
            AngPhi = 90 - Rad2Deg(Math.Atan(Math.Abs(V0.Y / V0.X)))
        ElseIf (V0.X < 0 And V0.Y < 0) Then
            AngPhi = 90 + Rad2Deg(Math.Atan(Math.Abs(V0.Y / V0.X)))
        Else
            AngPhi = 270 - Rad2Deg(Math.Atan(Math.Abs(V0.Y / V0.X)))
        End If


        ' Tracing a few inputs: (1,0,0) gives 270 + 90 = 360, wrapped to 0. (0,1,0) gives 360 + 90
        ' = 450, wrapped to 90. (1,1,0) gives 315 + 90 = 405, wrapped to 45. A vector along Z (X =
        ' Y = 0) comes out as 90.
        AngPhi = AngPhi + 90
        If AngPhi >= 360 Then
            AngPhi = AngPhi - 360
        End If
        If AngPhi >= 360 Then
            AngPhi = AngPhi - 360
        End If
    End Sub

    ''' <summary>
    ''' Scales each element by 0.017453, a five-digit factor, so results differ slightly from exact
    ''' conversion. The function has no As clause, so the array is returned typed as Object.
    ''' </summary>
    Function DegToRad(ByVal deg() As Double)
        Dim _rad(0 To UBound(deg)) As Double
        For i As Integer = 0 To UBound(deg) Step 1
            _rad(i) = deg(i) * 0.017453
        Next
        Return _rad
    End Function

    ''' <summary>
    ''' No As clause is given, so the Double result is returned typed as Object.
    ''' </summary>
    Private Function Rad2Deg(ByVal Rad As Double)
        Return Rad * 180 / Math.PI
    End Function


    ''' <summary>
    ''' Matching is case-insensitive via LCase, so "BRDF" and "brdf" both give BRDF. Any
    ''' unrecognised text maps to None, the same as "none".
    ''' </summary>
    Public Function GetSolveForCode(ByVal str As String) As SolveForCode
        Dim LowerStr As String = LCase(str)
        If LowerStr = "none" Then
            Return SolveForCode.None
        ElseIf LowerStr = "absorptance" Then
            Return SolveForCode.ABSO
        ElseIf LowerStr = "reflectance" Then
            Return SolveForCode.REFL
        ElseIf LowerStr = "transmittance" Then
            Return SolveForCode.TRAN
        ElseIf LowerStr = "brdf" Then
            Return SolveForCode.BRDF
        ElseIf LowerStr = "btdf" Then
            Return SolveForCode.BTDF
        Else
            Return SolveForCode.None
        End If
    End Function



    ''' <summary>
    ''' The decimal mark is swapped according to two global flags before CDbl parses with the
    ''' current culture. When both flags are True, commas become periods ("1,5" → "1.5"). When both
    ''' are False, periods become commas. Mixed flags leave the text unchanged.
    ''' </summary>
    Public Function _CDbl(ByVal str As String) As Double
        If USformatchk = True And LoadedFileInEuropeanDecimalFormat = True Then
            Return CDbl(Replace(str, ",", "."))
        ElseIf USformatchk = False And LoadedFileInEuropeanDecimalFormat = False Then
            Return CDbl(Replace(str, ".", ","))
        Else
            Return CDbl(str)
        End If
    End Function

End Module
