Imports System.Threading

Namespace RenleTro.Threading

    ''' <summary>
    ''' A bounded first-in first-out queue shared between threads. Enqueue waits while the queue is
    ''' full and Dequeue while it is empty. WaitDequeue is signalled while items wait, so it can
    ''' stand beside other handles in WaitHandle.WaitAny.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mItems As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mNotEmpty As New ManualResetEvent(False)
        Private ReadOnly mNotFull As New ManualResetEvent(True)

        Public Sub New(ByVal Capacity As Integer)
            mCapacity = Capacity
        End Sub

        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return mNotEmpty
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                SyncLock mItems
                    Return mItems.Count = 0
                End SyncLock
            End Get
        End Property

        Public Sub Enqueue(ByVal Item As T)
            Enqueue(Item, Timeout.Infinite)
        End Sub

        ''' <summary>
        ''' False when the queue stayed full for Timeout_ms; the item is then dropped.
        ''' </summary>
        Public Function Enqueue(ByVal Item As T, ByVal Timeout_ms As Integer) As Boolean
            Do
                SyncLock mItems
                    If mItems.Count < mCapacity Then
                        mItems.Enqueue(Item)
                        mNotEmpty.Set()
                        If mItems.Count >= mCapacity Then mNotFull.Reset()
                        Return True
                    End If
                End SyncLock
                If Not mNotFull.WaitOne(Timeout_ms) Then Return False
            Loop
        End Function

        Public Function Dequeue() As T
            Dim Item As T = Nothing
            TryDequeue(Item, Timeout.Infinite)
            Return Item
        End Function

        ''' <summary>
        ''' False when nothing arrived within Timeout_ms.
        ''' </summary>
        Public Function TryDequeue(ByRef Item As T, ByVal Timeout_ms As Integer) As Boolean
            Do
                SyncLock mItems
                    If mItems.Count > 0 Then
                        Item = mItems.Dequeue()
                        If mItems.Count = 0 Then mNotEmpty.Reset()
                        mNotFull.Set()
                        Return True
                    End If
                End SyncLock
                If Not mNotEmpty.WaitOne(Timeout_ms) Then Return False
            Loop
        End Function

    End Class

End Namespace
