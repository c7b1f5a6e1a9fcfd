Imports D2XX = FTD2XX.D2XX

Namespace RenleTro.FTDI

    ''' <summary>
    ''' Types of FTDI's USB serial chips as the reader library uses them.
    ''' </summary>
    Public Class FTDI

        ''' <summary>
        ''' The driver's answer to a call; the numbers are the driver's own.
        ''' </summary>
        Public Enum StatusCode
            ''' <summary>
            ''' Succeeded converts the driver's status to this enum by its number, so a status not
            ''' listed here keeps its number without a name.
            ''' </summary>
            OK = 0
            INVALID_HANDLE = 1
            DEVICE_NOT_FOUND = 2
            DEVICE_NOT_OPENED = 3
            IO_ERROR = 4
            GEN_UNKNOWN_ERROR = 18
        End Enum

        ''' <summary>
        ''' These three enums are passed straight to SetDataCharacteristics by
        ''' FTDIUSBConnection.Connect, each with its single defined member.
        ''' </summary>
        Public Enum Data_Bits As Byte
            BITS_8 = 8
        End Enum

        Public Enum Parity As Byte
            NONE = 0
        End Enum

        Public Enum Stop_Bits As Byte
            STOP_BITS_1 = 0
        End Enum

        ''' <summary>
        ''' One attached device. ID holds the USB vendor ID in its high word and the product ID in
        ''' its low word.
        ''' </summary>
        Public Class DeviceInfo
            ''' <summary>
            ''' Each field is copied unchanged from the driver's device node by GetDeviceList.
            ''' </summary>
            Public Flags As UInteger
            Public Type As UInteger
            Public ID As UInteger
            Public LocId As UInteger
            Public SerialNumber As String
            Public Description As String
        End Class

    End Class

    ''' <summary>
    ''' The attached FTDI devices. Each call gives its driver status in Status and True when that is
    ''' OK.
    ''' </summary>
    Public NotInheritable Class FTDIUSBPort
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Status is set on every call, also on failure, so callers can log the driver's reason.
        ''' </summary>
        Private Shared Function Succeeded(ByVal Result As FTD2XX.Status, ByRef Status As FTDI.StatusCode) As Boolean
            Status = CType(Result, FTDI.StatusCode)
            Return Status = FTDI.StatusCode.OK
        End Function

        ''' <summary>
        ''' Count is written by the driver call; Status and the result tell whether it can be used.
        ''' </summary>
        Public Shared Function GetNumberAttachedDevices(ByRef Count As UInteger, ByRef Status As FTDI.StatusCode) As Boolean
            Return Succeeded(D2XX.CreateDeviceInfoList(Count), Status)
        End Function

        Public Shared Function GetDeviceList(ByRef Devices As List(Of FTDI.DeviceInfo), ByRef Status As FTDI.StatusCode) As Boolean
            Dim Nodes() As FTD2XX.DeviceNode = Nothing
            ' Devices is a new empty list before the driver is asked, so a failure leaves an empty
            ' list rather than Nothing.
            Devices = New List(Of FTDI.DeviceInfo)
            If Not Succeeded(D2XX.GetDeviceInfoList(Nodes), Status) Then Return False
            For Each Node As FTD2XX.DeviceNode In Nodes
                Devices.Add(New FTDI.DeviceInfo With {.Flags = Node.Flags, .Type = Node.Type, .ID = Node.ID,
                                                     .LocId = Node.LocId, .SerialNumber = Node.SerialNumber,
                                                     .Description = Node.Description})
            Next
            Return True
        End Function

        ''' <summary>
        ''' The first attached device with this ID; Info is Nothing when there is none.
        ''' </summary>
        Public Shared Function FindByID(ByVal ID As UInteger, ByRef Info As FTDI.DeviceInfo) As Boolean
            Dim Devices As List(Of FTDI.DeviceInfo) = Nothing
            Dim Status As FTDI.StatusCode
            Info = Nothing
            ' GetDeviceList's status is dropped, so a driver failure and no matching device both
            ' give False with Info as Nothing; with duplicate IDs the first in driver order wins.
            If GetDeviceList(Devices, Status) Then Info = Devices.FirstOrDefault(Function(d) d.ID = ID)
            Return Info IsNot Nothing
        End Function

        ''' <summary>
        ''' Asks the driver to look for attached devices again.
        ''' </summary>
        Public Shared Function Rescan(ByRef Status As FTDI.StatusCode) As Boolean
            Return Succeeded(D2XX.Rescan(), Status)
        End Function

        ''' <summary>
        ''' Asks the driver to reload itself for the devices with this ID.
        ''' </summary>
        Public Shared Function Reload(ByVal ID As UInteger, ByRef Status As FTDI.StatusCode) As Boolean
            ' ID is split into its high word and low word, so &H12345678 becomes &H1234 and
            ' &H5678.
            Return Succeeded(D2XX.Reload(CUShort(ID >> 16), CUShort(ID And &HFFFFUI)), Status)
        End Function
    End Class

    ''' <summary>
    ''' An open FTDI device as a stream of bytes. Read waits for bytes and gives 0 only once the
    ''' device is closed.
    ''' </summary>
    Public Class FTDIStream
        Inherits IO.Stream

        Private ReadOnly mHandle As Integer

        Public Sub New(ByVal Handle As Integer)
            mHandle = Handle
        End Sub

        Public Function GetChipID(ByRef ChipID As UInt32) As Boolean
            Return D2XX.GetChipID(mHandle, ChipID) = FTD2XX.Status.Ok
        End Function

        Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            ' A scratch array of count bytes takes each driver read before the bytes are copied to
            ' buffer at offset.
            Dim Chunk(count - 1) As Byte
            Dim Got As Integer
            ' The driver read repeats while it gives no bytes, so Read blocks while the device is
            ' quiet; any non-Ok status returns 0, which the read loop in ByteStreamIO takes as the
            ' end of the stream.
            Do
                If D2XX.Read(mHandle, Chunk, count, Got, 200) <> FTD2XX.Status.Ok Then Return 0
            Loop While Got = 0
            Array.Copy(Chunk, 0, buffer, offset, Got)
            Return Got
        End Function

        Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            Dim Written As Integer
            ' The slice from offset for count bytes is copied into a new array for the driver; a
            ' non-Ok status becomes an IOException for the caller of Write or Send.
            If D2XX.Write(mHandle, buffer.Skip(offset).Take(count).ToArray(), count, Written) <> FTD2XX.Status.Ok Then
                Throw New IO.IOException("FTDI write failed.")
            End If
        End Sub

        ''' <summary>
        ''' The driver handle is closed before the base Stream close runs.
        ''' </summary>
        Public Overrides Sub Close()
            D2XX.Close(mHandle)
            MyBase.Close()
        End Sub

        ''' <summary>
        ''' Readable and writable but not seekable, so Length, Position, Seek and SetLength all
        ''' throw NotSupportedException.
        ''' </summary>
        Public Overrides ReadOnly Property CanRead As Boolean = True
        Public Overrides ReadOnly Property CanSeek As Boolean = False
        Public Overrides ReadOnly Property CanWrite As Boolean = True

        Public Overrides ReadOnly Property Length As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set(ByVal value As Long)
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' Writes go to the driver as Write is called, so nothing is held here to flush.
        ''' </summary>
        Public Overrides Sub Flush()
        End Sub

        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub
    End Class

    ''' <summary>
    ''' A reader on an FTDI USB serial chip, opened by the chip's serial number.
    ''' </summary>
    Public Class FTDIUSBConnection
        Inherits Communications.ByteStreamIO

        Private ReadOnly mSerialNumber As String
        ''' <summary>
        ''' Not ReadOnly, since SetBaudRate replaces it; Connect applies the stored value each time
        ''' the device is opened.
        ''' </summary>
        Private mBaudRate As Integer
        Private ReadOnly mDataBits As FTDI.Data_Bits
        Private ReadOnly mParity As FTDI.Parity
        Private ReadOnly mStopBits As FTDI.Stop_Bits
        Private mHandle As Integer
        Private mStream As FTDIStream

        Public Sub New(ByVal SerialNumber As String, ByVal BaudRate As Integer, ByVal DataBits As FTDI.Data_Bits, ByVal Parity As FTDI.Parity, ByVal StopBits As FTDI.Stop_Bits)
            mSerialNumber = SerialNumber
            mBaudRate = BaudRate
            mDataBits = DataBits
            mParity = Parity
            mStopBits = StopBits
        End Sub

        ''' <summary>
        ''' Nothing until Connect succeeds.
        ''' </summary>
        Public ReadOnly Property FTDIStream As FTDIStream
            Get
                Return mStream
            End Get
        End Property

        ''' <summary>
        ''' Connected means the stream exists, which Connect sets only after every setup step
        ''' succeeded and Disconnect clears.
        ''' </summary>
        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Return mStream IsNot Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property BaudRate As Integer
            Get
                Return mBaudRate
            End Get
        End Property

        Public Overrides Function Connect() As Boolean
            ' A second Connect while open does nothing and reports success.
            If IsConnected Then Return True
            Dim Status As FTD2XX.Status = D2XX.OpenBySerialNumber(mSerialNumber, mHandle)
            ' Each setup step runs only if the one before gave Ok, so Status ends as the first
            ' failure.
            If Status = FTD2XX.Status.Ok Then Status = D2XX.SetBaudRate(mHandle, mBaudRate)
            If Status = FTD2XX.Status.Ok Then Status = D2XX.SetDataCharacteristics(mHandle, mDataBits, mStopBits, mParity)
            If Status <> FTD2XX.Status.Ok Then
                ' On any failure the handle is closed and the failing status logged; the stream is
                ' not created, so IsConnected stays False.
                D2XX.Close(mHandle)
                Logger.AppLogger.LogMsg(Logger.LogLevel.Warning, "Could not open FTDI device {0}: {1}", mSerialNumber, Status)
                Return False
            End If
            ' The stream is set before reading starts, so IsConnected is already True when the
            ' read loop first checks it.
            mStream = New FTDIStream(mHandle)
            StartReading(mStream)
            Return True
        End Function

        Public Overrides Sub Disconnect()
            If mStream Is Nothing Then Return
            ' mStream is cleared before the close, so IsConnected is False first and the read loop
            ' stops at its next check; a concurrent Send then sees Nothing.
            Dim Stream As FTDIStream = mStream
            mStream = Nothing
            Stream.Close()
        End Sub

        Public Overrides Function Send(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
            ' Taking a local copy means a Disconnect on another thread cannot clear the stream
            ' between the check and the write.
            Dim Stream As FTDIStream = mStream
            If Stream Is Nothing Then Return False
            Stream.Write(Data, 0, Length)
            Return True
        End Function

        Public Overrides Sub SetBaudRate(ByVal BaudRate As Integer)
            ' The rate is stored even when closed, so the next Connect uses it; on an open device
            ' it is also passed to the driver for the handle.
            mBaudRate = BaudRate
            If IsConnected Then D2XX.SetBaudRate(mHandle, BaudRate)
        End Sub
    End Class

End Namespace
