Imports System.Threading
Imports RenleTro.Utility

Namespace RenleTro.Communications

    ''' <summary>
    ''' A two-way byte link to a reader. Bytes that arrive are handed on through DataRx, on the
    ''' link's own read thread.
    ''' </summary>
    Public MustInherit Class ByteStreamIO
        Implements IDisposable

        Public Delegate Sub DataRxDelegate(ByVal Sender As ByteStreamIO, ByVal Data() As Byte, ByVal Len As Int32)
        Public Event DataRx As DataRxDelegate

        Private mReadThread As Thread

        Public MustOverride ReadOnly Property IsConnected As Boolean
        Public MustOverride ReadOnly Property BaudRate As Integer
        Public MustOverride Function Connect() As Boolean
        Public MustOverride Sub Disconnect()
        Public MustOverride Function Send(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
        Public MustOverride Sub SetBaudRate(ByVal BaudRate As Integer)

        Protected Sub RaiseDataRx(ByVal Data() As Byte, ByVal Length As Integer)
            RaiseEvent DataRx(Me, Data, Length)
        End Sub

        ''' <summary>
        ''' Starts a thread that reads Source and raises DataRx until the stream ends, fails or the
        ''' link is disconnected.
        ''' </summary>
        Protected Sub StartReading(ByVal Source As IO.Stream)
            mReadThread = New Thread(Sub() ReadLoop(Source))
            mReadThread.IsBackground = True
            mReadThread.Name = Me.GetType().Name & " read"
            mReadThread.Start()
        End Sub

        Private Sub ReadLoop(ByVal Source As IO.Stream)
            Dim Buffer(4095) As Byte
            Try
                While IsConnected
                    Dim Count As Integer = Source.Read(Buffer, 0, Buffer.Length)
                    ' A read gives 0 only once the stream has ended.
                    If Count <= 0 Then Exit While
                    RaiseDataRx(Buffer.GetSubset(0, Count), Count)
                End While
            Catch ex As Exception
                Logger.AppLogger.LogMsg(Logger.LogLevel.Debug, "{0} read ended: {1}", Me.GetType().Name, ex.Message)
            End Try
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
