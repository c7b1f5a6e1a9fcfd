Imports System.Text

Namespace RenleTro.RFID.ThingMagic

Partial Public Class MercuryComm
#Region "Page 46 Mercury API Tagsthrow programming Guide Revision D "
#Region " 5.3 Configuration Commands "
#Region "5.3.1 Get Firmware Version [GetFirmwareVersion_ms]"
    'This method returns the application version, bootloader version, and hardwareversion
    'that is currently executing on the module within the Reserved Data member of a
    'GetReaderInfoResponse frame ( documented in the product User’s Guide).
    'Return_Value is True if all Was well
    'Return_Value is False if TimeOut or Get Reader Info not defined
#End Region


#Region "5.3.2 Reset Module [ResetModule]"
    'Be careful with setting an instantaneous receive power level for a module sitting in the receive field of an IDLE moduleoperating in stand-alone mode and vice versa. This can damage the receiver and/or power amplifiers 
    'Normally, you should set the antenna port on the module you’ll be receiving on,then set the other module to its para- mount power level.

#End Region

    ''' <summary>
    ''' This reads NumWords 16-bit words from a flash sector. The request is a 4-byte start address,
    ''' a sector byte and a count byte. The reply must be exactly two bytes per word, so 8 words
    ''' need 16 bytes. Otherwise Data is left unchanged and the result is False.
    ''' </summary>
    Public Function ReadFlash(ByVal Sector As FlashMemorySector, _
                              ByVal StartAddress As UInt32, _
                              ByVal NumWords As Byte, _
                              ByRef Data() As UInt16) As Boolean
        Dim ReadFlashSuccess As Boolean = False
        Dim FlashReadCmd As New MercuryCmdFrame(MsgOpCodes.ReadFlash)
        Dim FlashReadRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(StartAddress)
        Bw.Write(CByte(Sector))
        Bw.Write(NumWords)
        FlashReadCmd.SetData(Bw.Data)
        If TxCmdRxRsp(FlashReadCmd, FlashReadRsp) Then
            If FlashReadRsp.Data IsNot Nothing Then
                If FlashReadRsp.Data.Length = (NumWords * 2) Then
                    Dim Br As New Utility.ByteReader(FlashReadRsp.Data)
                    Data = Br.ReadUInt16Array(NumWords)
                    ReadFlashSuccess = True
                End If
            End If
        End If
        Return ReadFlashSuccess
    End Function

    ''' <summary>
    ''' This reads reader info and replaces mReaderInformation on success. The reply must be exactly
    ''' 20 bytes: five 4-byte fields in this order: bootloader version, hardware version, firmware
    ''' date, firmware version and protocol bitmask. Any other length leaves earlier details in
    ''' place.
    ''' </summary>
    Public Function GetBootLoaderVersion() As Boolean

        'Bootloader firmware version (user, destination, revision)
        'Module (application) firmware compile date
        'Module (application) firmware version (user, destination, revision)
        'Module (application) supported RF protocols
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetReaderInfo)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp.Data IsNot Nothing Then
                If RxRsp.Data.Length = 20 Then
                    Dim rdr As New Utility.ByteReader(RxRsp.Data)
                    'Bootloader firmware version (user, destination, revision (3 bytes))
                    mReaderInformation = New ReaderInformation
                    ' Dots go in at fixed positions of the hex text, each index counting the dots
                    ' already added. &H12030400 gives "12.0.3.0400".
                    mReaderInformation.BootloaderVersion = rdr.ReadUInt32().ToString("X8").Insert(2, ".").Insert(4, ".").Insert(6, ".")
                    'Module's hardware version
                    mReaderInformation.HardwareVersion = rdr.ReadUInt32()
                    'Module (application) firmware compile date
                    mReaderInformation.ApplicationFWDate = Date.Parse(rdr.ReadUInt32().ToString("X").Insert(4, "/").Insert(7, "/"))
                    'Module (application) firmware version (4 bytes)
                    mReaderInformation.ApplicationFWVersion = rdr.ReadUInt32
                    'Module's supported protocol bitmask (4 bytes)
                    mReaderInformation.SupportedProtocols = rdr.ReadUInt32
                    StatusOk = True
                End If
            End If
        End If

        Return StatusOk
    End Function

    ''' <summary>
    ''' This asks the module to start the application firmware. The result is True only for a
    ''' Successful status.
    ''' </summary>
    Public Function BootFirmware() As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.BootFirmware)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#Region "5.3.5 Set Baud Rate [SetBaudRate]"
    'WARNING: When issuing this command, make sure that the host communicates at the same rate as the target, or the module may not understand the host and vice versa. Make sure to compensate for baud rate error when
    'creating a serial link between the two devices. 
    Public Function SetBaudRate(ByVal BaudRate As Integer) As Boolean

        ' Only values defined in BaudRates pass. The check throws before any frame is built. The
        ' rate goes out as a 4-byte Integer field.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetBaudRate)
        Dim RxRsp As MercuryRspFrame = Nothing
        If Not [Enum].IsDefined(GetType(BaudRates), BaudRate) Then
            Throw New ArgumentException("Invalid Baud Rate", "BaudRate")
        End If
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(BaudRate)
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
            If StatusOk Then 'Must be done after status is read, but before any other cmd is executed
                ' The acknowledgement arrives at the old rate. Switching the host earlier would
                ' garble it, and switching later would garble the next command.
                mProtocol.SetBaudRate(BaudRate)
            End If
        End If

        Return StatusOk
    End Function
#End Region

    ''' <summary>
    ''' This asks the module to check the stored firmware image. The result is True only for a
    ''' Successful status.
    ''' </summary>
    Public Function VerifyImageCRC() As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.VerifyImageCRC)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

    ''' <summary>
    ''' The result is True only for a Successful status. InitializeConnection does not check it.
    ''' </summary>
    Public Function StartBootloader() As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.StartBootloader)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

    ''' <summary>
    ''' ProgCode is set only when the reply is exactly one byte. The result follows the status
    ''' alone, so True with ProgCode unchanged is possible.
    ''' </summary>
    Public Function GetCurrentProgram(ByRef ProgCode As ProgramCodes) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetCurrentProgram)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            'Returns 1 byte PGM_CODE
            If RxRsp IsNot Nothing AndAlso RxRsp.Data.Length = 1 Then
                ProgCode = CType(RxRsp.Data(0), ProgramCodes)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

