' Opens a link to the reader over a byte stream, Ethernet or a serial port, runs a start-up
' exchange, and supplies the send and receive calls that every command method goes through. Each
' Connect variant stores its settings, asks mProtocol to open the transport, then calls
' InitializeConnection. Every command goes through TxCmdRxRsp, which calls TxCmd and then RxRsp.
' Those two update mConnectionStatus and mLastStatus, which IsConnected and LastStatusCode read.
Namespace RenleTro.RFID.ThingMagic

Partial Public Class MercuryComm

    ''' <summary>
    ''' Defaults are 115200 baud, 8 data bits, no parity, one stop bit and no handshake. The
    ''' parameterless Connect uses them unless Config or the properties change them first.
    ''' </summary>
    Public Sub New()
        mBaudRate = 115200
        mParity = System.IO.Ports.Parity.None
        mDataBits = 8
        mStopBits = System.IO.Ports.StopBits.One
        mHandShake = System.IO.Ports.Handshake.None
    End Sub

    ''' <summary>
    ''' Only stores the values; they take effect on the next serial Connect.
    ''' </summary>
    Public Sub Config(ByVal BaudRate As Integer, _
                      ByVal Parity As System.IO.Ports.Parity, _
                      ByVal DataBits As Integer, _
                      ByVal StopBits As System.IO.Ports.StopBits, _
                      ByVal HandShaking As System.IO.Ports.Handshake)
        mBaudRate = BaudRate
        mParity = Parity
        mDataBits = DataBits
        mStopBits = StopBits
        mHandShake = HandShaking
    End Sub

    ''' <summary>
    ''' Waits 100 ms, then uses GetCurrentProgram as a probe, and disconnects if it fails.
    ''' mConnectionStatus can be overwritten by every later TxCmd or RxRsp, so the value returned
    ''' tracks the last exchange, not just the probe. Results of the later calls are not checked.
    ''' </summary>
    Private Function InitializeConnection() As Boolean
        If mProtocol.IsConnected Then
            System.Threading.Thread.Sleep(100)
            mConnectionStatus = GetCurrentProgram(mCurrentRunningProgram)
            If mConnectionStatus Then
                Dim RestoreBaudRate As Boolean = False
                ' Example: with the application running at 115200, the link drops to 9600, the
                ' bootloader starts, the info is read, the firmware boots, and the link returns to
                ' 115200. At 9600 or below no baud change is made.
                If mCurrentRunningProgram = ProgramCodes.Application Then
                    If mBaudRate > 9600 Then
                        RestoreBaudRate = True
                        SetBaudRate(9600)
                    End If
                    StartBootloader()
                End If
                ' Reader information is read at this point, after the switch to the bootloader
                ' when the application was running, and before BootFirmware.
                GetBootLoaderVersion()
                BootFirmware()
                If RestoreBaudRate Then
                    SetBaudRate(mBaudRate)
                End If
                GetAvailableRegions(mAvailableRegions)
                GetSerialNumber(mReaderSerialNumber)
            Else
                mProtocol.Disconnect()
            End If
        Else
            mConnectionStatus = False
        End If
        Return mConnectionStatus
    End Function

    Public Sub Connect(ByVal ByteStreamObject As Communications.ByteStreamIO)
        ' Takes the baud rate from the stream object so the later restore step uses the rate the
        ' stream was opened at.
        mBaudRate = ByteStreamObject.BaudRate
        mProtocol.Connect(ByteStreamObject)
        InitializeConnection()
    End Sub

    Public Sub ConnectEthernet(ByVal IPAddress As String, ByVal Port As Integer)
        ' mBaudRate is not changed here, so any restore step in InitializeConnection uses the
        ' stored value.
        mProtocol.ConnectEthernet(IPAddress, Port)
        InitializeConnection()
    End Sub

    Public Sub Connect()
        ' IsConnected needs both an open transport and a true mConnectionStatus.
        If IsConnected Then
            Throw New InvalidOperationException("Reader is already connected.")
        End If
        mProtocol.ConnectSerial(mPortName, mBaudRate, mParity, mDataBits, mStopBits, mHandShake)
        InitializeConnection()
    End Sub

    Public Sub Connect(ByVal PortName As String)
        mPortName = PortName
        Connect()
    End Sub

    Public Sub Connect(ByVal PortName As String, ByVal BaudRate As Integer)
        mPortName = PortName
        mBaudRate = BaudRate
        Connect()
    End Sub

    Public Sub Connect(ByVal PortName As String, _
                       ByVal BaudRate As Integer, _
                       ByVal Parity As System.IO.Ports.Parity, _
                       ByVal DataBits As Integer, _
                       ByVal StopBits As System.IO.Ports.StopBits, _
                       ByVal HandShaking As System.IO.Ports.Handshake)
        Config(BaudRate, Parity, DataBits, StopBits, HandShaking)
        Connect(PortName)
    End Sub

    Public Sub Disconnect()
        ' Exceptions from disconnecting or disposing the protocol are caught and dropped.
        Try
            mProtocol.Disconnect()
            mProtocol.Dispose()
        Catch ex As Exception
        End Try
    End Sub

