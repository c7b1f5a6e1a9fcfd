''' <summary>
''' Test helper: a settings file for the FTDI driver stand-in listing a reader (USB ID 0403A629) on
''' a tag file and another FTDI device, with serial numbers of their own so that no test meets
''' another's module. The driver reads it again through Rescan.
''' </summary>
Public NotInheritable Class AttachedReaders
    Implements IDisposable

    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "ftdi-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ReaderSerial As String = "RD" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpperInvariant()
    Public ReadOnly OtherSerial As String = "FT" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpperInvariant()
    Public ReadOnly TagFilePath As String = IO.Path.Combine(Folder, "tags.txt")
    Private ReadOnly mIdentity As String

    ''' <summary>
    ''' WithReader False lists the other device alone. The module's serial line runs at Baud.
    ''' </summary>
    Public Sub New(ByVal WithReader As Boolean, ByVal Baud As Integer, ByVal ParamArray TagLines() As String)
        IO.Directory.CreateDirectory(Folder)
        mIdentity = StandInReader.Identity & "baud = " & Baud & vbLf
        SetTags(TagLines)
        Dim Devices As String = OtherSerial & " | 04036001 | USB serial cable | 00000001 | none.txt" & vbLf
        If WithReader Then Devices &= ReaderSerial & " | 0403A629 | UHF reader | 5A3C0F11 | tags.txt" & vbLf
        Dim SettingsPath As String = IO.Path.Combine(Folder, "devices.txt")
        IO.File.WriteAllText(SettingsPath, "# serial | USB ID | description | chip id | tag file" & vbLf & Devices)
        Environment.SetEnvironmentVariable(FTD2XX.D2XX.SettingsVariable, SettingsPath)
        Dim Status As RenleTro.FTDI.FTDI.StatusCode
        RenleTro.FTDI.FTDIUSBPort.Rescan(Status)
    End Sub

    ''' <summary>
    ''' Puts these tags in the field, as a user editing the tag file would.
    ''' </summary>
    Public Sub SetTags(ByVal ParamArray TagLines() As String)
        IO.File.WriteAllText(TagFilePath, mIdentity & String.Join(vbLf, TagLines) & vbLf)
    End Sub

    Public Function TagLines() As String()
        Return IO.File.ReadAllLines(TagFilePath).Where(Function(l) l.Contains("EPC=")).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            IO.Directory.Delete(Folder, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class
