' Stand-in for Microsoft SQL Server: TDS 7.4 token writing (answers) and parameter value
' reading (RPC requests), after the MS-TDS specification.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>Builds a server token stream in memory.</summary>
Friend Class TokenWriter
    ''' <summary>Polish_CI_AS (LCID 0x0415, code page 1250): the default collation and that of text columns.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H15, &H4, &HD0, 0, 0}
    Public Const ServerName As String = "127.0.0.1"

    Private ReadOnly ms As New MemoryStream()
    Public ReadOnly W As New BinaryWriter(ms)

    Public Function ToArray() As Byte()
        W.Flush()
        Return ms.ToArray()
    End Function

    Public Sub B(ParamArray values() As Integer)
        For Each v In values
            W.Write(CByte(v And &HFF))
        Next
    End Sub

    Public Sub U16(v As Integer)
        W.Write(CUShort(v))
    End Sub

    ''' <summary>B_VARCHAR (byte count of characters) or US_VARCHAR (ushort count).</summary>
    Public Sub Text(s As String, Optional wide As Boolean = False)
        If wide Then U16(s.Length) Else B(s.Length)
        W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        B(&HE3) : U16(3 + 2 * (newValue.Length + oldValue.Length)) : B(type)
        Text(newValue) : Text(oldValue)
    End Sub

    Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        B(&HE3) : U16(3 + newValue.Length + oldValue.Length) : B(type)
        B(newValue.Length) : W.Write(newValue)
        B(oldValue.Length) : W.Write(oldValue)
    End Sub

    Public Sub LoginAck()
        Const name = "Microsoft SQL Server"
        B(&HAD) : U16(1 + 4 + 1 + 2 * name.Length + 4)
        B(1, &H74, 0, 0, 4)   ' SQL interface, TDS 7.4
        Text(name)
        ' The reported version is always major 16, minor 0, build 0, not the build of a running
        ' server.
        B(16, 0, 0, 0)        ' program version
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(token As Integer, status As Integer, Optional curCmd As Integer = 0, Optional count As Long = 0)
        B(token) : U16(status) : U16(curCmd) : W.Write(count)
    End Sub

    Public Sub [Error](number As Integer, severity As Integer, message As String)
        If message.Length > 2000 Then message = message.Substring(0, 2000)
        B(&HAA) : U16(4 + 1 + 1 + 2 + 2 * message.Length + 1 + 2 * ServerName.Length + 1 + 4)
        W.Write(number) : B(1, severity)
        Text(message, True) : Text(ServerName) : B(0) : W.Write(1I)
    End Sub

    ''' <summary>COLMETADATA and one ROW token per row.</summary>
    Public Sub Result(cols As List(Of TdsColumn), rows As List(Of Object()))
        B(&H81) : U16(cols.Count)
        For Each c In cols
            ' Every column is reported as nullable and with no user type, whatever the source
            ' column allows.
            W.Write(0UI) : U16(1)   ' user type, flags: nullable
            c.WriteTypeInfo(Me)
            Text(c.Name)
        Next
        For Each r In rows
            B(&HD1)
            For i = 0 To cols.Count - 1
                cols(i).WriteValue(Me, r(i))
            Next
        Next
    End Sub
End Class

''' <summary>A result column: its TDS type chosen from the .NET type Npgsql reports, and its values.</summary>
Friend Class TdsColumn
    Public Name As String
    Private Kind As Char            ' I int, F float, D decimal, B bit, T datetime, S nvarchar
    Private Size As Integer         ' I/F: bytes
    Private Scale As Integer        ' D
    Private Plp As Boolean          ' S: nvarchar(max)
    Private Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Public Sub New(name As String, type As Type, rows As List(Of Object()), index As Integer)
        Me.Name = name
        Select Case System.Type.GetTypeCode(type)
            Case TypeCode.Int16, TypeCode.Byte, TypeCode.SByte : Kind = "I"c : Size = 2
            Case TypeCode.Int32, TypeCode.UInt16 : Kind = "I"c : Size = 4
            Case TypeCode.Int64, TypeCode.UInt32 : Kind = "I"c : Size = 8
            Case TypeCode.Single : Kind = "F"c : Size = 4
            Case TypeCode.Double : Kind = "F"c : Size = 8
            Case TypeCode.Boolean : Kind = "B"c
            Case TypeCode.DateTime : Kind = "T"c
            Case TypeCode.Decimal
                Kind = "D"c
                For Each r In rows   ' one scale for the column: the largest of its values
                    If TypeOf r(index) Is Decimal Then Scale = Math.Max(Scale, (Decimal.GetBits(CDec(r(index)))(3) >> 16) And &HFF)
                Next
            ' Types with no case here, such as Guid, byte arrays and TimeSpan, are sent as
            ' nvarchar text (binary as a 0x hex string). SQL Server would send them as
            ' uniqueidentifier, varbinary or time.
            Case Else
                Kind = "S"c
                For Each r In rows
                    If r(index) IsNot Nothing AndAlso r(index) IsNot DBNull.Value Then
                        Dim s = AsText(r(index))
                        r(index) = s
                        If s.Length > 4000 Then Plp = True
                    End If
                Next
        End Select
    End Sub

    Public Sub WriteTypeInfo(t As TokenWriter)
        Select Case Kind
            Case "I"c : t.B(&H26, Size)
            Case "F"c : t.B(&H6D, Size)
            Case "B"c : t.B(&H68, 1)
            ' Every date and timestamp goes out as the legacy 8-byte DATETIME, rounded to 1/300 s
            ' from a 1900 day zero. This holds even where SQL Server would send date or datetime2.
            Case "T"c : t.B(&H6F, 8)
            ' Precision is always 38, and the scale is the largest scale among the column's
            ' values. SQL Server takes both from the column's declared type.
            Case "D"c : t.B(&H6A, 17, 38, Scale)
            Case Else
                ' Text columns always carry the fixed Polish collation and a size of 8000 bytes or
                ' max, not the column's own collation and declared length.
                t.B(&HE7) : t.U16(If(Plp, &HFFFF, 8000)) : t.W.Write(TokenWriter.Collation)
        End Select
    End Sub

    Public Sub WriteValue(t As TokenWriter, v As Object)
        Dim isNull = v Is Nothing OrElse v Is DBNull.Value
        Select Case Kind
            Case "S"c
                If Plp Then
                    If isNull Then t.W.Write(ULong.MaxValue) : Return
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    t.W.Write(CULng(b.Length))
                    If b.Length > 0 Then t.W.Write(b.Length) : t.W.Write(b)
                    t.W.Write(0I)
                Else
                    If isNull Then t.U16(&HFFFF) : Return
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    t.U16(b.Length) : t.W.Write(b)
                End If
                Return
        End Select
        If isNull Then t.B(0) : Return
        Select Case Kind
            Case "I"c
                t.B(Size)
                Dim n = Convert.ToInt64(v)
                Select Case Size
                    Case 2 : t.W.Write(CShort(n))
                    Case 4 : t.W.Write(CInt(n))
                    Case Else : t.W.Write(n)
                End Select
            Case "F"c
                t.B(Size)
                If Size = 4 Then t.W.Write(Convert.ToSingle(v)) Else t.W.Write(Convert.ToDouble(v))
            Case "B"c
                t.B(1, If(CBool(v), 1, 0))
            Case "T"c
                Dim d = CDate(v)
                Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))   ' 1/300 s
                If ticks >= 25920000 Then ticks = 25919999
                t.B(8) : t.W.Write(CInt((d.Date - Day0).TotalDays)) : t.W.Write(CUInt(ticks))
            Case "D"c
                Dim bits = Decimal.GetBits(CDec(v))
                Dim m = (New BigInteger(bits(2) And &HFFFFFFFFL) << 64) + (New BigInteger(bits(1) And &HFFFFFFFFL) << 32) + New BigInteger(bits(0) And &HFFFFFFFFL)
                m *= BigInteger.Pow(10, Scale - ((bits(3) >> 16) And &HFF))
                Dim mag(15) As Byte, raw = m.ToByteArray()
                Array.Copy(raw, mag, Math.Min(16, raw.Length))
                t.B(17, If(bits(3) < 0, 0, 1)) : t.W.Write(mag)
        End Select
    End Sub

    Private Shared Function AsText(v As Object) As String
        If TypeOf v Is Byte() Then Return "0x" & Convert.ToHexString(CType(v, Byte()))
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function
End Class

