' Stand-in for the HR database's SQL Server, which cannot be installed here. It listens on
' 127.0.0.1:1433 and speaks the part of TDS 7.4 that SqlClient uses: the prelogin (no encryption),
' the login, parameterised queries (RPC to sp_executesql) and plain SQL batches. Each query runs on
' an in-memory SQLite database that staff.sql fills at start, one connection per TDS session.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Module Program
    Const Database As String = "Data Source=hr;Mode=Memory;Cache=Shared"
    ' Latin1_General_CI_AS, given to the client at login and on every NVARCHAR column.
    ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34}

    Sub Main()
        Dim keeper As New SqliteConnection(Database) ' the database lives while one connection is open
        keeper.Open()
        Using load = keeper.CreateCommand()
            load.CommandText = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "staff.sql"))
            load.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:1433")
        Do
            Dim client = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client))
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using stream = client.GetStream(), db As New SqliteConnection(Database)
            db.Open()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    Select Case type
                        Case &H12 ' PRELOGIN: version 16.0, encryption not supported
                            Send(stream, {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7: any login is accepted
                            Send(stream, Tokens(AddressOf LoginAck))
                        Case &H1, &H3 ' SQL batch, RPC
                            Send(stream, Query(db, message, type = &H3))
                    End Select
                Loop
            Catch ex As EndOfStreamException
            End Try
        End Using
    End Sub

    Function ReadMessage(stream As Stream, ByRef type As Byte) As BinaryReader
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header, 0, 8)
            type = header(0)
            Dim data(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(data, 0, data.Length)
            body.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        body.Position = 0
        Return New BinaryReader(body, Encoding.Unicode)
    End Function

    Sub Send(stream As Stream, reply As Byte())
        Dim offset = 0
        Do
            Dim size = Math.Min(reply.Length - offset, 4088)
            Dim last = offset + size = reply.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And &HFF, 0, 0, 1, 0}, 0, 8)
            stream.Write(reply, offset, size)
            offset += size
        Loop Until offset = reply.Length
    End Sub

    Function Tokens(write As Action(Of BinaryWriter)) As Byte()
        Dim result As New MemoryStream()
        write(New BinaryWriter(result, Encoding.Unicode))
        Return result.ToArray()
    End Function

    Sub LoginAck(w As BinaryWriter)
        w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0)) ' ENVCHANGE collation
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + 2 * "SQL Server".Length)) : w.Write(CByte(1)) : w.Write(New Byte() {&H74, 0, 0, 4})
        BVarChar(w, "SQL Server") : w.Write(New Byte() {16, 0, 0, 0})
        Done(w, 0, 0)
    End Sub

    Sub BVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub Done(w As BinaryWriter, status As UShort, rows As Long)
        w.Write(CByte(&HFD)) : w.Write(status) : w.Write(CUShort(&HC1)) : w.Write(rows)
    End Sub

    ' Runs a batch, or the statement of an sp_executesql call with its named values, and answers
    ' with its rows or with its error.
    Function Query(db As SqliteConnection, message As BinaryReader, rpc As Boolean) As Byte()
        Try
            Using command = db.CreateCommand()
                message.ReadBytes(message.ReadInt32() - 4) ' ALL_HEADERS
                If rpc Then
                    Dim nameLength = message.ReadUInt16()
                    message.ReadBytes(If(nameLength = &HFFFF, 2, nameLength * 2) + 2) ' procedure, option flags
                    Dim position = 0
                    While message.BaseStream.Position < message.BaseStream.Length
                        Dim name = Encoding.Unicode.GetString(message.ReadBytes(message.ReadByte() * 2))
                        message.ReadByte() ' status flags
                        Dim value = ReadValue(message)
                        If position = 0 Then command.CommandText = value
                        If position > 1 Then command.Parameters.AddWithValue(name, value) ' after @stmt, @params
                        position += 1
                    End While
                Else
                    command.CommandText = Encoding.Unicode.GetString(message.ReadBytes(CInt(message.BaseStream.Length)))
                End If
                command.CommandText = ToSqlite(command.CommandText)
                Using reader = command.ExecuteReader()
                    Return Tokens(Sub(w) Rows(w, reader))
                End Using
            End Using
        Catch ex As Exception
            Return Tokens(Sub(w)
                              w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * ex.Message.Length)) ' ERROR
                              w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
                              w.Write(CUShort(ex.Message.Length)) : w.Write(Encoding.Unicode.GetBytes(ex.Message))
                              w.Write(CUShort(0)) : w.Write(0) ' server and procedure names, line
                              Done(w, 2, 0)
                          End Sub)
        End Try
    End Function

    ' A result: its columns, every one NVARCHAR, and its rows; or, with no columns, the rows changed.
    Sub Rows(w As BinaryWriter, reader As SqliteDataReader)
        Dim count = reader.RecordsAffected
        If reader.FieldCount > 0 Then
            count = 0
            w.Write(CByte(&H81)) : w.Write(CUShort(reader.FieldCount)) ' COLMETADATA
            For i = 0 To reader.FieldCount - 1
                w.Write(0UI) : w.Write(CUShort(1)) : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
                BVarChar(w, reader.GetName(i))
            Next
            While reader.Read()
                w.Write(CByte(&HD1)) ' ROW
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) Then w.Write(UShort.MaxValue) : Continue For
                    Dim text = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
                    w.Write(CUShort(text.Length)) : w.Write(text)
                Next
                count += 1
            End While
        End If
        Done(w, &H10, count)
    End Sub

    ' A parameter value: NVARCHAR or NCHAR, in one piece or as PLP chunks (max), or NTEXT.
    Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        If type = &H63 Then
            r.ReadBytes(9) ' max length, collation
            Dim length = r.ReadInt32()
            Return If(length < 0, DBNull.Value, Encoding.Unicode.GetString(r.ReadBytes(length)))
        End If
        If type <> &HE7 AndAlso type <> &HEF Then Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
        Dim max = r.ReadUInt16()
        r.ReadBytes(5) ' collation
        If max <> &HFFFF Then
            Dim length = r.ReadUInt16()
            Return If(length = &HFFFF, DBNull.Value, Encoding.Unicode.GetString(r.ReadBytes(length)))
        End If
        If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
        Dim text As New StringBuilder()
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Return text.ToString()
            text.Append(Encoding.Unicode.GetString(r.ReadBytes(chunk)))
        Loop
    End Function

    ' T-SQL that SQLite reads another way: a select item "alias = expr" becomes "expr AS alias",
    ' and + (outside string literals) joins strings with ||.
    Function ToSqlite(sql As String) As String
        sql = Regex.Replace(sql, "'(?:[^']|'')*'|\+", Function(m) If(m.Value = "+", "||", m.Value))
        Dim list = Regex.Match(sql, "^\s*select\s+(.*?)\s+from\s", RegexOptions.IgnoreCase Or RegexOptions.Singleline).Groups(1)
        If Not list.Success Then Return sql
        Dim items As New List(Of String)
        Dim depth = 0, start = 0, quoted = False
        For i = 0 To list.Value.Length - 1
            Select Case list.Value(i)
                Case "'"c : quoted = Not quoted
                Case "("c : If Not quoted Then depth += 1
                Case ")"c : If Not quoted Then depth -= 1
                Case ","c
                    If Not quoted AndAlso depth = 0 Then items.Add(list.Value.Substring(start, i - start)) : start = i + 1
            End Select
        Next
        items.Add(list.Value.Substring(start))
        Dim rewritten = items.Select(Function(item) Regex.Replace(item, "^\s*(\w+)\s*=\s*(.+)$", "$2 AS $1", RegexOptions.Singleline))
        Return sql.Substring(0, list.Index) & String.Join(",", rewritten) & sql.Substring(list.Index + list.Length)
    End Function
End Module
