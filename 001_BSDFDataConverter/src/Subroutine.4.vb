' Reads a workbook of paired scatter-measurement sheets through Excel automation and turns each
' pair into one sphere data set made of angular slices. Import_PIDC_XLS first lists the sheet
' names. For each pair it reads both sheets into one shared polar-by-azimuth matrix, averages the
' near-normal readings into the polar-0 row, cuts the matrix into slices and adds the sphere to
' gData_Origin. Once the pairs are stored, it passes every sphere in gData_Origin to gData_Drawn
' with the forbidden angles and data type chosen on frmAngManagerII, then refreshes the angle
' selector, window title and chart. A failure while reading the workbook shows a warning and
' returns False.
Imports MathTool
Imports Microsoft.VisualBasic.ApplicationServices
Imports clsTPBasicClass
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports ControL_GraphChart2D.clsScaleInfo
Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX.Direct3D


Partial Module subroutine

#Region "IN_SUB <-20140525 II>: Import new data from Excel file with PIDC: 'Import_PIDC_XLS'"
    '======================================================================================
    ' <Function>: Import_PIDC_XLS(FilePath)
    ' INPUT:  'FilePath' -- the source data file path.
    ' OUTPUT: Boolean
    '======================================================================================
    Public Function Import_PIDC_XLS(ByVal FilePath As String) As Boolean

        '--. 1. Load data file: 
        '-------------------
        Dim SheetsName() As String   '<-- Is a dynamic array variable.
        ' Get_Xls_Sht supplies the workbook's sheet names. Each name is trimmed of a trailing "$"
        ' and has "#" replaced with "." so it can be split on "_" further down.
        Dim ExSht As Object = Get_Xls_Sht(FilePath)

        ReDim SheetsName(0)   '<-- Redim be used to both dimension & re-dimension a dynamic array.
        ' ii ends as the index of the last name, which is the sheet count minus one. With no
        ' sheets it stays -1 and SheetsName(0) stays empty.
        Dim ii As Integer = -1

        For Each Item As Object In ExSht
            ii = ii + 1
            ReDim Preserve SheetsName(ii)
            SheetsName(ii) = Replace(Item.TrimEnd("$").ToString, "#", ".")
        Next Item

        ' Set once before the loop and copied onto each sphere just before it is stored.
        gData_RawDataType = clsSphereData.DataTypes.BSDF   '<-- Add-In.

        '---
        Dim objXL As Object = Nothing
        Dim ObjWB As Object = Nothing
        Try
            ' Excel runs hidden. Sheet Item(2*i+1) is paired with name SheetsName(2*i), so the
            ' name list must follow the workbook's sheet order.
            objXL = CreateObject("Excel.Application")
            objXL.Visible = False
            ObjWB = objXL.Workbooks.Open(FilePath, True)

            '-- Read BSDF Data (%).
            Dim i As Integer

            ' Sheets are taken two at a time. The limit is a Double: with four sheets ii is 3,
            ' (3-1)/2 is 1, and pairs i=0 and i=1 use sheets 1-2 and 3-4.
            For i = 0 To (ii - 1) / 2
                ' The first name of a pair is split on "_". Field 3 with "L" removed gives the
                ' incident polar angle, field 2 with "P" removed gives the incident azimuth, and
                ' field 4 ("L" or "U") picks the branch below.
                Dim IncPol As Double = CType(Replace(SheetsName(2 * i).Split("_")(3), "L", ""), Double)
                Dim IncAzi As Double = CType(Replace(SheetsName(2 * i).Split("_")(2), "P", ""), Double)

                Dim AngInc As Integer

                Dim ObjTemp2 As Object
                Dim PolDeg, PolDiv As Double
                Dim PolAngSet(), AziAngSet() As Double
                Dim MatBSDF_S(,) As Double
                ' ValueSum and PolAzi_CNT gather every reading whose zenith rounds to polar index
                ' 0, from both sheets of the pair, for the average later written into row 0.
                Dim ValueSum As Double = 0
                Dim PolAzi_CNT As Integer = 0

                ObjTemp2 = ObjWB.Sheets.Item(2 * i + 1)   '<-- is a reference of the activate sheet.
                If SheetsName(2 * i).Split("_")(4) = "L" Then   '<-- Low Power.
                    '--
                    PolDeg = CType(ObjTemp2.cells(21, 1).Value.ToString.Split("d")(0), Double)
                    ' The text before "d" in cells A21 and A25 gives the polar and azimuth steps
                    ' in degrees. Steps of 5 and 10 give PolAngSet 0..90 (19 entries) and
                    ' AziAngSet 0..360 (37 entries), so the matrix is 19 x 37 and column 36 (360
                    ' deg) is the same direction as column 0.
                    PolDiv = CType(ObjTemp2.cells(25, 1).Value.ToString.Split("d")(0), Double)
                    ReDim PolAngSet(CType(90 / PolDeg, Integer))
                    ReDim AziAngSet(CType(360 / PolDiv, Integer))

                    ' Any cell that no sheet row maps to keeps the default 0.
                    ReDim MatBSDF_S(UBound(PolAngSet), UBound(AziAngSet))
                    For jj As Integer = 0 To UBound(PolAngSet)
                        PolAngSet(jj) = jj * PolDeg
                    Next

                    For j As Integer = 0 To UBound(AziAngSet)
                        AziAngSet(j) = j * PolDiv
                    Next

                    Dim RowNum_Ze1Sc_Info As Integer
                    Dim ColNum_Ze1Sc_Info, ColNum_AziSc_Info, ColNum_Data As Integer
                    Dim Zenit_Sc_Pol, Azimu_Sc_Azi As Object
                    Dim MaxPolNumber_INC As Integer
                    Dim DataStr As String

                    RowNum_Ze1Sc_Info = -1
                    ' Row 37 holds the column headers. Columns 1 to 13 are scanned, and if a
                    ' header appears twice the rightmost match wins.
                    Dim ColNum_RawData As Integer = 1   '<-- Reference of the EXCEL COLUMN NO..
                    Do
                        If ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "ZenitScatter" Then
                            ColNum_Ze1Sc_Info = ColNum_RawData
                        ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "AzimutScatter" Then
                            ColNum_AziSc_Info = ColNum_RawData
                        ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "BSDF(Abs)" Then
                            ColNum_Data = ColNum_RawData
                        End If
                        ColNum_RawData = ColNum_RawData + 1
                    Loop Until ColNum_RawData > 13

                    ' Data rows start at row 39. Reading stops after the row whose column-1 value
                    ' equals the integer before ":" in cell A32.
                    Do
                        RowNum_Ze1Sc_Info = RowNum_Ze1Sc_Info + 1
                        ' DoEvents lets the form keep repainting during the slow cell-by-cell COM
                        ' reads.
                        My.Application.DoEvents()

                        ' Zenith divided by PolDeg is rounded to a polar index. With a 5 deg step,
                        ' zenith 2 rounds to 0 and only feeds the average, while zenith 3 rounds
                        ' to 1 and is stored in the matrix.
                        If CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer) = 0 Then
                            ValueSum += CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Data).Value.ToString, Double)
                            PolAzi_CNT = PolAzi_CNT + 1
                        Else
                            '---
                            Zenit_Sc_Pol = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer)
                            ' Reflection azimuths are mirrored as 360 - |az|. With PolDiv 10, az
                            ' 30 goes to column 33 (330 deg), and az 0 wraps from 360 deg to
                            ' column 0.
                            Azimu_Sc_Azi = CType((360.0 - Abs(CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_AziSc_Info).Value.ToString, Double))) / PolDiv, Integer) Mod UBound(AziAngSet)   '<-- Do not forget the azimuth mirror!! 

                            ' A later row that maps to the same cell overwrites the earlier value.
                            MatBSDF_S(Zenit_Sc_Pol, Azimu_Sc_Azi) = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Data).Value.ToString, Double)
                        End If

                        ' Compared after the row is handled, so the row that matches A32 is itself
                        ' read before the loop exits.
                        MaxPolNumber_INC = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, 1).Value.ToString, Integer)
                        DataStr = ObjTemp2.cells(32, 1).Value.ToString

                    Loop Until (MaxPolNumber_INC - CType(DataStr.Split(":")(0), Integer)) = 0

                ElseIf SheetsName(2 * i).Split("_")(4) = "U" Then   '<-- High Power.

                    PolDeg = CType(ObjTemp2.cells(21, 1).Value.ToString.Split("d")(0), Double)
                    PolDiv = CType(ObjTemp2.cells(25, 1).Value.ToString.Split("d")(0), Double)
                    ReDim PolAngSet(CType(90 / PolDeg, Integer))
                    ReDim AziAngSet(CType(360 / PolDiv, Integer))

                    ReDim MatBSDF_S(UBound(PolAngSet), UBound(AziAngSet))
                    For jj As Integer = 0 To UBound(PolAngSet)
                        PolAngSet(jj) = jj * PolDeg
                    Next

                    For j As Integer = 0 To UBound(AziAngSet)
                        AziAngSet(j) = j * PolDiv
                    Next

                    Dim RowNum_Ze1Sc_Info As Integer
                    Dim ColNum_Ze1Sc_Info, ColNum_AziSc_Info, ColNum_Data As Integer
                    Dim Zenit_Sc_Pol, Azimu_Sc_Azi As Object
                    Dim MaxPolNumber_INC As Integer
                    Dim DataStr As String

                    RowNum_Ze1Sc_Info = -1
                    Dim ColNum_RawData As Integer = 1   '<-- Reference of the EXCEL COLUMN NO..
                    Do
                        If ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "ZenitScatter" Then
                            ColNum_Ze1Sc_Info = ColNum_RawData
                        ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "AzimutScatter" Then
                            ColNum_AziSc_Info = ColNum_RawData
                        ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "BSDF(Abs)" Then
                            ColNum_Data = ColNum_RawData
                        End If
                        ColNum_RawData = ColNum_RawData + 1
                    Loop Until ColNum_RawData > 13

                    Do
                        RowNum_Ze1Sc_Info = RowNum_Ze1Sc_Info + 1
                        My.Application.DoEvents()

                        If CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer) = 0 Then
                            ValueSum += CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Data).Value.ToString, Double)
                            PolAzi_CNT = PolAzi_CNT + 1
                        Else
                            '---
                            Zenit_Sc_Pol = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer)
                            ' "U" sheets store azimuths unmirrored, so az 30 with PolDiv 10 goes
                            ' to column 3. There is no Mod here, so az 360 lands in the last
                            ' column rather than column 0.
                            Azimu_Sc_Azi = CType(Abs(CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_AziSc_Info).Value.ToString, Double)) / PolDiv, Integer)

                            MatBSDF_S(Zenit_Sc_Pol, Azimu_Sc_Azi) = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, ColNum_Data).Value.ToString, Double)
                        End If

                        MaxPolNumber_INC = CType(ObjTemp2.cells(39 + RowNum_Ze1Sc_Info, 1).Value.ToString, Integer)
                        DataStr = ObjTemp2.cells(32, 1).Value.ToString

                    Loop Until (MaxPolNumber_INC - CType(DataStr.Split(":")(0), Integer)) = 0

                End If


                '-- Summation TOTAL BSDF Energy:
                ObjTemp2 = ObjWB.Sheets.Item(2 * i + 2)   '<-- Find the trans. data information.
                ' The second sheet reuses PolDeg, PolDiv and MatBSDF_S from the first sheet, so it
                ' relies on the first sheet's tag being "L" or "U". Its values go into the same
                ' matrix and replace first-sheet values in shared cells, and its near-normal
                ' readings add to the same sum.
                If SheetsName(2 * i + 1).Split("_")(4) = "L" Then   '<-- Low Power.

                    Dim RowNum_TRsBSDF As Integer
                    Dim ColNum_RawData As Integer
                    Dim ColNum_Ze1Sc_Info, ColNum_AziSc_Info, ColNum_Data As Integer
                    Dim Zenit_Sc_Pol, Azimu_Sc_Azi As Object
                    Dim MaxPolNumber_TRs As Integer
                    Dim DataStr As String

                    RowNum_TRsBSDF = -1
                    Do
                        RowNum_TRsBSDF = RowNum_TRsBSDF + 1
                        My.Application.DoEvents()

                        ' The header row is scanned again for every data row of this sheet, and
                        ' the columns found are the same each time.
                        ColNum_RawData = 1   '<-- Reference of the EXCEL COLUMN NO..
                        Do
                            If ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "ZenitScatter" Then
                                ColNum_Ze1Sc_Info = ColNum_RawData
                            ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "AzimutScatter" Then
                                ColNum_AziSc_Info = ColNum_RawData
                            ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "BSDF(Abs)" Then
                                ColNum_Data = ColNum_RawData
                            End If
                            ColNum_RawData = ColNum_RawData + 1
                        Loop Until ColNum_RawData > 13

                        If CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer) = 0 Then
                            ValueSum += CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Data).Value.ToString, Double)
                            PolAzi_CNT = PolAzi_CNT + 1
                        Else
                            '---
                            Zenit_Sc_Pol = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer)
                            ' Same mirror as the first sheet's "L" branch: (360 - |az|) / PolDiv,
                            ' then Mod wraps 360 deg back to column 0.
                            Azimu_Sc_Azi = CType((360.0 - Abs(CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_AziSc_Info).Value.ToString, Double))) / PolDiv, Integer) Mod UBound(AziAngSet)   '<-- Do not forget the azimuth mirror!! 

                            MatBSDF_S(Zenit_Sc_Pol, Azimu_Sc_Azi) = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Data).Value.ToString, Double)
                        End If

                        MaxPolNumber_TRs = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, 1).Value.ToString, Integer)
                        DataStr = ObjTemp2.cells(32, 1).Value.ToString

                    Loop Until (MaxPolNumber_TRs - CType(DataStr.Split(":")(0), Integer)) = 0

                ElseIf SheetsName(2 * i + 1).Split("_")(4) = "U" Then   '<-- High Power,.

                    Dim RowNum_TRsBSDF As Integer
                    Dim ColNum_RawData As Integer
                    Dim ColNum_Ze1Sc_Info, ColNum_AziSc_Info, ColNum_Data As Integer
                    Dim Zenit_Sc_Pol, Azimu_Sc_Azi As Object
                    Dim MaxPolNumber_TRs As Integer
                    Dim DataStr As String

                    RowNum_TRsBSDF = -1
                    Do
                        RowNum_TRsBSDF = RowNum_TRsBSDF + 1
                        My.Application.DoEvents()

                        ColNum_RawData = 1   '<-- Reference of the EXCEL COLUMN NO..
                        Do
                            If ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "ZenitScatter" Then
                                ColNum_Ze1Sc_Info = ColNum_RawData
                            ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "AzimutScatter" Then
                                ColNum_AziSc_Info = ColNum_RawData
                            ElseIf ObjTemp2.cells(37, ColNum_RawData).Value.ToString = "BSDF(Abs)" Then
                                ColNum_Data = ColNum_RawData
                            End If
                            ColNum_RawData = ColNum_RawData + 1
                        Loop Until ColNum_RawData > 13

                        If CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer) = 0 Then
                            ValueSum += CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Data).Value.ToString, Double)
                            PolAzi_CNT = PolAzi_CNT + 1
                        Else
                            '---
                            Zenit_Sc_Pol = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Ze1Sc_Info).Value.ToString / PolDeg, Integer)
                            ' Unmirrored, as in the first sheet's "U" branch.
                            Azimu_Sc_Azi = CType(Abs(CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_AziSc_Info).Value.ToString, Double)) / PolDiv, Integer)

                            MatBSDF_S(Zenit_Sc_Pol, Azimu_Sc_Azi) = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, ColNum_Data).Value.ToString, Double)
                        End If

                        MaxPolNumber_TRs = CType(ObjTemp2.cells(39 + RowNum_TRsBSDF, 1).Value.ToString, Integer)
                        DataStr = ObjTemp2.cells(32, 1).Value.ToString

                    Loop Until (MaxPolNumber_TRs - CType(DataStr.Split(":")(0), Integer)) = 0

                End If


                '-- Import the RawData set -------------------------------
                '------------------------------------------------------------
                Dim AvgValue As Double = ValueSum / PolAzi_CNT

                ' AvgValue replaces the whole polar-0 row at every azimuth. If no reading rounded
                ' to index 0, PolAzi_CNT is 0 and the Double division yields NaN rather than
                ' raising an error.
                For iAzi As Integer = 0 To UBound(AziAngSet)   '<--By Azimut Angle.
                    MatBSDF_S(0, iAzi) = AvgValue   '<-- Use average value to replace outlier data.
                Next iAzi

                '== Create CLASS variables to HOST the Zenit-Azimut information (10-15-2010) ==
                Dim dataset_Obj As New clsSphereData(IncPol, IncAzi)   '<-- Create ONE SPHERE DATA SET (cls-class)

                ' Each slice joins azimuth AngInc with the azimuth 180 deg opposite. With 37
                ' azimuth entries, 36/2-1 is 17, so 18 slices cover 0 to 170 deg.
                For AngInc = 0 To UBound(AziAngSet) / 2 - 1   '<-- Just need (0~180) Azimut Angle. 
                    Dim CtrlPntCollection As Collection   '<-- Collection object is one of the VB objects, an ordered set of items. 

                    '== Clear all the data of the collection. ==
                    CtrlPntCollection = New Collection
                    If (Not CtrlPntCollection Is Nothing) Then CtrlPntCollection.Clear()

                    For ngInte As Integer = 0 To UBound(PolAngSet) - 1
                        Dim CtrlPnt As PointF   '<-- PointF -- LeftType (-180<X<0)
                        ' Left half: polar angles from 90 down to one step above 0, negated and
                        ' read from column UBound/2+AngInc (the opposite azimuth). With a 5 deg
                        ' step, X runs -90, -85, ..., -5, and the 0 point comes only from the
                        ' right half.
                        CtrlPnt.X = CType(-PolAngSet(UBound(PolAngSet) - ngInte), Single)
                        CtrlPnt.Y = CType(MatBSDF_S(UBound(PolAngSet) - ngInte, UBound(AziAngSet) / 2 + AngInc), Single)
                        CtrlPntCollection.Add(CtrlPnt)
                    Next

                    ' Right half: X from 0 to 90 read from column AngInc. Each slice therefore
                    ' holds 37 points in ascending X from -90 to 90.
                    For ngInte2 As Integer = 0 To UBound(PolAngSet)   '<-- PointF -- RightType (0<X<180)
                        Dim CtrlPnt As PointF
                        CtrlPnt.X = CType(PolAngSet(ngInte2), Single)
                        CtrlPnt.Y = CType(MatBSDF_S(ngInte2, AngInc), Single)
                        CtrlPntCollection.Add(CtrlPnt)
                    Next

                    ' Each slice is labelled with its own azimuth angle, so the slices span only 0
                    ' to 170 deg.
                    Dim dataslice_Obj As New clsSliceData(AziAngSet(AngInc))
                    With dataslice_Obj
                        .CtrlPntCollection = CtrlPntCollection
                    End With
                    dataset_Obj.AddSlice(dataslice_Obj)

                Next

                '== Create ONE SPHERE DATA SET -- BSDF Pattern
                '-- <20150106><UPDATE> Forbidden Zone setting: 0 ~ 0; no issue at all.
                dataset_Obj.ForbiddenRadius_Fwd = 0.0 : dataset_Obj.UpdateFbdVec_Fwd()
                dataset_Obj.ForbiddenRadius_Bck = 0.0 : dataset_Obj.UpdateFbdVec_Bck()

                dataset_Obj.RawDataType = gData_RawDataType
                ' The name is built from the incident polar and azimuth parsed from the sheet
                ' name.
                dataset_Obj.Name = "IncAngle_Inc:" & IncPol.ToString & " AziAngle_Inc:" & IncAzi.ToString
                gData_Origin.AddSphere(dataset_Obj)

                ' Adds the incident angles to the grid whose first row is read after the loop.
                AddIncRay2DGV_IncRay(IncPol, IncAzi)

                ' Excel is closed and released after every pair and a fresh instance opened for
                ' the next. The instance opened after the last pair is the one closed after the
                ' loop.
                ObjWB.Close(False)
                If Marshal.IsComObject(ObjWB) Then Marshal.ReleaseComObject(ObjWB)
                ObjWB = Nothing
                objXL.Quit()
                If Marshal.IsComObject(objXL) Then Marshal.ReleaseComObject(objXL)
                objXL = Nothing

                objXL = CreateObject("Excel.Application")
                objXL.Visible = False
                ObjWB = objXL.Workbooks.Open(FilePath, True)

            Next

            ObjWB.Close(False)
            If Marshal.IsComObject(ObjWB) Then Marshal.ReleaseComObject(ObjWB)
            ObjWB = Nothing
            objXL.Quit()
            If Marshal.IsComObject(objXL) Then Marshal.ReleaseComObject(objXL)
            objXL = Nothing

        Catch ex As Exception
            Try
                ' Close/release and Quit/release each sit in their own Try, so a failing Close
                ' still lets Quit run. Spheres already added for earlier pairs stay in
                ' gData_Origin even though False is returned.
                If ObjWB IsNot Nothing Then ObjWB.Close(False) : Marshal.ReleaseComObject(ObjWB)
            Catch
            End Try
            Try
                If objXL IsNot Nothing Then objXL.Quit() : Marshal.ReleaseComObject(objXL)
            Catch
            End Try
            ObjWB = Nothing
            objXL = Nothing
            MsgBox("File Import Failure! Please check the file! ", vbOKOnly, "Warning")
            Import_PIDC_XLS = False
            Exit Function
        End Try

        '--. 3. Update Controls: -----------------------------------------------------------
        '   (1) Update the Angle Selector.
        '   (2) Update the interface name <frmMain>.
        '---------------------------------------------------------------------------------

        GlobalVariables.gIncAngle_INC = CType(frmIncRaySelector.DGV_IncRay.Item("Incident Angle", 0).Value, Double)
        ' The first grid row sets the incident angles used to pick the drawn sphere whose azimuths
        ' fill the selector. These reads and the text-box conversions below run outside the Try,
        ' so bad values raise to the caller instead of returning False.
        GlobalVariables.gAziAngle_INC = CType(frmIncRaySelector.DGV_IncRay.Item("Azimuth Angle", 0).Value, Double)
        frmIncRaySelector.DGV_IncRay.Rows(0).Selected = True

        ' SphereData is indexed from 1. Every sphere in gData_Origin, not only those from this
        ' file, is passed on with the forbidden angles from the text boxes and the type chosen by
        ' RBtn_Intensity.
        For idx As Integer = 1 To gData_Origin.NumOfSphereData   '<-- ALL SPHERE DATASET.
            If frmAngManagerII.RBtn_Intensity.Checked Then
                gData_Drawn.AddSphereWithDataProcess_Fbd( _
                   gData_Origin.SphereData(idx), CType(frmAngManagerII.TxtFbdAng_Fwd.Text, Double), _
                     CType(frmAngManagerII.TxtFbdAng_Bck.Text, Double), clsSphereData.DataTypes.INTENSITY)
            Else
                gData_Drawn.AddSphereWithDataProcess_Fbd( _
                   gData_Origin.SphereData(idx), CType(frmAngManagerII.TxtFbdAng_Fwd.Text, Double), _
                     CType(frmAngManagerII.TxtFbdAng_Bck.Text, Double), clsSphereData.DataTypes.BSDF)
            End If
        Next

        ' Looks up the drawn sphere for the selected incident pair. The selector is cleared first
        ' and then gets one entry per azimuth it returns.
        Dim Angles() As Double = _
            gData_Drawn.SphereData(gIncAngle_INC, gAziAngle_INC).GetAzimuth()

        frmAngManagerII.CtrlAngSelector.ClearAngles()
        For k As Integer = 0 To UBound(Angles)
            frmAngManagerII.CtrlAngSelector.AddAngle(CType(Angles(k), Single))
        Next

        ' The window title shows the full path of the imported file.
        frmMain.Text = "BSDF Converter (" & FilePath & ")"   '<-- Update the Lblinterface name.
        frmAngManagerII.UpdateCBoxSelector()

        ' The selector points at its first azimuth and gData_LoadChk is set before the chart
        ' update runs.
        frmAngManagerII.CtrlAngSelector.SelectedID = 0
        gData_LoadChk = True

        frmAngManagerII.UpdateBetaChart(True)

        Return True

    End Function
#End Region

End Module
