' Stand-in for the maker's threading library (RenleTro.Threading, RenleTro.Utility.BlockingQueue),
' which is not to be had: a worker-thread base class with a shutdown event, and a bounded queue.
Imports System.Threading

Namespace RenleTro.Threading

    Public MustInherit Class ThreadManager
        Private mThread As Thread
        Private ReadOnly mShutdownEvent As New ManualResetEvent(False)

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        ''' <summary>Set when the thread is asked to stop.</summary>
        Public ReadOnly Property ShutdownEvent As WaitHandle
            Get
                Return mShutdownEvent
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                Return mThread IsNot Nothing AndAlso mThread.IsAlive
            End Get
        End Property

        Public Sub Start()
            If IsRunning Then Return
            mShutdownEvent.Reset()
            mThread = New Thread(AddressOf ThreadMain) With {.Name = Name, .IsBackground = True}
            mThread.Start()
        End Sub

        Public Sub Shutdown()
            mShutdownEvent.Set()
        End Sub

        Public Sub WaitForShutdown()
            If mThread IsNot Nothing Then mThread.Join()
        End Sub

        ''' <summary>Asks the thread to stop and waits up to Milliseconds; True once it has ended.</summary>
        Public Function ShutdownWithWait(Milliseconds As Integer) As Boolean
            Shutdown()
            Return mThread Is Nothing OrElse mThread.Join(Milliseconds)
        End Function

        ''' <summary>Asks every thread to stop, then waits for them all within one time limit.</summary>
        Public Shared Function ShutdownThreads(Milliseconds As Integer, ParamArray Managers() As ThreadManager) As Boolean
            Dim Watch As Stopwatch = Stopwatch.StartNew()
            Dim Stopped As Boolean = True
            For Each Manager In Managers
                If Manager IsNot Nothing Then Manager.Shutdown()
            Next
            For Each Manager In Managers
                If Manager IsNot Nothing AndAlso Manager.mThread IsNot Nothing Then
                    Stopped = Manager.mThread.Join(CInt(Math.Max(0, Milliseconds - Watch.ElapsedMilliseconds))) AndAlso Stopped
                End If
            Next
            Return Stopped
        End Function
    End Class

End Namespace

Namespace RenleTro.Utility

    ''' <summary>A bounded first-in first-out queue that blocks producers when full and consumers when empty.</summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mItems As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mHasItems As New ManualResetEvent(False)

        Public Sub New(Capacity As Integer)
            mCapacity = Capacity
        End Sub

        ''' <summary>Set while items wait in the queue.</summary>
        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return mHasItems
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock mItems
                    Return mItems.Count
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsFull As Boolean
            Get
                Return Count >= mCapacity
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        Public Sub Enqueue(Item As T)
            Enqueue(Item, Timeout.Infinite)
        End Sub

        ''' <summary>Waits up to Milliseconds for room; False when there was none.</summary>
        Public Function Enqueue(Item As T, Milliseconds As Integer) As Boolean
            SyncLock mItems
                Dim Watch As Stopwatch = Stopwatch.StartNew()
                While mItems.Count >= mCapacity
                    Dim Left As Integer = If(Milliseconds = Timeout.Infinite, Timeout.Infinite, CInt(Milliseconds - Watch.ElapsedMilliseconds))
                    If Milliseconds <> Timeout.Infinite AndAlso Left <= 0 Then Return False
                    Monitor.Wait(mItems, Left)
                End While
                mItems.Enqueue(Item)
                mHasItems.Set()
                Monitor.PulseAll(mItems)
                Return True
            End SyncLock
        End Function

        Public Function Dequeue() As T
            SyncLock mItems
                While mItems.Count = 0
                    Monitor.Wait(mItems)
                End While
                Dim Item As T = mItems.Dequeue()
                If mItems.Count = 0 Then mHasItems.Reset()
                Monitor.PulseAll(mItems)
                Return Item
            End SyncLock
        End Function

        ''' <summary>The oldest item, left in place; Nothing when empty.</summary>
        Public Function Peek() As T
            SyncLock mItems
                Return If(mItems.Count = 0, Nothing, mItems.Peek())
            End SyncLock
        End Function
    End Class

End Namespace
