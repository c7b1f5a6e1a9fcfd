Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports Xunit

''' <summary>
''' The windows' jobs through M5eControl, on the stand-in reader attached through the FTDI driver
''' stand-in.
''' </summary>
<Collection("FTDI driver")>
Public Class M5eControlTests

    ''' <summary>
    ''' Both start methods are held to the same expectations, so the plain inventory and the
    ''' inventory with TID must each give the TID as the tag data, along with RSSI and antenna.
    ''' </summary>
    <Fact>
    Public Sub InventoryAndInventoryWithTidListEachTagWithAntennaRssiAndTid()
        ' The constructor has already waited for ReaderInformationChange. Both tags are in the
        ' field from the start, so each pass of the loop should give a batch of exactly two.
        Using Rdr As New ControlledReader(StandInReader.SerializedA, StandInReader.Unserialized)
            ' A timeout of -1 goes with an explicit StopReadTagWithWait. Compare the 300 ms read
            ' in the timeout test, which returns to Idle by itself.
            For Each Start As Action In {Sub() Rdr.Control.StartReadTag(-1), Sub() Rdr.Control.StartReadWithTID(-1)}
                Start()
                ' NextOf gives Nothing after 10 s. If no batch comes, the test fails at Tags.Count
                ' with a null reference rather than at an assert.
                Dim Tags As List(Of C1G2.RFIDTag) = ControlledReader.NextOf(Rdr.TagBatches)
                ' The read has to be stopped before the loop's second start method runs. Otherwise
                ' the next Start would meet a control that is still reading.
                Assert.True(Rdr.Control.StopReadTagWithWait(3000))
                Assert.Equal(2, Tags.Count)
                Assert.Equal("E280110520017A3B00000001", Tags(0).TagDataHexString)
                Assert.Equal(-45, Tags(0).RSSI)
                Assert.Equal(1, Tags(0).TxAntenna)
                ' Drains batches raised before the stop took effect, so that NextOf in the next
                ' pass sees only batches from StartReadWithTID.
                While Rdr.TagBatches.TryTake(Nothing)
                End While
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PowerAndRegionReachTheReader()
        ' Setup runs before Control.Start, so the region and power are in place when the control
        ' first configures the module.
        Dim Setup As Action(Of M5eControl) = Sub(c)
                                                 c.OperatingRegion = RegionCodes.CHINA
                                                 c.TxPower = 22
                                             End Sub
        Using Rdr As New ControlledReader(Setup, StandInReader.SerializedA)
            Rdr.Control.StartReadTag(-1)
            ' A batch shows the control has been reading, so TakeOver then finds the module as the
            ' control left it.
            ControlledReader.NextOf(Rdr.TagBatches)
            ' 9600 because ControlledReader always attaches the module at that rate.
            Dim Reader As MercuryComm = Rdr.TakeOver(9600)
            Dim Power As UInt16, Region As RegionCodes
            Assert.True(Reader.GetReadTxPower(Power) AndAlso Reader.GetCurrentRegion(Region))
            ' TxPower is given in dBm while GetReadTxPower returns hundredths of a dBm, so 22
            ' reads back as 2200.
            Assert.Equal(2200US, Power)
            Assert.Equal(RegionCodes.CHINA, Region)
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub WriteTagWritesPcAndIdToTheOneTagAndRefusesTwoOrNone()
        Using Rdr As New ControlledReader(StandInReader.SerializedA, StandInReader.SerializedB)
            ' The tag line shows PC 4400 followed by the 16-byte ID, without the middle 0000
            ' group. The PC's top five bits give 8 words, which is those 16 bytes.
            Dim NewId As EPCMemory = EPCMemory.ParseHex("4400.0000.00112233445566778899AABBCCDDEEFF")
            Rdr.Control.StartWriteTag(5000, NewId)
            Dim Result = ControlledReader.NextOf(Rdr.WriteResults)
            Assert.False(Result.Item1)
            Assert.Equal("More than one tag is present.  Remove all but the tag to be programmed.", Result.Item3)

            ' Leaves tag A alone in the field, so the write has exactly one target.
            Rdr.Attached.SetTags(StandInReader.SerializedA)
            Rdr.Control.StartWriteTag(5000, NewId)
            Result = ControlledReader.NextOf(Rdr.WriteResults)
            Assert.True(Result.Item1)
            ' TagLines keeps only lines with EPC=, so index 0 is the single tag.
            Assert.StartsWith("EPC=4400.00112233445566778899AABBCCDDEEFF ", Rdr.Attached.TagLines()(0))

            ' No lines at all empties the field, so the write must fail to find a tag.
            Rdr.Attached.SetTags()
            Rdr.Control.StartWriteTag(5000, NewId)
            Assert.Equal("Could not find the tag to program.", ControlledReader.NextOf(Rdr.WriteResults).Item3)
        End Using
    End Sub

    <Fact>
    Public Sub RewriteCopiesTheReadTagsEpcWithItsPcAndKeepsTheSerialWordsOfTheNextTag()
        Using Rdr As New ControlledReader("EPC=3400.AAAA1111111111111111BBBB TID=E280110520017A3B00000009 RSSI=-40 ANT=1")
            Rdr.Control.ReadTag(500)
            ' Single() also asserts that the read saw exactly one tag.
            Dim Original As EPCMemory = CType(ControlledReader.NextOf(Rdr.TagBatches).Single().EPCData, EPCMemory)

            Rdr.Attached.SetTags(StandInReader.SerializedB)
            Rdr.Control.StartReWriteTag(5000, Original)
            Assert.True(ControlledReader.NextOf(Rdr.WriteResults).Item1)
            ' Of Original's words AAAA 1111 1111 1111 1111 BBBB, the first three stay. The last
            ' three, 0000 0000 0002, come from tag B's own EPC E2003412 0000 0000 0000 0002.
            Assert.StartsWith("EPC=3400.AAAA11111111000000000002 TID=E280110520017A3B00000002 ", Rdr.Attached.TagLines()(0))

            Rdr.Attached.SetTags(StandInReader.SerializedB)
            ' StartWriteTag, unlike StartReWriteTag, copies Original whole, including its last
            ' three words.
            Rdr.Control.StartWriteTag(5000, Original)
            Assert.True(ControlledReader.NextOf(Rdr.WriteResults).Item1)
            Assert.StartsWith("EPC=3400.AAAA1111111111111111BBBB ", Rdr.Attached.TagLines()(0))
        End Using
    End Sub

    <Fact>
    Public Sub AReadThatTimedOutReportsReadingAgainWhenRestarted()
        Using Rdr As New ControlledReader(StandInReader.SerializedA)
            ' Each TryTake consumes a state, and states passed over are dropped. A later call
            ' therefore only sees states raised after the one it found, and a 5 s gap ends it with
            ' False.
            Dim Reaches = Function(State As M5eControl.CtrlState) As Boolean
                              Dim Seen As M5eControl.CtrlState
                              While Rdr.States.TryTake(Seen, 5000)
                                  If Seen = State Then Return True
                              End While
                              Return False
                          End Function
            ' A 300 ms timeout ends the read by itself, so the control should go ReadingTag, then
            ' Idle, without a stop.
            Rdr.Control.StartReadTag(300)
            Assert.True(Reaches(M5eControl.CtrlState.ReadingTag))
            Assert.True(Reaches(M5eControl.CtrlState.Idle))
            Rdr.Control.StartReadTag(-1)
            Assert.True(Reaches(M5eControl.CtrlState.ReadingTag))
            Assert.True(Rdr.Control.StopReadTagWithWait(3000))
        End Using
    End Sub

    <Fact>
    Public Sub KillTagKillsTheOneTagWhoseEpcItNames()
        Using Rdr As New ControlledReader(StandInReader.Unserialized)
            Rdr.Control.StartKillTag(1000, "3000E20034120000000000000099")
            ' The named EPC ends in 0099 and the field's tag ends in 0003, so the kill is aborted
            ' and the tag stays alive.
            Assert.Equal("The Tag ID Read does not match the tag to be killed.  Aborting.", ControlledReader.NextOf(Rdr.KillResults).Item2)

            Rdr.Control.StartKillTag(1000, "3000E20034120000000000000003")
            Assert.True(ControlledReader.NextOf(Rdr.KillResults).Item1)
            ' The kill leaves the EPC, TID and password fields as they were and only marks the
            ' line KILLED at its end.
            Assert.StartsWith("EPC=3000.E20034120000000000000003 TID=E2003412013F000000000000 PASS=DEADC0DE.00000000", Rdr.Attached.TagLines()(0))
            Assert.EndsWith("KILLED", Rdr.Attached.TagLines()(0))
        End Using
    End Sub

    ''' <summary>
    ''' Runs a mass clear until both serialized tags are verified, and gives the tag lines then.
    ''' </summary>
    Private Shared Function MassClear(ByVal Unique As Boolean) As String()
        Using Rdr As New ControlledReader(StandInReader.SerializedA, StandInReader.SerializedB, StandInReader.Unserialized)
            Rdr.Control.StartMassTagClear(Unique)
            ' Keyed by TID, so repeated Verified records for the same tag count once.
            Dim Verified As New HashSet(Of String)
            Do
                Dim Record As TagRecord = ControlledReader.NextOf(Rdr.MassRecords)
                ' NextOf's 10 s timeout turns a stalled clear into a failed assert instead of an
                ' endless loop.
                Assert.NotNull(Record)
                ' This is the unserialized tag's TID. No record of any status may name it, because
                ' the clear skips that tag.
                Assert.NotEqual("E2003412013F000000000000", Record.TagTID)
                If Record.Status = TagRecord.TagStatus.Verified Then Verified.Add(Record.TagTID)
            Loop While Verified.Count < 2
            Assert.True(Rdr.Control.StopMassTagClearWithWait(3000))
            ' Read after the stop, so the lines are final and in file order.
            Return Rdr.Attached.TagLines()
        End Using
    End Function

    <Fact>
    Public Sub MassClearGivesEachSerializedTagItsOwnGrai96AndSkipsTheOthers()
        ' Unique True gives serials 1 and 2, matching the last digits of each tag's TID.
        Dim Lines() As String = MassClear(True)
        ' GRAI-96: header 33, filter 0, partition 5, company prefix 0614141, asset type 12345.
        Assert.StartsWith("EPC=3000.3314257BF40C0E4000000001 TID=E280110520017A3B00000001", Lines(0))
        Assert.StartsWith("EPC=3000.3314257BF40C0E4000000002 TID=E280110520017A3B00000002", Lines(1))
        ' Compared whole, so the unserialized tag's line must be unchanged.
        Assert.Equal(StandInReader.Unserialized, Lines(2))
    End Sub

    <Fact>
    Public Sub SharedMassClearGivesEverySerializedTagTheSameEpc()
        ' Unique False gives both tags serial 0.
        Dim Lines() As String = MassClear(False)
        Assert.StartsWith("EPC=3000.3314257BF40C0E4000000000 ", Lines(0))
        Assert.StartsWith("EPC=3000.3314257BF40C0E4000000000 ", Lines(1))
    End Sub

    <Fact>
    Public Sub FlashSendsTheImageWithProgressAndTheModuleHoldsIt()
        Using Rdr As New ControlledReader(StandInReader.SerializedA)
            Dim Image() As Byte = Global.MercuryAPITest.My.Resources.M5eFW_1_7_5_3
            ' Progress arrives only as FlashingFWStatus events, which are collected in
            ' FlashReports.
            Rdr.Control.FlashFirmware(New IO.MemoryStream(Image))
            Dim Percents As New List(Of Integer)
            Dim Report As Tuple(Of Integer, String)
            Do
                Report = ControlledReader.NextOf(Rdr.FlashReports)
                Assert.NotNull(Report)
                Percents.Add(Report.Item1)
            Loop Until Report.Item2 = "Firmware programming complete."
            Assert.Equal(100, Percents.Last())
            Assert.Contains(50, Percents)

            ' FlashFirmware left the module at 230400 baud; the image starts after the 16-byte header.
            Dim Reader As MercuryComm = Rdr.TakeOver(230400)
            Dim Words() As UInt16 = Nothing
            Assert.True(Reader.StartBootloader())
            ' The flash holds the image without its 16-byte header, so the file's last 8 bytes sit
            ' at flash address Length - 24. Four words cover exactly those 8 bytes.
            Assert.True(Reader.ReadFlash(FlashMemorySector.AppFirmware, CUInt(Image.Length - 16 - 8), 4, Words))
            ' Each word is big-endian. For i = 0, the high byte is Image(Length - 8) and the low
            ' byte is Image(Length - 7).
            Assert.Equal(Enumerable.Range(0, 4).Select(Function(i) CUShort(CInt(Image(Image.Length - 8 + 2 * i)) << 8 Or Image(Image.Length - 7 + 2 * i))), Words)
            Assert.True(Reader.VerifyImageCRC())
            Reader.Disconnect()
        End Using
    End Sub

    <Fact>
    Public Sub AnImageWithAWrongMagicWordIsNotFlashed()
        Using Rdr As New ControlledReader(StandInReader.SerializedA)
            Dim Image() As Byte = Global.MercuryAPITest.My.Resources.NanoFW_1_9_0_1B
            ' Zeroing the first byte breaks the magic word while the rest of the image stays
            ' intact.
            Image(0) = &H0
            Rdr.Control.FlashFirmware(New IO.MemoryStream(Image))
            Assert.Equal("Starting Firmware Flash...", ControlledReader.NextOf(Rdr.FlashReports).Item2)
            Rdr.Control.StartReadTag(-1)
            ' One tag read shows the control went back to reading at its usual rate after refusing
            ' the image.
            Assert.Single(ControlledReader.NextOf(Rdr.TagBatches))
            ' Only the starting report may have been raised: no progress and no completion.
            Assert.Empty(Rdr.FlashReports)
        End Using
    End Sub

    <Fact>
    Public Sub DetectUSBReaderFindsTheListedReaderOnly()
        ' Declared once and reused, so the second check also proves that False comes without a
        ' serial from the earlier list being needed.
        Dim Serial As String = Nothing
        Using Attached As New AttachedReaders(True, 9600)
            Assert.True(M5eControl.DetectUSBReader(Serial))
            Assert.Equal(Attached.ReaderSerial, Serial)
        End Using
        ' A new AttachedReaders rewrites the settings and rescans, so the listing now holds the
        ' other device alone.
        Using Attached As New AttachedReaders(False, 9600)
            Assert.False(M5eControl.DetectUSBReader(Serial))
        End Using
    End Sub

End Class
