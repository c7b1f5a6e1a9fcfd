' STAND-IN for the reader module: its identity and the tags in its field, kept in a plain text file
' that a user edits. Lines are
'     name = value                     the module's identity (serial, hardware, firmware, ...)
'     EPC=PC.EPC TID=... [PASS=KILL.ACCESS] [USER=...] [RSSI=-50] [ANT=1] [LOCK=0000] [OUT] [KILLED]
' all hex but RSSI and ANT; '#' starts a comment. OUT takes a tag out of the field; the module reads
' the file again whenever it changes, and writes what it does to a tag back into that tag's line.
Namespace StandIn

    ''' <summary>
    ''' One tag of the file.
    ''' </summary>
    Public Class FieldTag
        Public Line As Integer
        Public PC As UInt16
        Public EPC As New List(Of UInt16)
        Public TID As UInt16() = New UInt16() {}
        Public User As New List(Of UInt16)
        Public KillPassword As UInt32
        Public AccessPassword As UInt32
        Public RSSI As SByte = -50
        Public Antenna As Byte = 1
        Public Lock As UInt16
        Public Out As Boolean
        Public Killed As Boolean

        Public ReadOnly Property InField As Boolean
            Get
                Return Not Out AndAlso Not Killed
            End Get
        End Property

        ''' <summary>
        ''' The EPC words the PC's length field covers, as the tag backscatters them.
        ''' </summary>
        Public Function EPCWords() As UInt16()
            Dim Count As Integer = PC >> 11
            Return Enumerable.Range(0, Count).Select(Function(i) If(i < EPC.Count, EPC(i), 0US)).ToArray()
        End Function

        ''' <summary>
        ''' Gen2 StoredCRC over the PC and EPC words: CRC-16/CCITT, preset FFFF, ones complement.
        ''' </summary>
        Public Function StoredCRC() As UInt16
            Dim Writer As New RenleTro.Utility.ByteWriter
            Writer.Write(PC)
            Writer.Write(EPCWords())
            Dim Crc As UInteger = &HFFFFUI
            For Each b As Byte In Writer.Data
                Crc = Crc Xor (CUInt(b) << 8)
                For i As Integer = 1 To 8
                    Crc = If((Crc And &H8000UI) <> 0, (Crc << 1) Xor &H1021UI, Crc << 1) And &HFFFFUI
                Next
            Next
            Return CUShort(Crc Xor &HFFFFUI)
        End Function

        ''' <summary>
        ''' A memory bank as words: reserved (kill, access passwords), EPC (CRC, PC, EPC), TID, user.
        ''' </summary>
        Public Function Bank(ByVal Number As Byte) As UInt16()
            Select Case Number
                Case 0
                    Return New UInt16() {CUShort(KillPassword >> 16), CUShort(KillPassword And &HFFFFUI),
                                         CUShort(AccessPassword >> 16), CUShort(AccessPassword And &HFFFFUI)}
                Case 1
                    Return New UInt16() {StoredCRC(), PC}.Concat(EPC).ToArray()
                Case 2
                    Return TID
                Case 3
                    Return User.ToArray()
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes words into a bank from a word pointer. The TID bank and the EPC bank's CRC word
        ''' are read-only; False for them.
        ''' </summary>
        Public Function WriteBank(ByVal Number As Byte, ByVal Pointer As Integer, ByVal Words() As UInt16) As Boolean
            For i As Integer = 0 To Words.Length - 1
                Dim Address As Integer = Pointer + i
                Select Case Number
                    Case 0
                        If Address > 3 Then Return False
                        Dim Reserved() As UInt16 = Bank(0)
                        Reserved(Address) = Words(i)
                        KillPassword = (CUInt(Reserved(0)) << 16) Or Reserved(1)
                        AccessPassword = (CUInt(Reserved(2)) << 16) Or Reserved(3)
                    Case 1
                        If Address = 0 Then Return False
                        If Address = 1 Then
                            PC = Words(i)
                        Else
                            While EPC.Count < Address - 1
                                EPC.Add(0US)
                            End While
                            EPC(Address - 2) = Words(i)
                        End If
                    Case 3
                        While User.Count <= Address
                            User.Add(0US)
                        End While
                        User(Address) = Words(i)
                    Case Else
                        Return False
                End Select
            Next
            Return True
        End Function

        Public Shared Function Parse(ByVal Text As String, ByVal Line As Integer) As FieldTag
            Dim Tag As New FieldTag With {.Line = Line}
            For Each Token As String In Text.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim Pair() As String = Token.Split("="c)
                Dim Value As String = If(Pair.Length > 1, Pair(1), "")
                Select Case Pair(0).ToUpperInvariant()
                    Case "EPC"
                        Dim Parts() As String = Value.Split("."c)
                        Tag.PC = Words(Parts(0))(0)
                        Tag.EPC.AddRange(Words(Parts(Parts.Length - 1)))
                    Case "TID"
                        Tag.TID = Words(Value)
                    Case "USER"
                        Tag.User.AddRange(Words(Value))
                    Case "PASS"
                        Dim Parts() As String = Value.Split("."c)
                        Tag.KillPassword = Convert.ToUInt32(Parts(0), 16)
                        Tag.AccessPassword = Convert.ToUInt32(Parts(1), 16)
                    Case "RSSI"
                        Tag.RSSI = SByte.Parse(Value)
                    Case "ANT"
                        Tag.Antenna = Byte.Parse(Value)
                    Case "LOCK"
                        Tag.Lock = Convert.ToUInt16(Value, 16)
                    Case "OUT"
                        Tag.Out = True
                    Case "KILLED"
                        Tag.Killed = True
                End Select
            Next
            Return Tag
        End Function

        Private Shared Function Words(ByVal Hex As String) As UInt16()
            Return RenleTro.RFID.ThingMagic.Misc.HexStringToUInt16Array(Hex)
        End Function

        Private Shared Function Hex(ByVal Values As IEnumerable(Of UInt16)) As String
            Return String.Concat(Values.Select(Function(v) v.ToString("X4")))
        End Function

        Public Overrides Function ToString() As String
            Dim Text As String = String.Format("EPC={0:X4}.{1} TID={2} PASS={3:X8}.{4:X8}", PC, Hex(EPC), Hex(TID), KillPassword, AccessPassword)
            If User.Count > 0 Then Text &= " USER=" & Hex(User)
            Text &= String.Format(" RSSI={0} ANT={1}", RSSI, Antenna)
            If Lock <> 0 Then Text &= String.Format(" LOCK={0:X4}", Lock)
            If Out Then Text &= " OUT"
            If Killed Then Text &= " KILLED"
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' The tag file: identity settings and tags, read again when the file changes.
    ''' </summary>
    Public Class TagFile
        Public ReadOnly Path As String
        Private mText As String
        Private mLines As String()
        Public Settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Tags As New List(Of FieldTag)

        Public Sub New(ByVal Path As String)
            Me.Path = Path
            Refresh()
        End Sub

        ''' <summary>
        ''' Reads the file again if it changed since it was last read or written.
        ''' </summary>
        Public Sub Refresh()
            Dim Text As String = If(IO.File.Exists(Path), IO.File.ReadAllText(Path), "")
            If Text = mText Then Return
            mText = Text
            mLines = Text.Replace(vbCr, "").Split(ControlChars.Lf)
            Settings.Clear()
            Tags.Clear()
            For i As Integer = 0 To mLines.Length - 1
                Dim Line As String = mLines(i).Trim()
                If Line.Length = 0 OrElse Line.StartsWith("#") Then Continue For
                If Line.ToUpperInvariant().Contains("EPC=") Then
                    Tags.Add(FieldTag.Parse(Line, i))
                ElseIf Line.Contains("=") Then
                    Dim Cut As Integer = Line.IndexOf("="c)
                    Settings(Line.Substring(0, Cut).Trim()) = Line.Substring(Cut + 1).Trim()
                End If
            Next
        End Sub

        Public Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
            Dim Value As String = Nothing
            Return If(Settings.TryGetValue(Name, Value), Value, DefaultValue)
        End Function

        Public Function HexSetting(ByVal Name As String, ByVal DefaultValue As UInt32) As UInt32
            Return Convert.ToUInt32(Setting(Name, DefaultValue.ToString("X")), 16)
        End Function

        Public Function ListSetting(ByVal Name As String, ByVal DefaultValue As String) As Byte()
            Return Setting(Name, DefaultValue).Split(","c).Select(Function(v) Byte.Parse(v.Trim())).ToArray()
        End Function

        ''' <summary>
        ''' Puts the tag's state back into its line.
        ''' </summary>
        Public Sub Save(ByVal Tag As FieldTag)
            mLines(Tag.Line) = Tag.ToString()
            mText = String.Join(vbLf, mLines)
            IO.File.WriteAllText(Path, mText)
        End Sub
    End Class

End Namespace
