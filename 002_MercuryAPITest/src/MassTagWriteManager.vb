Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' The tags of one mass clear, keyed by TID hex, and the GRAI-96 EPCs given to them: each its own
''' serial number when Unique, else one EPC for all.
''' </summary>
Public Class MassTagWriteManager
    Inherits Dictionary(Of String, TagRecord)

    ''' <summary>
    ''' The GRAI-96 fields of the EPC Tag Data Standard: header 33h, then filter, partition,
    ''' company prefix, asset type and serial number. Partition 5 gives a 7-digit company prefix in
    ''' 24 bits and a 5-digit asset type in 20 bits; the serial has 38 bits.
    ''' </summary>
    Private Const GRAI96Header As Integer = &H33
    Private Const Filter As Integer = 0
    Private Const Partition As Integer = 5
    Private Const CompanyPrefix As Long = 614141
    Private Const AssetType As Long = 12345

    Private ReadOnly mUnique As Boolean
    Private mSerial As Long = 0

    Public Sub New(ByVal Unique As Boolean)
        mUnique = Unique
    End Sub

    Public Sub UpsertTagRecord(ByVal Record As TagRecord)
        Me(Record.TagTID) = Record
    End Sub

    Public Function GetNextGRAI96() As EPCMemory
        If mUnique Then mSerial += 1
        Dim Bits As New Text.StringBuilder
        For Each Field As Tuple(Of Long, Integer) In {Tuple.Create(CLng(GRAI96Header), 8), Tuple.Create(CLng(Filter), 3),
                                                     Tuple.Create(CLng(Partition), 3), Tuple.Create(CompanyPrefix, 24),
                                                     Tuple.Create(AssetType, 20), Tuple.Create(mSerial, 38)}
            Bits.Append(Convert.ToString(Field.Item1, 2).PadLeft(Field.Item2, "0"c))
        Next
        Dim Words(5) As UInt16
        For i As Integer = 0 To 5
            Words(i) = Convert.ToUInt16(Bits.ToString(i * 16, 16), 2)
        Next
        Return New EPCMemory(Functions.EncodeProtocolControl(Words.Length, False, 0), 0US, Words)
    End Function

End Class
