''' <summary>
''' The reply parsing and receipt rules that every payment job rests on.
''' </summary>
Public Class ReplyRulesTests

    <Fact>
    Public Sub RespuestaAClase_ReadsTheFieldsOfAReplyWithDcsForm()
        ' The fields are split at "&" and each value at its first "=", so trn_msg_host keeps
        ' "a=b". Dates and codes stay as text.
        Dim r As TelmeDorRespuestaTransaccion = RespuestaAClase(
            "|Respuesta=trn_internal_respcode=-1&trn_id=42&trn_amount=125.50&trn_tip_amount=10&trn_fechaTrans=01/02/2026&trn_AID=A0001&trn_msg_host=a=b|dcs_form=T060S000|")

        Assert.Equal(-1, r.trn_internal_respcode)
        Assert.Equal(42L, r.trn_id)
        Assert.Equal(125.5D, r.trn_amount)
        Assert.Equal(10D, r.trn_tip_amount)
        Assert.Equal("01/02/2026", r.trn_fechaTrans)
        Assert.Equal("A0001", r.trn_AID)
        Assert.Equal("a=b", r.trn_msg_host)
        ' Strings the reply does not carry come back empty, never Nothing.
        Assert.Equal("", r.trn_auth_code)
    End Sub

    <Fact>
    Public Sub RespuestaAClase_WithoutDcsFormOrWithNothing()
        ' Without the trailing dcs_form part nothing is read. Numbers stay zero and strings stay
        ' Nothing, unlike the empty strings of a parsed reply.
        Dim noForm As TelmeDorRespuestaTransaccion = RespuestaAClase("|Respuesta=trn_internal_respcode=-1&trn_id=42|")
        Assert.Equal(0, noForm.trn_internal_respcode)
        Assert.Equal(0L, noForm.trn_id)
        Assert.Null(noForm.trn_msg_host)

        ' Nothing yields code 404 with an "Error - " message, the same code the client gives when
        ' it gets no reply.
        Dim failed As TelmeDorRespuestaTransaccion = RespuestaAClase(Nothing)
        Assert.Equal(404, failed.trn_internal_respcode)
        Assert.StartsWith("Error - ", failed.trn_msg_host)
    End Sub

    <Fact>
    Public Sub RespuestaConfiguracionAClase_MapsTheRelayNames()
        ' negocio1 and terminal1 fill the Pesos fields, and negocio2 and terminal2 fill the
        ' Dolares fields. "COM3" becomes "3", and Usuario, which the reply does not carry, comes
        ' back empty.
        Dim c As JalveTec = RespuestaConfiguracionAClase(
            "|Respuesta=ip=10.1.1.1&puerto=30001&timeout=60000&llave=K&negocio1=M1&terminal1=T1&negocio2=M2&terminal2=T2&puertocom=COM3&socketip=127.0.0.1&socketport=11000&http_address=h&http_port=8081&cashback=1|dcs_form=SHOWCONF|")

        Assert.Equal("10.1.1.1", c.IP)
        Assert.Equal("M1", c.NegocioPesos)
        Assert.Equal("T1", c.TerminalPesos)
        Assert.Equal("M2", c.NegocioDolares)
        Assert.Equal("T2", c.TerminalDolares)
        Assert.Equal("3", c.TerminalCOM)
        Assert.Equal("1", c.Cashback)
        Assert.Equal("", c.Usuario)
    End Sub

    <Fact>
    Public Sub GetSignatureText_ChoosesTheLegendByOperationAndEntryMode()
        ' The last three arguments are the chip, line and no-signature legends. Mode 5 with either
        ' boolean set gives no signature, and with both clear gives the line. Mode 7 with 1 and
        ' 300 over the 250 limit gives the chip legend, and with 0 it gives none. Mode 1 gives
        ' none.
        Assert.Equal("N", GetSignatureText(5, 0, 10D, False, True, 250D, "C", "L", "N"))
        Assert.Equal("N", GetSignatureText(5, 0, 10D, True, False, 250D, "C", "L", "N"))
        Assert.Equal("L", GetSignatureText(5, 0, 10D, False, False, 250D, "C", "L", "N"))
        Assert.Equal("C", GetSignatureText(7, 1, 300D, False, False, 250D, "C", "L", "N"))
        Assert.Equal("N", GetSignatureText(7, 0, 300D, False, False, 250D, "C", "L", "N"))
        Assert.Equal("N", GetSignatureText(1, 0, 10D, False, False, 250D, "C", "L", "N"))
        ' Empty legends fall back to the column defaults, padding included.
        Assert.Equal("    AUTORIZADO CON FIRMA ELECTRONICA    ", GetSignatureText(7, 1, 300D, False, False, 250D, "", "", ""))
    End Sub

    <Fact>
    Public Sub BuscarDocumento_NamesKnownFormsOnly()
        Assert.Equal("Venta", BuscarDocumento("T060S000"))
        Assert.Equal("Cancelación", BuscarDocumento("T120S000"))
        ' The lookup is case-sensitive, and an unknown form yields "No Encontrado".
        Assert.Equal("No Encontrado", BuscarDocumento("t060s000"))
    End Sub

    <Fact>
    Public Sub Trim_Datatable_StripsThePrefixAndKeepsTheFirmaPadding()
        Dim dt As New DataTable
        dt.Columns.Add("PdvEvoCdx_trn_id", GetType(String))
        dt.Columns.Add("pdvevocdx_POS", GetType(String))
        dt.Columns.Add("PdvEvoCdx_Doc", GetType(String))
        dt.Columns.Add("Doc", GetType(String))
        dt.Rows.Add(" 7 ", Nothing, " x ", " y ")
        ' With True and the prefix, matching columns lose the prefix in any case. PdvEvoCdx_Doc is
        ' left as is while a column Doc exists. Values are trimmed, and Nothing becomes "".
        Trim_Datatable(dt, True, "PdvEvoCdx_")
        Assert.Equal({"trn_id", "POS", "PdvEvoCdx_Doc", "Doc"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("7", dt.Rows(0)("trn_id"))
        Assert.Equal("", dt.Rows(0)("POS"))

        Dim cfg As New DataTable
        cfg.Columns.Add("PdvEvoCfg_FirmaChip", GetType(String))
        cfg.Columns.Add("PdvEvoCfg_IP", GetType(String))
        cfg.Rows.Add("  FIRMA  ", " 127.0.0.1 ")
        ' Called with defaults, names stay unchanged and values are trimmed, but the FirmaChip
        ' column keeps its padding.
        Trim_Datatable(cfg)
        Assert.Equal("  FIRMA  ", cfg.Rows(0)("PdvEvoCfg_FirmaChip"))
        Assert.Equal("127.0.0.1", cfg.Rows(0)("PdvEvoCfg_IP"))
    End Sub

End Class
