' STAND-IN for FTDI's D2XX USB driver, which can't be had here, nor can a USB device.
' The attached devices are listed in a settings file that the environment variable FTDI_DEVICES
' names, one device a line:
'     serial number | USB ID (hex) | description | chip id (hex) | tag file
' Each attached device is a stand-in reader module (ReaderStandIn), made the first time its serial
' number is opened and kept for the life of the process. Bytes written to a handle reach the
' module only when the handle's baud rate is the module's own; the module's answers are read back.
Imports System.Threading

Namespace FTD2XX

    Public Enum Status
        Ok = 0
        InvalidHandle = 1
        DeviceNotFound = 2
        DeviceNotOpened = 3
        IOError = 4
        OtherError = 18
    End Enum

    ''' <summary>
    ''' What the driver reports of one attached device.
    ''' </summary>
    Public Class DeviceNode
        Public Flags As UInteger
        Public Type As UInteger
        Public ID As UInteger
        Public LocId As UInteger
        Public SerialNumber As String
        Public Description As String
        Public ChipID As UInteger
        Public TagFile As String
    End Class

    ''' <summary>
    ''' The device at the far end of the USB cable.
    ''' </summary>
    Public Interface IDevice
        ''' <summary>
        ''' The rate of the device's own serial line.
        ''' </summary>
        ReadOnly Property BaudRate As Integer

        ''' <summary>
        ''' Takes bytes from the host and gives back what the device answers.
        ''' </summary>
        Function Receive(ByVal Data() As Byte) As Byte()
    End Interface

    Public NotInheritable Class D2XX
        Public Const SettingsVariable As String = "FTDI_DEVICES"
        Public Const DeviceTypeName As String = "StandIn.ReaderModule, ReaderStandIn"

        Private Class OpenDevice
            Public Node As DeviceNode
            Public Device As IDevice
            Public BaudRate As Integer = 9600
            Public ReadOnly Rx As New Queue(Of Byte)
        End Class

        Private Shared mNodes As List(Of DeviceNode)
        Private Shared ReadOnly mDevices As New Dictionary(Of String, IDevice)
        Private Shared ReadOnly mHandles As New Dictionary(Of Integer, OpenDevice)
        Private Shared mNextHandle As Integer = 1
        Private Shared ReadOnly mLock As New Object

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Reads the settings file again.
        ''' </summary>
        Private Shared Sub LoadNodes()
            Dim Nodes As New List(Of DeviceNode)
            Dim Path As String = Environment.GetEnvironmentVariable(SettingsVariable)
            If Not String.IsNullOrEmpty(Path) AndAlso IO.File.Exists(Path) Then
                Dim Folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(Path))
                Dim Location As UInteger = 0
                For Each Line As String In IO.File.ReadAllLines(Path)
                    Dim Fields() As String = Line.Split("|"c).Select(Function(f) f.Trim()).ToArray()
                    If Line.TrimStart().StartsWith("#") OrElse Fields.Length < 5 Then Continue For
                    Location += 1UI
                    Nodes.Add(New DeviceNode With {
                        .SerialNumber = Fields(0),
                        .ID = Convert.ToUInt32(Fields(1), 16),
                        .Description = Fields(2),
                        .ChipID = Convert.ToUInt32(Fields(3), 16),
                        .TagFile = IO.Path.Combine(Folder, Fields(4)),
                        .LocId = Location,
                        .Type = 5UI})
                Next
            End If
            mNodes = Nodes
        End Sub

        Private Shared Function Nodes() As List(Of DeviceNode)
            If mNodes Is Nothing Then LoadNodes()
            Return mNodes
        End Function

        Public Shared Function CreateDeviceInfoList(ByRef Count As UInteger) As Status
            SyncLock mLock
                Count = CUInt(Nodes().Count)
            End SyncLock
            Return Status.Ok
        End Function

        Public Shared Function GetDeviceInfoList(ByRef List As DeviceNode()) As Status
            SyncLock mLock
                List = Nodes().ToArray()
            End SyncLock
            Return Status.Ok
        End Function

        Public Shared Function Rescan() As Status
            SyncLock mLock
                LoadNodes()
            End SyncLock
            Return Status.Ok
        End Function

        Public Shared Function Reload(ByVal VendorID As UShort, ByVal ProductID As UShort) As Status
            Return Rescan()
        End Function

        Public Shared Function OpenBySerialNumber(ByVal SerialNumber As String, ByRef Handle As Integer) As Status
            SyncLock mLock
                Dim Node As DeviceNode = Nodes().FirstOrDefault(Function(n) n.SerialNumber = SerialNumber)
                If Node Is Nothing Then Return Status.DeviceNotFound
                Dim Device As IDevice = Nothing
                If Not mDevices.TryGetValue(SerialNumber, Device) Then
                    Try
                        Device = CType(Activator.CreateInstance(Type.GetType(DeviceTypeName, True), Node.TagFile), IDevice)
                    Catch ex As Exception
                        Console.Error.WriteLine("D2XX stand-in: cannot attach {0}: {1}", SerialNumber, ex.GetBaseException().Message)
                        Return Status.DeviceNotOpened
                    End Try
                    mDevices(SerialNumber) = Device
                End If
                Handle = mNextHandle
                mNextHandle += 1
                mHandles(Handle) = New OpenDevice With {.Node = Node, .Device = Device}
            End SyncLock
            Return Status.Ok
        End Function

        Private Shared Function Find(ByVal Handle As Integer) As OpenDevice
            SyncLock mLock
                Dim Open As OpenDevice = Nothing
                mHandles.TryGetValue(Handle, Open)
                Return Open
            End SyncLock
        End Function

        Public Shared Function Close(ByVal Handle As Integer) As Status
            Dim Open As OpenDevice = Find(Handle)
            If Open Is Nothing Then Return Status.InvalidHandle
            SyncLock mLock
                mHandles.Remove(Handle)
            End SyncLock
            SyncLock Open.Rx
                Monitor.PulseAll(Open.Rx)
            End SyncLock
            Return Status.Ok
        End Function

        Public Shared Function SetBaudRate(ByVal Handle As Integer, ByVal BaudRate As Integer) As Status
            Dim Open As OpenDevice = Find(Handle)
            If Open Is Nothing Then Return Status.InvalidHandle
            Open.BaudRate = BaudRate
            Return Status.Ok
        End Function

        ''' <summary>
        ''' Only 8 data bits, no parity and one stop bit reach a reader module.
        ''' </summary>
        Public Shared Function SetDataCharacteristics(ByVal Handle As Integer, ByVal DataBits As Byte, ByVal StopBits As Byte, ByVal Parity As Byte) As Status
            If Find(Handle) Is Nothing Then Return Status.InvalidHandle
            Return If(DataBits = 8 AndAlso StopBits = 0 AndAlso Parity = 0, Status.Ok, Status.IOError)
        End Function

        Public Shared Function GetChipID(ByVal Handle As Integer, ByRef ChipID As UInteger) As Status
            Dim Open As OpenDevice = Find(Handle)
            If Open Is Nothing Then Return Status.InvalidHandle
            ChipID = Open.Node.ChipID
            Return Status.Ok
        End Function

        Public Shared Function Write(ByVal Handle As Integer, ByVal Buffer() As Byte, ByVal Count As Integer, ByRef Written As Integer) As Status
            Dim Open As OpenDevice = Find(Handle)
            Written = 0
            If Open Is Nothing Then Return Status.InvalidHandle
            Written = Count
            ' At another rate than the device's own the bytes arrive as noise and are lost.
            If Open.BaudRate <> Open.Device.BaudRate Then Return Status.Ok
            Dim Answer() As Byte
            SyncLock Open.Device
                Answer = Open.Device.Receive(Buffer.Take(Count).ToArray())
            End SyncLock
            SyncLock Open.Rx
                For Each b As Byte In Answer
                    Open.Rx.Enqueue(b)
                Next
                Monitor.PulseAll(Open.Rx)
            End SyncLock
            Return Status.Ok
        End Function

        ''' <summary>
        ''' Waits up to Timeout_ms for bytes; Got is 0 when none came.
        ''' </summary>
        Public Shared Function Read(ByVal Handle As Integer, ByVal Buffer() As Byte, ByVal Count As Integer, ByRef Got As Integer, ByVal Timeout_ms As Integer) As Status
            Dim Open As OpenDevice = Find(Handle)
            Got = 0
            If Open Is Nothing Then Return Status.InvalidHandle
            SyncLock Open.Rx
                If Open.Rx.Count = 0 Then Monitor.Wait(Open.Rx, Timeout_ms)
                While Got < Count AndAlso Open.Rx.Count > 0
                    Buffer(Got) = Open.Rx.Dequeue()
                    Got += 1
                End While
            End SyncLock
            Return If(Find(Handle) Is Nothing, Status.InvalidHandle, Status.Ok)
        End Function

    End Class

End Namespace