''' <summary>Reads RPC parameter values (TYPE_INFO followed by the value) into .NET values.</summary>
Friend Module TdsValues
    Private ReadOnly Day0 As New DateTime(1900, 1, 1)
    Private ReadOnly Ansi As Encoding = Encoding.GetEncoding(1250, EncoderFallback.ReplacementFallback, DecoderFallback.ReplacementFallback)

    Public Function ReadValue(r As BinaryReader) As Object
        Dim type As Integer = r.ReadByte()
        Select Case type
            Case &H30 : Return Fixed(type, 1, r)                    ' INT1
            Case &H32 : Return Fixed(type, 1, r)                    ' BIT
            Case &H34 : Return Fixed(type, 2, r)                    ' INT2
            Case &H38, &H3B, &H7A, &H3A : Return Fixed(type, 4, r)  ' INT4, FLT4, MONEY4, DATETIM4
            Case &H7F, &H3E, &H3C, &H3D : Return Fixed(type, 8, r)  ' INT8, FLT8, MONEY, DATETIME
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24                 ' INTN, BITN, FLTN, MONEYN, DATETIMN, GUID
                r.ReadByte()
                Dim n = r.ReadByte()
                Return If(n = 0, Nothing, Fixed(type, n, r))
            Case &H6A, &H6C                                         ' DECIMALN, NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte(), n = r.ReadByte()
                If n = 0 Then Return Nothing
                Dim negative = r.ReadByte() = 0
                Dim mag(11) As Byte
                Array.Copy(r.ReadBytes(n - 1), mag, Math.Min(12, n - 1))
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), negative, scale)
            Case &H28                                               ' DATE
                If r.ReadByte() = 0 Then Return Nothing
                Return New DateTime(ReadUInt(r, 3) * TimeSpan.TicksPerDay)
            Case &H29, &H2A, &H2B                                   ' TIME, DATETIME2, DATETIMEOFFSET
                Dim scale = r.ReadByte(), n As Integer = r.ReadByte()
                If n = 0 Then Return Nothing
                Dim timeLen = If(scale <= 2, 3, If(scale <= 4, 4, 5))
                Dim time = ReadUInt(r, timeLen) * CLng(Math.Pow(10, 7 - scale))
                If type = &H29 Then Return New TimeSpan(time)
                Dim d = New DateTime(ReadUInt(r, 3) * TimeSpan.TicksPerDay + time)
                If type = &H2A Then Return d
                r.ReadInt16()   ' the offset: the value itself is in UTC, which is what timestamptz takes
                Return New DateTimeOffset(d, TimeSpan.Zero)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD                  ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim max = r.ReadUInt16()
                If type <> &HA5 AndAlso type <> &HAD Then r.ReadBytes(5)
                Dim data As Byte()
                If max = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim n = r.ReadUInt16()
                    data = If(n = &HFFFF, Nothing, r.ReadBytes(n))
                End If
                Return Decode(type, data)
            Case &H63, &H23, &H22                                   ' NTEXT, TEXT, IMAGE
                r.ReadInt32()
                If type <> &H22 Then r.ReadBytes(5)
                Dim n = r.ReadInt32()
                Return Decode(type, If(n < 0, Nothing, r.ReadBytes(n)))
        End Select
        ' Types with no case above, such as XML, table-valued and user-defined types, are rejected
        ' here, though SQL Server accepts them.
        Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
    End Function

    Private Function Fixed(type As Integer, n As Integer, r As BinaryReader) As Object
        Select Case type
            Case &H32, &H68 : Return r.ReadByte() <> 0
            Case &H3B, &H3E, &H6D : Return If(n = 4, CObj(r.ReadSingle()), r.ReadDouble())
            Case &H7A, &H3C, &H6E
                If n = 4 Then Return r.ReadInt32() / 10000D
                Dim hi = r.ReadInt32()
                Return ((CLng(hi) << 32) Or r.ReadUInt32()) / 10000D
            Case &H3A, &H3D, &H6F
                If n = 4 Then Return Day0.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                Dim days = r.ReadInt32()
                Return Day0.AddDays(days).AddMilliseconds(Math.Floor(r.ReadUInt32() / 0.3 + 0.5))
            Case &H24 : Return New Guid(r.ReadBytes(16))
        End Select
        Select Case n   ' integers
            Case 1 : Return CShort(r.ReadByte())
            Case 2 : Return r.ReadInt16()
            Case 4 : Return r.ReadInt32()
            Case Else : Return r.ReadInt64()
        End Select
    End Function

    Private Function ReadUInt(r As BinaryReader, n As Integer) As Long
        Dim v As Long = 0
        For i = 0 To n - 1
            v = v Or (CLng(r.ReadByte()) << (8 * i))
        Next
        Return v
    End Function

    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.ReadInt32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
    End Function

    Private Function Decode(type As Integer, data As Byte()) As Object
        If data Is Nothing Then Return Nothing
        Select Case type
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Ansi.GetString(data)
        End Select
        Return data
    End Function
End Module
