''' <summary>
''' Holds the observations a station could not send while disconnected, oldest first. The
''' oldest entry is offered until it is acknowledged; only then does it leave the store.
''' </summary>
Public Class TagObservationStore
    Private ReadOnly mEntries As New LinkedList(Of KeyValuePair(Of Integer, Observation))
    Private mNextCommitCnt As Integer

    Public Sub ClearAll()
        SyncLock mEntries
            mEntries.Clear()
        End SyncLock
    End Sub

    Public Sub Enqueue(Obs As Observation)
        SyncLock mEntries
            mNextCommitCnt += 1
            mEntries.AddLast(New KeyValuePair(Of Integer, Observation)(mNextCommitCnt, Obs))
        End SyncLock
    End Sub

    Public Function IsEmpty() As Boolean
        SyncLock mEntries
            Return mEntries.Count = 0
        End SyncLock
    End Function

    ''' <summary>Offers the oldest entry and the count that acknowledges it; False when empty.</summary>
    Public Function EntriesAvailable(ByRef CommitCnt As Integer, ByRef Obs As Observation) As Boolean
        SyncLock mEntries
            If mEntries.Count = 0 Then Return False
            CommitCnt = mEntries.First.Value.Key
            Obs = mEntries.First.Value.Value
            Return True
        End SyncLock
    End Function

    ''' <summary>Removes the entry that EntriesAvailable offered with this count.</summary>
    Public Sub Acknowledge(CommitCnt As Integer)
        SyncLock mEntries
            Dim Node = mEntries.First
            While Node IsNot Nothing
                If Node.Value.Key = CommitCnt Then
                    mEntries.Remove(Node)
                    Exit While
                End If
                Node = Node.Next
            End While
        End SyncLock
    End Sub
End Class