#Region "5.3.9 Erase Flash Sector [EraseFlashSector]"
    'WARNING: Do not power down or reset the device while this method is executing or the flash may become corrupt.
    Public Function EraseFlashSector(ByVal Password As UInt32, ByVal Sector As FlashMemorySector) As Boolean

        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.EraseFlashSector)
        Dim RxRsp As MercuryRspFrame = Nothing
        ' Only the application and bootloader sectors are accepted. Any other value throws before
        ' anything is sent.
        Select Case Sector
            Case FlashMemorySector.AppFirmware, FlashMemorySector.BootFirmware
            Case Else
                Throw New ArgumentException("Flash Sector is not valid.", "Sector")
        End Select
        ' The frame is the 4-byte password followed by the sector byte.
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(Password)
        bw.Write(CByte(Sector))
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

    ''' <summary>
    ''' The frame is the password, the 4-byte start address and the sector byte, followed by the
    ''' data bytes appended unchanged. The sector check throws before anything is sent.
    ''' </summary>
    Public Function WriteFlashSector(ByVal Password As UInt32, _
                                     ByVal StartAddress As UInt32, _
                                     ByVal Sector As FlashMemorySector, _
                                     ByVal Data() As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.WriteFlashSector)
        Dim RxRsp As MercuryRspFrame = Nothing
        If Not Sector = FlashMemorySector.AppFirmware AndAlso _
            Not Sector = FlashMemorySector.BootFirmware Then
            Throw New ArgumentException("Flash Sector is not valid.", "Sector")
        End If

        Dim bw As New Utility.ByteWriter(True)
        bw.Write(Password)
        bw.Write(StartAddress)
        bw.Write(CByte(Sector))
        bw.Write(Data)
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#Region "5.3.11 Modify Flash Sector [ModifyFlashSector]"
    'WARNING: Do not power down or reset the device while this method is executing or the flash may become corrupt.
    Public Function GetSectorSize(ByVal Sector As FlashMemorySector, ByRef SectorSize As UInt32?) As Boolean
        ' SectorSize stays Nothing unless the reply is exactly four bytes, so a missing size can
        ' be told apart from a size of zero.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetSectorSize)
        Dim RxRsp As MercuryRspFrame = Nothing
        SectorSize = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(Sector))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso _
                RxRsp.Data.Length = 4 Then
                Dim SsReader As New Utility.ByteReader(RxRsp.Data)
                SectorSize = SsReader.ReadUInt32()
            End If
            StatusOk = RxRsp.Status = StatusCode.Successful
        End If
        Return StatusOk
    End Function
