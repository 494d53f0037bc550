' Stand-in for SQL Server, which can't be had here: a small TDS server on 127.0.0.1 that Mono's
' SqlClient (and so LINQ to SQL) logs on to. It hands every SQL batch, sp_executesql and stored
' procedure call on to MariaDB through MySqlConnector, as the login's user, password and Initial
' Catalog, translating T-SQL only as far as MariaDB needs, and answers with the rows, output values
' and row counts that MariaDB gives. Only what the site's own calls need.
' Usage: SqlServer <listen port> <MariaDB host> <MariaDB port>
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector

''' <summary>
''' Accepts TDS connections on the loopback port and gives each one a background thread running a
''' TdsSession, which reads client messages, opens its own MariaDB connection at login, runs each
''' batch or RPC there and writes the answer back as TDS tokens built by TokenWriter; one session
''' serves one client, and its MariaDB connection lives as long as the socket does.
''' </summary>
Module Program
    Public MariaHost As String = "127.0.0.1"
    Public MariaPort As UInteger = 3306
    Public Cp932 As Encoding
    Public Trace As Boolean = Environment.GetEnvironmentVariable("TDS_TRACE") = "1"

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Cp932 = Encoding.GetEncoding(932)
        Dim port = If(args.Length > 0, Integer.Parse(args(0)), 14330)
        If args.Length > 1 Then MariaHost = args(1)
        If args.Length > 2 Then MariaPort = UInteger.Parse(args(2))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient())
            Dim thread As New Threading.Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Sub
End Module

