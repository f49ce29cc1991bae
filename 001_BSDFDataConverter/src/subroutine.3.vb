' Loads scattering measurements from two text formats into the shared sphere stores, then
' refreshes the angle-editing forms. Import_OxyTech reads a semicolon-separated table in three
' passes: the theta column, the azimuth header row and the value grid. It passes the grid to
' CoordinateTransform and builds one clsSphereData of slices from the result. Import_LTW turns
' each "IncAngle_Inc:" block it reads into a sphere, using Txt_Extractor and RemoveRedundantSpace
' to tokenize whitespace-separated number rows. Both importers add their spheres to gData_Origin
' and gData_Drawn and register the incident ray in the selector grid. They then copy grid row 0's
' angles into gIncAngle_INC/gAziAngle_INC, which key the closing angle-selector refresh.
Imports D3DGraphChart

Partial Module subroutine
    ''' <summary>
    ''' The incident angles come from the caller, not the file. Failures inside the Try return
    ''' False, but the angle-selector refresh after it sits outside the Try, so errors there reach
    ''' the caller.
    ''' </summary>
    Public Function Import_OxyTech(ByVal FilePath As String, _
                                     ByVal IncThetaDeg As Double, _
                                     Optional ByVal IncAziDeg As Double = 0) As Boolean
        Try
            Dim AziListOfOxy As Double() = Nothing
            Dim ThetaListOfOxy As Double() = Nothing
            Dim DataMatrixOfOxy As Double(,)

            ' Each reader opens the file on its own. All of them treat the first row whose first
            ' field _CDbl reads as 0 as the start of the data rows. A Nothing theta or azimuth
            ' list makes .Length throw here, which ends in the Catch.
            ThetaListOfOxy = GetThetaListOfOxyCSV(FilePath)
            AziListOfOxy = GetAziListOfOxyCSV(FilePath)
            ' The grid comes back indexed (azimuth, theta) and is sized by the two list lengths.
            DataMatrixOfOxy = GetDataListOfOxyCSV(FilePath, ThetaListOfOxy.Length, AziListOfOxy.Length)

            Dim Theta_Intp_Rad As Double()
            Dim Theta_Intp_Deg As Double()
            Dim BSDF_Intp As Double(,)

            ' CoordinateTransform fills the three ByRef outputs. The loop below pairs the first
            ' dimension of BSDF_Intp with Theta_Intp_Rad(i) as the slice angle, and the second
            ' dimension with Theta_Intp_Deg(j) as the point abscissa.
            CoordinateTransform(ThetaListOfOxy, AziListOfOxy, _
                                DataMatrixOfOxy, Theta_Intp_Deg, Theta_Intp_Rad, BSDF_Intp)

            '--Link.S
            gData_RawDataType = clsSphereData.DataTypes.BSDF
            Dim NewSphereData As New clsSphereData(IncThetaDeg, IncAziDeg)
            With NewSphereData
                .RawDataType = clsSphereData.DataTypes.BSDF
                For i As Integer = 0 To UBound(BSDF_Intp, 1)
                    Dim Slice_Col As New Collection
                    If Not (Slice_Col Is Nothing) Then Slice_Col.Clear()
                    For j As Integer = 0 To UBound(BSDF_Intp, 2)
                        Dim Tempstream As New PointF
                        ' Points beyond ±90 degrees are dropped, so a slice can hold fewer points
                        ' than the second dimension has. For example, with Theta_Intp_Deg = {-95,
                        ' 0, 45, 95}, only the points at 0 and 45 are kept.
                        If (Math.Abs(Theta_Intp_Deg(j)) > 90) Then
                            '-- do nothing, this is the condition that calculated data is out of range.
                        Else
                            Tempstream.X = Theta_Intp_Deg(j)
                            Tempstream.Y = BSDF_Intp(i, j)
                            Slice_Col.Add(Tempstream)
                        End If
                    Next
                    Dim SliceData As New clsSliceData(Theta_Intp_Rad(i))
                    With SliceData
                        .CtrlPntCollection = Slice_Col
                    End With
                    .AddSlice(SliceData)
                Next
                .RawDataType = clsSphereData.DataTypes.BSDF
                ' The sphere stored in gData_Origin gets zero forbidden radii. The forbidden
                ' angles typed in the form reach only the gData_Drawn entry, through
                ' AddSphereWithDataProcess_Fbd.
                .ForbiddenRadius_Fwd = 0
                .UpdateFbdVec_Fwd()
                .ForbiddenRadius_Bck = 0
                .UpdateFbdVec_Bck()
            End With
            gData_Origin.AddSphere(NewSphereData)
            ' The radio button, not the file, picks the data type passed for the drawn sphere. A
            ' non-numeric forbidden-angle text makes CDbl throw into the Catch, and by then
            ' gData_Origin already holds the new sphere.
            If frmAngManagerII.RBtn_Intensity.Checked Then
                gData_Drawn.AddSphereWithDataProcess_Fbd(NewSphereData, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY)
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd(NewSphereData, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF)
            End If
            AddIncRay2DGV_IncRay(IncThetaDeg, IncAziDeg)

            frmImportDataInfo.txtDataInfo.Text = GetFileInfo(FilePath)

            gIncAngle_INC = frmIncRaySelector.DGV_IncRay("Incident Angle", 0).Value
            gAziAngle_INC = frmIncRaySelector.DGV_IncRay("Azimuth Angle", 0).Value
            frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True

            gData_LoadChk = True
        Catch ex As Exception
            MsgBox("File Import Failure! Please check the file! ", , "Warning")
            Return False
        End Try

        '--Update AngIIControl.S
        Dim AngleUpdate As Double()
        AngleUpdate = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth
        frmAngManagerII.CtrlAngSelector.ClearAngles()
        For i As Integer = 0 To UBound(AngleUpdate)
            frmAngManagerII.CtrlAngSelector.AddAngle(AngleUpdate(i))
        Next
        frmMain.Text = "BSDF Converter (" & FilePath & ")"
        frmAngManagerII.UpdateCBoxSelector()
        frmAngManagerII.CtrlAngSelector.SelectedID = 0
        frmAngManagerII.UpdateAngularEditor()
        '--Update AngIIControl.E

        Return True
    End Function

    ''' <summary>
    ''' Returns the first field of every row from the start row (first field 0) to the end of the
    ''' file. For example, first fields "0", "5", "10" after the header rows give {0, 5, 10}. The
    ''' result is Nothing if no start row exists.
    ''' </summary>
    Private Function GetThetaListOfOxyCSV(ByVal FilePath As String) As Double()
        Dim rd As New System.IO.StreamReader(FilePath)
        Dim ThetaList() As Double = Nothing
        Dim index As Integer = 0
        Dim e As String = ""
        Dim Theta_List_Passed As Boolean = False
        Do While rd.EndOfStream = False
            Dim strtype As String
            strtype = rd.ReadLine
            ' Only the text before the first semicolon is examined, and unlike the azimuth header
            ' no comma-to-dot conversion is done.
            e = strtype.Split(";")(0)
            ' A row whose first field makes _CDbl throw is skipped, so after the start row it is
            ' left out of the list.
            Try
                If _CDbl(e) = 0 Then
                    Theta_List_Passed = True
                End If
                If Theta_List_Passed = True Then
                    ReDim Preserve ThetaList(index)
                    ThetaList(index) = _CDbl(e)
                    index += 1
                End If
            Catch ex As Exception
                ' do nothing
            End Try
        Loop
        rd.Close()
        Return ThetaList
    End Function

    ''' <summary>
    ''' The first pass leaves pointer_Header equal to the start row's index, because every earlier
    ''' row adds one through either the Else or the Catch. The second pass then reads the row two
    ''' above the start row as the azimuth header.
    ''' </summary>
    Private Function GetAziListOfOxyCSV(ByVal FilePath As String) As Double()
        Dim rd As New System.IO.StreamReader(FilePath)
        Dim AziList() As Double = Nothing
        Dim index As Integer = 0
        Dim pointer_Header As Integer = 0
        Dim e As String = ""
        Dim Theta_List_Passed As Boolean = False
        Do While rd.EndOfStream = False
            Dim strtype As String
            strtype = rd.ReadLine
            e = strtype.Split(";")(0)
            Try
                If _CDbl(e) = 0 Then
                    Theta_List_Passed = True
                Else
                    pointer_Header += 1
                End If
                If Theta_List_Passed = True Then
                    Exit Do
                End If
            Catch ex As Exception
                pointer_Header += 1
            End Try
        Loop
        rd.Close()

        Dim rd2 As New System.IO.StreamReader(FilePath)
        ' With the start row at index 5, i runs 0 to 2, so three lines are skipped and the next
        ' ReadLine returns index 3.
        For i As Integer = 0 To pointer_Header - 3
            rd2.ReadLine()
        Next
        Dim strtypeAZi As String
        strtypeAZi = rd2.ReadLine
        Dim AziBuff As String()
        AziBuff = strtypeAZi.Split(";")
        ' The first field (the row label) and the last field are skipped. For example,
        ' "x;0;30;60;" splits into five parts with UBound 4, so i runs 1 to 3 and gives {0, 30,
        ' 60}.
        For i As Integer = 1 To UBound(AziBuff) - 1 Step 1
            ReDim Preserve AziList(index)
            ' Decimal commas are turned into dots before parsing.
            AziBuff(i) = AziBuff(i).Replace(",", ".")
            AziList(index) = _CDbl(AziBuff(i))
            index += 1
        Next
        rd2.Close()

        Return AziList
    End Function

    ''' <summary>
    ''' Locates the start row the same way as the azimuth reader, then reads ThetaCount consecutive
    ''' rows from it. The theta rows must therefore be contiguous and each must hold at least
    ''' AziCount fields after the label.
    ''' </summary>
    Private Function GetDataListOfOxyCSV(ByVal FilePath As String, ByVal ThetaCount As Integer, ByVal AziCount As Integer) As Double(,)
        Dim rd As New System.IO.StreamReader(FilePath)
        Dim DataList(,) As Double = New Double(AziCount - 1, ThetaCount - 1) {}
        Dim index As Integer = 0
        Dim pointer_Header As Integer = 0
        Dim e As String = ""
        Dim Theta_List_Passed As Boolean = False
        Dim Str_split As String = ";"
        Do While rd.EndOfStream = False
            Dim strtype As String
            strtype = rd.ReadLine
            e = strtype.Split(Str_split)(0)
            Try
                If _CDbl(e) = 0 Then
                    Theta_List_Passed = True
                Else
                    pointer_Header += 1
                End If
                If Theta_List_Passed = True Then
                    Exit Do
                End If
            Catch ex As Exception
                pointer_Header += 1
            End Try
        Loop
        rd.Close()

        Dim rd2 As New System.IO.StreamReader(FilePath)
        ' Skipping exactly pointer_Header lines makes the next ReadLine return the start row
        ' itself.
        For i As Integer = 0 To pointer_Header - 1
            rd2.ReadLine()
        Next
        For j As Integer = 0 To ThetaCount - 1
            Dim strtypeData As String
            strtypeData = rd2.ReadLine
            Dim DataBuff As String()
            DataBuff = strtypeData.Split(Str_split)
            For i As Integer = 1 To AziCount
                ' Field i of theta row j goes to azimuth index i-1, which matches the header order
                ' read by GetAziListOfOxyCSV.
                DataList(i - 1, j) = _CDbl(DataBuff(i))
            Next
        Next
        rd2.Close()

        Return DataList
    End Function

    ''' <summary>
    ''' Returns the whole file text with each line ending in vbCrLf, whatever the original line
    ''' endings were. It fills the import info box.
    ''' </summary>
    Public Function GetFileInfo(ByVal FilePath As String) As String
        Dim rd As New System.IO.StreamReader(FilePath)
        GetFileInfo = ""
        Do While rd.EndOfStream = False
            Dim readline As String = rd.ReadLine
            GetFileInfo += readline & vbCrLf
        Loop
        rd.Close()
    End Function

    ''' <summary>
    ''' Every line read, including block lines, is also collected into FilecontentToShow for the
    ''' info box.
    ''' </summary>
    Public Function Import_LTW(ByVal FilePath As String) As Boolean
        Dim rd As New System.IO.StreamReader(FilePath)
        Dim tmpreadline As String = ""
        Dim FilecontentToShow As String = ""
        tmpreadline = rd.ReadLine
        FilecontentToShow += tmpreadline & vbCrLf
        ' The first line must match exactly. The reader is closed here because this return happens
        ' before the Try/Finally.
        If tmpreadline = "DataFormat: ltw" Then
            '-- load check file (*ltw)
        Else
            rd.Close()
            MsgBox("File Import Failure! Please check the file format! ", , "Warning")
            Return False
        End If
        Try
            Do While rd.EndOfStream = False

                tmpreadline = rd.ReadLine
                FilecontentToShow += tmpreadline & vbCrLf
                Dim IncThetaAngle, IncAzimuthAngle As Double

                ' The DataType setting applies only to blocks that come after it in the file. Only
                ' the exact text "Intensity" selects INTENSITY, and anything else selects BSDF.
                If tmpreadline.Split(CChar(" "))(0) = "DataType:" Then
                    '-- "INTENSITY" / "BSDF"
                    If tmpreadline.Split(CChar(" "))(1) = "Intensity" Then
                        gData_RawDataType = clsSphereData.DataTypes.INTENSITY
                    Else
                        gData_RawDataType = clsSphereData.DataTypes.BSDF
                    End If
                End If
                ' Block layout: this line gives the incident theta, the next line the incident
                ' azimuth, one line is skipped, then comes the azimuth header, then "theta v1 v2
                ' ..." rows up to a line that is exactly "END".
                If tmpreadline.Split(CChar(" "))(0) = "IncAngle_Inc:" Then
                    '-- The real readline starts.
                    '-- IncAngle
                    IncThetaAngle = _CDbl(tmpreadline.Split(CChar(" "))(1))

                    tmpreadline = rd.ReadLine
                    FilecontentToShow += tmpreadline & vbCrLf
                    '-- AziAngle
                    IncAzimuthAngle = _CDbl(tmpreadline.Split(CChar(" "))(1))

                    tmpreadline = rd.ReadLine
                    FilecontentToShow += tmpreadline & vbCrLf
                    '-- ScatteredAngle
                    tmpreadline = rd.ReadLine
                    FilecontentToShow += tmpreadline & vbCrLf
                    '-- data 頂頭(Start)
                    Dim Azi_Data() As Double = Nothing
                    ' Txt_Extractor takes the line ByRef and rewrites tmpreadline with collapsed
                    ' spacing. The raw text was already appended for display.
                    Txt_Extractor(tmpreadline, Azi_Data) '-- Azi_Data() -> Azi

                    '-- ThetaAngle
                    tmpreadline = rd.ReadLine
                    FilecontentToShow += tmpreadline & vbCrLf

                    Dim cntLine As Integer = 0
                    Dim Theta_Data(0) As Double


                    ' Rows are added by growing the second dimension with ReDim Preserve. VB can
                    ' preserve only the last dimension, which is why the layout is (azimuth, row).
                    Dim Two_DData(UBound(Azi_Data), 0) As Double

                    ' If the file ends before END, ReadLine returns Nothing. Ext_Data then stays
                    ' Nothing, and Ext_Data(0) throws into the Catch.
                    Do While (tmpreadline <> "END")
                        Dim Ext_Data() As Double = Nothing
                        Txt_Extractor(tmpreadline, Ext_Data) '-- Ext_Data() -> Data    (1:1 Correspond)

                        ReDim Preserve Theta_Data(cntLine)
                        Theta_Data(cntLine) = Ext_Data(0)

                        ReDim Preserve Two_DData(UBound(Azi_Data), cntLine)
                        For cnt As Integer = 0 To UBound(Azi_Data) '-- number of Azi_Data
                            ' Each row needs at least one more number than the header has: the
                            ' theta plus one value per azimuth. Extra numbers are ignored and too
                            ' few throw. For example, a value of 2.5 with a scaling factor of 100
                            ' is stored as 0.025.
                            Two_DData(cnt, cntLine) = Ext_Data(cnt + 1) / gData_ScalingFactor
                        Next

                        cntLine += 1
                        tmpreadline = rd.ReadLine
                        FilecontentToShow += tmpreadline & vbCrLf
                    Loop


                    '-- Generate Sphere and add to gData_Origin
                    Dim NewSphereData As New clsSphereData(IncThetaAngle, IncAzimuthAngle)
                    ' One slice is built per azimuth, with points of (theta, value). Unlike the
                    ' OxyTech path, no ±90 degree filter is applied.
                    For i As Integer = 0 To UBound(Azi_Data)
                        Dim Slice_Col As New Collection
                        If Not (Slice_Col Is Nothing) Then Slice_Col.Clear()
                        For j As Integer = 0 To UBound(Theta_Data) '-- number of Theta_Data
                            Dim Tempstream As New PointF
                            Tempstream.X = Theta_Data(j)
                            Tempstream.Y = Two_DData(i, j)
                            Slice_Col.Add(Tempstream)
                        Next
                        Dim SliceData As New clsSliceData(Azi_Data(i))
                        With SliceData
                            .CtrlPntCollection = Slice_Col
                        End With
                        NewSphereData.AddSlice(SliceData)
                    Next
                    NewSphereData.ForbiddenRadius_Fwd = 0
                    NewSphereData.UpdateFbdVec_Fwd()
                    NewSphereData.ForbiddenRadius_Bck = 0
                    NewSphereData.UpdateFbdVec_Bck()
                    NewSphereData.RawDataType = gData_RawDataType
                    ' The parts are joined without a separator. For example, angles 30 and 0 give
                    ' "IncAngle_Inc:30AziAngle_Inc:0".
                    NewSphereData.Name = "IncAngle_Inc:" & IncThetaAngle.ToString & _
                        "AziAngle_Inc:" & IncAzimuthAngle.ToString
                    ' Spheres from earlier blocks stay in both stores if a later block fails.
                    gData_Origin.AddSphere(NewSphereData)
                    If frmAngManagerII.RBtn_Intensity.Checked Then
                        gData_Drawn.AddSphereWithDataProcess_Fbd(NewSphereData, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY)
                    Else
                        gData_Drawn.AddSphereWithDataProcess_Fbd(NewSphereData, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF)
                    End If
                    AddIncRay2DGV_IncRay(IncThetaAngle, IncAzimuthAngle)
                End If
            Loop
        Catch ex As Exception
            MsgBox("File Import Failure! Please check the data point accuracy! ", , "Warning")
            Return False
        Finally
            ' Finally closes the reader on both the success and the failure path, including the
            ' Return False in the Catch.
            rd.Close()
        End Try

        frmImportDataInfo.txtDataInfo.Text = FilecontentToShow
        ' As in Import_OxyTech, grid row 0 decides which sphere the angle selector shows, not the
        ' last block read.
        gIncAngle_INC = frmIncRaySelector.DGV_IncRay("Incident Angle", 0).Value
        gAziAngle_INC = frmIncRaySelector.DGV_IncRay("Azimuth Angle", 0).Value
        frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True

        gData_LoadChk = True

        '--Update AngIIControl.S
        Dim AngleUpdate As Double()
        ' This lookup is outside the Try, so a failure here reaches the caller.
        AngleUpdate = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth
        frmAngManagerII.CtrlAngSelector.ClearAngles()
        For i As Integer = 0 To UBound(AngleUpdate)
            frmAngManagerII.CtrlAngSelector.AddAngle(AngleUpdate(i))
        Next
        frmMain.Text = "BSDF Converter (" & FilePath & ")"
        frmAngManagerII.UpdateCBoxSelector()
        frmAngManagerII.CtrlAngSelector.SelectedID = 0
        '--Update AngIIControl.E

        Return True
    End Function
    ''' <summary>
    ''' Collapses each run of spaces to a single space and drops leading spaces, but keeps one
    ''' trailing space. For example, "  1   2 " becomes "1 2 ". Tabs count as spaces only when
    ''' RemoveTab is True.
    ''' </summary>
    Private Function RemoveRedundantSpace(ByVal OriginString As String, _
                                  Optional ByVal RemoveTab As Boolean = False, _
                                  Optional ByVal RemoveFrontSpace As Boolean = False) As String
        If OriginString Is Nothing Then Return ""
        If RemoveTab = True Then OriginString = OriginString.Replace(vbTab, " ")

        Dim FinalString As String = ""
        Dim LastCharIsSpace As Boolean = False
        Dim CurChar As String
        For i As Integer = 1 To OriginString.Length
            CurChar = Mid(OriginString, i, 1)
            If (CurChar <> " ") Then
                LastCharIsSpace = False
                FinalString += CurChar
            ElseIf LastCharIsSpace = False Then
                LastCharIsSpace = True
                ' A space at position 1 is not appended but still sets the flag, so the spaces
                ' that follow it are skipped too. This removes the whole leading run.
                If i <> 1 Then FinalString += CurChar
            End If

        Next

        If (RemoveFrontSpace = True And Mid(FinalString, 1, 1) = " ") Then
            Dim FinalString2 As String = ""
            For i As Integer = 2 To FinalString.Length
                FinalString2 += Mid(FinalString, i, 1)
            Next
            FinalString = FinalString2
        End If

        RemoveRedundantSpace = FinalString
    End Function

    ''' <summary>
    ''' Tokenizes a whitespace-separated line into Doubles. CDbl follows the current culture and
    ''' throws on non-numeric tokens. Tempstream is ByRef, so the caller's string comes back with
    ''' its spacing collapsed.
    ''' </summary>
    Public Sub Txt_Extractor(ByRef Tempstream As String, ByRef Extract_txt() As Double)
        Dim k As Integer = -1
        Tempstream = Replace(Tempstream, vbTab, " ")
        Tempstream = RemoveRedundantSpace(Tempstream)

        Dim tempstrarray As String() = Tempstream.Split(CChar(" "))
        Dim start As Integer = 0
        Dim i As Integer = 0

        For i = start To tempstrarray.Length - 1
            ' Empty tokens, such as the one after a trailing space, are skipped.
            If tempstrarray(i) <> "" Then
                k += 1
                ' Resizing from index 0 replaces whatever the caller's array held before. If the
                ' line has no tokens, the array is left as it was passed in.
                ReDim Preserve Extract_txt(k)
                Extract_txt(k) = CDbl(tempstrarray(i))
            End If
        Next
    End Sub
End Module
