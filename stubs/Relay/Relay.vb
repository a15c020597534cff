' Stand-in for the local payment relay (UPayService behind stunnel, with the pinpad and the bank
' behind them); it is not the relay. A TCP server on 127.0.0.1 that takes one length-prefixed frame
' a connection ("NNNN|dcs_form=FORM|key=value|..."), answers it from what it has received while it
' runs ("|Respuesta=key=value&...|dcs_form=FORM|") and closes the connection.
'
' Usage: RelayStandIn [port, 11000]
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Main accepts connections without end and hands each one to Serve on its own background thread,
''' and all those threads share one Relay whose Answer runs under a single lock. Serve reads the
''' decimal prefix up to the first pipe, then reads the rest of the frame as ASCII, writes Answer's
''' reply and lets Using close the client; a connection that ends early gets no reply. Answer splits
''' the frame into case-insensitive key=value fields and chooses its work by dcs_form: SHOWCONF and
''' UPDATECONF need no credentials, the other known forms need a non-empty trn_usr_id and
''' trn_password, and any other form is refused with code 99. Sale stores each approved sale under a
''' new trn_id, and Cancel and Reprint find it again by trn_orig_id. A sale can be cancelled only
''' once.
''' </summary>
Module Program

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 11000)
        Dim relay As New Relay
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Payment relay stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(relay, client))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Serve(relay As Relay, client As TcpClient)
        Try
            Using client
                Dim stream As NetworkStream = client.GetStream()
                ' The length counts the prefix itself: the digits and the pipe.
                Dim prefix As New StringBuilder
                Do
                    Dim b As Integer = stream.ReadByte()
                    If b < 0 Then Return
                    If b = AscW("|"c) Then Exit Do
                    prefix.Append(ChrW(b))
                Loop
                Dim body(Integer.Parse(prefix.ToString()) - prefix.Length - 2) As Byte
                Dim read As Integer = 0
                While read < body.Length
                    Dim n As Integer = stream.Read(body, read, body.Length - read)
                    If n = 0 Then Return
                    read += n
                End While
                Dim frame As String = Encoding.ASCII.GetString(body)
                Dim reply As String = relay.Answer(frame)
                Console.WriteLine("RX " & frame & Environment.NewLine & "TX " & reply)
                Dim bytes As Byte() = Encoding.ASCII.GetBytes(reply)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Catch ex As Exception
            Console.WriteLine("Connection failed: " & ex.Message)
        End Try
    End Sub

End Module

''' <summary>
''' The relay's state while it runs: its settings, the sales it approved and the next trn_id.
''' </summary>
Public Class Relay

    ' Contactless reads are accepted up to this total; above it the card is read by chip.
    Private Const ContactlessLimit As Decimal = 250D

    ' UPDATECONF's keys and the names SHOWCONF answers them under.
    Private Shared ReadOnly SettingNames As String(,) = {
        {"HOST", "ip"}, {"PORT", "puerto"}, {"TIMEOUT", "timeout"}, {"llave", "llave"},
        {"mer_id", "negocio1"}, {"ter_id", "terminal1"}, {"merUSD_id", "negocio2"}, {"terUSD_id", "terminal2"},
        {"puertoCom", "puertocom"}, {"socketIp", "socketip"}, {"socketPort", "socketport"},
        {"http_address", "http_address"}, {"http_port", "http_port"}, {"cashback", "cashback"}}

    Private ReadOnly _lock As New Object
    Private ReadOnly _settings As New Dictionary(Of String, String)
    Private ReadOnly _sales As New Dictionary(Of Long, List(Of KeyValuePair(Of String, String)))
    Private ReadOnly _cancelled As New HashSet(Of Long)
    Private ReadOnly _random As New Random
    Private _nextTrnId As Long = 1

    Public Function Answer(frame As String) As String
        Dim fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair As String In frame.Split("|"c)
            Dim kv As String() = pair.Split(New Char() {"="c}, 2)
            If kv.Length = 2 Then fields(kv(0)) = kv(1)
        Next
        Dim form As String = Field(fields, "dcs_form")
        SyncLock _lock
            Select Case form
                Case "SHOWCONF"
                    Return Reply(form, Settings())
                Case "UPDATECONF"
                    For i As Integer = 0 To SettingNames.GetLength(0) - 1
                        If fields.ContainsKey(SettingNames(i, 0)) Then _settings(SettingNames(i, 0)) = fields(SettingNames(i, 0))
                    Next
                    Return Reply(form, Settings())
                Case "T060S000", "T120S000", "PRINT", "INIKEY"
                    If Field(fields, "trn_usr_id") = "" OrElse Field(fields, "trn_password") = "" Then
                        Return Refused(form, 2, "Usuario o contrasena no validos")
                    End If
                Case Else
                    Return Refused(form, 99, "Operacion no soportada: " & form)
            End Select
            Select Case form
                Case "T060S000" : Return Sale(form, fields)
                Case "T120S000" : Return Cancel(form, fields)
                Case "PRINT" : Return Reprint(form, fields)
                Case Else : Return Reply(form, Pairs("trn_internal_respcode", "-1", "trn_msg_host", "Llaves cargadas en el pinpad"))
            End Select
        End SyncLock
    End Function

    Private Function Sale(form As String, fields As Dictionary(Of String, String)) As String
        Dim amount, tip As Decimal
        If Not Decimal.TryParse(Field(fields, "trn_amount"), NumberStyles.Number, CultureInfo.InvariantCulture, amount) OrElse amount <= 0 Then
            Return Refused(form, 1, "Declinada: importe no valido")
        End If
        Decimal.TryParse(Field(fields, "trn_tip_amount"), NumberStyles.Number, CultureInfo.InvariantCulture, tip)
        Dim trnId As Long = NextTrnId()
        Dim now As DateTime = DateTime.Now
        Dim contactless As Boolean = amount + tip <= ContactlessLimit
        Dim approved As List(Of KeyValuePair(Of String, String)) = Pairs(
            "trn_internal_respcode", "-1",
            "trn_msg_host", "Aprobada, seguimiento " & trnId,
            "trn_id", trnId.ToString(),
            "trn_auth_code", _random.Next(0, 1000000).ToString("000000"),
            "trn_amount", amount.ToString(CultureInfo.InvariantCulture),
            "trn_tip_amount", tip.ToString(CultureInfo.InvariantCulture),
            "trn_cur_id1", Field(fields, "trn_cur_id1"),
            "trn_aco_id", "411111******" & _random.Next(0, 10000).ToString("0000"),
            "trn_external_mer_id", Setting("mer_id"),
            "trn_external_ter_id", Setting("ter_id"),
            "trn_host_date", now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture),
            "trn_host_hour", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture),
            "trn_input_mode", If(contactless, "5", "7"))
        If contactless Then approved.AddRange(Pairs("trn_fii", "411111")) Else approved.AddRange(Pairs("trn_fe", "1"))
        _sales(trnId) = approved
        Return Reply(form, approved)
    End Function

    Private Function Cancel(form As String, fields As Dictionary(Of String, String)) As String
        Dim original As Long
        Dim sale As List(Of KeyValuePair(Of String, String)) = OriginalSale(fields, original)
        If sale Is Nothing Then Return Refused(form, 1, "Transaccion no encontrada: " & Field(fields, "trn_orig_id"))
        If Not _cancelled.Add(original) Then
            Return Refused(form, 1, "Transaccion ya cancelada: " & original)
        End If
        Dim trnId As Long = NextTrnId()
        Dim cancellation As List(Of KeyValuePair(Of String, String)) = Pairs(
            "trn_internal_respcode", "-1",
            "trn_msg_host", "Cancelacion aprobada, seguimiento " & original,
            "trn_id", trnId.ToString(),
            "trn_auth_code", _random.Next(0, 1000000).ToString("000000"))
        cancellation.AddRange(sale.Where(Function(kv) Not cancellation.Any(Function(c) c.Key = kv.Key)).ToList())
        Return Reply(form, cancellation)
    End Function

    Private Function Reprint(form As String, fields As Dictionary(Of String, String)) As String
        Dim original As Long
        Dim sale As List(Of KeyValuePair(Of String, String)) = OriginalSale(fields, original)
        If sale Is Nothing Then Return Refused(form, 1, "Transaccion no encontrada: " & Field(fields, "trn_orig_id"))
        Return Reply(form, sale)
    End Function

    ''' <summary>
    ''' The approved sale that trn_orig_id names, or Nothing.
    ''' </summary>
    Private Function OriginalSale(fields As Dictionary(Of String, String), ByRef original As Long) As List(Of KeyValuePair(Of String, String))
        Dim sale As List(Of KeyValuePair(Of String, String)) = Nothing
        If Long.TryParse(Field(fields, "trn_orig_id"), original) Then _sales.TryGetValue(original, sale)
        Return sale
    End Function

    Private Function NextTrnId() As Long
        _nextTrnId += 1
        Return _nextTrnId - 1
    End Function

    Private Function Setting(name As String) As String
        Return If(_settings.ContainsKey(name), _settings(name), "")
    End Function

    Private Function Settings() As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To SettingNames.GetLength(0) - 1
            list.Add(New KeyValuePair(Of String, String)(SettingNames(i, 1), Setting(SettingNames(i, 0))))
        Next
        Return list
    End Function

    Private Shared Function Field(fields As Dictionary(Of String, String), name As String) As String
        Return If(fields.ContainsKey(name), fields(name).Trim(), "")
    End Function

    Private Shared Function Pairs(ParamArray keysAndValues As String()) As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To keysAndValues.Length - 1 Step 2
            list.Add(New KeyValuePair(Of String, String)(keysAndValues(i), keysAndValues(i + 1)))
        Next
        Return list
    End Function

    Private Shared Function Refused(form As String, code As Integer, message As String) As String
        Return Reply(form, Pairs("trn_internal_respcode", code.ToString(), "trn_msg_host", message))
    End Function

    Private Shared Function Reply(form As String, values As List(Of KeyValuePair(Of String, String))) As String
        Return "|Respuesta=" & String.Join("&", values.Select(Function(kv) kv.Key & "=" & kv.Value)) & "|dcs_form=" & form & "|"
    End Function

End Class