#End Region

    Public Function ModifyFlashSector(ByVal Password As UInt32, ByVal StartAddress As UInt32, _
                                      ByVal Sector As FlashMemorySector, _
                                      ByVal Data() As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ModifyFlashSector)
        Dim RxRsp As MercuryRspFrame = Nothing
        If Not Sector = FlashMemorySector.AppFirmware AndAlso _
            Not Sector = FlashMemorySector.BootFirmware Then
            Throw New ArgumentException("Flash Sector is not valid.", "Sector")
        End If
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(Password)
        bw.Write(StartAddress)
        bw.Write(CByte(Sector))
        bw.Write(Data)
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region " 5.4 Tag Protocol Commands  (Page 56)"
#Region "5.4.1 Clear Tag Buffer [ClearTagBuffer] "

    ''' <summary>
    ''' This empties the module-side buffer that the multi-tag reads fill and GetTagsInBuffer
    ''' drains.
    ''' </summary>
    Public Function ClearTagBuffer() As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ClearTagBuffer)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.4.2 Read Single Tag [ReadTagSingle] "
    ''' <summary>
    ''' This reads one tag into EPCTagData. The request is the timeout, a zero option byte and the
    ''' flags word. EPCTagData is replaced only on a Successful status.
    ''' </summary>
    Public Function ReadTagSingle(ByRef EPCTagData As C1G2.RFIDTag, _
                                  ByVal Flags As MetaDataFlags, _
                                  ByVal Timeout_ms As UInt16) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ReadTagSingle)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Rd As Utility.ByteReader
        Dim bw As Utility.ByteWriter
        Dim OptionByte As Byte = 0
        bw = New Utility.ByteWriter(True)
        bw.Write(Timeout_ms)
        bw.Write(OptionByte)
        bw.Write(CUShort(Flags))
        Cmd.SetData(bw.Data)
        ' The host waits 200 ms past the module's own timeout so the module's reply can still
        ' arrive. A Timeout_ms above 65335 pushes the sum past UInt16, and CUShort throws
        ' OverflowException.
        If TxCmdRxRsp(Cmd, RxRsp, CUShort(Timeout_ms + 200)) Then
            If RxRsp IsNot Nothing Then
                If RxRsp.Status = StatusCode.Successful Then
                    Rd = New Utility.ByteReader(RxRsp.Data)
                    OptionByte = Rd.ReadByte()
                    'Only if MetaData flags are enabled and needed... set them...
                    If (OptionByte >> 5) And &H1 Then
                        Flags = CType(Rd.ReadUInt16(), MetaDataFlags)
                    End If
                    ' The fields are read in a fixed order: read count, RSSI, antenna, frequency,
                    ' timestamp, phase, protocol, data, then GPIO, each only when its flag is set.
                    ' The order must match the reply layout, or every later field shifts.
                    EPCTagData = New C1G2.RFIDTag

                    If CUShort(Flags) And MetaDataFlags.ReadCount Then
                        EPCTagData.ReadCount = Rd.ReadByte()
                    End If
                    If CUShort(Flags) And MetaDataFlags.RSSI Then
                        EPCTagData.RSSI = Rd.ReadSByte()
                    End If
                    If CUShort(Flags) And MetaDataFlags.AntennaID Then
                        EPCTagData.SetLogicalAntenna(Rd.ReadByte())
                    End If
                    ' The three frequency bytes are consumed only to keep the reader aligned.
                    If CUShort(Flags) And MetaDataFlags.FrequencyID Then
                        'Frequency ID ??
                        Rd.ReadBytes(3)
                    End If
                    If CUShort(Flags) And MetaDataFlags.TimeStamp Then
                        EPCTagData.TimeStamp = Rd.ReadUInt32()
                    End If
                    If CUShort(Flags) And MetaDataFlags.Phase Then
                        ' The phase word is read and dropped, again only to keep the position.
                        Rd.ReadUInt16()
                    End If
                    If CUShort(Flags) And MetaDataFlags.ProtocolID Then
                        EPCTagData.ProtocolID = Rd.ReadByte()
                    End If
                    If CUShort(Flags) And MetaDataFlags.Data Then
                        EPCTagData.TagDataLength = Rd.ReadUInt16()
                        ' Integer division by two gives words, so a length of 8 or 9 reads 4
                        ' words.
                        Dim tWordCount As Integer = EPCTagData.TagDataLength \ 2 ' * words ...
                        EPCTagData.TagData = Rd.ReadUInt16Array(tWordCount)
                    End If
                    If CUShort(Flags) And MetaDataFlags.GPIOStatus Then
                        Rd.ReadByte()
                    End If
                    'Remaining bytes are the EPC Data ... 
                    Dim ByteCount As Integer = Rd.BytesRemaining - 2
                    ' Everything left except the trailing 2-byte CRC is EPC. For example, 14
                    ' remaining bytes give 12 EPC bytes, which is 6 words.
                    Dim WordCount As Integer = ByteCount \ 2
                    Dim ProtocolControlWord As UInt16

                    Dim DataArray() As UInt16
                    DataArray = Rd.ReadUInt16Array(WordCount)

                    ' This reply carries no PC word, so one is built from the EPC word count.
                    ProtocolControlWord = EPCGlobal.TDS.Functions.EncodeProtocolControl(WordCount, False, 0)

                    EPCTagData.EPCData = EPCGlobal.TDS.EPCEncodingFactory.Create(ProtocolControlWord, DataArray)
                    EPCTagData.EPCCRC = Rd.ReadUInt16()
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.4.5 Read Multiple Tags [ReadTagMultiple_ms]"
    ''' <summary>
    ''' This overload searches with AntennaSelection.CONFIGURED_ANTENNA.
    ''' </summary>
    Public Function ReadTagMultiple(ByVal Timeout_ms As UInt16, ByRef NumTagsRead As Byte) As Boolean
        Return ReadTagMultiple(AntennaSelection.CONFIGURED_ANTENNA, Timeout_ms, NumTagsRead)
    End Function

    ''' <summary>
    ''' NumTagsRead is zero unless the reply is exactly one count byte. The tags themselves stay in
    ''' the module buffer for GetTagsInBuffer.
    ''' </summary>
    Public Function ReadTagMultiple(ByVal SearchFlags As AntennaSelection, _
                                    ByVal Timeout_ms As UInt16, _
                                    ByRef NumTagsRead As Byte) As Boolean
        'This method searches for all tags in view for Timeout_ms milliseconds. Any RFID tags in view are read and the raw tag EPCs (truncated to 12 bytes, if present) are placed in the Tag Buffer (with associated metadata). The Tag Buffer can be emptied with a ClearTagBuffer call, and tags in the buffer can be accessed with calls to GetNumberTagsInBuffer and GetTagsInBuffer.
        'Automatically detects (and defers to) 18000-6B or 18000-6C (Gen 2) protocols. 
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ReadTagMultiple)
        Dim RxRsp As MercuryRspFrame = Nothing
        NumTagsRead = 0
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(CUShort(SearchFlags))
        bw.Write(Timeout_ms)
        Cmd.SetData(bw.Data)
        ' The host waits Timeout_ms plus 400 ms. The sum is an Integer, so no UInt16 overflow
        ' occurs.
        If TxCmdRxRsp(Cmd, RxRsp, Timeout_ms + 400) Then
            If RxRsp IsNot Nothing Then
                If RxRsp.Data.Length = 1 Then
                    NumTagsRead = RxRsp.Data(0)
                End If
                ' Both None and Successful count as success for this command.
                StatusOk = (RxRsp.Status = StatusCode.None OrElse RxRsp.Status = StatusCode.Successful)
            End If
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.4.6 Read Multiple Tags With Data [ReadTagMultipleWithData]"
    Public Function ReadTagMultipleWithData(ByVal SearchFlags As AntennaSelection, _
                                            ByVal Membank As C1G2.MemoryBank, _
                                            ByVal WordPtr As UInt32, _
                                            ByVal WordCount As Byte, _
                                            ByVal Timeout_ms As UInt16, _
                                            ByRef NumTagsRead As Byte) As Boolean
        'This method searches for all tags in view for Timeout_ms milliseconds. Any RFID tags in view are read and the raw tag EPCs (truncated to 12 bytes, if present) are placed in the Tag Buffer as with the ReadTagMultiple_ms call. The Tag Buffer can be emptied with a ClearTagBuffer call, and tags in the buffer can be accessed with calls to GetNumberTagsInBuffer_ms and GetTagsInBuffer.
        'Additionally, at each backscattered response frame having the flag, the Data field is read from the RFID tags in view.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ReadTagMultipleWithData)
        Dim RxRsp As MercuryRspFrame = Nothing
        NumTagsRead = 0
        Dim bw As New Utility.ByteWriter(True)
        'Sub Opcode when reading metadata
        bw.Write(CByte(&HF0))
        'Search Flags with Read Data
        bw.Write(CUShort(SearchFlags Or AntennaSelection.READ_MULTIPLE_SEARCH_FLAGS_EMBEDDED_OP))
        bw.Write(Timeout_ms)
        bw.Write(CByte(&H0))
        bw.Write(CByte(&H0))
        bw.Write(CByte(&H0))
        bw.Write(CUShort(&H1))
        bw.Write(CByte(&H0))
        ' The memory bank byte, the 4-byte word pointer and the word count close the frame, in
        ' that order.
        bw.Write(CByte(Membank))
        bw.Write(WordPtr)
        bw.Write(WordCount)
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                ' The count is the first byte. Any further reply bytes are ignored.
                If RxRsp.Data.Length >= 1 Then
                    NumTagsRead = RxRsp.Data(0)
                End If
                StatusOk = (RxRsp.Status = StatusCode.None OrElse RxRsp.Status = StatusCode.Successful)
            End If
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.4.7 Read Multiple Tags With Tag Filter And Data [ReadTagMultipleWithTagFilterWithData]"
    ''' <summary>
    ''' The frame is the select options byte, the antenna word, the timeout and the access password,
    ''' then the filter's own frame data when it has any.
    ''' </summary>
    Public Function ReadTagMultipleWithTagFilterWithData(ByVal SearchFlags As AntennaSelection, _
                                                         ByVal TagFilter As SelectFilter, _
                                                         ByVal AccessPassword As UInt32, _
                                                         ByVal Timeout_ms As UInt16, _
                                                         ByRef NumTagsRead As Byte) As Boolean
        'This method searches for tags with TagFilter mask in view for Timeout_ms milliseconds. Any RFID tags in view
        'which match TagFilter are read and the data placed in the Tag Buffer as with the ReadTagMultiple call. The
        'Tag Buffer can be emptied with a ClearTagBuffer call, and tags in the buffer can be accessed with calls to
        'GetNumberTagsInBuffer and GetTagsInBuffer.

        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ReadTagMultipleWithTagFilterWithData)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(CByte(TagFilter.SelectOptions))
        bw.Write(CUShort(SearchFlags))

        bw.Write(Timeout_ms)
        bw.Write(AccessPassword)
        If TagFilter.HasFrameData Then
            bw.Write(TagFilter.GetDataForFrame())
        End If
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                ' An empty reply leaves NumTagsRead as passed in and returns False whatever the
                ' status.
                If RxRsp.Data.Length >= 1 Then
                    NumTagsRead = RxRsp.Data(0)
                    StatusOk = (RxRsp.Status = StatusCode.None OrElse RxRsp.Status = StatusCode.Successful)
                End If
            End If
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.4.8 Read Tag Data [ReadTagData]"
    ''' <summary>
    ''' The reply must be 3 + 2 × WordCount bytes, so 4 words need 11 bytes. The first byte is
    ''' skipped and WordCount words follow.
    ''' </summary>
    Public Function ReadTagData(ByVal MemBank As C1G2.MemoryBank, _
                                ByVal WordPointer As UInt32, _
                                ByVal WordCount As Byte, _
                                ByRef Data() As UInt16, _
                                ByVal Timeout_ms As UInt16) As Boolean
        'This method reads tag data from the associated Memory Bank and Word Pointer.
        'To read tag data from all tags in the field, the single tag in view, or the last
        'persistent tag selected via protocol-specific commands, use the single or subsequent (continuous source) command. To read from a multi-tag inventory result set, use the FromTagBuffer command.

        'Default Responses = Successful, GeneralTagError, NoTagsFound, GPIIllegalPort 
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.ReadTagData)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim bw As New Utility.ByteWriter(True)
        bw.Write(Timeout_ms)
        bw.Write(CByte(&H3))
        bw.Write(CByte(MemBank))
        bw.Write(WordPointer)
        bw.Write(WordCount)
        Cmd.SetData(bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                If RxRsp.Data.Length = (3 + (WordCount * 2)) Then
                    Dim rdr As New Utility.ByteReader(RxRsp.Data)
                    rdr.ReadByte()
                    Data = rdr.ReadUInt16Array(WordCount)
                End If
            End If
            ' When the length differs, Data is left unchanged, but the result still follows the
            ' status.
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.4.9 Get Number Tags In Buffer [GetNumberTagsInBuffer]"

    'This method gets the number of tags currently in the Tag Buffer.
    Public Function GetNumberTagsInBuffer( _
                               ByRef TagsInBuffer As Integer) As Boolean

        ' Should return Read_Index and Write_Index.
        Dim Read_Index As UInt16, Write_Index As UInt16
        Dim TagsRead As Boolean
        Read_Index = 0
        Write_Index = 0
        TagsRead = False
        TagsInBuffer = 0
        If GetNumberTagsInBuffer(Read_Index, Write_Index) Then
            ' The count is the write index minus the read index, so indexes 5 and 12 give 7.
            TagsInBuffer = Write_Index - Read_Index
            TagsRead = True
        End If
        Return TagsRead
    End Function

    ''' <summary>
    ''' The two indexes are set only from a reply of exactly 4 bytes. Otherwise the values passed in
    ''' are kept.
    ''' </summary>
    Public Function GetNumberTagsInBuffer(ByRef ReadIndex As UInt16, ByRef WriteIndex As UInt16) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetNumberTagsInBuffer)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                If RxRsp.Data.Length = 4 Then
                    Dim Br As New Utility.ByteReader(RxRsp.Data)
                    ReadIndex = Br.ReadUInt16()
                    WriteIndex = Br.ReadUInt16()
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#End Region

#End Region

#Region "page 75 GetTagsinBuffer"
    ''' <summary>
    ''' TagList is always a new list and stays empty on failure. The request is the flags word
    ''' followed by an option byte of 1.
    ''' </summary>
    Public Function GetTagsInBuffer(ByVal Flags As MetaDataFlags, _
                                    ByRef TagList As List(Of C1G2.RFIDTag)) As Boolean
        'This method returns the tags currently stored in the Tag Buffer. If metadata is to be
        'communicated (via module-enabled parameter settings in TagReadData), the metadata flags byte
        'indicates the vendor-specific subset of flags that are active. If the number of tags in the buffer is 0, the
        'length value still contains the read pointer, write pointer, and the length of the metadata flags field (0). The
        'Tag Buffer may be emptied of all entries with a Clear Tag Buffer call.

        Dim StatusOK As Boolean = False
        Dim Cmd As MercuryCmdFrame
        Dim RxRsp As MercuryRspFrame = Nothing

        Dim Rd As Utility.ByteReader
        TagList = New List(Of C1G2.RFIDTag)

        '  Create Cmd and add Read_Index and Metadata
        Cmd = New MercuryCmdFrame(MsgOpCodes.GetTagsInBuffer)

        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CUShort(Flags))
        Bw.Write(CByte(1))
        Cmd.SetData(Bw.Data)

        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                ' An empty buffer still returns this 4-byte header. It holds a 2-byte read index,
                ' a skipped byte, and a byte that caps how many records are decoded.
                If RxRsp.Data.Length >= 4 Then
                    Rd = New Utility.ByteReader(RxRsp.Data)
                    Rd.ReadUInt16()
                    Rd.ReadByte()
                    Dim TagCount As Byte = Rd.ReadByte()
                    If (TagCount >= 1) Then
                        ' The loop stops at the end of the data or at the cap, whichever comes
                        ' first.
                        While (Not Rd.EndOfData)
                            Dim tProtocolControl As UInt16
                            Dim NumBytes As Integer
                            Dim WordCount As Integer
                            Dim DataArray As UInt16()

                            Dim tag As New C1G2.RFIDTag
                            ' Per-tag fields follow the Flags that were requested, not any flags
                            ' from the reply. The request and the parse must use the same value.
                            If CUShort(Flags) And MetaDataFlags.ReadCount Then
                                tag.ReadCount = Rd.ReadByte()
                            End If
                            If CUShort(Flags) And MetaDataFlags.RSSI Then
                                tag.RSSI = Rd.ReadSByte()
                            End If
                            If CUShort(Flags) And MetaDataFlags.AntennaID Then
                                tag.SetLogicalAntenna(Rd.ReadByte())
                            End If
                            If CUShort(Flags) And MetaDataFlags.FrequencyID Then
                                ' The three frequency bytes are skipped, as in ReadTagSingle.
                                Rd.ReadBytes(3)
                            End If
                            If CUShort(Flags) And MetaDataFlags.TimeStamp Then
                                tag.TimeStamp = Rd.ReadUInt32()
                            End If
                            If CUShort(Flags) And MetaDataFlags.Phase Then
                                tag.Phase = Rd.ReadUInt16()
                            End If
                            If CUShort(Flags) And MetaDataFlags.ProtocolID Then
                                tag.ProtocolID = Rd.ReadByte()
                            End If
                            If CUShort(Flags) And MetaDataFlags.Data Then
                                tag.TagDataLength = Rd.ReadUInt16()
                                Dim tWordCount As Integer = tag.TagDataLength \ 2 ' * words ...
                                tag.TagData = Rd.ReadUInt16Array(tWordCount)
                            End If
                            If CUShort(Flags) And MetaDataFlags.GPIOStatus Then
                                tag.GPIO = Rd.ReadByte()
                            End If

                            ' number of bytes in the tag's EPC data ...
                            NumBytes = Rd.ReadUInt16()

                            tProtocolControl = Rd.ReadUInt16
                            ' The byte length includes the 2-byte PC word, so 14 gives 6 EPC words
                            ' after the PC.
                            WordCount = (NumBytes - 2) \ 2

                            ' Now, Just need to read Wordcount words.
                            DataArray = Rd.ReadUInt16Array(WordCount)

                            tag.EPCData = EPCGlobal.TDS.EPCEncodingFactory.Create(tProtocolControl, DataArray)
                            ' Each record ends with its 2-byte CRC.
                            tag.EPCCRC = Rd.ReadUInt16

                            TagList.Add(tag)
                            If TagList.Count >= TagCount Then
                                Exit While
                            End If
                        End While
                    End If
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function


#Region "5.4.18 Write Memory Bank [C1G2WriteMemoryBank]"
    ''' <summary>
    ''' Bank must be a defined MemoryBank value, or this throws before any frame is built. The frame
    ''' is the timeout, select options, word pointer, bank and access password, then optional filter
    ''' data, then the words.
    ''' </summary>
    Public Function C1G2WriteMemoryBank(ByVal WordPointer As UInt32, _
                                        ByVal Bank As C1G2.MemoryBank, _
                                        ByVal AccessPassword As UInt32, _
                                        ByVal TagFilter As SelectFilter, _
                                        ByVal Data() As UInt16, _
                                        ByVal Timeout_ms As UInt16) As Boolean
        'This method writes a stream of words over the air.

        If Not [Enum].IsDefined(GetType(C1G2.MemoryBank), Bank) Then
            Throw New System.ArgumentOutOfRangeException("Bank", "Value of memory bank is invalid.")
        End If
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.C1G2WriteMemoryBank)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter()
        Bw.Write(Timeout_ms)
        Bw.Write(CByte(TagFilter.SelectOptions))
        Bw.Write(WordPointer)
        Bw.Write(CByte(Bank))
        Bw.Write(AccessPassword)
        If TagFilter.HasFrameData Then
            Bw.Write(TagFilter.GetDataForFrame())
        End If
        Bw.Write(Data)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

    ''' <summary>
    ''' This overload writes a zero timeout and zero select options, so no filter data follows the
    ''' password.
    ''' </summary>
    Public Function C1G2WriteMemoryBank(ByVal WordPointer As UInt32, _
                              ByVal Bank As C1G2.MemoryBank, _
                              ByVal AccessPassword As UInt32, _
                              ByVal Data() As UInt16) As Boolean
        'This method writes a stream of words over the air.

        If Not [Enum].IsDefined(GetType(C1G2.MemoryBank), Bank) Then
            Throw New System.ArgumentOutOfRangeException("Bank", "Value of memory bank is invalid.")
        End If
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.C1G2WriteMemoryBank)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter()
        Bw.Write(CUShort(0))
        Bw.Write(CByte(0))
        Bw.Write(WordPointer)
        Bw.Write(CByte(Bank))
        Bw.Write(AccessPassword)
        Bw.Write(Data)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

    ''' <summary>
    ''' The host waits Timeout_ms plus 550 ms. A Timeout_ms above 64985 makes CUShort throw
    ''' OverflowException.
    ''' </summary>
    Public Function C1G2WriteTagEPC(ByVal EPCData() As UInt16, _
                                    ByVal Timeout_ms As UInt16) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.C1G2WriteTagEPC)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter()
        Bw.Write(Timeout_ms)
        Bw.Write(CUShort(0))
        Bw.Write(EPCData)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp, CUShort(Timeout_ms + 550)) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

    ''' <summary>
    ''' The frame is a zero timeout word, the select options, the kill password and a zero task
    ''' byte, then filter data if any. A killed Gen2 tag cannot be recovered.
    ''' </summary>
    Public Function C1G2KillTag(ByVal KillPassword As UInt32, ByVal TagFilter As SelectFilter) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.C1G2KillTag)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter()
        Bw.Write(CUShort(0))
        Bw.Write(CByte(TagFilter.SelectOptions))
        Bw.Write(KillPassword)
        Bw.Write(CByte(0)) 'Task
        If TagFilter.HasFrameData Then
            Bw.Write(TagFilter.GetDataForFrame())
        End If
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

