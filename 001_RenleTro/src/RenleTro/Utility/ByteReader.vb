Namespace RenleTro.Utility

    ''' <summary>
    ''' Reads big-endian fields from a byte array or a stream, in the order the Mercury protocol
    ''' puts them on the wire.
    ''' </summary>
    Public Class ByteReader
        Private mStream As IO.Stream

        Public Sub New(ByVal Data() As Byte)
            mStream = New IO.MemoryStream(Data, False)
        End Sub

        Public Sub New(ByVal Source As IO.Stream)
            mStream = Source
        End Sub

        Public ReadOnly Property Length As Long
            Get
                Return mStream.Length
            End Get
        End Property

        Public ReadOnly Property Position As Long
            Get
                Return mStream.Position
            End Get
        End Property

        Public ReadOnly Property BytesRemaining As Integer
            Get
                Return CInt(mStream.Length - mStream.Position)
            End Get
        End Property

        Public ReadOnly Property EndOfData As Boolean
            Get
                Return mStream.Position >= mStream.Length
            End Get
        End Property

        ''' <summary>
        ''' Returns up to Count bytes; fewer near the end, none at the end.
        ''' </summary>
        Public Function ReadBytes(ByVal Count As Integer) As Byte()
            Dim Buffer(Math.Max(0, Math.Min(Count, BytesRemaining)) - 1) As Byte
            Dim Done As Integer = 0
            While Done < Buffer.Length
                Dim Got As Integer = mStream.Read(Buffer, Done, Buffer.Length - Done)
                If Got <= 0 Then Exit While
                Done += Got
            End While
            Return Buffer
        End Function

        ''' <summary>
        ''' Reads Count bytes and puts them in machine order for BitConverter. Throws at the end of
        ''' the data, as a short field cannot be decoded.
        ''' </summary>
        Private Function ReadOrdered(ByVal Count As Integer) As Byte()
            Dim Bytes() As Byte = ReadBytes(Count)
            If Bytes.Length < Count Then Throw New IO.EndOfStreamException()
            If BitConverter.IsLittleEndian Then Array.Reverse(Bytes)
            Return Bytes
        End Function

        Public Function ReadByte() As Byte
            Return ReadOrdered(1)(0)
        End Function

        Public Function ReadSByte() As SByte
            Dim Value As Integer = ReadByte()
            Return CSByte(If(Value > 127, Value - 256, Value))
        End Function

        Public Function ReadBoolean() As Boolean
            Return ReadByte() <> 0
        End Function

        Public Function ReadUInt16() As UInt16
            Return BitConverter.ToUInt16(ReadOrdered(2), 0)
        End Function

        Public Function ReadUInt32() As UInt32
            Return BitConverter.ToUInt32(ReadOrdered(4), 0)
        End Function

        Public Function ReadUInt64() As UInt64
            Return BitConverter.ToUInt64(ReadOrdered(8), 0)
        End Function

        Public Function ReadUInt16Array(ByVal Count As Integer) As UInt16()
            Dim Values(Count - 1) As UInt16
            For i As Integer = 0 To Count - 1
                Values(i) = ReadUInt16()
            Next
            Return Values
        End Function

        Public Function ReadUInt32Array(ByVal Count As Integer) As UInt32()
            Dim Values(Count - 1) As UInt32
            For i As Integer = 0 To Count - 1
                Values(i) = ReadUInt32()
            Next
            Return Values
        End Function

    End Class

End Namespace
