' Stand-in for SQL Server: the TDS side. It answers PRELOGIN (no encryption), LOGIN7 (any user),
' SQL batches, RPC sp_executesql and bulk loads, and runs every statement on one SQLite file
' through Mono.Data.Sqlite (see SqlTranslator for the T-SQL it understands).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Public Class TdsServer
    Private Const PacketSize As Integer = 4096
    Private ReadOnly Listener As TcpListener
    Private ReadOnly Database As SqliteConnection

    Public Sub New(port As Integer, databaseFile As String)
        SqlTranslator.RegisterFunctions()
        Dim isNew As Boolean = Not File.Exists(databaseFile)
        Database = New SqliteConnection("Data Source=" & databaseFile & ";Version=3")
        Database.Open()
        If isNew Then
            Using schema As New StreamReader(GetType(TdsServer).Assembly.GetManifestResourceStream("Schema.sql"))
                For Each statement In SqlTranslator.Translate(schema.ReadToEnd())
                    Using command As New SqliteCommand(statement, Database)
                        command.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End If
        Listener = New TcpListener(IPAddress.Loopback, port)
    End Sub

    Public Sub Start()
        Listener.Start()
        Dim accept As New Thread(Sub()
                                     Do
                                         Dim client = Listener.AcceptTcpClient()
                                         Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                                         session.Start()
                                     Loop
                                 End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim bulkTable As String = Nothing
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim reply As New TokenWriter
                    Select Case type
                        Case 18 : WritePreloginReply(reply)
                        Case 16 : WriteLoginReply(reply)
                        Case 1
                            Dim text = Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message))
                            Dim bulk = Regex.Match(text, "^\s*insert\s+bulk\s+(\S+)\s*\(", RegexOptions.IgnoreCase)
                            If bulk.Success Then
                                bulkTable = bulk.Groups(1).Value
                                reply.Done(0, &HC3, 0)
                            Else
                                RunBatch(reply, text, New Dictionary(Of String, Object), False)
                            End If
                        Case 3 : RunRpc(reply, New TdsReader(message))
                        Case 7
                            RunBulkLoad(reply, bulkTable, New TdsReader(message))
                        Case 6 : reply.Done(&H20, 0, 0)
                        ' Any other message type, transaction manager requests among them, gets a
                        ' bare DONE and is not acted on, so a transaction begun that way is not
                        ' kept, unlike in SQL Server.
                        Case Else : reply.Done(0, 0, 0)
                    End Select
                    WriteMessage(stream, reply.ToArray())
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ' A message is one or more packets; the last has status bit 1 (end of message).
    Private Shared Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header, 8) Then Return Nothing
            type = header(0)
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim data(length - 9) As Byte
            If Not ReadFully(stream, data, length - 8) Then Return Nothing
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Shared Function ReadFully(stream As Stream, buffer() As Byte, count As Integer) As Boolean
        Dim offset = 0
        While offset < count
            Dim read = stream.Read(buffer, offset, count - offset)
            If read = 0 Then Return False
            offset += read
        End While
        Return True
    End Function

    Private Shared Sub WriteMessage(stream As Stream, payload() As Byte)
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim size = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last = offset + size >= payload.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = packetId
            Array.Copy(payload, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ' SQL batches and RPC requests open with ALL_HEADERS, whose first four bytes are its length.
    Private Shared Function HeadersLength(message() As Byte) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    Private Shared Sub WritePreloginReply(reply As TokenWriter)
        ' Options VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS, then their data.
        Dim options As Byte()() = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            reply.Bytes(CByte(If(i = 3, 4, i)), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length))
            offset += options(i).Length
        Next
        reply.Bytes(&HFF)
        For Each optionData In options
            reply.Bytes(optionData)
        Next
    End Sub

    Private Shared Sub WriteLoginReply(reply As TokenWriter)
        ' The login packet is never read: every session is told database TORTEVAN, packet size
        ' 4096 and TDS 7.4, whatever the client asked for, whereas SQL Server honours the
        ' requested database and packet size and acknowledges the version it agreed on.
        reply.EnvChange(1, "TORTEVAN", "master")
        ' SQL collation Latin1_General_CI_AS, so that strings the client sends carry one.
        reply.Bytes(&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0)
        reply.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        Dim name = Encoding.Unicode.GetBytes("Microsoft SQL Server")
        reply.Bytes(&HAD)
        reply.UInt16(CUShort(1 + 4 + 1 + name.Length + 4))
        reply.Bytes(1, &H74, 0, 0, 4, CByte(name.Length \ 2))
        reply.Bytes(name)
        reply.Bytes(15, 0, 7, &HD0)
        reply.Done(0, 0, 0)
    End Sub

    Private Sub RunRpc(reply As TokenWriter, reader As TdsReader)
        reader.Position = reader.Int32()
        Dim nameLength = reader.UInt16()
        ' The procedure's name or number is read and dropped, and the first parameter is always
        ' run as the SQL text, as for sp_executesql, whereas SQL Server runs whichever procedure
        ' is named.
        If nameLength = &HFFFF Then reader.UInt16() Else reader.Chars(nameLength)
        reader.UInt16()
        Dim values As New List(Of Object)
        Dim parameters As New Dictionary(Of String, Object)
        While reader.Position < reader.Length
            Dim name = reader.Chars(reader.Byte())
            ' The status byte is skipped, so output parameters are never sent back, where SQL
            ' Server returns their values after the call.
            reader.Byte()
            Dim value = reader.Value(reader.TypeInfo())
            values.Add(value)
            If values.Count > 2 Then parameters(name) = value
        End While
        RunBatch(reply, CStr(values(0)), parameters, True)
    End Sub

    ' Runs each statement of the batch; the first failing one ends it with an SQL error.
    Private Sub RunBatch(reply As TokenWriter, text As String, parameters As Dictionary(Of String, Object), inProc As Boolean)
        Dim token As Byte = If(inProc, CByte(&HFF), CByte(&HFD))
        Dim failed = False
        SyncLock Database
            Try
                Dim statements = SqlTranslator.Translate(text)
                For Each statement In statements
                    Using command As New SqliteCommand(statement, Database)
                        For Each parameter In parameters
                            If statement.IndexOf(parameter.Key, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                command.Parameters.AddWithValue(parameter.Key, SqlTranslator.ToSqlite(parameter.Value))
                            End If
                        Next
                        Using result = command.ExecuteReader()
                            If result.FieldCount > 0 Then
                                Dim count = reply.ResultSet(result)
                                reply.Done(&H11, &HC1, count, token)
                            Else
                                reply.Done(&H11, &HC5, Math.Max(result.RecordsAffected, 0), token)
                            End If
                        End Using
                    End Using
                Next
            Catch ex As Exception
                ' Stopping here differs from SQL Server, which after most statement-level errors,
                ' such as a constraint violation, goes on with the rest of the batch.
                reply.SqlError(ex.Message)
                failed = True
            End Try
        End SyncLock
        If inProc Then
            ' The return status is 0 even when the batch failed, whereas sp_executesql returns a
            ' non-zero status on failure.
            reply.Bytes(&H79, 0, 0, 0, 0)
            reply.Done(If(failed, 2, 0), 0, 0, &HFE)
        ElseIf failed Then
            reply.Done(2, 0, 0)
        Else
            reply.Done(0, 0, 0)
        End If
    End Sub

    ' A bulk load carries COLMETADATA, ROW tokens and DONE; each row becomes an INSERT.
    Private Sub RunBulkLoad(reply As TokenWriter, table As String, reader As TdsReader)
        reader.Byte()
        Dim columns As New List(Of String)
        Dim types As New List(Of TdsType)
        For i = 1 To reader.UInt16()
            reader.Int32()
            reader.UInt16()
            types.Add(reader.TypeInfo())
            columns.Add(reader.Chars(reader.Byte()))
        Next
        Dim sql = "INSERT INTO " & table & " ([" & String.Join("], [", columns) & "]) VALUES (" &
                  String.Join(", ", columns.Select(Function(c, i) "@p" & i)) & ")"
        Dim parameters As New Dictionary(Of String, Object)
        Dim rows = 0
        Dim failed = False
        SyncLock Database
            Try
                Dim statement = SqlTranslator.Translate(sql)(0)
                While reader.Byte() = &HD1
                    Using command As New SqliteCommand(statement, Database)
                        For i = 0 To types.Count - 1
                            command.Parameters.AddWithValue("@p" & i, SqlTranslator.ToSqlite(reader.Value(types(i))))
                        Next
                        command.ExecuteNonQuery()
                    End Using
                    rows += 1
                End While
            Catch ex As Exception
                reply.SqlError(ex.Message)
                failed = True
            End Try
        End SyncLock
        reply.Done(If(failed, 2, &H10), &HC3, rows)
    End Sub
End Class

'' A TDS type byte and its length.
Public Class TdsType
    Public Code As Byte
    Public Length As Integer
End Class

Public Class TdsReader
    Private ReadOnly Data() As Byte
    Public Position As Integer

    Public Sub New(data() As Byte)
        Me.Data = data
    End Sub

    Public ReadOnly Property Length As Integer
        Get
            Return Data.Length
        End Get
    End Property

    Public Function [Byte]() As Byte
        Position += 1
        Return Data(Position - 1)
    End Function

    Public Function UInt16() As Integer
        Position += 2
        Return BitConverter.ToUInt16(Data, Position - 2)
    End Function

    Public Function Int32() As Integer
        Position += 4
        Return BitConverter.ToInt32(Data, Position - 4)
    End Function

    Public Function Take(count As Integer) As Byte()
        Dim part(count - 1) As Byte
        Array.Copy(Data, Position, part, 0, count)
        Position += count
        Return part
    End Function

    Public Function Chars(count As Integer) As String
        Return Encoding.Unicode.GetString(Take(count * 2))
    End Function

    ' The types the program's parameters and bulk loads use: int, bit, float, datetime,
    ' smalldatetime (all nullable) and nvarchar.
    Public Function TypeInfo() As TdsType
        Dim type As New TdsType With {.Code = [Byte]()}
        If type.Code = &HE7 Then
            type.Length = UInt16()
            Take(5)
        Else
            ' Every other type is read as its code and one length byte, so a type whose info is
            ' longer, such as varchar with its two-byte length and collation or decimal with
            ' precision and scale, puts the reading out of step; SQL Server reads those types.
            type.Length = [Byte]()
        End If
        Return type
    End Function

    ' Reads one value of the type; NULL comes back as DBNull.
    Public Function Value(type As TdsType) As Object
        If type.Code = &HE7 Then
            Dim bytes() As Byte
            If type.Length = &HFFFF Then
                Dim total = BitConverter.ToUInt64(Take(8), 0)
                If total = UInt64.MaxValue Then Return DBNull.Value
                Dim parts As New MemoryStream
                Do
                    Dim chunk = Int32()
                    If chunk = 0 Then Exit Do
                    parts.Write(Take(chunk), 0, chunk)
                Loop
                bytes = parts.ToArray()
            Else
                Dim size = UInt16()
                If size = &HFFFF Then Return DBNull.Value
                bytes = Take(size)
            End If
            Return Encoding.Unicode.GetString(bytes)
        End If
        Dim length = CInt([Byte]())
        If length = 0 Then Return DBNull.Value
        Dim v = Take(length)
        Select Case type.Code
            Case &H68 : Return v(0) <> 0
            Case &H6D : Return If(length = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
            Case &H6F
                If length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(v, 4) * 10 / 3.0))
            Case Else
                Select Case length
                    Case 1 : Return CInt(v(0))
                    Case 2 : Return CInt(BitConverter.ToInt16(v, 0))
                    Case 4 : Return BitConverter.ToInt32(v, 0)
                    Case Else : Return BitConverter.ToInt64(v, 0)
                End Select
        End Select
    End Function
