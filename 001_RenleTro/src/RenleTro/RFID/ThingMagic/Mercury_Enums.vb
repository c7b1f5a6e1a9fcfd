Namespace RenleTro.RFID.ThingMagic

    ''' <summary>
    ''' Raw values of the Mercury serial protocol that the frames carry.
    ''' </summary>
    Public Module Mercury_Enums
        ''' <summary>
        ''' The command code of a frame made without one.
        ''' </summary>
        Public Const CMD_RESET As Byte = &H0

        ''' <summary>
        ''' Select option codes: the low five bits of the option byte say what a tag filter
        ''' compares. TAG selects no particular tag and EPC the tag just singulated; both carry no
        ''' filter data. The memory-bank selects carry a bit address, a length in bits and the data.
        ''' </summary>
        Public Const SEL_CONTENTS_TAG As Byte = &H0
        Public Const SEL_CONTENTS_EPC As Byte = &H1
        Public Const SEL_CONTENTS_USER As Byte = &H3
        Public Const SEL_CONTENTS_RESERVE As Byte = &H5
        Public Const SEL_CONTENTS_ANYOFRANGE As Byte = &H6
        Public Const SEL_CONTENTS_INVALID As Byte = &H1F
    End Module

    ''' <summary>
    ''' The option byte of a tag filter: a select option code, plus 128 to invert the match and 64
    ''' for a two-byte data length.
    ''' </summary>
    Public Enum SelectContents As Byte
        ByTIDMemoryBank = &H2
        ByEPCMemoryBank = &H4
    End Enum

    ''' <summary>
    ''' One command code for each MercuryComm command.
    ''' </summary>
    Public Enum MsgOpCodes As Byte
        ReadFlash = &H2
        GetReaderInfo = &H3
        BootFirmware = &H4
        SetBaudRate = &H6
        EraseFlashSector = &H7
        VerifyImageCRC = &H8
        StartBootloader = &H9
        GetCurrentProgram = &HC
        WriteFlashSector = &HD
        GetSectorSize = &HE
        ModifyFlashSector = &HF
        GetHardwareVersion = &H10
        ReadTagSingle = &H21
        ReadTagMultiple = &H22
        C1G2WriteTagEPC = &H23
        C1G2WriteMemoryBank = &H24
        C1G2LockTag = &H25
        C1G2KillTag = &H26
        ReadTagData = &H28
        GetTagsInBuffer = &H29
        ClearTagBuffer = &H2A
        GetNumberTagsInBuffer = &H2B
        ReadTagMultipleWithData = &H2C
        ReadTagMultipleWithTagFilterWithData = &H2D
        GetAntennaConfiguration = &H61
        GetReadTxPower = &H62
        GetCurrentTagProtocol = &H63
        GetWriteTxPower = &H64
        GetFrequencyHopTable = &H65
        GetUserGPInputs = &H66
        GetCurrentRegion = &H67
        GetPowerMode = &H68
        GetUserMode = &H69
        GetReaderConfiguration = &H6A
        GetProtocolConfiguration = &H6B
        GetReaderStatistics = &H6C
        GetUserGPOutputs = &H6D
        GetRegulatoryHopTime = &H6E
        GetAvailableProtocols = &H70
        GetAvailableRegions = &H71
        GetCurrentTemperature = &H72
        SetSingleTagAntennaPort = &H91
        SetReadTxPower = &H92
        SetCurrentTagProtocol = &H93
        SetWriteTxPower = &H94
        SetFrequencyHopTable = &H95
        SetUserGPOutputs = &H96
        SetCurrentRegion = &H97
        SetPowerMode = &H98
        SetUserMode = &H99
        SetReaderConfiguration = &H9A
        SetProtocolConfiguration = &H9B
        SetMultiTagAntennaPort = &H9C
        SetMultiAntennaSearchConfigurations = &H9D
        SetRegulatoryHopTime = &H9E
    End Enum

    Partial Public Class MercuryComm
        ''' <summary>
        ''' The status word of a reply. None is the module's "no tag found" and also the value
        ''' before a reply arrives; Timeout means no reply came.
        ''' </summary>
        Public Enum StatusCode As UInt16
            Successful = &H0
            UnknownOpcode = &H101
            InvalidParameter = &H105
            WrongProgram = &H10A
            ImageInvalid = &H303
            None = &H400
            MemoryOverrun = &H403
            WrongPassword = &H405
            Timeout = &H7F00
        End Enum
    End Class

    ''' <summary>
    ''' The program a module runs, as GetCurrentProgram gives it.
    ''' </summary>
    Public Enum ProgramCodes As Byte
        Bootloader = &H11
        Application = &H12
    End Enum

    Public Enum BaudRates As Integer
        Baud9600 = 9600
        Baud19200 = 19200
        Baud38400 = 38400
        Baud57600 = 57600
        Baud115200 = 115200
        Baud230400 = 230400
        Baud460800 = 460800
    End Enum

    Public Enum FlashMemorySector As Byte
        BootFirmware = &H1
        AppFirmware = &H2
    End Enum

    ''' <summary>
    ''' The metadata fields a tag record carries, one bit each, in the order they stand in it.
    ''' </summary>
    <Flags()>
    Public Enum MetaDataFlags As UInt16
        None = &H0
        ReadCount = &H1
        RSSI = &H2
        AntennaID = &H4
        FrequencyID = &H8
        TimeStamp = &H10
        Phase = &H20
        ProtocolID = &H40
        Data = &H80
        GPIOStatus = &H100
        AllMetaData = &H1FF
    End Enum

    Public Enum RegionCodes As Byte
        NORTHAMERICA = &H1
        CHINA = &H6
        EUROPE_UPPERBAND = &H8
    End Enum

    Public Enum ReaderConfigCode As Byte
        ANTENNANUM = &H0
        HOPTIME = &H1
        FREQUENCYINDEX = &H2
        USERMODE = &H3
        EnableAutonomousRead = &H4
        EnableTagBuffer = &H5
    End Enum

    Public Enum ProtocolValue As Byte
        Gen2 = &H5
    End Enum

    Public Enum ApplicationProtocol As UInt16
        ISO18000_6B = &H3
        Gen2 = &H5
    End Enum

    Public Enum GPOutput As Byte
        Output1 = &H1
        Output2 = &H2
    End Enum

    Public Enum PowerMode As Byte
        Full = &H0
        MinimalSaving = &H1
        MediumSaving = &H2
        MaximumSaving = &H3
    End Enum

    ''' <summary>
    ''' Unknown is only read back, never set.
    ''' </summary>
    Public Enum UserMode As Byte
        Unknown = &H0
        Silent = &H1
        Printing = &H3
    End Enum

    Public Enum StatisticsFlag As Byte
        RFOnTime = &H1
        NoiseFloor = &H2
    End Enum

    ''' <summary>
    ''' Module kinds by the hardware version in their reader information. MercuryComm gives each of
    ''' these a transmit power range.
    ''' </summary>
    Public Enum HardwareVersions As UInt32
        Unknown = &H0
        [Module] = &H1120
        Devkit = &H1220
        Nano = &H1320
        Micro = &H1420
    End Enum

End Namespace
