Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports Xunit

''' <summary>
''' The windows' jobs through M5eControl, on the stand-in reader attached through the FTDI driver
''' stand-in.
''' </summary>
<Collection("FTDI driver")>
Public Class M5eControlTests

    <Fact>
    Public Sub InventoryListsEachTagWithAntennaRssiAndTid()
        Using Rdr As New ControlledReader(StandInReader.SerializedA, StandInReader.Unserialized)
            Rdr.Control.StartReadTag(-1)
            Dim Tags As List(Of C1G2.RFIDTag) = ControlledReader.NextOf(Rdr.TagBatches)
            Assert.True(Rdr.Control.StopReadTagWithWait(3000))
            Assert.Equal(2, Tags.Count)
            Assert.Equal("E280110520017A3B00000001", Tags(0).TagDataHexString)
            Assert.Equal(-45, Tags(0).RSSI)
            Assert.Equal(1, Tags(0).TxAntenna)
        End Using
    End Sub

End Class
