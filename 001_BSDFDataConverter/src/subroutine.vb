' Reads angle/BSDF data from text files, optionally subtracts a signature measurement, and stores
' the points as sphere data in gData_Origin and gData_Drawn. It also records the incidence in the
' DGV_IncRay grid and refreshes the angle editor forms. ExportSurfacePropertyFile_BSDFtable writes
' gData_Drawn back out as a tab-separated table. The import path runs GetDataFromBSDFWizardFormat,
' then SubtractSignature, then adds the sphere, then adds the grid row, and finally reads grid row
' 0 into gIncAngle_INC and gAziAngle_INC. ConvertAngDatatoBSDF separately maps polar angles to
' distances between direction projections in the z = 0 plane.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Drawing
Imports System.Math
Imports System.Runtime.InteropServices


Partial Module subroutine


    ''' <summary>
    ''' Writes fixed header lines, then one summary row per sphere, then a Table_BSDF_Data block
    ''' with one row per beta and azimuth pair of each sphere. Spheres are read from 1 to
    ''' NumOfSphereData, so the sphere collection is indexed from 1.
    ''' </summary>
    Public Sub ExportSurfacePropertyFile_BSDFtable(ByVal pfname_s As String, ByVal s_CName As String, ByVal s_PName As String, ByVal s_Description As String, ByVal NumBeta As String, ByVal NumAzi As String)
        Dim sw As StreamWriter

        ' A StreamWriter built from a path replaces any existing file at that path.
        sw = New StreamWriter(pfname_s)
        sw.WriteLine("SollaTor Surface Property Data")
        sw.WriteLine("File Name" & vbTab & "C:\Program Files\Lambda Research Corporation\SollaTor\SollaTor.mdb")
        sw.WriteLine("SollaTor Release: 5 0 3")
        sw.WriteLine("Database Version: 3 3 0")
        sw.WriteLine("Data generated at" & Now.ToString)
        sw.WriteLine("" & s_Description)
        sw.WriteLine("Name" & vbTab & s_PName)
        sw.WriteLine("Catalog" & vbTab & s_CName)

        sw.WriteLine("Description" & vbTab)
        sw.WriteLine("Coating" & vbTab & "1")
        sw.WriteLine("Scatter    5")
        sw.WriteLine("Interaction    0")
        sw.WriteLine("Polarization   0")
        sw.WriteLine("User_Data  1")
        sw.WriteLine("Solve" & vbTab & "NONE")

        sw.WriteLine("")

        sw.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab _
        & "Abso_S" & vbTab & "Abso_P" & vbTab _
        & "Refl_S" & vbTab & "Refl_P" & vbTab & "Tran_S" & vbTab & "Tran_P" & vbTab _
        & "PhaseRefl" & vbTab & "PhaseTran" & vbTab & "BRDF_A" & vbTab & "BRDF_B" & vbTab & "BRDF_By" _
        & vbTab & "BRDF_g" & vbTab & "BRDF_gy" & vbTab & "BTDF_A" & vbTab & "BTDF_B" & vbTab & "BTDF_By" & vbTab _
        & "BTDF_g" & vbTab & "BTDF_gy")
        Dim s As String = ""
        For i As Integer = 1 To gData_Drawn.NumOfSphereData
            ' Temperature and Wavelength get the same literal text on every row. Both absorption
            ' columns get 1 - IntegratedVal, so an IntegratedVal of 0.2 writes 0.8 twice. The 16
            ' zeros fill the remaining columns from Refl_S through BTDF_gy.
            s = ("300" & vbTab & "0.5" & vbTab & gData_Drawn.SphereData(i).IncidentAngle_Inc.ToString & vbTab _
            & gData_Drawn.SphereData(i).AzimuthAngle_Inc.ToString & vbTab _
            & (1 - gData_Drawn.SphereData(i).Candela.IntegratedVal).ToString & vbTab _
            & (1 - gData_Drawn.SphereData(i).Candela.IntegratedVal).ToString _
            + vbTab + "0" + vbTab + "0" + vbTab + "0" + vbTab + "0" _
            + vbTab + "0" + vbTab + "0" + vbTab + "0" + vbTab + "0" _
            + vbTab + "0" + vbTab + "0" + vbTab + "0" + vbTab + "0" _
            + vbTab + "0" + vbTab + "0" + vbTab + "0" + vbTab + "0")
            ' ToString follows the current culture, so a comma decimal separator such as "0,8" is
            ' turned into "0.8". Fields are tab-separated, so no separator comma is lost.
            s = Replace(s, ",", ".")
            sw.WriteLine(s)
        Next

        sw.WriteLine("Table_BSDF_Data")
        sw.WriteLine("Temperature" & vbTab & "Wavelength" & vbTab & "IncAngle" & vbTab & "AziAngle" & vbTab _
         & "ScatterBeta" & vbTab & "ScatterAzimuth" & vbTab & "BRDF" & vbTab & "BTDF")
        For i As Integer = 1 To gData_Drawn.NumOfSphereData
            For j As Integer = 0 To gData_Drawn.SphereData(i).Candela.AxisBeta.Length - 1
                For k As Integer = 0 To gData_Drawn.SphereData(i).Candela.AxisAzi.Length - 1
                    ' In this block the AziAngle and BTDF columns are always 0. BSDFTable is
                    ' indexed as (beta index, azimuth index), which matches the AxisBeta and
                    ' AxisAzi loops.
                    s = ("300" & vbTab & "0.5" & vbTab & gData_Drawn.SphereData(i).IncidentAngle_Inc.ToString & vbTab & "0" & vbTab _
                    & gData_Drawn.SphereData(i).Candela.AxisBeta(j).ToString & vbTab _
                    & gData_Drawn.SphereData(i).Candela.AxisAzi(k).ToString + vbTab + gData_Drawn.SphereData(i).Candela.BSDFTable(j, k).ToString + vbTab + "0")
                    s = Replace(s, ",", ".")
                    sw.WriteLine(s)
                Next
            Next
        Next

        ' The table ends with the SAVE-DATA line, and Close flushes the buffered text to the file.
        sw.WriteLine("SAVE-DATA")
        sw.Close()

    End Sub

    ''' <summary>
    ''' Appends one point per arrAngData entry to arrBSDF. X is the length of the difference between
    ''' the projection of the scatter direction (polar angle at DataPhi) and the projection of the
    ''' incidence direction (IncTheta at IncPhi) in the z = 0 plane. For example, incidence 30 and
    ''' data 60 at the same azimuth give sin 60 - sin 30, about 0.366.
    ''' </summary>
    Public Sub ConvertAngDatatoBSDF(ByRef arrBSDF() As PointF, ByVal IncTheta As Double, ByVal IncPhi As Double, ByVal DataPhi As Double, ByVal arrAngData() As PointF, ByVal Int2BSDF As Boolean)
        If arrAngData Is Nothing Then Exit Sub
        Dim IncVector As New MathTool.struVector
        Dim vBSDF As MathTool.struVector
        Dim Dist As Double
        Dim DV As MathTool.struVector ''deviation Vector
        Dim i As Integer = 0
        ' A Nothing array is allocated fresh. Otherwise the array is grown by arrAngData.Length
        ' and i marks the first new slot, so earlier entries are kept.
        If arrBSDF Is Nothing Then
            ReDim arrBSDF(0 To arrAngData.Length - 1)
        Else
            i = arrBSDF.Length
            ReDim Preserve arrBSDF(0 To arrBSDF.Length + (arrAngData.Length - 1))
        End If
        IncVector = New MathTool.struVector(Sin(DegToRad(IncTheta)) * Cos(DegToRad(IncPhi)), Sin(DegToRad(IncTheta)) * Sin(DegToRad(IncPhi)), 0.0)

        For k As Integer = 0 To arrAngData.Length - 1
            vBSDF = New MathTool.struVector(Sin(DegToRad(arrAngData(k).X)) * Cos(DegToRad(DataPhi)), _
                                            Sin(DegToRad(arrAngData(k).X)) * Sin(DegToRad(DataPhi)), 0.0)
            DV = vBSDF - IncVector
            Dist = DV.Length
            arrBSDF(i + k).X = Dist
            If Int2BSDF Then
                ' Dividing by the cosine of the polar angle doubles a value of 1 at 60 degrees to
                ' 2. The value grows very large as the angle nears 90.
                arrBSDF(i + k).Y = arrAngData(k).Y / Cos(DegToRad(arrAngData(k).X))
            Else
                arrBSDF(i + k).Y = arrAngData(k).Y
            End If
        Next

    End Sub

    Public Function DegToRad(ByVal Deg As Double) As Double
        ' 0.0174533 is a rounded pi/180, so 90 degrees gives about 1.570797 rather than the exact
        ' 1.5707963.
        Return Deg * 0.0174533
    End Function

    ''' <summary>
    ''' Makes each grid row current in turn so that the grid's selection handling loads that
    ''' incidence before UpdateBetaChart(True) runs. gLoadingChk is set only while the current cell
    ''' changes. The final line makes row 0 current again, so the grid needs at least one row.
    ''' </summary>
    Public Sub PreOptimizeABg_EachIncAngle()
        For i As Integer = 0 To frmIncRaySelector.DGV_IncRay.Rows.Count - 1
            gLoadingChk = True
            ' The current cell, not Rows(i).Selected, since Mono raises SelectionChanged only for it.
            frmIncRaySelector.DGV_IncRay.CurrentCell = frmIncRaySelector.DGV_IncRay.Rows(i).Cells(0)
            gLoadingChk = False
            frmAngManagerII.UpdateBetaChart(True)
        Next
        frmIncRaySelector.DGV_IncRay.CurrentCell = frmIncRaySelector.DGV_IncRay.Rows(0).Cells(0)
    End Sub

    ''' <summary>
    ''' Adds an incidence row only when no existing row matches both angles within 0.001. For
    ''' example, 30.0004 and 0 counts as a duplicate of 30 and 0.
    ''' </summary>
    Public Sub AddIncRay2DGV_IncRay(ByVal IncTheta As Double, ByVal IncAzi As Double)
        Dim i As Integer
        Dim PrevTheta As Double
        Dim PrevPhi As Double
        With frmIncRaySelector.DGV_IncRay
            If .RowCount <> 0 Then
                For i = 0 To .RowCount - 1
                    PrevTheta = .Item("Incident Angle", i).Value
                    PrevPhi = .Item("Azimuth Angle", i).Value
                    If Abs(CDbl(.Item("Incident Angle", i).Value) - IncTheta) < 0.001 AndAlso Abs(CDbl(.Item("Azimuth Angle", i).Value) - IncAzi) < 0.001 Then
                        Exit Sub
                    End If
                Next
            End If
        End With
        With frmIncRaySelector.DGV_IncRay
            .Rows.Add()
            .Item("Incident Angle", .RowCount - 1).Value = IncTheta
            .Item("Azimuth Angle", .RowCount - 1).Value = IncAzi
        End With
    End Sub

    ''' <summary>
    ''' Imports one measurement file as a single-slice sphere at (IncDeg, IncAziDeg) and then
    ''' refreshes the UI from the first grid row.
    ''' </summary>
    Public Sub Insert_BSDFWizardFormatFile(ByVal FilePath As String, ByVal IncDeg As Double, ByVal SubtraceFilePath As String, Optional ByVal SubtraceSingatureOrNot As Boolean = False, Optional ByVal IncAziDeg As Double = 0)
        Dim DegList() As Double
        Dim BSDFList() As Double
        ' DegList comes back in global angles for the two-column header variant. That is why later
        ' steps compare it against 90 and shift the signature.
        GetDataFromBSDFWizardFormat(FilePath, DegList, BSDFList, IncDeg)
        If SubtraceSingatureOrNot Then
            Try
                ' A failed subtraction is ignored here and the unsubtracted data is kept.
                ' SubtractSignature also catches its own errors.
                SubtractSignature(SubtraceFilePath, DegList, BSDFList, IncDeg)
            Catch ex As Exception

            End Try
        End If
        gData_RawDataType = clsSphereData.DataTypes.BSDF
        Dim SphereData As New clsSphereData(IncDeg, IncAziDeg)
        Dim NewPtCollection As New Collection
        Dim ctrlNewPtCollection As Microsoft.VisualBasic.Collection = NewPtCollection
        If Not ctrlNewPtCollection Is Nothing Then ctrlNewPtCollection.Clear()
        For i As Integer = 0 To UBound(DegList)
            Dim NewPoint As New PointF
            ' Points past plus or minus 90 degrees are dropped. For example, a measured 70 with
            ' IncDeg 30 becomes 100 and is skipped.
            If Math.Abs(DegList(i)) > 90 Then GoTo nexti
            NewPoint.X = DegList(i)
            NewPoint.Y = BSDFList(i)
            NewPtCollection.Add(NewPoint)
