' Stand-in for the activation database's SQL Server: listens on 127.0.0.1:1533 and speaks as much
' TDS as the program's SqlClient uses (PRELOGIN without encryption, LOGIN7, SQL batches, RPC
' sp_executesql with nvarchar parameters), handing each statement with its parameters bound to a
' SQLite database. Any login is accepted. Usage: SqlServer.exe <schema.sql> <database file>
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module SqlServer
    Private Const SpExecuteSql As Integer = 10
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}  ' SQL_Latin1_General_CP1_CI_AS
    Private database As SqliteConnection

    Sub Main(ByVal args As String())
        Dim isNew As Boolean = Not File.Exists(args(1))
        database = New SqliteConnection("Data Source=" & args(1))
        database.Open()
        If isNew Then
            Using command As New SqliteCommand(File.ReadAllText(args(0)), database)
                command.ExecuteNonQuery()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, 1533)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:1533")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim type As Byte
            Dim message As Byte() = Nothing
            While ReadMessage(stream, type, message)
                Dim reply As New MemoryStream()
                Dim w As New BinaryWriter(reply)
                Select Case type
                    Case &H12 : PreLogin(w)
                    Case &H10 : LoginAck(w, message)
                    Case &H1 : Answer(w, Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message)), New Dictionary(Of String, Object))
                    Case &H3 : Rpc(w, message)
                    ' Any other message type, such as an attention or a transaction-manager
                    ' request, is dropped without a reply here, while SQL Server answers each.
                    Case Else : Continue While
                End Select
                Send(stream, reply.ToArray())
            End While
        End Using
    End Sub

    ' A TDS message: packets of an 8-byte header (type, status, big-endian length) and data, the last
    ' one marked end-of-message in its status.
    Private Function ReadMessage(ByVal stream As Stream, ByRef type As Byte, ByRef message As Byte()) As Boolean
        Dim data As New MemoryStream()
        Dim header(7) As Byte
        Do
            If Not ReadFully(stream, header) Then Return False
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFully(stream, body) Then Return False
            data.Write(body, 0, body.Length)
            type = header(0)
        Loop Until (header(1) And 1) = 1
        message = data.ToArray()
        Return True
    End Function

    Private Function ReadFully(ByVal stream As Stream, ByVal buffer As Byte()) As Boolean
        Dim done As Integer = 0
        While done < buffer.Length
            Dim n As Integer = stream.Read(buffer, done, buffer.Length - done)
            If n = 0 Then Return False
            done += n
        End While
        Return True
    End Function

    Private Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim header As Byte() = {&H4, If(last, CByte(1), CByte(0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, packetId, 0}
            stream.Write(header, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    ' Options VERSION, ENCRYPTION (2: not supported, so no TLS) and INSTOPT (0: instance valid).
    Private Sub PreLogin(ByVal w As BinaryWriter)
        w.Write(New Byte() {0, 0, 16, 0, 6, 1, 0, 22, 0, 1, 2, 0, 23, 0, 1, &HFF, 10, 50, 0, 0, 0, 0, 2, 0})
    End Sub

    Private Sub LoginAck(ByVal w As BinaryWriter, ByVal login As Byte())
        w.Write(CByte(&HE3))    ' ENVCHANGE: the collation that nvarchar parameters are sent with
        w.Write(CUShort(8))
        w.Write(New Byte() {7, 5})
        w.Write(Collation)
        w.Write(CByte(0))
        Dim name As Byte() = Encoding.Unicode.GetBytes("SqlServer")
        w.Write(CByte(&HAD))    ' LOGINACK with the TDS version that the client asked for
        w.Write(CUShort(10 + name.Length))
        w.Write(New Byte() {1, login(7), login(6), login(5), login(4), CByte(name.Length \ 2)})
        w.Write(name)
        w.Write(New Byte() {10, 50, 0, 0})
        Done(w, 0, 0)
    End Sub

    ' TDS 7.2 and later start a request with ALL_HEADERS, whose first DWORD is its whole length.
    Private Function HeadersLength(ByVal message As Byte()) As Integer
        Return BitConverter.ToInt32(message, 0)
    End Function

    Private Sub Rpc(ByVal w As BinaryWriter, ByVal message As Byte())
        Dim pos As Integer = HeadersLength(message)
        ' Only the sp_executesql procedure id is served here, while SQL Server runs any named or
        ' numbered procedure.
        If BitConverter.ToUInt16(message, pos) <> &HFFFF OrElse BitConverter.ToUInt16(message, pos + 2) <> SpExecuteSql Then
            SendError(w, 2812, 16, "Only sp_executesql is served here.")
            Return
        End If
        pos += 6
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While pos < message.Length
            Dim name As String = Encoding.Unicode.GetString(message, pos + 1, message(pos) * 2)
            pos += 1 + message(pos) * 2 + 1
            If message(pos) <> &HE7 Then
                SendError(w, 8016, 16, "Only nvarchar parameters are served here.")
                Return
            End If
            Dim maxLength As Integer = BitConverter.ToUInt16(message, pos + 1)
            pos += 8
            values.Add(New KeyValuePair(Of String, Object)(name, If(maxLength = &HFFFF, ReadPlp(message, pos), ReadNVarChar(message, pos))))
        End While
        Dim parameters As New Dictionary(Of String, Object)
        For i As Integer = 2 To values.Count - 1
            parameters(values(i).Key) = values(i).Value
        Next
        Answer(w, CStr(values(0).Value), parameters)
    End Sub

    Private Function ReadNVarChar(ByVal message As Byte(), ByRef pos As Integer) As Object
        Dim length As Integer = BitConverter.ToUInt16(message, pos)
        pos += 2
        If length = &HFFFF Then Return DBNull.Value
        pos += length
        Return Encoding.Unicode.GetString(message, pos - length, length)
    End Function

    ' nvarchar(max): a ULONGLONG total length (all ones for NULL), then chunks, each with its DWORD
    ' length, ending with a chunk of length 0.
    Private Function ReadPlp(ByVal message As Byte(), ByRef pos As Integer) As Object
        Dim total As ULong = BitConverter.ToUInt64(message, pos)
        pos += 8
        If total = ULong.MaxValue Then Return DBNull.Value
        Dim text As New StringBuilder()
        Do
            Dim chunk As Integer = BitConverter.ToInt32(message, pos)
            pos += 4 + chunk
            If chunk = 0 Then Return text.ToString()
            text.Append(Encoding.Unicode.GetString(message, pos - chunk, chunk))
        Loop
    End Function

    Private Sub Answer(ByVal w As BinaryWriter, ByVal sql As String, ByVal parameters As Dictionary(Of String, Object))
        Try
            ' Every session shares one SQLite connection and runs one statement at a time under
            ' this lock, while SQL Server runs sessions side by side.
            SyncLock database
                ' The statement text goes to SQLite unchanged, so only SQL that SQLite accepts
                ' runs here, not T-SQL as SQL Server would take it.
                Using command As New SqliteCommand(sql, database)
                    For Each p As KeyValuePair(Of String, Object) In parameters
                        command.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        If reader.FieldCount = 0 Then
                            Done(w, 0, reader.RecordsAffected)
                            Return
                        End If
                        Dim rows As New List(Of Object())
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            reader.GetValues(row)
                            rows.Add(row)
                        End While
                        WriteRows(w, reader, rows)
                    End Using
                End Using
            End SyncLock
        Catch ex As SqliteException When ex.ErrorCode = SQLiteErrorCode.Constraint AndAlso ex.Message.Contains("UNIQUE")
            SendError(w, 2627, 14, "Violation of UNIQUE KEY constraint. Cannot insert duplicate key. " & ex.Message)
        Catch ex As SqliteException
            ' Any other SQLite failure is reported as error 50000 with severity 16, not under the
            ' number SQL Server would give that error.
            SendError(w, 50000, 16, ex.Message)
        End Try
    End Sub

    ' Each column is sent as bigint, float or nvarchar, after the first value in it that is not NULL.
    Private Sub WriteRows(ByVal w As BinaryWriter, ByVal reader As SqliteDataReader, ByVal rows As List(Of Object()))
        ' Column types come from the values, not from the declared columns as in SQL Server, so a
        ' column that is all NULL, or has no rows, goes out as nvarchar(4000).
        Dim kinds(reader.FieldCount - 1) As TypeCode
        w.Write(CByte(&H81))    ' COLMETADATA
        w.Write(CUShort(reader.FieldCount))
        For c As Integer = 0 To reader.FieldCount - 1
            kinds(c) = TypeCode.String
            For Each row As Object() In rows
                If Not IsDBNull(row(c)) Then
                    kinds(c) = Type.GetTypeCode(row(c).GetType())
                    Exit For
                End If
            Next
            w.Write(0UI)
            w.Write(CUShort(1))
            Select Case kinds(c)
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : w.Write(New Byte() {&H6D, 8})
                Case Else
                    w.Write(CByte(&HE7))
                    w.Write(CUShort(8000))
                    w.Write(Collation)
            End Select
            WriteBVarChar(w, reader.GetName(c))
        Next
        For Each row As Object() In rows
            w.Write(CByte(&HD1))    ' ROW
            For c As Integer = 0 To row.Length - 1
                Select Case kinds(c)
                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        If IsDBNull(row(c)) Then
                            w.Write(CByte(0))
                        Else
                            w.Write(CByte(8))
                            If kinds(c) <= TypeCode.Int64 Then w.Write(Convert.ToInt64(row(c))) Else w.Write(Convert.ToDouble(row(c)))
                        End If
                    Case Else
                        If IsDBNull(row(c)) Then
                            w.Write(UShort.MaxValue)
                        Else
                            Dim text As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(row(c)))
                            w.Write(CUShort(text.Length))
                            w.Write(text)
                        End If
                End Select
            Next
        Next
        Done(w, 0, rows.Count)
    End Sub

    ' ERROR token, then a DONE that marks the error; SqlClient raises it as SqlException.Number.
    Private Sub SendError(ByVal w As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal text As String)
        Dim message As Byte() = Encoding.Unicode.GetBytes(text)
        Dim server As Byte() = Encoding.Unicode.GetBytes("SqlServer")
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length + 1 + server.Length + 1 + 4))
        w.Write(number)
        w.Write(New Byte() {1, severity})
        w.Write(CUShort(text.Length))
        w.Write(message)
        w.Write(CByte(server.Length \ 2))
        w.Write(server)
        w.Write(CByte(0))
        w.Write(1)
        Done(w, 2, 0)
    End Sub

    Private Sub WriteBVarChar(ByVal w As BinaryWriter, ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ' DONE with DONE_COUNT, and DONE_ERROR (2) where asked.
    Private Sub Done(ByVal w As BinaryWriter, ByVal status As Integer, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(CUShort(status Or &H10))
        w.Write(CUShort(0))
        w.Write(count)
    End Sub
End Module