End Class

Public Class TokenWriter
    Private ReadOnly Buffer As New MemoryStream

    Public Function ToArray() As Byte()
        Return Buffer.ToArray()
    End Function

    Public Sub Bytes(ParamArray data() As Byte)
        Buffer.Write(data, 0, data.Length)
    End Sub

    Public Sub UInt16(value As UShort)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub Text(value As String)
        Bytes(CByte(value.Length))
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Bytes(&HE3)
        UInt16(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        Bytes(type)
        Text(newValue)
        Text(oldValue)
    End Sub

    Public Sub Done(status As Integer, command As Integer, count As Long, Optional token As Byte = &HFD)
        Bytes(token)
        UInt16(CUShort(status))
        UInt16(CUShort(command))
        Bytes(BitConverter.GetBytes(count))
    End Sub

    Public Sub SqlError(message As String)
        If message.Length > 2000 Then message = message.Substring(0, 2000)
        Dim server = "STANDIN"
        Bytes(&HAA)
        UInt16(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        Bytes(BitConverter.GetBytes(50000))
        Bytes(1, 16)
        UInt16(CUShort(message.Length))
        Bytes(Encoding.Unicode.GetBytes(message))
        Text(server)
        Text("")
        Bytes(BitConverter.GetBytes(1))
    End Sub

    ' Writes COLMETADATA and a ROW token for each row; the column types follow the declared
    ' types of the schema, or the values where a column is an expression. Returns the row count.
    Public Function ResultSet(reader As SqliteDataReader) As Integer
        Dim rows As New List(Of Object())
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            For i = 0 To reader.FieldCount - 1
                If reader.IsDBNull(i) Then
                    row(i) = DBNull.Value
                Else
                    Try
                        row(i) = reader.GetValue(i)
                    Catch ex As FormatException
                        row(i) = reader.GetString(i)
                    End Try
                End If
            Next
            rows.Add(row)
        End While
        Dim types(reader.FieldCount - 1) As Byte
        Bytes(&H81)
        UInt16(CUShort(reader.FieldCount))
        For i = 0 To reader.FieldCount - 1
            Dim column = i
            types(i) = ColumnType(reader.GetDataTypeName(i), rows.Select(Function(r) r(column)))
            Bytes(0, 0, 0, 0, 9, 0)
            Select Case types(i)
                Case 1 : Bytes(&H68, 1)
                Case 2 : Bytes(&H26, 4)
                Case 3 : Bytes(&H26, 8)
                Case 4 : Bytes(&H6D, 8)
                Case 5 : Bytes(&H6F, 8)
                Case 6 : Bytes(&H6F, 4)
                Case Else : Bytes(&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34)
            End Select
            Text(reader.GetName(i))
        Next
        For Each row In rows
            Bytes(&HD1)
            For i = 0 To row.Length - 1
                Dim value = row(i)
                If IsDBNull(value) Then
                    If types(i) = 0 Then Bytes(&HFF, &HFF) Else Bytes(0)
                    Continue For
                End If
                Select Case types(i)
                    Case 1 : Bytes(1, If(Convert.ToBoolean(value), 1, 0))
                    Case 2 : Bytes(4) : Bytes(BitConverter.GetBytes(Convert.ToInt32(value)))
                    Case 3 : Bytes(8) : Bytes(BitConverter.GetBytes(Convert.ToInt64(value)))
                    Case 4 : Bytes(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(value)))
                    Case 5
                        Dim time = Convert.ToDateTime(value) - New Date(1900, 1, 1)
                        Bytes(8) : Bytes(BitConverter.GetBytes(time.Days))
                        Bytes(BitConverter.GetBytes(CUInt(Math.Round((time - TimeSpan.FromDays(time.Days)).TotalMilliseconds * 3 / 10))))
                    Case 6
                        Dim time = Convert.ToDateTime(value) - New Date(1900, 1, 1)
                        Bytes(4) : UInt16(CUShort(time.Days)) : UInt16(CUShort(time.Hours * 60 + time.Minutes))
                    Case Else
                        Dim text = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                        ' Text beyond 4000 characters is cut because every text column is declared
                        ' nvarchar(4000), where SQL Server would send a longer nvarchar(max) value
                        ' whole.
                        If text.Length > 4000 Then text = text.Substring(0, 4000)
                        UInt16(CUShort(text.Length * 2))
                        Bytes(Encoding.Unicode.GetBytes(text))
                End Select
            Next
        Next
        Return rows.Count
    End Function

    ' 1 bit, 2 int, 3 bigint, 4 float, 5 datetime, 6 smalldatetime, 0 nvarchar.
    Private Shared Function ColumnType(declared As String, values As IEnumerable(Of Object)) As Byte
        declared = declared.ToLowerInvariant()
        If declared.Contains("bit") OrElse declared = "boolean" Then Return 1
        If declared.Contains("smalldatetime") Then Return 6
        If declared.Contains("date") OrElse declared.Contains("time") Then Return 5
        If declared.Contains("bigint") Then Return 3
        If declared.Contains("int") Then Return 2
        ' Decimal, numeric and money columns are sent as float, so the client reads a Double where
        ' SQL Server would send decimal or money values.
        If {"float", "real", "double", "decimal", "numeric", "money"}.Any(Function(t) declared.Contains(t)) Then Return 4
        If declared <> "" Then Return 0
        Dim known = values.Where(Function(v) Not IsDBNull(v)).ToList()
        If known.Count = 0 Then Return 0
        If TypeOf known(0) Is Boolean Then Return 1
        If known.All(Function(v) TypeOf v Is Integer OrElse TypeOf v Is Long) Then
            Return If(known.All(Function(v) Convert.ToInt64(v) >= Integer.MinValue AndAlso Convert.ToInt64(v) <= Integer.MaxValue), CByte(2), CByte(3))
        End If
        If known.All(Function(v) TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Integer OrElse TypeOf v Is Long) Then Return 4
        If TypeOf known(0) Is Date Then Return 5
        Return 0
    End Function
End Class