nexti:
        Next
        ' Every kept point goes into this one slice as a control point.
        Dim NewSlice As New clsSliceData(0)
        With NewSlice
            .CtrlPntCollection = NewPtCollection
        End With
        SphereData.AddSlice(NewSlice)
        SphereData.RawDataType = clsSphereData.DataTypes.BSDF
        ' The same sphere object goes into gData_Origin directly and into gData_Drawn through its
        ' processing routine.
        gData_Origin.AddSphere(SphereData)
        gData_Drawn.AddSphereWithDataProcess_Fbd(SphereData, 0, 0, clsSphereData.DataTypes.BSDF)
        AddIncRay2DGV_IncRay(IncDeg, IncAziDeg)

        frmImportDataInfo.txtDataInfo.Text = "No Info"
        ' Row 0 holds the first incidence ever added, which may not be this file's incidence, and
        ' it becomes the current one.
        gIncAngle_INC = CType(frmIncRaySelector.DGV_IncRay.Item("Incident Angle", 0).Value, Double)
        gAziAngle_INC = CType(frmIncRaySelector.DGV_IncRay.Item("Azimuth Angle", 0).Value, Double)
        frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True
        gData_LoadChk = True
        ' The azimuths of the current sphere replace the entries in the angle selector, and the
        ' first entry is then selected before the editor updates.
        Dim ang_beta() As Double = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth()
        frmAngManagerII.CtrlAngSelector.ClearAngles()
        For i As Integer = 0 To UBound(ang_beta)
            frmAngManagerII.CtrlAngSelector.AddAngle(ang_beta(i))
        Next
        frmMain.Text = "BSDF Converter (" & FilePath & ")"
        frmAngManagerII.UpdateCBoxSelector()
        frmAngManagerII.CtrlAngSelector.SelectedID = 0
        frmAngManagerII.UpdateAngularEditor()
    End Sub

    ''' <summary>
    ''' Finds the first line whose first three tokens, joined after space normalization, read
    ''' "Incidentangle(deg):" and parses the fourth token. Lines with too few tokens throw inside
    ''' the Try and are skipped. It returns 0 when no line matches, which looks the same as a real
    ''' 0-degree incidence.
    ''' </summary>
    Public Function GetIncDegFromBSDFWizardFormat(ByVal FilePath As String) As Double
        Dim sr As New StreamReader(FilePath)
        Dim s As String
        Dim sarr() As String
        Dim IncDeg As Double
        Do While Not sr.EndOfStream
            s = RemoveRedundantSpace(sr.ReadLine(), True, True)
            sarr = s.Split(" ")
            Try
                If sarr(0) & sarr(1) & sarr(2) = "Incidentangle(deg):" Then
                    IncDeg = _CDbl(sarr(3))
                    sr.Close()
                    Return IncDeg
                End If
            Catch ex As Exception

            End Try
        Loop
        sr.Close()
        Return 0
    End Function

    ''' <summary>
    ''' The match is a case-insensitive substring test, and the value is the text after the first
    ''' colon. It returns -1 when no line matches.
    ''' </summary>
    Public Function GetWaveLengthFromBSDFWizardFormat(ByVal FilePath As String) As Double
        Dim sr As New StreamReader(FilePath)
        Dim s As String = ""
        Do While Not sr.EndOfStream
            s = sr.ReadLine()
            s = RemoveRedundantSpace(s, True, True)
            If InStr(LCase(s), "wave length (um)") > 0 Then
                sr.Close()
                Return _CDbl(s.Split(":")(1))
            End If
        Loop
        sr.Close()
        Return -1
    End Function

    ''' <summary>
    ''' FlagBeginReading works as a state value. -1 means still looking for a header, 0 means the
    ''' two-column variant and 1 means the three-column variant. Data rows are read until the first
    ''' line that fails to parse. If no header is found, both arrays stay unassigned.
    ''' </summary>
    Private Sub GetDataFromBSDFWizardFormat(ByVal FilePath As String, ByRef DegList() As Double, ByRef BSDFList() As Double, ByVal IncAngle As Double)
        Dim count As Integer = 0
        Dim s As String
        Dim FlagBeginReading As Integer = -1
        Dim sr As New StreamReader(FilePath)
        Dim sarr() As String
        s = ""
        Dim TemDeg As Double
        Dim TemBSDF As Double
        Do While Not sr.EndOfStream
            s = sr.ReadLine()
            s = RemoveRedundantSpace(s, True, True)
            sarr = s.Split(" ")
            If FlagBeginReading = 0 Then
                Try
                    ' In this variant the angles are relative to incidence, so a value of -10 with
                    ' IncAngle 30 is stored as 20.
                    TemDeg = _CDbl(sarr(0)) + IncAngle
                    TemBSDF = _CDbl(sarr(1))
                Catch ex As Exception
                    Exit Do
                End Try
                ReDim Preserve DegList(0 To count)
                ReDim Preserve BSDFList(0 To count)
                DegList(count) = TemDeg
                BSDFList(count) = TemBSDF
                count += 1
            ElseIf FlagBeginReading = 1 Then
                Try
                    ' In the polar-angle variant the second column is taken as the angle with no
                    ' incidence offset, and the third column as the BSDF.
                    TemDeg = _CDbl(sarr(1))
                    TemBSDF = _CDbl(sarr(2))
                Catch ex As Exception
                    Exit Do
                End Try
                ReDim Preserve DegList(0 To count)
                ReDim Preserve BSDFList(0 To count)
                DegList(count) = TemDeg
                BSDFList(count) = TemBSDF
                count += 1
            Else
                Try
                    ' Headers are matched as whole lines after space normalization, so any other
                    ' spelling leaves the state at -1.
                    If s = "Angle Data Follows [angle (deg), BSDF]:" Then
                        FlagBeginReading = 0
                        GoTo nexti
                    ElseIf s = "Angle Data Follows [angle (deg), polar angle, BSDF]:" Then
                        FlagBeginReading = 1
                        GoTo nexti
                    End If
                Catch ex As Exception

                End Try
            End If
nexti:
        Loop
        sr.Close()
    End Sub

    Private Sub SubtractSignature(ByVal SignatureFilePath As String, ByRef DegList() As Double, ByRef BSDFList() As Double, Optional ByVal AdjustDataToGlobalSysByIncDeg As Double = 0)
        Try
            Dim count As Integer = 0
            Dim SignatureDeg() As Double = Nothing
            Dim SignatureBSDF() As Double = Nothing
            Dim FlagBeginReading As Boolean = False
            Dim BSDFColumn As Integer = 1
            Dim sr As New StreamReader(SignatureFilePath)
            Dim sarr() As String
            Dim TemDeg As Double
            Dim TemBSDF As Double
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Do While Not sr.EndOfStream
                ' Each line is normalized and split on single spaces before any header or data
                ' check.
                sarr = RemoveRedundantSpace(sr.ReadLine(), True, True).Split(" ")
                If FlagBeginReading Then
                    Try
                        TemDeg = _CDbl(sarr(0))
                        TemBSDF = _CDbl(sarr(BSDFColumn))
                    Catch ex As Exception
                        ' The first line that fails to parse ends the signature table, and the
                        ' lines read so far are kept.
                        Exit Do
                    End Try
                    ReDim Preserve SignatureDeg(0 To count)
                    ReDim Preserve SignatureBSDF(0 To count)
                    SignatureDeg(count) = TemDeg
                    SignatureBSDF(count) = TemBSDF
                    count += 1
                Else
                    Try
                        ' Joining the first three tokens matches both header variants. The angle
                        ' is read from column 0, and the BSDF from column 2 in the variant with a
                        ' polar angle column, else from column 1.
                        If sarr(0) & sarr(1) & sarr(2) = "AngleDataFollows" Then
                            FlagBeginReading = True
                            If Array.IndexOf(sarr, "polar") >= 0 Then BSDFColumn = 2
                            Continue Do
                        End If
                    Catch ex As Exception

                    End Try
                End If
            Loop
            ' The reader is closed before subtraction begins.
            sr.Close()
            ' With no signature data the first interpolation throws, and the outer Catch leaves
            ' the data unsubtracted. DegList already holds global angles, so the signature (angles
            ' relative to incidence) is read at DegList(i) - AdjustDataToGlobalSysByIncDeg.
            For i As Integer = 0 To UBound(DegList)
                BSDFList(i) = BSDFList(i) - GetLinearInterpolationValue(SignatureDeg, SignatureBSDF, DegList(i) - AdjustDataToGlobalSysByIncDeg)
                ' Negative results are clamped to 0, so a signature larger than the measurement
                ' gives zero instead of a negative BSDF.
                If BSDFList(i) < 0 Then BSDFList(i) = 0
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Linear interpolation over ascending DegList. For DegList 0, 10 and ValueList 2, 4, a Deg of
    ''' 5 gives 2 + (2/10)*5 = 3. Angles outside the list return 0. A Deg equal to the last element
    ''' finds no larger entry and also returns the default 0.
    ''' </summary>
    Private Function GetLinearInterpolationValue(ByVal DegList() As Double, ByVal ValueList() As Double, ByVal Deg As Double) As Double
        If Deg < DegList(0) Or Deg > DegList(UBound(DegList)) Then Return 0
        For i As Integer = 0 To UBound(DegList)
            If Deg < DegList(i) Then
                Return ValueList(i - 1) + (ValueList(i) - ValueList(i - 1)) / (DegList(i) - DegList(i - 1)) * (Deg - DegList(i - 1))
            End If
        Next
    End Function

    ''' <summary>
    ''' Parses a signature file like GetDataFromBSDFWizardFormat. The difference is that both
    ''' variants read the angle from column 0, and every angle is then shifted by
    ''' AdjustDataToGlobalSysByIncDeg. Any exception is swallowed, which leaves the arrays as parsed
    ''' so far.
    ''' </summary>
    Private Sub GetSignatureData(ByVal SignatureFilePath As String, ByRef SignatureDeg() As Double, ByRef SignatureValue() As Double, Optional ByVal AdjustDataToGlobalSysByIncDeg As Double = 0)
        Try
            Dim count As Integer = 0

            ' The arrays start with one zero entry, so a file without a header yields a single (0,
            ' 0) point.
            ReDim SignatureDeg(0)
            ReDim SignatureValue(0)
            Dim FlagBeginReading As Integer = -1
            Dim sr As New StreamReader(SignatureFilePath)
            Dim s As String
            Dim sarr() As String
            s = ""
            Dim TemDeg As Double
            Dim TemBSDF As Double
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Do While Not sr.EndOfStream
                s = sr.ReadLine()
                s = RemoveRedundantSpace(s, True, True)
                sarr = s.Split(" ")
                If FlagBeginReading = 0 Then
                    Try
                        TemDeg = _CDbl(sarr(0))
                        TemBSDF = _CDbl(sarr(1))
                    Catch ex As Exception
                        Exit Do
                    End Try
                    ReDim Preserve SignatureDeg(0 To count)
                    ReDim Preserve SignatureValue(0 To count)
                    SignatureDeg(count) = TemDeg
                    SignatureValue(count) = TemBSDF
                    count += 1
                ElseIf FlagBeginReading = 1 Then
                    Try
                        TemDeg = _CDbl(sarr(0))
                        ' The polar-angle variant keeps column 0 as the angle and takes the BSDF
                        ' from column 2.
                        TemBSDF = _CDbl(sarr(2))
                    Catch ex As Exception
                        Exit Do
                    End Try
                    ReDim Preserve SignatureDeg(0 To count)
                    ReDim Preserve SignatureValue(0 To count)
                    SignatureDeg(count) = TemDeg
                    SignatureValue(count) = TemBSDF
                    count += 1
                Else
                    Try
                        If s = "Angle Data Follows [angle (deg), BSDF]:" Then
                            FlagBeginReading = 0
                            GoTo nexti
                        ElseIf s = "Angle Data Follows [angle (deg), polar angle, BSDF]:" Then
                            FlagBeginReading = 1
                            GoTo nexti
                        End If
                    Catch ex As Exception

                    End Try
                End If
nexti:
            Loop
            sr.Close()
            ' This moves the angles to global coordinates. For example, an offset of 30 turns a
            ' signature angle of 5 into 35.
            For i As Integer = 0 To UBound(SignatureDeg)
                SignatureDeg(i) = SignatureDeg(i) + AdjustDataToGlobalSysByIncDeg
            Next
        Catch ex As Exception

        End Try
    End Sub

End Module
