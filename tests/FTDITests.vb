Imports RenleTro.FTDI
Imports RenleTro.RFID.ThingMagic
Imports Xunit

''' <summary>
''' Readers on FTDI USB chips, through the driver stand-in. The driver's device list is one for the
''' process, so these tests don't run beside each other.
''' </summary>
<Collection("FTDI driver")>
Public Class FTDITests

    <Fact>
    Public Sub TheReaderIsListedFoundByItsIdAndConnectedAtItsOwnRate()
        Using Attached As New AttachedReaders(True, 115200, StandInReader.SerializedA)
            Dim Devices As List(Of FTDI.DeviceInfo) = Nothing, Status As FTDI.StatusCode, Count As UInteger
            Assert.True(FTDIUSBPort.GetNumberAttachedDevices(Count, Status))
            Assert.Equal(2UI, Count)
            Assert.True(FTDIUSBPort.GetDeviceList(Devices, Status))
            Assert.Equal({Attached.OtherSerial, Attached.ReaderSerial}, Devices.Select(Function(d) d.SerialNumber).ToArray())
            Dim Info As FTDI.DeviceInfo = Nothing
            Assert.True(FTDIUSBPort.FindByID(&H403A629UI, Info))
            Assert.Equal(Attached.ReaderSerial, Info.SerialNumber)

            ' The module runs at 115200: at 9600 nothing answers.
            Dim Reader As New MercuryComm
            Reader.Connect(New FTDIUSBConnection(Attached.ReaderSerial, 9600, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1))
            Assert.False(Reader.IsConnected)
            Dim Link As New FTDIUSBConnection(Attached.ReaderSerial, 115200, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1)
            Reader.Connect(Link)
            Assert.True(Reader.IsConnected)
            Assert.Equal("RT900-000123", Reader.ReaderSerialNumber)
            Dim ChipID As UInt32
            Assert.True(Link.FTDIStream.GetChipID(ChipID))
            Assert.Equal(&H5A3C0F11UI, ChipID)
            Dim TagCount As Byte
            Assert.True(Reader.ReadTagMultiple(500, TagCount))
            Assert.Equal(1, TagCount)
            Reader.Disconnect()

            ' A serial number that isn't attached doesn't open.
            Assert.False(New FTDIUSBConnection("NOSUCH", 115200, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1).Connect())
        End Using
    End Sub

End Class
