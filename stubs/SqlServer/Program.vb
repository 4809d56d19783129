' Stand-in for the SQL Server Express instance .\SQLEXPRESS that the pages query through
' System.Data.SqlClient. It answers the SQL Server Browser on UDP 1434 and speaks TDS 7.4 on a TCP
' port of the loopback, and hands each statement to one in-memory SQLite database shared by all
' connections, after turning the T-SQL that the pages send into SQLite's (see Translate).
' At start it runs src/App_Data/ERP.sql, then each SQL file named on the command line.

Module Program
    Const Port As Integer = 1433
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409 with its flags, then sort id 52.
    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    ReadOnly Db As New SqliteConnection("Data Source=:memory:")

    Sub Main(args As String())
        Db.Open()
        Db.CreateFunction("LEFT", Function(s As String, n As Object) s?.Substring(0, Math.Min(s.Length, Convert.ToInt32(n))))
        Db.CreateFunction("LEN", Function(s As String) s?.TrimEnd(" "c).Length)
        For Each script As String In {Path.Combine(AppContext.BaseDirectory, "ERP.sql")}.Concat(args)
            Using cmd As SqliteCommand = Db.CreateCommand()
                cmd.CommandText = File.ReadAllText(script)
                cmd.ExecuteNonQuery()
            End Using
        Next
        Dim browser As New Thread(AddressOf AnswerBrowser) With {.IsBackground = True}
        browser.Start()
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Console.WriteLine("SQLEXPRESS stand-in on 127.0.0.1:" & Port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    ' SQL Server Browser: a request 0x04 naming the instance gets 0x05, the length, and the
    ' instance's description with its TCP port.
    Sub AnswerBrowser()
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
            Do
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = udp.Receive(from)
                Dim instance As String = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0))
                If request(0) = 4 AndAlso instance.Equals("SQLEXPRESS", StringComparison.OrdinalIgnoreCase) Then
                    Dim text As Byte() = Encoding.ASCII.GetBytes("ServerName;" & Dns.GetHostName() & ";InstanceName;SQLEXPRESS;IsClustered;No;Version;15.0.2000.5;tcp;" & Port & ";;")
                    Dim reply As New List(Of Byte) From {5}
                    reply.AddRange(BitConverter.GetBytes(CUShort(text.Length)))
                    reply.AddRange(text)
                    udp.Send(reply.ToArray(), reply.Count, from)
                End If
            Loop
        End Using
    End Sub

    Sub Serve(client As TcpClient)
        Dim packetSize As Integer = 4096
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message As Byte() = ReadMessage(stream, type)
                    If message Is Nothing Then Exit Do
                    Dim reply As New BinaryWriter(New MemoryStream())
                    Select Case type
                        Case &H12 ' PRELOGIN: version, encryption not supported, instance matched, no MARS
                            reply.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                                    15, 0, 7, &HD0, 0, 0, 2, 0, 0})
                        Case &H10 ' LOGIN7: any login is accepted
                            packetSize = BitConverter.ToInt32(message, 8)
                            EnvChange(reply, 1, "ERP", "master")
                            ' collation: a 5-byte new value, an empty old one
                            reply.Write(CByte(&HE3)) : reply.Write(CUShort(8)) : reply.Write(CByte(7)) : reply.Write(CByte(5)) : reply.Write(Collation) : reply.Write(CByte(0))
                            EnvChange(reply, 4, packetSize.ToString(), "4096")
                            Dim name As Byte() = Encoding.Unicode.GetBytes("Microsoft SQL Server")
                            reply.Write(CByte(&HAD)) : reply.Write(CUShort(10 + name.Length))
                            reply.Write(New Byte() {1, &H74, 0, 0, 4, CByte(name.Length \ 2)}) : reply.Write(name)
                            reply.Write(New Byte() {15, 0, 7, &HD0})
                            Done(reply, &HFD, 0, 0)
                        Case &H1 ' SQL batch: ALL_HEADERS, then the text
                            Dim skip As Integer = BitConverter.ToInt32(message, 0)
                            Execute(reply, Encoding.Unicode.GetString(message, skip, message.Length - skip), New List(Of SqliteParameter), False)
                        Case &H3 ' RPC of sp_executesql
                            Dim parameters As New List(Of SqliteParameter)
                            Dim statement As String = ReadRpc(message, parameters)
                            Execute(reply, statement, parameters, True)
                    End Select
                    SendMessage(stream, CType(reply.BaseStream, MemoryStream).ToArray(), packetSize)
                Loop
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    ' Reads packets up to the one marked end of message; Nothing once the client has gone.
    Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header, 8) Then Return Nothing
            type = header(0)
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFully(stream, body, body.Length) Then Return Nothing
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    Function ReadFully(stream As Stream, buffer As Byte(), count As Integer) As Boolean
        Dim got As Integer = 0
        While got < count
            Dim n As Integer = stream.Read(buffer, got, count - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends a reply as tabular result packets no larger than the packet size agreed at login.
    Sub SendMessage(stream As Stream, payload As Byte(), packetSize As Integer)
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(packetSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size = payload.Length
            Dim header As Byte() = {4, If(last, CByte(1), CByte(0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(payload, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ' Reads an RPC request of sp_executesql: the statement, the declarations, then the named values.
    Function ReadRpc(message As Byte(), parameters As List(Of SqliteParameter)) As String
        Dim r As New BinaryReader(New MemoryStream(message))
        r.BaseStream.Position = r.ReadInt32()
        Dim procName As UShort = r.ReadUInt16()
        If procName = &HFFFF Then r.ReadUInt16() Else r.ReadBytes(procName * 2)
        r.ReadUInt16()
        Dim values As New List(Of SqliteParameter)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            Dim value As Object
            Select Case r.ReadByte()
                Case &HE7 ' NVARCHAR: its size and collation, then the value
                    r.ReadBytes(7)
                    Dim length As UShort = r.ReadUInt16()
                    value = If(length = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(length))))
                Case &H26 ' INTN
                    r.ReadByte()
                    Select Case r.ReadByte()
                        Case 0 : value = DBNull.Value
                        Case 1 : value = CLng(r.ReadByte())
                        Case 2 : value = CLng(r.ReadInt16())
                        Case 4 : value = CLng(r.ReadInt32())
                        Case Else : value = r.ReadInt64()
                    End Select
                Case Else
                    Throw New NotSupportedException("Parameter type not supported: " & name)
            End Select
            values.Add(New SqliteParameter(name, value))
        End While
        parameters.AddRange(values.Skip(2))
        Return CStr(values(0).Value)
    End Function

    ' Turns the T-SQL that the pages send into SQLite's, outside string literals only.
    Function Translate(sql As String) As String
        Dim parts As String() = Regex.Split(sql, "('(?:[^']|'')*')")
        For i As Integer = 0 To parts.Length - 1 Step 2
            Dim p As String = parts(i)
            p = Regex.Replace(p, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
            p = Regex.Replace(p, "\bLEFT\s*\(", """LEFT""(", RegexOptions.IgnoreCase)
            ' Only CONVERT(CHAR(8), column, 112) is rewritten. Any other CONVERT reaches SQLite
            ' unchanged and fails there, because SQLite has no such function, where SQL Server
            ' would accept it.
            p = Regex.Replace(p, "\bCONVERT\s*\(\s*CHAR\s*\(\s*8\s*\)\s*,\s*([\w.]+)\s*,\s*112\s*\)", "strftime('%Y%m%d', $1)", RegexOptions.IgnoreCase)
            ' + beside a string literal joins strings.
            If i > 0 Then p = Regex.Replace(p, "^\s*\+", " ||")
            If i < parts.Length - 1 Then p = Regex.Replace(p, "\+\s*$", "|| ")
            parts(i) = p
        Next
        Return String.Concat(parts)
    End Function

    Sub Execute(reply As BinaryWriter, sql As String, parameters As List(Of SqliteParameter), rpc As Boolean)
        Dim count As Long
        Dim command As UShort = &HC1 ' SELECT; SqlClient counts rows affected only for other statements
        Try
            ' Unlike SQL Server, which runs sessions side by side, every statement from every
            ' connection runs one at a time under this lock on the single shared database.
            SyncLock Db
                Using cmd As SqliteCommand = Db.CreateCommand()
                    cmd.CommandText = Translate(sql)
                    cmd.Parameters.AddRange(parameters)
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        If reader.FieldCount = 0 Then
                            count = reader.RecordsAffected
                            command = &HC5
                        Else
                            ' Only the first result set of a batch is sent back, since the reader
                            ' is never advanced with NextResult. SQL Server returns one result set
                            ' for each statement that yields rows.
                            count = WriteResult(reply, reader)
                        End If
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            reply.BaseStream.SetLength(0) ' drops any part of a result written before the failure
            Dim text As Byte() = Encoding.Unicode.GetBytes(ex.Message)
            Dim server As Byte() = Encoding.Unicode.GetBytes("SQLEXPRESS")
            reply.Write(CByte(&HAA)) : reply.Write(CUShort(14 + text.Length + server.Length))
            ' Every failure goes out as error number 50000, state 1, severity 16, with SQLite's
            ' message as its text. SQL Server sends the number and state of the actual error, so
            ' code that tests SqlException.Number sees only 50000 here.
            reply.Write(50000) : reply.Write(CByte(1)) : reply.Write(CByte(16))
            reply.Write(CUShort(text.Length \ 2)) : reply.Write(text)
            reply.Write(CByte(server.Length \ 2)) : reply.Write(server)
            reply.Write(CByte(0)) : reply.Write(1)
            Done(reply, If(rpc, &HFE, &HFD), 2, 0)
            Return
        End Try
        If rpc Then
            Done(reply, &HFF, &H10, count, command)
            reply.Write(CByte(&H79)) : reply.Write(0)
            Done(reply, &HFE, 0, 0)
        Else
            Done(reply, &HFD, &H10, count, command)
        End If
    End Sub

    ' Writes COLMETADATA and the rows, each column typed as SQL Server would give it: text as
    ' NVARCHAR, whole numbers as INTN, other numbers as FLTN and DATETIME columns as DATETIMN.
    Function WriteResult(reply As BinaryWriter, reader As SqliteDataReader) As Long
        Dim rows As New List(Of Object())
        Dim kinds(reader.FieldCount - 1) As String
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            reader.GetValues(row)
            rows.Add(row)
            For i As Integer = 0 To row.Length - 1
                kinds(i) = Wider(kinds(i), Kind(reader.GetDataTypeName(i)))
            Next
        End While
        reply.Write(CByte(&H81)) : reply.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            If kinds(i) Is Nothing Then kinds(i) = "N"
            Dim column As Integer = i
            ' Column types here follow the rows returned, not the declaration as in SQL Server. An
            ' integer column becomes BIGINT only when some row lies outside the Int32 range, and a
            ' column with no rows at all is sent as NVARCHAR.
            If kinds(i) = "I" AndAlso rows.Any(Function(x) TypeOf x(column) Is Long AndAlso (CLng(x(column)) > Integer.MaxValue OrElse CLng(x(column)) < Integer.MinValue)) Then kinds(i) = "L"
            reply.Write(0) : reply.Write(CUShort(1)) ' user type, nullable
            Select Case kinds(i)
                Case "N" : reply.Write(CByte(&HE7)) : reply.Write(CUShort(8000)) : reply.Write(Collation)
                Case "I" : reply.Write(CByte(&H26)) : reply.Write(CByte(4))
                Case "L" : reply.Write(CByte(&H26)) : reply.Write(CByte(8))
                Case "F" : reply.Write(CByte(&H6D)) : reply.Write(CByte(8))
                Case "D" : reply.Write(CByte(&H6F)) : reply.Write(CByte(8))
            End Select
            Dim name As String = reader.GetName(i)
            reply.Write(CByte(name.Length)) : reply.Write(Encoding.Unicode.GetBytes(name))
        Next
        For Each row As Object() In rows
            reply.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                Dim value As Object = row(i)
                If IsDBNull(value) Then
                    If kinds(i) = "N" Then reply.Write(UShort.MaxValue) Else reply.Write(CByte(0))
                    Continue For
                End If
                Select Case kinds(i)
                    Case "N"
                        Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                        reply.Write(CUShort(text.Length)) : reply.Write(text)
                    Case "I" : reply.Write(CByte(4)) : reply.Write(Convert.ToInt32(value))
                    Case "L" : reply.Write(CByte(8)) : reply.Write(Convert.ToInt64(value))
                    Case "F" : reply.Write(CByte(8)) : reply.Write(Convert.ToDouble(value, Globalization.CultureInfo.InvariantCulture))
                    Case "D"
                        Dim d As Date = Date.Parse(CStr(value), Globalization.CultureInfo.InvariantCulture)
                        reply.Write(CByte(8)) : reply.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                        reply.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                End Select
            Next
        Next
        Return rows.Count
    End Function

    ' The kind of a column from its declared type, or, for an expression, from its value.
    Function Kind(typeName As String) As String
        Dim t As String = typeName.ToUpperInvariant()
        If t.Contains("CHAR") OrElse t.Contains("TEXT") OrElse t.Contains("CLOB") Then Return "N"
        If t.Contains("DATE") OrElse t.Contains("TIME") Then Return "D"
        If t.Contains("INT") Then Return "I"
        If t = "BLOB" Then Return Nothing
        Return "F"
    End Function

    ' A column whose rows differ takes the kind that holds them all.
    Function Wider(a As String, b As String) As String
        If a Is Nothing Then Return b
        If b Is Nothing OrElse a = b Then Return a
        If a = "N" OrElse b = "N" Then Return "N"
        ' Where SQL Server would give a column one type by its own precedence rules, here a column
        ' mixing dates with numbers, or anything with text, is sent as text.
        If a = "D" OrElse b = "D" Then Return "N"
        Return "F"
    End Function

    Sub EnvChange(reply As BinaryWriter, type As Byte, newValue As String, oldValue As String)
        reply.Write(CByte(&HE3)) : reply.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        reply.Write(type)
        reply.Write(CByte(newValue.Length)) : reply.Write(Encoding.Unicode.GetBytes(newValue))
        reply.Write(CByte(oldValue.Length)) : reply.Write(Encoding.Unicode.GetBytes(oldValue))
    End Sub

    Sub Done(reply As BinaryWriter, token As Byte, status As UShort, count As Long, Optional command As UShort = &HC1)
        reply.Write(token) : reply.Write(status) : reply.Write(command) : reply.Write(count)
    End Sub
End Module
