''' <summary>
''' Reads photometric text files, works out their layout and pulls their candela values into angle
''' axes and a matrix. It then resamples the matrix onto regular theta and phi grids and integrates,
''' normalizes or flattens it. A caller first gets the format from GetFileFormat and the slice count
''' from GetNumberOfHorizontal. Both GetNumberOfHorizontal and GetWholeDataAndVerticalAngles treat
''' the first line whose first number is 0 as the row of horizontal angles, so the count from one
''' must match the layout the other reads. Results leave through ByRef arrays, which each routine
''' re-dimensions itself, and no state is kept between calls.
''' </summary>
Public Enum DataFormats
    Polar_IsoCandela
    Rectangular_IsoCandela
    Polar_CandelaDistribution
    Rectangular_CandelaDistribution
End Enum

Public Enum ErrorTypes
    IntegratedValue_Difference
    ThetaPhiTable_Difference
    SpecifiedPoints_Difference
    Normalized_Integral_Profile_Difference
    Normalized_MaxValue_Profile_Difference
    Normalized_Integral_SingleSlice_Difference
    Normalized_MaxValue_SingleSlice_Difference
    Normalized_MaxValue_SingleSlice_PearsonCorrelation
End Enum

Module Utility

    ''' <summary>
    ''' Scans every element and keeps the largest. The -1.0E+20 start is replaced by any realistic
    ''' value, but an empty matrix returns it unchanged. The function has no declared return type,
    ''' so the Double comes back as Object.
    ''' </summary>
    Function GetMaxValueOfMatrix2D(ByVal Matrix(,) As Double)
        Dim maxval As Double = -1.0E+20

        For i As Integer = 0 To UBound(Matrix, 1)
            For j As Integer = 0 To UBound(Matrix, 2)
                If Matrix(i, j) > maxval Then
                    maxval = Matrix(i, j)
                End If
            Next j
        Next i

        Return maxval
    End Function

    Function RadToDeg(ByVal rad As Double) As Double
        ' 57.2958 is a rounded 180/π, so converting 180 degrees to radians with DegToRad and back
        ' gives about 179.997 rather than exactly 180.
        RadToDeg = rad * 57.2958
    End Function

    Function DegToRad(ByVal deg As Double) As Double
        ' 0.017453 is a rounded π/180, so 180 degrees becomes 3.14154.
        DegToRad = deg * 0.017453
    End Function

    ''' <summary>
    ''' Integrate Radiant Intensity by Simpson's law
    ''' </summary>
    ''' <param name="ThetainDegree">Theta value in degree</param>
    ''' <param name="PhiinDegree">Phi value in degree</param>
    ''' <param name="Val_Array">Candela value</param>
    Function IgrtRadIntensity(ByVal ThetainDegree() As Double, ByVal PhiinDegree() As Double, ByVal Val_Array(,) As Double) As Double
        ' Val_Array is indexed (theta index, phi index), and both angle arrays must be evenly
        ' spaced because a single step is derived from each span.
        Dim deltaTheta, deltaPhi As Double 'delta between two angle [in radian]
        Dim i, j As Integer 'index variables
        Dim sumTheta_temp As Double 'Theta summation variable for each Phi
        Dim sumTheta As Double 'Overall summation of Theta
        Dim sumPhi As Double 'Overall summation of Phi
        Dim ThetaInRad(UBound(ThetainDegree, 1)) As Double 'angle [in radian]
        Dim PhiInRad(UBound(PhiinDegree, 1)) As Double
        Dim sinVal As Double

        For i = 0 To ThetainDegree.Length - 1
            ThetaInRad(i) = DegToRad(ThetainDegree(i))
        Next

        For j = 0 To PhiinDegree.Length - 1
            PhiInRad(j) = DegToRad(PhiinDegree(j))
        Next

        sumTheta = 0
        Dim funcArr_Theta(UBound(ThetaInRad, 1)) As Double
        sumPhi = 0


        ' The step is the span divided by the number of intervals. For theta 0 to 180 in 5-degree
        ' steps there are 37 samples, so UBound is 36 and deltaTheta is π/36. With only one angle
        ' the divisor is zero and the result is not a finite number.
        deltaTheta = (ThetaInRad(UBound(ThetaInRad, 1)) - ThetaInRad(0)) / (UBound(ThetaInRad, 1))
        deltaPhi = (PhiInRad(UBound(PhiInRad, 1)) - PhiInRad(0)) / (UBound(PhiInRad, 1))

        ' The inner pass applies the composite trapezoidal rule along phi to I·sinθ for each theta
        ' row. The sinθ factor is the solid-angle weight, since dΩ = sinθ dθ dφ.
        For i = 0 To UBound(ThetaInRad, 1)
            sinVal = Math.Sin(ThetaInRad(i))
            'theta summation
            For j = 1 To UBound(PhiInRad, 1) - 1
                sumTheta = sumTheta + Val_Array(i, j) * sinVal
            Next j
            funcArr_Theta(i) = 0.5 * deltaPhi * (Val_Array(i, 0) * sinVal + Val_Array(i, UBound(PhiInRad, 1)) * sinVal + 2 * sumTheta)
            ' Clearing the running sum is required. Without it, each row's phi integral would
            ' include every earlier row.
            sumTheta = 0 'reset value for next Phi
        Next i

        'phi summation
        For i = 1 To UBound(ThetaInRad, 1) - 1
            sumPhi = sumPhi + funcArr_Theta(i)
        Next i

        ' The outer trapezoid over theta completes the double integral. A constant 1 cd over theta
        ' 0–180 and phi 0–360 gives about 4π, roughly 12.57.
        IgrtRadIntensity = 0.5 * deltaTheta * (funcArr_Theta(0) + funcArr_Theta(UBound(ThetaInRad, 1)) + 2 * sumPhi)


    End Function

    ''' <summary>
    ''' Determines the data format of the given file.
    ''' </summary>
    ''' <param name="FilePath">Path of the data file</param>
    Function GetFileFormat(ByVal FilePath As String) As DataFormats
        ' Reads line by line until a line whose first word is SollaTor. The line after it decides
        ' the format: the first word is Polar or Rectangular and the second is Candela or
        ' Iso-Candela.
        Using fReader As New IO.StreamReader(FilePath)
        Dim Line As String
        Dim LineSplit() As String

        Do Until fReader.EndOfStream
            Line = RemoveRedundantSpace(fReader.ReadLine(), True, True)
            LineSplit = Line.Split(" ")
            If LineSplit IsNot Nothing Then
                ' A line with too few words raises an index error. That error is swallowed and
                ' scanning carries on with the next line.
                Try
                    If LineSplit(0) = "SollaTor" Then
                        ' If the marker is the last line, ReadLine gives Nothing,
                        ' RemoveRedundantSpace turns it into an empty string, and nothing matches.
                        Line = RemoveRedundantSpace(fReader.ReadLine(), True, True)
                        LineSplit = Line.Split(" ")

                        If LineSplit(0) = "Polar" Then
                            If LineSplit(1) = "Candela" Then
                                Return DataFormats.Polar_CandelaDistribution
                            ElseIf LineSplit(1) = "Iso-Candela" Then
                                Return DataFormats.Polar_IsoCandela
                            End If

                        ElseIf LineSplit(0) = "Rectangular" Then
                            If LineSplit(1) = "Candela" Then
                                Return DataFormats.Rectangular_CandelaDistribution
                            ElseIf LineSplit(1) = "Iso-Candela" Then
                                Return DataFormats.Rectangular_IsoCandela
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Loop
        End Using

        ' This is the result when no marker is found or the word pair after it is not recognized.
        Return DataFormats.Polar_CandelaDistribution

    End Function

    ''' <summary>
    ''' Looks for the first line whose first number is 0 and treats it as the row of horizontal
    ''' angles. The count is 360 divided by the first step, so "0 10 20 …" gives 36. The Double
    ''' quotient is rounded when it is stored in the Integer.
    ''' </summary>
    Function GetNumberOfHorizontal(ByVal FilePath As String) As Integer
        Dim fReader As New IO.StreamReader(FilePath)
        Dim Line As String
        Dim LineSplit() As String
        Dim HorizontalCount As Integer

        Do Until fReader.EndOfStream
            Line = RemoveRedundantSpace(fReader.ReadLine(), True, True)
            LineSplit = Line.Split(" ")
            If LineSplit IsNot Nothing Then 'Capture for horizontal angles and count number of slices
                Try
                    ' Text that CDbl cannot parse throws, and the Catch skips that line. A
                    ' repeated 0 in the second position makes the division overflow the Integer,
                    ' which is also caught.
                    If CDbl(LineSplit(0)) = 0 Then
                        HorizontalCount = 360 / (CDbl(LineSplit(1)) - CDbl(LineSplit(0)))
                        ' There is no Using block here, so the reader is closed before the early
                        ' return.
                        fReader.Close()
                        Return HorizontalCount
                    End If
                Catch ex As Exception
                End Try
            End If
        Loop
        fReader.Close()

        Return -1 ' Format is not PhotoSolid format

    End Function

    ''' <summary>
    ''' Collapses each run of spaces to one space, after first turning tabs into spaces when
    ''' RemoveTab is set. For example, a tab followed by " 0  10" becomes "0 10". A single trailing
    ''' space is kept, so Split on the result yields a final empty token.
    ''' </summary>
    Function RemoveRedundantSpace(ByVal OriginString As String, Optional ByVal RemoveTab As Boolean = False, Optional ByVal RemoveFrontSpace As Boolean = False) As String
        Dim TempString As String = ""
        Dim deTempString As String = ""
        Dim wasAspace As Boolean = False
        If OriginString Is Nothing Then
            Return ""
        End If
        If RemoveTab Then
            OriginString = OriginString.Replace(ControlChars.Tab, " ")
        End If
        For i As Integer = 1 To OriginString.Length()
            Dim tempchar As String
            tempchar = Mid(OriginString, i, 1)
            If tempchar <> " " Then
                wasAspace = False
                TempString = TempString + tempchar
            Else
                If (wasAspace = False) Then
                    wasAspace = True
                    ' A space at position 1 sets wasAspace without being copied, so the whole
                    ' leading run of spaces is dropped.
                    If i <> 1 Then
                        TempString = TempString + tempchar
                    End If
                End If
            End If
        Next
        If RemoveFrontSpace And Mid(TempString, 1, 1) = " " Then
            deTempString = ""
            For i As Integer = 2 To TempString.Length()
                deTempString = deTempString + Mid(TempString, i, 1)
            Next
            TempString = deTempString
        End If
        Return TempString
    End Function

    ''' <summary>
    ''' Reads every number after the header into one flat list. Its first NumberOfHorizontal values
    ''' are the horizontal angles. After them, each row is a vertical angle followed by
    ''' NumberOfHorizontal candela values. CandelaData is returned indexed (horizontal, vertical).
    ''' </summary>
    Sub GetWholeDataAndVerticalAngles(ByVal FilePath As String, ByVal NumberOfHorizontal As Integer, ByRef HorizontalAngleList() As Double,
                                      ByRef VerticalAng() As Double, ByRef CandelaData(,) As Double)
        Using fReader As New IO.StreamReader(FilePath)
        Dim Line As String
        Dim LineSplit() As String
        Dim Readable As Boolean
        Dim AngHorCount As Integer
        Dim i, j, c1, c2, index As Integer
        Dim temp(), temp2() As Double

        temp = Nothing
        AngHorCount = 0
        Readable = False
        Line = fReader.ReadLine
        ' Skips everything up to a line containing "data generated at", compared
        ' case-insensitively, or up to end of file.
        Do Until InStr(LCase(Line), "data generated at") OrElse Line Is Nothing
            Line = fReader.ReadLine
        Loop

        Do Until fReader.EndOfStream
            Line = RemoveRedundantSpace(fReader.ReadLine(), True, True)
            LineSplit = Line.Split(" ")
            ' Until the row that starts with 0 appears, lines are ignored. That is the same row
            ' GetNumberOfHorizontal counts from.
            If Readable = False Then 'Capture for horizontal angles and count number of slices
                If LineSplit IsNot Nothing Then
                    Try
                        If CDbl(LineSplit(0)) = 0 Then
                            Readable = True
                        Else
                            Continue Do
                        End If
                    Catch ex As Exception
                        Continue Do
                    End Try

                Else
                    Continue Do

                End If

            End If 'then Readable = true, resume reading data

            ' From here on every non-empty token is appended in reading order, so rows that wrap
            ' across lines still line up. The empty check drops the trailing token left by
            ' RemoveRedundantSpace. This loop sits outside the Try, so a non-numeric token past
            ' the start row throws out of the Sub.
            For k As Integer = 0 To UBound(LineSplit)
                If LineSplit(k) <> "" Then
                    ReDim Preserve temp(AngHorCount)
                    temp(AngHorCount) = CDbl(LineSplit(k))
                    AngHorCount = AngHorCount + 1
                End If

            Next
        Loop
        fReader.Close()

        ReDim HorizontalAngleList(NumberOfHorizontal - 1)

        For c1 = 0 To NumberOfHorizontal - 1
            HorizontalAngleList(c1) = temp(c1)
        Next

        Dim counter As Integer = 0
        ' Vertical angles sit every N+1 values, starting at index N. With N=4, indices 0–3 are
        ' horizontal angles, index 4 is V0, 5–8 are data and 9 is V1. The test (j - counter) Mod N
        ' = 0 holds exactly at indices 4, 9, 14 and so on. The else branch moves j by one to land
        ' on the next of these.
        j = NumberOfHorizontal
        Do Until j > UBound(temp)
            If (j - counter) Mod (NumberOfHorizontal) = 0 Then
                ReDim Preserve VerticalAng(counter)
                VerticalAng(counter) = temp(j)
                counter = counter + 1
                j = j + NumberOfHorizontal
            Else
                j = j + 1
            End If
        Loop

        ReDim CandelaData(NumberOfHorizontal - 1, UBound(VerticalAng))

        For m As Integer = 0 To counter - 1
            For n As Integer = 1 To NumberOfHorizontal
                ' Row m's candela values start just after its vertical angle. With N=4, m=1 and
                ' n=1, the index is 4+5+1 = 10.
                CandelaData(n - 1, m) = temp(NumberOfHorizontal + (m * (NumberOfHorizontal + 1)) + n)
            Next
        Next

        End Using
    End Sub

    ''' <summary>
    ''' The output is Ax_Y.Length by Ax_X.Length, so Arr_Origin must have at least Ax_X.Length rows
    ''' and Ax_Y.Length columns. For example, a 3×2 source becomes a 2×3 result.
    ''' </summary>
    Function ArrayTranspose(ByVal Arr_Origin(,) As Double, ByVal Ax_Y() As Double, ByVal Ax_X() As Double) As Double(,)
        Dim Arr_Transpose(Ax_Y.Length - 1, Ax_X.Length - 1) As Double

        For j As Integer = 0 To Ax_Y.Length - 1
            For i As Integer = 0 To Ax_X.Length - 1
                Arr_Transpose(j, i) = Arr_Origin(i, j)
            Next i
        Next j

        ArrayTranspose = Arr_Transpose
    End Function

    ''' <summary>
    ''' Adds one column that repeats column 0, so a row a,b,c becomes a,b,c,a. Paired with an axis
    ''' ending at 360, this lets interpolation span the gap between the last phi and 0. The function
    ''' has no declared return type, so the result comes back as Object.
    ''' </summary>
    Function ArrayExtend(ByVal Arr_origin(,) As Double)
        Dim ArrayNew As Double(,) = New Double(UBound(Arr_origin, 1), UBound(Arr_origin, 2) + 1) {}

        For i As Integer = 0 To UBound(ArrayNew, 1)
            For j As Integer = 0 To UBound(ArrayNew, 2)
                If j = UBound(ArrayNew, 2) Then
                    ArrayNew(i, j) = Arr_origin(i, 0)
                Else
                    ArrayNew(i, j) = Arr_origin(i, j)
                End If
            Next
        Next

        Return ArrayNew
    End Function

    Sub GenerateThetaPhiTable_SpecifiedPhiSlice(ByVal OriginTable(,) As Double, ByVal OriginAxis1() As Double, ByVal OriginAxis2() As Double, ByRef GenTable(,) As Double,
                                     ByRef GenAxis1() As Double, ByRef GenAxis2() As Double, ByVal ThetaNum As Integer, ByVal SpecifiedPhiAxis() As Double)
        Dim ExtendTable(,) As Double
        Dim ExtendAxis2() As Double
        Dim i, j As Integer

        'Create axis data of GenTable
        ReDim GenAxis1(ThetaNum - 1)
        ' Only two phi values are produced, taken from the first two entries of SpecifiedPhiAxis.
        ReDim GenAxis2(1)
        ReDim GenTable(ThetaNum - 1, 1)
        For i = 0 To ThetaNum - 1
            ' Theta runs from 0 to 180 with both ends included. For example, ThetaNum = 181 gives
            ' 1-degree steps.
            GenAxis1(i) = 180 * i / (ThetaNum - 1) ' calculate theta axis data 
        Next

        For j = 0 To 1
            GenAxis2(j) = SpecifiedPhiAxis(j) ' if required data is specified slice, only 2 x-axis points 
        Next

        'Extend OriginTable & OriginAxis2
        ReDim ExtendTable(UBound(OriginTable, 1), UBound(OriginTable, 2) + 1)
        ReDim ExtendAxis2(UBound(OriginAxis2, 1) + 1)

        For j = 0 To UBound(OriginAxis2, 1)
            ExtendAxis2(j) = OriginAxis2(j)
        Next

        ' The appended 360 pairs with the copied phi-0 column that ArrayExtend adds.
        ExtendAxis2(UBound(ExtendAxis2, 1)) = 360
        ExtendTable = ArrayExtend(OriginTable)

        'Start Interpolate 
        For j = 0 To 1
            For i = 0 To ThetaNum - 1
                ' Grid points beyond the last measured theta are set to 0 instead of being
                ' interpolated.
                If GenAxis1(i) > OriginAxis1(UBound(OriginAxis1, 1)) Then
                    GenTable(i, j) = 0
                Else
                    ' BL_Interpolation takes the table with its row axis (theta) and column axis
                    ' (phi), then the query theta and phi.
                    GenTable(i, j) = MathTool.clsFitting.BL_Interpolation(ExtendTable, OriginAxis1, ExtendAxis2, GenAxis1(i), GenAxis2(j))
                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Aim to generate modified Theta Phi table with begin and the end data are 0 to 180 degree and 0 to 360 degree respectively
    ''' </summary>
    Sub GenerateThetaPhiTable(ByVal DataType As DataFormats, ByVal OriginTable(,) As Double, ByVal OriginAxis1() As Double, ByVal OriginAxis2() As Double, ByRef GenTable(,) As Double,
                              ByRef GenAxis1() As Double, ByRef GenAxis2() As Double, ByVal ThetaNum As Integer, ByVal PhiNum As Integer)
        Dim ExtendTable(,) As Double
        Dim ExtendAxis2() As Double
        Dim i, j As Integer

        ' Both Candela cases run identical code. The two Iso-Candela cases leave the ByRef outputs
        ' as the caller passed them.
        Select Case DataType
            Case DataFormats.Polar_CandelaDistribution
                ' Exactly two phi values are treated as a pair of slices. Those phi values are
                ' kept, and the table is used without the 360 wrap column.
                If UBound(OriginAxis2) = 1 Then

                    'Create axis data of GenTable
                    ReDim GenAxis1(ThetaNum - 1)
                    ReDim GenAxis2(1)
                    ReDim GenTable(ThetaNum - 1, 1)
                    For i = 0 To ThetaNum - 1
                        GenAxis1(i) = 180 * i / (ThetaNum - 1) ' calculate theta axis data 
                    Next

                    For j = 0 To 1
                        GenAxis2(j) = OriginAxis2(j) ' if required data is specified slice, only 2 x-axis points 
                    Next

                    'Start Interpolate 
                    For j = 0 To 1
                        For i = 0 To ThetaNum - 1
                            If GenAxis1(i) > OriginAxis1(UBound(OriginAxis1, 1)) Then
                                GenTable(i, j) = 0
                            Else
                                GenTable(i, j) = MathTool.clsFitting.BL_Interpolation(OriginTable, OriginAxis1, OriginAxis2, GenAxis1(i), GenAxis2(j))
                            End If
                        Next
                    Next

                Else
                    'Extend OriginTable & OriginAxis2
                    ReDim ExtendTable(UBound(OriginTable, 1), UBound(OriginTable, 2) + 1)
                    ReDim ExtendAxis2(UBound(OriginAxis2, 1) + 1)

                    For j = 0 To UBound(OriginAxis2, 1)
                        ExtendAxis2(j) = OriginAxis2(j)
                    Next

                    ExtendAxis2(UBound(ExtendAxis2, 1)) = 360
                    ExtendTable = ArrayExtend(OriginTable)

                    'Create axis data of GenTable
                    ReDim GenAxis1(ThetaNum - 1)
                    ReDim GenAxis2(PhiNum - 1)
                    ReDim GenTable(ThetaNum - 1, PhiNum - 1)

                    For i = 0 To ThetaNum - 1
                        GenAxis1(i) = 180 * i / (ThetaNum - 1) ' calculate theta axis data
                    Next

                    For i = 0 To PhiNum - 1
                        ' The divisor is PhiNum, so 360 itself is left out. PhiNum = 36 gives 0,
                        ' 10, …, 350, and 360 would repeat phi 0.
                        GenAxis2(i) = 360 * i / (PhiNum) ' calculate phi axis data
                    Next

                    'Start Interpolate 
                    For j = 0 To PhiNum - 1
                        For i = 0 To ThetaNum - 1
                            If GenAxis1(i) > OriginAxis1(UBound(OriginAxis1, 1)) Then
                                GenTable(i, j) = 0
                            Else
                                GenTable(i, j) = MathTool.clsFitting.BL_Interpolation(ExtendTable, OriginAxis1, ExtendAxis2, GenAxis1(i), GenAxis2(j))
                            End If
                        Next
                    Next


                End If


            Case DataFormats.Rectangular_CandelaDistribution
                ' Same two-slice rule as the polar branch.
                If UBound(OriginAxis2) = 1 Then

                    'Create axis data of GenTable
                    ReDim GenAxis1(ThetaNum - 1)
                    ReDim GenAxis2(1)
                    ReDim GenTable(ThetaNum - 1, 1)
                    For i = 0 To ThetaNum - 1
                        GenAxis1(i) = 180 * i / (ThetaNum - 1) ' calculate theta axis data 
                    Next

                    For j = 0 To 1
                        GenAxis2(j) = OriginAxis2(j) ' if required data is specified slice, only 2 x-axis points 
                    Next

                    'Start Interpolate 
                    For j = 0 To 1
                        For i = 0 To ThetaNum - 1
                            If GenAxis1(i) > OriginAxis1(UBound(OriginAxis1, 1)) Then
                                GenTable(i, j) = 0
                            Else
                                GenTable(i, j) = MathTool.clsFitting.BL_Interpolation(OriginTable, OriginAxis1, OriginAxis2, GenAxis1(i), GenAxis2(j))
                            End If
                        Next
                    Next

                Else
                    'Extend OriginTable & OriginAxis2
                    ReDim ExtendTable(UBound(OriginTable, 1), UBound(OriginTable, 2) + 1)
                    ReDim ExtendAxis2(UBound(OriginAxis2, 1) + 1)

                    For j = 0 To UBound(OriginAxis2, 1)
                        ExtendAxis2(j) = OriginAxis2(j)
                    Next

                    ExtendAxis2(UBound(ExtendAxis2, 1)) = 360
                    ExtendTable = ArrayExtend(OriginTable)

                    'Create axis data of GenTable
                    ReDim GenAxis1(ThetaNum - 1)
                    ReDim GenAxis2(PhiNum - 1)
                    ReDim GenTable(ThetaNum - 1, PhiNum - 1)

                    For i = 0 To ThetaNum - 1
                        GenAxis1(i) = 180 * i / (ThetaNum - 1) ' calculate theta axis data
                    Next

                    For i = 0 To PhiNum - 1
                        ' Same phi grid as the polar branch, so PhiNum = 36 gives 10-degree steps
                        ' that stop at 350.
                        GenAxis2(i) = 360 * i / (PhiNum) ' calculate phi axis data
                    Next

                    'Start Interpolate 
                    For j = 0 To PhiNum - 1
                        For i = 0 To ThetaNum - 1
                            If GenAxis1(i) > OriginAxis1(UBound(OriginAxis1, 1)) Then
                                GenTable(i, j) = 0
                            Else
                                GenTable(i, j) = MathTool.clsFitting.BL_Interpolation(ExtendTable, OriginAxis1, ExtendAxis2, GenAxis1(i), GenAxis2(j))
                            End If
                        Next
                    Next


                End If


            Case DataFormats.Polar_IsoCandela
            Case DataFormats.Rectangular_IsoCandela
        End Select

    End Sub

    ''' <summary>
    ''' Divides every element by Value. Passing the result of GetMaxValueOfMatrix2D scales the peak
    ''' to 1. A Value of 0 gives infinities or NaN, since this is Double division.
    ''' </summary>
    Sub CopyTable_Normalize(ByRef CopyTable(,) As Double, ByVal SourceTable(,) As Double, ByVal Value As Double)
        Dim i, j As Integer
        ReDim CopyTable(UBound(SourceTable, 1), UBound(SourceTable, 2))

        For i = 0 To UBound(SourceTable, 1)
            For j = 0 To UBound(SourceTable, 2)
                CopyTable(i, j) = SourceTable(i, j) / Value
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Ar is re-dimensioned to the row count of Matrix and filled from column Index.
    ''' </summary>
    Sub ExtractColumnData(ByRef Ar() As Double, ByVal Matrix(,) As Double, ByVal Index As Integer)
        ReDim Ar(UBound(Matrix, 1))

        For k As Integer = 0 To UBound(Ar)
            Ar(k) = Matrix(k, Index)
        Next

    End Sub

    ''' <summary>
    ''' Flattens column by column. A 2×3 table with rows 1,2,3 and 4,5,6 becomes 1,4,2,5,3,6.
    ''' </summary>
    Sub Convert2DArrayTo1DArray(ByRef Ar1D() As Double, ByVal Ar2D(,) As Double)
        Dim Temp() As Double
        Dim DefaultIndex As Integer 'new size of 1D array (default)
        Dim StartIndex As Integer 'begin index of "to be appeded" part

        For i As Integer = 0 To UBound(Ar2D, 2)
            If i = 0 Then
                ExtractColumnData(Ar1D, Ar2D, i)
            Else
                Temp = Nothing
                ExtractColumnData(Temp, Ar2D, i)
                ' DefaultIndex is the current last index. Growing the array by Temp.Length adds
                ' exactly one column's worth of slots, which are filled starting at
                ' DefaultIndex+1.
                DefaultIndex = UBound(Ar1D)
                ReDim Preserve Ar1D(DefaultIndex + Temp.Length)
                For j As Integer = 0 To UBound(Temp)
                    Ar1D(DefaultIndex + 1 + j) = Temp(j)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Integrates input data using trapezoidal numerical method
    ''' </summary>
    ''' <param name="x">Sample point</param>
    ''' <param name="y">Original function input</param>
    Function Integral_Trapezoidal(ByVal x() As Double, ByVal y() As Double) As Double
        Dim h, result As Double

        result = 0
        h = 0
        ' Each interval adds the width times the mean of its end values, with the width taken as
        ' an absolute value so that descending x still adds positive area. For x = 0,1,2 and y =
        ' 0,1,0 the result is 0.5 + 0.5 = 1. A single point gives 0, and y must be at least as
        ' long as x.
        For i As Integer = 0 To UBound(x) - 1
            h = Math.Abs(x(i + 1) - x(i))
            result = result + (h * (y(i) + y(i + 1)) / 2)
        Next i

        Integral_Trapezoidal = result

    End Function

End Module
