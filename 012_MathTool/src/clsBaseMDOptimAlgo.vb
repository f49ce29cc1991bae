''' <summary>
''' Same layout as the one-variable base, but the variables are an array passed whole to the
''' evaluation delegate.
''' </summary>
Public Class clsBaseMDOptimAlgo
    Friend Event Done()

    Public Delegate Function EvaluationProc(ByVal var() As Double) As Double

    Friend mTargetValue As Double = 0
    Friend mEvaluate As EvaluationProc
    ''' <summary>
    ''' This stays Nothing until VarArray is set.
    ''' </summary>
    Friend mVar() As Double
    Friend mMaxIteNum As Integer = 100
    ''' <summary>
    ''' These defaults of 100 iterations and 1e-5 apply until the properties are set; no range check
    ''' is made.
    ''' </summary>
    Friend mTol As Double = 0.00001

    ''' <summary>
    ''' Return/ set the variables when target function is achieved.
    ''' </summary>
    Public Overridable Property VarArray() As Double()
        Get
            Return mVar
        End Get
        Set(ByVal value As Double())
            ' Only the array reference is stored, so later changes the caller makes to the array
            ' show up here.
            mVar = value
        End Set
    End Property

    ''' <summary>
    ''' GET/SET the target value
    ''' </summary>
    Public Property TargetValue() As Double
        Get
            Return Me.mTargetValue
        End Get
        Set(ByVal Value As Double)
            Me.mTargetValue = Value
        End Set
    End Property

    ''' <summary>
    ''' GET/SET the max number of iterasions
    ''' </summary>
    Public Property MaxIteNum() As Integer
        Get
            Return Me.mMaxIteNum
        End Get
        Set(ByVal Value As Integer)
            Me.mMaxIteNum = Value
        End Set
    End Property

    ''' <summary>
    ''' GET/SET tolerace of variables and target value.
    ''' </summary>
    Public Property Tolerance() As Double
        Get
            Return Me.mTol
        End Get
        Set(ByVal Value As Double)
            Me.mTol = Value
        End Set
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="evaProc">Delegate that points to evaluate proc</param>
    Sub New(ByVal evaProc As EvaluationProc)
        Me.mEvaluate = evaProc
    End Sub

    ''' <summary>
    ''' Return difference of two function values.
    ''' </summary>
    ''' <param name="var1">First value</param>
    ''' <param name="var2">Second value</param>
    Friend Function GetLength(ByVal var1 As Double, ByVal var2 As Double) As Double
        ' The gap is absolute, so argument order does not matter: (2.0, 2.5) gives 0.5.
        Return Math.Abs(var2 - var1)
    End Function

    Friend Sub JobDone()
        ' RaiseEvent does nothing when no handler is attached.
        RaiseEvent Done()
    End Sub
End Class
