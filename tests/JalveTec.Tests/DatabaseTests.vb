Imports System.Data.SqlClient

''' <summary>
''' The terminal settings, receipt texts and operation records in BDPdv, through the SQL Server
''' stand-in.
''' </summary>
Public Class DatabaseTests

    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    ''' <summary>
    ''' Reads a table's column names from the connection schema, lower-cases them and sorts them, so
    ''' two calls compare as equal arrays whatever the column order or casing. The table name is
    ''' pasted into the filter text.
    ''' </summary>
    Private Shared Function ColumnsOf(table As String) As String()
        Using cnn As New SqlConnection(modStrCnnBDPdv)
            cnn.Open()
            Return cnn.GetSchema("Columns").Select("TABLE_NAME = '" & table & "'").
                Select(Function(r) r("COLUMN_NAME").ToString().ToLowerInvariant()).OrderBy(Function(c) c).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Builds settings with every text filled in, because one unset text is enough to stop a save.
    ''' Usuario varies by terminal, and Debug, TunnelTimeout and CvmLimit differ from the seed row's
    ''' values so the read-back can tell them apart.
    ''' </summary>
    Private Shared Function Settings(pos As String, ip As String) As JalveTec
        Return New JalveTec With {.IP = ip, .Puerto = "30001", .Timeout = "60000", .Llave = "K",
            .NegocioPesos = "M1", .NegocioDolares = "M2", .TerminalPesos = "T1", .TerminalDolares = "T2",
            .SocketIP = "127.0.0.1", .SocketPort = "11000", .HTTP_Address = "127.0.0.1", .HTTP_Port = "8081",
            .TerminalCOM = "5", .Cashback = "0", .Puerto_Update = "30002", .IP_2 = "127.0.0.1", .Puerto_2 = "11000",
            .Usuario = "u" & pos, .Contraseña = "contraseña", .TunnelTimeout = 5000, .CvmLimit = 300.5D, .Debug = 1}
    End Function

    <Fact>
    Public Sub RevisarBDPdv_CreatesBothTablesWithTheSeedRowAndLaterColumns_OnceOnly()
        Assert.True(RevisarBDPdv())
        Dim cfg As String() = ColumnsOf("PdvEvoCfg")
        Dim cdx As String() = ColumnsOf("PdvEvoCdx")

        ' A second call must leave both tables' columns unchanged, which shows that tables, the
        ' seed row and later columns are added only once.
        Assert.True(RevisarBDPdv())

        Assert.Equal(cfg, ColumnsOf("PdvEvoCfg"))
        Assert.Equal(cdx, ColumnsOf("PdvEvoCdx"))
        Assert.Contains("pdvevocfg_firmanormal", cfg)
        Assert.Contains("pdvevocdx_trn_fii", cdx)
        ' The seed row for terminal "00" must exist exactly once and carry the column defaults,
        ' including FirmaChip with four spaces of padding on each side.
        Dim seed As List(Of JalveTec) = BradaDexLeerConfiguracionesBDPdv().Where(Function(c) c.POS = "00").ToList()
        Assert.Single(seed)
        Assert.Equal("11000", seed(0).Puerto_2)
        Assert.Equal(65000, seed(0).TunnelTimeout)
        Assert.Equal(250D, seed(0).CvmLimit)
        Assert.Equal("@ctls", seed(0).CtlsLabel)
        Assert.Equal("    AUTORIZADO CON FIRMA ELECTRONICA    ", seed(0).FirmaChip)
    End Sub

    <Fact>
    Public Sub ATerminalsSettingsAreInsertedUpdatedAndReadBack()
        Assert.True(BradaDexGrabarConfiguracionBDPdv("41", Settings("41", "10.0.0.1")))
        ' A second save under the same terminal updates the row rather than adding one, so the
        ' second IP wins and a single "41" row remains.
        Assert.True(BradaDexGrabarConfiguracionBDPdv("41", Settings("41", "10.0.0.2")))

        Dim read As JalveTec = BradaDexLeerConfiguracionBDPdv("41")
        Assert.Equal("41", read.POS)
        Assert.Equal("10.0.0.2", read.IP)
        Assert.Equal("contraseña", read.Contraseña)
        Assert.Equal(5000, read.TunnelTimeout)
        Assert.Equal(300.5D, read.CvmLimit)
        Assert.Equal(1D, read.Debug)
        Assert.Equal("@ctls", read.CtlsLabel)
        Assert.Single(BradaDexLeerConfiguracionesBDPdv().Where(Function(c) c.POS = "41"))
    End Sub

    <Fact>
    Public Sub AnUnknownTerminalReadsAsAnEmptyPos_AndAnUnreachableDatabaseAs9999()
        ' An unknown terminal is returned as an object whose POS is unset, not as Nothing.
        Assert.Null(BradaDexLeerConfiguracionBDPdv("77").POS)

        ' Port 1 with a two-second timeout makes the connection fail; each reader then returns one
        ' settings object with POS "9999".
        modStrCnnBDPdv = "Server=127.0.0.1,1;uid=sa;pwd=x;database=BDPdv;Connection Timeout=2"
        Assert.Equal("9999", BradaDexLeerConfiguracionBDPdv("00").POS)
        Assert.Equal("9999", BradaDexLeerConfiguracionesBDPdv().Single().POS)
    End Sub

    <Fact>
    Public Sub SettingsWithAnUnsetTextAreNotSaved()
        Dim incomplete As JalveTec = Settings("42", "10.0.0.1")
        ' Clearing a single text makes the save return False and write no row.
        incomplete.Llave = Nothing

        Assert.False(BradaDexGrabarConfiguracionBDPdv("42", incomplete))
        Assert.Null(BradaDexLeerConfiguracionBDPdv("42").POS)
    End Sub

    <Fact>
    Public Sub GrabarAll_SavesTheDefaultsAndEveryPdvPosTerminal_OneResultEach()
        RevisarBDPdv()
        Dim defaults As JalveTec = BradaDexLeerConfiguracionBDPdv("00")
        Dim terminals As New List(Of String) From {"00"}
        Using form As New Configuracion
            ' The list is "00" followed by the first column of each row from GetBdPdvPosDt; the
            ' assertion below expects "01" to "03".
            terminals.AddRange(form.GetBdPdvPosDt().Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))

            Dim results As List(Of BradaDexResultado) = form.BradaDexGrabarAllBDPdv(terminals, defaults)

            ' There is one result per terminal, in the order the terminals were given.
            Assert.Equal(terminals, results.Select(Function(r) r.Pos))
            Assert.All(results, Sub(r) Assert.True(r.Exito, r.ErrorMensaje))
        End Using
        Assert.Equal({"00", "01", "02", "03"}, terminals)
        ' Terminal "03" received the key of the "00" defaults.
        Assert.Equal(defaults.Llave, BradaDexLeerConfiguracionBDPdv("03").Llave)
    End Sub

    <Fact>
    Public Sub TheLabelsFormReadsTheReceiptTexts()
        RevisarBDPdv()
        mPos = "00"
        Using form As New Labels
            form.LoadData()

            Assert.Equal("@ctls", form.TxbCtls.Text)
            ' The form shows FirmaChip without the trailing spaces of the stored seed value but
            ' keeps the leading ones.
            Assert.Equal("    AUTORIZADO CON FIRMA ELECTRONICA", form.TxbFirmaChip.Text)
            Assert.Equal("FIRMA:______________________________", form.TxbFirmaNormal.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ASaleIsRecordedWithItsTrnIdAsTrackingNumber_AndItsFolioSetByCtaPtr()
        ' The reply is parsed the way a payment job parses it, and the document and its
        ' description are then set by hand before recording.
        Dim sale As TelmeDorRespuestaTransaccion = RespuestaAClase("|Respuesta=trn_internal_respcode=-1&trn_id=9001&trn_amount=100.00&trn_msg_host=Aprobada|dcs_form=T060S000|")
        sale.documento = "T060S000"
        sale.documentoDesc = BuscarDocumento("T060S000")
        ' The row is found later by CtaPtr, so a random value keeps it apart from rows left in the
        ' same database by other tests.
        Dim ctaPtr As Integer = New Random().Next(100000, 999999)

        ' The sale is recorded with trn_id 9001 as its NoSeguimiento, and folio 555 is then set on
        ' the row that has this CtaPtr.
        Assert.True(BradaDexGrabarTransaccionBDPdv(sale, "01", "1071", 5, "12", ctaPtr))
        Assert.True(BradaDexActualizaFolioTransaccionBDPdv(ctaPtr, 555))

        Dim row As DataRow = BradaDexLeerEvoCdxBDPdv().Select("CtaPtr = " & ctaPtr).Single()
        Assert.Equal(9001L, CLng(row("NoSeguimiento")))
        Assert.Equal(555, CInt(row("Folio")))
        Assert.Equal("Venta", row("DocDes"))
        Assert.Equal(100D, CDec(row("trn_amount")))
    End Sub

End Class
