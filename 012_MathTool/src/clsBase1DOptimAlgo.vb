''' <summary>
''' Holds the settings and result of a one-variable search; nothing in this class calls mEvaluate or
''' raises Done by itself.
''' </summary>
Public Class clsBase1DOptimAlgo
    Friend Event Done()

    Public Delegate Function EvaluationProc(ByVal var As Double) As Double

    Friend mTargetValue As Double = 0
    Friend mEvaluate As EvaluationProc
    Friend mVar As Double
    Friend mMaxIteNum As Integer = 100
    ''' <summary>
    ''' These defaults of 100 iterations and 1e-5 apply until the properties are set; zero or
    ''' negative values are accepted without a check.
    ''' </summary>
    Friend mTol As Double = 0.00001

    ''' <summary>
    ''' Return/ set the variable when target function is achieved.
    ''' </summary>
    Public Overridable Property VarArray() As Double
        Get
            Return mVar
        End Get
        Set(ByVal value As Double)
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
    ''' GET/SET tolerace of variable and target value.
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
        ' No null check here, so a Nothing delegate is stored and only fails when invoked.
        Me.mEvaluate = evaProc
    End Sub

    ''' <summary>
    ''' Return difference of two function values.
    ''' </summary>
    ''' <param name="var1">First value</param>
    ''' <param name="var2">Second value</param>
    Friend Function GetLength(ByVal var1 As Double, ByVal var2 As Double) As Double
        ' The gap is absolute, so argument order does not matter: (2.0, 2.5) and (2.5, 2.0) both
        ' give 0.5.
        Return Math.Abs(var2 - var1)
    End Function


    Friend Sub JobDone()
        ' RaiseEvent does nothing when no handler is attached.
        RaiseEvent Done()
    End Sub
End Class