#Region "5.4.20 Lock Tag Memory [C1G2LockTag "

    ''' <summary>
    ''' Zero select options throws before anything is sent, so every lock carries a filter
    ''' selection. MaskBits chooses which lock fields change and ActionBits gives their new values.
    ''' </summary>
    Public Function C1G2LockTag(ByVal AccessPassword As UInt32, _
                                ByVal MaskBits As UInt16, _
                                ByVal ActionBits As UInt16, _
                                ByVal TagFilter As SelectFilter, _
                                ByVal Timeout_ms As UInt16) As Boolean

        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.C1G2LockTag)
        Dim RxRsp As MercuryRspFrame = Nothing
        If CByte(TagFilter.SelectOptions) = 0 Then
            Throw New Exception("MercuryComm.C1G2LockTag requires a valid SelectOptions")
        End If
        Dim Bw As New Utility.ByteWriter()
        Bw.Write(Timeout_ms)
        Bw.Write(CByte(TagFilter.SelectOptions))
        Bw.Write(AccessPassword)
        Bw.Write(MaskBits)
        Bw.Write(ActionBits)
        If TagFilter.HasFrameData Then
            Bw.Write(TagFilter.GetDataForFrame())
        End If
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function


#End Region
#End Region

#Region " 5.5 Persistent Configuration Commands "

