' Example: a reader reached over Ethernet. Prints its identity, then the EPC and RSSI of each tag in
' its field.
'     mono ReadTags.exe <host> <port>
Imports RenleTro.RFID.ThingMagic

Module Program
    Function Main(ByVal Args() As String) As Integer
        ' The exit code is 2 for bad usage, 1 when no reader answers, and 0 otherwise, even if no
        ' tag was read.
        If Args.Length <> 2 Then
            Console.Error.WriteLine("usage: ReadTags.exe <host> <port>")
            Return 2
        End If

        Dim Reader As New MercuryComm
        Reader.ConnectEthernet(Args(0), Integer.Parse(Args(1)))
        If Not Reader.IsConnected Then
            Console.Error.WriteLine("No reader answers at {0}:{1}.", Args(0), Args(1))
            Return 1
        End If

        Console.WriteLine("Serial number:    {0}", Reader.ReaderSerialNumber)
        Console.WriteLine("Hardware version: {0}", Reader.HardwareVersion)
        Console.WriteLine("Firmware version: {0} ({1})", Reader.ApplicationFWVersion, Reader.ApplicationFWDate)
        Console.WriteLine("Bootloader:       {0}", Reader.BootLoaderVersion)

        Dim Count As Byte = 0
        Dim Tags As List(Of C1G2.RFIDTag) = Nothing
        ' Clearing the buffer first means only tags from this search are listed.
        Reader.ClearTagBuffer()
        ' The tags are fetched only when the 500 ms search reports at least one tag. RSSI is the
        ' only metadata asked for.
        If Reader.ReadTagMultiple(500, Count) AndAlso Count > 0 AndAlso Reader.GetTagsInBuffer(MetaDataFlags.RSSI, Tags) Then
            For Each Tag As C1G2.RFIDTag In Tags
                Console.WriteLine("EPC {0}  RSSI {1}", Tag.EPCHexString, Tag.RSSI)
            Next
        End If
        ' Count comes from the search, so it is printed even if fetching the buffered tags failed.
        Console.WriteLine("{0} tag(s) read.", Count)
        Reader.Disconnect()
        Return 0
    End Function
End Module
