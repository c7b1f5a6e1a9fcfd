Imports System.Net.Sockets

Namespace RenleTro.Communications

    ''' <summary>
    ''' A reader reached over TCP, such as one behind a serial-to-Ethernet bridge. The baud rate
    ''' belongs to the far side, so SetBaudRate does nothing here.
    ''' </summary>
    Public Class EthernetConnection
        Inherits ByteStreamIO

        ''' <summary>
        ''' Host and port are kept as given and used on each Connect; nothing is resolved or checked
        ''' until then.
        ''' </summary>
        Private ReadOnly mHost As String
        Private ReadOnly mPort As Integer
        Private mClient As TcpClient

        Public Sub New(ByVal IPAddress As String, ByVal Port As Integer)
            mHost = IPAddress
            mPort = Port
        End Sub

        ''' <summary>
        ''' TcpClient.Connected reports the state as of the last socket operation, so a peer that
        ''' has gone away can still read as connected until a read or write fails.
        ''' </summary>
        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Return mClient IsNot Nothing AndAlso mClient.Connected
            End Get
        End Property

        Public Overrides ReadOnly Property BaudRate As Integer
            Get
                Return 115200
            End Get
        End Property

        ''' <summary>
        ''' A connect failure is logged as a warning instead of thrown, and the read thread starts
        ''' only after the connect succeeded; the result is read back from IsConnected.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            Try
                mClient = New TcpClient()
                ' NoDelay sends small command frames at once instead of holding them back to batch
                ' with later writes.
                mClient.NoDelay = True
                mClient.Connect(mHost, mPort)
                StartReading(mClient.GetStream())
            Catch ex As Exception
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "Could not connect to {0}:{1}: {2}", mHost, mPort, ex.Message)
            End Try
            Return IsConnected
        End Function

        ''' <summary>
        ''' After this IsConnected is False, so the read loop in ByteStreamIO stops at its next
        ''' check.
        ''' </summary>
        Public Overrides Sub Disconnect()
            If mClient IsNot Nothing Then mClient.Close()
            mClient = Nothing
        End Sub

        ''' <summary>
        ''' Exceptions from the network write are not caught here and reach the caller.
        ''' </summary>
        Public Overrides Function Send(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
            If Not IsConnected Then Return False
            mClient.GetStream().Write(Data, 0, Length)
            Return True
        End Function

        Public Overrides Sub SetBaudRate(ByVal BaudRate As Integer)
        End Sub

    End Class

End Namespace