#Region "5.5.2 Set Single Tag Antenna Port [SetSingleTagAntennaPort]"
    ''' <summary>
    ''' The option byte 0 marks the single-tag port pair.
    ''' </summary>
    Public Function SetSingleTagAntennaPort(ByVal TxPort As Antennas, _
                                            ByVal RxPort As Antennas) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetSingleTagAntennaPort)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(0)) 'Single Tag Port Should be 0
        Bw.Write(CByte(TxPort))
        Bw.Write(CByte(RxPort))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = RxRsp.Status = StatusCode.Successful
        End If

        Return StatusOk
    End Function

#End Region

#Region " 5.5.3 Set Multiple Tag Antenna Port [SetMultiTagAntennaPort] "

    ''' <summary>
    ''' The option byte 1 marks the multi-tag port pair.
    ''' </summary>
    Public Function SetMultiTagAntennaPort(ByVal TxPort As Antennas, _
                                           ByVal RxPort As Antennas) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetMultiTagAntennaPort)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(1)) 'Multiple Tag Port Should be 1
        Bw.Write(CByte(TxPort))
        Bw.Write(CByte(RxPort))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = RxRsp.Status = StatusCode.Successful
        End If
        Return StatusOk

    End Function

#End Region

    ' 5.5.4 Set Multiple Antenna Search Configurations [SetMultiAntennaSearchConfigurations]()
    Public Function SetMultiAntennaSearchConfigurations(ByVal LogicalAnts As List(Of LogicalAntenna)) As Boolean
        Dim StatusOK As Boolean
        Dim Cmd As MercuryCmdFrame
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As Utility.ByteWriter

        StatusOK = False
        Cmd = New MercuryCmdFrame(MsgOpCodes.SetMultiAntennaSearchConfigurations)

        ' A Nothing or empty list returns False without sending anything.
        If LogicalAnts Is Nothing OrElse LogicalAnts.Count < 1 Then Return False

        Bw = New Utility.ByteWriter(True)

        'Configuration option byte
        Bw.Write(CByte(2))
        ' One Tx/Rx pair is written per logical antenna, in list order, after option byte 2.
        For Each LogAnt As LogicalAntenna In LogicalAnts
            Bw.Write(LogAnt.TxAntenna)
            Bw.Write(LogAnt.RxAntenna)
        Next
        Cmd.SetData(Bw.Data)

        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOK = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOK
    End Function

