Namespace Global.AppResources

    ''' <summary>
    ''' The firmware images bundled for Flash Firmware, one per module kind. The real images can't be
    ''' had: each is a blank placeholder in the layout FlashFirmware reads (magic word, chip id 2,
    ''' image length, then an erased image).
    ''' </summary>
    Public Module FirmwareResources

        Private Function Image(ByVal Name As String) As Byte()
            Using Source As IO.Stream = GetType(FirmwareResources).Assembly.GetManifestResourceStream("Firmware." & Name & ".bin")
                Dim Copy As New IO.MemoryStream
                Source.CopyTo(Copy)
                Return Copy.ToArray()
            End Using
        End Function

        Public ReadOnly Property M5eFW_1_7_5_3 As Byte()
            Get
                Return Image(NameOf(M5eFW_1_7_5_3))
            End Get
        End Property

        Public ReadOnly Property NanoFW_1_9_0_1B As Byte()
            Get
                Return Image(NameOf(NanoFW_1_9_0_1B))
            End Get
        End Property

        Public ReadOnly Property MicroFW_1_B_2_5 As Byte()
            Get
                Return Image(NameOf(MicroFW_1_B_2_5))
            End Get
        End Property

    End Module

End Namespace
