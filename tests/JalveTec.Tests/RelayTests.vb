''' <summary>
''' The payment jobs through the relay stand-in, called as the forms call them.
''' </summary>
Public Class RelayTests

    Public Sub New()
        ' RevisarBDPdv runs first so the "00" seed row exists before Configure reads it.
        TestEnvironment.Prepare()
        RevisarBDPdv()
    End Sub

    ''' <summary>
    ''' Saves the "00" settings, which point at the relay stand-in, for a terminal with its own
    ''' password and Debug flag.
    ''' </summary>
    Private Shared Sub Configure(pos As String, password As String, debug As Integer)
        Dim config As JalveTec = BradaDexLeerConfiguracionBDPdv("00")
        config.Contraseña = password
        config.Debug = debug
        Assert.True(BradaDexGrabarConfiguracionBDPdv(pos, config))
    End Sub

    ''' <summary>
    ''' Counts the operation records for one tracking number and document. Both values are pasted
    ''' into the filter text.
    ''' </summary>
    Private Shared Function Records(trackingNumber As Long, document As String) As Integer
        Return BradaDexLeerEvoCdxBDPdv().Select("NoSeguimiento = " & trackingNumber & " AND Doc = '" & document & "'").Length
    End Function

    <Fact>
    Public Sub ASaleIsApprovedAndRecordedWithTheLegendOfItsEntryMode()
        Configure("51", "clave", 0)
        ' A random CtaPtr lets the single-row lookup below find this sale.
        Dim ctaPtr As Integer = New Random().Next(100000, 999999)

        Dim contactless As TelmeDorRespuestaTransaccion = BradaDexVenta(100D, 10D, "51", "1071", "12", ctaPtr)

        Assert.Equal(-1, contactless.trn_internal_respcode)
        Assert.Contains(contactless.trn_id.ToString(), contactless.trn_msg_host)
        Assert.Equal(110D, contactless.trn_amount + contactless.trn_tip_amount)
        Assert.Equal(5, contactless.trn_input_mode)
        Assert.Equal("             AUTORIZADO SIN FIRMA             ", contactless.firma)
        Assert.Equal("FII: " & contactless.trn_fii, contactless.fii)
        Assert.Equal("@ctls", contactless.ctlsString)
        Dim row As DataRow = BradaDexLeerEvoCdxBDPdv().Select("CtaPtr = " & ctaPtr).Single()
        Assert.Equal(contactless.trn_id, CLng(row("NoSeguimiento")))
        Assert.Equal("T060S000", row("Doc"))

        Dim chip As TelmeDorRespuestaTransaccion = BradaDexVenta(300D, 0D, "51", "1071", "12", ctaPtr)

        Assert.Equal(-1, chip.trn_internal_respcode)
        Assert.Equal(7, chip.trn_input_mode)
        Assert.Equal("    AUTORIZADO CON FIRMA ELECTRONICA    ", chip.firma)
        Assert.Equal("", chip.fii)
        Assert.Equal("", chip.ctlsString)
    End Sub

    <Fact>
    Public Sub ASaleWithAnEmptyPasswordIsRefused()
        Configure("52", "", 0)

        Dim refused As TelmeDorRespuestaTransaccion = BradaDexVenta(100D, 0D, "52", "1071", "12", 1)

        Assert.NotEqual(-1, refused.trn_internal_respcode)
        Assert.NotEqual(404, refused.trn_internal_respcode)
        Assert.NotEqual("", refused.trn_msg_host)
        Assert.Equal("", refused.firma)
    End Sub

    <Fact>
    Public Sub ASaleIsReprintedAndCancelledOnce_AnUnknownTrackingNumberIsRefused()
        Configure("53", "clave", 0)
        Dim sale As TelmeDorRespuestaTransaccion = BradaDexVenta(50D, 0D, "53", "1071", "12", 1)

        ' The reprint returns the sale's authorisation code and the signature-line legend.
        Dim reprint As TelmeDorRespuestaTransaccion = BradaDexReimpresion(sale.trn_id, "53", "1071")
        Assert.Equal(-1, reprint.trn_internal_respcode)
        Assert.Equal(sale.trn_auth_code, reprint.trn_auth_code)
        Assert.Equal("FIRMA:______________________________", reprint.firma)

        Dim cancellation As TelmeDorRespuestaTransaccion = BradaDexCancelacion(sale.trn_id, "53", "1071")
        Assert.Equal(-1, cancellation.trn_internal_respcode)
        Assert.Equal("FIRMA:______________________________", cancellation.firma)
        ' A second cancellation of the same sale is refused.
        Assert.NotEqual(-1, CType(BradaDexCancelacion(sale.trn_id, "53", "1071"), TelmeDorRespuestaTransaccion).trn_internal_respcode)

        Assert.NotEqual(-1, CType(BradaDexCancelacion(sale.trn_id + 1000000, "53", "1071"), TelmeDorRespuestaTransaccion).trn_internal_respcode)
        Assert.NotEqual(-1, CType(BradaDexReimpresion(sale.trn_id + 1000000, "53", "1071"), TelmeDorRespuestaTransaccion).trn_internal_respcode)

        ' The reprint left one PRINT record. Two T120S000 records match because two cancellations
        ' of this sale were sent.
        Assert.Equal(1, Records(sale.trn_id, "PRINT"))
        Assert.Equal(2, Records(sale.trn_id, "T120S000"))
    End Sub

    <Fact>
    Public Sub TheRelaySettingsSentWithUpdateConfAreReadBackWithShowConf()
        ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv("00")
        Dim sent As New JalveTec With {.IP = "10.9.9.9", .Puerto = "30001", .Timeout = "60000", .Llave = "LLAVE",
            .NegocioPesos = "M1", .TerminalPesos = "T1", .NegocioDolares = "M2", .TerminalDolares = "T2",
            .TerminalCOM = "3", .SocketIP = "127.0.0.1", .SocketPort = "11000", .HTTP_Address = "10.9.9.8",
            .HTTP_Port = "8081", .Cashback = "1", .IP_2 = "127.0.0.1", .Puerto_2 = "11000"}

        Assert.Equal("10.9.9.9", BradaDexGrabarConfiguracionStunnel(sent).IP)
        Dim read As JalveTec = BradaDexLeerConfiguracionStunnel()

        Assert.Equal("dcs_form=SHOWCONF", read.Trama)
        For Each name As String In {"IP", "Puerto", "Timeout", "Llave", "NegocioPesos", "TerminalPesos", "NegocioDolares",
                                    "TerminalDolares", "TerminalCOM", "SocketIP", "SocketPort", "HTTP_Address", "HTTP_Port", "Cashback"}
            ' The fields are compared by name through reflection. A renamed property makes
            ' GetProperty return Nothing, and the GetValue call then throws.
            Dim p As Reflection.PropertyInfo = GetType(JalveTec).GetProperty(name)
            Assert.Equal(p.GetValue(sent), p.GetValue(read))
        Next
    End Sub

    <Fact>
    Public Sub ThePinpadKeysAreLoadedAndRecorded()
        ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv("00")

        ' The key load sends the user and password from ConfiguracionBradaDex in the frame and is
        ' recorded as an INIKEY row with code -1.
        Dim result As BradaDexRespuestaPinpad = BradaDexInicializarPinpadStunnel("01", "1071")

        Assert.Contains("trn_internal_respcode=-1", result.response)
        Assert.Equal("dcs_form=INIKEY|trn_usr_id=" & ConfiguracionBradaDex.Usuario & "|trn_password=" & ConfiguracionBradaDex.Contraseña, result.trama)
        Assert.NotEmpty(BradaDexLeerEvoCdxBDPdv().Select("Doc = 'INIKEY' AND trn_internal_respcode = -1"))
    End Sub

    <Fact>
    Public Sub TheDebugFlagOfTheSalesTerminalLogsTheFramesSentAndReceived()
        ' A separate log folder means only this test's lines are read.
        Dim folder As String = Path.Combine(TestEnvironment.Folder, "log-" & Guid.NewGuid().ToString("N"))
        SetLogDirectory(folder)
        Dim logFile As String = Path.Combine(folder, "BradaDex-" & DateTime.Now.ToString("yyyyMMdd") & ".log")
        Configure("54", "clave", 0)
        Configure("55", "clave-55", 1)

        ' Terminal 54 has Debug 0 and logs no DEBUG lines. Terminal 55 has Debug 1 and logs the
        ' sent frame with its password masked, plus the received reply. Its distinct password
        ' "clave-55" proves the masking.
        BradaDexVenta(20D, 0D, "54", "1071", "12", 1)
        Assert.DoesNotContain(File.ReadAllLines(logFile), Function(l) l.Contains("|DEBUG|"))

        BradaDexVenta(20D, 0D, "55", "1071", "12", 1)
        Dim debug As String() = File.ReadAllLines(logFile).Where(Function(l) l.Contains("|DEBUG|")).ToArray()
        Assert.Contains(debug, Function(l) l.Contains("[EVO] TX: 0") AndAlso l.Contains("dcs_form=T060S000") AndAlso l.Contains("trn_password=****"))
        Assert.DoesNotContain(debug, Function(l) l.Contains("clave-55"))
        Assert.Contains(debug, Function(l) l.Contains("[EVO] RX done in") AndAlso l.Contains("trn_internal_respcode=-1"))
    End Sub

End Class
