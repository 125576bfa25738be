' Stand-in for Microsoft SQL Server, which can't be had here: a small TDS 7.4 server (Microsoft's
' published MS-TDS specification) on 127.0.0.1:1433 that runs the SQL the site sends on SQLite
' through Microsoft.Data.Sqlite. It speaks what the site's SqlClient needs: pre-login without
' encryption, login, SQL batches, RPC sp_executesql, result sets, row counts and errors.
' Usage: SqlServer <database file> <schema file>; the schema makes the database when it is missing.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Accepts loopback connections forever, each on its own background thread with its own SQLite
''' connection, so sessions share only the database file. Each pass of a session reads one whole
''' request message, answers it according to its packet type into an in-memory buffer, and sends
''' that buffer back as one response. A packet type not handled here gets an empty reply.
''' </summary>
Module Program
    Private DataFile As String
    ' Chinese_PRC_CI_AS: LCID 0x0804, ignoring case, kana and width; code page 936
    Private ReadOnly Collation As Byte() = {&H4, &H8, &HD0, &H0, &H0}
    Private Gbk As Encoding

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Gbk = Encoding.GetEncoding(936)
        DataFile = args(0)
        If Not File.Exists(DataFile) Then
            Dim ddl = Regex.Replace(File.ReadAllText(args(1)), "\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "INTEGER", RegexOptions.IgnoreCase)
            Using db = Open(), cmd = New SqliteCommand(ddl, db)
                cmd.ExecuteNonQuery()
            End Using
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:1433, data in " & DataFile)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Function Open() As SqliteConnection
        Dim db As New SqliteConnection("Data Source=" & DataFile)
        db.Open()
        Return db
    End Function

    ' One client connection, one database session
    Private Sub Serve(client As TcpClient)
        Using connection = client, db = Open(), net = client.GetStream()
            Dim type As Byte
            Dim message = ReadMessage(net, type)
            While message IsNot Nothing
                Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
                Dim w As New BinaryWriter(New MemoryStream(), Encoding.Unicode)
                Select Case type
                    Case &H12 : PreLogin(w)
                    ' Login answers success without reading the login record, so any user name,
                    ' password or database is accepted, whereas SQL Server checks them.
                    Case &H10 : Login(w)
                    Case &H1 : SkipHeaders(r) : Run(db, w, New String(r.ReadChars(CInt((message.Length - r.BaseStream.Position) \ 2))), Nothing)
                    Case &H3 : Rpc(db, r, w)
                    Case &H6 : Done(w, &HFD, &H20, 0)
                End Select
                Send(net, CType(w.BaseStream, MemoryStream).ToArray())
                message = ReadMessage(net, type)
            End While
        End Using
    End Sub

    ' A message is the packets up to the one marked end of message
    Private Function ReadMessage(net As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream
        Dim head(7) As Byte
        Do
            If Not ReadFull(net, head) Then Return Nothing
            type = head(0)
            Dim part(head(2) * 256 + head(3) - 9) As Byte
            If Not ReadFull(net, part) Then Return Nothing
            body.Write(part, 0, part.Length)
        Loop Until (head(1) And 1) = 1
        Return body.ToArray()
    End Function

    Private Function ReadFull(net As Stream, buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = net.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Tabular result packets of at most 4096 bytes, the packet size the site asks for
    Private Sub Send(net As Stream, bytes As Byte())
        Dim offset = 0, packet = 1
        Do
            Dim n = Math.Min(4088, bytes.Length - offset)
            Dim last = offset + n = bytes.Length
            net.Write(New Byte() {4, If(last, 1, 0), CByte((n + 8) >> 8), CByte((n + 8) And 255), 0, 0, CByte(packet And 255), 0}, 0, 8)
            net.Write(bytes, offset, n)
            offset += n : packet += 1
        Loop Until offset = bytes.Length
    End Sub

    Private Sub PreLogin(w As BinaryWriter)
        ' options VERSION, ENCRYPTION (not supported), INSTOPT, MARS (off), then their data
        Dim options As Byte()() = {New Byte() {10, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(New Byte() {CByte(If(i = 3, 4, i)), 0, CByte(offset), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each optionData In options
            w.Write(optionData)
        Next
    End Sub

    Private Sub Login(w As BinaryWriter)
        Token(w, &HE3, Sub(t)
                           t.Write(CByte(7)) ' collation of the database
                           t.Write(CByte(5)) : t.Write(Collation) : t.Write(CByte(0))
                       End Sub)
        Token(w, &HAD, Sub(t)
                           t.Write(CByte(1)) : t.Write(New Byte() {&H74, 0, 0, 4})
                           BVarChar(t, "SQL Server stand-in") : t.Write(New Byte() {10, 0, 0, 0})
                       End Sub)
        Done(w, &HFD, 0, 0)
    End Sub

    ' A token whose body follows its USHORT length
    Private Sub Token(w As BinaryWriter, type As Byte, body As Action(Of BinaryWriter))
        Dim t As New BinaryWriter(New MemoryStream(), Encoding.Unicode)
        body(t)
        Dim bytes = CType(t.BaseStream, MemoryStream).ToArray()
        w.Write(type) : w.Write(CUShort(bytes.Length)) : w.Write(bytes)
    End Sub

    Private Sub BVarChar(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(text.ToCharArray())
    End Sub

    Private Sub Done(w As BinaryWriter, type As Byte, status As UShort, count As Long)
        w.Write(type) : w.Write(status) : w.Write(CUShort(0)) : w.Write(count)
    End Sub

    Private Sub SkipHeaders(r As BinaryReader)
        r.BaseStream.Position = r.ReadInt32()
    End Sub

    ' sp_executesql: the statement, the parameters' declarations, then the parameters
    Private Sub Rpc(db As SqliteConnection, r As BinaryReader, w As BinaryWriter)
        SkipHeaders(r)
        Dim n = r.ReadUInt16()
        If n = &HFFFF Then r.ReadUInt16() Else r.ReadChars(n)
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = New String(r.ReadChars(r.ReadByte()))
            r.ReadByte()
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        End While
        ' The procedure name or ID read above is dropped, so every RPC runs as sp_executesql with
        ' its first parameter as the statement, unlike SQL Server, which runs the procedure named;
        ' the return status sent after it is always 0.
        Run(db, w, CStr(values(0).Value), values.Skip(2))
        w.Write(CByte(&H79)) : w.Write(0)
        Done(w, &HFE, 0, 0)
    End Sub

    Private Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H6F ' INTN, DATETIMN
                r.ReadByte()
                Dim b = r.ReadBytes(r.ReadByte())
                If b.Length = 0 Then Return DBNull.Value
                If type = &H6F Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) * 10 / 3)
                If b.Length = 8 Then Return BitConverter.ToInt64(b, 0)
                Return If(b.Length = 4, BitConverter.ToInt32(b, 0), If(b.Length = 2, BitConverter.ToInt16(b, 0), CInt(b(0))))
            Case &HE7, &HA7, &HA5 ' NVARCHAR, BIGVARCHAR, BIGVARBINARY
                Dim max = r.ReadUInt16()
                If type <> &HA5 Then r.ReadBytes(5)
                Dim b As Byte()
                If max = &HFFFF Then
                    b = ReadPlp(r)
                Else
                    Dim length = r.ReadUInt16()
                    b = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                If b Is Nothing Then Return DBNull.Value
                If type = &HE7 Then Return Encoding.Unicode.GetString(b)
                Return If(type = &HA7, CObj(Gbk.GetString(b)), b)
            Case &H22 ' IMAGE
                r.ReadInt32()
                Dim length = r.ReadInt32()
                Return If(length = -1, CObj(DBNull.Value), r.ReadBytes(length))
        End Select
        Throw New NotSupportedException("TDS type " & type)
    End Function

    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim b As New MemoryStream
        Dim chunk = r.ReadInt32()
        While chunk > 0
            b.Write(r.ReadBytes(chunk), 0, chunk)
            chunk = r.ReadInt32()
        End While
        Return b.ToArray()
    End Function

    ' Runs the SQL as it is written and answers with its result set or row count, or an error
    Private Sub Run(db As SqliteConnection, w As BinaryWriter, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object)))
        Dim doneType As Byte = If(parameters Is Nothing, &HFD, &HFF)
        Try
            Using cmd As New SqliteCommand(sql, db)
                If parameters IsNot Nothing Then
                    For Each p In parameters
                        cmd.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                End If
                Using rd = cmd.ExecuteReader()
                    If rd.FieldCount = 0 Then
                        Done(w, doneType, &H10, Math.Max(rd.RecordsAffected, 0))
                        Return
                    End If
                    Dim kinds(rd.FieldCount - 1) As Char
                    w.Write(CByte(&H81)) : w.Write(CUShort(rd.FieldCount))
                    For i = 0 To rd.FieldCount - 1
                        Dim declared = rd.GetDataTypeName(i).ToLowerInvariant()
                        ' Any declared type starting with "int" goes out as a 4-byte int, and
                        ' every other type except datetime and image goes out as nvarchar(max). So
                        ' decimal, float or bit columns reach the client as text, unlike SQL
                        ' Server, which reports each column's own type.
                        kinds(i) = If(declared.StartsWith("int"), "i"c, If(declared = "datetime", "d"c, If(declared = "image", "b"c, "s"c)))
                        w.Write(0) : w.Write(CUShort(1))
                        Select Case kinds(i)
                            Case "i"c : w.Write(New Byte() {&H26, 4})
                            Case "d"c : w.Write(New Byte() {&H6F, 8})
                            Case "b"c : w.Write(New Byte() {&HA5, &HFF, &HFF})
                            Case Else : w.Write(New Byte() {&HE7, &HFF, &HFF}) : w.Write(Collation)
                        End Select
                        BVarChar(w, rd.GetName(i))
                    Next
                    Dim count = 0
                    While rd.Read()
                        count += 1
                        w.Write(CByte(&HD1))
                        For i = 0 To rd.FieldCount - 1
                            Dim isNull = rd.IsDBNull(i)
                            Select Case kinds(i)
                                Case "i"c
                                    w.Write(CByte(If(isNull, 0, 4)))
                                    If Not isNull Then w.Write(rd.GetInt32(i))
                                Case "d"c
                                    w.Write(CByte(If(isNull, 0, 8)))
                                    If Not isNull Then
                                        Dim d = rd.GetDateTime(i)
                                        w.Write((d.Date - New DateTime(1900, 1, 1)).Days)
                                        w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                                    End If
                                Case Else
                                    WritePlp(w, If(isNull, Nothing, If(kinds(i) = "b"c, rd.GetFieldValue(Of Byte())(i), Encoding.Unicode.GetBytes(rd.GetString(i)))))
                            End Select
                        Next
                    End While
                    Done(w, doneType, &H10, count)
                End Using
            End Using
        Catch ex As SqliteException
            Token(w, &HAA, Sub(t)
                               ' The error number is 50000 plus the SQLite error code and the
                               ' severity is always 16, not the number and severity SQL Server
                               ' gives for the same failure.
                               t.Write(50000 + ex.SqliteErrorCode) : t.Write(CByte(1)) : t.Write(CByte(16))
                               t.Write(CUShort(ex.Message.Length)) : t.Write(ex.Message.ToCharArray())
                               BVarChar(t, "localhost") : BVarChar(t, "") : t.Write(1)
                           End Sub)
            Done(w, doneType, 2, 0)
        End Try
    End Sub

    Private Sub WritePlp(w As BinaryWriter, b As Byte())
        If b Is Nothing Then w.Write(&HFFFFFFFFFFFFFFFFUL) : Return
        w.Write(CULng(b.Length))
        If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
        w.Write(0)
    End Sub
End Module
