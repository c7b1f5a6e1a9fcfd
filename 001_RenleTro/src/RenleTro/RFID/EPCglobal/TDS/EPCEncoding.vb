Imports RenleTro.RFID.ThingMagic
Imports RenleTro.Utility

Namespace RenleTro.RFID.EPCglobal.TDS

    ''' <summary>
    ''' The EPC memory of a Gen2 tag as read: the Protocol Control word, the XPC word where the PC
    ''' says one follows, and the EPC words.
    ''' </summary>
    Public MustInherit Class EPCEncoding
        Protected mPC As UInt16
        Protected mXPC As UInt16
        Protected mEPC As UInt16()

        ''' <summary>
        ''' PC bit 9 (XI) says an XPC word follows the PC.
        ''' </summary>
        Public ReadOnly Property HasXPC As Boolean
            Get
                Return (mPC And &H200US) <> 0
            End Get
        End Property

        ''' <summary>
        ''' PC bit 8 (the toggle) is 0 for an EPCglobal application and 1 for an ISO 15961 one,
        ''' whose Application Family Identifier is then the PC's low byte.
        ''' </summary>
        Public ReadOnly Property IsEPCglobal As Boolean
            Get
                Return (mPC And &H100US) = 0
            End Get
        End Property

        Public ReadOnly Property IsISO15961 As Boolean
            Get
                Return Not IsEPCglobal
            End Get
        End Property

        Public ReadOnly Property AFI As Byte
            Get
                Return CByte(mPC And &HFFUS)
            End Get
        End Property

        Public Function GetFullData() As UInt16()
            Dim Words As New List(Of UInt16) From {mPC}
            If HasXPC Then Words.Add(mXPC)
            Words.AddRange(mEPC)
            Return Words.ToArray()
        End Function

        Public Function GetEPCDataAsBytes() As Byte()
            Dim Writer As New ByteWriter
            Writer.Write(mEPC)
            Return Writer.Data
        End Function

        Public Function GetFullDataAsBytes() As Byte()
            Dim Writer As New ByteWriter
            Writer.Write(GetFullData())
            Return Writer.Data
        End Function

        Public Function GetHexString() As String
            Return mEPC.AsString(1, "")
        End Function

        Public Function GetHexStringFull() As String
            Return GetFullData().AsString(1, "")
        End Function

        Public Overrides Function ToString() As String
            Return GetHexStringFull()
        End Function
    End Class

    ''' <summary>
    ''' EPC memory contents, as written to a tag or read from one.
    ''' </summary>
    Public Class EPCMemory
        Inherits EPCEncoding

        Public Sub New(ByVal ProtocolControl As UInt16, ByVal XPC As UInt16, ByVal EPC As UInt16())
            mPC = ProtocolControl
            mXPC = XPC
            mEPC = If(ArrayEx.Clone(EPC), New UInt16() {})
        End Sub

        ''' <summary>
        ''' Reads "PC.XPC.EPC" hex text (the XPC part may be left out; it is kept only where the PC
        ''' says one follows). Separators inside a part are skipped.
        ''' </summary>
        Public Shared Function ParseHex(ByVal Text As String) As EPCMemory
            Dim Parts() As String = Text.Split("."c)
            If Parts.Length < 2 OrElse Parts.Length > 3 Then Throw New FormatException("EPC memory text is not PC.XPC.EPC: " & Text)
            Dim PC As UInt16 = Misc.HexStringToUInt16Array(Parts(0))(0)
            Dim XPC As UInt16 = If(Parts.Length = 3, Misc.HexStringToUInt16Array(Parts(1))(0), 0US)
            Return New EPCMemory(PC, XPC, Misc.HexStringToUInt16Array(Parts(Parts.Length - 1)))
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim Other As EPCEncoding = TryCast(obj, EPCEncoding)
            Return Other IsNot Nothing AndAlso GetFullData().SequenceEqual(Other.GetFullData())
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return GetHexStringFull().GetHashCode()
        End Function
    End Class

    Public NotInheritable Class EPCEncodingFactory
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The EPC memory of a tag read with this PC word and these EPC words.
        ''' </summary>
        Public Shared Function Create(ByVal ProtocolControl As UInt16, ByVal EPC As UInt16()) As EPCEncoding
            Return New EPCMemory(ProtocolControl, 0US, EPC)
        End Function

        ''' <summary>
        ''' A copy of Source; Nothing gives Nothing.
        ''' </summary>
        Public Shared Function Create(ByVal Source As EPCEncoding) As EPCEncoding
            If Source Is Nothing Then Return Nothing
            Dim Full() As UInt16 = Source.GetFullData()
            Dim Skip As Integer = If(Source.HasXPC, 2, 1)
            Return New EPCMemory(Full(0), If(Source.HasXPC, Full(1), 0US), Full.Skip(Skip).ToArray())
        End Function
    End Class

    ''' <summary>
    ''' Rules of the EPC Tag Data Standard.
    ''' </summary>
    Public NotInheritable Class Functions
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The PC word: EPC length in words in bits 15-11, the ISO toggle in bit 8 and the
        ''' attribute or AFI byte in bits 7-0.
        ''' </summary>
        Public Shared Function EncodeProtocolControl(ByVal WordCount As Integer, ByVal IsISO As Boolean, ByVal Attributes As Byte) As UInt16
            Return CUShort(((WordCount And &H1F) << 11) Or If(IsISO, &H100, 0) Or Attributes)
        End Function

        ''' <summary>
        ''' True for a TID that carries a serial number: allocation class E2, the XTID indicator
        ''' (bit 08h) set, and a non-zero serialization field in the XTID header (bits 2Dh-2Fh).
        ''' </summary>
        Public Shared Function VerifySerializedTID(ByVal TID As UInt16()) As Boolean
            If TID Is Nothing OrElse TID.Length < 3 Then Return False
            If (TID(0) >> 8) <> &HE2 Then Return False
            If (TID(0) And &H80US) = 0 Then Return False
            Return (TID(2) And &H7US) <> 0
        End Function
    End Class

End Namespace