''' <summary>One RPC parameter as the client sent it.</summary>
Class RpcParam
    Public Name As String
    Public Ordinal As Integer
    Public IsOutput As Boolean
    Public TypeId As Byte
    Public Value As Object
End Class

''' <summary>Builds the token stream of one answer.</summary>
Class TokenWriter
    Public ReadOnly Buffer As New MemoryStream
    Public ReadOnly W As New BinaryWriter(Buffer)
    ' Japanese_CI_AS: LCID 0x0411 (code page 932), case, kana and width insensitive.
    Public Shared ReadOnly Collation As Byte() = {&H11, &H4, &HD0, &H0, &H0}

    Sub BVarChar(s As String)
        W.Write(CByte(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub UsVarChar(s As String)
        W.Write(CUShort(s.Length)) : W.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>Writes a token with a two-byte length in front of its body.</summary>
    Sub Token(id As Byte, body As Action(Of TokenWriter))
        Dim inner As New TokenWriter
        body(inner)
        W.Write(id) : W.Write(CUShort(inner.Buffer.Length)) : W.Write(inner.Buffer.ToArray())
    End Sub

    Sub EnvChange(type As Byte, newValue As Byte(), oldValue As Byte())
        Token(&HE3, Sub(t)
                        t.W.Write(type)
                        t.W.Write(CByte(newValue.Length)) : t.W.Write(newValue)
                        t.W.Write(CByte(oldValue.Length)) : t.W.Write(oldValue)
                    End Sub)
    End Sub

    Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Token(&HE3, Sub(t)
                        t.W.Write(type) : t.BVarChar(newValue) : t.BVarChar(oldValue)
                    End Sub)
    End Sub

    Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        W.Write(token) : W.Write(status) : W.Write(curCmd) : W.Write(count)
    End Sub

    Sub ErrorToken(number As Integer, severity As Byte, message As String)
        Token(&HAA, Sub(t)
                        t.W.Write(number) : t.W.Write(CByte(1)) : t.W.Write(severity)
                        t.UsVarChar(message) : t.BVarChar("MEETINGROOM") : t.BVarChar("") : t.W.Write(1)
                    End Sub)
    End Sub

    ''' <summary>TYPE_INFO of a column or output value: INTN, BITN, FLTN, DATETIMN or NVARCHAR.</summary>
    Sub TypeInfo(typeId As Byte)
        W.Write(typeId)
        Select Case typeId
            Case &H26 : W.Write(CByte(4))
            Case &H68 : W.Write(CByte(1))
            Case &H6D, &H6F : W.Write(CByte(8))
            Case Else : W.Write(CUShort(8000)) : W.Write(Collation)
        End Select
    End Sub

    Sub Value(typeId As Byte, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case typeId
            Case &H26
                If isNull Then W.Write(CByte(0)) Else W.Write(CByte(4)) : W.Write(Convert.ToInt32(v))
            Case &H68
                If isNull Then W.Write(CByte(0)) Else W.Write(CByte(1)) : W.Write(CByte(If(Convert.ToBoolean(v), 1, 0)))
            Case &H6D
                If isNull Then W.Write(CByte(0)) Else W.Write(CByte(8)) : W.Write(Convert.ToDouble(v))
            Case &H6F
                If isNull Then
                    W.Write(CByte(0))
                Else
                    Dim d = Convert.ToDateTime(v), epoch As New DateTime(1900, 1, 1)
                    W.Write(CByte(8)) : W.Write(CInt((d.Date - epoch).TotalDays))
                    W.Write(CUInt(Math.Round((d - d.Date).TotalMilliseconds * 0.3)))
                End If
            Case Else
                If isNull Then
                    W.Write(UShort.MaxValue)
                Else
                    Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    W.Write(CUShort(bytes.Length)) : W.Write(bytes)
                End If
        End Select
    End Sub

    ''' <summary>The TDS type that carries a MariaDB column or value of this .NET type.</summary>
    Shared Function TypeFor(t As Type) As Byte
        Select Case Type.GetTypeCode(t)
            Case TypeCode.Boolean : Return &H68
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                Return &H26
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return &H6D
            Case TypeCode.DateTime : Return &H6F
            Case Else : Return &HE7
        End Select
    End Function
End Class

''' <summary>One client connection and the MariaDB connection that serves it.</summary>
Class TdsSession
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private Db As MySqlConnection
    Private TransactionId As Long

    Sub New(client As TcpClient)
        Me.Client = client
        Net = client.GetStream()
    End Sub

    Sub Run()
        Try
            Do
                Dim type As Byte
                Dim message = ReadMessage(type)
                If message Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Prelogin()
                    Case &H10 : Login(message)
                    Case &H1 : Batch(message)
                    Case &H3 : Rpc(message)
                    Case &HE : TransactionRequest(message)
                    ' An attention message only gets a DONE with the attention bit set and nothing
                    ' is stopped, unlike SQL Server, which cancels the running request before
                    ' acknowledging.
                    Case &H6
                        Dim w As New TokenWriter
                        w.Done(&HFD, &H20, 0, 0)
                        Send(w)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If Db IsNot Nothing Then Db.Dispose()
            Client.Close()
        End Try
    End Sub

    Private Function ReadExact(count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = Net.Read(data, got, count - got)
            If n = 0 Then Return Nothing
            got += n
        End While
        Return data
    End Function

    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Do
            Dim header = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim body = ReadExact(((CInt(header(2)) << 8) Or header(3)) - 8)
            If body Is Nothing Then Return Nothing
            message.Write(body, 0, body.Length)
            If (header(1) And 1) = 1 Then Return message.ToArray()
        Loop
    End Function

    ''' <summary>Sends the tokens as tabular-result packets of at most 4096 bytes.</summary>
    Private Sub Send(w As TokenWriter)
        Dim data = w.Buffer.ToArray()
        Dim offset = 0, packetId = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = offset + size >= data.Length
            Dim length = size + 8
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, CByte(packetId And &HFF), 0}
            Net.Write(header, 0, 8)
            Net.Write(data, offset, size)
            offset += size : packetId += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Sub Prelogin()
        ' VERSION, ENCRYPTION = NOT_SUP, INSTOPT, THREADID (empty), MARS = off.
        Dim options As Byte()() = {New Byte() {10, 50, 6, 64, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        ' Encryption is answered as not supported, so the client never switches to TLS, unlike SQL
        ' Server, which can offer it.
        Dim w As New TokenWriter
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.W.Write(CByte(i)) : w.W.Write(CByte(offset >> 8)) : w.W.Write(CByte(offset And &HFF))
            w.W.Write(CByte(0)) : w.W.Write(CByte(options(i).Length))
            offset += options(i).Length
        Next
        w.W.Write(CByte(&HFF))
        For Each o In options : w.W.Write(o) : Next
        Send(w)
    End Sub

    Private Sub Login(m As Byte())
        Dim text = Function(pos As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, pos), BitConverter.ToUInt16(m, pos + 2) * 2)
        Dim user = text(40), database = text(68)
        ' The password is obfuscated: each byte has its nibbles swapped and is XORed with 0xA5.
        Dim at = BitConverter.ToUInt16(m, 44), pwd(BitConverter.ToUInt16(m, 46) * 2 - 1) As Byte
        For i = 0 To pwd.Length - 1
            Dim b = m(at + i) Xor &HA5
            pwd(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim w As New TokenWriter
        Try
            ' Credentials are checked only by MariaDB accepting them; other login fields, such as
            ' packet size and language, are ignored, and the answer sets the same collation and
            ' us_english whatever the client asked for.
            Dim cs As New MySqlConnectionStringBuilder With {.Server = MariaHost, .Port = MariaPort, .UserID = user,
                .Password = Encoding.Unicode.GetString(pwd), .Database = database, .AllowUserVariables = True,
                .CharacterSet = "utf8mb4", .Pooling = False}
            Db = New MySqlConnection(cs.ConnectionString)
            Db.Open()
        Catch ex As Exception
            w.ErrorToken(18456, 14, "Login failed for user '" & user & "'. " & ex.Message)
            w.Done(&HFD, 2, 0, 0)
            Send(w)
            Return
        End Try
        w.EnvChange(1, database, "master")
        w.EnvChange(7, TokenWriter.Collation, New Byte() {})
        w.EnvChange(2, "us_english", "")
        w.Token(&HAD, Sub(t)
                          t.W.Write(CByte(1)) : t.W.Write(New Byte() {&H74, 0, 0, 4})
                          t.BVarChar("Microsoft SQL Server") : t.W.Write(New Byte() {10, 50, 6, 64})
                      End Sub)
        w.EnvChange(4, "8000", "4096")
        w.Done(&HFD, 0, 0, 0)
        Send(w)
    End Sub

    ''' <summary>Skips ALL_HEADERS (its first four bytes give its whole length).</summary>
    Private Function Body(m As Byte()) As BinaryReader
        Dim r As New BinaryReader(New MemoryStream(m))
        r.BaseStream.Position = r.ReadUInt32()
        Return r
    End Function

    Private Sub Batch(m As Byte())
        Dim r = Body(m)
        Dim sql = Encoding.Unicode.GetString(r.ReadBytes(CInt(m.Length - r.BaseStream.Position)))
        Dim w As New TokenWriter
        Try
            Execute(sql, New List(Of RpcParam), w, False)
        Catch ex As Exception
            w = Failure(ex, sql, &HFD)
        End Try
        Send(w)
    End Sub

    Private Sub Rpc(m As Byte())
        Dim r = Body(m)
        Dim nameLength = r.ReadUInt16()
        ' The procedure name or id is skipped, so every RPC is run as sp_executesql, unlike SQL
        ' Server, which runs the procedure it names.
        If nameLength = &HFFFF Then r.ReadUInt16() Else r.ReadBytes(nameLength * 2)
        r.ReadUInt16() ' option flags
        Dim params As New List(Of RpcParam)
        While r.BaseStream.Position < m.Length
            Dim p As New RpcParam With {.Ordinal = params.Count}
            p.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            p.IsOutput = (r.ReadByte() And 1) = 1
            ' A parameter type that ReadValue doesn't handle throws outside the Try below, so it
            ' ends the whole connection through Run, where SQL Server would accept the parameter.
            p.Value = ReadValue(r, p.TypeId)
            params.Add(p)
        End While
        ' sp_executesql: @stmt, @params, then the values.
        Dim sql = CStr(params(0).Value)
        Dim w As New TokenWriter
        Try
            Execute(sql, params.Skip(2).ToList(), w, True)
        Catch ex As Exception
            w = Failure(ex, sql, &HFE)
        End Try
        Send(w)
    End Sub

    Private Function Failure(ex As Exception, sql As String, doneToken As Byte) As TokenWriter
        Console.Error.WriteLine("Failed: " & sql & vbLf & ex.Message)
        Dim w As New TokenWriter
        ' Every MariaDB error becomes error 50000 with MariaDB's message, not the number SQL
        ' Server would give for the same failure.
        w.ErrorToken(50000, 16, ex.Message)
        w.Done(doneToken, 2, 0, 0)
        Return w
    End Function

    Private Function ReadValue(r As BinaryReader, ByRef typeId As Byte) As Object
        typeId = r.ReadByte()
        Select Case typeId
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim b = r.ReadBytes(r.ReadByte())
                If b.Length = 0 Then Return DBNull.Value
                Select Case typeId
                    Case &H26
                        Select Case b.Length
                            Case 1 : Return CInt(b(0))
                            Case 2 : Return CInt(BitConverter.ToInt16(b, 0))
                            Case 4 : Return BitConverter.ToInt32(b, 0)
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case Else
                        Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3)
                End Select
            Case &HE7, &HA7, &HEF, &HAF ' NVARCHAR, BIGVARCHAR, NCHAR, BIGCHAR
                Dim maxLength = r.ReadUInt16()
                r.ReadBytes(5)
                Dim data As Byte()
                If maxLength = &HFFFF Then
                    data = ReadPlp(r)
                Else
                    Dim length = r.ReadUInt16()
                    data = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                If data Is Nothing Then Return DBNull.Value
                Return If(typeId = &HE7 OrElse typeId = &HEF, Encoding.Unicode.GetString(data), Cp932.GetString(data))
            Case &H63, &H23 ' NTEXT, TEXT
                r.ReadInt32() : r.ReadBytes(5)
                Dim length = r.ReadInt32()
                If length = -1 Then Return DBNull.Value
                Dim data = r.ReadBytes(length)
                Return If(typeId = &H63, Encoding.Unicode.GetString(data), Cp932.GetString(data))
            Case Else
                Throw New NotSupportedException("parameter type 0x" & typeId.ToString("X2"))
        End Select
    End Function

    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
    End Function

    ''' <summary>
    ''' Runs one statement. "EXEC @RETURN_VALUE = [dbo].[proc] @A = @p0 OUTPUT, ..." calls the MariaDB
    ''' procedure; anything else runs as translated SQL.
    ''' </summary>
    Private Sub Execute(sql As String, params As List(Of RpcParam), w As TokenWriter, inRpc As Boolean)
        If Trace Then Console.WriteLine(sql)
        Dim exec = Regex.Match(sql, "^\s*EXEC\s+@RETURN_VALUE\s*=\s*\[dbo\]\.\[(\w+)\]\s*(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        If exec.Success Then
            CallProcedure(exec.Groups(1).Value, exec.Groups(2).Value, params, w)
            Return
        End If
        Using cmd As New MySqlCommand(Translate(sql), Db)
            For Each p In params
                cmd.Parameters.AddWithValue(p.Name, p.Value)
            Next
            ' Only the first result set is answered, with one DONE for the whole batch, unlike SQL
            ' Server, which answers each statement of a batch in turn.
            Using reader = cmd.ExecuteReader()
                Dim rows = 0
                Dim isQuery = reader.FieldCount > 0
                If isQuery Then
                    Dim types(reader.FieldCount - 1) As Byte
                    w.W.Write(CByte(&H81)) : w.W.Write(CUShort(reader.FieldCount))
                    For i = 0 To reader.FieldCount - 1
                        ' Decimal columns go out as float and every integer width as a 4-byte
                        ' INTN, unlike SQL Server, which keeps the declared column type.
                        types(i) = TokenWriter.TypeFor(reader.GetFieldType(i))
                        w.W.Write(0UI) : w.W.Write(CUShort(1)) ' user type; flags: nullable
                        w.TypeInfo(types(i))
                        w.BVarChar(reader.GetName(i))
                    Next
                    While reader.Read()
                        w.W.Write(CByte(&HD1))
                        For i = 0 To reader.FieldCount - 1
                            w.Value(types(i), reader.GetValue(i))
                        Next
                        rows += 1
                    End While
                End If
                Dim count = If(isQuery, rows, Math.Max(reader.RecordsAffected, 0))
                Dim verb = sql.TrimStart().Split(" "c)(0).ToUpperInvariant()
                Dim curCmd As UShort = If(isQuery, &HC1, If(verb = "INSERT", &HC3, If(verb = "DELETE", &HC4, If(verb = "UPDATE", &HC5, 0))))
                If inRpc Then
                    w.Done(&HFF, &H11, curCmd, count)
                    w.W.Write(CByte(&H79)) : w.W.Write(0)
                    w.Done(&HFE, 0, &HE0, 0)
                Else
                    w.Done(&HFD, &H10, curCmd, count)
                End If
            End Using
        End Using
    End Sub

    Private Sub CallProcedure(name As String, args As String, params As List(Of RpcParam), w As TokenWriter)
        Dim outputs As New List(Of KeyValuePair(Of RpcParam, MySqlParameter))
        Dim affected As Integer
        Using cmd As New MySqlCommand(name, Db) With {.CommandType = CommandType.StoredProcedure}
            For Each a As Match In Regex.Matches(args, "@(\w+)\s*=\s*(@\w+)(\s+OUTPUT)?", RegexOptions.IgnoreCase)
                Dim p = params.First(Function(x) x.Name = a.Groups(2).Value)
                Dim mp = cmd.Parameters.AddWithValue("@" & a.Groups(1).Value, p.Value)
                If a.Groups(3).Success Then
                    mp.Direction = ParameterDirection.InputOutput
                    outputs.Add(New KeyValuePair(Of RpcParam, MySqlParameter)(p, mp))
                End If
            Next
            affected = Math.Max(cmd.ExecuteNonQuery(), 0)
        End Using
        w.Done(&HFF, &H11, &HE0, affected)
        w.W.Write(CByte(&H79)) : w.W.Write(0)
        For Each o In outputs
            ReturnValue(w, o.Key, o.Value.Value)
        Next
        Dim status = params.FirstOrDefault(Function(x) x.Name = "@RETURN_VALUE")
        ' @RETURN_VALUE is always sent as 0, unlike SQL Server, which sends the procedure's RETURN
        ' status.
        If status IsNot Nothing Then ReturnValue(w, status, 0)
        w.Done(&HFE, 0, &HE0, 0)
    End Sub

    Private Sub ReturnValue(w As TokenWriter, p As RpcParam, value As Object)
        Dim typeId = If(p.TypeId = &H68 OrElse p.TypeId = &H26 OrElse p.TypeId = &H6D OrElse p.TypeId = &H6F, p.TypeId, CByte(&HE7))
        w.W.Write(CByte(&HAC)) : w.W.Write(CUShort(p.Ordinal)) : w.BVarChar(p.Name)
        w.W.Write(CByte(1)) : w.W.Write(0UI) : w.W.Write(CUShort(1))
        w.TypeInfo(typeId)
        w.Value(typeId, value)
    End Sub

    ''' <summary>T-SQL as LINQ to SQL writes it, made into MariaDB SQL.</summary>
    Shared Function Translate(sql As String) As String
        sql = sql.Replace("[dbo].", "")
        sql = Regex.Replace(sql, "CONVERT\((Float|Int|BigInt),([^()]*)\)", Function(m) "CAST(" & m.Groups(2).Value & " AS " & If(m.Groups(1).Value = "Float", "DOUBLE", "SIGNED") & ")", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\[([^\]]*)\]", "`$1`")
        Dim top = Regex.Match(sql, "^\s*SELECT\s+TOP\s*\(([^)]+)\)", RegexOptions.IgnoreCase)
        If top.Success Then sql = "SELECT" & sql.Substring(top.Length) & " LIMIT " & top.Groups(1).Value
        Return sql
    End Function

    Private Sub TransactionRequest(m As Byte())
        Dim r = Body(m)
        Dim request = r.ReadUInt16()
        If Trace Then Console.WriteLine("transaction request " & request)
        Dim w As New TokenWriter
        Dim descriptor = BitConverter.GetBytes(TransactionId)
        ' Only begin, commit and rollback are served; save points give an error, and the rest of
        ' the request, such as isolation level or beginning a new transaction after commit, is
        ' never read.
        Select Case request
            Case 5
                Run("START TRANSACTION")
                TransactionId += 1
                w.EnvChange(8, BitConverter.GetBytes(TransactionId), New Byte() {})
            Case 7
                Run("COMMIT")
                w.EnvChange(9, New Byte() {}, descriptor)
            Case 8
                Run("ROLLBACK")
                w.EnvChange(10, New Byte() {}, descriptor)
            Case Else
                w.ErrorToken(50000, 16, "transaction request " & request & " is not supported")
        End Select
        w.Done(&HFD, 0, 0, 0)
        Send(w)
    End Sub

    Private Sub Run(sql As String)
        Using cmd As New MySqlCommand(sql, Db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
