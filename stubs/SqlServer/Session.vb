' Stand-in for Microsoft SQL Server: one client connection. Speaks TDS 7.4 without
' encryption and runs the client's SQL on its own PostgreSQL connection (Npgsql).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' Serves one client connection on its own thread. It reads TDS messages, answers pre-login and
''' login, and runs batches, RPC calls and transaction requests on a PostgreSQL connection opened at
''' login with the client's user name and password. Unlike SQL Server, it never negotiates
''' encryption and handles one request at a time, so an attention message finds nothing left to
''' cancel and is only acknowledged.
''' </summary>
Friend Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly net As NetworkStream
    Private ReadOnly id As Integer
    Private packetSize As Integer = 4096
    Private pg As NpgsqlConnection
    Private inTransaction As Boolean
    Private transactionId As Long

    Public Sub New(client As TcpClient, id As Integer)
        Me.client = client
        Me.id = id
        net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' Unlike SQL Server, whose reset flag restores the whole session state, this only
                ' rolls back an open transaction and keeps every other setting of the PostgreSQL
                ' session.
                If (status And &H18) <> 0 Then ResetConnection()
                Select Case type
                    Case &H12 : Send(PreloginAnswer)
                    Case &H10 : If Not Login(msg) Then Exit Do
                    Case 1 : Send(Batch(msg))
                    Case 3 : Send(Rpc(msg))
                    Case 6   ' attention: everything was already answered, acknowledge it
                        Log("attention")
                        Dim t As New TokenWriter()
                        t.Done(&HFD, &H20)
                        Send(t.ToArray())
                    Case &HE : Send(TransactionRequest(msg))
                    Case Else : Send(ErrorAnswer(&HFD, 50000, 16, "Request type " & type & " is not supported."))
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
            ' the client went away
        Catch ex As Exception
            Log("connection failed: " & ex.ToString())
        Finally
            pg?.Dispose()
            client.Dispose()
            Log("closed")
        End Try
    End Sub

    Private Sub Log(text As String)
        Console.WriteLine("[{0:HH:mm:ss.fff} #{1}] {2}", DateTime.Now, id, text)
    End Sub

    ' ---- packets ----

    ''' <summary>Reads one message (packets up to the one marked end-of-message); Nothing at end of stream.</summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream()
        Dim first = True
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim data = ReadExact(h(2) * 256 + h(3) - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (h(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte, got = 0
        While got < n
            Dim k = net.Read(buf, got, n - got)
            If k = 0 Then Return Nothing
            got += k
        End While
        Return buf
    End Function

    ''' <summary>Sends a tabular answer, split into packets of the negotiated size.</summary>
    Private Sub Send(data As Byte())
        Dim off = 0, packetId = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - off)
            Dim last = off + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = CByte(If(last, 1, 0))
            p(2) = CByte((n + 8) >> 8) : p(3) = CByte((n + 8) And &HFF)
            p(6) = CByte(packetId And &HFF)
            Buffer.BlockCopy(data, off, p, 8, n)
            net.Write(p, 0, p.Length)
            off += n : packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    ' ---- pre-login and login ----

    ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT = 0 (ok), MARS = off
    Private Shared ReadOnly PreloginAnswer As Byte() = {
        0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
        16, 0, 0, 0, 0, 0, 2, 0, 0}

    Private Function Login(d As Byte()) As Boolean
        Dim field = Function(o As Integer) Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, o), 2 * BitConverter.ToUInt16(d, o + 2))
        Dim user = field(40), database = field(68)
        Dim pw(2 * BitConverter.ToUInt16(d, 46) - 1) As Byte
        Array.Copy(d, BitConverter.ToUInt16(d, 44), pw, 0, pw.Length)
        For i = 0 To pw.Length - 1   ' undo the scrambling: XOR 0xA5, then swap the nibbles
            Dim b = pw(i) Xor &HA5
            pw(i) = CByte(((b << 4) Or (b >> 4)) And &HFF)
        Next
        Dim requestedSize = CInt(BitConverter.ToUInt32(d, 8))
        Log("login user=" & user & " database=" & database)

        Dim cs As New NpgsqlConnectionStringBuilder With {
            .Host = "127.0.0.1", .Port = 5432, .Username = user, .Password = Encoding.Unicode.GetString(pw),
            .SslMode = SslMode.Disable, .Pooling = False, .ApplicationName = "SqlServer stand-in"}
        If database <> "" Then cs.Database = database.ToLowerInvariant()
        Try
            pg = New NpgsqlConnection(cs.ConnectionString)
            pg.Open()
        Catch ex As Exception
            Log("login failed: " & ex.Message)
            Dim pe = TryCast(ex, PostgresException)
            If pe IsNot Nothing AndAlso pe.SqlState = "3D000" Then
                Send(ErrorAnswer(&HFD, 4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed."))
            Else
                ' Any other failure, including PostgreSQL being unreachable, is reported as error
                ' 18456, whereas SQL Server uses that number only for failed authentication.
                Send(ErrorAnswer(&HFD, 18456, 14, "Login failed for user '" & user & "'."))
            End If
            Return False
        End Try

        Dim t As New TokenWriter()
        t.EnvChange(1, database, "master")
        t.EnvChangeBytes(7, TokenWriter.Collation, Array.Empty(Of Byte)())
        t.EnvChange(2, "us_english", "")
        t.LoginAck()
        If requestedSize >= 512 AndAlso requestedSize <= 32767 Then
            t.EnvChange(4, requestedSize.ToString(), packetSize.ToString())
        Else
            requestedSize = packetSize
        End If
        t.Done(&HFD, 0)
        Send(t.ToArray())
        packetSize = requestedSize
        Return True
    End Function

    ''' <summary>The reset flag of a pooled connection: drop an open transaction.</summary>
    Private Sub ResetConnection()
        If Not inTransaction Then Return
        inTransaction = False
        Try
            RunPlain("ROLLBACK")
        Catch ex As NpgsqlException
            Log("reset: " & ex.Message)
        End Try
    End Sub

    ' ---- requests ----

    Private Function Batch(d As Byte()) As Byte()
        Dim headers = BitConverter.ToInt32(d, 0)   ' ALL_HEADERS
        Return Execute(Encoding.Unicode.GetString(d, headers, d.Length - headers), New List(Of NpgsqlParameter), False)
    End Function

    Private Function Rpc(d As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(d))
        r.BaseStream.Position = BitConverter.ToInt32(d, 0)   ' ALL_HEADERS
        Dim nameLength = r.ReadUInt16()
        Dim proc = If(nameLength = &HFFFF, "#" & r.ReadUInt16(), Encoding.Unicode.GetString(r.ReadBytes(2 * nameLength)))
        r.ReadUInt16()   ' option flags
        Dim names As New List(Of String), values As New List(Of Object)
        Try
            While r.BaseStream.Position < d.Length AndAlso d(CInt(r.BaseStream.Position)) < &H80
                names.Add(Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte())))
                r.ReadByte()   ' status flags
                values.Add(TdsValues.ReadValue(r))
            End While
        Catch ex As Exception
            Return ErrorAnswer(&HFE, 50000, 16, "Bad parameter: " & ex.Message)
        End Try

        Dim prms As New List(Of NpgsqlParameter)
        ' Of the system procedures called by id, only sp_executesql (id 10) is run. SQL Server
        ' also serves the others, such as sp_prepare and sp_execute, which get error 2812 here.
        If proc = "#10" OrElse proc.ToLowerInvariant().EndsWith("sp_executesql") Then
            For i = 2 To names.Count - 1
                prms.Add(ToParameter(names(i), values(i)))
            Next
            Return Execute(CStr(values(0)), prms, True)
        ElseIf Not proc.StartsWith("#") Then   ' a stored procedure by name: CALL it with the parameters
            For i = 0 To names.Count - 1
                prms.Add(ToParameter(names(i), values(i)))
            Next
            Return Execute("CALL " & proc & "(" & String.Join(", ", names) & ")", prms, True, False)
        End If
        Return ErrorAnswer(&HFE, 2812, 16, "Could not find stored procedure with id " & proc.Substring(1) & ".")
    End Function

    Private Shared Function ToParameter(name As String, value As Object) As NpgsqlParameter
        Dim p As New NpgsqlParameter(name.TrimStart("@"c), If(value, DBNull.Value))
        ' text goes untyped so that PostgreSQL converts it where needed, like SQL Server does
        If TypeOf value Is String OrElse value Is Nothing Then p.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown
        Return p
    End Function

    ''' <summary>Runs SQL (rewritten where needed) statement by statement and answers with the result
    ''' sets and row counts, or with PostgreSQL's error.</summary>
    Private Function Execute(sql As String, prms As List(Of NpgsqlParameter), inProc As Boolean, Optional rewrite As Boolean = True) As Byte()
        Dim statements = If(rewrite, TSql.Statements(sql), New List(Of String) From {sql})
        Dim pgSql = String.Join(";" & Environment.NewLine, statements)
        Log("sql: " & sql & If(pgSql <> sql, Environment.NewLine & "    -> " & pgSql, "") &
            If(prms.Count > 0, Environment.NewLine & "    params: " & String.Join(", ", prms.Select(Function(p) p.ParameterName & "=" & Convert.ToString(p.Value))), ""))
        Dim t As New TokenWriter()
        Dim doneToken = If(inProc, &HFF, &HFD)
        Try
            For Each statement In statements
                Using cmd As New NpgsqlCommand(statement, pg)
                    cmd.CommandTimeout = 0
                    For Each p In prms
                        cmd.Parameters.Add(If(statements.Count = 1, p, p.Clone()))
                    Next
                    ' rows of INSERT/UPDATE/DELETE ... RETURNING count as affected rows (ExecuteNonQuery)
                    Dim curCmd = If(Regex.IsMatch(statement, "^\s*(insert|update|delete|merge)\b", RegexOptions.IgnoreCase), &HC3, &HC1)
                    Using rd = cmd.ExecuteReader()
                        Dim results = 0
                        Do
                            If rd.FieldCount > 0 Then
                                Dim rows As New List(Of Object())
                                While rd.Read()
                                    Dim v(rd.FieldCount - 1) As Object
                                    rd.GetValues(v)
                                    rows.Add(v)
                                End While
                                Dim cols As New List(Of TdsColumn)
                                For i = 0 To rd.FieldCount - 1
                                    cols.Add(New TdsColumn(rd.GetName(i), rd.GetFieldType(i), rows, i))
                                Next
                                t.Result(cols, rows)
                                t.Done(doneToken, &H11, curCmd, rows.Count)   ' MORE | COUNT
                                results += 1
                            End If
                        Loop While rd.NextResult()
                        If results = 0 Then
                            If rd.RecordsAffected >= 0 Then t.Done(doneToken, &H11, &HC3, rd.RecordsAffected) Else t.Done(doneToken, 1)
                        End If
                    End Using
                End Using
            Next
        Catch ex As Exception
            Log("error: " & ex.Message)
            Return ErrorAnswer(If(inProc, &HFE, &HFD), ex, t)
        End Try
        If inProc Then
            ' The return status is always 0 and no RETURNVALUE tokens are sent for output
            ' parameters, unlike SQL Server, which reports the procedure's own status and output
            ' values.
            t.B(&H79) : t.W.Write(0I)   ' RETURNSTATUS
            t.Done(&HFE, 0)
        Else
            t.Done(&HFD, 0)
        End If
        Return t.ToArray()
    End Function

    ''' <summary>An ERROR token for a failure (PostgreSQL's message), appended to what was answered so far.</summary>
    Private Shared Function ErrorAnswer(doneToken As Integer, ex As Exception, t As TokenWriter) As Byte()
        Dim number = 50000, message = ex.Message
        Dim pe = TryCast(ex, PostgresException)
        If pe IsNot Nothing Then
            message = pe.MessageText
            ' Only these SQLSTATE codes map to SQL Server error numbers. Every other failure gets
            ' number 50000 with severity 16, while SQL Server gives each error its own number,
            ' severity and state.
            Select Case pe.SqlState
                Case "42P01" : number = 208    ' invalid object name
                Case "42703" : number = 207    ' invalid column name
                Case "42601" : number = 102    ' syntax error
                Case "23505" : number = 2627   ' unique key violation
                Case "42883" : number = 2812   ' function/procedure not found
            End Select
        End If
        t.Error(number, 16, message)
        t.Done(doneToken, 2)
        Return t.ToArray()
    End Function

    Private Shared Function ErrorAnswer(doneToken As Integer, number As Integer, severity As Integer, message As String) As Byte()
        Dim t As New TokenWriter()
        t.Error(number, severity, message)
        t.Done(doneToken, 2)
        Return t.ToArray()
    End Function

    ' ---- transactions (SqlConnection.BeginTransaction, Commit, Rollback) ----

    Private Function TransactionRequest(d As Byte()) As Byte()
        Dim request = BitConverter.ToUInt16(d, BitConverter.ToInt32(d, 0))
        Dim t As New TokenWriter()
        Dim descriptor = BitConverter.GetBytes(transactionId)
        Try
            Select Case request
                Case 5   ' begin
                    RunPlain("BEGIN")
                    inTransaction = True : transactionId += 1
                    ' The transaction descriptor is a count of transactions begun on this
                    ' connection, not a server-wide identifier as in SQL Server.
                    t.EnvChangeBytes(8, BitConverter.GetBytes(transactionId), Array.Empty(Of Byte)())
                Case 7, 8   ' commit, rollback
                    RunPlain(If(request = 7, "COMMIT", "ROLLBACK"))
                    inTransaction = False
                    t.EnvChangeBytes(If(request = 7, 9, 10), Array.Empty(Of Byte)(), descriptor)
                Case Else
                    ' Only begin, commit and rollback are handled. Save points and
                    ' distributed-transaction requests, which SQL Server accepts, get an error
                    ' here.
                    Return ErrorAnswer(&HFD, 50000, 16, "Transaction request " & request & " is not supported.")
            End Select
        Catch ex As NpgsqlException
            Return ErrorAnswer(&HFD, ex, t)
        End Try
        t.Done(&HFD, 0)
        Return t.ToArray()
    End Function

    Private Sub RunPlain(sql As String)
        Log("sql: " & sql)
        Using cmd As New NpgsqlCommand(sql, pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
