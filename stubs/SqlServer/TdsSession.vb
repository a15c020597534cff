' Part of the SQL Server stand-in (see Program.vb): one client connection speaking TDS 7.2, with
' the messages SqlClient sends: PRELOGIN, LOGIN7, SQL batch, RPC sp_executesql, transaction
' manager requests and attention.
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Public Class TdsSession

    ''' <summary>
    ''' Packets are always this size, whatever LOGIN7 asks for; SQL Server uses the client's
    ''' requested size within its limits.
    ''' </summary>
    Private Const PacketSize As Integer = 4096
    Private Shared ReadOnly Ucs2 As Encoding = Encoding.Unicode
    ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, sort id 52, code page 1252.
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly TransactionId As Byte() = {1, 0, 0, 0, 0, 0, 0, 0}

    Private ReadOnly _client As TcpClient
    Private _stream As NetworkStream
    Private _cnn As NpgsqlConnection
    Private _runner As TSqlRunner

    Public Sub New(client As TcpClient)
        _client = client
    End Sub

    Public Sub Run()
        Try
            _stream = _client.GetStream()
            Do
                Dim type As Integer
                Dim reset As Boolean
                Dim message As Byte() = ReadMessage(type, reset)
                If message Is Nothing Then Exit Do
                ' A reset only rolls back an open transaction here; SQL Server also resets the
                ' rest of the session, such as SET options and temporary tables.
                If reset AndAlso _runner IsNot Nothing AndAlso _runner.InTransaction Then _runner.EndTransaction(False)
                Select Case type
                    Case &H12 : Send(PreloginReply())
                    Case &H10 : Send(Login(message))
                    Case &H1 : Send(Batch(message))
                    Case &H3 : Send(Rpc(message))
                    Case &HE : Send(TransactionRequest(message))
                    ' Attention gets DONE_ATTN but cancels nothing, as the previous request has
                    ' already finished; SQL Server stops the running request.
                    Case &H6 : Send(Done(&HFD, &H20, 0))
                    Case Else : Exit Do
                End Select
            Loop
        Catch ex As Exception
            Console.WriteLine("Session closed: " & ex.Message)
        Finally
            If _cnn IsNot Nothing Then _cnn.Dispose()
            _client.Close()
        End Try
    End Sub

