' Stand-in for SQL Server, which can't be had here: a small TDS 7.4 listener that serves the part
' of the protocol that the program's SqlClient calls use (prelogin without encryption, login, SQL
' batches, sp_executesql calls, transaction begin / commit / rollback) and hands the SQL to SQLite
' through Microsoft.Data.Sqlite, which does the real work.
' Usage: SqlServer <address:port> <sql file>...   (the files, schema first, load a new database)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module TdsServer
    Const PacketSize As Integer = 4096
    ' Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404 (code page 950), case-insensitive, sort id 0.
    ReadOnly Collation As Byte() = {&H4, &H4, &H10, &H0, &H0}
    Dim CodePage950 As Encoding
    Dim DbPath As String

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        CodePage950 = Encoding.GetEncoding(950)
        DbPath = Path.Combine(Path.GetTempPath(), "velvavio-" & Environment.ProcessId & ".db")
        File.Delete(DbPath)
        Using db = OpenDb(), cmd = db.CreateCommand()
            cmd.CommandText = "PRAGMA journal_mode=WAL;" & String.Join(";" & vbLf, args.Skip(1).Select(AddressOf File.ReadAllText))
            cmd.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPEndPoint.Parse(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on " & args(0))
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Function OpenDb() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & DbPath)
        db.Open()
        ' Convert(VARCHAR, x) of T-SQL, rewritten to tsql_varchar(x).
        db.CreateFunction(Of Object, String)("tsql_varchar", Function(v) If(v Is Nothing OrElse IsDBNull(v), Nothing, Convert.ToString(v, CultureInfo.InvariantCulture)))
        Return db
    End Function

    ' One client connection: one SQLite connection, at most one transaction at a time.
    Sub Serve(client As TcpClient)
        Dim inTran As Boolean = False
        Try
            Using tcp = client, stream = tcp.GetStream(), db = OpenDb()
                Do
                    Dim type, status As Byte
                    Dim msg = ReadMessage(stream, type, status)
                    If msg Is Nothing Then Exit Do
                    ' A pooled connection is reset before reuse: what its last user left open is undone.
                    If (status And &H18) <> 0 AndAlso inTran Then Exec(db, "ROLLBACK") : inTran = False
                    Dim out As New BinaryWriter(New MemoryStream, Encoding.Unicode)
                    Select Case type
                        Case &H12 : Prelogin(out)
                        ' Any login is accepted unchecked, unlike SQL Server, which checks the
                        ' user and password.
                        Case &H10 : LoginAck(out)
                        Case 1 : RunSql(db, out, Encoding.Unicode.GetString(msg, HeadersEnd(msg), msg.Length - HeadersEnd(msg)), Nothing, &HFD, &HFD)
                        Case 3 : RunRpc(db, out, msg)
                        Case &HE : Transaction(db, out, msg, inTran)
                        Case 6 : Done(out, &HFD, &H20, 0)
                        Case Else : Exit Do
                    End Select
                    WriteMessage(stream, CType(out.BaseStream, MemoryStream).ToArray())
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Function ReadMessage(s As Stream, ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream
        Dim head(7) As Byte
        Do
            If s.ReadAtLeast(head, 8, False) < 8 Then Return Nothing
            If body.Length = 0 Then type = head(0) : status = head(1)
            Dim data(head(2) * 256 + head(3) - 9) As Byte
            s.ReadExactly(data)
            body.Write(data)
        Loop Until (head(1) And 1) = 1
        Return body.ToArray()
    End Function

    Sub WriteMessage(s As Stream, payload As Byte())
        Dim pos As Integer = 0, id As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, payload.Length - pos)
            Dim last As Byte = If(pos + n = payload.Length, 1, 0)
            s.Write({4, last, CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, id, 0})
            s.Write(payload, pos, n)
            pos += n : id = CByte((id + 1) Mod 256)
        Loop While pos < payload.Length
    End Sub

    ' The offset after ALL_HEADERS, which leads every batch, RPC and transaction request.
    Function HeadersEnd(msg As Byte()) As Integer
        Return BitConverter.ToInt32(msg, 0)
    End Function

    ' Options VERSION, ENCRYPTION (not supported: the client goes on without TLS), INSTOPT, MARS.
    Sub Prelogin(w As BinaryWriter)
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            16, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    Sub LoginAck(w As BinaryWriter)
        EnvChange(w, 1, BVarChar("VelvaVio"), BVarChar("master"))
        EnvChange(w, 7, New Byte() {5}.Concat(Collation).ToArray(), {0})
        Dim prog = BVarChar("SQL Server stand-in")
        w.Write(CByte(&HAD)) : w.Write(CUShort(1 + 4 + prog.Length + 4))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) : w.Write(prog) : w.Write(New Byte() {16, 0, 0, 0})
        EnvChange(w, 4, BVarChar(PacketSize.ToString()), BVarChar("4096"))
        Done(w, &HFD, 0, 0)
    End Sub

    Sub EnvChange(w As BinaryWriter, type As Byte, newValue As Byte(), oldValue As Byte())
        w.Write(CByte(&HE3)) : w.Write(CUShort(1 + newValue.Length + oldValue.Length))
        w.Write(type) : w.Write(newValue) : w.Write(oldValue)
    End Sub

    Function BVarChar(s As String) As Byte()
        Return {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Sub Done(w As BinaryWriter, token As Byte, status As UShort, count As Long)
        w.Write(token) : w.Write(status) : w.Write(CUShort(0)) : w.Write(count)
    End Sub

    ' TM_BEGIN_XACT (5), TM_COMMIT_XACT (7), TM_ROLLBACK_XACT (8), answered with ENVCHANGE 8, 9, 10.
    Sub Transaction(db As SqliteConnection, w As BinaryWriter, msg As Byte(), ByRef inTran As Boolean)
        Dim descriptor As Byte() = {8, 1, 0, 0, 0, 0, 0, 0, 0}
        Try
            ' Any other request type, such as a save point, is answered as done without acting,
            ' unlike SQL Server.
            Select Case BitConverter.ToUInt16(msg, HeadersEnd(msg))
                Case 5
                    ' BEGIN IMMEDIATE locks the whole SQLite database for writing, so other
                    ' connections' writes wait or fail until this transaction ends. SQL Server
                    ' locks only what a transaction touches.
                    Exec(db, "BEGIN IMMEDIATE") : inTran = True
                    EnvChange(w, 8, descriptor, {0})
                Case 7
                    Exec(db, "COMMIT") : inTran = False
                    EnvChange(w, 9, {0}, descriptor)
                Case 8
                    Exec(db, "ROLLBACK") : inTran = False
                    EnvChange(w, 10, {0}, descriptor)
            End Select
            Done(w, &HFD, 0, 0)
        Catch ex As SqliteException
            SqlError(w, ex, &HFD)
        End Try
    End Sub

    Sub Exec(db As SqliteConnection, sql As String)
        Using cmd = db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' An RPC of sp_executesql: the statement, the declarations, then the parameters' values.
    Sub RunRpc(db As SqliteConnection, w As BinaryWriter, msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg), Encoding.Unicode)
        r.BaseStream.Position = HeadersEnd(msg) + 6
        Dim params As New List(Of SqliteParameter)
        Do While r.BaseStream.Position < msg.Length
            Dim name As New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            params.Add(New SqliteParameter(name, If(ReadValue(r), DBNull.Value)))
        Loop
        RunSql(db, w, params(0).Value.ToString(), params.Skip(2), &HFF, &HFE)
    End Sub

    ' A parameter's TYPE_INFO and value, for the types that the program sends.
    Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                r.ReadByte()
                Dim len = r.ReadByte()
                If len = 0 Then Return Nothing
                If type = &H6D Then Return If(len = 4, CDbl(r.ReadSingle()), r.ReadDouble())
                Dim bytes = r.ReadBytes(len).Concat(New Byte(7) {}).ToArray()
                Return BitConverter.ToInt64(bytes, 0) << (64 - 8 * len) >> (64 - 8 * len)
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte(), len = r.ReadByte()
                If len = 0 Then Return Nothing
                Dim positive = r.ReadByte() = 1
                Dim bytes = r.ReadBytes(len - 1).Concat(New Byte(11) {}).ToArray()
                ' The value goes to SQLite as a Double, so decimals lose the exactness that SQL
                ' Server keeps.
                Return CDbl(New Decimal(BitConverter.ToInt32(bytes, 0), BitConverter.ToInt32(bytes, 4), BitConverter.ToInt32(bytes, 8), Not positive, scale))
            Case &HA7, &HAF, &HE7, &HEF ' BIGVARCHAR, BIGCHAR, NVARCHAR, NCHAR
                Dim maxLen = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte()
                If maxLen = &HFFFF Then
                    If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
                    Dim all As New MemoryStream
                    Do
                        Dim chunk = r.ReadInt32()
                        If chunk = 0 Then Exit Do
                        all.Write(r.ReadBytes(chunk))
                    Loop
                    bytes = all.ToArray()
                Else
                    Dim len = r.ReadUInt16()
                    If len = &HFFFF Then Return Nothing
                    bytes = r.ReadBytes(len)
                End If
                Return If(type >= &HE7, Encoding.Unicode, CodePage950).GetString(bytes)
        End Select
        Throw New NotSupportedException("parameter type 0x" & type.ToString("X2"))
    End Function

    ' Runs T-SQL on SQLite and writes its results: every result set, then a DONE with the rows
    ' changed; a failure is sent as SqlError.
    Sub RunSql(db As SqliteConnection, w As BinaryWriter, sql As String, params As IEnumerable(Of SqliteParameter), doneToken As Byte, endToken As Byte)
        Dim start = w.BaseStream.Position
        ' Only IsNull and Convert to VARCHAR or NVARCHAR are rewritten. Other T-SQL that SQLite
        ' lacks fails with SqlException, where SQL Server would run it.
        sql = Regex.Replace(sql, "\bIsNull\s*\(", "ifnull(", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bConvert\s*\(\s*N?VARCHAR\s*(\(\s*\d+\s*\))?\s*,", "tsql_varchar(", RegexOptions.IgnoreCase)
        Try
            Using cmd = db.CreateCommand()
                cmd.CommandText = sql
                If params IsNot Nothing Then cmd.Parameters.AddRange(params)
                Using reader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then WriteResult(w, reader, doneToken)
                    Loop While reader.NextResult()
                    Done(w, doneToken, &H11, Math.Max(reader.RecordsAffected, 0))
                End Using
            End Using
            Done(w, endToken, 0, 0)
        Catch ex As Exception When TypeOf ex Is SqliteException OrElse TypeOf ex Is InvalidOperationException
            w.BaseStream.SetLength(start)
            SqlError(w, ex, endToken)
        End Try
    End Sub

    ' SQLite's error as an ERROR token and the DONE that ends the request, so the client throws
    ' SqlException with its message.
    Sub SqlError(w As BinaryWriter, ex As Exception, endToken As Byte)
        Dim text = Encoding.Unicode.GetBytes(ex.Message)
        Dim server = BVarChar("VelvaVio")
        w.Write(CByte(&HAA)) : w.Write(CUShort(4 + 1 + 1 + 2 + text.Length + server.Length + 1 + 4))
        ' Every error goes out as number 50000, state 1, class 16, whatever the cause, unlike SQL
        ' Server's own error numbers.
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(ex.Message.Length)) : w.Write(text) : w.Write(server) : w.Write(CByte(0)) : w.Write(1)
        Done(w, endToken, 2, 0)
    End Sub

    ' A result set: columns typed by their values (all integers: BIGINT; all numbers: FLOAT; else
    ' NVARCHAR), then the rows.
    Sub WriteResult(w As BinaryWriter, reader As SqliteDataReader, doneToken As Byte)
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim values(reader.FieldCount - 1) As Object
            reader.GetValues(values)
            rows.Add(values)
        End While
        Dim kinds(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount))
        For c = 0 To reader.FieldCount - 1
            Dim col = c
            Dim present = rows.Select(Function(v) v(col)).Where(Function(v) Not IsDBNull(v)).ToList()
            ' Types come from the values, not the columns: integers reach the client as Int64,
            ' decimals as Double, and an all-null column as a string. SQL Server sends the
            ' declared type.
            kinds(c) = If(present.Count > 0 AndAlso present.All(Function(v) TypeOf v Is Long), &H26,
                       If(present.Count > 0 AndAlso present.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double), &H6D, &HE7))
            w.Write(0) : w.Write(CUShort(1)) : w.Write(kinds(c))
            If kinds(c) = &HE7 Then w.Write(CUShort(8000)) : w.Write(Collation) Else w.Write(CByte(8))
            w.Write(BVarChar(reader.GetName(c)))
        Next
        For Each values In rows
            w.Write(CByte(&HD1))
            For c = 0 To values.Length - 1
                Dim v = values(c)
                If kinds(c) = &HE7 Then
                    If IsDBNull(v) Then w.Write(UShort.MaxValue) : Continue For
                    Dim text = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                    w.Write(CUShort(text.Length)) : w.Write(text)
                ElseIf IsDBNull(v) Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(8))
                    If kinds(c) = &H26 Then w.Write(CLng(v)) Else w.Write(CDbl(v))
                End If
            Next
        Next
        Done(w, doneToken, &H11, rows.Count)
    End Sub

End Module
