' Helpers that turn a data range into axis tick positions for a chart. GenerateLinearTick divides
' the range by n and uses TransExp to split that raw step into a mantissa and a power of ten. It
' snaps the mantissa to 1, 2, 5 or 7.5 and walks multiples of the result; GenerateLogTick walks
' whole decades instead. Both return a struTickValue whose list runs from Vmin to Vmax, with the
' aligned values in between. SortAllCurveData and the Min/Max helpers gather and scan curve
' values.
Option Explicit On
Option Strict On
Module ChartTools

    Public Structure struTickValue
        Public ValueStart As Double
        Public ValueEnd As Double
        Public ValueStep As Double

        Private mTickValue() As Double
        ''' <summary>
        ''' The setter copies the incoming array element by element, so later edits to the caller's
        ''' array do not reach the stored ticks; the getter hands back the stored array itself.
        ''' </summary>
        Public Property TickValue() As Double()
            Get
                Return mTickValue
            End Get
            Set(ByVal Value As Double())
                ReDim mTickValue(UBound(Value))
                Dim intCnt0 As Integer
                For intCnt0 = 0 To UBound(Value)
                    mTickValue(intCnt0) = Value(intCnt0)
                Next
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' The seed is -1E+20, so an empty array (UBound -1) returns the seed unchanged, as does an
    ''' array whose values all lie below it.
    ''' </summary>
    Public Function MaxInArray(ByVal data() As Double) As Double
        Dim intCnt0 As Integer
        Dim retVal As Double
        retVal = -1.0E+20
        For intCnt0 = 0 To UBound(data)
            retVal = Math.Max(retVal, data(intCnt0))
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' This mirrors MaxInArray with a +1E+20 seed, which it returns for an empty array.
    ''' </summary>
    Public Function MinInArray(ByVal data() As Double) As Double
        Dim intCnt0 As Integer
        Dim retVal As Double
        retVal = 1.0E+20
        For intCnt0 = 0 To UBound(data)
            retVal = Math.Min(retVal, data(intCnt0))
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' A number written as c times ten to the power order, with the magnitude of c normally in [1,
    ''' 10).
    ''' </summary>
    Public Structure struExp
        Public c As Single
        Public order As Integer
    End Structure

    ''' <summary>
    ''' Log10 only guesses the order, and CInt rounds to the nearest integer, so the two checks
    ''' below adjust it by one. Example: 0.035 has a Log10 of about -1.46, so order is -1 and c is
    ''' 0.35, which is below 1; order then becomes -2 and c becomes 3.5. Zero returns (0, 0),
    ''' infinities return c of plus or minus 1 with order 16, and NaN comes back the same as
    ''' negative infinity.
    ''' </summary>
    Public Function TransExp(ByRef Num As Double) As struExp
        Dim retVal As struExp
        Dim c As Single
        Dim order As Integer
        If Num = 0.0# Then
            retVal.c = 0.0#
            retVal.order = 0
            Return retVal
        End If
        If Double.IsNegativeInfinity(Num) Then
            retVal.c = -1
            retVal.order = 16
            Return retVal
        End If
        If Double.IsPositiveInfinity(Num) Then
            retVal.c = 1
            retVal.order = 16
            Return retVal
        End If
        If Double.IsNaN(Num) Then
            retVal.c = -1
            retVal.order = 16
            Return retVal
        End If
        order = CInt(Math.Log10(Math.Abs(Num)))
        c = CSng((Num / Math.Pow(10.0#, order)))
        If Math.Abs(c) < 1.0# Then
            order = order - 1
            c = CSng((Num / Math.Pow(10.0#, order)))
        End If
        If Math.Abs(c) >= 10.0# Then
            order = order + 1
            c = CSng((Num / Math.Pow(10.0#, order)))
        End If
        retVal.c = c
        retVal.order = order
        Return retVal
    End Function

    ''' <summary>
    ''' Example: n = 5, Vmin = 0 and Vmax = 17 give a raw step of 3.4, which snaps to 2. The ticks
    ''' are 0, 2, 4 and so on up to 16, then 17, with ValueStart 0, ValueEnd 18 and ValueStep 2.
    ''' </summary>
    Public Function GenerateLinearTick(ByVal n As Integer, ByVal Vmin As Double, ByVal Vmax As Double) As struTickValue
        Dim intCnt1 As Integer
        Dim dly As Double
        Dim dlyExpMin, dlyExpStep As struExp
        Dim t As Single
        Dim dblVtick() As Double = {0.0#}

        GenerateLinearTick = New struTickValue
        dly = (Vmax - Vmin) / n
        dlyExpMin = TransExp(dly)

        ' The mantissa snaps to a readable step and keeps its sign. From 8 up it becomes 1 in the
        ' next decade, from 6 to 8 it becomes 7.5, from 3.5 to 6 it becomes 5, from 2 to 3.5 it
        ' becomes 2, and above 1 it becomes 1. A mantissa of exactly 1 is kept as it is.
        t = Math.Abs(dlyExpMin.c)
        If t >= 8.0# Then
            dlyExpStep.order = dlyExpMin.order + 1
            dlyExpStep.c = Math.Sign(dlyExpMin.c)
        ElseIf t >= 7.5 Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 7.5))
        ElseIf t >= 6.0# Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 7.5))
        ElseIf t >= 5.0# Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 5))
        ElseIf t >= 3.5 Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 5))
        ElseIf t >= 2.0# Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 2))
        ElseIf t > 1.0# Then
            dlyExpStep.order = dlyExpMin.order
            dlyExpStep.c = CSng((Math.Sign(dlyExpMin.c) * 1))
        Else
            dlyExpStep = dlyExpMin
        End If
        dblVtick(0) = Vmin
        intCnt1 = 1
        Dim dblTmpVal As Double
        Dim dblStepK As Double
        ' Vmin always opens the list, so the code starts at the nearest step multiple and advances
        ' until it lies strictly above Vmin; the multiple before that becomes ValueStart.
        dblStepK = Math.Round(Vmin / (dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order)))
        dblTmpVal = dblStepK * (dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order))
        While dblTmpVal <= Vmin
            dblStepK = dblStepK + 1
            dblTmpVal = dblStepK * (dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order))
        End While
        GenerateLinearTick.ValueStart = dblTmpVal - dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order)
        ' Each multiple below Vmax is added to the list, the first multiple that reaches Vmax
        ' becomes ValueEnd, and Vmax itself closes the list.
        While dblTmpVal < Vmax
            ReDim Preserve dblVtick(intCnt1)
            dblVtick(intCnt1) = dblTmpVal
            intCnt1 = intCnt1 + 1
            dblStepK = dblStepK + 1
            dblTmpVal = dblStepK * (dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order))
        End While
        GenerateLinearTick.ValueEnd = dblTmpVal
        GenerateLinearTick.ValueStep = dlyExpStep.c * Math.Pow(10.0#, dlyExpStep.order)
        ReDim Preserve dblVtick(intCnt1)
        dblVtick(intCnt1) = Vmax
        GenerateLinearTick.TickValue = dblVtick

    End Function

    ''' <summary>
    ''' Ticks fall on powers of ten spaced stp decades apart, with stp at least 1. Example: n = 3,
    ''' Vmin = 0.5 and Vmax = 2000 give stp 1 and the ticks 0.5, 1, 10, 100, 1000 and 2000, with
    ''' ValueStart 0.1, ValueEnd 10000 and ValueStep 10.
    ''' </summary>
    Public Function GenerateLogTick(ByVal n As Integer, ByVal Vmin As Double, ByVal Vmax As Double) As struTickValue
        Dim intCnt1 As Integer
        Dim i As Integer
        Dim stp As Integer
        Dim dblVtick() As Double = {0.0#}

        stp = CInt((Math.Log10(Vmax) - Math.Log10(Vmin)) / n)
        If stp = 0 Then stp = 1
        GenerateLogTick = New struTickValue
        dblVtick(0) = Vmin
        intCnt1 = 1
        i = CInt(Math.Log10(Vmin))
        Dim dblP As Double
        dblP = Math.Pow(10, i)
        ' CInt can round the starting exponent up or down, so the loop steps until the power lies
        ' strictly above Vmin.
        While dblP <= Vmin
            i = i + stp
            dblP = Math.Pow(10, i)
        End While
        GenerateLogTick.ValueStart = Math.Pow(10, i - stp)
        While dblP < Vmax
            ReDim Preserve dblVtick(intCnt1)
            dblVtick(intCnt1) = dblP
            intCnt1 = intCnt1 + 1
            i = i + stp
            dblP = Math.Pow(10, i)
        End While
        GenerateLogTick.ValueEnd = dblP
        GenerateLogTick.ValueStep = Math.Pow(10, stp)
        ReDim Preserve dblVtick(intCnt1)
        dblVtick(intCnt1) = Vmax
        GenerateLogTick.TickValue = dblVtick

    End Function

    ''' <summary>
    ''' Axis is matched case-insensitively, and any other string collects nothing. The seed array
    ''' holds a single 0, so when nothing is collected the result is {0}. A curve made by the empty
    ''' cls_Curve constructor adds its one placeholder 0.
    ''' </summary>
    Public Function SortAllCurveData(ByVal CurvesData() As cls_Curve, ByVal Axis As String) As Double()
        Dim intCnt0, intCnt1, intCnt2, intCnt3 As Integer
        Dim intVlen As Integer
        Dim sortVal() As Double = {0.0#}
        Dim SortOrder() As Integer
        intVlen = 0
        For intCnt0 = 0 To UBound(CurvesData)
            If CurvesData(intCnt0).Deleted = False Then
                Select Case LCase(Axis)
                    Case "x"
                        For intCnt1 = 0 To UBound(CurvesData(intCnt0).Data_x)
                            ReDim Preserve sortVal(intVlen)
                            sortVal(intVlen) = CurvesData(intCnt0).Data_x(intCnt1)
                            intVlen = intVlen + 1
                        Next
                    Case "y"
                        For intCnt2 = 0 To UBound(CurvesData(intCnt0).Data_y)
                            ReDim Preserve sortVal(intVlen)
                            sortVal(intVlen) = CurvesData(intCnt0).Data_y(intCnt2)
                            intVlen = intVlen + 1
                        Next
                End Select
            End If
        Next

        ReDim SortOrder(UBound(sortVal))
        For intCnt3 = 0 To UBound(sortVal)
            SortOrder(intCnt3) = intCnt3
        Next
        Array.Sort(sortVal, SortOrder)
        Return sortVal
    End Function

End Module
