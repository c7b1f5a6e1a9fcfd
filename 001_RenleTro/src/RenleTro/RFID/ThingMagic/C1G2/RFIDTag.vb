' Holds the result of one tag read: the EPC encoding, CRC, read count, RSSI, antenna ports,
' frequency, timestamp, phase, extra tag data and Gen2 access results. The antenna is set only by
' SetLogicalAntenna or the copy constructor. Every EPC-derived property hands off to EPCData, so
' EPCData must be assigned before those properties are read. The copy constructor builds a tag
' from another one, field by field.
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility

Namespace RenleTro.RFID.ThingMagic.C1G2

    Public Class RFIDTag

        ''' <summary>
        ''' Remains Nothing after the parameterless constructor until SetLogicalAntenna or the copy
        ''' constructor assigns it.
        ''' </summary>
        Private _antenna As LogicalAntenna

        Public EPCData As EPCEncoding

        Public EPCCRC As UInt16
        Public ReadCount As Byte
        Public RSSI As SByte 'for fixed power readers, ranges from -128 to 127 (0x80 - 0x7F) and is the RSSI in dBm relative.

        Public ReadOnly Property TxAntenna As Byte
            Get
                Return _antenna.TxAntenna
            End Get
        End Property
        Public ReadOnly Property RxAntenna As Byte
            Get
                Return _antenna.RxAntenna
            End Get
        End Property
        Public ReadOnly Property Antenna As LogicalAntenna
            Get
                Return _antenna
            End Get
        End Property

        Public Frequency As UInt32
        Public TimeStamp As UInt32
        ''' <summary>
        ''' As a worked value, raw 0x2000 (8192) times PI/8192 gives PI radians, and 0x1000 gives
        ''' PI/2.
        ''' </summary>
        Public Phase As UInt16 '0 to 2*PI (0 to 0x3FFF) in increments of (PI/8192) (0x0 to 0x3FFF)
        Public ProtocolID As Byte

        Public TagDataLength As UInt16
        Public TagData As UInt16()

        Public GPIO As Byte

        Public Gen2TagAccessStatus As AccessStatus
        Public Gen2AccessDataError As ErrorCodes
        Public Gen2WriteResult As WriteResult
        Public Gen2Handle As UInt16

        Sub New()

        End Sub

        Sub New(Value As RFIDTag)
            ' EPCData goes through EPCEncodingFactory.Create and TagData goes through
            ' ArrayEx.Clone, while every other field, _antenna included, is assigned directly from
            ' the source.
            EPCData = EPCEncodingFactory.Create(Value.EPCData)
            EPCCRC = Value.EPCCRC
            ReadCount = Value.ReadCount
            RSSI = Value.RSSI
            _antenna = Value._antenna
            Frequency = Value.Frequency
            TimeStamp = Value.TimeStamp
            Phase = Value.Phase
            ProtocolID = Value.ProtocolID
            TagDataLength = Value.TagDataLength
            TagData = ArrayEx.Clone(Value.TagData)
            GPIO = Value.GPIO
            Gen2TagAccessStatus = Value.Gen2TagAccessStatus
            Gen2AccessDataError = Value.Gen2AccessDataError
            Gen2WriteResult = Value.Gen2WriteResult
            Gen2Handle = Value.Gen2Handle
        End Sub

        Public Sub SetLogicalAntenna(LogicalAnt As Byte)
            ' The high nibble is the receive port and the low nibble is the transmit port, so &H21
            ' gives rx 2 and tx 1. These go to LogicalAntenna in (rx, tx) order.
            Dim rx = CByte((LogicalAnt >> 4) And &HF)
            Dim tx = CByte(LogicalAnt And &HF)
            _antenna = New LogicalAntenna(rx, tx)
        End Sub

        ''' <summary>
        ''' This and the other EPC properties below read members of EPCData, so they throw
        ''' NullReferenceException when EPCData is Nothing.
        ''' </summary>
        Public ReadOnly Property EPCBytes As Byte()
            Get
                Return EPCData.GetEPCDataAsBytes
            End Get
        End Property
        Public ReadOnly Property FullEPCBytes As Byte()
            Get
                Return EPCData.GetFullDataAsBytes
            End Get
        End Property
        Public ReadOnly Property FullEPC As UInt16()
            Get
                Return EPCData.GetFullData
            End Get
        End Property
        Public ReadOnly Property FullEPCHexString As String
            Get
                Return EPCData.GetHexStringFull
            End Get
        End Property
        Public ReadOnly Property EPCHexString As String
            Get
                Return EPCData.GetHexString
            End Get
        End Property

        Public ReadOnly Property TagDataHexString As String
            Get
                Return TagData.AsString(1, "")
            End Get
        End Property
        Public ReadOnly Property TagDataBytes As Byte()
            Get
                ' A missing TagData gives Nothing rather than an empty array. Otherwise the byte
                ' layout of each UInt16 word is whatever ByteWriter writes.
                If TagData Is Nothing Then Return Nothing
                Dim bw As New ByteWriter
                bw.Write(TagData)
                Return bw.Data
            End Get
        End Property

        Public ReadOnly Property IsEPCApplication As Boolean
            Get
                Return EPCData.IsEPCglobal
            End Get
        End Property
        Public ReadOnly Property IsIS15961Application As Boolean
            Get
                Return EPCData.IsISO15961
            End Get
        End Property
        Public ReadOnly Property NSIApplicationByte As Byte
            Get
                Return EPCData.AFI
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' String.Format shows a Nothing EPCData as empty text, but TagDataHexString is still
            ' evaluated for the last field.
            Return String.Format("EPC: {0}, CRC: {1}, RSSI: {2}, TagData: '{3}'", EPCData, EPCCRC, RSSI, TagDataHexString)
        End Function
    End Class

End Namespace
