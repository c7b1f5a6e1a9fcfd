Imports RenleTro.RFID.ThingMagic

''' <summary>
''' A tag met during a mass clear: as read, the EPC assigned to it, and how far its write has come.
''' </summary>
Public Class TagRecord

    Public Enum TagStatus
        Read
        WriteSuccess
        WriteError
        Verified
    End Enum

    Public Sub New(ByVal ReadTag As C1G2.RFIDTag, ByVal NewTag As C1G2.RFIDTag)
        Me.RFIDTag = ReadTag
        Me.NewTag = NewTag
    End Sub

    ''' <summary>
    ''' The tag as first read, with its TID in TagData.
    ''' </summary>
    Public ReadOnly Property RFIDTag As C1G2.RFIDTag

    ''' <summary>
    ''' The tag as it is to be written.
    ''' </summary>
    Public ReadOnly Property NewTag As C1G2.RFIDTag

    Public Property Status As TagStatus

    ''' <summary>
    ''' The TID as hex, which keys the record.
    ''' </summary>
    Public ReadOnly Property TagTID As String
        Get
            Return RFIDTag.TagDataHexString
        End Get
    End Property

End Class
