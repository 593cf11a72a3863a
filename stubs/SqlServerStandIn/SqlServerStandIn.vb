' Stand-in for SQL Server, which can't be had here. It answers the part of SQL Server's wire
' protocol (TDS 7.4) that the site's System.Data.SqlClient sends and runs each statement on one
' SQLite file.
' Usage: SqlServerStandIn <port> <database file> [SQL files run when the file is new]
Module SqlServerStandIn
    Private Database As SqliteConnection
    Private Ansi As Encoding

    ' The collation announced at sign-in: SQL_Latin1_General_CP1_CI_AS, code page 1252.
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(ByVal args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Ansi = Encoding.GetEncoding(1252)
        Dim isNew As Boolean = Not File.Exists(args(1))
        Database = New SqliteConnection("Data Source=" & args(1))
        Database.Open()
        If isNew Then
            For Each script As String In args.Skip(2)
                Using cmd As SqliteCommand = Database.CreateCommand()
                    ' The only rewrite SQLite needs: an identity column becomes the rowid.
                    cmd.CommandText = Regex.Replace(File.ReadAllText(script), "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)", "INTEGER", RegexOptions.IgnoreCase)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim reset As Boolean
                    Dim message As Byte() = ReadMessage(stream, type, reset)
                    Dim reply As New MemoryStream
                    Dim w As New BinaryWriter(reply, Encoding.Unicode)
                    ' A pooled connection handed out again asks for a reset: acknowledge it.
                    If reset Then Token(w, &HE3, New Byte() {18, 0, 0})
                    Select Case type
                        Case &H12 ' PRELOGIN: version 11.0, encryption not supported
                            w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7: every sign-in is accepted
                            EnvChange(w, 1, BVarChar("MyInventory"), BVarChar("master"))
                            EnvChange(w, 7, New Byte() {5}.Concat(Collation).ToArray(), New Byte() {0})
                            EnvChange(w, 4, BVarChar("4096"), BVarChar("4096"))
                            Token(w, &HAD, New Byte() {1, &H74, 0, 0, 4}.Concat(BVarChar("SQL Server stand-in")).Concat(New Byte() {11, 0, 0, 0}).ToArray())
                            Done(w, &HFD, 0, 0, 0)
                        Case &H1 ' SQL batch: ALL_HEADERS, then the text
                            Dim skip As Integer = BitConverter.ToInt32(message, 0)
                            Run(Encoding.Unicode.GetString(message, skip, message.Length - skip), New List(Of KeyValuePair(Of String, Object)), w, &HFD)
                        Case &H3 ' RPC
                            RunRpc(message, w)
                    End Select
                    Send(stream, reply.ToArray())
                Loop
            Catch ex As IOException
                ' The client went away.
            End Try
        End Using
    End Sub

    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte, ByRef reset As Boolean) As Byte()
        Dim message As New MemoryStream
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            reset = reset Or (header(1) And &H18) <> 0
            Dim body(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(body)
            message.Write(body)
            If (header(1) And 1) <> 0 Then Return message.ToArray()
        Loop
    End Function

    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            stream.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packetId And 255, 0})
            stream.Write(data, offset, size)
            offset += size
            packetId += 1
        Loop Until offset = data.Length
    End Sub

    ' sp_executesql: the statement, the parameter declarations, then the values.
    Private Sub RunRpc(ByVal message As Byte(), ByVal w As BinaryWriter)
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Try
            Dim r As New BinaryReader(New MemoryStream(message))
            r.BaseStream.Position = r.ReadInt32()
            Dim nameLength As Integer = r.ReadUInt16()
            r.ReadBytes(If(nameLength = &HFFFF, 2, nameLength * 2))
            r.ReadUInt16()
            Do While r.BaseStream.Position < message.Length
                Dim name As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte()
                values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
            Loop
        Catch ex As Exception
            WriteError(w, ex.Message, &HFE)
            Return
        End Try
        ' The parameter declarations in the second value are skipped rather than read, so each
        ' value keeps the type the client sent, whereas SQL Server converts every value to the
        ' type its declaration names.
        Run(CStr(values(0).Value), values.Skip(2).ToList(), w, &HFE)
    End Sub

    Private Function ReadValue(ByVal r As BinaryReader) As Object
        Dim type As Byte = r.ReadByte()
        Select Case type
            Case &H26 ' int
                r.ReadByte()
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return CLng(r.ReadInt32())
            Case &HA7, &HE7 ' varchar, nvarchar
                Dim maxLength As Integer = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte() = Nothing
                If maxLength = &HFFFF Then
                    ' (max): chunks after the total length, up to an empty one
                    If r.ReadUInt64() <> UInt64.MaxValue Then
                        Dim data As New MemoryStream
                        Dim chunk As UInteger = r.ReadUInt32()
                        Do While chunk > 0
                            data.Write(r.ReadBytes(CInt(chunk)))
                            chunk = r.ReadUInt32()
                        Loop
                        bytes = data.ToArray()
                    End If
                Else
                    Dim length As Integer = r.ReadUInt16()
                    If length <> &HFFFF Then bytes = r.ReadBytes(length)
                End If
                If bytes Is Nothing Then Return DBNull.Value
                Return If(type = &HE7, Encoding.Unicode, Ansi).GetString(bytes)
            Case Else
                ' Any parameter type other than int, varchar or nvarchar makes the whole call end
                ' in an error token here, while SQL Server accepts every parameter type in
                ' sp_executesql.
                Throw New NotSupportedException("The stand-in takes no parameter of type 0x" & type.ToString("X2") & ".")
        End Select
    End Function

    Private Sub Run(ByVal sql As String, ByVal parameters As List(Of KeyValuePair(Of String, Object)), ByVal w As BinaryWriter, ByVal doneToken As Byte)
        ' Every statement from every client connection runs one at a time on the single shared
        ' SQLite connection, unlike SQL Server, where each session runs on its own and sessions
        ' run side by side.
        SyncLock Database
            Try
                Using cmd As SqliteCommand = Database.CreateCommand()
                    ' The text reaches SQLite unchanged, so T-SQL that SQLite does not understand
                    ' fails here even where SQL Server would run it.
                    cmd.CommandText = sql
                    For Each p As KeyValuePair(Of String, Object) In parameters
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using reader As SqliteDataReader = cmd.ExecuteReader()
                        Dim rows As New List(Of Object())
                        Do While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            reader.GetValues(row)
                            rows.Add(row)
                        Loop
                        If reader.FieldCount = 0 Then
                            Done(w, doneToken, &H10, 0, reader.RecordsAffected)
                        Else
                            WriteResult(w, reader, rows)
                            Done(w, doneToken, &H10, &HC1, rows.Count)
                        End If
                    End Using
                End Using
            Catch ex As Exception
                WriteError(w, ex.Message, doneToken)
            End Try
        End SyncLock
    End Sub

    ' COLMETADATA and ROW tokens: integers as int, the rest as nvarchar(max).
    Private Sub WriteResult(ByVal w As BinaryWriter, ByVal reader As SqliteDataReader, ByVal rows As List(Of Object()))
        Dim types(reader.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(reader.FieldCount))
        For i As Integer = 0 To reader.FieldCount - 1
            Dim column As Integer = i
            Dim sample As Object = rows.Select(Function(row) row(column)).FirstOrDefault(Function(v) Not IsDBNull(v))
            ' A column's type comes from its first non-null value, so a column that is empty or
            ' all null is sent as nvarchar(max); SQL Server reports each column's declared type
            ' instead.
            types(i) = If(TypeOf sample Is Long, &H26, &HE7)
            w.Write(0UI)
            w.Write(CUShort(1))
            w.Write(types(i))
            If types(i) = &HE7 Then
                w.Write(UShort.MaxValue)
                w.Write(Collation)
            Else
                w.Write(CByte(4))
            End If
            w.Write(BVarChar(reader.GetName(i)))
        Next
        For Each row As Object() In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                If types(i) = &HE7 Then
                    If IsDBNull(row(i)) Then
                        w.Write(UInt64.MaxValue)
                    Else
                        Dim bytes As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(row(i)))
                        w.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then
                            w.Write(bytes.Length)
                            w.Write(bytes)
                        End If
                        w.Write(0)
                    End If
                ElseIf IsDBNull(row(i)) Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(4))
                    w.Write(Convert.ToInt32(row(i)))
                End If
            Next
        Next
    End Sub

    ' An ERROR token, so that the caller gets an SqlException with SQLite's message.
    Private Sub WriteError(ByVal w As BinaryWriter, ByVal message As String, ByVal doneToken As Byte)
        Dim body As New MemoryStream
        Dim b As New BinaryWriter(body, Encoding.Unicode)
        b.Write(50000)
        b.Write(New Byte() {1, 16})
        b.Write(CUShort(message.Length))
        b.Write(Encoding.Unicode.GetBytes(message))
        b.Write(BVarChar("stand-in"))
        b.Write(CByte(0))
        b.Write(1)
        Token(w, &HAA, body.ToArray())
        Done(w, doneToken, &H2, 0, 0)
    End Sub

    Private Sub Done(ByVal w As BinaryWriter, ByVal doneToken As Byte, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
        w.Write(doneToken)
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(count)
    End Sub

    Private Sub EnvChange(ByVal w As BinaryWriter, ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Token(w, &HE3, {type}.Concat(newValue).Concat(oldValue).ToArray())
    End Sub

    Private Sub Token(ByVal w As BinaryWriter, ByVal type As Byte, ByVal body As Byte())
        w.Write(type)
        w.Write(CUShort(body.Length))
        w.Write(body)
    End Sub

    Private Function BVarChar(ByVal text As String) As Byte()
        Return {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function
End Module
