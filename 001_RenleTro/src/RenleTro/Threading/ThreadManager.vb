Imports System.Threading

Namespace RenleTro.Threading

    ''' <summary>
    ''' Runs ThreadMain on a background thread of its own. ThreadMain watches ShutdownEvent and
    ''' returns once it is set. Start may be called again after a shutdown.
    ''' </summary>
    Public MustInherit Class ThreadManager
        Private mThread As Thread
        Private ReadOnly mShutdownEvent As New ManualResetEvent(False)

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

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
            mThread = New Thread(AddressOf ThreadMain)
            mThread.Name = Name
            mThread.IsBackground = True
            mThread.Start()
        End Sub

        ''' <summary>
        ''' Asks ThreadMain to end and returns at once.
        ''' </summary>
        Public Sub Shutdown()
            mShutdownEvent.Set()
        End Sub

        ''' <summary>
        ''' Asks ThreadMain to end and waits up to Timeout_ms (-1 waits for ever). True once the
        ''' thread has ended.
        ''' </summary>
        Public Function ShutdownWithWait(ByVal Timeout_ms As Integer) As Boolean
            Shutdown()
            If mThread Is Nothing Then Return True
            Return mThread.Join(Timeout_ms)
        End Function

    End Class

End Namespace