#Region "5.5.6 Set Read Tx Power [SetReadTxPower]"
    'This method persistently sets the transmit power level for RFID read operations in hundredths of dBm at the antenna port during reads.
    Public Function SetReadTxPower(ByVal TxPower_cdBm As UInt16) As Boolean
        ' The unit is hundredths of dBm, so 2500 means 25.00 dBm. The value is sent unchecked.
        ' MinTxPower_dBm and MaxTxPower_dBm times 100 convert those limits to this unit.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetReadTxPower)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(TxPower_cdBm)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.5.7 Set Write Tx Power [SetWriteTxPower]"
    'This method persistently sets the transmit power level for RFID tag write operations in hundredths of dBm at the antenna port during write operations. This parameter is set to maximum by default at the factory.

    Public Function SetWriteTxPower(ByVal TxPower_cdBm As UInt16) As Boolean
        ' The unit is hundredths of dBm, as with the read power. The value is sent unchecked.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetWriteTxPower)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(TxPower_cdBm)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.5.9 Set Current Tag Protocol [SetCurrentTagProtocol]"
    'This method persistently sets the current tag protocol.
    Public Function SetCurrentTagProtocol(ByVal CurrentProtocol As UInt16) As Boolean
        ' The protocol goes out as a 2-byte value.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetCurrentTagProtocol)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CurrentProtocol)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.5.10 Set Frequency Hop Table [SetFrequencyHopTable]"

    'This method persistently sets the frequency hop table to be used.
    Public Function SetFrequencyHopTable(ByVal HopTable() As UInt32) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetFrequencyHopTable)
        Dim RxRsp As MercuryRspFrame = Nothing

        ' Only the upper bound of 256 entries is checked here. A Nothing table throws
        ' NullReferenceException at Length. Each entry is written as 4 bytes.
        If HopTable.Length > 256 Then
            Throw New ArgumentOutOfRangeException("HopTable", "HopTable must be length of 1 to 256.")
        End If

        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(HopTable)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = RxRsp.Status = StatusCode.Successful
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.5.11 Set Regulatory Hop Time [SetRegulatoryHopTime]"
    'This method persistently sets the maximum (and minimum) amount of time for dwell on a particular channel within the hop table.
    Public Function SetRegulatoryHopTime(ByVal RegulatoryHopTime_ms As UInt32) As Boolean
        ' The frame is option byte 0 followed by the dwell time in ms as a 4-byte value.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetRegulatoryHopTime)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        'Configuration option byte
        Bw.Write(CByte(0))
        Bw.Write(RegulatoryHopTime_ms)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.5.13 Set User GPOutputs [SetUserGPOutputs]"
    'This method persistently sets the state of a user’s GPO pins. The system reset states for these values are output 2 high true (enabled) and output 1 low (disabled).
    Public Function SetUserGPOutputs(ByVal Output As GPOutput, ByVal Value As Boolean) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetUserGPOutputs)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(Output))
        Bw.Write(Value)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

    ''' <summary>
    ''' Outputs is set only from a reply of exactly two bytes, one per pin.
    ''' </summary>
    Public Function GetUserGPOutputs(ByRef Outputs() As Boolean) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetUserGPOutputs)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing AndAlso RxRsp.Data.Length = 2 Then
                Dim br As New Utility.ByteReader(RxRsp.Data)
                Outputs = New Boolean(1) {}
                Outputs(0) = br.ReadBoolean
                Outputs(1) = br.ReadBoolean
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.5.X Set Reagion"
    ''' <summary>
    ''' The region goes out as a single byte. It is not checked against mAvailableRegions here.
    ''' </summary>
    Public Function SetCurrentRegion(ByVal Region As RegionCodes) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetCurrentRegion)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(Region))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function
