''' <summary>
''' First-in, first-out queue over a one-based Collection: Add appends, TakeItem reads and removes
''' item 1, and Clear empties it. Status gives 1 while mBusy is set inside any of these, -1 when
''' empty, otherwise 0. TakeItem returns Nothing unless Status is 0, so a stored Nothing looks like
''' an empty queue.
''' </summary>
Public Class clsSeqCollection
    Private mBusy As Boolean = False
    Private mCollector As New Microsoft.VisualBasic.Collection
    Public ReadOnly Property Status() As Integer
        Get
            If mBusy Then
                Return 1
            ElseIf mCollector.Count = 0 Then
                Return -1
            Else
                Return 0
            End If
        End Get
    End Property
    Public Sub Add(ByVal NewItem As Object)
        mBusy = True
        mCollector.Add(NewItem)
        mBusy = False
    End Sub
    Public Function TakeItem() As Object
        If Me.Status = 0 Then
            mBusy = True
            Dim TempItem As Object = mCollector.Item(1)
            mCollector.Remove(1)
            mBusy = False
            Return TempItem
        Else
            Return Nothing
        End If
        'Status = busy return nothing
        'status=empty return nothing
    End Function
    Public Sub Clear()
        mBusy = True
        mCollector.Clear()
        mBusy = False
    End Sub
End Class
