' STAND-IN for the UHF RFID reader module, which can't be had here. It takes Mercury command frames
' and answers with reply frames computed from its own state: the tags and identity in its tag file
' (TagFile.vb), the program it runs (bootloader or application), its flash sectors, its baud rate
' and every value a Set command stores. The state lasts for the life of the object.
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Utility
Imports Status = RenleTro.RFID.ThingMagic.MercuryComm.StatusCode

Namespace StandIn

    Public Class ReaderModule
        Implements FTD2XX.IDevice

        Private Const AppSectorSize As Integer = &H40000
        Private Const BootSectorSize As Integer = &H10000

        ''' <summary>
        ''' A tag as the last inventory saw it.
        ''' </summary>
        Private Class BufferedTag
            Public Tag As FieldTag
            Public EPC As UInt16()
            Public PC As UInt16
            Public Crc As UInt16
            Public Data As UInt16()
            Public ReadCount As Byte
            Public TimeStamp As UInt32
        End Class

        Public ReadOnly File As TagFile
        Private mRx() As Byte = New Byte() {}
        Private mProgram As ProgramCodes
        Private mBaudRate As Integer
        Private ReadOnly mStarted As DateTime = DateTime.Now
        Private ReadOnly mFlash As New Dictionary(Of FlashMemorySector, Byte())
        Private mAppImageValid As Boolean = True
        Private ReadOnly mBuffer As New List(Of BufferedTag)
        Private mReadIndex As Integer

        Private mReadPower As UInt16 = 3000
        Private mWritePower As UInt16 = 3000
        Private mProtocol As UInt16 = ApplicationProtocol.Gen2
        Private mRegion As Byte
        Private mSingleAntenna As Byte() = {1, 1}
        Private mMultiAntenna As Byte() = {1, 1}
        Private mSearchList As Byte() = {1, 1}
        Private mHopTable As UInt32() = {915250UI}
        Private mHopTime As UInt32 = 400
        Private ReadOnly mOutputs As Boolean() = {False, True}
        Private mPowerMode As Byte
        Private mUserMode As Byte = UserMode.Silent
        Private ReadOnly mReaderConfig As New Dictionary(Of Byte, Byte)
        Private ReadOnly mProtocolConfig As New Dictionary(Of Integer, Byte)

        ''' <summary>
        ''' A module with the identity and tags of this file. The settings "program" (bootloader
        ''' or application) and "baud" give the state it starts in.
        ''' </summary>
        Public Sub New(ByVal TagFilePath As String)
            File = New TagFile(TagFilePath)
            mProgram = If(File.Setting("program", "application").ToLowerInvariant() = "bootloader", ProgramCodes.Bootloader, ProgramCodes.Application)
            mBaudRate = Integer.Parse(File.Setting("baud", "115200"))
            mRegion = File.ListSetting("regions", "1")(0)
            mFlash(FlashMemorySector.AppFirmware) = New Byte(AppSectorSize - 1) {}
            mFlash(FlashMemorySector.BootFirmware) = New Byte(BootSectorSize - 1) {}
        End Sub

        Public ReadOnly Property BaudRate As Integer Implements FTD2XX.IDevice.BaudRate
            Get
                Return mBaudRate
            End Get
        End Property

        ''' <summary>
        ''' Takes bytes from the host, and answers each whole command frame among them. A piece of
        ''' a frame waits for the rest.
        ''' </summary>
        Public Function Receive(ByVal Data() As Byte) As Byte() Implements FTD2XX.IDevice.Receive
            Dim Answer As New List(Of Byte)
            Dim Pending() As Byte = mRx.Concat(mRx.Length, Data, Data.Length)
            Do
                Dim Frame As MercuryCmdFrame = MercuryCmdFrame.TryCreate(MercuryFrame.TryParse(Pending, False))
                If Frame Is Nothing Then Exit Do
                Answer.AddRange(Execute(Frame).GetFrameBytes())
            Loop
            mRx = Pending
            Return Answer.ToArray()
        End Function

        Private Shared Function Reply(ByVal Cmd As Byte, ByVal Code As Status, Optional ByVal Data() As Byte = Nothing) As MercuryRspFrame
            Return New MercuryRspFrame(Cmd, CUShort(Code), If(Data, New Byte() {}))
        End Function

        Private Shared Function Reply(ByVal Cmd As Byte, ByVal Writer As ByteWriter) As MercuryRspFrame
            Return Reply(Cmd, Status.Successful, Writer.Data)
        End Function

        Private Shared Function Bytes(ByVal ParamArray Values() As Byte) As Byte()
            Return Values
        End Function

        Private Shared ReadOnly BootloaderCommands As MsgOpCodes() = {
            MsgOpCodes.GetCurrentProgram, MsgOpCodes.GetReaderInfo, MsgOpCodes.GetHardwareVersion,
            MsgOpCodes.BootFirmware, MsgOpCodes.StartBootloader, MsgOpCodes.SetBaudRate}
        Private Shared ReadOnly FlashCommands As MsgOpCodes() = {
            MsgOpCodes.EraseFlashSector, MsgOpCodes.WriteFlashSector, MsgOpCodes.ModifyFlashSector,
            MsgOpCodes.ReadFlash, MsgOpCodes.GetSectorSize, MsgOpCodes.VerifyImageCRC}

        Private Function Execute(ByVal Frame As MercuryCmdFrame) As MercuryRspFrame
            Dim Cmd As Byte = Frame.Command
            Dim Op As MsgOpCodes = CType(Cmd, MsgOpCodes)
            If Not [Enum].IsDefined(GetType(MsgOpCodes), Op) Then Return Reply(Cmd, Status.UnknownOpcode)
            Dim InBootloader As Boolean = mProgram = ProgramCodes.Bootloader
            If FlashCommands.Contains(Op) AndAlso Not InBootloader Then Return Reply(Cmd, Status.WrongProgram)
            If InBootloader AndAlso Not BootloaderCommands.Contains(Op) AndAlso Not FlashCommands.Contains(Op) Then Return Reply(Cmd, Status.WrongProgram)
            File.Refresh()
            Try
                Return Execute(Op, Cmd, New ByteReader(Frame.Data))
            Catch ex As IO.EndOfStreamException
                Return Reply(Cmd, Status.InvalidParameter)
            End Try
        End Function

        Private Function Execute(ByVal Op As MsgOpCodes, ByVal Cmd As Byte, ByVal Rd As ByteReader) As MercuryRspFrame
            Dim W As New ByteWriter
            Select Case Op
                Case MsgOpCodes.GetCurrentProgram
                    Return Reply(Cmd, Status.Successful, Bytes(mProgram))
                Case MsgOpCodes.GetReaderInfo
                    W.Write(File.HexSetting("bootloader", &H12030400UI))
                    W.Write(File.HexSetting("hardware", HardwareVersions.Module))
                    W.Write(File.HexSetting("firmwaredate", &H20190315UI))
                    W.Write(File.HexSetting("firmware", &H1070500UI))
                    W.Write(File.HexSetting("protocols", &H10UI))
                    Return Reply(Cmd, W)
                Case MsgOpCodes.GetHardwareVersion
                    Rd.ReadByte()
                    If Rd.ReadByte() = 2 Then
                        Dim Serial() As Byte = Text.Encoding.UTF8.GetBytes(File.Setting("serial", "SN000000"))
                        W.Write(CByte(Serial.Length))
                        W.Write(Serial)
                    Else
                        W.Write(File.HexSetting("hardware", HardwareVersions.Module))
                    End If
                    Return Reply(Cmd, W)
                Case MsgOpCodes.BootFirmware
                    ' A module that starts another program starts with an empty tag buffer.
                    If Not mAppImageValid Then Return Reply(Cmd, Status.ImageInvalid)
                    mProgram = ProgramCodes.Application
                    mBuffer.Clear()
                    mReadIndex = 0
                    Return Reply(Cmd, Status.Successful)
                Case MsgOpCodes.StartBootloader
                    mProgram = ProgramCodes.Bootloader
                    mBuffer.Clear()
                    mReadIndex = 0
                    Return Reply(Cmd, Status.Successful)
                Case MsgOpCodes.SetBaudRate
                    Dim Rate As Integer = CInt(Rd.ReadUInt32())
                    If Not [Enum].IsDefined(GetType(BaudRates), Rate) Then Return Reply(Cmd, Status.InvalidParameter)
                    ' The reply still goes out at the old rate; the next command comes at the new one.
                    mBaudRate = Rate
                    Return Reply(Cmd, Status.Successful)
                Case MsgOpCodes.EraseFlashSector, MsgOpCodes.WriteFlashSector, MsgOpCodes.ModifyFlashSector,
                     MsgOpCodes.ReadFlash, MsgOpCodes.GetSectorSize, MsgOpCodes.VerifyImageCRC
                    Return Flash(Op, Cmd, Rd)
                Case MsgOpCodes.ReadTagSingle, MsgOpCodes.ReadTagMultiple, MsgOpCodes.ReadTagMultipleWithData,
                     MsgOpCodes.ReadTagMultipleWithTagFilterWithData, MsgOpCodes.ReadTagData,
                     MsgOpCodes.GetTagsInBuffer, MsgOpCodes.ClearTagBuffer, MsgOpCodes.GetNumberTagsInBuffer
                    Return Inventory(Op, Cmd, Rd)
                Case MsgOpCodes.C1G2WriteMemoryBank, MsgOpCodes.C1G2WriteTagEPC, MsgOpCodes.C1G2KillTag, MsgOpCodes.C1G2LockTag
                    Return Access(Op, Cmd, Rd)
            End Select
            Return Configure(Op, Cmd, Rd)
        End Function

#Region " Configuration "

        Private Function Configure(ByVal Op As MsgOpCodes, ByVal Cmd As Byte, ByVal Rd As ByteReader) As MercuryRspFrame
            Dim W As New ByteWriter
            Select Case Op
                Case MsgOpCodes.SetReadTxPower, MsgOpCodes.SetWriteTxPower
                    Dim Power As UInt16 = Rd.ReadUInt16()
                    If Op = MsgOpCodes.SetReadTxPower Then mReadPower = Power Else mWritePower = Power
                Case MsgOpCodes.GetReadTxPower, MsgOpCodes.GetWriteTxPower
                    W.Write(Rd.ReadByte())
                    W.Write(If(Op = MsgOpCodes.GetReadTxPower, mReadPower, mWritePower))
                    Return Reply(Cmd, W)
                Case MsgOpCodes.SetCurrentTagProtocol
                    mProtocol = Rd.ReadUInt16()
                Case MsgOpCodes.GetCurrentTagProtocol
                    W.Write(mProtocol)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.GetAvailableProtocols
                    Dim Mask As UInt32 = File.HexSetting("protocols", &H10UI)
                    For Bit As Integer = 0 To 31
                        If (Mask >> Bit And 1UI) <> 0 Then W.Write(CUShort(Bit + 1))
                    Next
                    Return Reply(Cmd, W)
                Case MsgOpCodes.SetCurrentRegion
                    Dim Region As Byte = Rd.ReadByte()
                    If Not AvailableRegions().Contains(Region) Then Return Reply(Cmd, Status.InvalidParameter)
                    mRegion = Region
                Case MsgOpCodes.GetCurrentRegion
                    Return Reply(Cmd, Status.Successful, Bytes(mRegion))
                Case MsgOpCodes.GetAvailableRegions
                    Return Reply(Cmd, Status.Successful, AvailableRegions())
                Case MsgOpCodes.SetSingleTagAntennaPort, MsgOpCodes.SetMultiTagAntennaPort, MsgOpCodes.SetMultiAntennaSearchConfigurations
                    Rd.ReadByte()
                    Dim Ports() As Byte = Rd.ReadBytes(Rd.BytesRemaining)
                    If Ports.Length < 2 OrElse Ports.Length Mod 2 = 1 Then Return Reply(Cmd, Status.InvalidParameter)
                    Select Case Op
                        Case MsgOpCodes.SetSingleTagAntennaPort : mSingleAntenna = Ports
                        Case MsgOpCodes.SetMultiTagAntennaPort : mMultiAntenna = Ports
                        Case Else : mSearchList = Ports
                    End Select
                Case MsgOpCodes.GetAntennaConfiguration
                    Rd.ReadByte()
                    Dim Pair() As Byte = Rd.ReadBytes(2)
                    If Not mMultiAntenna.SequenceEqual(Pair) Then Return Reply(Cmd, Status.InvalidParameter)
                    W.Write(mMultiAntenna)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.SetFrequencyHopTable
                    mHopTable = Rd.ReadUInt32Array(Rd.BytesRemaining \ 4)
                Case MsgOpCodes.GetFrequencyHopTable
                    W.Write(mHopTable)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.SetRegulatoryHopTime
                    Rd.ReadByte()
                    mHopTime = Rd.ReadUInt32()
                Case MsgOpCodes.GetRegulatoryHopTime
                    W.Write(Rd.ReadByte())
                    W.Write(mHopTime)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.SetUserGPOutputs
                    Dim Output As Byte = Rd.ReadByte()
                    If Output < 1 OrElse Output > 2 Then Return Reply(Cmd, Status.InvalidParameter)
                    mOutputs(Output - 1) = Rd.ReadBoolean()
                Case MsgOpCodes.GetUserGPOutputs
                    W.Write(mOutputs(0))
                    W.Write(mOutputs(1))
                    Return Reply(Cmd, W)
                Case MsgOpCodes.GetUserGPInputs
                    Return Reply(Cmd, Status.Successful, File.ListSetting("gpi", "0,0"))
                Case MsgOpCodes.SetPowerMode
                    mPowerMode = Rd.ReadByte()
                Case MsgOpCodes.GetPowerMode
                    Return Reply(Cmd, Status.Successful, Bytes(mPowerMode))
                Case MsgOpCodes.SetUserMode
                    mUserMode = Rd.ReadByte()
                Case MsgOpCodes.GetUserMode
                    Return Reply(Cmd, Status.Successful, Bytes(mUserMode))
                Case MsgOpCodes.SetReaderConfiguration
                    Rd.ReadByte()
                    Dim Key As Byte = Rd.ReadByte()
                    mReaderConfig(Key) = Rd.ReadByte()
                Case MsgOpCodes.GetReaderConfiguration
                    Rd.ReadByte()
                    Dim Value As Byte = 0
                    mReaderConfig.TryGetValue(Rd.ReadByte(), Value)
                    Return Reply(Cmd, Status.Successful, Bytes(Value))
                Case MsgOpCodes.SetProtocolConfiguration
                    Dim Key As Integer = CInt(Rd.ReadByte()) << 8 Or Rd.ReadByte()
                    Dim Rest() As Byte = Rd.ReadBytes(Rd.BytesRemaining)
                    ' The value is the last byte; a parameter with only an option keeps that.
                    If Rest.Length > 0 Then mProtocolConfig(Key) = Rest(Rest.Length - 1)
                Case MsgOpCodes.GetProtocolConfiguration
                    Dim Value As Byte = 0
                    mProtocolConfig.TryGetValue(CInt(Rd.ReadByte()) << 8 Or Rd.ReadByte(), Value)
                    Return Reply(Cmd, Status.Successful, Bytes(Value))
                Case MsgOpCodes.GetCurrentTemperature
                    ' The temperature is read from the tag file, 30 by default, rather than from a
                    ' sensor as on a real module.
                    Return Reply(Cmd, Status.Successful, Bytes(Byte.Parse(File.Setting("temperature", "30"))))
                Case MsgOpCodes.GetReaderStatistics
                    W.Write(Rd.ReadByte())
                    Dim Flag As Byte = Rd.ReadByte()
                    W.Write(Flag)
                    Select Case Flag
                        Case StatisticsFlag.RFOnTime
                            ' The RF on time here is the time since this object was made, whether
                            ' or not any search ran. A real module counts only the time its
                            ' transmitter was on.
                            W.Write(CUInt((DateTime.Now - mStarted).TotalMilliseconds))
                        Case StatisticsFlag.NoiseFloor
                            ' The noise floor is always &HB0, whereas a real module measures it.
                            W.Write(CByte(&HB0))
                        Case Else
                            Return Reply(Cmd, Status.InvalidParameter)
                    End Select
                    Return Reply(Cmd, W)
            End Select
            Return Reply(Cmd, Status.Successful)
        End Function

        Private Function AvailableRegions() As Byte()
            Return File.ListSetting("regions", "1,6,8")
        End Function

#End Region

#Region " Flash "

        Private Function Flash(ByVal Op As MsgOpCodes, ByVal Cmd As Byte, ByVal Rd As ByteReader) As MercuryRspFrame
            Dim W As New ByteWriter
            Select Case Op
                Case MsgOpCodes.VerifyImageCRC
                    ' No CRC is computed here. The answer follows a flag that erasing the
                    ' application sector clears and any write into that sector sets again,
                    ' whatever the bytes written. A real module checks the CRC of the stored
                    ' image.
                    Return Reply(Cmd, If(mAppImageValid, Status.Successful, Status.ImageInvalid))
                Case MsgOpCodes.GetSectorSize
                    Dim Sector As FlashMemorySector = CType(Rd.ReadByte(), FlashMemorySector)
                    If Not mFlash.ContainsKey(Sector) Then Return Reply(Cmd, Status.InvalidParameter)
                    W.Write(CUInt(mFlash(Sector).Length))
                    Return Reply(Cmd, W)
                Case MsgOpCodes.EraseFlashSector
                    Rd.ReadUInt32()
                    Dim Sector As FlashMemorySector = CType(Rd.ReadByte(), FlashMemorySector)
                    If Not mFlash.ContainsKey(Sector) Then Return Reply(Cmd, Status.InvalidParameter)
                    mFlash(Sector) = Enumerable.Repeat(CByte(&HFF), mFlash(Sector).Length).ToArray()
                    If Sector = FlashMemorySector.AppFirmware Then mAppImageValid = False
                Case MsgOpCodes.WriteFlashSector, MsgOpCodes.ModifyFlashSector
                    Rd.ReadUInt32()
                    Dim Address As Integer = CInt(Rd.ReadUInt32())
                    Dim Sector As FlashMemorySector = CType(Rd.ReadByte(), FlashMemorySector)
                    Dim Data() As Byte = Rd.ReadBytes(Rd.BytesRemaining)
                    If Not mFlash.ContainsKey(Sector) OrElse Address + Data.Length > mFlash(Sector).Length Then Return Reply(Cmd, Status.InvalidParameter)
                    Array.Copy(Data, 0, mFlash(Sector), Address, Data.Length)
                    If Sector = FlashMemorySector.AppFirmware Then mAppImageValid = True
                Case MsgOpCodes.ReadFlash
                    Dim Address As Integer = CInt(Rd.ReadUInt32())
                    Dim Sector As FlashMemorySector = CType(Rd.ReadByte(), FlashMemorySector)
                    Dim Count As Integer = Rd.ReadByte() * 2
                    If Not mFlash.ContainsKey(Sector) OrElse Address + Count > mFlash(Sector).Length Then Return Reply(Cmd, Status.InvalidParameter)
                    Return Reply(Cmd, Status.Successful, mFlash(Sector).GetSubset(Address, Count))
            End Select
            Return Reply(Cmd, Status.Successful)
        End Function

#End Region

#Region " Tags "

        Private Function TagsInField() As List(Of FieldTag)
            Return File.Tags.Where(Function(t) t.InField).ToList()
        End Function

        ''' <summary>
        ''' Reads a tag filter of this option byte from the frame. Options TAG and EPC carry no
        ''' data and take every tag; a memory-bank option compares bits from a bit address.
        ''' </summary>
        Private Shared Function ReadFilter(ByVal Options As Byte, ByVal Rd As ByteReader) As Func(Of FieldTag, Boolean)
            Dim Kind As Integer = Options And 31
            If Kind = SEL_CONTENTS_TAG OrElse Kind = SEL_CONTENTS_EPC Then Return Function(t) True
            Dim Bank As Byte
            Select Case Kind
                Case SelectContents.ByTIDMemoryBank : Bank = 2
                Case SelectContents.ByEPCMemoryBank : Bank = 1
                Case SEL_CONTENTS_USER : Bank = 3
                Case SEL_CONTENTS_RESERVE : Bank = 0
                Case Else : Throw New IO.EndOfStreamException()
            End Select
            Dim Address As Integer = CInt(Rd.ReadUInt32())
            Dim BitCount As Integer = If((Options And 64) <> 0, Rd.ReadUInt16(), Rd.ReadByte())
            Dim Mask() As Byte = Rd.ReadBytes((BitCount + 7) \ 8)
            Dim Invert As Boolean = (Options And 128) <> 0
            Return Function(t) Matches(t.Bank(Bank), Address, BitCount, Mask) Xor Invert
        End Function

        Private Shared Function Matches(ByVal Words() As UInt16, ByVal Address As Integer, ByVal BitCount As Integer, ByVal Mask() As Byte) As Boolean
            If Words Is Nothing OrElse Address + BitCount > Words.Length * 16 Then Return False
            For i As Integer = 0 To BitCount - 1
                Dim Bit As Integer = Address + i
                Dim TagBit As Boolean = (Words(Bit \ 16) >> (15 - Bit Mod 16) And 1) = 1
                Dim MaskBit As Boolean = (Mask(i \ 8) >> (7 - i Mod 8) And 1) = 1
                If TagBit <> MaskBit Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Puts the tags that answer into the buffer; a tag already there counts one more read, even
        ''' where two tags carry one EPC.
        ''' </summary>
        Private Function Search(ByVal Filter As Func(Of FieldTag, Boolean), ByVal Bank As Byte?, ByVal Pointer As Integer, ByVal Count As Integer) As Integer
            Dim Found As Integer = 0
            For Each Tag As FieldTag In TagsInField().Where(Filter)
                Found += 1
                Dim Seen As BufferedTag = mBuffer.FirstOrDefault(Function(e) e.Tag.Line = Tag.Line)
                If Seen IsNot Nothing Then
                    Seen.ReadCount = CByte(Math.Min(255, Seen.ReadCount + 1))
                    Continue For
                End If
                Dim Entry As BufferedTag = Sighting(Tag)
                If Bank.HasValue Then
                    Dim Memory() As UInt16 = Tag.Bank(Bank.Value)
                    If Memory IsNot Nothing AndAlso Pointer + Count <= Memory.Length Then Entry.Data = Memory.GetSubset(Pointer, Count)
                End If
                mBuffer.Add(Entry)
            Next
            Return Found
        End Function

        ''' <summary>
        ''' One read of a tag, now.
        ''' </summary>
        Private Function Sighting(ByVal Tag As FieldTag) As BufferedTag
            Return New BufferedTag With {.Tag = Tag, .EPC = Tag.EPCWords(), .PC = Tag.PC, .Crc = Tag.StoredCRC(), .ReadCount = 1,
                                         .TimeStamp = CUInt((DateTime.Now - mStarted).TotalMilliseconds)}
        End Function

        ''' <summary>
        ''' The metadata fields that Flags asks for, in the order of a tag record.
        ''' </summary>
        Private Sub WriteMetaData(ByVal W As ByteWriter, ByVal Flags As MetaDataFlags, ByVal Entry As BufferedTag)
            If Flags.HasFlag(MetaDataFlags.ReadCount) Then W.Write(Entry.ReadCount)
            ' RSSI and antenna are fixed per tag in the tag file, while a real module measures
            ' them on each read.
            If Flags.HasFlag(MetaDataFlags.RSSI) Then W.Write(CByte(Entry.Tag.RSSI And &HFF))
            If Flags.HasFlag(MetaDataFlags.AntennaID) Then W.Write(CByte(Entry.Tag.Antenna << 4 Or Entry.Tag.Antenna))
            ' The frequency is always the first hop-table entry, sent as its low three bytes with
            ' the high byte first. For example, 915250 is sent as 0D F7 32. A real module reports
            ' the channel the tag was actually read on.
            If Flags.HasFlag(MetaDataFlags.FrequencyID) Then W.Write(BitConverter.GetBytes(mHopTable(0)).Take(3).Reverse().ToArray())
            If Flags.HasFlag(MetaDataFlags.TimeStamp) Then W.Write(Entry.TimeStamp)
            ' Phase is the low 14 bits of the tag's stored CRC, so it is constant for a given EPC.
            ' A real module reports the measured RF phase of each read.
            If Flags.HasFlag(MetaDataFlags.Phase) Then W.Write(CUShort(Entry.Crc And &H3FFFUS))
            If Flags.HasFlag(MetaDataFlags.ProtocolID) Then W.Write(CByte(mProtocol))
            If Flags.HasFlag(MetaDataFlags.Data) Then
                Dim Data() As UInt16 = If(Entry.Data, New UInt16() {})
                W.Write(CUShort(Data.Length * 2))
                W.Write(Data)
            End If
            If Flags.HasFlag(MetaDataFlags.GPIOStatus) Then W.Write(CByte(If(mOutputs(0), 1, 0) Or If(mOutputs(1), 2, 0)))
        End Sub

        Private Function Inventory(ByVal Op As MsgOpCodes, ByVal Cmd As Byte, ByVal Rd As ByteReader) As MercuryRspFrame
            Dim W As New ByteWriter
            Select Case Op
                Case MsgOpCodes.ClearTagBuffer
                    mBuffer.Clear()
                    mReadIndex = 0
                    Return Reply(Cmd, Status.Successful)
                Case MsgOpCodes.GetNumberTagsInBuffer
                    W.Write(CUShort(mReadIndex))
                    W.Write(CUShort(mBuffer.Count))
                    Return Reply(Cmd, W)
                Case MsgOpCodes.ReadTagMultiple
                    ' No search timeout is read from the frame, and the field is scanned once, so
                    ' the answer comes at once. A real module keeps searching for the whole
                    ' timeout it is given.
                    Return Found(Cmd, Search(Function(t) True, Nothing, 0, 0))
                Case MsgOpCodes.ReadTagMultipleWithData
                    Rd.ReadBytes(11)
                    Dim Bank As Byte = Rd.ReadByte()
                    Dim Pointer As Integer = CInt(Rd.ReadUInt32())
                    Return Found(Cmd, Search(Function(t) True, Bank, Pointer, Rd.ReadByte()))
                Case MsgOpCodes.ReadTagMultipleWithTagFilterWithData
                    Dim Options As Byte = Rd.ReadByte()
                    Rd.ReadBytes(8)
                    Return Found(Cmd, Search(ReadFilter(Options, Rd), Nothing, 0, 0))
                Case MsgOpCodes.GetTagsInBuffer
                    Dim Flags As MetaDataFlags = CType(Rd.ReadUInt16(), MetaDataFlags)
                    Dim Records As New ByteWriter
                    Dim Count As Integer = 0
                    While mReadIndex < mBuffer.Count
                        Dim Record As New ByteWriter
                        Dim Entry As BufferedTag = mBuffer(mReadIndex)
                        WriteMetaData(Record, Flags, Entry)
                        Record.Write(CUShort(2 + Entry.EPC.Length * 2))
                        Record.Write(Entry.PC)
                        Record.Write(Entry.EPC)
                        Record.Write(Entry.Crc)
                        ' A reply holds at most 255 data bytes; the rest waits for the next call.
                        If 4 + Records.Data.Length + Record.Data.Length > 255 OrElse Count = 255 Then Exit While
                        Records.Write(Record.Data)
                        Count += 1
                        mReadIndex += 1
                    End While
                    W.Write(CUShort(mReadIndex - Count))
                    W.Write(CByte(0))
                    W.Write(CByte(Count))
                    W.Write(Records.Data)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.ReadTagSingle
                    Rd.ReadUInt16()
                    Rd.ReadByte()
                    Dim Flags As MetaDataFlags = CType(Rd.ReadUInt16(), MetaDataFlags)
                    Dim Tag As FieldTag = TagsInField().OrderByDescending(Function(t) t.RSSI).FirstOrDefault()
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    Dim Entry As BufferedTag = Sighting(Tag)
                    W.Write(CByte(&H20))
                    W.Write(CUShort(Flags))
                    WriteMetaData(W, Flags, Entry)
                    W.Write(Entry.EPC)
                    W.Write(Entry.Crc)
                    Return Reply(Cmd, W)
                Case MsgOpCodes.ReadTagData
                    Rd.ReadUInt16()
                    Rd.ReadByte()
                    Dim Bank As Byte = Rd.ReadByte()
                    Dim Pointer As Integer = CInt(Rd.ReadUInt32())
                    Dim Count As Integer = Rd.ReadByte()
                    ' The timeout and option bytes are read and dropped, so no select filter
                    ' applies and the first tag in the field answers. A real module applies a
                    ' filter named in the options.
                    Dim Tag As FieldTag = TagsInField().FirstOrDefault()
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    Dim Memory() As UInt16 = Tag.Bank(Bank)
                    If Memory Is Nothing OrElse Pointer + Count > Memory.Length Then Return Reply(Cmd, Status.MemoryOverrun)
                    Dim Words As New ByteWriter
                    Words.Write(Memory.GetSubset(Pointer, Count))
                    W.Write(Bank)
                    W.Write(Words.Data)
                    W.Write(MercuryFrame.CalcCRC(Words.Data))
                    Return Reply(Cmd, W)
            End Select
            Return Reply(Cmd, Status.UnknownOpcode)
        End Function

        Private Shared Function Found(ByVal Cmd As Byte, ByVal Count As Integer) As MercuryRspFrame
            If Count = 0 Then Return Reply(Cmd, Status.None)
            Return Reply(Cmd, Status.Successful, Bytes(CByte(Math.Min(255, Count))))
        End Function

        ''' <summary>
        ''' Writes, kills and locks reach the first tag in the field that the filter takes.
        ''' </summary>
        Private Function Access(ByVal Op As MsgOpCodes, ByVal Cmd As Byte, ByVal Rd As ByteReader) As MercuryRspFrame
            Dim Tag As FieldTag
            Select Case Op
                Case MsgOpCodes.C1G2WriteTagEPC
                    Rd.ReadUInt16()
                    Rd.ReadUInt16()
                    Dim Words() As UInt16 = Rd.ReadUInt16Array(Rd.BytesRemaining \ 2)
                    ' The EPC is written to the first tag in the field with no filter. The timeout
                    ' word and the word after it are read and ignored.
                    Tag = TagsInField().FirstOrDefault()
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    Tag.EPC = Words.ToList()
                    Tag.PC = CUShort((Tag.PC And &H7FFUS) Or (Words.Length << 11))
                Case MsgOpCodes.C1G2WriteMemoryBank
                    Rd.ReadUInt16()
                    Dim Options As Byte = Rd.ReadByte()
                    Dim Pointer As Integer = CInt(Rd.ReadUInt32())
                    Dim Bank As Byte = Rd.ReadByte()
                    Dim Password As UInt32 = Rd.ReadUInt32()
                    Tag = TagsInField().FirstOrDefault(ReadFilter(Options, Rd))
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    If Tag.AccessPassword <> 0 AndAlso Password <> Tag.AccessPassword Then Return Reply(Cmd, Status.WrongPassword)
                    If Not Tag.WriteBank(Bank, Pointer, Rd.ReadUInt16Array(Rd.BytesRemaining \ 2)) Then Return Reply(Cmd, Status.MemoryOverrun)
                Case MsgOpCodes.C1G2KillTag
                    Rd.ReadUInt16()
                    Dim Options As Byte = Rd.ReadByte()
                    Dim Password As UInt32 = Rd.ReadUInt32()
                    Rd.ReadByte()
                    Tag = TagsInField().FirstOrDefault(ReadFilter(Options, Rd))
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    ' A tag with a zero kill password cannot be killed.
                    If Tag.KillPassword = 0 OrElse Password <> Tag.KillPassword Then Return Reply(Cmd, Status.WrongPassword)
                    Tag.Killed = True
                Case Else
                    Rd.ReadUInt16()
                    Dim Options As Byte = Rd.ReadByte()
                    Dim Password As UInt32 = Rd.ReadUInt32()
                    Dim Mask As UInt16 = Rd.ReadUInt16()
                    Dim Action As UInt16 = Rd.ReadUInt16()
                    Tag = TagsInField().FirstOrDefault(ReadFilter(Options, Rd))
                    If Tag Is Nothing Then Return Reply(Cmd, Status.None)
                    If Password <> Tag.AccessPassword Then Return Reply(Cmd, Status.WrongPassword)
                    Tag.Lock = (Tag.Lock And Not Mask) Or (Action And Mask)
            End Select
            File.Save(Tag)
            Return Reply(Cmd, Status.Successful)
        End Function

#End Region

    End Class

End Namespace
