' Holds the serial settings and the reader state that the other parts of the class share, and
' exposes them as properties. The reader information, serial number and region list are filled in
' by InitializeConnection. Before that, the version properties return empty strings, the transmit
' power limits return fixed defaults, and the region checks return False.
Namespace RenleTro.RFID.ThingMagic

Partial Public Class MercuryComm
#Region " Private and Internal Variables "

    Protected mProtocol As New MercuryProtocol
    Protected mPortName As String       'i.e. "COM2"
    Protected mBaudRate As Integer      'i.e. 115200 only used for Snapper builds
    Protected mParity As System.IO.Ports.Parity                      'None
    Protected mStopBits As System.IO.Ports.StopBits                  '1
    Protected mDataBits As Integer      '8
    Protected mHandShake As System.IO.Ports.Handshake                'None
    ''' <summary>
    ''' Set by GetCurrentProgram during InitializeConnection.
    ''' </summary>
    Protected mCurrentRunningProgram As ProgramCodes = 0
    Protected mAddress As Byte          '0 combined with 0=Broadcast address only in MercuryMsg
    ''' <summary>
    ''' Overwritten by each TxCmd failure and each RxRsp result: true when a frame arrives and false
    ''' on a failed send or no response.
    ''' </summary>
    Protected mConnectionStatus As Boolean = False
    Protected mReaderInformation As ReaderInformation
    Protected mReaderSerialNumber As String
    Protected mAvailableRegions As List(Of RegionCodes)

    ''' <summary>
    ''' Set to None before each wait, then to Timeout when no frame arrives, otherwise to the status
    ''' carried by the response.
    ''' </summary>
    Protected mLastStatus As StatusCode
    Protected mLastErrorCode As Byte

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Reader's unique serial number
    ''' </summary>
    ''' <remarks>
    ''' Returns Nothing if the serial number has not been read.
    ''' </remarks>
    Public ReadOnly Property ReaderSerialNumber() As String
        Get
            Return mReaderSerialNumber
        End Get
    End Property

    Public ReadOnly Property ReaderInfo() As ReaderInformation
        Get
            Return mReaderInformation
        End Get
    End Property

    Public ReadOnly Property BootLoaderVersion() As String
        Get
            If mReaderInformation Is Nothing Then Return ""
            Return mReaderInformation.BootloaderVersion
        End Get
    End Property
    Public ReadOnly Property HardwareVersion() As String
        Get
            If mReaderInformation Is Nothing Then Return ""
            Return mReaderInformation.HardwareVersion.ToString("X")
        End Get
    End Property
    Public ReadOnly Property ApplicationFWDate() As String
        Get
            If mReaderInformation Is Nothing Then Return ""
            Return mReaderInformation.ApplicationFWDate.ToString("yyyyMMdd")
        End Get
    End Property
    Public ReadOnly Property ApplicationFWVersion() As String
        Get
            If mReaderInformation Is Nothing Then Return ""
            Return mReaderInformation.ApplicationFWVersionString
        End Get
    End Property
    Public ReadOnly Property SupportedProtocols() As String
        Get
            If mReaderInformation Is Nothing Then Return ""
            Return mReaderInformation.SupportedProtocols.ToString("X")
        End Get
    End Property

    ''' <summary>
    ''' Chosen by the reported hardware version, for example &amp;H1220 gives 3.0 here and 31.0 from
    ''' MaxTxPower_dBm. Before the reader information is read the value is 5.0; an unlisted hardware
    ''' version gives -99.0.
    ''' </summary>
    Public ReadOnly Property MinTxPower_dBm() As Double
        Get
            If mReaderInformation Is Nothing Then Return 5.0
            Select Case mReaderInformation.HardwareVersion
                Case &H1120, &H1121, &H1122, &H1123
                    Return 5.0
                Case &H1220, &H1221
                    Return 3.0
                Case &H1320, &H1321
                    Return 5.0
                Case &H1420
                    Return 5.0
                Case Else
                    Return -99.0
            End Select
        End Get
    End Property

    Public ReadOnly Property MaxTxPower_dBm() As Double
        Get
            ' Before the reader information is read the value is 30.0; an unlisted hardware
            ' version gives -99.0.
            If mReaderInformation Is Nothing Then Return 30.0
            Select Case mReaderInformation.HardwareVersion
                Case &H1120, &H1121, &H1122, &H1123
                    Return 33.0
                Case &H1220, &H1221
                    Return 31.0
                Case &H1320, &H1321
                    Return 37.0
                Case &H1420
                    Return 30.0
                Case Else
                    Return -99.0
            End Select
        End Get
    End Property

    Public Function IsValidOperatingRegion(ByVal OpReg As RegionCodes) As Boolean
        ' The guard tests mReaderInformation, not mAvailableRegions. GetAvailableRegions always
        ' creates the list, even when the reader reports no regions.
        If mReaderInformation Is Nothing Then Return False
        Return (mAvailableRegions.Contains(OpReg))
    End Function

    Public Function GetValidRegion(ByRef OpReg As RegionCodes) As Boolean
        If mReaderInformation Is Nothing Then Return False
        ' Replaces OpReg with the first available region when it is not supported. The method
        ' returns True whenever the reader information exists, whether or not OpReg was changed.
        If Me.IsValidOperatingRegion(OpReg) = False Then
            OpReg = mAvailableRegions(0)
        End If
        Return True
    End Function

    Public ReadOnly Property LastStatusCode() As UInt16
        Get
            ' Widens the status enum to its numeric value.
            Return mLastStatus
        End Get
    End Property
    Public ReadOnly Property LastStatusMessage() As String
        Get
            Return mLastStatus.ToString
        End Get
    End Property

#Region " Comm Access "

    Public Property PortName() As String
        Get
            Return mPortName
        End Get
        Set(ByVal Value As String)
            mPortName = Value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return mBaudRate
        End Get
        Set(ByVal Value As Integer)
            ' Changes only the stored rate used by the next Connect or restore step; it sends no
            ' command to the reader.
            mBaudRate = Value
        End Set
    End Property

    Public Property Parity() As System.IO.Ports.Parity
        Get
            Return mParity
        End Get
        Set(ByVal Value As System.IO.Ports.Parity)
            mParity = Value
        End Set
    End Property

    Public Property DataBits() As Integer
        Get
            Return mDataBits
        End Get
        Set(ByVal Value As Integer)
            mDataBits = Value
        End Set
    End Property

    Public Property StopBits() As System.IO.Ports.StopBits
        Get
            Return mStopBits
        End Get
        Set(ByVal Value As System.IO.Ports.StopBits)
            mStopBits = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' All three conditions must hold, so a transport that is open but whose last exchange
            ' failed reports not connected.
            Return (Not mProtocol Is Nothing AndAlso mProtocol.IsConnected AndAlso mConnectionStatus)
        End Get
    End Property

#End Region

End Class

End Namespace
