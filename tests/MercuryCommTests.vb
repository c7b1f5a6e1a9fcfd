Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports Xunit
Imports Status = RenleTro.RFID.ThingMagic.MercuryComm.StatusCode

''' <summary>
''' Each MercuryComm job against the stand-in module, over Ethernet.
''' </summary>
Public Class MercuryCommTests

    <Fact>
    Public Sub ConnectLeavesTheApplicationRunningWithTheReadersIdentity()
        ' Rdr.Reader comes back already connected. The assertions check what Connect left behind
        ' without any further call.
        Using Rdr As New StandInReader(StandInReader.SerializedA)
            Dim Reader As MercuryComm = Rdr.Reader
            Assert.True(Reader.IsConnected)
            Assert.Equal("RT900-000123", Reader.ReaderSerialNumber)
            Assert.Equal("1120", Reader.HardwareVersion)
            Assert.Equal("01.07.04.00", Reader.ApplicationFWVersion)
            Assert.Equal("20190315", Reader.ApplicationFWDate)
            ' 5.0 dBm belongs to hardware 1120, which the tag file's identity declares.
            Assert.Equal(5.0, Reader.MinTxPower_dBm)
            Assert.True(Reader.IsValidOperatingRegion(RegionCodes.CHINA))
            Dim Program As ProgramCodes
            Assert.True(Reader.GetCurrentProgram(Program))
            Assert.Equal(ProgramCodes.Application, Program)

            ' Hardware 1221 has the same power range as 1220.
            IO.File.WriteAllText(Rdr.TagFilePath, StandInReader.Identity.Replace("1120", "1221"))
            ' The identity is queried again here, and the power limits follow the hardware version
            ' it reports: 1221 gives 3.0 to 31.0.
            Assert.True(Reader.GetBootLoaderVersion())
            Assert.Equal(3.0, Reader.MinTxPower_dBm)
            Assert.Equal(31.0, Reader.MaxTxPower_dBm)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreStoredAndReadBack()
        Using Rdr As New StandInReader(StandInReader.SerializedA)
            Dim Reader As MercuryComm = Rdr.Reader
            Dim Power As UInt16, Region As RegionCodes, Protocol As ApplicationProtocol, HopTime As UInt32
            Dim HopTable() As UInt32 = Nothing, Outputs() As Boolean = Nothing, Protocols() As ApplicationProtocol = Nothing
            Dim PMode As PowerMode, UMode As UserMode, Value As Byte, In1 As Boolean, In2 As Boolean, Regions As List(Of RegionCodes) = Nothing

            ' Each Set and Get is joined with AndAlso, so a refused Set skips its Get and fails
            ' the assert.
            Assert.True(Reader.SetReadTxPower(2150) AndAlso Reader.GetReadTxPower(Power))
            Assert.Equal(2150US, Power)
            Assert.True(Reader.SetWriteTxPower(1800) AndAlso Reader.GetWriteTxPower(Power))
            Assert.Equal(1800US, Power)
            Assert.True(Reader.SetCurrentRegion(RegionCodes.EUROPE_UPPERBAND) AndAlso Reader.GetCurrentRegion(Region))
            Assert.Equal(RegionCodes.EUROPE_UPPERBAND, Region)
            ' Protocol code 5 reads back as Gen2. It is the same 5 that tag records carry as
            ' ProtocolID.
            Assert.True(Reader.SetCurrentTagProtocol(5) AndAlso Reader.GetCurrentTagProtocol(Protocol))
            Assert.Equal(ApplicationProtocol.Gen2, Protocol)
            Assert.True(Reader.SetFrequencyHopTable(New UInt32() {902750, 915250}) AndAlso Reader.GetFrequencyHopTable(HopTable))
            Assert.Equal(New UInt32() {902750, 915250}, HopTable)
            Assert.True(Reader.SetRegulatoryHopTime(250) AndAlso Reader.GetRegulatoryHopTime(HopTime))
            Assert.Equal(250UI, HopTime)
            Assert.True(Reader.SetUserGPOutputs(GPOutput.Output1, True) AndAlso Reader.GetUserGPOutputs(Outputs))
            ' Outputs has one entry per output. Both are expected on, although only Output1 is set
            ' here.
            Assert.Equal(New Boolean() {True, True}, Outputs)
            Assert.True(Reader.SetPowerMode(PowerMode.MediumSaving) AndAlso Reader.GetPowerMode(PMode))
            Assert.Equal(PowerMode.MediumSaving, PMode)
            Assert.True(Reader.SetUserMode(UserMode.Printing) AndAlso Reader.GetUserMode(UMode))
            Assert.Equal(UserMode.Printing, UMode)
            Assert.True(Reader.SetReaderConfiguration(ReaderConfigCode.EnableTagBuffer, 1) AndAlso Reader.GetReaderConfiguration(ReaderConfigCode.EnableTagBuffer, Value))
            Assert.Equal(1, Value)
            ' Parameter 1 is set to Target.B and read back as a raw byte, hence the CByte on the
            ' expected value.
            Assert.True(Reader.SetProtocolConfiguration(ProtocolValue.Gen2, 1, 1, Target.B) AndAlso Reader.GetProtocolConfiguration(ProtocolValue.Gen2, 1, Value))
            Assert.Equal(CByte(Target.B), Value)
            Assert.True(Reader.SetSingleTagAntennaPort(Antennas.Antenna2, Antennas.Antenna2))
            Assert.True(Reader.SetMultiTagAntennaPort(Antennas.Antenna1, Antennas.Antenna2) AndAlso Reader.GetAntennaConfiguration(Antennas.Antenna1, Antennas.Antenna2))
            Assert.True(Reader.SetMultiAntennaSearchConfigurations(New List(Of LogicalAntenna) From {New LogicalAntenna(1), New LogicalAntenna(2)}))
            Assert.True(Reader.GetUserGPInputs(In1, In2))
            ' The inputs are fixed by the module: input 1 on, input 2 off.
            Assert.True(In1 AndAlso Not In2)
            Assert.True(Reader.GetCurrentTemperature(Value))
            Assert.Equal(34, Value)
            Assert.True(Reader.GetReaderStatistics(StatisticsFlag.NoiseFloor, Value))
            Assert.True(Reader.GetAvailableRegions(Regions))
            ' Regions are joined by their enum names in the order the module reports them.
            Assert.Equal("NORTHAMERICA CHINA EUROPE_UPPERBAND", String.Join(" ", Regions))
            Assert.True(Reader.GetAvailableProtocols(Protocols))
            Assert.Equal("Gen2", String.Join(" ", Protocols))

            ' A region the module lacks and a rate outside BaudRates are refused.
            Assert.False(Reader.SetCurrentRegion(CType(9, RegionCodes)))
            ' After a refusal, LastStatusCode holds the module's status code, here
            ' InvalidParameter.
            Assert.Equal(CUShort(Status.InvalidParameter), Reader.LastStatusCode)
            ' The rate is checked before anything is sent, and a bad one throws rather than
            ' returning False.
            Assert.Throws(Of ArgumentException)(Function() Reader.SetBaudRate(12345))
        End Using
    End Sub

    <Fact>
    Public Sub InventoryFillsTheBufferWithEveryMetaDataFieldAndDrainsIt()
        Dim Many As New List(Of String)
        For i As Integer = 1 To 8
            ' i fills the last four hex digits of the EPC and TID, and RSSI is -(40 + i). For i =
            ' 5, that gives EPC ending 0005 and RSSI -45.
            Many.Add(String.Format("EPC=3000.E2003412000000000000{0:X4} TID=E280110520017A3B0000{0:X4} RSSI=-{1} ANT=1", i, 40 + i))
        Next
        Using Rdr As New StandInReader(Many.ToArray())
            Dim Reader As MercuryComm = Rdr.Reader
            Dim Count As Byte, InBuffer As Integer, Tags As List(Of RFIDTag) = Nothing
            Assert.True(Reader.ClearTagBuffer())
            ' Reads six TID words from address 0 for each tag during the inventory, and all 8 tags
            ' are counted.
            Assert.True(Reader.ReadTagMultipleWithData(AntennaSelection.CONFIGURED_LIST, MemoryBank.TIDMemory, 0, 6, 500, Count))
            Assert.Equal(8, Count)
            ' A second inventory is why every tag's ReadCount is 2.
            Assert.True(Reader.ReadTagMultiple(500, Count))

            ' Every field at once makes 48-byte records, so 8 tags need two replies.
            Dim All As New List(Of RFIDTag)
            Do
                Assert.True(Reader.GetTagsInBuffer(MetaDataFlags.AllMetaData, Tags))
                All.AddRange(Tags)
                Assert.True(Reader.GetNumberTagsInBuffer(InBuffer))
            Loop While InBuffer > 0 AndAlso Tags.Count > 0
            Assert.Equal(8, All.Count)
            ' Index 4 is the tag with i = 5. Its fields follow the format above, and its TID comes
            ' from the data read.
            Assert.Equal("E20034120000000000000005", All(4).EPCHexString)
            Assert.Equal("E280110520017A3B00000005", All(4).TagDataHexString)
            Assert.Equal(2, All(4).ReadCount)
            Assert.Equal(-45, All(4).RSSI)
            Assert.Equal(1, All(4).RxAntenna)
            Assert.Equal(5, All(4).ProtocolID)
            Assert.Equal(0, InBuffer)

            ' A tag taken out of the field in its file is no longer read.
            IO.File.WriteAllText(Rdr.TagFilePath, StandInReader.Identity & String.Join(vbLf, Many.Take(7).Concat({Many(7) & " OUT"})))
            ' Starts the new round from an empty buffer.
            Reader.ClearTagBuffer()
            Assert.True(Reader.ReadTagMultiple(500, Count))
            Assert.Equal(7, Count)
        End Using
    End Sub

    <Fact>
    Public Sub SingleReadFilteredReadAndReadTagDataGiveTheTagsOwnMemory()
        Using Rdr As New StandInReader(StandInReader.SerializedA, StandInReader.SerializedB)
            Dim Reader As MercuryComm = Rdr.Reader
            Dim Tag As RFIDTag = Nothing, Words() As UInt16 = Nothing, Count As Byte, Tags As List(Of RFIDTag) = Nothing
            Assert.True(Reader.ReadTagSingle(Tag, MetaDataFlags.RSSI Or MetaDataFlags.AntennaID, 500))
            ' FullEPCHexString puts the PC 3000 ahead of the 24-digit EPC.
            Assert.Equal("3000E20034120000000000000001", Tag.FullEPCHexString)
            Assert.Equal(-45, Tag.RSSI)

            ' 96 bits from TID address 0 is the whole 24-digit TID, so only tag B matches.
            Dim OnlyB As New SelectFilter(SelectContents.ByTIDMemoryBank, False, False, 0, 96, Misc.HexStringToByteArray("E280110520017A3B00000002"))
            Reader.ClearTagBuffer()
            Assert.True(Reader.ReadTagMultipleWithTagFilterWithData(AntennaSelection.CONFIGURED_ANTENNA, OnlyB, 0, 500, Count))
            Assert.Equal(1, Count)
            Assert.True(Reader.GetTagsInBuffer(MetaDataFlags.None, Tags))
            Assert.Equal("E20034120000000000000002", Tags.Single().EPCHexString)

            Assert.True(Reader.ReadTagData(MemoryBank.Reserved, 0, 4, Words, 500))
            ' In Gen2 reserved memory, words 0–1 are the kill password and words 2–3 the access
            ' password. This tag's kill password is DEAD C0DE and its access password is zero.
            Assert.Equal(New UInt16() {&HDEAD, &HC0DE, 0, 0}, Words)
            ' The TID is 96 bits, which is 6 words, so reading words 4 to 7 runs past its end.
            Assert.False(Reader.ReadTagData(MemoryBank.TIDMemory, 4, 4, Words, 500))
            Assert.Equal(CUShort(Status.MemoryOverrun), Reader.LastStatusCode)
        End Using
    End Sub

    <Fact>
    Public Sub WritesReachTheTagTheFilterPicksAndStayInItsLine()
        Using Rdr As New StandInReader(StandInReader.SerializedA, StandInReader.Guarded)
            Dim Reader As MercuryComm = Rdr.Reader
            ' Bit &H20, which is 32, skips the CRC and PC words, so the 96 bits match the EPC
            ' alone.
            Dim TagD As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H20, 96, Misc.HexStringToByteArray("E20034120000000000000004"))
            ' Word 2 of the EPC bank is the first EPC word, so E200 3412 becomes AAAA BBBB and the
            ' rest is kept.
            Assert.True(Reader.C1G2WriteMemoryBank(2, MemoryBank.EPCMemory, &H12345678UI, TagD, New UInt16() {&HAAAA, &HBBBB}, 500))
            Assert.StartsWith("EPC=3000.AAAABBBB0000000000000004 ", Rdr.TagLines()(1))
            Assert.StartsWith("EPC=3000.E20034120000000000000001 ", Rdr.TagLines()(0))

            ' D has access password 12345678, so a wrong one is refused.
            Dim NowD As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H20, 32, New Byte() {&HAA, &HAA, &HBB, &HBB})
            Assert.False(Reader.C1G2WriteMemoryBank(3, MemoryBank.UserMemory, 1, NowD, New UInt16() {&H1}, 500))
            Assert.Equal(CUShort(Status.WrongPassword), Reader.LastStatusCode)

            ' Lock needs the access password too.
            Assert.False(Reader.C1G2LockTag(1, &HC0, &H80, NowD, 500))
            ' The tag line records the lock action &H80 as 0080.
            Assert.True(Reader.C1G2LockTag(&H12345678UI, &HC0, &H80, NowD, 500))
            Assert.Contains("LOCK=0080", Rdr.TagLines()(1))

            ' Without a filter the EPC write reaches the first tag and sets the PC length.
            Assert.True(Reader.C1G2WriteTagEPC(New UInt16() {&H1111, &H2222, &H3333, &H4444}, 500))
            ' Four words give PC 2000, because the top five bits of &H20 are 00100, which is 4.
            Assert.StartsWith("EPC=2000.1111222233334444 ", Rdr.TagLines()(0))
        End Using
    End Sub

    <Fact>
    Public Sub KillNeedsTheNonZeroKillPasswordAndTheKilledTagAnswersNoMore()
        Using Rdr As New StandInReader(StandInReader.SerializedA, StandInReader.SerializedB)
            Dim Reader As MercuryComm = Rdr.Reader
            Dim Count As Byte
            ' Bit &H10, which is 16, skips only the CRC. The 112 bits then cover PC and EPC, the
            ' 28 digits given.
            Dim TagA As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H10, 112, Misc.HexStringToByteArray("3000E20034120000000000000001"))
            Dim TagB As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H10, 112, Misc.HexStringToByteArray("3000E20034120000000000000002"))
            Assert.False(Reader.C1G2KillTag(&H11111111UI, TagA))
            Assert.Equal(CUShort(Status.WrongPassword), Reader.LastStatusCode)
            ' A zero kill password is refused even though tag B is present.
            Assert.False(Reader.C1G2KillTag(0, TagB))
            ' This is the same value ReadTagData returns from tag A's reserved words 0–1.
            Assert.True(Reader.C1G2KillTag(&HDEADC0DEUI, TagA))
            Assert.EndsWith("KILLED", Rdr.TagLines()(0))

            Reader.ClearTagBuffer()
            Assert.True(Reader.ReadTagMultiple(500, Count))
            ' Only tag B still answers.
            Assert.Equal(1, Count)
            Assert.False(Reader.C1G2KillTag(&HDEADC0DEUI, TagA))
            ' A killed tag gives the same status as an empty field.
            Assert.Equal(CUShort(Status.None), Reader.LastStatusCode)
        End Using
    End Sub

    <Fact>
    Public Sub NoTagInTheFieldIsTheModulesNone()
        Using Rdr As New StandInReader()
            Dim Reader As MercuryComm = Rdr.Reader
            ' Starting at 9 proves ReadTagMultiple writes the 0.
            Dim Tag As RFIDTag = Nothing, Count As Byte = 9, Words() As UInt16 = Nothing
            ' For a multiple read, finding no tags is success with a count of 0. The single read
            ' below fails instead.
            Assert.True(Reader.ReadTagMultiple(500, Count))
            Assert.Equal(0, Count)
            Assert.False(Reader.ReadTagSingle(Tag, MetaDataFlags.None, 500))
            Assert.Equal(CUShort(Status.None), Reader.LastStatusCode)
            Assert.False(Reader.ReadTagData(MemoryBank.TIDMemory, 0, 2, Words, 500))
            ' Without a filter and with no tag present, the write fails with the same None status.
            Assert.False(Reader.C1G2WriteMemoryBank(2, MemoryBank.EPCMemory, 0, New UInt16() {1}))
            Assert.Equal(CUShort(Status.None), Reader.LastStatusCode)
        End Using
    End Sub

    <Fact>
    Public Sub FlashIsWrittenReadBackAndBootedInTheBootloaderOnly()
        Using Rdr As New StandInReader(StandInReader.SerializedA)
            Dim Reader As MercuryComm = Rdr.Reader
            Dim Size As UInt32? = Nothing, Words() As UInt16 = Nothing, Count As Byte, Tags As List(Of RFIDTag) = Nothing
            Assert.True(Reader.ReadTagMultiple(500, Count))
            Assert.True(Reader.GetTagsInBuffer(MetaDataFlags.None, Tags))
            ' Erasing is refused while the application runs.
            Assert.False(Reader.EraseFlashSector(&H8959121UI, FlashMemorySector.AppFirmware))
            Assert.Equal(CUShort(Status.WrongProgram), Reader.LastStatusCode)

            Assert.True(Reader.StartBootloader())
            Assert.True(Reader.GetSectorSize(FlashMemorySector.AppFirmware, Size))
            ' &H40000 is 262144 bytes.
            Assert.Equal(&H40000UI, Size.Value)
            Assert.True(Reader.EraseFlashSector(&H8959121UI, FlashMemorySector.AppFirmware))
            ' Right after the erase, both the CRC check and booting are refused.
            Assert.False(Reader.VerifyImageCRC())
            Assert.False(Reader.BootFirmware())
            Assert.True(Reader.WriteFlashSector(&H2254410UI, &H100, FlashMemorySector.AppFirmware, New Byte() {1, 2, 3, 4}))
            Assert.True(Reader.ReadFlash(FlashMemorySector.AppFirmware, &HFE, 3, Words))
            ' Three words from &HFE: the erased word FFFF, then bytes 1,2 and 3,4 packed
            ' big-endian.
            Assert.Equal(New UInt16() {&HFFFF, &H102, &H304}, Words)
            ' Changes only the word at &H102 and leaves &H100 as written.
            Assert.True(Reader.ModifyFlashSector(&H2254410UI, &H102, FlashMemorySector.AppFirmware, New Byte() {9, 9}))
            Assert.True(Reader.ReadFlash(FlashMemorySector.AppFirmware, &HFE, 3, Words))
            Assert.Equal(New UInt16() {&HFFFF, &H102, &H909}, Words)
            Assert.True(Reader.VerifyImageCRC())
            Assert.True(Reader.BootFirmware())
            ' After BootFirmware the module has left the bootloader, so flash reads are refused.
            Assert.False(Reader.ReadFlash(FlashMemorySector.AppFirmware, 0, 1, Words))

            ' The restarted module's buffer starts empty, so a new read lists the tag again.
            Assert.True(Reader.ReadTagMultiple(500, Count))
            Assert.True(Reader.GetTagsInBuffer(MetaDataFlags.None, Tags))
            Assert.Equal("E20034120000000000000001", Tags.Single().EPCHexString)
        End Using
    End Sub

End Class
