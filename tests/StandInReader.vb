Imports RenleTro.RFID.ThingMagic

''' <summary>
''' Test helper: a stand-in reader module on a tag file the test writes, served on a port of
''' 127.0.0.1 that the system picks, and a MercuryComm connected to it over Ethernet.
''' </summary>
Public NotInheritable Class StandInReader
    Implements IDisposable

    Public Const Identity As String =
        "serial = RT900-000123" & vbLf & "hardware = 1120" & vbLf & "firmware = 01070400" & vbLf &
        "firmwaredate = 20190315" & vbLf & "regions = 1,6,8" & vbLf & "temperature = 34" & vbLf & "gpi = 1,0" & vbLf

    Public Const SerializedA As String = "EPC=3000.E20034120000000000000001 TID=E280110520017A3B00000001 PASS=DEADC0DE.00000000 RSSI=-45 ANT=1"
    Public Const SerializedB As String = "EPC=3000.E20034120000000000000002 TID=E280110520017A3B00000002 RSSI=-60 ANT=2"
    Public Const Guarded As String = "EPC=3000.E20034120000000000000004 TID=E280110520017A3B00000004 PASS=00000000.12345678 RSSI=-65 ANT=1"
    Public Const Unserialized As String = "EPC=3000.E20034120000000000000003 TID=E2003412013F000000000000 RSSI=-52 ANT=1"

    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly TagFilePath As String = IO.Path.Combine(Folder, "tags.txt")
    Public ReadOnly Host As StandIn.TcpHost
    Public ReadOnly Reader As New MercuryComm

    Public Sub New(ByVal ParamArray TagLines() As String)
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllText(TagFilePath, Identity & String.Join(vbLf, TagLines) & vbLf)
        Host = New StandIn.TcpHost(New StandIn.ReaderModule(TagFilePath), 0)
        Reader.ConnectEthernet("127.0.0.1", Host.Port)
    End Sub

    ''' <summary>
    ''' The tag lines of the file now, as the module keeps them.
    ''' </summary>
    Public Function TagLines() As String()
        Return IO.File.ReadAllLines(TagFilePath).Where(Function(l) l.Contains("EPC=")).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Reader.Disconnect()
        Host.Stop()
        IO.Directory.Delete(Folder, True)
    End Sub
End Class
