Imports TextureGeneratorLib

''' <summary>
''' Counts worker completions and blocks in Start until every worker has finished or aborted, or
''' the global abort flag is set.
''' </summary>
Public Class clsMDManager
    Public Event AllThreadDone()
    Public Event AllThreadAborted()
    Public Event MgrAborted()

    Dim mFinishedThreads As Integer = 0
    Dim mTotalThreads As Integer = 2
    Dim mAbortedThreads As Integer = 0
    Dim mAborted As Boolean = False

    ''' <summary>
    ''' Must equal the number of workers that report in, because Start compares the counters to it
    ''' for equality.
    ''' </summary>
    Public Sub New(ByVal TotalThreadNum As Integer)
        mTotalThreads = TotalThreadNum
    End Sub

    ''' <summary>
    ''' Call before reuse. mAborted is cleared by Start instead.
    ''' </summary>
    Public Sub Reset()
        mFinishedThreads = 0
        mAbortedThreads = 0
    End Sub

    Public Sub AddFinishedThread()
        System.Threading.Interlocked.Increment(mFinishedThreads)
    End Sub

    Public Sub AddAbortedThread()
        System.Threading.Interlocked.Increment(mAbortedThreads)
    End Sub

    Public Sub Abort()
        mAborted = True
    End Sub

    ''' <summary>
    ''' Polls continuously on the calling thread without sleeping.
    ''' </summary>
    Public Sub Start()
        Dim StopPolling As Boolean
        mAborted = False

        Do
            'Waiting for all sub threads finished their tasks
            StopPolling = Declarations.Aborted OrElse mAborted
            If mFinishedThreads + mAbortedThreads = mTotalThreads OrElse StopPolling = True Then
                Exit Do
            End If
        Loop


        ' A manager abort takes precedence over the counts. If the wait ended only through the
        ' global flag, or with some workers finished and others aborted, no event is raised.
        If mAborted = True Then
            RaiseEvent MgrAborted()
        Else
            If mFinishedThreads = mTotalThreads Then
                RaiseEvent AllThreadDone()
            ElseIf mAbortedThreads = mTotalThreads Then
                RaiseEvent AllThreadAborted()
            End If
        End If

    End Sub

End Class
