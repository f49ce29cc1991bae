''' <summary>
''' Downhill simplex minimiser for mEval. Rows of amb_p are the vertices, and amb_y holds the merit
''' of each row.
''' </summary>
Public Class clsSimplexAlgo

    'This class cannot handle constrained optimization problem.
    'But you can use this class as a solver base point and use an interpreter to guide the data
    'into and outside the solver.
    '
    ' Major Change 1:
    ' out-of-limit value is mapped back at the corresponding limit bound rather than
    ' in the original code, which maps the out-of-limit value back at a randomly
    ' generated value within limits range.
    ' Drawback: may result in a small extend of rigidity
    ' Benifits: Increase the stability and solving efficience
    '
    ' Public Events: OptimizationDone
    '                SingleEvaluationDone
    '                TryNewVarList
    '
    ' WARNING: Using limits is a trap! In the old days the limits are not used. User just let the limited values slip back by the optimizator
    ' automatically,It is annoying, with it's own horrible effect. But, set the limits arbitrarely will pose constrainst which already
    ' precondition the solution, this is the real problem: It sets targets, and guide the solution to the fake area.
    ' It is no harm if using varlimits, in the condition that varlimits is always largere than any possible solution of the problem.But,
    ' why we need a limits smaller than the global minimization? For 1. run of, not conflict with phsical meaning of the variables
    ' or invalid functional value from function. 2. run-of memory resource or file explosion.
    ' Which variable cannot exceed 1e+15? nearly inifinite....

    Public Enum ActionTypes
        Reflection
        Expansion
        Contraction
        MultipleContraction
        InitialDesign
        InitialSimplex
    End Enum
    Public Enum OptimResults
        FindBestSolution
        ExceedMaxIteNum
        UserAborted
        NoResult
    End Enum
    Structure sLimits
        Dim UpperLimit As Double
        Dim LowerLimit As Double
    End Structure
    ''' <summary>
    ''' amb_p is (varnum+1) vertices by varnum variables. Its row order carries no meaning until the
    ''' final swap puts the best vertex in row 0.
    ''' </summary>
    Private amb_p(,) As Double
    Private amb_y() As Double
    Private mVarNum As Integer = 0
    Private mAborted As Boolean = False
    Private mIteCnt As Integer = 0
    Private mErrFuncTol As Double = 0.00001
    Private mFinalStatus As OptimResults
    Private mMaxIteNum As Integer = 5000      ' This variable is used to define maximum iterative number
    Private mBestSoFarMerit As Double = 1.0E+20   ' Big enough.
    Private mBestSoFarVarList() As Double     'This is the vertex with the lowest merit
    Private mCurrentVarList() As Double       'Current merit and varlist value in the ambiber
    Private mVarLimits() As sLimits           'Limit structure for varlist
    Private mVarWeights() As Double         'In correct reflect,contract and expansion,some variables may perform more obvious

    Private mVarCharLengths() As Double

    Private mSimTickCount As Long
    Private mAvgSimTickCount As Long = 0
    Private mAvgCnt As Integer = 0

    Private mWeightedReflection As Boolean = False

    'Temp var
    Private mReflectionNum As Integer = 0
    Private mExpansionNum As Integer = 0
    Private mContractionNum As Integer = 0
    Private mShrinkageNum As Integer = 0

    ''' <summary>
    ''' Seeding from the tick count makes the random initial simplex differ between runs.
    ''' </summary>
    Private mRnd As New Random(My.Computer.Clock.TickCount)

    Private nl As String = vbNewLine

    Private mEval As Eval
    Public Sub SetdlgRef(ByVal dlgEval As Eval)
        Me.mEval = dlgEval
    End Sub

    Public Event OptimizationDone(ByVal OptimResult As OptimResults)
    Public Event SingleEvaluationDone(ByVal varlist As Double(), ByVal meritvalue As Double)
    Public Event TryNewVarList(ByVal act As ActionTypes)

    Public Delegate Function Eval(ByVal varlist() As Double) As Double

    ''' <summary>
    ''' varlist becomes vertex 0 unchanged. Weights and characteristic lengths default to 1.
    ''' </summary>
    Public Sub New(ByVal varlist() As Double, ByVal dlgEval As Eval)

        'Varnum is the length between UBound and LBound. Since index are flagged according to the index of varlist
        'Varnum can actually be used to index varlist. so the length of varlist is actually varnum +1
        Dim varnum As Integer = UBound(varlist) + 1
        'amb_p vertices are not flagged by any standard, they are dynamically changing for optimazation purpose.
        'they are sequenced by Y value. So amb_p() are dynamic Vertices index. Instead, varlist index is a fixed
        'value, amb_p varnum decides amb_p vertices totoal number, but should be bigger than varnum. amb_p vertices
        'index cannot be used to index varlist
        ReDim amb_p(varnum, varnum - 1)
        ReDim amb_y(varnum)
        ReDim mBestSoFarVarList(varnum - 1)
        ReDim mCurrentVarList(varnum - 1)
        ReDim mVarCharLengths(varnum - 1)
        ReDim mVarLimits(varnum - 1)
        ReDim mVarWeights(varnum - 1)
        For i As Integer = 0 To varnum - 1
            amb_p(0, i) = varlist(i)
            mBestSoFarVarList(i) = varlist(i)
        Next i
        For i As Integer = 0 To UBound(mVarWeights)
            mVarWeights(i) = 1.0#
            mVarCharLengths(i) = 1.0#
            ' Equal lower and upper limits, including this 0/0 default, mean the variable is
            ' unlimited.
            mVarLimits(i).LowerLimit = 0.0#
            mVarLimits(i).UpperLimit = 0.0#
        Next i
        mVarNum = varnum
        mEval = dlgEval
    End Sub
    Public Property MaxIteNum() As Integer
        Get
            Return mMaxIteNum
        End Get
        Set(ByVal value As Integer)
            mMaxIteNum = value
        End Set
    End Property
    Public Property ErrFuncTol() As Double
        Get
            Return mErrFuncTol
        End Get
        Set(ByVal value As Double)
            mErrFuncTol = value
        End Set
    End Property

    Public Function VertexNum() As Integer
        Return UBound(amb_p, 1) + 1
    End Function
    Public Function VarNum() As Integer
        Return UBound(amb_p, 2) + 1
    End Function
    ''' <summary>
    ''' IDs above the last vertex return 1e20 instead of raising an error.
    ''' </summary>
    Public Function MeritValue(ByVal vertexID As Integer) As Double
        If vertexID > UBound(amb_y) Then
            Return 1.0E+20
        End If
        Return amb_y(vertexID)
    End Function
    ''' <summary>
    ''' This copies row 0 into a member array and returns that same array each call. Row 0 is
    ''' guaranteed to be the best vertex only after the tolerance or iteration-limit stop has swapped it there.
    ''' </summary>
    Public Function BestSoFarVarList() As Double()
        For i As Integer = 0 To mVarNum - 1
            mBestSoFarVarList(i) = amb_p(0, i)
        Next i

        Return mBestSoFarVarList
    End Function
    Public Function BestSoFarMeritValue() As Double

        Return amb_y(0)

    End Function
    Public Function CurrentIteNum() As Integer
        Return mIteCnt
    End Function
    ''' <summary>
    ''' Note the parameter order: upper limit first. Out-of-range IDs are ignored, and passing equal
    ''' bounds removes the limit.
    ''' </summary>
    Public Sub SetVarLimits(ByVal varID As Integer, ByVal Ulimit As Double, ByVal Llimit As Double)
        If varID > mVarNum - 1 Then
            Exit Sub
        End If
        mVarLimits(varID).LowerLimit = Llimit
        mVarLimits(varID).UpperLimit = Ulimit
    End Sub
    ''' <summary>
    ''' An out-of-range ID returns a default sLimits, with both bounds 0.
    ''' </summary>
    Public Function VarLimits(ByVal varID) As sLimits
        If varID > mVarNum - 1 Then
            Exit Function
        End If
        Return mVarLimits(varID)
    End Function
    Public Sub SetVarWeight(ByVal varID As Integer, ByVal w As Double)
        If varID > mVarNum - 1 Then
            Exit Sub
        End If
        mVarWeights(varID) = w
    End Sub
    Public Sub SetVarWeight(ByVal w As Double)
        For i As Integer = 0 To UBound(mVarWeights)
            mVarWeights(i) = w
        Next
    End Sub

    Public Function VarWeight(ByVal varID As Integer) As Double
        If varID > mVarNum - 1 Then
            Return -1
        End If
        Return mVarWeights(varID)
    End Function
    Public Sub SetVarCharLength(ByVal varID As Integer, ByVal CL As Double)
        If varID > mVarNum - 1 Then
            Exit Sub
        End If
        mVarCharLengths(varID) = CL
    End Sub
    Public Sub SetVarCharLength(ByVal CL As Double)
        For i As Integer = 0 To UBound(mVarCharLengths)
            mVarCharLengths(i) = CL
        Next

    End Sub
    ''' <summary>
    ''' Handlers of the raised events can call this, because events are raised synchronously. The
    ''' flag is checked while the initial simplex is built, at each loop test, and after each shrink
    ''' evaluation.
    ''' </summary>
    Public Sub Abort()
        mAborted = True
        mFinalStatus = OptimResults.UserAborted
    End Sub

    Public Sub Start()

        Dim resultStr As String

        mIteCnt = 0
        mReflectionNum = 0
        mExpansionNum = 0
        mContractionNum = 0
        mShrinkageNum = 0
        mAborted = False

        ' Vertex 0 is evaluated as given. Vertices 1 to mVarNum are random perturbations of it.
        For index As Integer = 0 To mVarNum
            If index <> 0 Then 'Since vertix(0) is the original varlist, so varable vertex begin from vertex(1), and when
                'reach mvarnum, the varable varlist vertices are all created.
                For j As Integer = 0 To mVarNum - 1
                    Dim sign As Boolean = False
                    ' For a limited variable, the interval of plus or minus the characteristic
                    ' length around the start value must overlap the limits, or this redraw loop
                    ' keeps going. The abort check only runs after the loop ends.
                    Do While sign = False
                        ' Uniform draw within the characteristic length. For example, a start of 5
                        ' with a length of 2 gives a value in [3, 7).
                        amb_p(index, j) = amb_p(0, j) + (2 * mRnd.NextDouble - 1) * mVarCharLengths(j)
                        If mVarLimits(j).UpperLimit <> mVarLimits(j).LowerLimit Then
                            If amb_p(index, j) >= mVarLimits(j).LowerLimit AndAlso amb_p(index, j) <= mVarLimits(j).UpperLimit Then
                                sign = True
                            End If
                        Else
                            sign = True
                        End If
                    Loop
                    If Me.mAborted Then
                        RaiseEvent OptimizationDone(OptimResults.UserAborted)
                        Exit Sub
                    End If
                Next
            End If

            ' A new array is used for each vertex because mCurrentVarList, mEval and event
            ' handlers all receive this reference.
            Dim temp(mVarNum - 1) As Double

            C2Dto1D(amb_p, temp, index)
            Me.mCurrentVarList = temp

            RaiseEvent TryNewVarList(ActionTypes.InitialSimplex)

            Dim tempMerit As Double
            tempMerit = mEval(temp)
            amb_y(index) = tempMerit

            RaiseEvent SingleEvaluationDone(temp, tempMerit)

        Next

        amoeba()

        'Results
        resultStr = "Optimization Stastics Results:" & Me.nl
        resultStr = resultStr & "Reflection Operation Number : " & mReflectionNum & nl
        resultStr = resultStr & "Expansion Operation Number : " & mExpansionNum & nl
        resultStr = resultStr & "Contraction Operation Number : " & mContractionNum & nl
        resultStr = resultStr & "Shrinkage Operation Number : " & mShrinkageNum & nl
        resultStr = resultStr & "Total Iterative Number : " & mIteCnt & nl

        Select Case mFinalStatus
            Case OptimResults.ExceedMaxIteNum
                RaiseEvent OptimizationDone(OptimResults.ExceedMaxIteNum)
            Case OptimResults.FindBestSolution
                RaiseEvent OptimizationDone(OptimResults.FindBestSolution)
            Case OptimResults.UserAborted
                RaiseEvent OptimizationDone(OptimResults.UserAborted)
        End Select

    End Sub
    Private Sub amoeba()


        Dim ihi, ilo, inhi, i, j, varnum As Integer
        Dim mErr, rtol, swap, ytry As Double
        Dim at_psum() As Double
        ReDim at_psum(mVarNum - 1)

        ' Here varnum is the last vertex index (mVarNum), not the variable count.
        varnum = UBound(amb_p, 1)

        mIteCnt = 0

        ' at_psum holds the weighted column sums of all vertices. amotry keeps it up to date, and
        ' it is rebuilt after a shrink.
        Get_psum(amb_p, at_psum)  'First time run.

        mFinalStatus = OptimResults.NoResult

        Do While True
            ilo = 0
            'Set ihi and inhi accroding to amb_y vertice value
            If amb_y(0) > amb_y(1) Then
                ihi = 0
                inhi = 1
            Else
                ihi = 1
                inhi = 0
            End If
            For i = 0 To varnum
                ' Using <= means that on ties the last vertex with the lowest merit becomes ilo.
                If amb_y(i) <= amb_y(ilo) Then ilo = i 'Ilo is the best performed vertex.
                If amb_y(i) > amb_y(ihi) Then
                    inhi = ihi
                    ihi = i
                ElseIf amb_y(i) > amb_y(inhi) And i <> ihi Then
                    inhi = i
                End If
            Next i 'Running a loop all the point, to find the ihi, and inhi
            ' The relative spread is rtol = 2|yhi - ylo| / (|yhi| + |ylo|). For example, 1.00002
            ' against 1.0 gives about 2e-5, which is above the default 1e-5, so the search
            ' continues. When both merits are near zero, rtol is forced to 0.
            mErr = Math.Abs(amb_y(ihi)) + Math.Abs(amb_y(ilo))
            If mErr < 0.0000000001 Then
                rtol = 0
            Else
                rtol = 2 * Math.Abs(amb_y(ihi) - amb_y(ilo)) / mErr
            End If
            If (rtol < mErrFuncTol Or mAborted) Then
                'Double precision case.
                'If the stopping criterion is met by the current best vertex, swap this point with p(1,:) and the corresponding
                'function value so that the current point is in the first row.
                swap = amb_y(0)
                ' Moving the best vertex into row 0 is what lets BestSoFarVarList and
                ' BestSoFarMeritValue read row 0.
                amb_y(0) = amb_y(ilo)
                amb_y(ilo) = swap
                For j = 0 To mVarNum - 1
                    swap = amb_p(0, j)
                    amb_p(0, j) = amb_p(ilo, j)
                    amb_p(ilo, j) = swap
                Next j
                If Not mAborted Then mFinalStatus = OptimResults.FindBestSolution
                Exit Do
            End If
            'If the algorithm has done kmax iterations, swap the current best vertex (first row) with vertex(nfunc,:), put
            'the current best vertex value in the function value and leave the loop.
            If mIteCnt > mMaxIteNum Then
                swap = amb_y(0)
                amb_y(0) = amb_y(ilo)
                amb_y(ilo) = swap
                For j = 0 To mVarNum - 1
                    swap = amb_p(0, j)
                    amb_p(0, j) = amb_p(ilo, j)
                    amb_p(ilo, j) = swap
                Next j
                mFinalStatus = OptimResults.ExceedMaxIteNum
                mAborted = True
                Exit Do
            End If

            ' This iteration count approximates evaluations. It adds 2 for reflection plus one
            ' more try, subtracts 1 when only the reflection ran, and adds more after a shrink.
            mIteCnt = mIteCnt + 2

            'Reflection operation
            RaiseEvent TryNewVarList(ActionTypes.Reflection)
            ' fac = -1 reflects the worst vertex through the centroid of the others.
            ytry = amotry(at_psum, ihi, -1)
            If ytry <= amb_y(ilo) Then
                'Expension operation
                RaiseEvent TryNewVarList(ActionTypes.Expansion)
                ytry = amotry(at_psum, ihi, 2)
            Else
                ' The reflected point is still worse than the second-worst vertex, so the step is
                ' halved with fac = 0.5.
                If ytry >= amb_y(inhi) Then
                    ' Contraction operation
                    swap = amb_y(ihi)
                    RaiseEvent TryNewVarList(ActionTypes.Contraction)
                    ytry = amotry(at_psum, ihi, 0.5)
                    ' Contraction gave no improvement, so every vertex except the best moves
                    ' halfway toward it.
                    If ytry >= swap Then
                        'the algorithm is confused
                        'Shrinkage operation
                        mShrinkageNum = mShrinkageNum + 1
                        RaiseEvent TryNewVarList(ActionTypes.MultipleContraction)
                        For i = 0 To varnum
                            If i <> ilo Then
                                For j = 0 To mVarNum - 1
                                    ' at_psum serves as scratch for each new vertex here, so it
                                    ' must be rebuilt by Get_psum afterwards.
                                    at_psum(j) = 0.5 * (amb_p(i, j) + amb_p(ilo, j))
                                    amb_p(i, j) = at_psum(j)
                                Next j
                                ' Handlers receive at_psum, which is overwritten for the next
                                ' vertex. A handler that keeps the values must copy them.
                                amb_y(i) = mEval(at_psum)
                                RaiseEvent SingleEvaluationDone(at_psum, amb_y(i))
                                If Me.mAborted Then       'Find if the event SingleEvaluationDone() abort the iteration
                                    Exit Sub
                                End If
                            End If
                        Next i
                        mIteCnt = mIteCnt + (Me.mVarNum - 1)
                        Get_psum(amb_p, at_psum)
                    End If
                Else
                    mIteCnt = mIteCnt - 1
                End If
            End If

        Loop


    End Sub
    ''' <summary>
    ''' With unit weights and unit ranks, this is the plain sum of each column over all vertices.
    ''' </summary>
    Private Sub Get_psum(ByVal p(,) As Double, ByRef psum() As Double)
        Dim i, j As Integer
        Dim rankpoint(UBound(psum)) As Integer
        rankpoint = Rankingamb_y(amb_y)
        For j = 0 To UBound(p, 2)
            Dim sum As Double = 0.0#
            For i = 0 To UBound(p, 1)
                sum = sum + p(i, j) * mVarWeights(j) * rankpoint(i)
            Next i
            psum(j) = sum
        Next j
    End Sub
    ''' <summary>
    ''' When mWeightedReflection is set, the best vertex gets rank n+1 and the worst gets rank 1.
    ''' For example, y = {5, 1, 3} gives ranks {1, 3, 2}. Otherwise every rank is 1.
    ''' </summary>
    Private Function Rankingamb_y(ByVal y() As Double) As Integer()
        Dim rank() As Integer
        Dim copyy(UBound(y)) As Double
        y.CopyTo(copyy, 0)
        ReDim rank(UBound(y))
        If mWeightedReflection = True Then
            Dim sequence(UBound(y)) As Integer
            For i As Integer = 0 To UBound(y)
                sequence(i) = i
            Next
            ' Sort order
            Array.Sort(Of Double, Integer)(copyy, sequence)
            ' Transpose sequence
            For i As Integer = 0 To UBound(y)
                rank(sequence(i)) = UBound(y) + 1 - i
            Next

            Return rank
        End If
        ' orginal code
        For i As Integer = 0 To UBound(y)
            rank(i) = 1
        Next
        Return rank

    End Function
    Private Function amotry(ByRef at_psum() As Double, ByVal at_ihi As Integer, ByVal fac As Double) As Double
        'Predict the next vertex position, if the prediction is not as good as expected,
        'give out high territory point at_ihi a low value

        Dim fac1, fac2, ytry As Double
        Dim i As Integer
        Dim Ptry(mVarNum - 1) As Double

        Dim varweightsum As Integer = 0

        If mWeightedReflection = True Then
            For i = 1 To mVarNum + 1
                varweightsum = varweightsum + i
            Next i
        Else
            varweightsum = mVarNum + 1
        End If

        ' For example, with 2 variables and fac = -1: fac1 = 1 and fac2 = 2, so Ptry = psum - 2 *
        ' p_hi. That is twice the centroid of the other two vertices minus the worst vertex.
        fac1 = (1.0# - fac) / (varweightsum - 1)
        fac2 = fac1 - fac

        'amb_p(at_ihi, *) is the highest row going to be relplaced by the new computed vector.
        'At_psum(*) is the column of the result vector. The result is not normalized?!
        For i = 0 To mVarNum - 1
            Ptry(i) = at_psum(i) * fac1 - amb_p(at_ihi, i) * mVarWeights(i) * fac2
        Next i

        ' Tried points are clamped before evaluation, so mEval sees only in-limit values for
        ' limited variables.
        AutoCorrectWithLimits(Ptry)


        ytry = mEval(Ptry)
        ' The trial replaces the worst vertex only if it is strictly better. ytry is returned
        ' either way for the caller's comparisons.
        If ytry < amb_y(at_ihi) Then

            ' fac is a Double, so it is matched with a tolerance. The counters record accepted
            ' moves only.
            If Math.Abs(fac + 1.0) < 0.001 Then
                mReflectionNum += 1
            ElseIf Math.Abs(fac - 2.0) < 0.001 Then
                mExpansionNum += 1
            ElseIf Math.Abs(fac - 0.5) < 0.001 Then
                mContractionNum += 1
            End If

            amb_y(at_ihi) = ytry
            For i = 0 To mVarNum - 1
                'Replace the highest solution with the forecast.
                at_psum(i) += (Ptry(i) - amb_p(at_ihi, i))
                amb_p(at_ihi, i) = Ptry(i)
            Next i

            RaiseEvent SingleEvaluationDone(Ptry, ytry)

        End If
        Return ytry

    End Function
    ''' <summary>
    ''' Clamps each limited variable into its bounds. The lower bound is applied last.
    ''' </summary>
    Private Sub AutoCorrectWithLimits(ByRef varlist() As Double)

        For i As Integer = 0 To UBound(varlist)

            If mVarLimits(i).UpperLimit <> mVarLimits(i).LowerLimit Then
                'If the limit is only on the lower bound, the upper bound will
                'do nothing. If limit is on upperbound, lower bound do nothing.
                'so when lower and upper bound is set, do the bound checking
                'The lower and upper bound is alway restricted inside optimaztion,
                'not like the normal routine that random generated when the value is
                'out of the bound.

                If varlist(i) > mVarLimits(i).UpperLimit Then
                    varlist(i) = mVarLimits(i).UpperLimit
                End If
                If varlist(i) < mVarLimits(i).LowerLimit Then
                    varlist(i) = mVarLimits(i).LowerLimit
                End If
            End If

        Next i

    End Sub
    ''' <summary>
    ''' The length of Arr1D decides how many columns of row XID are copied.
    ''' </summary>
    Private Sub C2Dto1D(ByVal Arr2D(,) As Double, ByRef Arr1D() As Double, ByVal XID As Integer)
        For i As Integer = 0 To UBound(Arr1D)
            Arr1D(i) = Arr2D(XID, i)
        Next i
    End Sub
End Class
