' SQL Server stand-in: no SQL Server can be had on this machine. It listens on 127.0.0.1 and
' speaks the part of TDS 7.4 that the pages' System.Data.SqlClient uses: PRELOGIN without
' encryption, LOGIN7 (any sa password) and SQL batches. Each batch runs as sent in SQLite, in
' the file <data folder>/<catalog>.db of the catalog named at login, and is answered with its
' rows, typed as the schema declares them (INT, DECIMAL, DATETIME, anything else NVARCHAR), or
' with an error token when it fails.
' Usage: SqlServer <data folder> [port, 1433] [catalog=schema.sql ...]; a schema runs, split
' into batches at its GO lines, when its catalog's file does not exist yet.
Module Program
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private DataFolder As String

    Sub Main(args As String())
        DataFolder = args(0)
        Directory.CreateDirectory(DataFolder)
        For Each arg In args.Skip(2)
            Dim parts = arg.Split("="c)
            If Not File.Exists(Path.Combine(DataFolder, parts(0) & ".db")) Then
                Using cnn = Open(parts(0)), cmd = cnn.CreateCommand()
                    For Each script In Regex.Split(File.ReadAllText(parts(1)), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        cmd.CommandText = script
                        If script.Trim() <> "" Then cmd.ExecuteNonQuery()
                    Next
                End Using
            End If
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 1433))
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Function Open(catalog As String) As SqliteConnection
        Dim cnn As New SqliteConnection("Data Source=" & Path.Combine(DataFolder, catalog & ".db"))
        cnn.Open()
        Return cnn
    End Function

    ''' <summary>
    ''' One client connection: PRELOGIN (0x12), LOGIN7 (0x10) and SQL batches (0x01) until the
    ''' client closes it.
    ''' </summary>
    Private Sub Serve(client As TcpClient)
        Dim catalog = "master"
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = Receive(stream, type)
                    Select Case type
                        Case &H12
                            Send(stream, PreLogin())
                        Case &H10
                            ' LOGIN7 keeps the offset and length in characters of the database name
                            ' at bytes 68 and 70.
                            Dim length = BitConverter.ToUInt16(message, 70)
                            If length > 0 Then catalog = Encoding.Unicode.GetString(message, BitConverter.ToUInt16(message, 68), length * 2)
                            Send(stream, LoginAck(catalog))
                        Case &H1
                            ' The batch text follows ALL_HEADERS, whose first four bytes are its length.
                            Dim headers = BitConverter.ToInt32(message, 0)
                            Send(stream, Batch(catalog, Encoding.Unicode.GetString(message, headers, message.Length - headers)))
                    End Select
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Function Receive(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body)
            message.Write(body)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ''' <summary>
    ''' Sends a reply as tabular result packets (0x04) of at most 4096 bytes, the last one marked
    ''' end of message.
    ''' </summary>
    Private Sub Send(stream As Stream, payload As Byte())
        Dim offset = 0
        Dim packet = 1
        Do
            Dim size = Math.Min(4088, payload.Length - offset)
            Dim last = offset + size = payload.Length
            stream.Write(New Byte() {&H4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packet Mod 256, 0})
            stream.Write(payload, offset, size)
            offset += size
            packet += 1
        Loop Until offset = payload.Length
    End Sub

    Private Function PreLogin() As Byte()
        ' VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID and MARS.
        Dim options As Byte()() = {New Byte() {15, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim out As New MemoryStream
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            out.Write(New Byte() {i, offset >> 8, offset And 255, 0, options(i).Length})
            offset += options(i).Length
        Next
        out.WriteByte(&HFF)
        For Each value In options
            out.Write(value)
        Next
        Return out.ToArray()
    End Function

    Private Function LoginAck(catalog As String) As Byte()
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        Token(w, &HE3, New Byte() {1}, BVarChar(catalog), BVarChar("master"))
        Token(w, &HE3, New Byte() {7, 5}, Collation, New Byte() {0})
        Token(w, &HE3, New Byte() {4}, BVarChar("4096"), BVarChar("4096"))
        Token(w, &HAD, New Byte() {1, &H74, 0, 0, 4}, BVarChar("SqlServer stand-in"), New Byte() {15, 0, 0, 0})
        Done(w, 0, 0)
        Return out.ToArray()
    End Function

    Private Function Batch(catalog As String, sql As String) As Byte()
        Dim out As New MemoryStream
        Dim w As New BinaryWriter(out)
        Try
            Using cnn = Open(catalog), cmd = cnn.CreateCommand()
                cmd.CommandText = sql
                Using reader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then Done(w, &H11, Rows(w, cnn, reader))
                    Loop While reader.NextResult()
                    Done(w, If(reader.RecordsAffected < 0, 0, &H10), Math.Max(reader.RecordsAffected, 0))
                End Using
            End Using
        Catch ex As Exception
            out.SetLength(0)
            Token(w, &HAA, BitConverter.GetBytes(50000), New Byte() {1, 16}, BitConverter.GetBytes(CUShort(ex.Message.Length)), Encoding.Unicode.GetBytes(ex.Message), BVarChar(""), BVarChar(""), BitConverter.GetBytes(1))
            Done(w, 2, 0)
        End Try
        Return out.ToArray()
    End Function

    ''' <summary>
    ''' COLMETADATA and one ROW token a row; returns the row count. A column's TDS type follows
    ''' the type that its table declares, such as DECIMAL(18,4); a computed column is NVARCHAR.
    ''' </summary>
    Private Function Rows(w As BinaryWriter, cnn As SqliteConnection, reader As SqliteDataReader) As Long
        Dim columns = reader.GetSchemaTable().Rows
        Dim kinds(reader.FieldCount - 1) As String
        Dim scales(reader.FieldCount - 1) As Integer
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            Dim declared = ""
            If columns(i)("BaseTableName") IsNot DBNull.Value Then
                Using cmd = cnn.CreateCommand()
                    cmd.CommandText = "SELECT type FROM pragma_table_info($table) WHERE name = $column"
                    cmd.Parameters.AddWithValue("$table", columns(i)("BaseTableName"))
                    cmd.Parameters.AddWithValue("$column", columns(i)("BaseColumnName"))
                    declared = CStr(cmd.ExecuteScalar()).ToUpperInvariant()
                End Using
            End If
            kinds(i) = Regex.Match(declared, "^(INT|DEC|NUMERIC|DATE)?").Value
            w.Write(0)
            w.Write(CUShort(1))
            Select Case kinds(i)
                Case "INT"
                    w.Write(New Byte() {&H26, 4})
                Case "DEC", "NUMERIC"
                    Dim size = Regex.Match(declared, "\(\s*(\d+)\s*(?:,\s*(\d+))?")
                    scales(i) = If(size.Groups(2).Success, CInt(size.Groups(2).Value), 0)
                    w.Write(New Byte() {&H6A, 17, If(size.Success, CInt(size.Groups(1).Value), 18), scales(i)})
                Case "DATE"
                    w.Write(New Byte() {&H6F, 8})
                Case Else
                    w.Write(New Byte() {&HE7, &H40, &H1F})
                    w.Write(Collation)
            End Select
            w.Write(BVarChar(reader.GetName(i)))
        Next
        Dim count As Long = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To reader.FieldCount - 1
                If reader.IsDBNull(i) Then
                    If kinds(i) = "" Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
                    Continue For
                End If
                Select Case kinds(i)
                    Case "INT"
                        w.Write(CByte(4))
                        w.Write(reader.GetInt32(i))
                    Case "DEC", "NUMERIC"
                        ' Sign (1 positive), then the value times 10^scale as a 16-byte integer.
                        Dim value = Decimal.Round(reader.GetDecimal(i) * CDec(10 ^ scales(i)))
                        Dim bits = Decimal.GetBits(Math.Abs(value))
                        w.Write(New Byte() {17, If(value < 0, 0, 1)})
                        w.Write(bits(0))
                        w.Write(bits(1))
                        w.Write(bits(2))
                        w.Write(0)
                    Case "DATE"
                        ' Days since 1900-01-01, then three-hundredths of a second since midnight.
                        Dim value = reader.GetDateTime(i)
                        w.Write(CByte(8))
                        w.Write(CInt((value.Date - #1/1/1900#).TotalDays))
                        w.Write(CInt(value.TimeOfDay.TotalMilliseconds * 0.3))
                    Case Else
                        Dim text = Encoding.Unicode.GetBytes(reader.GetString(i))
                        w.Write(CUShort(text.Length))
                        w.Write(text)
                End Select
            Next
            count += 1
        End While
        Return count
    End Function

    Private Sub Token(w As BinaryWriter, type As Byte, ParamArray parts As Byte()())
        w.Write(type)
        w.Write(CUShort(parts.Sum(Function(part) part.Length)))
        For Each part In parts
            w.Write(part)
        Next
    End Sub

    Private Sub Done(w As BinaryWriter, status As Integer, count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status))
        w.Write(CUShort(&HC1))
        w.Write(count)
    End Sub

    Private Function BVarChar(text As String) As Byte()
        Return New Byte() {text.Length}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function
End Module
