Imports RenleTro.Communications
Imports RenleTro.RFID.ThingMagic
Imports Xunit

''' <summary>
''' Frames, CRCs and tag filters as the library builds and parses them.
''' </summary>
Public Class FrameTests

    ''' <summary>
    ''' Hands the protocol whatever pieces a test gives it, as a link's read thread would.
    ''' </summary>
    Private Class PieceLink
        Inherits ByteStreamIO
        Public Overrides ReadOnly Property IsConnected As Boolean = True
        Public Overrides ReadOnly Property BaudRate As Integer = 9600
        Public Overrides Function Connect() As Boolean
            Return True
        End Function
        Public Overrides Sub Disconnect()
        End Sub
        Public Overrides Function Send(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
            Return True
        End Function
        Public Overrides Sub SetBaudRate(ByVal BaudRate As Integer)
        End Sub
        Public Sub Arrive(ByVal Piece() As Byte)
            RaiseDataRx(Piece, Piece.Length)
        End Sub
    End Class

    <Fact>
    Public Sub CrcOfTheVersionQueryIsTheOneOnTheWire()
        ' FF 00 03 1D 0C: the reader-information query, CRC over length and command.
        Dim Frame() As Byte = New MercuryCmdFrame(MsgOpCodes.GetReaderInfo).GetFrameBytes()
        Assert.Equal(New Byte() {&HFF, &H0, &H3, &H1D, &HC}, Frame)
    End Sub

    <Fact>
    Public Sub RepliesSplitAcrossReceivesAndSharingOneAreParsedInOrder()
        Dim Link As New PieceLink
        Dim Protocol As New MercuryProtocol
        Protocol.Connect(Link)
        Dim First() As Byte = New MercuryRspFrame(MsgOpCodes.GetCurrentTemperature, 0US, New Byte() {34}).GetFrameBytes()
        Dim Second() As Byte = New MercuryRspFrame(MsgOpCodes.ReadTagMultiple, &H400US).GetFrameBytes()
        ' Noise ahead of the first SOF, the first reply in two pieces, then the second whole.
        Link.Arrive(New Byte() {&H1, &H2}.Concat(First.Take(4)).ToArray())
        Assert.Null(Protocol.RxResponse(50))
        Link.Arrive(First.Skip(4).Concat(Second).ToArray())

        Dim A As MercuryRspFrame = MercuryRspFrame.TryCreate(Protocol.RxResponse(1000))
        Dim B As MercuryRspFrame = MercuryRspFrame.TryCreate(Protocol.RxResponse(1000))
        Assert.Equal(CByte(MsgOpCodes.GetCurrentTemperature), A.Command)
        Assert.Equal(New Byte() {34}, A.Data)
        Assert.Equal(CByte(MsgOpCodes.ReadTagMultiple), B.Command)
        Assert.Equal(&H400US, B.Status)
        Assert.Empty(B.Data)
    End Sub

    <Fact>
    Public Sub CorruptRepliesAreDroppedAndLongRepliesParsed()
        Dim Link As New PieceLink
        Dim Protocol As New MercuryProtocol
        Protocol.Connect(Link)
        Dim Corrupt() As Byte = New MercuryRspFrame(MsgOpCodes.GetCurrentTemperature, 0US, New Byte() {34}).GetFrameBytes()
        Corrupt(5) = 35
        Dim LongReply() As Byte = New MercuryRspFrame(MsgOpCodes.GetTagsInBuffer, 0US, Enumerable.Repeat(CByte(7), 250).ToArray()).GetFrameBytes()
        ' A corrupt reply, a false SOF in noise, then a reply of 250 data bytes.
        Link.Arrive(Corrupt.Concat(New Byte() {&HFF, &H1, &H2, &H3, &H4, &H5, &H6}).Concat(LongReply).ToArray())

        Dim Reply As MercuryRspFrame = MercuryRspFrame.TryCreate(Protocol.RxResponse(1000))
        Assert.Equal(CByte(MsgOpCodes.GetTagsInBuffer), Reply.Command)
        Assert.Equal(250, Reply.DataLength)
        Assert.Null(Protocol.RxResponse(50))
    End Sub

    <Fact>
    Public Sub BankFiltersCarryAddressLengthAndDataAndTheNoFilterCarriesNone()
        Dim ByEpc As New SelectFilter(SelectContents.ByEPCMemoryBank, False, False, &H10, 16, New Byte() {&H30, &H0})
        Assert.True(ByEpc.HasFrameData)
        Assert.Equal(New Byte() {0, 0, 0, &H10, 16, &H30, &H0}, ByEpc.GetDataForFrame())

        Dim Extended As New SelectFilter(SelectContents.ByTIDMemoryBank, False, True, 0, 8, New Byte() {&HE2})
        Assert.Equal(CByte(SelectContents.ByTIDMemoryBank) + 64, CInt(Extended.SelectOptions))
        Assert.Equal(New Byte() {0, 0, 0, 0, 0, 8, &HE2}, Extended.GetDataForFrame())

        Assert.False(New SelectFilter().HasFrameData)

        ' Inverted filters keep their options; an EPC filter never carries an address.
        Dim Inverted As New SelectFilter(SelectContents.ByTIDMemoryBank, True, False, 4, 8, New Byte() {&H20})
        Assert.Equal(New Byte() {0, 0, 0, 4, 8, &H20}, Inverted.GetDataForFrame())
        Dim EpcExtended As New SelectFilter(CType(SEL_CONTENTS_EPC, SelectContents), False, True, 0, 8, New Byte() {&H30})
        Assert.Equal(New Byte() {0, 8, &H30}, EpcExtended.GetDataForFrame())
    End Sub

End Class
