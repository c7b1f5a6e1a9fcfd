Namespace RenleTro.Utility

    ''' <summary>
    ''' Builds a byte array field by field. The Mercury protocol is big-endian on the wire, so
    ''' multi-byte values are written most significant byte first unless BigEndian is False.
    ''' </summary>
    Public Class ByteWriter
        Private mStream As New IO.MemoryStream
        Private mBigEndian As Boolean

        Public Sub New(Optional ByVal BigEndian As Boolean = True)
            mBigEndian = BigEndian
        End Sub

        ''' <summary>
        ''' A copy of everything written so far.
        ''' </summary>
        Public ReadOnly Property Data As Byte()
            Get
                Return mStream.ToArray()
            End Get
        End Property

        Private Sub WriteOrdered(ByVal Bytes() As Byte)
            ' BitConverter gives the machine's order, which is little-endian here.
            If mBigEndian = BitConverter.IsLittleEndian Then Array.Reverse(Bytes)
            mStream.Write(Bytes, 0, Bytes.Length)
        End Sub

        Public Sub Write(ByVal Value As Byte)
            mStream.WriteByte(Value)
        End Sub

        Public Sub Write(ByVal Value As Boolean)
            mStream.WriteByte(If(Value, CByte(1), CByte(0)))
        End Sub

        Public Sub Write(ByVal Value As UInt16)
            WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        Public Sub Write(ByVal Value As UInt32)
            WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        Public Sub Write(ByVal Value As Integer)
            WriteOrdered(BitConverter.GetBytes(Value))
        End Sub

        ''' <summary>
        ''' Nothing writes no bytes.
        ''' </summary>
        Public Sub Write(ByVal Values() As Byte)
            If Values IsNot Nothing Then mStream.Write(Values, 0, Values.Length)
        End Sub

        Public Sub Write(ByVal Values() As UInt16)
            If Values Is Nothing Then Return
            For Each Value As UInt16 In Values
                Write(Value)
            Next
        End Sub

        Public Sub Write(ByVal Values() As UInt32)
            If Values Is Nothing Then Return
            For Each Value As UInt32 In Values
                Write(Value)
            Next
        End Sub

    End Class

End Namespace
