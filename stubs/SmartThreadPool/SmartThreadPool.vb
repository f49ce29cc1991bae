' Stand-in for the outside SmartThreadPool library (Amib.Threading): only the members that 005 and
' 024 call. Work items run on the framework's thread pool; WaitForIdle blocks until all are done.
Imports System.Threading

Public Delegate Function WorkItemCallback(ByVal state As Object) As Object

Public Class SmartThreadPool
  Implements IDisposable

  Private ReadOnly mLock As New Object
  Private mPending As Integer
  Private mShutdown As Boolean

  Public Sub QueueWorkItem(ByVal callback As WorkItemCallback, ByVal state As Object)
    SyncLock mLock
      If mShutdown Then Throw New InvalidOperationException("The pool has been shut down")
      mPending += 1
    End SyncLock
    ThreadPool.QueueUserWorkItem(Sub(s)
                                   Try
                                     callback(s)
                                   Catch ex As Exception
                                     ' As in the library, a failing work item does not stop the pool.
                                     Trace.WriteLine(ex)
                                   Finally
                                     SyncLock mLock
                                       mPending -= 1
                                       If mPending = 0 Then Monitor.PulseAll(mLock)
                                     End SyncLock
                                   End Try
                                 End Sub, state)
  End Sub

  Public Sub WaitForIdle()
    SyncLock mLock
      While mPending > 0
        Monitor.Wait(mLock)
      End While
    End SyncLock
  End Sub

  Public Sub Shutdown()
    SyncLock mLock
      mShutdown = True
    End SyncLock
    WaitForIdle()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Shutdown()
  End Sub
End Class