#Region "Packets"

    Private Function ReadMessage(ByRef type As Integer, ByRef reset As Boolean) As Byte()
        Dim body As New MemoryStream
        Do
            Dim header As Byte() = ReadExactly(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            If (header(1) And &H8) <> 0 Then reset = True
            Dim length As Integer = header(2) * 256 + header(3)
            Dim data As Byte() = ReadExactly(length - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And &H1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExactly(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset As Integer = 0
        While offset < count
            Dim n As Integer = _stream.Read(buffer, offset, count - offset)
            If n = 0 Then Return Nothing
            offset += n
        End While
        Return buffer
    End Function

    ''' <summary>
    ''' Sends a reply (packet type 4) split into packets of the negotiated size.
    ''' </summary>
    Private Sub Send(payload As Byte())
        Dim packets As New MemoryStream
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim last As Boolean = offset + size >= payload.Length
            Dim length As Integer = size + 8
            Dim header As Byte() = {4, CByte(If(last, 1, 0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, packetId, 0}
            packets.Write(header, 0, 8)
            packets.Write(payload, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
        _stream.Write(packets.ToArray(), 0, CInt(packets.Length))
    End Sub

#End Region

#Region "Messages"

    Private Function PreloginReply() As Byte()
        ' Options: VERSION (9.0), ENCRYPTION (2, not supported, so no TLS), INSTOPT, MARS.
        Dim data As Byte()() = {New Byte() {9, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim w As New TdsWriter
        Dim offset As Integer = tokens.Length * 5 + 1
        For i As Integer = 0 To tokens.Length - 1
            w.Byte1(tokens(i)) : w.UInt16BE(offset) : w.UInt16BE(data(i).Length)
            offset += data(i).Length
        Next
        w.Byte1(&HFF)
        For Each d As Byte() In data
            w.Bytes(d)
        Next
        Return w.ToArray()
    End Function

    Private Function Login(message As Byte()) As Byte()
        Dim r As New TdsReader(message)
        Dim dbOffset As Integer = r.UInt16At(68)
        Dim dbLength As Integer = r.UInt16At(70)
        ' With no database named this uses master, where SQL Server uses the login's default
        ' database; the user name and password are never read, where SQL Server refuses a wrong
        ' login with error 18456.
        Dim database As String = If(dbLength > 0, Ucs2.GetString(message, dbOffset, dbLength * 2), "master")

        Dim w As New TdsWriter
        Try
            ' A missing database is created here, where SQL Server fails the login with error
            ' 4060.
            Program.EnsureDatabase(database)
            _cnn = Program.OpenDatabase(database)
            _runner = New TSqlRunner(_cnn)
        Catch ex As Exception
            WriteError(w, 4060, "Cannot open database """ & database & """ requested by the login. " & ex.Message)
            w.Bytes(Done(&HFD, &H2, 0))
            Return w.ToArray()
        End Try

        ' LOGINACK: SQL interface, TDS 7.2, program name, server version 9.0.
        Dim progName As String = "Microsoft SQL Server"
        ' TDS 7.2 and version 9.0 are sent whatever version the client offered, where SQL Server
        ' settles on one both sides support.
        w.Byte1(&HAD) : w.UInt16(1 + 4 + 1 + progName.Length * 2 + 4)
        w.Byte1(1) : w.Bytes(New Byte() {&H72, &H9, &H0, &H2})
        w.BVarChar(progName)
        w.Bytes(New Byte() {9, 0, 0, 0})
        ' ENVCHANGE: database, collation, packet size.
        w.Byte1(&HE3) : w.UInt16(1 + 1 + database.Length * 2 + 1 + "master".Length * 2)
        w.Byte1(1) : w.BVarChar(database) : w.BVarChar("master")
        ' The collation is fixed, where SQL Server sends the database's own.
        w.Byte1(&HE3) : w.UInt16(1 + 1 + Collation.Length + 1)
        w.Byte1(7) : w.Byte1(CByte(Collation.Length)) : w.Bytes(Collation) : w.Byte1(0)
        Dim size As String = PacketSize.ToString()
        w.Byte1(&HE3) : w.UInt16(1 + 2 * (1 + size.Length * 2))
        w.Byte1(4) : w.BVarChar(size) : w.BVarChar(size)
        w.Bytes(Done(&HFD, 0, 0))
        Return w.ToArray()
    End Function

    Private Function Batch(message As Byte()) As Byte()
        Dim r As New TdsReader(message)
        r.SkipAllHeaders()
        Dim sql As String = Ucs2.GetString(message, r.Position, message.Length - r.Position)
        Return Execute(sql, New List(Of NpgsqlParameter), False)
    End Function

    ''' <summary>
    ''' sp_executesql: the statement, the parameter declarations, then the parameter values.
    ''' </summary>
    Private Function Rpc(message As Byte()) As Byte()
        Dim r As New TdsReader(message)
        r.SkipAllHeaders()
        Dim nameLength As Integer = r.UInt16()
        ' The procedure name or id is skipped, so every RPC runs as sp_executesql: the first
        ' parameter is the statement and the second is dropped; SQL Server runs the procedure
        ' named.
        If nameLength = &HFFFF Then r.UInt16() Else r.Skip(nameLength * 2)
        r.UInt16() ' option flags
        Dim values As New List(Of NpgsqlParameter)
        Dim missing As New List(Of String)
        While r.Position < message.Length
            Dim name As String = r.BVarChar()
            Dim status As Integer = r.Byte1()
            Dim p As NpgsqlParameter = ReadParameter(r)
            p.ParameterName = name
            ' A parameter whose value was left unset comes flagged as "default".
            If (status And &H2) <> 0 Then missing.Add(name)
            values.Add(p)
        End While
        Dim sql As String = CStr(values(0).Value)
        values.RemoveRange(0, Math.Min(2, values.Count))
        If missing.Count > 0 Then
            Dim w As New TdsWriter
            WriteError(w, 8178, "The parameterized query expects the parameter '" & missing(0) & "', which was not supplied.")
            w.Bytes(Done(&HFE, &H2, 0))
            Return w.ToArray()
        End If
        Return Execute(sql, values, True)
    End Function

    Private Function TransactionRequest(message As Byte()) As Byte()
        Dim r As New TdsReader(message)
        r.SkipAllHeaders()
        Dim request As Integer = r.UInt16()
        Dim w As New TdsWriter
        Try
            w.Byte1(&HE3) : w.UInt16(1 + 1 + TransactionId.Length + 1)
            Select Case request
                ' The isolation level and name after the request are not read, and every
                ' transaction gets the same descriptor, where SQL Server applies the level asked
                ' for and gives each transaction its own.
                Case 5 ' begin
                    _runner.BeginTransaction()
                    w.Byte1(8) : w.Byte1(CByte(TransactionId.Length)) : w.Bytes(TransactionId) : w.Byte1(0)
                Case 7, 8 ' commit, rollback
                    _runner.EndTransaction(request = 7)
                    w.Byte1(CByte(If(request = 7, 9, 10))) : w.Byte1(0) : w.Byte1(CByte(TransactionId.Length)) : w.Bytes(TransactionId)
                ' Any other request, such as a savepoint, gets error 3902 here, where SQL Server
                ' carries it out.
                Case Else
                    Throw New NotSupportedException("Transaction manager request " & request)
            End Select
            w.Bytes(Done(&HFD, 0, 0))
        Catch ex As Exception
            w = New TdsWriter
            WriteError(w, 3902, ex.Message)
            w.Bytes(Done(&HFD, &H2, 0))
        End Try
        Return w.ToArray()
    End Function

    ''' <summary>
    ''' One result or row count per statement; a failing statement ends the batch with an ERROR
    ''' token, which SqlClient raises as SqlException.
    ''' </summary>
    Private Function Execute(sql As String, params As List(Of NpgsqlParameter), isRpc As Boolean) As Byte()
        Dim results As New List(Of StatementResult)
        Dim failure As Exception = Nothing
        Try
            ' The first failing statement ends the batch; SQL Server goes on after most statement
            ' errors unless XACT_ABORT is on.
            _runner.Run(sql, params, results)
        Catch ex As Exception
            failure = ex
            Console.WriteLine("Statement failed: " & ex.Message & " | " & sql)
        End Try
        Dim w As New TdsWriter
        Dim statementDone As Byte = CByte(If(isRpc, &HFF, &HFD))
        For i As Integer = 0 To results.Count - 1
            If results(i).IsQuery Then WriteResultSet(w, results(i))
            Dim more As Boolean = isRpc OrElse failure IsNot Nothing OrElse i < results.Count - 1
            w.Bytes(Done(statementDone, &H10 Or If(more, &H1, 0), results(i).Count))
        Next
        If failure IsNot Nothing Then
            Dim pgError = TryCast(failure, PostgresException)
            WriteError(w, 50000, If(pgError IsNot Nothing, pgError.MessageText, failure.Message))
            w.Bytes(Done(If(isRpc, CByte(&HFE), CByte(&HFD)), &H2, 0))
        ElseIf isRpc Then
            w.Byte1(&H79) : w.Int32(0)
            w.Bytes(Done(&HFE, 0, 0))
        ElseIf results.Count = 0 Then
            w.Bytes(Done(&HFD, 0, 0))
        End If
        Return w.ToArray()
    End Function

#End Region

#Region "Tokens"

    Private Shared Function Done(token As Byte, status As Integer, count As Long) As Byte()
        Dim w As New TdsWriter
        w.Byte1(token) : w.UInt16(status) : w.UInt16(0) : w.Int64(count)
        Return w.ToArray()
    End Function

    Private Shared Sub WriteError(w As TdsWriter, number As Integer, text As String)
        Dim server As String = "JalveTec"
        w.Byte1(&HAA)
        w.UInt16(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        w.Int32(number) : w.Byte1(1) : w.Byte1(16)
        w.UInt16(text.Length) : w.Bytes(Ucs2.GetBytes(text))
        w.BVarChar(server) : w.BVarChar("")
        w.Int32(1)
    End Sub

    ''' <summary>
    ''' COLMETADATA and ROW tokens. Integers go as INTN, numerics as DECIMALN(38, scale), dates as
    ''' DATETIMN and everything else as NVARCHAR(MAX).
    ''' </summary>
    Private Shared Sub WriteResultSet(w As TdsWriter, result As StatementResult)
        w.Byte1(&H81) : w.UInt16(result.Columns.Count)
        For Each c As ResultColumn In result.Columns
            ' Every column is marked nullable with user type 0, where SQL Server reports its real
            ' nullability.
            w.Int32(0) : w.UInt16(1)
            Select Case True
                Case c.Type Is GetType(Short) : w.Byte1(&H26) : w.Byte1(2)
                Case c.Type Is GetType(Integer) : w.Byte1(&H26) : w.Byte1(4)
                Case c.Type Is GetType(Long) : w.Byte1(&H26) : w.Byte1(8)
                Case c.Type Is GetType(Decimal) : w.Byte1(&H6A) : w.Byte1(17) : w.Byte1(38) : w.Byte1(CByte(c.Scale))
                Case c.Type Is GetType(DateTime) : w.Byte1(&H6F) : w.Byte1(8)
                Case c.Type Is GetType(Boolean) : w.Byte1(&H68) : w.Byte1(1)
                Case Else : w.Byte1(&HE7) : w.UInt16(&HFFFF) : w.Bytes(Collation)
            End Select
            w.BVarChar(c.Name)
        Next
        For Each row As Object() In result.Rows
            w.Byte1(&HD1)
            For i As Integer = 0 To row.Length - 1
                WriteValue(w, result.Columns(i), row(i))
            Next
        Next
    End Sub

    Private Shared Sub WriteValue(w As TdsWriter, c As ResultColumn, value As Object)
        Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
        Select Case True
            Case c.Type Is GetType(Short), c.Type Is GetType(Integer), c.Type Is GetType(Long)
                If isNull Then w.Byte1(0) : Return
                Dim size As Integer = If(c.Type Is GetType(Short), 2, If(c.Type Is GetType(Integer), 4, 8))
                w.Byte1(CByte(size)) : w.Bytes(BitConverter.GetBytes(CLng(value)).Take(size).ToArray())
            Case c.Type Is GetType(Decimal)
                If isNull Then w.Byte1(0) : Return
                Dim d As Decimal = CDec(value)
                Dim magnitude As BigInteger = BigInteger.Abs(New BigInteger(Math.Round(d, c.Scale) * CDec(Math.Pow(10, c.Scale))))
                Dim bytes(15) As Byte
                Dim raw As Byte() = magnitude.ToByteArray()
                Array.Copy(raw, bytes, Math.Min(raw.Length, 16))
                w.Byte1(17) : w.Byte1(CByte(If(d < 0, 0, 1))) : w.Bytes(bytes)
            Case c.Type Is GetType(DateTime)
                If isNull Then w.Byte1(0) : Return
                Dim dt As DateTime = CDate(value)
                w.Byte1(8)
                w.Int32((dt.Date - New DateTime(1900, 1, 1)).Days)
                w.Int32(CInt(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3)))
            Case c.Type Is GetType(Boolean)
                If isNull Then w.Byte1(0) : Return
                w.Byte1(1) : w.Byte1(CByte(If(CBool(value), 1, 0)))
            Case Else
                If isNull Then w.Int64(-1) : Return
                Dim bytes As Byte() = Ucs2.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                w.Int64(bytes.Length)
                If bytes.Length > 0 Then w.Int32(bytes.Length) : w.Bytes(bytes)
                w.Int32(0)
        End Select
    End Sub

    ''' <summary>
    ''' An RPC parameter's TYPE_INFO and value, for the types SqlClient sends for VarChar, Text,
    ''' NVarChar, Int, SmallInt, BigInt, Bit, Decimal and DateTime.
    ''' </summary>
    Private Shared Function ReadParameter(r As TdsReader) As NpgsqlParameter
        Dim p As New NpgsqlParameter
        Dim type As Integer = r.Byte1()
        Select Case type
            Case &H26, &H68 ' INTN, BITN
                r.Byte1()
                Dim length As Integer = r.Byte1()
                p.NpgsqlDbType = If(type = &H68, NpgsqlDbType.Boolean, If(length = 8, NpgsqlDbType.Bigint, If(length = 2, NpgsqlDbType.Smallint, NpgsqlDbType.Integer)))
                Dim raw As Byte() = r.Take(length)
                Dim padded(7) As Byte
                Array.Copy(raw, padded, length)
                If length > 0 AndAlso (raw(length - 1) And &H80) <> 0 AndAlso type = &H26 Then
                    For i As Integer = length To 7 : padded(i) = &HFF : Next
                End If
                Dim n As Long = BitConverter.ToInt64(padded, 0)
                p.Value = If(length = 0, DBNull.Value, If(type = &H68, CObj(n <> 0), If(length = 8, CObj(n), If(length = 2, CObj(CShort(n)), CObj(CInt(n))))))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.Byte1() : r.Byte1()
                Dim scale As Integer = r.Byte1()
                Dim length As Integer = r.Byte1()
                p.NpgsqlDbType = NpgsqlDbType.Numeric
                If length = 0 Then
                    p.Value = DBNull.Value
                Else
                    Dim positive As Boolean = r.Byte1() = 1
                    Dim magnitude As New BigInteger(r.Take(length - 1).Concat(New Byte() {0}).ToArray())
                    Dim d As Decimal = CDec(magnitude) / CDec(Math.Pow(10, scale))
                    p.Value = If(positive, d, -d)
                End If
            Case &H6F ' DATETIMN
                r.Byte1()
                Dim length As Integer = r.Byte1()
                p.NpgsqlDbType = NpgsqlDbType.Timestamp
                If length = 0 Then
                    p.Value = DBNull.Value
                Else
                    Dim days As Integer = r.Int32()
                    Dim ticks As Integer = r.Int32()
                    p.Value = New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3))
                End If
            Case &HE7, &HA7, &HEF, &HAF ' NVARCHAR, VARCHAR, NCHAR, CHAR
                Dim maxLength As Integer = r.UInt16()
                r.Take(5)
                Dim encoding As Encoding = If(type = &HE7 OrElse type = &HEF, Ucs2, Encoding.GetEncoding(1252))
                p.NpgsqlDbType = NpgsqlDbType.Text
                Dim bytes As Byte() = If(maxLength = &HFFFF, r.Plp(), r.UShortBytes())
                p.Value = If(bytes Is Nothing, DBNull.Value, CObj(encoding.GetString(bytes)))
            Case &H23, &H63 ' TEXT, NTEXT
                r.Int32()
                r.Take(5)
                p.NpgsqlDbType = NpgsqlDbType.Text
                Dim length As Integer = r.Int32()
                p.Value = If(length = -1, DBNull.Value, CObj(If(type = &H63, Ucs2, Encoding.GetEncoding(1252)).GetString(r.Take(length))))
            ' Any other type, such as float, uniqueidentifier or varbinary, throws out of Run and
            ' closes the connection, where SQL Server accepts it.
            Case Else
                Throw New NotSupportedException("TDS type 0x" & type.ToString("X2"))
        End Select
        Return p
    End Function

#End Region

End Class

''' <summary>
''' Little-endian reader over one TDS message.
''' </summary>
Public Class TdsReader
    Private ReadOnly _data As Byte()
    Public Position As Integer

    Public Sub New(data As Byte())
        _data = data
    End Sub

    Public Function Byte1() As Integer
        Position += 1
        Return _data(Position - 1)
    End Function

    Public Function UInt16() As Integer
        Position += 2
        Return BitConverter.ToUInt16(_data, Position - 2)
    End Function

    Public Function UInt16At(offset As Integer) As Integer
        Return BitConverter.ToUInt16(_data, offset)
    End Function

    Public Function Int32() As Integer
        Position += 4
        Return BitConverter.ToInt32(_data, Position - 4)
    End Function

    Public Function Take(count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        Array.Copy(_data, Position, bytes, 0, count)
        Position += count
        Return bytes
    End Function

    Public Sub Skip(count As Integer)
        Position += count
    End Sub

    Public Sub SkipAllHeaders()
        Dim total As Integer = BitConverter.ToInt32(_data, Position)
        Position += total
    End Sub

    Public Function BVarChar() As String
        Dim length As Integer = Byte1()
        Return Encoding.Unicode.GetString(Take(length * 2))
    End Function

    ''' <summary>
    ''' A value with a two-byte length, Nothing for NULL (0xFFFF).
    ''' </summary>
    Public Function UShortBytes() As Byte()
        Dim length As Integer = UInt16()
        Return If(length = &HFFFF, Nothing, Take(length))
    End Function

    ''' <summary>
    ''' A partially length-prefixed value: total length (all ones for NULL), then chunks that end
    ''' with a zero-length one.
    ''' </summary>
    Public Function Plp() As Byte()
        Dim total As Long = BitConverter.ToInt64(_data, Position)
        Position += 8
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk As Integer = Int32()
            If chunk = 0 Then Exit Do
            ms.Write(Take(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function
End Class

Public Class TdsWriter
    Private ReadOnly _ms As New MemoryStream

    Public Sub Byte1(value As Integer)
        _ms.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub UInt16(value As Integer)
        Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Public Sub UInt16BE(value As Integer)
        Byte1(value >> 8) : Byte1(value)
    End Sub

    Public Sub Int32(value As Integer)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub Int64(value As Long)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub Bytes(value As Byte())
        _ms.Write(value, 0, value.Length)
    End Sub

    Public Sub BVarChar(value As String)
        Byte1(value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function
End Class
