' Reads measured BSDF data, signature files and comma- or semicolon-separated scatter files that
' have a Zenith header row, builds clsSphereData objects from them and adds these to the global
' groups gData_Subtract, gData_Signature, gData_Origin and gData_Drawn. Import_BSDFFile_Subtract
' looks up a signature curve by the distance between projected directions, subtracts it from one
' BSDF curve and stores the result as a one-slice sphere; Import_SignatureFile stores a signature
' curve as its own one-slice sphere. Import_Scattermaster_SR folds each row's azimuth into
' half-plane slices with CoordinateTransform_SM_NM and sorts and pads each slice with
' CtrlPntCollection_Sort_AddBoundaryPnt. It then builds a candela table, resamples it into an
' intensity sphere and refreshes the angle-manager and incident-ray forms. Both scatter-file
' readers choose their field separator from the global LoadedFileInEuropeanDecimalFormat, so it
' must match the file before either is called.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports MathTool


Partial Module subroutine
#Region "Data Importing and Exporting subroutines"

    ''' <summary>
    ''' Returns False if anything in the Try throws. This includes a signature with no points on one
    ''' side of the incident angle, because UBound of the unfilled MS or NMS array then fails.
    ''' Nothing is added to gData_Subtract in that case, since AddSphere is the last step.
    ''' </summary>
    Public Function Import_BSDFFile_Subtract(ByVal FilePath As String, ByVal FilePath_Sig As String, Optional ByVal IncAziDeg As Double = 0) As Boolean
        Try

            'This subroutine is to pre-subtract the signature from the BSDF data and save this in the
            'global variable "gData_Subtract."

            Dim ArrIncInDeg() As Double = Nothing
            Dim ArrInt() As Double = Nothing
            Dim IncDeg As Double
            ' Starts huge and, inside the subtraction loop, is lowered to the smallest data
            ' intensity seen so far, including the current point. Points where the signature
            ' reaches or exceeds the data get this running minimum instead of a zero or negative
            ' difference. Example: intensities 5, 3, 8 give floors 5, 3, 3.
            Dim errThreshold As Double = 1.0E+20

            'Get imported data
            IncDeg = GetIncDegFromBSDFWizardFormat(FilePath)
            GetDataFromBSDFWizardFormat(FilePath, ArrIncInDeg, ArrInt, IncDeg)


            'Get signature data
            Dim ArrIncInDeg_Sig() As Double = Nothing
            Dim ArrInt_Sig() As Double = Nothing
            Dim FilePath_s As String = FilePath_Sig
            Dim IncDeg_s As Double = IncDeg
            GetSignatureData(FilePath_s, ArrIncInDeg_Sig, ArrInt_Sig, IncDeg_s)


            Dim ArrInt_MS() As Double = Nothing
            Dim ArrInt_NMS() As Double = Nothing
            Dim ArrInc_MS() As Double = Nothing
            Dim ArrInc_NMS() As Double = Nothing

            ' Counters start at -1 so the first ReDim Preserve creates index 0. MS collects
            ' signature points at or above the incident angle and NMS those at or below it; a
            ' point exactly at the incident angle goes into both, so each table holds the
            ' zero-distance entry.
            Dim CountMS As Integer = -1
            Dim CountNMS As Integer = -1
            Dim COunt As Integer
            For COunt = 0 To UBound(ArrIncInDeg_Sig)
                ' Both points lie on one line through the origin at azimuth IncAziDeg, at radii
                ' equal to the sine of each angle, so the difference depends only on the two
                ' sines. Example: incidence 30 and 60 at azimuth 0 give (0.5,0,0) and (0.866,0,0),
                ' difference (0.366,0,0). Angles on opposite sides can give equal distances, which
                ' is why the sides are kept in separate tables.
                Dim Pt1 As New struVector(Sin(DegToRad(IncDeg_s)) * cos(DegToRad(IncAziDeg)), sin(DegToRad(IncDeg_s)) * sin(DegToRad(IncAziDeg)), 0)
                Dim Pt2 As New struVector(Sin(DegToRad(ArrIncInDeg_Sig(COunt))) * cos(DegToRad(IncAziDeg)), Sin(DegToRad(ArrIncInDeg_Sig(COunt))) * sin(DegToRad(IncAziDeg)), 0)
                Dim NewCtrlInc As struVector = (Pt2 - Pt1)
                If ArrIncInDeg_Sig(COunt) > IncDeg_s Then
                    CountMS += 1
                    ReDim Preserve ArrInc_MS(CountMS), ArrInt_MS(CountMS)
                    ArrInc_MS(CountMS) = NewCtrlInc.Length
                    ArrInt_MS(CountMS) = ArrInt_Sig(COunt)
                ElseIf ArrIncInDeg_Sig(COunt) < IncDeg_s Then
                    CountNMS += 1
                    ReDim Preserve ArrInc_NMS(CountNMS), ArrInt_NMS(CountNMS)
                    ArrInc_NMS(CountNMS) = NewCtrlInc.Length
                    ArrInt_NMS(CountNMS) = ArrInt_Sig(COunt)
                ElseIf ArrIncInDeg_Sig(COunt) = IncDeg_s Then
                    CountMS += 1
                    ReDim Preserve ArrInc_MS(CountMS), ArrInt_MS(CountMS)
                    ArrInc_MS(CountMS) = NewCtrlInc.Length
                    ArrInt_MS(CountMS) = ArrInt_Sig(COunt)

                    CountNMS += 1
                    ReDim Preserve ArrInc_NMS(CountNMS), ArrInt_NMS(CountNMS)
                    ArrInc_NMS(CountNMS) = NewCtrlInc.Length
                    ArrInt_NMS(CountNMS) = ArrInt_Sig(COunt)
                End If
            Next

            ' Sorting the distance arrays in place would break their pairing with intensities.
            ' Copies of the intensities and an index array are therefore made, and the loops below
            ' use them to reorder the intensities.
            Dim ArrInt_MS_Sort(UBound(ArrInc_MS)) As Double
            Dim ArrInt_NMS_Sort(UBound(ArrInc_NMS)) As Double
            Dim IncSort_source_MS(UBound(ArrInc_MS)) As Double
            Dim IncSort_source_NMS(UBound(ArrInc_NMS)) As Double

            For COunt = 0 To UBound(ArrInc_MS)
                ArrInt_MS_Sort(COunt) = ArrInt_MS(COunt)
                IncSort_source_MS(COunt) = COunt
            Next
            For COunt = 0 To UBound(ArrInc_NMS)
                ArrInt_NMS_Sort(COunt) = ArrInt_NMS(COunt)
                IncSort_source_NMS(COunt) = COunt
            Next

            ' Array.Sort(keys, items) moves the index array along with the distances, so
            ' IncSort_source_MS(k) holds the original position of the k-th smallest distance. The
            ' indices are stored as Double and used as subscripts, which Option Strict Off allows.
            Array.Sort(ArrInc_MS, IncSort_source_MS)
            Array.Sort(ArrInc_NMS, IncSort_source_NMS)

            ' Rebuilds the intensities in ascending distance order so they line up with the sorted
            ' distances passed to GetLinearInterpolationValue.
            For COunt = 0 To UBound(ArrInc_MS)
                ArrInt_MS(COunt) = ArrInt_MS_Sort(IncSort_source_MS(COunt))
            Next
            For COunt = 0 To UBound(ArrInc_NMS)
                ArrInt_NMS(COunt) = ArrInt_NMS_Sort(IncSort_source_NMS(COunt))
            Next


            'Do subtraction of the signature data from the predicted data in the BSDF format
            Dim ArrIncInDeg_Subtraction() As Double = Nothing
            Dim ArrInt_Subtraction() As Double = Nothing
            Dim CountNew As Integer = -1
            ' Every data point yields exactly one output point with the same angle, so the output
            ' arrays keep ArrIncInDeg's length and order.
            For COunt = 0 To UBound(ArrIncInDeg)
                Dim CorrectedCandelaValue As Double

                If ArrInt(COunt) < errThreshold Then
                    errThreshold = ArrInt(COunt)
                End If


                Dim Pt1 As New struVector(Sin(DegToRad(IncDeg)) * cos(DegToRad(IncAziDeg)), sin(DegToRad(IncDeg)) * sin(DegToRad(IncAziDeg)), 0)
                Dim Pt2 As New struVector(Sin(DegToRad(ArrIncInDeg(COunt))) * cos(DegToRad(IncAziDeg)), Sin(DegToRad(ArrIncInDeg(COunt))) * sin(DegToRad(IncAziDeg)), 0)
                Dim NewCtrlInc As struVector = (Pt2 - Pt1)

                ' Using >= sends the point at the incident angle to the MS table; its distance is
                ' zero, which both tables contain.
                If ArrIncInDeg(COunt) >= IncDeg Then 'Positive incident iris
                    CorrectedCandelaValue = GetLinearInterpolationValue(ArrInc_MS, ArrInt_MS, NewCtrlInc.Length)
                    ' A signature at or above the data would leave a zero or negative value, so
                    ' the running minimum intensity is stored as a floor instead.
                    If CorrectedCandelaValue >= ArrInt(COunt) Then
                        CountNew += 1
                        ReDim Preserve ArrIncInDeg_Subtraction(CountNew), ArrInt_Subtraction(CountNew)
                        ArrIncInDeg_Subtraction(CountNew) = ArrIncInDeg(COunt)
                        ArrInt_Subtraction(CountNew) = errThreshold
                    Else
                        CountNew += 1
                        ReDim Preserve ArrIncInDeg_Subtraction(CountNew), ArrInt_Subtraction(CountNew)
                        ArrIncInDeg_Subtraction(CountNew) = ArrIncInDeg(COunt)
                        ArrInt_Subtraction(CountNew) = ArrInt(COunt) - CorrectedCandelaValue
                    End If


                Else

                    CorrectedCandelaValue = GetLinearInterpolationValue(ArrInc_NMS, ArrInt_NMS, NewCtrlInc.Length)
                    If CorrectedCandelaValue >= ArrInt(COunt) Then
                        CountNew += 1
                        ReDim Preserve ArrIncInDeg_Subtraction(CountNew), ArrInt_Subtraction(CountNew)
                        ArrIncInDeg_Subtraction(CountNew) = ArrIncInDeg(COunt)
                        ArrInt_Subtraction(CountNew) = errThreshold
                    Else
                        CountNew += 1
                        ReDim Preserve ArrIncInDeg_Subtraction(CountNew), ArrInt_Subtraction(CountNew)
                        ArrIncInDeg_Subtraction(CountNew) = ArrIncInDeg(COunt)
                        ArrInt_Subtraction(CountNew) = ArrInt(COunt) - CorrectedCandelaValue
                    End If

                End If
            Next
            '###################################################################################################################

            'Make the clsSphereData object 
            gData_RawDataType = clsSphereData.DataTypes.BSDF
            Dim SphereDataNew As New clsSphereData(IncDeg, IncAziDeg)

            Dim ctrlColl_intrapolation As New Collection
            If ctrlColl_intrapolation IsNot Nothing Then ctrlColl_intrapolation.Clear()

            ' Only points within ±90 degrees become control points of the single slice at azimuth
            ' 0.
            For COunt = 0 To UBound(ArrIncInDeg_Subtraction)
                Dim ctrlPt As New PointF
                If Abs(ArrIncInDeg_Subtraction(COunt)) <= 90 Then
                    ctrlPt.X = ArrIncInDeg_Subtraction(COunt)
                    ctrlPt.Y = ArrInt_Subtraction(COunt)
                    ctrlColl_intrapolation.Add(ctrlPt)
                End If
            Next

            Dim SliceDataNew As New clsSliceData(0)
            With SliceDataNew
                .CtrlPntCollection = ctrlColl_intrapolation
            End With


            'set data type
            SphereDataNew.RawDataType = clsSphereData.DataTypes.BSDF
            SphereDataNew.AddSlice(SliceDataNew)
            ' Example: IncDeg 30 and IncAziDeg 0 give the name IncAngle_Inc:30AziAngle_Inc:0.
            SphereDataNew.Name = "IncAngle_Inc:" & CStr(IncDeg) & "AziAngle_Inc:" & CStr(IncAziDeg)


            'Set the forbidden cone angle
            SphereDataNew.ForbiddenRadius_Fwd = 0
            SphereDataNew.UpdateFbdVec_Fwd()
            SphereDataNew.ForbiddenRadius_Bck = 0
            SphereDataNew.UpdateFbdVec_Bck()

            'Add the clsSphereData to the clsSphereDataGroup gData_Subtract
            gData_Subtract.AddSphere(SphereDataNew)

        Catch ex As Exception
            Return False
        End Try
        Return True 'Successful
    End Function
    ''' <summary>
    ''' The incident angle read from the file only decides whether the file is accepted, with -999
    ''' meaning its header line was not found. The curve is read and stored at the caller's
    ''' gDataIncDeg with azimuth 0. Any exception, including a failed file open, is reported as a
    ''' missing signature file and returns False.
    ''' </summary>
    Public Function Import_SignatureFile(ByVal FilePath As String, gDataIncDeg As Double, Name_Sig As String) As Boolean
        'Get the data intensity
        Dim ArrAngInDeg() As Double
        Dim ArrInt() As Double
        Try

            Dim FilePath_Sig As String = FilePath

            Dim IncDeg As Double = GetIncDegFromSignatureFile(FilePath_Sig)
            If IncDeg = -999 Then
                MsgBox("Error in importing signature file!", vbOKOnly, "Warning")
                Return False
            End If

            'Get signature data
            Dim FilePath_s As String = FilePath_Sig
            Dim IncDeg_s As Double = gDataIncDeg
            GetSignatureData(FilePath_s, ArrAngInDeg, ArrInt, IncDeg_s)


            'Make the clsSphereData object
            gData_RawDataType = clsSphereData.DataTypes.BSDF
            Dim SphereDataNew_Sig As New clsSphereData(gDataIncDeg, 0)
            Dim ctrlColl_intrapolation As New Collection
            If ctrlColl_intrapolation IsNot Nothing Then ctrlColl_intrapolation.Clear()

            Dim Inc As Integer
            ' Only points within ±90 degrees become control points of the single azimuth-0 slice.
            For Inc = 0 To UBound(ArrAngInDeg)
                Dim ctrlPt As New PointF
                If Abs(ArrAngInDeg(Inc)) <= 90 Then
                    ctrlPt.X = ArrAngInDeg(Inc)
                    ctrlPt.Y = ArrInt(Inc)
                    ctrlColl_intrapolation.Add(ctrlPt)
                End If
            Next

            'Make the sliceobjects
            Dim SliceDataNew As New clsSliceData(0)
            With SliceDataNew
                .CtrlPntCollection = ctrlColl_intrapolation
            End With

            SphereDataNew_Sig.AddSlice(SliceDataNew)
            SphereDataNew_Sig.Name = "IncAngle_Inc:" & CStr(gDataIncDeg) & "AziAngle_Inc:" & CStr(0)
            SphereDataNew_Sig.RawDataType = clsSphereData.DataTypes.BSDF
            SphereDataNew_Sig.ForbiddenRadius_Fwd = 0
            SphereDataNew_Sig.UpdateFbdVec_Fwd()
            SphereDataNew_Sig.ForbiddenRadius_Bck = 0
            SphereDataNew_Sig.UpdateFbdVec_Bck()
            ' The sphere is added only after it is fully built, so an earlier failure leaves
            ' gData_Signature unchanged.
            gData_Signature.AddSphere(SphereDataNew_Sig)
        Catch ex As Exception
            MsgBox("Signature file: [" & Name_Sig & "] is missing!", vbOKOnly, "Warning")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns the fourth space-separated token of the first line whose first three tokens join to
    ''' "Incidentangle(deg):"; a line that splits into Incident, angle, (deg): and 30 gives 30.
    ''' Lines with too few tokens or a non-numeric value throw inside the Try and are skipped. The
    ''' value -999 is returned when no line matches.
    ''' </summary>
    Public Function GetIncDegFromSignatureFile(ByVal FilePath As String) As Double
        Dim sr As New StreamReader(FilePath)
        Dim aStr As String
        While sr.EndOfStream <> True
            Dim str() As String
            aStr = RemoveRedundantSpace(sr.ReadLine, True, True)
            str = aStr.Split(" ")
            Try
                If str(0) & str(1) & str(2) = "Incidentangle(deg):" Then
                    ' Implicit String-to-Double conversion, permitted by Option Strict Off; a
                    ' non-numeric token throws and scanning continues.
                    Dim IncDeg As Double = str(3)
                    sr.Close()
                    Return IncDeg
                End If
            Catch ex As Exception

            End Try
        End While
        sr.Close()
        Return -999
    End Function
    ''' <summary>
    ''' Appends to ArrAzi, keeping whatever it already holds, every distinct folded azimuth found
    ''' after the Zenith header row, then sorts it. Any exception stops reading silently and leaves
    ''' the array as built so far, possibly unsorted. The reader is closed after the Try in either
    ''' case.
    ''' </summary>
    Public Sub Build_SliceArr_SM_NM(ByVal FilePath As String, ByRef ArrAzi() As Double)

        Dim bstr As String
        Dim str() As String
        Dim aStr As String
        Dim ct As Char
        Dim sr As New StreamReader(FilePath)
        Try


            ' Skips lines up to and including the first whose first field is Zenith, splitting on
            ' ';' when LoadedFileInEuropeanDecimalFormat is set and ',' otherwise.
            While sr.EndOfStream <> True

                bstr = sr.ReadLine
                If LoadedFileInEuropeanDecimalFormat = True Then
                    ct = CChar(";")
                    str = bstr.Split(ct)

                    If str(0) = "Zenith" Then
                        Exit While
                    End If
                Else
                    ct = CChar(",")
                    str = bstr.Split(ct)

                    If str(0) = "Zenith" Then
                        Exit While
                    End If
                End If

            End While


            If LoadedFileInEuropeanDecimalFormat = True Then
                aStr = ";"
            Else
                aStr = ","
            End If
            While sr.EndOfStream <> True
                bstr = sr.ReadLine
                str = bstr.Split(aStr)
                ' Applies the same folding as CoordinateTransform_SM_NM, so these keys match the
                ' slices that data rows are later routed to. Example: azimuth 30 becomes -60, then
                ' 300, then 120; azimuth 270 becomes 180, then 0.
                Dim AddAzi As Double = _CDbl(str(1)) - 90
                If AddAzi < 0 Then AddAzi += 360
                If AddAzi >= 360 Then AddAzi -= 360
                If AddAzi >= 180 Then AddAzi -= 180

                ' Duplicates are detected within 0.001 degrees, so each slice azimuth appears
                ' once.
                If InsideArr_CHK(ArrAzi, AddAzi) = False Then
                    If ArrAzi Is Nothing Then
                        ReDim ArrAzi(0)
                        ArrAzi(0) = AddAzi
                    Else
                        'Add the azimuthal angle
                        ReDim Preserve ArrAzi(UBound(ArrAzi) + 1)
                        ArrAzi(UBound(ArrAzi)) = AddAzi
                    End If
                End If
            End While

            'Sort the array
            Array.Sort(ArrAzi)
        Catch ex As Exception
        End Try
        sr.Close()
    End Sub
    ''' <summary>
    ''' Linear search with an absolute tolerance of 0.001. A Nothing array counts as not containing
    ''' the value, which lets callers start from an unallocated array.
    ''' </summary>
    Public Function InsideArr_CHK(ByVal Arr() As Double, ByVal val As Double) As Boolean
        If Arr Is Nothing Then Return False
        Dim CoN As Integer
        For CoN = 0 To UBound(Arr)
            If Abs(Arr(CoN) - val) < 0.001 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Rotates the azimuth by -90 and folds the result into the 0 to 180 half: a rotated azimuth in
    ''' [180,360) is expressed on the opposite half-plane with a negated zenith. Example: zenith 40,
    ''' azimuth 300 rotates to 210 and gives Theta_New -40, Azi_New 30; azimuth 90 rotates to 0 and
    ''' gives 40, 0. Only one wrap is applied, so the rotated value lands in [0,360) only for
    ''' azimuths in [-270,450).
    ''' </summary>
    Public Sub CoordinateTransform_SM_NM(ByVal Zenith_Origin As Double, ByVal Azimuth_Origin As Double, ByRef Theta_New As Double, ByRef Azi_New As Double)
        Dim NewAzi As Double = Azimuth_Origin - 90
        If NewAzi < 0 Then NewAzi += 360
        If NewAzi >= 360 Then NewAzi -= 360

        If NewAzi < 180 Then
            Theta_New = Zenith_Origin
            Azi_New = NewAzi
        Else
            Theta_New = -Zenith_Origin
            Azi_New = NewAzi - 180
        End If
    End Sub
    ''' <summary>
    ''' Sorts a slice's PointF control points by X, drops later points whose X is within 0.001 of an
    ''' earlier one, and pads the ends with zero-intensity points. One point goes at first X minus 1
    ''' when first X &gt; -89, and two go at last X plus 1 and plus 2 when last X &lt; 88. The
    ''' passed collection is cleared and refilled, so the returned object is the one passed in.
    ''' Example: X = 10, -5, 10, 30 gives -6(0), -5, 10, 30, 31(0), 32(0). An empty collection
    ''' leaves ArrInc unallocated, and Array.Sort then throws to the caller.
    ''' </summary>
    Public Function CtrlPntCollection_Sort_AddBoundaryPnt(ByVal CPtCollect As Collection) As Collection

        Dim ArrInc() As Double
        Dim ArrInt() As Double
        Dim Count_ArrInc As Integer = -1
        Dim IncSource() As Integer

        ' Collection is 1-based, hence the loop from 1 to Count. IncSource records each kept
        ' point's position so its Y can still be found in ArrInt after ArrInc is sorted.
        For Co = 1 To CPtCollect.Count
            Dim itm As New System.Drawing.PointF
            itm = CType(CPtCollect.Item(Co), System.Drawing.PointF)
            Dim Inc As Double = itm.X
            If InsideArr_CHK(ArrInc, Inc) = False Then
                Count_ArrInc += 1
                ReDim Preserve ArrInc(Count_ArrInc), ArrInt(Count_ArrInc), IncSource(Count_ArrInc)
                ArrInc(Count_ArrInc) = itm.X
                ArrInt(Count_ArrInc) = itm.Y
                IncSource(Count_ArrInc) = Count_ArrInc
            End If
        Next

        ' All point data now lives in the arrays, so the collection can be emptied and reused for
        ' the output.
        CPtCollect.Clear()

        Array.Sort(ArrInc, IncSource)

        If ArrInc(0) > -89 Then
            Dim boundaryPnt As New PointF
            boundaryPnt.X = ArrInc(0) - 1
            boundaryPnt.Y = 0
            CPtCollect.Add(boundaryPnt)
        End If


        'Add the boundary points to the collection
        For COunt As Integer = 0 To UBound(ArrInc)
            Dim boundaryPnt As New PointF
            boundaryPnt.X = ArrInc(COunt)
            ' ArrInt keeps its pre-sort order, so the intensity is fetched through IncSource.
            boundaryPnt.Y = ArrInt(IncSource(COunt))
            CPtCollect.Add(boundaryPnt)
        Next

        If ArrInc(UBound(ArrInc)) < 88 Then
            Dim boundaryPnt As New PointF
            boundaryPnt.X = ArrInc(UBound(ArrInc)) + 1
            boundaryPnt.Y = 0
            CPtCollect.Add(boundaryPnt)

            boundaryPnt.X = ArrInc(UBound(ArrInc)) + 2
            boundaryPnt.Y = 0
            CPtCollect.Add(boundaryPnt)
        End If


        Return CPtCollect
    End Function
    ''' <summary>
    ''' Returns True if any line equals exactly "Coordinate System: Specular", with no trimming or
    ''' case folding; otherwise the whole file is scanned and False is returned.
    ''' </summary>
    Public Function CHKType_SM(ByVal FilePath As String) As Boolean
        Dim sr As New StreamReader(FilePath)
        While sr.EndOfStream <> True
            Dim CPStr As String = sr.ReadLine
            If CPStr = "Coordinate System: Specular" Then
                sr.Close()
                Return True
            End If
        End While
        sr.Close()
        Return False
    End Function
    ''' <summary>
    ''' Converts a scatter file into an intensity sphere and makes it the current data, reading
    ''' controls on frmAngManagerII and frmIncRaySelector along the way. Failures inside the Try
    ''' show a message and return False. The form updates after the Try are outside it, so their
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function Import_Scattermaster_SR(ByVal FilePath As String, ByVal IncThetaDeg As Double, Optional ByVal IncAziDeg As Double = 0) As Boolean
        Try


            Dim ArrAzi() As Double
            Dim NewTheta, NewAzi As Double

            'Get the array of azi
            Build_SliceArr_SM_NM(FilePath, ArrAzi)


            'Initialize the data object
            Dim sphere_ConvertedFromSM As New clsSphereData(IncThetaDeg, IncAziDeg)
            sphere_ConvertedFromSM.RawDataType = clsSphereData.DataTypes.BSDF

            Dim A As Integer
            Dim NewSlice As clsSliceData

            For A = 0 To UBound(ArrAzi)
                NewSlice = New clsSliceData(ArrAzi(A))
                sphere_ConvertedFromSM.AddSlice(NewSlice)
            Next

            'Read data
            Dim sr As New StreamReader(FilePath)
            Dim CPStr As String
            Dim TheAzimuth As Double
            Dim TheScatterAngle As Double
            Dim TheIntensity As Double
            Dim NewCtrlPnt As PointF
            Dim Sep As String = If(LoadedFileInEuropeanDecimalFormat, ";", ",")
            While sr.EndOfStream <> True
                CPStr = sr.ReadLine
                If CPStr.Split(Sep)(0) = "Zenith" Then
                    Exit While
                End If
            End While
            ' Data rows are split on the same separator as the header.
            While sr.EndOfStream <> True
                CPStr = sr.ReadLine
                TheScatterAngle = _CDbl(CPStr.Split(Sep)(0))
                TheAzimuth = _CDbl(CPStr.Split(Sep)(1))
                TheIntensity = _CDbl(CPStr.Split(Sep)(2))

                ' The folded theta may be negative, and NewAzi equals the key Build_SliceArr_SM_NM
                ' stored for this row's azimuth.
                CoordinateTransform_SM_NM(TheScatterAngle, TheAzimuth, NewTheta, NewAzi)

                'Build the control point collection
                NewCtrlPnt = New PointF
                NewCtrlPnt.X = NewTheta
                NewCtrlPnt.Y = TheIntensity
                sphere_ConvertedFromSM.Slice(NewAzi).CtrlPntCollection.Add(NewCtrlPnt)


            End While
            sr.Close()


            'Add edge boundaries 
            Dim A2 As Integer
            Dim newCollect As Collection
            ' Each slice is sorted and padded with zero points before the candela table is built
            ' from the sphere.
            For A2 = 0 To UBound(ArrAzi)
                newCollect = CtrlPntCollection_Sort_AddBoundaryPnt(sphere_ConvertedFromSM.Slice(ArrAzi(A2)).CtrlPntCollection)
                sphere_ConvertedFromSM.Slice(ArrAzi(A2)).CtrlPntCollection = newCollect
            Next

            'Make the candela distribution
            sphere_ConvertedFromSM.RawDataType = clsSphereData.DataTypes.BSDF
            sphere_ConvertedFromSM.ForbiddenRadius_Fwd = 0
            sphere_ConvertedFromSM.UpdateFbdVec_Fwd()
            sphere_ConvertedFromSM.ForbiddenRadius_Bck = 0
            sphere_ConvertedFromSM.UpdateFbdVec_Bck()

            sphere_ConvertedFromSM.MakeCandela(0, 0, 0, 20, 36)

            'Convert to q,phi format from i,phi format
            Dim CountMag As Integer = -1
            Dim Cn1 As Integer
            Dim Cn2 As Integer
            ' Itr holds the candela table sampled through clsFitting.BL_Interpolation at every
            ' node of its own theta and phi axes, indexed [theta, phi].
            Dim Itr(UBound(sphere_ConvertedFromSM.Candela.AxisTheta), UBound(sphere_ConvertedFromSM.Candela.AxisPhi)) As Double
            Dim ArrIncInDeg() As Double 'Imported data in the incident degree array
            Dim ArrMagnitude() As Double 'Imported data in the magnitude array

            For Cn2 = 0 To UBound(sphere_ConvertedFromSM.Candela.AxisPhi)
                For Cn1 = 0 To UBound(sphere_ConvertedFromSM.Candela.AxisTheta)
                    Itr(Cn1, Cn2) = clsFitting.BL_Interpolation _
                    (sphere_ConvertedFromSM.Candela.AngularTable, sphere_ConvertedFromSM.Candela.AxisTheta, _
                    sphere_ConvertedFromSM.Candela.AxisPhi, _
                    sphere_ConvertedFromSM.Candela.AxisTheta(Cn1), _
                    sphere_ConvertedFromSM.Candela.AxisPhi(Cn2))

                    If (sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) = 0) Or (sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) = 180) Then
                        'Throw both 0 and 180 deg data to gData_Origin in seperate slices
                        CountMag += 1
                        ReDim Preserve ArrIncInDeg(CountMag), ArrMagnitude(CountMag)
                        ArrIncInDeg(CountMag) = sphere_ConvertedFromSM.Candela.AxisTheta(Cn1)
                        ArrMagnitude(CountMag) = Itr(Cn1, Cn2)
                    End If

                Next
            Next

            Dim SP As New clsSphereData(IncThetaDeg, IncAziDeg) 'initialize the sublevel sphere object (will affect gdata_origin)
            ' Its slices are read from the candela's angular table, which holds intensity (BSDF
            ' times cos theta).
            SP.RawDataType = clsSphereData.DataTypes.INTENSITY

            Dim a3 As Integer


            For a3 = 0 To UBound(sphere_ConvertedFromSM.Candela.AxisPhi)
                ' One intensity slice is created per candela phi below 180. Phi from 180 up to 360
                ' is stored later on slice phi-180, so each slice spans both sides of the zenith.
                If sphere_ConvertedFromSM.Candela.AxisPhi(a3) < 180 Then

                    Dim slcNew As New clsSliceData(sphere_ConvertedFromSM.Candela.AxisPhi(a3))
                    SP.AddSlice(slcNew) 'initialize the slices
                End If
            Next

            Dim ctrlPt As System.Drawing.PointF

            'Add control points for intensity slices
            For Cn1 = 0 To UBound(sphere_ConvertedFromSM.Candela.AxisTheta)
                For Cn2 = 0 To UBound(sphere_ConvertedFromSM.Candela.AxisPhi)
                    ctrlPt = New System.Drawing.PointF
                    If sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) < 180 Then
                        ctrlPt.X = sphere_ConvertedFromSM.Candela.AxisTheta(Cn1)
                        ctrlPt.Y = Itr(Cn1, Cn2)
                        SP.Slice(sphere_ConvertedFromSM.Candela.AxisPhi(Cn2)).CtrlPntCollection.Add(ctrlPt)

                    ElseIf (sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) >= 180) And (sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) < 360) Then
                        ' Example: phi 210, theta 40 goes to slice 30 at X = -40. This relies on
                        ' phi-180 being one of the slice angles created above.
                        ctrlPt.X = -sphere_ConvertedFromSM.Candela.AxisTheta(Cn1)
                        ctrlPt.Y = Itr(Cn1, Cn2)
                        SP.Slice(sphere_ConvertedFromSM.Candela.AxisPhi(Cn2) - 180).CtrlPntCollection.Add(ctrlPt)

                    End If
                Next
            Next

            'Add edges 
            Dim A4 As Integer
            Dim newCollect_SP As Collection
            ' SP slices are sorted and padded the same way; this loop addresses them by the
            ' integers 1 to SliceCount.
            For A4 = 1 To SP.SliceCount
                newCollect_SP = CtrlPntCollection_Sort_AddBoundaryPnt(SP.Slice(A4).CtrlPntCollection)
                SP.Slice(A4).CtrlPntCollection = newCollect_SP
            Next


            SP.RawDataType = clsSphereData.DataTypes.INTENSITY
            SP.ForbiddenRadius_Fwd = 0
            SP.UpdateFbdVec_Fwd()
            SP.ForbiddenRadius_Bck = 0
            SP.UpdateFbdVec_Bck()


            'Add the clsSphereData to the clsSphereDataGroup gData_origin
            gData_Origin.AddSphere(SP)

            ' The drawn copy is processed as intensity or BSDF according to the radio button, with
            ' forbidden angles parsed from the two text boxes. A non-numeric entry throws here,
            ' after SP has already been added to gData_Origin.
            If frmAngManagerII.RBtn_Intensity.Checked = True Then
                gData_Drawn.AddSphereWithDataProcess_Fbd(SP, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.INTENSITY)
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd(SP, CDbl(frmAngManagerII.TxtFbdAng_Fwd.Text), CDbl(frmAngManagerII.TxtFbdAng_Bck.Text), clsSphereData.DataTypes.BSDF)

            End If

            'Add incident ray
            AddIncRay2DGV_IncRay(IncThetaDeg, IncAziDeg)

            'Record Import information
            frmImportDataInfo.txtDataInfo.Text = GetFileInfo(FilePath)

            ' The current incident angles are read back from the first row of the incident-ray
            ' grid rather than taken from the parameters, and that row is then selected.
            gIncAngle_INC = frmIncRaySelector.DGV_IncRay("Incident Angle", 0).Value
            gAziAngle_INC = frmIncRaySelector.DGV_IncRay("Azimuth Angle", 0).Value

            frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True
            gData_LoadChk = True
        Catch ex As Exception
            MsgBox("File Import Failure! Please check the file! ", vbOKOnly, "Warning")
            Return False
        End Try
        'Buid Azi array in gData_Drawn
        Dim ArrAzi_uncrippled() As Double
        ' Runs only after a successful import: looks up the drawn sphere for the incident angles
        ' just read from the grid and refills the angle selector with its azimuths.
        ArrAzi_uncrippled = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth

        'Update the Control Polygon selector
        frmAngManagerII.CtrlAngSelector.ClearAngles()
        Dim ii As Integer
        For ii = 0 To UBound(ArrAzi_uncrippled)
            Dim angle As Single = CSng(ArrAzi_uncrippled(ii))
            frmAngManagerII.CtrlAngSelector.AddAngle(angle)
        Next

        frmMain.Text = "BSDF Converter (" & FilePath & ")"
        'Update the combobox selector
        frmAngManagerII.UpdateCBoxSelector()
        ' Selecting ID 0 before updating the editor makes the first azimuth the one shown.
        frmAngManagerII.CtrlAngSelector.SelectedID = 0
        frmAngManagerII.UpdateAngularEditor()

        Return True
    End Function
#End Region


End Module
