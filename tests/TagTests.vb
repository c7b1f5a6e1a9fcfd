Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.ThingMagic
Imports Xunit

''' <summary>
''' The EPC and tag data views that the windows show and compare.
''' </summary>
Public Class TagTests

    <Fact>
    Public Sub TagViewsComeFromThePcAndEpcWords()
        Dim Tag As New C1G2.RFIDTag
        ' PC 0x3000 carries 6 in its top five bits, matching the six EPC words given here.
        Tag.EPCData = EPCEncodingFactory.Create(&H3000US, New UInt16() {&HE200, &H1, &HABCD, 0, 0, &H12})
        Tag.TagData = New UInt16() {&HE280, &H1105, &H2001}
        Tag.GPIO = 3

        ' EPCHexString leaves out the PC word, while FullEPCHexString and FullEPCBytes put it
        ' first, each word as two bytes with the high byte first.
        Assert.Equal("E2000001ABCD000000000012", Tag.EPCHexString)
        Assert.Equal("3000E2000001ABCD000000000012", Tag.FullEPCHexString)
        Assert.Equal(New Byte() {&H30, 0, &HE2, 0}, Tag.FullEPCBytes.Take(4).ToArray())
        Assert.Equal("E28011052001", Tag.TagDataHexString)
        Assert.True(Tag.IsEPCApplication)

        Dim Copy As New C1G2.RFIDTag(Tag)
        Assert.Equal(Tag.FullEPCHexString, Copy.FullEPCHexString)
        ' The copy gets its own EPCData object, so changing one tag's EPC leaves the other's
        ' alone.
        Assert.NotSame(Tag.EPCData, Copy.EPCData)
        Assert.Equal(3, Copy.GPIO)
    End Sub

    <Fact>
    Public Sub ParseHexKeepsTheXpcOnlyWhereThePcSaysSoAndEqualsComparesContent()
        ' PC 0x3400 lacks bit 0x0200, so the 0000 word after it is dropped; 0x3600 in the next
        ' case has that bit and keeps 8001.
        Dim Written As EPCMemory = EPCMemory.ParseHex("3400.0000.E2-00-00-01-AB-CD-00-00-00-00-00-12")
        Assert.Equal(New UInt16() {&H3400, &HE200, &H1, &HABCD, 0, 0, &H12}, Written.GetFullData())

        Dim WithXpc As EPCMemory = EPCMemory.ParseHex("3600.8001.E2000001ABCD000000000012")
        Assert.Equal(&H8001US, WithXpc.GetFullData()(1))

        Dim Read As EPCEncoding = EPCEncodingFactory.Create(&H3400US, New UInt16() {&HE200, &H1, &HABCD, 0, 0, &H12})
        Assert.True(Written.Equals(Read))
        Assert.False(Written.Equals(EPCMemory.ParseHex("3400.0000.E2000001ABCD000000000013")))
        ' A string without the dotted PC part is rejected.
        Assert.Throws(Of FormatException)(Function() EPCMemory.ParseHex("E2000001ABCD000000000012"))
    End Sub

    <Fact>
    Public Sub OnlyClassE2TidsWithAnXtidSerialCountAsSerialized()
        Assert.True(Functions.VerifySerializedTID(New UInt16() {&HE280, &H1105, &H2001, &H1, &H2, &H3}))
        Assert.False(Functions.VerifySerializedTID(New UInt16() {&HE200, &H3412, &H2001, 0, 0, 0}))
        ' Only the third word differs from the passing case, 2000 against 2001.
        Assert.False(Functions.VerifySerializedTID(New UInt16() {&HE280, &H1105, &H2000, 0, 0, 0}))
        ' Too short an array gives False rather than an exception.
        Assert.False(Functions.VerifySerializedTID(New UInt16() {&HE280}))
    End Sub

End Class
