' Loads angular intensity tables from text files into the program's sphere and slice data model,
' and adds helpers to sample, generate and export BSDF data. Import_TPCandelaFile first counts the
' horizontal angles and reads the whole table (or an OPTIS block when gFileFormat is bsdf).
' CoordinateTransform then folds the table into slices with signed theta, which fill a
' clsSphereData stored in gData_Origin and, after processing, in gData_Drawn. Import_OxyTech2
' builds the same structure from three list readers. Both imports then write the incident-ray
' grid, read its first row back into gIncAngle_INC and gAziAngle_INC, and refill the azimuth
' selector, so the shared globals and forms must already exist.
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports clsTPBasicClass
Imports MathTool

Partial Module subroutine
    ''' <summary>
    ''' Opens the workbook through the ODBC Excel driver and asks ADO for its table schema (20 is
    ''' the ADO tables schema). GetRows with -1 fetches every remaining row from the first record
    ''' but keeps only field index 2, so the result is a two-dimensional array with one column of
    ''' table names. The COM connection is released before returning so that Excel does not keep the
    ''' file locked.
    ''' </summary>
    Private Function Get_Xls_Sht(ByVal XlsFile As String)
        Dim oCn, rs, GetXls As Object
        oCn = CreateObject("ADODB.Connection")
        oCn.Open("Provider=MSDASQL.1;DRIVER={Microsoft Excel Driver (*.xls)};DBQ=" & XlsFile) 'Connection String
        rs = oCn.OpenSchema(20)
        GetXls = rs.GetRows(-1, 1, 2) '(period,schema_name) 
        If Marshal.IsComObject(oCn) Then Marshal.ReleaseComObject(oCn) 'Release COM to avoid file still Lock in EXCEL.
        Return GetXls
    End Function

    ''' <summary>
    ''' Returns False and shows a warning if any step inside the Try fails. Once the Try succeeds,
    ''' the code after it has no exception handling.
    ''' </summary>
    Public Function Import_TPCandelaFile(ByVal FilePath As String, ByVal IncThetaDeg As Double, Optional ByVal IncAziDeg As Double = 0.0) As Boolean
        Dim ThetaDeg_List_whole(), tmpPhi() As Double, CandelaData(,) As Double
        Dim Num_Theta, p As Integer, ThetaDeg_List(), PhiDeg_List(), CandelaD(,) As Double
        Dim newClsSphere As clsSphereData

        'Use SollaTor Data
        Try
            'Prepare SollaTor data
            'Retrieving data from ray file
            Num_Theta = GetNumberOfHorizontal(FilePath)
            ' The ByRef outputs are reset to Nothing so that the readers start from empty arrays
            ' and data left over from an earlier import cannot leak in.
            tmpPhi = Nothing
            ThetaDeg_List_whole = Nothing 'Reset
            CandelaData = Nothing 'Reset
            If gFileFormat = FileFormat.bsdf Then
                ' A SPEOS file holds the same horizontal/vertical table as one OPTIS block.
                GetMeasuredData_EachIncAng_OPTIS(FilePath, 0, ThetaDeg_List_whole, tmpPhi, CandelaData)
            Else
                ' The horizontal angles from the file header come back in ThetaDeg_List_whole, and
                ' the vertical angles in tmpPhi. CandelaData is indexed (horizontal, vertical).
                GetWholeDataAndVerticalAngles(FilePath, Num_Theta, ThetaDeg_List_whole, tmpPhi, CandelaData)
            End If
            ThetaDeg_List = Nothing
            PhiDeg_List = Nothing
            CandelaD = Nothing
            ' The vertical list is passed as the theta axis and the header list as the phi axis.
            ' Rows at 180 degrees or more are folded onto negative theta of the matching row below
            ' 180, so CandelaD ends up as (phi row, signed theta column).
            CoordinateTransform(tmpPhi, ThetaDeg_List_whole, CandelaData, ThetaDeg_List, PhiDeg_List, CandelaD)

            gData_RawDataType = clsSphereData.DataTypes.INTENSITY
            newClsSphere = New clsSphereData(IncThetaDeg, IncAziDeg)
            Dim newClsCollect As Collection, pt As PointF, p2 As Integer 'Used for Add control points to the clsSlice parameters.

            ' Each row of CandelaD becomes one clsSliceData at PhiDeg_List(p), with (theta, value)
            ' points as its control points.
            For p = 0 To UBound(CandelaD)
                newClsCollect = New Collection
                newClsCollect.Clear()
                For p2 = 0 To UBound(CandelaD, 2) 'Remove control points that larger than 90 degree. It will degrade the speed of drawing curve significantly!
                    pt = Nothing
                    ' Columns with |theta| above 90 are left out, so a slice can hold fewer points
                    ' than the table has columns.
                    If Abs(ThetaDeg_List(p2)) <= 90 Then
                        pt.X = ThetaDeg_List(p2)
                        pt.Y = CandelaD(p, p2)
                        newClsCollect.Add(pt)
                    End If
                Next
                Dim newClsSlice As New clsSliceData(PhiDeg_List(p))
                With newClsSlice
                    .CtrlPntCollection = newClsCollect
                End With
                newClsSphere.AddSlice(newClsSlice)
            Next
            newClsSphere.RawDataType = clsSphereData.DataTypes.INTENSITY
            ' Both forbidden radii start at 0, and each Update call follows its own assignment so
            ' that the derived forbidden vector matches the new radius.
            newClsSphere.ForbiddenRadius_Fwd = 0.0 'Default Forbidden Angle
            newClsSphere.UpdateFbdVec_Fwd()

            newClsSphere.ForbiddenRadius_Bck = 0.0 'Default Forbidden Angle
            newClsSphere.UpdateFbdVec_Bck()

            newClsSphere.Name = "IncAngle_Inc:" + IncThetaDeg.ToString + " " + "AziAngle_Inc:" + IncAziDeg.ToString
            ' The raw sphere is kept unchanged in gData_Origin. gData_Drawn gets a processed copy,
            ' using the forbidden angles typed in the form and the data type chosen by the radio
            ' button.
            gData_Origin.AddSphere(newClsSphere)

            If frmAngManagerII.RBtn_Intensity.Checked Then
                gData_Drawn.AddSphereWithDataProcess_Fbd(newClsSphere, frmAngManagerII.TxtFbdAng_Fwd.Text, frmAngManagerII.TxtFbdAng_Bck.Text, clsSphereData.DataTypes.INTENSITY)
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd(newClsSphere, frmAngManagerII.TxtFbdAng_Fwd.Text, frmAngManagerII.TxtFbdAng_Bck.Text, clsSphereData.DataTypes.BSDF)
            End If

            AddIncRay2DGV_IncRay(IncThetaDeg, IncAziDeg)

            frmImportDataInfo.txtDataInfo.Text = GetFileInfo(FilePath)

            ' The incident angles are read back from row 0 of the grid rather than from the
            ' arguments. These globals are the key used to look up the drawn sphere further down.
            gIncAngle_INC = frmIncRaySelector.DGV_IncRay.Item("Incident Angle", 0).Value
            gAziAngle_INC = frmIncRaySelector.DGV_IncRay.Item("Azimuth Angle", 0).Value
            frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True
            gData_LoadChk = True

        Catch ex As Exception
            MsgBox("File Import Failure! Please check the file! ", , "Warning")
            Return False
        End Try

        Dim AllAzimuth_Radian() As Double
        ' The azimuths of the sphere just drawn become the selectable angles. Selecting ID 0
        ' afterwards assumes that at least one slice was added.
        AllAzimuth_Radian = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth 'Simple way to do it...

        frmAngManagerII.CtrlAngSelector.ClearAngles()

        For p = 0 To UBound(AllAzimuth_Radian)
            frmAngManagerII.CtrlAngSelector.AddAngle(AllAzimuth_Radian(p))
        Next
        frmMain.Text = "BSDF Converter (" + FilePath + ")"

        frmAngManagerII.UpdateCBoxSelector()

        frmAngManagerII.CtrlAngSelector.SelectedID = 0

        Return True
    End Function

    ''' <summary>
    ''' Mirrors a half-range theta axis into a signed one. For example, with theta {0,10,20} and phi
    ''' {0,90,180,270}: NewThetaList is {-20,-10,0,10,20} and NewPhiList is {0,90}. The value at phi
    ''' 270 and theta 10 lands in row 1 (phi 90) at column 1 (-10).
    ''' </summary>
    Private Sub CoordinateTransform(ByVal OriginalThetaList() As Double, ByVal OriginalPhiList() As Double, ByVal OriginalData(,) As Double, _
                                    ByRef NewThetaList() As Double, ByRef NewPhiList() As Double, ByRef NewData(,) As Double)
        Dim Org_Theta_Index, Org_Phi_Index As Integer, Need2Switch As Boolean, New_Theta_ID As Integer, New_Phi_ID As Integer
        ' 2n-1 entries: n-1 negated values in reverse order, then the n originals, so theta 0
        ' appears only once, at index n-1.
        ReDim NewThetaList(OriginalThetaList.Length * 2 - 2)
        For Org_Theta_Index = 0 To UBound(OriginalThetaList) - 1
            NewThetaList(Org_Theta_Index) = -1 * OriginalThetaList(UBound(OriginalThetaList) - Org_Theta_Index)
        Next
        For Org_Theta_Index = 0 To UBound(OriginalThetaList)
            NewThetaList(UBound(OriginalThetaList) + Org_Theta_Index) = OriginalThetaList(Org_Theta_Index)
        Next

        ' Keeps only the first half of the phi list. This assumes the list is split evenly, with
        ' every angle below 180 in the first half and its opposite angle exactly Length/2
        ' positions later.
        ReDim NewPhiList(OriginalPhiList.Length / 2 - 1)
        For Org_Phi_Index = 0 To UBound(NewPhiList)
            NewPhiList(Org_Phi_Index) = OriginalPhiList(Org_Phi_Index)
        Next

        ReDim NewData(UBound(NewPhiList), UBound(NewThetaList))

        For Org_Phi_Index = 0 To UBound(OriginalData)
            For Org_Theta_Index = 0 To UBound(OriginalData, 2)
                ' For a row below 180 degrees, the row index stays the same and theta goes to the
                ' positive side. For a row at 180 or more, the row index moves back by half the
                ' list and theta is written mirrored to the negative side.
                If OriginalPhiList(Org_Phi_Index) < 180 Then
                    New_Phi_ID = Org_Phi_Index
                    Need2Switch = False
                Else
                    New_Phi_ID = Org_Phi_Index - OriginalPhiList.Length / 2
                    Need2Switch = True
                End If
                If Need2Switch Then
                    New_Theta_ID = UBound(OriginalThetaList) - Org_Theta_Index
                Else
                    New_Theta_ID = UBound(OriginalThetaList) + Org_Theta_Index
                End If
                ' Column n-1 (theta 0) is written by both halves. The row of the later, opposite
                ' phi is processed last, so its value wins.
                NewData(New_Phi_ID, New_Theta_ID) = OriginalData(Org_Phi_Index, Org_Theta_Index)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Collects every numeric token from the first line whose first value is 0 (the header row of
    ''' horizontal angles) to the end of the file, in one flat array. Lines before that header are
    ''' skipped, and tokens that fail to parse before it are ignored.
    ''' </summary>
    Private Sub GetWholeDataAndVerticalAngles(ByVal FilePath As String, ByVal NumberOfHorizontal As Integer, ByRef HorizontalAngleList() As Double, ByRef VerticalAng() As Double, ByRef CandelaData(,) As Double)
        Dim objStreamReader As New StreamReader(FilePath)
        Dim strLine() As String, v_cnt, h_cnt As Integer
        Dim scr_value As Integer
        '========================================================
        'Retrieving data from ray file
        '========================================================
        Dim ScrDataArr() As Double = Nothing
        Dim cnt, VerticalLines_Count As Integer
        Dim FoundFirstZeroIncidentAngle As Boolean = False

        cnt = 0
        While Not objStreamReader.EndOfStream 'Loop until end of file has been reached.
            'Read a line and store it into strLine.
            strLine = RemoveRedundantSpace(objStreamReader.ReadLine(), True, True).Split(CChar(" "))
            If FoundFirstZeroIncidentAngle = False Then
                If strLine Is Nothing = False Then
                    Try
                        ' The jump sends the header line itself to the parsing branch, so its
                        ' values become the first entries of ScrDataArr.
                        If _CDbl(strLine(0)) = 0.0 Then FoundFirstZeroIncidentAngle = True : GoTo AnalyzeData
                    Catch ex As Exception
                        'Pass
                    End Try
                End If
            Else
AnalyzeData:
                For h_cnt = 0 To UBound(strLine) 'Loop for each value
                    If strLine(h_cnt) <> "" Then
                        ' The array grows one element at a time. This gives the exact token count
                        ' but copies the array on every value.
                        ReDim Preserve ScrDataArr(cnt) 'Resize array with preservation
                        ScrDataArr(cnt) = _CDbl(strLine(h_cnt)) 'Convert String to Double
                        cnt += 1
                    End If
                Next
            End If
        End While
        objStreamReader.Close() 'Close file

        '---- Record the theta angle array
        ReDim HorizontalAngleList(NumberOfHorizontal - 1)
        For h_cnt = 0 To NumberOfHorizontal - 1
            ' The first NumberOfHorizontal tokens are the header angles, so the row that comes
            ' back from GetNumberOfHorizontal must list exactly that many values.
            HorizontalAngleList(h_cnt) = ScrDataArr(h_cnt)
        Next

        VerticalLines_Count = 0
        v_cnt = NumberOfHorizontal
        While v_cnt <= UBound(ScrDataArr)
            ' Each data row is one vertical angle followed by NumberOfHorizontal values, so row k
            ' starts at N + k(N+1). For N=4, vertical angles sit at indexes 4, 9, 14 and so on.
            ' The test (v_cnt - rows found) Mod N = 0 is true exactly at those positions.
            If (v_cnt - VerticalLines_Count) Mod NumberOfHorizontal = 0 Then
                ReDim Preserve VerticalAng(VerticalLines_Count)
                VerticalAng(VerticalLines_Count) = ScrDataArr(v_cnt) 'coloum data
                VerticalLines_Count += 1 'how many verticle data
                v_cnt += NumberOfHorizontal
            Else
                v_cnt += 1
            End If
        End While

        ReDim CandelaData(NumberOfHorizontal - 1, UBound(VerticalAng))
        cnt = 0
        For scr_value = 0 To VerticalLines_Count - 1 Step 1
            For h_cnt = 1 To NumberOfHorizontal Step 1
                ' For N=4, row 0 reads its values from indexes 5 to 8 and row 1 from indexes 10 to
                ' 13, which skips each row's leading vertical angle.
                CandelaData(h_cnt - 1, scr_value) = ScrDataArr(NumberOfHorizontal + scr_value * (NumberOfHorizontal + 1) + h_cnt)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Finds the header row, the first line whose first value is 0, and derives the column count
    ''' from the step between its first two angles. For example, "0 5 10 …" gives 360/5 = 72. If the
    ''' file has no such line, it returns -1.
    ''' </summary>
    Private Function GetNumberOfHorizontal(ByVal FilePath As String) As Integer
        Dim objStreamReader As New StreamReader(FilePath)
        Dim strLine() As String, numOfHor As Integer
        '========================================================
        'Retrieving data from ray file
        '========================================================
        While Not objStreamReader.EndOfStream 'Loop until end of file has been reached.
            'Read a line and store it into strLine.
            strLine = RemoveRedundantSpace(objStreamReader.ReadLine(), True, True).Split(CChar(" "))
            'Check strLine is empty or not, if not, then observe the data.
            If strLine Is Nothing = False Then
                ' A line that is blank, has a single token, is non-numeric or gives a result that
                ' will not fit an Integer throws here, and the exception is swallowed so the
                ' search goes on with the next line.
                Try
                    If CDbl(strLine(0)) = 0 Then
                        numOfHor = 360 / (strLine(1) - strLine(0))
                        objStreamReader.Close() 'Close file
                        Return numOfHor
                    End If
                Catch ex As Exception
                    'Pass
                End Try
            End If
        End While
        objStreamReader.Close() 'Close file
        Return -1
    End Function

    ''' <summary>
    ''' Picks SampleNum+1 beta values from 0 to 2 so that each interval holds an equal share of the
    ''' accumulated sum, which is an inverse of the cumulative curve.
    ''' </summary>
    Public Sub GetBetaArr_SmartSampling(ByVal Candela As clsBSDFDistribute, ByVal SampleNum As Integer, ByRef BetaArr_Sample() As Double)
        Dim BetaArr(20) As Double, AccumulateFlux(20) As Double, cnt As Integer, cnt2 As Integer

        ' 21 reference points spaced 0.1 apart from 0 to 2, each holding the weighted sum below
        ' that beta.
        For cnt = 0 To 20
            BetaArr(cnt) = (cnt * 2) / 20
            AccumulateFlux(cnt) = ValSumWithinGivenBeta(Candela, BetaArr(cnt))
        Next

        ReDim BetaArr_Sample(SampleNum)
        For cnt = 0 To SampleNum
            If cnt = SampleNum Then 'To make sure the last one must be 2.
                BetaArr_Sample(cnt) = 2
            Else
                For cnt2 = 0 To 20
                    ' The target is k/SampleNum of the total. The equal branch does not exit, so
                    ' on a flat stretch the result becomes the last beta that still matches the
                    ' target.
                    If AccumulateFlux(20) * cnt / SampleNum = AccumulateFlux(cnt2) Then
                        BetaArr_Sample(cnt) = BetaArr(cnt2)
                    ElseIf AccumulateFlux(20) * cnt / SampleNum < AccumulateFlux(cnt2) Then
                        ' Linear interpolation between the two bracketing reference points. For
                        ' example, with a total of 10, SampleNum 4 and k=1, the target is 2.5.
                        ' With Acc(3)=2 and Acc(4)=3 the result is 0.3 + 0.1*0.5 = 0.35.
                        BetaArr_Sample(cnt) = BetaArr(cnt2 - 1) + (BetaArr(cnt2) - BetaArr(cnt2 - 1)) * (AccumulateFlux(20) * cnt / SampleNum - AccumulateFlux(cnt2 - 1)) / (AccumulateFlux(cnt2) - AccumulateFlux(cnt2 - 1))
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds AngularTable values weighted by sin(theta), over every grid point whose converted beta
    ''' is strictly below BetaVal. This makes it the cumulative function that
    ''' GetBetaArr_SmartSampling inverts.
    ''' </summary>
    Public Function ValSumWithinGivenBeta(ByVal Candela As clsBSDFDistribute, ByVal BetaVal As Double)
        Dim axisTheta() As Double = Candela.AxisTheta, axisPhi() As Double = Candela.AxisPhi, accSum As Double
        Dim cntTheta As Integer, cntPhi As Integer, bet, phi As Double

        For cntTheta = 0 To UBound(axisTheta)
            For cntPhi = 0 To UBound(axisPhi)
                Candela.ThetaPhi2BetaPhi(axisTheta(cntTheta), axisPhi(cntPhi), bet, phi)
                If bet < BetaVal Then
                    accSum += Candela.AngularTable(cntTheta, cntPhi) * Sin(axisTheta(cntTheta) * PI / 180)
                End If
            Next cntPhi
        Next cntTheta

        Return accSum
    End Function

    ''' <summary>
    ''' Fills Candela with a theta grid of Num_Theta+1 points from 0 to 90 and a phi grid of
    ''' Num_Phi+1 points from 0 to 360, so both 0 and 360 appear. Both counts must be positive
    ''' because they are used as divisors. For example, Num_Theta=90 gives steps of 1 degree.
    ''' </summary>
    Public Sub GenBSDFIntensityDistributebyABg(ByRef Candela As clsBSDFDistribute, ByVal Value_A As Double, ByVal Value_B As Double, ByVal Value_g As Double, ByVal Num_Theta As Integer, ByVal Num_Phi As Integer)
        Dim Table(,) As Double, Theta(), Phi() As Double
        Dim cntT, cntP As Integer

        ReDim Theta(Num_Theta)
        ReDim Phi(Num_Phi)
        ReDim Table(Num_Theta, Num_Phi)

        For cntT = 0 To Num_Theta
            Theta(cntT) = cntT * 90 / Num_Theta
        Next
        For cntP = 0 To Num_Phi
            Phi(cntP) = cntP * 360 / Num_Phi
        Next
        For cntT = 0 To Num_Theta
            For cntP = 0 To Num_Phi
                ' It is important to multiply cos(theta) term for candela in power analysis.
                Table(cntT, cntP) = Candela.GetBSDFbyABg(Value_A, Value_B, Value_g, Theta(cntT), Phi(cntP)) * Cos(PI * Theta(cntT) / 180)
            Next
        Next

        ' The axes are set before the table, so the stored table dimensions match the axes just
        ' assigned.
        Candela.Set_AxisTheta(Theta)
        Candela.Set_AxisPhi(Phi)
        Candela.Set_AngularTable(Table)

    End Sub

    'Copying source file to Env
    Public Sub ExportSrcFile(ByVal fName As String, Optional ByVal PropertyCatalog As String = "", Optional ByVal PropertName As String = "", Optional ByVal SolveType As GlobalVariables.SolveForCode = SolveForCode.None)
        Dim TP As clsTPBasicClass.clsTPBasicClass, ckT As Long, chk As Boolean
        'Load Simulator
        Try
            ' If creating the simulator object throws, the user sees an error and nothing is
            ' exported.
            TP = New clsTPBasicClass.clsTPBasicClass(True, True)
        Catch ex As Exception
            MsgBox("Unable to launch SollaTor, operation will be aborted!", , "Error")
            Exit Sub
        End Try
        ckT = My.Computer.Clock.TickCount
        chk = False
        ' Polls for up to 5000 ms until the simulator reports that it exists, pumping UI events
        ' between checks. If it never appears, the sub returns without importing anything and
        ' without a message.
        Do While Not (chk Or (My.Computer.Clock.TickCount - ckT) > 5000)
            chk = clsTPBasicClass.clsTPBasicClass.IsSimulatorExist
            My.Application.DoEvents()
        Loop
        If chk Then
            'Waiting until done
            TP.ImportDataBase(fName)
            If SolveType <> SolveForCode.None Then 'Reset Solve-For Scalar and Property
                ' Builds a command of the form (property:solve-for "Name" "Catalog" "Property"),
                ' with the enum member name as the first argument.
                TP.SendCommand("(property:solve-for """ + SolveType.ToString + """ """ + PropertyCatalog + """ """ + PropertName + """)")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pipeline as Import_TPCandelaFile, except that theta, azimuth and data come from
    ''' separate readers with no folding step, and the import-info text box is not updated.
    ''' </summary>
    Public Function Import_OxyTech2(ByVal FilePath As String, ByVal IncThetaDeg As Double, Optional ByVal IncAziDeg As Double = 0.0) As Boolean
        'Use OxyTech2 SollaTor Data

        Dim ThetaDeg_List() As Double, PhiDeg_List() As Double, CandelaData(,) As Double
        Dim p As Integer

        Try
            'Prepare SollaTor data, retreving data from rayfile
            '#1 retreive Theta angle
            ThetaDeg_List = Nothing
            PhiDeg_List = Nothing
            ThetaDeg_List = GetThetaListOfOxy2(FilePath)

            '#2 retreive Phi angle
            PhiDeg_List = GetAziListOfOxy2(FilePath)

            '#3 retreive data
            CandelaData = Nothing
            ' The readers must return data indexed (azimuth row, theta column), because the loop
            ' below pairs row p with PhiDeg_List(p) and column p2 with ThetaDeg_List(p2).
            CandelaData = GetDataListOfOxy2(FilePath, ThetaDeg_List.Length, PhiDeg_List.Length)

            Dim gp As New Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase
            frmProgressBar.Label_Status.Text = "Building Data Tree..."
            frmProgressBar.GroupBox1.Visible = True
            ' Events are pumped here so that the progress label repaints before the slow tree
            ' building starts.
            gp.DoEvents()

            gData_RawDataType = clsSphereData.DataTypes.INTENSITY
            Dim newClsSphere As clsSphereData = New clsSphereData(IncThetaDeg, IncAziDeg)

            'Prepare Radiant Flux Dist
            newClsSphere.RawDataType = clsSphereData.DataTypes.INTENSITY

            For p = 0 To UBound(CandelaData)

                Dim newClsCollect As Collection, pt As PointF, p2 As Integer 'Used for Add control points to the clsSlice parameters.

                newClsCollect = New Collection
                newClsCollect.Clear()

                ' Only theta within ±90 becomes a control point, as in the other import, so slices
                ' can be shorter than the table rows.
                For p2 = 0 To UBound(CandelaData, 2) 'Remove control points that larger than 90 degree. It will degrade the speed of drawing curve significantly!
                    pt = Nothing
                    If Abs(ThetaDeg_List(p2)) <= 90 Then
                        pt.X = ThetaDeg_List(p2)
                        pt.Y = CandelaData(p, p2)
                        newClsCollect.Add(pt)
                    End If
                Next

                Dim newClsSlice As New clsSliceData(PhiDeg_List(p))
                With newClsSlice
                    .CtrlPntCollection = newClsCollect
                End With

                newClsSphere.AddSlice(newClsSlice)
            Next
            newClsSphere.RawDataType = clsSphereData.DataTypes.INTENSITY
            newClsSphere.ForbiddenRadius_Fwd = 0.0 'Default Forbidden Angle
            newClsSphere.UpdateFbdVec_Fwd()

            newClsSphere.ForbiddenRadius_Bck = 0.0 'Default Forbidden Angle
            newClsSphere.UpdateFbdVec_Bck()

            newClsSphere.Name = "IncAngle_Inc:" + IncThetaDeg.ToString + " " + "AziAngle_Inc:" + IncAziDeg.ToString
            gData_Origin.AddSphere(newClsSphere)

            If frmAngManagerII.RBtn_Intensity.Checked Then
                gData_Drawn.AddSphereWithDataProcess_Fbd(newClsSphere, frmAngManagerII.TxtFbdAng_Fwd.Text, frmAngManagerII.TxtFbdAng_Bck.Text, clsSphereData.DataTypes.INTENSITY)
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd(newClsSphere, frmAngManagerII.TxtFbdAng_Fwd.Text, frmAngManagerII.TxtFbdAng_Bck.Text, clsSphereData.DataTypes.BSDF)
            End If

            AddIncRay2DGV_IncRay(IncThetaDeg, IncAziDeg)

            ' The first grid row decides the key that the azimuth lookup below uses, not the
            ' IncThetaDeg and IncAziDeg passed in.
            gIncAngle_INC = frmIncRaySelector.DGV_IncRay.Item("Incident Angle", 0).Value
            gAziAngle_INC = frmIncRaySelector.DGV_IncRay.Item("Azimuth Angle", 0).Value
            frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True
            gData_LoadChk = True

        Catch ex As Exception
            MsgBox("File Import Failure! Please check the file! ", , "Warning")
            Return False
        End Try

        Dim AllAzimuth_Radian() As Double
        ' Outside the Try, so a failed lookup here is not caught and False is not returned.
        AllAzimuth_Radian = gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth 'Simple way to do it...

        frmAngManagerII.CtrlAngSelector.ClearAngles()

        For p = 0 To UBound(AllAzimuth_Radian)
            frmAngManagerII.CtrlAngSelector.AddAngle(AllAzimuth_Radian(p))
        Next

        frmMain.Text = "BSDF Converter (" + FilePath + ")"

        frmAngManagerII.UpdateCBoxSelector()

        frmAngManagerII.CtrlAngSelector.SelectedID = 0

        Return True

    End Function
End Module
