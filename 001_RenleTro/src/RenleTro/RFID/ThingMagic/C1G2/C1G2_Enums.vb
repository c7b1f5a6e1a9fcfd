Namespace RenleTro.RFID.ThingMagic.C1G2

    ''' <summary>
    ''' The Gen2 memory banks by their bank numbers.
    ''' </summary>
    Public Enum MemoryBank As Byte
        ''' <summary>
        ''' The value is the Gen2 bank number and is written as one byte in request frames;
        ''' C1G2WriteMemoryBank rejects any value not defined here.
        ''' </summary>
        Reserved = 0
        EPCMemory = 1
        TIDMemory = 2
        UserMemory = 3
    End Enum

    ''' <summary>
    ''' The numbers match the Gen2 session numbering, S0 to S3.
    ''' </summary>
    Public Enum Session As Byte
        S0 = 0
        S1 = 1
        S2 = 2
        S3 = 3
    End Enum

    Public Enum Target As Byte
        A = 0
        B = 1
    End Enum

    Public Enum AccessStatus As Byte
        None = 0
        Open = 1
        Secured = 2
    End Enum

    Public Enum ErrorCodes As Byte
        None = 0
        MemoryOverrun = 3
        MemoryLocked = 4
    End Enum

    Public Enum WriteResult As Byte
        None = 0
        Success = 1
        Failed = 2
    End Enum

End Namespace
