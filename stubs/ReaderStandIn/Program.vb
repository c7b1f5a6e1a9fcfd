' STAND-IN for the reader module, served over TCP: the module of ReaderModule.vb on 127.0.0.1, so
' that MercuryComm.ConnectEthernet reaches it.
'     mono ReaderStandIn.exe <port> <tag file>
Imports System.Net
Imports System.Net.Sockets

Namespace StandIn

    ''' <summary>
    ''' Serves one module to TCP clients on 127.0.0.1, one client at a time.
    ''' </summary>
    Public Class TcpHost
        Private ReadOnly mListener As TcpListener
        Public ReadOnly [Module] As ReaderModule

        ''' <summary>
        ''' Port 0 lets the system pick one; Port then tells which.
        ''' </summary>
        Public Sub New(ByVal [Module] As ReaderModule, ByVal Port As Integer)
            Me.Module = [Module]
            mListener = New TcpListener(IPAddress.Loopback, Port)
            mListener.Start()
            Dim Accepting As New Threading.Thread(AddressOf Serve)
            Accepting.IsBackground = True
            Accepting.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(mListener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub [Stop]()
            mListener.Stop()
        End Sub

        Private Sub Serve()
            Try
                Do
                    Using Client As TcpClient = mListener.AcceptTcpClient()
                        Dim Stream As NetworkStream = Client.GetStream()
                        Dim Buffer(4095) As Byte
                        Do
                            Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
                            If Count <= 0 Then Exit Do
                            Dim Answer() As Byte
                            SyncLock [Module]
                                Answer = [Module].Receive(Buffer.Take(Count).ToArray())
                            End SyncLock
                            Stream.Write(Answer, 0, Answer.Length)
                        Loop
                    End Using
                Loop
            Catch ex As Exception
                ' The listener was stopped.
            End Try
        End Sub
    End Class

    Module Program
        Function Main(ByVal Args() As String) As Integer
            If Args.Length <> 2 Then
                Console.Error.WriteLine("usage: ReaderStandIn.exe <port> <tag file>")
                Return 2
            End If
            Dim Host As New TcpHost(New ReaderModule(Args(1)), Integer.Parse(Args(0)))
            Console.WriteLine("Reader stand-in {0} on 127.0.0.1:{1} with tags from {2}",
                              Host.Module.File.Setting("serial", "SN000000"), Host.Port, Args(1))
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
            Return 0
        End Function
    End Module

End Namespace