#End Region

#Region "5.5.15 Set Power Mode [SetPowerMode]"
    'This method persistently sets the power mode of the device.
    Public Function SetPowerMode(ByVal PMode As PowerMode) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetPowerMode)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        'Power mode decimal value
        Bw.Write(CByte(PMode))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.5.16 Set User Mode [SetUserMode]"
    'This method persistently sets the user mode of the device. User mode defines whether or not the reader should periodically display firmware version number and date or be silent on power-on.
    Public Function SetUserMode(ByVal Mode As UserMode) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetUserMode)
        Dim RxRsp As MercuryRspFrame = Nothing
        ' Unknown is a read-side value only, so it is rejected before sending.
        If Mode = UserMode.Unknown Then
            Throw New ArgumentException("User Mode cannot be set to unknown.", "Mode")
        End If
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(Mode))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.5.17 Set Reader Configuration [SetReaderConfiguration]"
    Public Function SetReaderConfiguration(ByVal ConfigCode As ReaderConfigCode, ByVal Value As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetReaderConfiguration)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        'This is "configuration option" byte of 0
        'then a byte of which readConfiguration to change
        Bw.Write(CByte(&H0))
        Bw.Write(CByte(ConfigCode))
        Bw.Write(Value)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.5.18 Set Protocol Configuration [SetProtocolConfiguration]"
    Public Function SetProtocolConfiguration(ByVal Protocol As ProtocolValue, _
                                             ByVal Parameter As Byte, _
                                             ByVal ParamOption As Byte?, _
                                             ByVal Value As Byte?) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.SetProtocolConfiguration)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        'Decimal value of requested protcol
        Bw.Write(CByte(Protocol))
        'Parameter Code
        Bw.Write(Parameter)
        'Param option (if Set Protocol Config cmd dictates it)
        If ParamOption.HasValue Then Bw.Write(ParamOption.Value)
        'Value (if Set protocol config cmd dictates it)
        If Value.HasValue Then Bw.Write(Value.Value)
        ' Optional parts are appended only when they have a value, so the frame is 2, 3 or 4
        ' bytes. A Value without a ParamOption lands in the option position.
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region
#End Region

#Region "5.6 Persistent Configuration Retrieval Commands"

#Region "5.6.2 Get Hardware Version [GetHardwareVersion]"
    Public Function GetHardwareVersion(ByVal Flags As Byte, ByRef Data() As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetHardwareVersion)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        'Reserved Should be about 0x5 (ARGOS) not 0x1(Defaults to IMPINJ_XR500)
        Bw.Write(CByte(&H5))
        Bw.Write(Flags)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            ' Data gets the raw reply whenever a frame arrives, even one with an error status.
            Data = RxRsp.Data
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

    Public Function GetSerialNumber(ByRef SerialNumber As String) As Boolean
        Dim StatusOk As Boolean = False
        Dim RxData() As Byte = Nothing
        Dim RecordLen As Byte
        SerialNumber = Nothing
        ' The first reply byte is the record length and exactly that many bytes must follow,
        ' decoded as UTF-8. A length of 10 needs an 11-byte reply.
        If GetHardwareVersion(&H2, RxData) AndAlso RxData.Length > 0 Then
            RecordLen = RxData(0)
            If RxData.Length = RecordLen + 1 Then
                SerialNumber = Encoding.UTF8.GetString(Utility.ArrayEx.GetSubset(RxData, 1, RecordLen))
                StatusOk = True
            End If
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.6.3 Get Antenna Configuration [GetAntennaConfiguration]"
    Public Function GetAntennaConfiguration(ByVal TxPort As Antennas, ByVal RxPort As Antennas) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetAntennaConfiguration)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(&H1)) 'Parameter , Multi-Search
        Bw.Write(CByte(TxPort))
        Bw.Write(CByte(RxPort)) ' Read From Antenna
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            ' The result is the status only. No configuration data is returned.
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.4 Get Read Tx Power [GetReadTxPower]"
    Public Function GetReadTxPower(ByRef TxPower_cdBm As UInt16) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetReadTxPower)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(&H0))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing Then
                ' Only a 3-byte reply is decoded: an option byte followed by the power word.
                If RxRsp.Data.Length = 3 Then
                    Dim Br As New Utility.ByteReader(RxRsp.Data)
                    'Response Option value
                    Dim respVal As Byte = Br.ReadByte()
                    TxPower_cdBm = Br.ReadUInt16
                    If respVal = &H1 Then
                        Br.ReadUInt16()
                        Br.ReadUInt16()
                    End If
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.5 Get Write Tx Power [GetWriteTxPower]"
    'This method retrieves the persistent transmit power setting for RFID write operations in hundredths of dBm at the antenna port.
    Public Function GetWriteTxPower(ByRef TxPower_cdBm As UInt16) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetWriteTxPower)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(&H0)) 'Config Byte
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            ' A longer reply is also accepted. When the option byte is 1, two more words are read
            ' and dropped.
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length >= 3 Then
                Dim Br As New Utility.ByteReader(RxRsp.Data)
                'Response Option value
                Dim respVal As Byte = Br.ReadByte()
                TxPower_cdBm = Br.ReadUInt16
                If respVal = &H1 Then
                    Br.ReadUInt16()
                    Br.ReadUInt16()
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.7 Get Current Tag Protocol [GetCurrentTagProtocol]"
    'This method retrieves the current tag protocol.
    Public Function GetCurrentTagProtocol(ByRef CurrentProtocol As ApplicationProtocol) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetCurrentTagProtocol)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing Then
                If RxRsp.Data.Length = 2 Then
                    Dim Br As New Utility.ByteReader(RxRsp.Data)
                    ' The protocol is a 2-byte word, and only a reply of exactly 2 bytes is
                    ' decoded.
                    CurrentProtocol = CType(Br.ReadUInt16(), ApplicationProtocol)
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

#End Region

#Region "5.6.8 Get Frequency Hop Table [GetFrequencyHopTable]"

    Public Function GetFrequencyHopTable(ByRef HopTable() As UInt32) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetFrequencyHopTable)
        Dim RxRsp As MercuryRspFrame = Nothing
        HopTable = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing Then
                Dim Br As New Utility.ByteReader(RxRsp.Data)
                ' Entries number the reply length divided by 4, so 12 bytes give 3 channels.
                ' Leftover bytes short of 4 are ignored. HopTable stays Nothing when no frame
                ' arrives.
                HopTable = Br.ReadUInt32Array(RxRsp.Data.Length \ 4)
            End If

            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk

    End Function