#Region " Frame Transfer "

    ''' <summary>
    ''' The not-connected check sits outside the Try, so its InvalidOperationException reaches the
    ''' caller. Other exceptions are logged and give False. True means only that a frame arrived;
    ''' callers must still check Rsp.Status. The default wait is 2500 ms.
    ''' </summary>
    Protected Function TxCmdRxRsp(ByVal Cmd As MercuryCmdFrame, _
                                  ByRef Rsp As MercuryRspFrame, _
                                  Optional ByVal RspTimeOut_ms As Integer = DefaultResponseTimeout_ms) As Boolean
        If Not mProtocol.IsConnected Then
            Throw New InvalidOperationException("Reader is not connected.")
        End If
        Dim StatusOk As Boolean = False
        Try
            If TxCmd(Cmd) Then
                StatusOk = RxRsp(Rsp, RspTimeOut_ms)
            End If
        Catch ex As Exception
            Logger.AppLogger.LogMsg(Logger.LogLevel.Error, "MercuryComm communication error: {0}", ex.Message)
        End Try
        Return StatusOk
    End Function

    Protected Function TxCmd(ByVal Cmd As MercuryCmdFrame) As Boolean
        If Not mProtocol.IsConnected Then
            Throw New InvalidOperationException("Reader is not connected.")
        End If
        Dim StatusOk As Boolean = False
        Try
            DebugPrintPayload("Tx", Cmd)
            If mProtocol.TxCommand(Cmd) Then
                StatusOk = True
            Else
                ' A failed send marks the connection as down, which makes IsConnected false.
                mConnectionStatus = False
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "MercuryComm failed to send command: {0}", Cmd.ToString())
            End If
        Catch ex As Exception
            Logger.AppLogger.LogMsg(Logger.LogLevel.Error, "MercuryComm send error: {0}", ex.Message)
        End Try
        Return StatusOk
    End Function

    Protected Function RxRsp(ByRef Rsp As MercuryRspFrame, ByVal TimeOut_ms As Integer) As Boolean
        If Not mProtocol.IsConnected Then
            Throw New InvalidOperationException("Reader is not connected.")
        End If
        Dim StatusOk As Boolean = False
        ' Clears mLastStatus and Rsp before waiting so that a failed read never leaves an earlier
        ' frame or status behind.
        mLastStatus = StatusCode.None
        Rsp = Nothing
        Try
            Rsp = MercuryRspFrame.TryCreate(mProtocol.RxResponse(TimeOut_ms))
            If Rsp IsNot Nothing Then
                mConnectionStatus = True
                DebugPrintPayload("Rx", Rsp)
                StatusOk = True
                mLastStatus = CType(Rsp.Status, StatusCode)
            Else
                mConnectionStatus = False
                mLastStatus = StatusCode.Timeout
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "MercuryComm received no response.")
            End If
        Catch ex As Exception
            Logger.AppLogger.LogMsg(Logger.LogLevel.Error, "MercuryComm communication error: {0}", ex.Message)
        End Try
        Return StatusOk
    End Function

    Protected Shared Sub DebugPrintPayload(ByVal Label As String, ByVal Frame As MercuryFrame)
    End Sub

#End Region

End Class

End Namespace
