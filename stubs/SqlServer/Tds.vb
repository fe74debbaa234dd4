' TDS wire format for the SQL Server stand-in: packets, and the tokens and values it reads and writes.
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text

' Reads and writes whole TDS messages (one or more packets) on a client's stream.
Friend Class TdsStream
    Private ReadOnly _stream As NetworkStream
    Private _packetId As Byte
    Public PacketSize As Integer = 4096

    Public Sub New(ByVal stream As NetworkStream)
        _stream = stream
    End Sub

    ' Returns Nothing when the client has gone.
    Public Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header(7) As Byte
            If Not ReadExact(header) Then Return Nothing
            type = header(0)
            ' Packets are joined by their status bit alone. The packet id and the SPID in the
            ' header are never read here.
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadExact(body) Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Function ReadExact(ByVal buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = _stream.Read(buffer, done, buffer.Length - done)
            If n <= 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Public Sub SendMessage(ByVal type As Byte, ByVal data As Byte())
        Dim chunk As Integer = PacketSize - 8
        Dim offset As Integer = 0
        Do
            Dim size As Integer = Math.Min(chunk, data.Length - offset)
            Dim last As Boolean = offset + size >= data.Length
            ' Bytes 4 and 5 (the SPID) and byte 7 stay zero on every packet here. SQL Server puts
            ' the session's id in bytes 4 and 5 of the packets it sends.
            Dim packet(size + 7) As Byte
            packet(0) = type
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            _packetId = CByte((_packetId + 1) And &HFF)
            packet(6) = _packetId
            Array.Copy(data, offset, packet, 8, size)
            _stream.Write(packet, 0, packet.Length)
            offset += size
            If last Then Exit Do
        Loop
    End Sub
End Class

' The column kinds the stand-in sends back, chosen from the .NET type PostgreSQL's value reads as.
Friend Enum ColumnKind
    Int2
    Int4
    Int8
    Float8
    Numeric
    Timestamp
    Bit
    Binary
    Text
End Enum

' Builds a token stream (little-endian, UCS-2 strings).
Friend Class TokenWriter
    Private ReadOnly _ms As New MemoryStream
    Private ReadOnly _w As BinaryWriter
    ' The collation sent with every string: Latin1_General (LCID 1033), case-insensitive.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New()
        _w = New BinaryWriter(_ms, Encoding.Unicode)
    End Sub

    Public ReadOnly Property Length As Long
        Get
            Return _ms.Length
        End Get
    End Property

    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function

    Public Sub Bytes(ByVal ParamArray data As Byte())
        _w.Write(data)
    End Sub

    Public Sub UShort16(ByVal value As Integer)
        _w.Write(CUShort(value))
    End Sub

    Public Sub Int32(ByVal value As Integer)
        _w.Write(value)
    End Sub

    Public Sub BVarchar(ByVal text As String)
        _w.Write(CByte(text.Length))
        _w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub UsVarchar(ByVal text As String)
        _w.Write(CUShort(text.Length))
        _w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' A token with a USHORT length in front of its body.
    Public Sub Sized(ByVal token As Byte, ByVal body As TokenWriter)
        _w.Write(token)
        _w.Write(CUShort(body.Length))
        _w.Write(body.ToArray())
    End Sub

    Public Sub EnvChange(ByVal kind As Byte, ByVal newValue As String, ByVal oldValue As String)
        Dim body As New TokenWriter
        body.Bytes(kind)
        body.BVarchar(newValue)
        body.BVarchar(oldValue)
        Sized(&HE3, body)
    End Sub

    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        _w.Write(token)
        _w.Write(CUShort(status))
        _w.Write(CUShort(curCmd))
        _w.Write(count)
    End Sub

    Public Sub ErrorToken(ByVal number As Integer, ByVal message As String, ByVal server As String)
        Dim body As New TokenWriter
        body.Int32(number)
        ' State 1 and class 16 are fixed here for every error. SQL Server sends each error's own
        ' state and severity.
        body.Bytes(1, 16)
        body.UsVarchar(message)
        body.BVarchar(server)
        body.BVarchar("")
        ' The line number is always 1 here and the procedure name empty. SQL Server reports the
        ' failing statement's line and procedure.
        body.Int32(1)
        Sized(&HAA, body)
    End Sub

    Public Sub ColumnMetadata(ByVal names As IList(Of String), ByVal kinds As IList(Of ColumnKind), ByVal scales As IList(Of Integer))
        _w.Write(CByte(&H81))
        _w.Write(CUShort(names.Count))
        For i As Integer = 0 To names.Count - 1
            ' Every column goes out with user type 0 and flags 1, meaning nullable. SQL Server
            ' sends each column's real nullability and other flags.
            _w.Write(0)
            _w.Write(CUShort(1))
            Select Case kinds(i)
                Case ColumnKind.Int2 : Bytes(&H26, 2)
                Case ColumnKind.Int4 : Bytes(&H26, 4)
                Case ColumnKind.Int8 : Bytes(&H26, 8)
                Case ColumnKind.Float8 : Bytes(&H6D, 8)
                Case ColumnKind.Bit : Bytes(&H68, 1)
                Case ColumnKind.Timestamp : Bytes(&H6F, 8)
                ' Numeric columns always report precision 38 here. SQL Server reports the column's
                ' declared precision.
                Case ColumnKind.Numeric : Bytes(&H6A, 17, 38, CByte(scales(i)))
                ' Binary and text columns are always described as the max types (length 0xFFFF),
                ' whatever their source length. SQL Server sends the declared length for sized
                ' columns.
                Case ColumnKind.Binary : Bytes(&HA5) : UShort16(&HFFFF)
                Case Else : Bytes(&HE7) : UShort16(&HFFFF) : Bytes(Collation)
            End Select
            BVarchar(If(names(i), ""))
        Next
    End Sub

    Public Sub Row(ByVal values As Object(), ByVal kinds As IList(Of ColumnKind), ByVal scales As IList(Of Integer))
        _w.Write(CByte(&HD1))
        For i As Integer = 0 To values.Length - 1
            Dim v As Object = values(i)
            Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case kinds(i)
                Case ColumnKind.Int2, ColumnKind.Int4, ColumnKind.Int8, ColumnKind.Float8, ColumnKind.Bit, ColumnKind.Timestamp, ColumnKind.Numeric
                    If isNull Then
                        _w.Write(CByte(0))
                    Else
                        FixedValue(v, kinds(i), scales(i))
                    End If
                Case ColumnKind.Binary
                    Plp(If(isNull, Nothing, CType(v, Byte())))
                Case Else
                    Plp(If(isNull, Nothing, Encoding.Unicode.GetBytes(TextOf(v))))
            End Select
        Next
    End Sub

    Private Sub FixedValue(ByVal v As Object, ByVal kind As ColumnKind, ByVal scale As Integer)
        Select Case kind
            Case ColumnKind.Int2 : Bytes(2) : _w.Write(Convert.ToInt16(v))
            Case ColumnKind.Int4 : Bytes(4) : _w.Write(Convert.ToInt32(v))
            Case ColumnKind.Int8 : Bytes(8) : _w.Write(Convert.ToInt64(v))
            Case ColumnKind.Float8 : Bytes(8) : _w.Write(Convert.ToDouble(v))
            Case ColumnKind.Bit : Bytes(1, CByte(If(Convert.ToBoolean(v), 1, 0)))
            Case ColumnKind.Timestamp
                Dim d As DateTime = Convert.ToDateTime(v)
                Dim days As Integer = CInt(Math.Floor((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                Bytes(8)
                _w.Write(days)
                _w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case ColumnKind.Numeric
                Dim d As Decimal = Convert.ToDecimal(v)
                Dim scaled As BigInteger = BigInteger.Abs(New BigInteger(Decimal.Round(d, scale) * CDec(Math.Pow(10, scale))))
                Dim magnitude(15) As Byte
                Dim raw As Byte() = scaled.ToByteArray()
                Array.Copy(raw, magnitude, Math.Min(raw.Length, 16))
                Bytes(17, CByte(If(d < 0, 0, 1)))
                _w.Write(magnitude)
        End Select
    End Sub

    Private Shared Function TextOf(ByVal v As Object) As String
        If TypeOf v Is DateTime Then Return CType(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff")
        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' A partially length-prefixed value (varchar(max) and varbinary(max)).
    Private Sub Plp(ByVal data As Byte())
        If data Is Nothing Then
            _w.Write(ULong.MaxValue)
            Return
        End If
        _w.Write(CULng(data.Length))
        If data.Length > 0 Then
            _w.Write(data.Length)
            _w.Write(data)
        End If
        _w.Write(0)
    End Sub
End Class

' Reads the values of a client message.
Friend Class TokenReader
    Private ReadOnly _data As Byte()
    Public Position As Integer

    Public Sub New(ByVal data As Byte(), ByVal position As Integer)
        _data = data
        Me.Position = position
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Position >= _data.Length
        End Get
    End Property

    Public Function Byte8() As Byte
        Position += 1
        Return _data(Position - 1)
    End Function

    Public Function UShort16() As Integer
        Position += 2
        Return BitConverter.ToUInt16(_data, Position - 2)
    End Function

    Public Function Int32() As Integer
        Position += 4
        Return BitConverter.ToInt32(_data, Position - 4)
    End Function

    Public Function Take(ByVal count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(_data, Position, result, 0, count)
        Position += count
        Return result
    End Function

    Public Function Ucs2(ByVal chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    ' One RPC parameter value, after its name and status byte: TYPE_INFO then the value.
    Public Function TypedValue() As Object
        Dim type As Byte = Byte8()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN, BITN, FLTN, DATETIMN, MONEYN, GUID
                Byte8()
                Dim len As Integer = Byte8()
                If len = 0 Then Return DBNull.Value
                Dim raw As Byte() = Take(len)
                Select Case type
                    Case &H26
                        Select Case len
                            Case 1 : Return CInt(raw(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(raw, 0))
                            Case 4 : Return BitConverter.ToInt32(raw, 0)
                            Case Else : Return BitConverter.ToInt64(raw, 0)
                        End Select
                    Case &H68 : Return raw(0) <> 0
                    Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(raw, 0)), BitConverter.ToDouble(raw, 0))
                    Case &H6F
                        Dim days As Integer = If(len = 4, BitConverter.ToUInt16(raw, 0), BitConverter.ToInt32(raw, 0))
                        Dim time As Double = If(len = 4, BitConverter.ToUInt16(raw, 2) * 60000.0, BitConverter.ToUInt32(raw, 4) / 0.3)
                        Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(time)
                    Case &H6E
                        Dim units As Long = If(len = 4, BitConverter.ToInt32(raw, 0), (CLng(BitConverter.ToInt32(raw, 0)) << 32) Or BitConverter.ToUInt32(raw, 4))
                        Return units / 10000D
                    Case Else : Return New Guid(raw)
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                Byte8()
                Byte8()
                Dim scale As Integer = Byte8()
                Dim len As Integer = Byte8()
                If len = 0 Then Return DBNull.Value
                Dim positive As Boolean = Byte8() = 1
                Dim magnitude As New BigInteger(Take(len - 1).Concat({CByte(0)}).ToArray())
                Dim value As Decimal = CDec(magnitude) / CDec(Math.Pow(10, scale))
                Return If(positive, value, -value)
            Case &H28 ' DATEN
                Dim len As Integer = Byte8()
                If len = 0 Then Return DBNull.Value
                Return DateOf(Take(3))
            Case &H2A ' DATETIME2N
                Dim scale As Integer = Byte8()
                Dim len As Integer = Byte8()
                If len = 0 Then Return DBNull.Value
                Dim raw As Byte() = Take(len)
                Dim ticks As Long = 0
                For i As Integer = len - 4 To 0 Step -1
                    ticks = (ticks << 8) Or raw(i)
                Next
                Return DateOf(raw.Skip(len - 3).ToArray()).AddTicks(ticks * CLng(Math.Pow(10, 7 - scale)))
            Case &HE7, &HA7, &HEF, &HAF ' NVARCHAR, VARCHAR, NCHAR, CHAR
                Dim maxLen As Integer = UShort16()
                Take(5)
                Dim raw As Byte() = SizedBytes(maxLen = &HFFFF)
                If raw Is Nothing Then Return DBNull.Value
                ' CHAR and VARCHAR values are decoded with code page 1252 whatever collation came
                ' with them, since that collation is skipped above. SQL Server uses the
                ' collation's code page.
                Return If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(raw), Encoding.GetEncoding(1252).GetString(raw))
            Case &HA5, &HAD ' VARBINARY, BINARY
                Dim maxLen As Integer = UShort16()
                Dim raw As Byte() = SizedBytes(maxLen = &HFFFF)
                If raw Is Nothing Then Return DBNull.Value
                Return raw
            Case Else
                ' RPC parameter types outside this list throw here, among them time,
                ' datetimeoffset and xml. SQL Server accepts those types.
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported by the stand-in.")
        End Select
    End Function

    Private Shared Function DateOf(ByVal raw As Byte()) As DateTime
        Return New DateTime(1, 1, 1).AddDays(raw(0) Or (raw(1) << 8) Or (raw(2) << 16))
    End Function

    Private Function SizedBytes(ByVal plp As Boolean) As Byte()
        If Not plp Then
            Dim len As Integer = UShort16()
            If len = &HFFFF Then Return Nothing
            Return Take(len)
        End If
        Dim total As ULong = BitConverter.ToUInt64(_data, Position)
        Position += 8
        If total = ULong.MaxValue Then Return Nothing
        Dim result As New MemoryStream
        Do
            Dim chunk As Integer = Int32()
            If chunk = 0 Then Exit Do
            result.Write(Take(chunk), 0, chunk)
        Loop
        Return result.ToArray()
    End Function
End Class