#End Region

#Region "5.6.9 Get Regulatory Hop Time [GetRegulatoryHopTime]"

    Public Function GetRegulatoryHopTime(ByRef RegulatoryHopTime_ms As UInt32) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetRegulatoryHopTime)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(0))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso _
                RxRsp.Data.Length = 5 Then
                Dim rdr As New Utility.ByteReader(RxRsp.Data)
                ' The option byte is skipped. Only a 5-byte reply is decoded.
                rdr.ReadByte()
                RegulatoryHopTime_ms = rdr.ReadUInt32()
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function

#End Region

#Region "5.6.10 Get User GPInputs [GetUserGPINputs]"

    Public Function GetUserGPInputs(ByRef Input1 As Boolean, ByRef Input2 As Boolean) As Boolean
        'This method gets the current state of a user’s GPI pins.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetUserGPInputs)
        Dim RxRsp As MercuryRspFrame = Nothing
        ' Both inputs start False, so a failed read reports both as low.
        Input1 = False
        Input2 = False
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If RxRsp IsNot Nothing AndAlso RxRsp.Data.Length = 2 Then
                Dim br As New Utility.ByteReader(RxRsp.Data)
                Input1 = br.ReadBoolean
                Input2 = br.ReadBoolean
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

#End Region

#Region "5.6.11 Get Current Region [GetCurrentRegion]"
    Public Function GetCurrentRegion(ByRef Region As RegionCodes) As Boolean
        'This method retrieves the value of CurrentRegion.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetCurrentRegion)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso _
                RxRsp.Data.Length = 1 Then
                ' The region code is one byte. Any other reply length leaves Region unchanged.
                Region = CType(RxRsp.Data(0), RegionCodes)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.13 Get Power Mode [GetPowerMode]"

    Public Function GetPowerMode(ByRef PMode As PowerMode) As Boolean
        'This method retrieves the value of CurrentPowerMode.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetPowerMode)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length = 1 Then
                ' The power mode is one byte. Any other reply length leaves PMode unchanged.
                PMode = CType(RxRsp.Data(0), PowerMode)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.14 Get User Mode [GetUserMode]"
    ' Read and display the User Mode from a connected Reader
    Public Function GetUserMode(ByRef Mode As UserMode) As Boolean
        'This method retrieves the persistent user mode of the device. User mode defines whether or not the reader should periodically display firmware version number and date or be silent on power-on.

        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetUserMode)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length = 1 Then
                ' The user mode is one byte. Any other reply length leaves Mode unchanged.
                Mode = CType(RxRsp.Data(0), UserMode)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function
#End Region

#Region "5.6.15 Get Reader Configuration [GetReaderConfiguration]"
    Public Function GetReaderConfiguration(ByVal ConfigCode As ReaderConfigCode, _
                                      ByRef Value As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetReaderConfiguration)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(&H0))
        Bw.Write(CByte(ConfigCode))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length = 1 Then
                '1 byte RO_CODE if Cmd was for RO Code
                Value = RxRsp.Data(0)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.6.16 Get Protocol Configuration [GetProtocolConfiguration]"
    Public Function GetProtocolConfiguration(ByVal Protocol As ProtocolValue, _
                                             ByVal Parameter As Byte, _
                                             ByRef Value As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetProtocolConfiguration)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(Protocol))
        Bw.Write(Parameter)
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length = 1 Then
                ' Value is set only from a one-byte reply.
                Value = RxRsp.Data(0)
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If

        Return StatusOk
    End Function

#End Region

#Region "5.6.19 Get Reader Statistics [GetReaderStatistics]"
    Public Function GetReaderStatistics(ByVal RequestedStatFlag As StatisticsFlag, _
                                        ByRef Value As Byte) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetReaderStatistics)
        Dim RxRsp As MercuryRspFrame = Nothing
        Dim Bw As New Utility.ByteWriter(True)
        Bw.Write(CByte(&H0))
        Bw.Write(CByte(RequestedStatFlag))
        Cmd.SetData(Bw.Data)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            ' The result is the status only. The reply data is not read.
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOK
    End Function

#End Region


#End Region

#Region "5.7 Non-Persistent Configuration Commands and Information"

#Region "5.7.1 Get Available Protocols [GetAvailableProtocols]"

    Public Function GetAvailableProtocols(ByRef AvailableProtocols() As ApplicationProtocol) As Boolean
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetAvailableProtocols)
        Dim RxRsp As MercuryRspFrame = Nothing
        AvailableProtocols = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length >= 2 Then
                Dim Rd As New Utility.ByteReader(RxRsp.Data)
                ' Each protocol is a 2-byte word. An odd trailing byte is ignored.
                AvailableProtocols = CType(Rd.ReadUInt16Array(RxRsp.Data.Length \ 2), ApplicationProtocol())
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.7.2 Get Available Regions [GetAvailableRegions]"
    Public Function GetAvailableRegions(ByRef AvailableRegions As List(Of RegionCodes)) As Boolean
        'This method retrieves the list of regions the reader supports.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetAvailableRegions)
        Dim RxRsp As MercuryRspFrame = Nothing
        ' This is always a new list and stays empty on failure, so callers never get Nothing.
        AvailableRegions = New List(Of RegionCodes)
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing AndAlso RxRsp.Data.Length >= 2 Then
                ' Each reply byte is one region code. A one-byte reply is treated as empty.
                For Each Region As RegionCodes In RxRsp.Data
                    AvailableRegions.Add(Region)
                Next
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#Region "5.7.3 Get Current Temperature [GetCurrentTemperature]"
    Public Function GetCurrentTemperature(ByRef TempDegreesC As Byte) As Boolean
        'This method retrieves the current internal temperature of the module in degrees Celsius.
        Dim StatusOk As Boolean = False
        Dim Cmd As New MercuryCmdFrame(MsgOpCodes.GetCurrentTemperature)
        Dim RxRsp As MercuryRspFrame = Nothing
        If TxCmdRxRsp(Cmd, RxRsp) Then
            If Not RxRsp Is Nothing Then
                If RxRsp.Data.Length = 1 Then
                    ' The temperature is one unsigned byte. Any other reply length leaves
                    ' TempDegreesC unchanged.
                    TempDegreesC = RxRsp.Data(0)
                End If
            End If
            StatusOk = (RxRsp.Status = StatusCode.Successful)
        End If
        Return StatusOk
    End Function
#End Region

#End Region

End Class

End Namespace
