Imports System.IO.Ports

Namespace RenleTro.Communications

    ''' <summary>
    ''' A reader on a serial port. Mono raises no SerialPort.DataReceived, so a thread reads the
    ''' port's BaseStream.
    ''' </summary>
    Public Class SerialConnection
        Inherits ByteStreamIO

        ''' <summary>
        ''' Built with the given settings in the constructor but opened only by Connect.
        ''' </summary>
        Private ReadOnly mPort As SerialPort

        Public Sub New(ByVal ComPort As String, ByVal BaudRate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer, ByVal StopBits As StopBits, ByVal Handshake As Handshake)
            mPort = New SerialPort(ComPort, BaudRate, Parity, DataBits, StopBits)
            mPort.Handshake = Handshake
        End Sub

        ''' <summary>
        ''' Follows the port's own open state, so a Disconnect or a failed open shows here directly.
        ''' </summary>
        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Return mPort.IsOpen
            End Get
        End Property

        ''' <summary>
        ''' Reads the port's current rate, so it reflects SetBaudRate.
        ''' </summary>
        Public Overrides ReadOnly Property BaudRate As Integer
            Get
                Return mPort.BaudRate
            End Get
        End Property

        ''' <summary>
        ''' An open failure is logged as a warning, not thrown, and reading starts only on an open
        ''' port.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            Try
                mPort.Open()
                StartReading(mPort.BaseStream)
            Catch ex As Exception
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "Could not open {0}: {1}", mPort.PortName, ex.Message)
            End Try
            Return IsConnected
        End Function

        ''' <summary>
        ''' Any exception from Close is caught and dropped, so Disconnect, and Dispose which calls
        ''' it, return normally.
        ''' </summary>
        Public Overrides Sub Disconnect()
            Try
                If mPort.IsOpen Then mPort.Close()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Exceptions from the port write reach the caller.
        ''' </summary>
        Public Overrides Function Send(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
            If Not IsConnected Then Return False
            mPort.Write(Data, 0, Length)
            Return True
        End Function

        ''' <summary>
        ''' Set whether or not the port is open; on an open port the new rate applies to the live
        ''' line.
        ''' </summary>
        Public Overrides Sub SetBaudRate(ByVal BaudRate As Integer)
            mPort.BaudRate = BaudRate
        End Sub

    End Class

End Namespace
