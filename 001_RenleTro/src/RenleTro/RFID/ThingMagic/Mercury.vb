' Builds and parses the framed byte protocol of an RFID reader module and runs it over a serial or
' Ethernet byte stream. Every frame is 0xFF, a data-length byte, a command byte, a 16-bit status
' for replies only, the data, and a CRC-16 over everything after the 0xFF. MercuryProtocol
' collects incoming bytes in mRx, and DataRxCallback cuts them into reply frames with
' MercuryFrame.Parse, queuing each one for RxResponse. TxCommand writes a command frame to the
' stream, so Connect, ConnectEthernet or ConnectSerial must run first. The Misc module adds
' transmit-power limits and hex-text helpers.
Imports RenleTro.Utility
Imports System.Threading
Imports RenleTro.RFID.ThingMagic.Mercury_Enums

Namespace RenleTro.RFID.ThingMagic

    ''' <summary>
    ''' Power limits per module variant, in hundredths of a dBm (cdBm) and in dBm; each pair agrees,
    ''' for example 2300 cdBm and 23 dBm.
    ''' </summary>
    Public Module Misc
        Public Const MinTxPower_cdBm_M5eC As UShort = 1000
        Public Const MaxTxPower_cdBm_M5eC As UShort = 2300
        Public Const MinTxPower_cdBm_M5e As UShort = 500
        Public Const MaxTxPower_cdBm_M5e As UShort = 3000
        Public Const MinTxPower_cdBm_M6e As UShort = 500
        Public Const MaxTxPower_cdBm_M6e As UShort = 3000
        Public Const MinTxPower_cdBm_M6e_Micro As UShort = 0
        Public Const MaxTxPower_cdBm_M6e_Micro As UShort = 3000
        Public Const MinTxPower_cdBm_M6e_Nano As UShort = 0
        Public Const MaxTxPower_cdBm_M6e_Nano As UShort = 2700
        ''' <summary>
        ''' The unsuffixed limits repeat the M5eC values, 1000..2300 cdBm and 10..23 dBm.
        ''' </summary>
        Public Const MinTxPower_cdBm As UShort = 1000
        Public Const MaxTxPower_cdBm As UShort = 2300
        Public Const MinTxPower_dBm As Double = 10
        Public Const MaxTxPower_dBm As Double = 23
        Public Const MinTxPower_dBm_M5e As Double = 5
        Public Const MaxTxPower_dBm_M5e As Double = 30
        Public Const MinTxPower_dBm_M5eC As Double = 10
        Public Const MaxTxPower_dBm_M5eC As Double = 23
        Public Const MinTxPower_dBm_M6e As Double = 5
        Public Const MaxTxPower_dBm_M6e As Double = 30
        Public Const MinTxPower_dBm_M6e_Micro As Double = 0
        Public Const MaxTxPower_dBm_M6e_Micro As Double = 30
        Public Const MinTxPower_dBm_M6e_Nano As Double = 0
        Public Const MaxTxPower_dBm_M6e_Nano As Double = 27

        ''' <summary>
        ''' The bounds come from two different variants, so the accepted range is 1000..2700
        ''' inclusive: 2500 gives True, 900 and 2800 give False.
        ''' </summary>
        Public Function IsValidRFPower(ByVal RFPower_cdBm As UShort) As Boolean
            Return MinTxPower_cdBm_M5eC <= RFPower_cdBm AndAlso RFPower_cdBm <= MaxTxPower_cdBm_M6e_Nano
        End Function

        ''' <summary>
        ''' Same mix of bounds in dBm, 10..27 inclusive: 27.0 gives True and 27.5 gives False.
        ''' </summary>
        Public Function IsValidRFPower(ByVal RFPower_dBm As Double) As Boolean
            Return MinTxPower_dBm_M5eC <= RFPower_dBm AndAlso RFPower_dBm <= MaxTxPower_dBm_M6e_Nano
        End Function

        ''' <summary>
        ''' Hex text to bytes, two digits a byte. Anything that is not a hex digit, such as the ':'
        ''' or '-' between pairs, is skipped; an odd digit count takes a leading 0.
        ''' </summary>
        Public Function HexStringToByteArray(ByVal Hex As String) As Byte()
            ' Uri.IsHexDigit keeps only 0-9, a-f and A-F. For example, "0A:1b-C" leaves "0A1bC",
            ' which has an odd length, so it becomes "00A1bC" and gives the bytes 00 A1 BC. A null
            ' Hex throws from Where.
            Dim Digits As String = New String(Hex.Where(AddressOf Uri.IsHexDigit).ToArray())
            If Digits.Length Mod 2 = 1 Then Digits = "0" & Digits
            ' Bytes(n - 1) declares n elements, so text with no hex digits gives Bytes(-1), an
            ' empty array.
            Dim Bytes(Digits.Length \ 2 - 1) As Byte
            For i As Integer = 0 To Bytes.Length - 1
                Bytes(i) = Convert.ToByte(Digits.Substring(i * 2, 2), 16)
            Next
            Return Bytes
        End Function

        ''' <summary>
        ''' Hex text to big-endian words, four digits a word, separators skipped as above.
        ''' </summary>
        Public Function HexStringToUInt16Array(ByVal Hex As String) As UInt16()
            Dim Bytes() As Byte = HexStringToByteArray(Hex)
            ' Prepends a zero byte when the byte count is odd so the words stay aligned. For
            ' example, "123456" gives the bytes 12 34 56, which become 00 12 34 56 and are read as
            ' two words.
            If Bytes.Length Mod 2 = 1 Then Bytes = New Byte() {0}.Concat(1, Bytes, Bytes.Length)
            Return New ByteReader(Bytes).ReadUInt16Array(Bytes.Length \ 2)
        End Function

    End Module

    ''' <summary>
    ''' Version and capability fields reported by the reader.
    ''' </summary>
    Public Class ReaderInformation
        Public ReadOnly Property ApplicationFWVersionString As String
            Get
                Return ApplicationFWVersion.ToString("X8").Insert(6, ".").Insert(4, ".").Insert(2, ".")
            End Get
        End Property
        Public HardwareVersion As UInt32
        Public ApplicationFWDate As DateTime
        Public ApplicationFWVersion As UInt32
        Public BootloaderVersion As String
        Public SupportedProtocols As UInt32
        Public ReadOnly Property AppFWVersion As Version
            Get
                Return New Version(ApplicationFWVersion >> 24 And 255, ApplicationFWVersion >> 16 And 255, ApplicationFWVersion >> 8 And 255, ApplicationFWVersion And 255)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A tag selection filter plus the encoding of its fields into the data of a command frame.
    ''' </summary>
    Public Class SelectFilter
        Public SelectOptions As SelectContents
        Public SelectInvert As Boolean
        Public SelectExtendedData As Boolean
        Public SelectAddress As UInt32
        Public SelectDataLength As UInt16
        Public SelectData() As Byte

        ''' <summary>
        ''' Folds the two flags into the option byte: invert adds 128 and extended data adds 64. The
        ''' content kind stays in the low bits, which GetDataForFrame recovers with And 31.
        ''' </summary>
        Sub New(ByVal Options As SelectContents, ByVal InvertFlag As Boolean, ByVal ExtendedDataFlag As Boolean, ByVal Address As UInt32, ByVal DataLen As UInt16, ByVal Data() As Byte)
            SelectInvert = InvertFlag
            SelectExtendedData = ExtendedDataFlag
            SelectAddress = Address
            SelectDataLength = DataLen
            SelectData = ArrayEx.Clone(Data)

            Dim OptionByte As Byte = CByte(Options)
            If SelectInvert Then OptionByte += 128
            If SelectExtendedData Then OptionByte += 64
            SelectOptions = CType(OptionByte, SelectContents)
        End Sub

        ''' <summary>
        ''' DataLen arrives as a Byte, so this overload and the next one can never describe more
        ''' than 255 data bytes.
        ''' </summary>
        Sub New(ByVal Options As SelectContents, ByVal InvertFlag As Boolean, ByVal Address As UInt32, ByVal DataLen As Byte, ByVal Data() As Byte)
            Me.New(Options, InvertFlag, False, Address, DataLen, Data)
        End Sub

        Sub New(ByVal Options As SelectContents, ByVal Address As UInt32, ByVal DataLen As Byte, ByVal Data() As Byte)
            Me.New(Options, False, False, Address, DataLen, Data)
        End Sub

        ''' <summary>
        ''' The default filter uses the TAG kind with no flags, address 0 and no data, so
        ''' HasFrameData is False.
        ''' </summary>
        Sub New()
            Me.New(SEL_CONTENTS_TAG, False, False, 0, 0, Nothing)
        End Sub

        ''' <summary>
        ''' Compares the whole option value, flag bits included, so an EPC or TAG filter with the
        ''' invert or extended bit set reports True.
        ''' </summary>
        Public ReadOnly Property HasFrameData As Boolean
            Get
                If SelectOptions = SEL_CONTENTS_EPC OrElse SelectOptions = SEL_CONTENTS_TAG Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property
        Public Function GetDataForFrame() As Byte()
            Dim MsgWrt As New ByteWriter
            ' Masking with 31 drops the invert (128) and extended (64) bits, which leaves only the
            ' content kind.
            Select Case CUInt(SelectOptions) And 31
                Case SEL_CONTENTS_EPC, SEL_CONTENTS_TAG, SEL_CONTENTS_USER, SEL_CONTENTS_RESERVE, SelectContents.ByTIDMemoryBank, SelectContents.ByEPCMemoryBank
                    ' The layout is [UInt32 address, except for EPC][length][data].
                    If (CUInt(SelectOptions) And 31) <> SEL_CONTENTS_EPC Then
                        MsgWrt.Write(SelectAddress)
                    End If

                    ' With the extended flag set the length is written as a UInt16; without it the
                    ' length must fit in a Byte, and a value above 255 fails the conversion.
                    If SelectExtendedData Then
                        MsgWrt.Write(SelectDataLength)
                    Else
                        MsgWrt.Write(CType(SelectDataLength, Byte))
                    End If
                    MsgWrt.Write(SelectData)
                ' The ANYOFRANGE and INVALID kinds, and any kind not listed, write nothing, so the
                ' method returns an empty array.
                Case SEL_CONTENTS_ANYOFRANGE

                Case SEL_CONTENTS_INVALID

            End Select
            Return MsgWrt.Data

        End Function
    End Class

    ''' <summary>
    ''' This is used to combine antenna port number with direction
    ''' 5.10.6.2.16    Logical Antenna 
    ''' Variant format (1 byte to variable byte). Bits 7-4 contain the logical port number and are bit-packed. Bits 3-0 indicate transmit and/or receive. If both bits are ‘1’, then the port is bidirectional.
    ''' When using the M5e for reading, the ?s is specified as numbers 1 through 4. Bits 7 through 4 controls the logical number of the respective antenna. The format of the returned value 0x31, 0x42, 0x53... (represents trx, 1tx2rx, 2tx1rx, 3tx3rx, 4tx4rx)
    ''' For the M5e, up to 4 read points can be specified at any given time. 
    ''' </summary>
    Public Class LogicalAntenna
        ''' <summary>
        ''' Transmit and receive ports of one logical antenna; the single-argument constructor sets
        ''' both to the same port, which makes the antenna monostatic.
        ''' </summary>
        Public TxAntenna As Byte
        Public RxAntenna As Byte

        Public Sub New(ByVal MonostaticAntenna As Byte)
            TxAntenna = MonostaticAntenna
            RxAntenna = MonostaticAntenna
        End Sub

        Public Sub New(ByVal TxAnt As Byte, ByVal RxAnt As Byte)
            TxAntenna = TxAnt
            RxAntenna = RxAnt
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Rx:{0} Tx:{1}", RxAntenna, TxAntenna)
        End Function

    End Class

    ''' <summary>
    ''' One protocol frame, used both for outgoing commands and for parsed replies.
    ''' </summary>
    Public Class MercuryFrame
        Const SOF As Byte = &HFF
        Const ADR As Byte = 5
        Const HEADER_BYTE_COUNT As Byte = 7
        Const TRLR As Byte = &HFF

        'Note this class is also used for reads
        Protected mStatusAvailable As Boolean
        Protected mCmdCode As Byte
        ''' <summary>
        ''' The status is written and counted only when mStatusAvailable is True, which holds for
        ''' frames built with a Status argument and for replies parsed with IsReply.
        ''' </summary>
        Protected mStatus As UInt16
        Protected mData() As Byte

        ''' <summary>
        ''' Passes 0US so the status overload runs; Parse then overwrites mStatusAvailable, mCmdCode
        ''' and mData on the instance it creates this way.
        ''' </summary>
        Protected Sub New()
            Me.New(CMD_RESET, 0US)
        End Sub

        Protected Sub New(ByVal CmdCode As Byte)
            Me.New(CmdCode, New Byte() {})
        End Sub

        ''' <summary>
        ''' Frames built without a Status carry no status bytes, which is the command form; the
        ''' overloads that take a Status build the reply form.
        ''' </summary>
        Protected Sub New(ByVal CmdCode As Byte, ByVal Data() As Byte)
            Initialize(False, CmdCode, 0, Data)
        End Sub

        Protected Sub New(ByVal CmdCode As Byte, ByVal Status As UInt16)
            Me.New(CmdCode, Status, New Byte() {})
        End Sub

        Protected Sub New(ByVal CmdCode As Byte, ByVal Status As UInt16, ByVal Data() As Byte)
            Initialize(True, CmdCode, Status, Data)
        End Sub

        ''' <summary>
        ''' Copies every field, including the status flag, so wrapping a parsed reply in
        ''' MercuryCmdFrame still leaves the status in its wire bytes.
        ''' </summary>
        Protected Sub New(ByVal Frame As MercuryFrame)
            Initialize(Frame.mStatusAvailable, Frame.mCmdCode, Frame.mStatus, Frame.mData)
        End Sub

        Protected Sub Initialize(ByVal StatusCodeAvailable As Boolean, ByVal CmdCode As Byte, ByVal Status As UInt16, ByVal Data As Byte())
            mStatusAvailable = StatusCodeAvailable
            mCmdCode = CmdCode
            mStatus = Status
            SetData(Data)
        End Sub

        ''' <summary>
        ''' The CRC covers the length, command, status and data bytes but not the leading 0xFF. For
        ''' example, command 0x03 with no data gives the body 00 03 and the wire bytes FF 00 03
        ''' followed by the CRC of those two bytes. The length byte fails for data longer than 255
        ''' bytes.
        ''' </summary>
        Public Function GetFrameBytes() As Byte()
            Dim MsgWrt As New ByteWriter
            MsgWrt.Write(CType(mData.Length, Byte))
            MsgWrt.Write(mCmdCode)
            If mStatusAvailable Then MsgWrt.Write(mStatus)
            MsgWrt.Write(mData)
            Dim FrameBytes As Byte() = MsgWrt.Data
            Dim CRC16 As UInt16 = CalcCRC(FrameBytes)
            Dim MsgWrtWrapper As New ByteWriter
            MsgWrtWrapper.Write(SOF)
            MsgWrtWrapper.Write(FrameBytes)
            MsgWrtWrapper.Write(CRC16)
            Return MsgWrtWrapper.Data
        End Function

        ''' <summary>
        ''' Counts 3 bytes for SOF, length and command, adds 2 more for the status, then the data
        ''' and 2 CRC bytes. For example, a reply with 4 data bytes gives 5 + 4 + 2 = 11.
        ''' </summary>
        Public ReadOnly Property Length As Integer
            Get
                If mStatusAvailable Then
                    Return 5 + mData.Length + 2
                Else
                    Return 3 + mData.Length + 2
                End If
            End Get
        End Property

        Public ReadOnly Property DataLength As Integer
            Get
                Return mData.Length
            End Get
        End Property

        Public ReadOnly Property Data As Byte()
            Get
                Return mData
            End Get
        End Property

        ''' <summary>
        ''' Data must not be Nothing here, because its Length is read before anything else.
        ''' </summary>
        Sub SetData(ByVal Data() As Byte)
            SetData(Data, Data.Length)
        End Sub

        ''' <summary>
        ''' Sets the data payload for this frame. Note a copy is made of the data. Passing a null object will result in one being allocated of the size specified.
        ''' </summary>
        Sub SetData(ByVal Data() As Byte, ByVal Length As Integer)
            SetData(Data, 0, Length)
        End Sub

        ''' <summary>
        ''' Sets the data payload for this frame. Note a copy is made of the data.
        ''' Passing a null object will result in one being allocated of the size specified.
        ''' </summary>
        Sub SetData(ByVal Data() As Byte, ByVal Index As Integer, ByVal Length As Integer)
            mData = Data.GetSubset(Index, Length)
        End Sub

        Public Overrides Function ToString() As String
            ' SOF appears in decimal as 255; the status and then the data are appended after the
            ' command.
            Dim ret As String = String.Format("SOF:{0},RAW_LEN:{1},CMD:{2}", SOF, Me.DataLength, Me.mCmdCode)
            If mStatusAvailable Then ret = ret.Replace(",DATA", "") + String.Format(",STATUS:0x{0:x4}", mStatus)
            If mData IsNot Nothing Then ret += mData.AsString("DATA:", ",")
            Return ret
        End Function

        Public Shared Function CalcCRC(ByVal Bytes() As Byte) As UInt16
            Return CalcCRC(Bytes, 0, Bytes.Length)
        End Function

        Public Shared Function CalcCRC(ByVal Bytes() As Byte, ByVal Count As Integer) As UInt16
            Return CalcCRC(Bytes, 0, Count)
        End Function

        ''' <summary>
        ''' Register starts at 0xFFFF with polynomial 0x1021. For each bit, most significant first,
        ''' the top bit of the register is saved, the register shifts left, the data bit enters bit
        ''' 0, and a saved 1 XORs in the polynomial. With Count 0 the result is 0xFFFF; a first data
        ''' bit of 0 turns 0xFFFF into 0xFFFE and then into 0xEFDF.
        ''' </summary>
        Public Shared Function CalcCRC(ByVal Bytes() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As UInt16
            Dim WordData As UInt16, xPolynomial As UInt16 = &H1021, xCRC As UInt16 = &HFFFF
            Dim i As UInt16, Carry As Boolean
            ' Offset + Count - 1 must lie inside Bytes, or indexing throws.
            For Index As Integer = Offset To Offset + Count - 1
                ' The mask starts at 0x80 and shifts right, so the bits are taken most significant
                ' first.
                WordData = 128
                Carry = False
                For i = 0 To 7
                    Carry = Convert.ToBoolean(xCRC And &H8000) '''''Always MSB
                    xCRC <<= 1
                    If (Bytes(Index) And WordData) = WordData Then xCRC = xCRC Or 1 'checking LBS and shift wordData
                    If Carry Then xCRC = xCRC Xor xPolynomial
                    WordData >>= 1  'just looping through the bits
                Next
            Next
            Return xCRC
        End Function

        Public Shared Function TryParse(ByRef Data As Byte()) As MercuryFrame
            Return TryParse(Data, False)
        End Function

        ''' <summary>
        ''' Any exception becomes Nothing, so a caller cannot tell a malformed buffer from an
        ''' incomplete one.
        ''' </summary>
        Public Shared Function TryParse(ByRef Data As Byte(), ByVal IsReply As Boolean) As MercuryFrame
            Try
                Return Parse(Data, IsReply)
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Shared Function Parse(ByRef Data As Byte()) As MercuryFrame
            Return Parse(Data, False)
        End Function

        ''' <summary>
        ''' Data is ByRef: on success it becomes the bytes after the frame, and bytes skipped while
        ''' searching for 0xFF are dropped from it even when Nothing is returned. The minimum length
        ''' is 7 for a reply (SOF, length, command, status, CRC) and 5 without a status.
        ''' </summary>
        Public Shared Function Parse(ByRef Data As Byte(), ByVal IsReply As Boolean) As MercuryFrame
            Dim MinLen As Integer = If(IsReply, 7, 5)
            If Data Is Nothing OrElse Data.Length < MinLen Then Return Nothing
            Dim Result As New MercuryFrame
            Result.mStatusAvailable = IsReply
            ' Bytes before the first 0xFF cannot start a frame and are discarded.
            Dim StartIdx As Integer = Array.IndexOf(Data, SOF)
            If StartIdx = -1 Then Return Nothing
            If StartIdx > 0 Then
                Data = Data.GetSubset(StartIdx, Data.Length - StartIdx)
                If Data.Length < MinLen Then Return Nothing
            End If
            Dim ReadStream As New ByteReader(Data)
            ' Skips the 0xFF itself.
            ReadStream.ReadByte()
            Dim DataLen As Integer = ReadStream.ReadByte
            Result.mCmdCode = ReadStream.ReadByte
            If IsReply Then Result.mStatus = ReadStream.ReadUInt16
            ' Returns Nothing while the data and CRC have not all arrived, leaving Data in place
            ' for more bytes. For example, a reply with length 10 in a 12-byte buffer has 12 - 5 -
            ' 2 = 5 bytes available, so it waits.
            If DataLen > ReadStream.Length - ReadStream.Position - 2 Then Return Nothing
            Result.mData = ReadStream.ReadBytes(DataLen)
            Dim CRC As UInt16 = ReadStream.ReadUInt16
            ' Checks Result.Length - 3 bytes from index 1, which is everything except the SOF and
            ' the CRC; a reply with 4 data bytes checks indexes 1..8.
            If CRC <> CalcCRC(Data, 1, Result.Length - 3) Then
                ' A corrupt frame or a false SOF: drop that 0xFF and look for the next frame.
                Data = Data.GetSubset(1, Data.Length - 1)
                ' Each retry drops one byte, so the recursion ends at a valid frame, at too few
                ' bytes, or when no 0xFF is left.
                Return Parse(Data, IsReply)
            End If
            ' Data now starts at the frame's 0xFF, so the frame fills indexes 0..Length-1 and the
            ' remainder is copied from index Result.Length. An exact fit leaves an empty array.
            Dim Remainder As Integer = CInt(ReadStream.Length - ReadStream.Position)
            Dim NewData(Remainder - 1) As Byte
            If Remainder > 0 Then Array.Copy(Data, Result.Length, NewData, 0, Remainder)
            Data = NewData
            Return Result
        End Function

    End Class

    ''' <summary>
    ''' Typed view of a frame as a command, exposing its command byte.
    ''' </summary>
    Public Class MercuryCmdFrame
        Inherits MercuryFrame

        Public Sub New(ByVal Cmd As Byte)
            MyBase.New(Cmd)
        End Sub

        Public Sub New(ByVal Cmd As Byte, ByVal Data() As Byte)
            MyBase.New(Cmd, Data)
        End Sub

        Public Sub New(ByVal Frame As MercuryFrame)
            MyBase.New(Frame)
        End Sub

        Public ReadOnly Property Command As Byte
            Get
                Return mCmdCode
            End Get
        End Property

        ''' <summary>
        ''' Passes Nothing through, so it can wrap the result of TryParse directly.
        ''' </summary>
        Public Shared Function TryCreate(ByVal Frame As MercuryFrame) As MercuryCmdFrame
            If Frame Is Nothing Then Return Nothing Else Return New MercuryCmdFrame(Frame)
        End Function

    End Class

    ''' <summary>
    ''' Typed view of a frame as a reply, exposing its command and status.
    ''' </summary>
    Public Class MercuryRspFrame
        Inherits MercuryFrame

        Public Sub New(ByVal CmdCode As Byte, ByVal Status As UInt16)
            MyBase.New(CmdCode, Status)
        End Sub

        Public Sub New(ByVal CmdCode As Byte, ByVal Status As UInt16, ByVal Data() As Byte)
            MyBase.New(CmdCode, Status, Data)
        End Sub

        Public Sub New(ByVal Frame As MercuryFrame)
            MyBase.New(Frame)
        End Sub

        Public ReadOnly Property Command As Byte
            Get
                Return mCmdCode
            End Get
        End Property

        Public ReadOnly Property Status As UInt16
            Get
                Return mStatus
            End Get
        End Property

        Public Shared Function TryCreate(ByVal Frame As MercuryFrame) As MercuryRspFrame
            If Frame Is Nothing Then Return Nothing Else Return New MercuryRspFrame(Frame)
        End Function

    End Class

    ''' <summary>
    ''' Owns the byte-stream link, reassembles reply frames from its data events, and hands them out
    ''' in arrival order.
    ''' </summary>
    Public Class MercuryProtocol
        Implements IDisposable
        Private mStreamInterface As Communications.ByteStreamIO
        ''' <summary>
        ''' Bytes received but not yet parsed into a frame, kept between DataRxCallback calls.
        ''' </summary>
        Private mRx() As Byte = New Byte(-1) {}
        ''' <summary>
        ''' Parsed replies wait here until RxResponse takes them, oldest first; the queue is built
        ''' with 1000.
        ''' </summary>
        Private mRxQ As New BlockingQueue(Of MercuryFrame)(1000)
        Private mRxPayloadEvent As New RxPayloadEvent

        Public ReadOnly Property IsConnected As Boolean
            Get
                If mStreamInterface Is Nothing Then
                    Return False
                Else
                    Return mStreamInterface.IsConnected
                End If
            End Get
        End Property

        ''' <summary>
        ''' Clears leftover bytes from any earlier link. The handler is attached before Connect is
        ''' called, so bytes raised as soon as the link opens reach DataRxCallback. Unlike
        ''' ConnectEthernet and ConnectSerial, this does not detach a previous connector.
        ''' </summary>
        Public Sub Connect(ByVal Connector As Communications.ByteStreamIO)
            mRx = New Byte() {}
            mStreamInterface = Connector
            AddHandler mStreamInterface.DataRx, AddressOf DataRxCallback
            If Not Connector.IsConnected Then Connector.Connect()
        End Sub

        Public Sub ConnectEthernet(ByVal IPAddress As String, Optional ByVal Port As Integer = 4000)
            Disconnect()
            Dim NewConnector As New Communications.EthernetConnection(IPAddress, Port)
            Connect(NewConnector)
        End Sub

        Public Sub ConnectSerial(ByVal ComPort As String, ByVal BaudRate As Integer, Optional ByVal Parity As System.IO.Ports.Parity = System.IO.Ports.Parity.None, Optional ByVal DataBits As Integer = 8, Optional ByVal StopBits As IO.Ports.StopBits = IO.Ports.StopBits.One, Optional ByVal Handshake As IO.Ports.Handshake = IO.Ports.Handshake.None)
            Disconnect()
            Dim NewConnector As New Communications.SerialConnection(ComPort, BaudRate, Parity, DataBits, StopBits, Handshake)
            Connect(NewConnector)
        End Sub

        ''' <summary>
        ''' Detaches the handler and closes the link but keeps the reference, so IsConnected then
        ''' reports the closed link's own state.
        ''' </summary>
        Public Sub Disconnect()
            If mStreamInterface IsNot Nothing Then
                RemoveHandler mStreamInterface.DataRx, AddressOf DataRxCallback
                mStreamInterface.Disconnect()
            End If
        End Sub

        ''' <summary>
        ''' Needs an earlier Connect, since mStreamInterface is used without a Nothing check.
        ''' </summary>
        Public Sub SetBaudRate(ByVal BaudRate As Integer)
            mStreamInterface.SetBaudRate(BaudRate)
        End Sub

        ''' <summary>
        ''' Sends a copy of the frame, and any exception, including one from having no link, returns
        ''' False. It does not wait for a reply; RxResponse does that.
        ''' </summary>
        Public Function TxCommand(ByVal Frame As MercuryCmdFrame) As Boolean
            Try
                mRxPayloadEvent.Event.Reset()
                Dim FrameBytes() As Byte
                Dim CmdFrame As New MercuryCmdFrame(Frame)
                DebugPrintFrame(NameOf(TxCommand), CmdFrame)
                FrameBytes = CmdFrame.GetFrameBytes
                Return mStreamInterface.Send(FrameBytes, FrameBytes.Length)

            Catch ex As Exception
            End Try
            Return False 'Don't throw, let the user check the result

        End Function

        ''' <summary>
        ''' Returns the oldest queued reply without matching it to the last command, so a reply left
        ''' over from an earlier command comes out first; Nothing means the timeout passed.
        ''' </summary>
        Public Function RxResponse(Optional ByVal Timeout As Integer = System.Threading.Timeout.Infinite) As MercuryFrame
            Dim Result As MercuryFrame = Nothing
            If mRxQ.TryDequeue(Result, Timeout) Then Return Result

            Return Nothing
        End Function

        ''' <summary>
        ''' Appends the Len new bytes to mRx and parses reply frames until TryParse returns Nothing.
        ''' Each success shortens NewData through the ByRef argument, and an incomplete frame stays
        ''' in mRx to be finished by the next call.
        ''' </summary>
        Private Sub DataRxCallback(ByVal Sender As Communications.ByteStreamIO, ByVal Data() As Byte, ByVal Len As Int32)
            Dim NewData() As Byte = mRx.Concat(mRx.Length, Data, Len)
            While NewData.Length > 4
                Dim Frame As MercuryFrame = MercuryFrame.TryParse(NewData, True)
                If Frame Is Nothing Then Exit While
                DebugPrintFrame(NameOf(DataRxCallback), Frame)
                mRxQ.Enqueue(Frame)
            End While
            mRx = NewData
        End Sub

        Private Shared Sub DebugPrintFrame(ByVal Key As String, ByVal Frame As MercuryFrame)
        End Sub

        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If mStreamInterface IsNot Nothing Then mStreamInterface.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Pairs a frame with a ManualResetEvent.
        ''' </summary>
        Public Class RxPayloadEvent
            Public [Event] As New ManualResetEvent(False)
            Public RxFrame As MercuryFrame = Nothing

            ''' <summary>
            ''' Stores the frame before signalling, so a thread woken by the event already sees
            ''' RxFrame.
            ''' </summary>
            Public Sub [Set](ByVal RxFrame As MercuryFrame)
                Me.RxFrame = RxFrame
                [Event].Set()
            End Sub
        End Class
    End Class

    ''' <summary>
    ''' Values 0 to 3 fit in the low two bits, while 4, 8, 16 and 32 are each a single higher bit,
    ''' so none of them overlap bitwise.
    ''' </summary>
    Public Enum AntennaSelection As UShort
        CONFIGURED_ANTENNA = 0
        ANTENNA_1_THEN_2 = 1
        ANTENNA_2_THEN_1 = 2
        CONFIGURED_LIST = 3
        READ_MULTIPLE_SEARCH_FLAGS_EMBEDDED_OP = 4
        READ_MULTIPLE_SEARCH_FLAGS_TAG_STREAMING = 8
        LARGE_TAG_POPULATION_SUPPORT = 16
        READ_MULTIPLE_SEARCH_FLAGS_STATUS_REPORT_STREAMING = 32
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the default value 0 of this type is not a named antenna.
    ''' </summary>
    Public Enum Antennas As Byte
        Antenna1 = 1
        Antenna2
        Antenna3
        Antenna4
        Antenna5
        Antenna6
        Antenna7
        Antenna8
    End Enum

End Namespace
