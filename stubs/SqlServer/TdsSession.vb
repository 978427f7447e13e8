' Stand-in for SQL Server: one client connection. It reads TDS messages and answers them; each
' procedure call runs as "SELECT * FROM schema.name(param => value, ...)" on PostgreSQL, the dbo
' prefix naming the schema, and the function's rows come back as the result set.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Public Class TdsSession

    Private Const PRELOGIN As Byte = &H12, LOGIN7 As Byte = &H10, SQLBATCH As Byte = &H1, RPC As Byte = &H3
    Private Const ATTENTION As Byte = &H6, TRANSMGR As Byte = &HE, REPLY As Byte = &H4
    ' SQL_Latin1_General_CP1_CI_AS: varchar values come in code page 1252.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Latin As Encoding = Encoding.GetEncoding(1252)

    Private ReadOnly m_client As TcpClient
    Private ReadOnly m_stream As NetworkStream
    Private ReadOnly m_pgServer As String
    Private m_packetSize As Integer = 4096
    Private m_pg As NpgsqlConnection
    Private m_tx As NpgsqlTransaction
    Private m_txId As Long

    Public Sub New(client As TcpClient, pgServer As String)
        m_client = client
        m_stream = client.GetStream()
        m_pgServer = pgServer
    End Sub

    Public Sub Run()
        Try
            Do
                Dim status As Byte = 0
                Dim type As Byte
                Dim payload = ReadMessage(type, status)
                If payload Is Nothing Then Exit Do
                ' A pooled connection that is used again asks for a reset: an open transaction ends.
                If (status And &H18) <> 0 AndAlso m_tx IsNot Nothing Then m_tx.Rollback() : m_tx = Nothing
                Select Case type
                    Case PRELOGIN : Send(PreloginReply())
                    Case LOGIN7 : Send(Login(payload))
                    Case SQLBATCH : Send(Batch(payload))
                    Case RPC : Send(RpcCall(payload))
                    Case TRANSMGR : Send(Transaction(payload))
                    Case ATTENTION : Send(New TokenWriter().Done(&HFD, &H20, 0).ToArray())
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As IOException
        Finally
            If m_pg IsNot Nothing Then m_pg.Dispose()
            m_client.Close()
        End Try
    End Sub

    ' Reads the packets of one message up to the one marked end-of-message.
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream
        Do
            Dim header(7) As Byte
            If Not ReadExactly(header) Then Return Nothing
            type = header(0)
            status = status Or header(1)
            Dim data((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadExactly(data) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(buffer As Byte()) As Boolean
        Dim read = 0
        While read < buffer.Length
            Dim n = m_stream.Read(buffer, read, buffer.Length - read)
            If n = 0 Then Return False
            read += n
        End While
        Return True
    End Function

    Private Sub Send(message As Byte())
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim size = Math.Min(m_packetSize - 8, message.Length - offset)
            Dim last = offset + size >= message.Length
            ' Every reply packet carries the fixed session id 51, where SQL Server gives each
            ' session its own id.
            Dim header As Byte() = {REPLY, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 51, packetId, 0}
            m_stream.Write(header, 0, 8)
            m_stream.Write(message, offset, size)
            offset += size
            packetId = CByte((packetId + 1) Mod 256)
            If last Then Exit Do
        Loop
    End Sub

    Private Shared Function PreloginReply() As Byte()
        ' Options: version, encryption "not supported", instance ok, thread id, no MARS.
        Dim options As Byte() = {0, 1, 2, 3, 4}
        Dim data As Byte()() = {New Byte() {15, 0, 7, 208, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim w As New MemoryStream
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(New Byte() {options(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(data(i).Length)}, 0, 5)
            offset += data(i).Length
        Next
        w.WriteByte(&HFF)
        For Each d In data
            w.Write(d, 0, d.Length)
        Next
        Return w.ToArray()
    End Function

    Private Function Login(p As Byte()) As Byte()
        Dim user = UnicodeAt(p, 40)
        Dim database = UnicodeAt(p, 68)
        Dim pwLen = BitConverter.ToUInt16(p, 46) * 2
        Dim pwOffset As Integer = BitConverter.ToUInt16(p, 44)
        Dim pw(pwLen - 1) As Byte
        For i = 0 To pwLen - 1
            ' TDS scrambles the password: nibbles swapped, then XOR A5.
            Dim b = p(pwOffset + i) Xor &HA5
            pw(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        m_packetSize = Math.Max(512, Math.Min(32767, CInt(BitConverter.ToUInt32(p, 8))))
        Dim w As New TokenWriter
        Try
            Dim cs As New NpgsqlConnectionStringBuilder(m_pgServer) With {.Username = user, .Password = Encoding.Unicode.GetString(pw), .Database = database}
            m_pg = New NpgsqlConnection(cs.ConnectionString)
            m_pg.Open()
        Catch ex As Exception
            ' Any failure to open the PostgreSQL connection, not only a wrong password, comes back
            ' as login error 18456 with PostgreSQL's reason appended, which SQL Server keeps out
            ' of the message it sends to the client.
            w.ErrorToken(18456, "Login failed for user '" & user & "'. " & ex.Message, "")
            Return w.Done(&HFD, 2, 0).ToArray()
        End Try
        w.EnvChange(1, database, "master")
        w.EnvChangeBytes(7, Collation, New Byte() {})
        w.EnvChange(4, m_packetSize.ToString(), "4096")
        w.LoginAck()
        Return w.Done(&HFD, 0, 0).ToArray()
    End Function

    Private Shared Function UnicodeAt(p As Byte(), field As Integer) As String
        Return Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, field), BitConverter.ToUInt16(p, field + 2) * 2)
    End Function

    ' ALL_HEADERS comes first in batches, RPCs and transaction requests; its first field is its length.
    Private Shared Function SkipHeaders(p As Byte()) As Integer
        Return CInt(BitConverter.ToUInt32(p, 0))
    End Function

    ' A batch here is only a procedure's name, as clsOETree sends it.
    Private Function Batch(p As Byte()) As Byte()
        Dim start = SkipHeaders(p)
        Dim text = Encoding.Unicode.GetString(p, start, p.Length - start).Trim()
        ' Only a leading exec is stripped: anything after the name stays part of it and is quoted
        ' into the function name, so a batch with arguments or any other T-SQL fails here, where
        ' SQL Server would run it.
        If text.StartsWith("exec ", StringComparison.OrdinalIgnoreCase) Then text = text.Substring(5).Trim()
        Return Execute(text, New List(Of NpgsqlParameter), New List(Of String), False)
    End Function

    Private Function RpcCall(p As Byte()) As Byte()
        Dim r As New BinaryReader(New MemoryStream(p), Encoding.Unicode)
        r.BaseStream.Position = SkipHeaders(p)
        Dim nameLen = r.ReadUInt16()
        ' A procedure given by number instead of by name, such as sp_executesql, is refused here
        ' with error 2812, while SQL Server runs these special procedures.
        If nameLen = &HFFFF Then
            Dim w As New TokenWriter
            w.ErrorToken(2812, "Special procedure " & r.ReadUInt16() & " is not supported.", "")
            Return w.Done(&HFE, 2, 0).ToArray()
        End If
        Dim procName As New String(r.ReadChars(nameLen))
        r.ReadUInt16() ' option flags
        Dim values As New List(Of NpgsqlParameter)
        Dim names As New List(Of String)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim paramName As New String(r.ReadChars(r.ReadByte()))
            r.ReadByte() ' status flags
            names.Add(paramName.TrimStart("@"c).ToLowerInvariant())
            values.Add(ReadValue(r))
        End While
        Return Execute(procName, values, names, True)
    End Function

    ' Reads TYPE_INFO and the value of one RPC parameter. Values go to PostgreSQL as text of unknown
    ' type, so that the function's own parameter types decide; bytes go as bytea.
    Private Shared Function ReadValue(r As BinaryReader) As NpgsqlParameter
        Dim type = r.ReadByte()
        Dim value As Object = DBNull.Value
        Select Case type
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim len = r.ReadByte()
                If len > 0 Then value = FixedValue(type, r.ReadBytes(len))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadBytes(3)
                Dim len = r.ReadByte()
                If len > 0 Then
                    Dim positive = r.ReadByte() = 1
                    Dim digits = New Numerics.BigInteger(r.ReadBytes(len - 1).Concat(New Byte() {0}).ToArray())
                    value = If(positive, "", "-") & digits.ToString()
                End If
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' (n)varchar, (n)char, varbinary, binary
                Dim maxLen = r.ReadUInt16()
                If type <> &HA5 AndAlso type <> &HAD Then r.ReadBytes(5)
                Dim data = If(maxLen = &HFFFF, ReadPlp(r), ReadShortLen(r))
                If data IsNot Nothing Then
                    If type = &HA5 OrElse type = &HAD Then Return New NpgsqlParameter With {.Value = data, .NpgsqlDbType = NpgsqlDbType.Bytea}
                    value = If(type = &HE7 OrElse type = &HEF, Encoding.Unicode.GetString(data), Latin.GetString(data))
                End If
            Case Else
                ' Other TDS types that SQL Server accepts as parameters, such as GUID, money or
                ' datetime2, raise NotSupportedException here.
                Throw New NotSupportedException("TDS type " & type.ToString("X2"))
        End Select
        Return New NpgsqlParameter With {.Value = value, .NpgsqlDbType = NpgsqlDbType.Unknown}
    End Function

    Private Shared Function FixedValue(type As Byte, b As Byte()) As String
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case type
            Case &H26
                Select Case b.Length
                    Case 1 : Return b(0).ToString()
                    Case 2 : Return BitConverter.ToInt16(b, 0).ToString()
                    Case 4 : Return BitConverter.ToInt32(b, 0).ToString()
                    Case Else : Return BitConverter.ToInt64(b, 0).ToString()
                End Select
            Case &H68 : Return If(b(0) <> 0, "1", "0")
            Case &H6D : Return If(b.Length = 4, BitConverter.ToSingle(b, 0).ToString("R", inv), BitConverter.ToDouble(b, 0).ToString("R", inv))
            Case Else
                Dim d As DateTime
                If b.Length = 4 Then
                    d = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Else
                    d = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3)
                End If
                Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", inv)
        End Select
    End Function

    Private Shared Function ReadShortLen(r As BinaryReader) As Byte()
        Dim len = r.ReadUInt16()
        Return If(len = &HFFFF, Nothing, r.ReadBytes(len))
    End Function

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk = r.ReadUInt32()
            If chunk = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(CInt(chunk)), 0, CInt(chunk))
        Loop
    End Function

    ' Runs the PostgreSQL function that the procedure's name names, and writes its rows.
    Private Function Execute(procName As String, values As List(Of NpgsqlParameter), names As List(Of String), isRpc As Boolean) As Byte()
        Dim parts = procName.Split("."c).Select(Function(s) """" & s.Trim("["c, "]"c, " "c).ToLowerInvariant().Replace("""", """""") & """").ToList()
        If parts.Count = 1 Then parts.Insert(0, """dbo""")
        Dim args = names.Select(Function(n, i) """" & n.Replace("""", """""") & """ => $" & (i + 1)).ToArray()
        Dim sql = "SELECT * FROM " & String.Join(".", parts.Skip(parts.Count - 2)) & "(" & String.Join(", ", args) & ")"
        Dim w As New TokenWriter
        Dim doneType As Byte = CByte(If(isRpc, &HFE, &HFD))
        Try
            Using cmd As New NpgsqlCommand(sql, m_pg, m_tx)
                cmd.Parameters.AddRange(values.ToArray())
                Using reader = cmd.ExecuteReader()
                    If reader.FieldCount = 1 AndAlso reader.GetDataTypeName(0) = "void" Then
                        reader.Read()
                    Else
                        Dim count = w.ResultSet(reader)
                        w.Done(CByte(If(isRpc, &HFF, &HFD)), CUShort(If(isRpc, &H11, &H10)), count)
                    End If
                End Using
            End Using
        Catch ex As PostgresException
            ' Every PostgreSQL error is sent as number 50000 with PostgreSQL's own message text,
            ' whatever number SQL Server would report for the same failure.
            w.ErrorToken(50000, ex.MessageText, procName)
            Return w.Done(doneType, 2, 0).ToArray()
        End Try
        If isRpc Then w.ReturnStatus(0) : w.Done(doneType, 0, 0)
        Return w.ToArray()
    End Function

    Private Function Transaction(p As Byte()) As Byte()
        Dim request = BitConverter.ToUInt16(p, SkipHeaders(p))
        Dim w As New TokenWriter
        Dim descriptor = BitConverter.GetBytes(m_txId)
        Select Case request
            Case 5 ' begin
                m_tx = m_pg.BeginTransaction()
                m_txId += 1
                w.EnvChangeBytes(8, BitConverter.GetBytes(m_txId), New Byte() {})
            Case 7, 8 ' commit, rollback
                If m_tx IsNot Nothing Then
                    If request = 7 Then m_tx.Commit() Else m_tx.Rollback()
                    m_tx = Nothing
                End If
                w.EnvChangeBytes(CByte(If(request = 7, 9, 10)), New Byte() {}, descriptor)
            ' Only begin, commit and rollback are handled; save points and the
            ' distributed-transaction requests that SQL Server supports get an error.
            Case Else
                w.ErrorToken(50000, "Transaction request " & request & " is not supported.", "")
                Return w.Done(&HFD, 2, 0).ToArray()
        End Select
        Return w.Done(&HFD, 0, 0).ToArray()
    End Function

End Class
