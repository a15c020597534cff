''' <summary>
''' Test form for driving card transactions: it fills in random account, folio and check numbers,
''' loads terminal settings from the BDPdv database, and sends sale, cancellation, reprint and
''' pin-pad initialization requests through the BradaDex routines, showing each result in a message
''' box. The POS and cashier text boxes are mirrored into the shared mPos and mEmp values by their
''' TextChanged handlers, and LeerConfiguracion looks settings up by mPos, so the POS must be set
''' before it runs. After a sale the folio is recorded and fresh random numbers are generated for
''' the next test, while cancellation and reprint work from the sequence number in TxbNSeg.
''' </summary>
Public Class Pruebas
    Private Sub Pruebas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clearing comes first so the assignments below are not wiped out; ClearData leaves TxbPOS
        ' alone, and it is then set from mPos anyway.
        ClearData(Controls)

        ' Static keeps one Random between loads of this form; the upper bound of Next is
        ' exclusive, so the folio ranges from 1 to 99998, the account from 1 to 98 and the check
        ' from 1 to 9998.
        Static rndWhole As New Random
        Dim folio As Integer = rndWhole.Next(1, 99999)
        Dim cta As Integer = rndWhole.Next(1, 99)
        Dim ctaptr As Integer = rndWhole.Next(1, 9999)

        TxbCuenta.Text = cta.ToString()
        TxbFolio.Text = folio.ToString()
        TxbCtaPtr.Text = ctaptr.ToString()

        TxbPOS.Text = mPos
        TxbCajero.Text = mEmp
        ' Must follow the POS assignment, since the configuration is looked up by mPos.
        LeerConfiguracion()

        TxbPropina.Text = 0
        TxbMonto.Text = 0
        TxbNSeg.Text = 0


        ' A zero mTestEnv is treated as production: the tunnel port option is forced off and
        ' locked, so pin-pad initialization there always passes False.
        If mTestEnv = 0 Then
            lblEnv.Text = "Ambiente de Produccion"
            ChkTunnelPort.Checked = False
            ChkTunnelPort.Enabled = False
        Else
            lblEnv.Text = "Ambiente de Pruebas"
            ChkTunnelPort.Enabled = True
        End If
    End Sub

    Private Sub BtnConfiguracion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnConfiguracion.Click
        Dim frmConfiguracion As New Configuracion
        frmConfiguracion.ShowDialog()
        ' After the modal dialog closes, the fields and connection settings are refreshed from
        ' mPos, mEmp and the database, so any change to those values shows up here.
        TxbPOS.Text = mPos
        TxbCajero.Text = mEmp
        LeerConfiguracion()
    End Sub

    Private Sub BtnVenta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnVenta.Click
        VentaTelmeDor()
    End Sub

    Private Sub BtnCancelacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancelacion.Click
        CancelacionTelmeDor()
    End Sub

    Private Sub BtnReimpresion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnReimpresion.Click
        ReimpresionTelmeDor()
    End Sub

    Private Sub BtnInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInit.Click
        InicializacionPinPad()
    End Sub

    Sub LeerConfiguracion()
        ' A POS of "9999" in the returned configuration signals a failed database access, and an
        ' empty POS means the terminal has no settings of its own.
        ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv(mPos)
        If ConfiguracionBradaDex.POS = "9999" Then
            MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On an access error the connection text boxes keep their previous values.
            Return
        End If
        If ConfiguracionBradaDex.POS = "" Then
            Dim preg As Integer = MessageBox.Show("Terminal " & mPos & " no tiene valores de configuracion, Quiere que se tomen los valores por defecto?.", "Configuracion no encontrada", MessageBoxButtons.YesNo)
            Select Case preg
                Case vbYes
                    ' Yes repeats the lookup with the default terminal "00"; the fields below are
                    ' then filled from that result even when it reports an error, while No fills
                    ' them from the empty configuration.
                    ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv("00")
                    If ConfiguracionBradaDex.POS = "9999" Then
                        MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        If ConfiguracionBradaDex.POS <> "" Then

                        End If
                    End If
                Case vbNo
            End Select
        End If
        TxbIp_2.Text = ConfiguracionBradaDex.IP_2
        TxbPuerto_2.Text = ConfiguracionBradaDex.Puerto_2
        TxbUsuario.Text = ConfiguracionBradaDex.Usuario
        TxbContraseña.Text = ConfiguracionBradaDex.Contraseña
    End Sub

    Sub VentaTelmeDor()
        Dim TelmeDorRespuesta As TelmeDorRespuestaTransaccion

        ' Amount, tip, POS, cashier, account and check number come straight from the trimmed text
        ' boxes; the last two arguments are passed empty.
        TelmeDorRespuesta = BradaDexVenta(TxbMonto.Text.Trim, TxbPropina.Text.Trim, TxbPOS.Text.Trim, TxbCajero.Text.Trim, TxbCuenta.Text.Trim, TxbCtaPtr.Text.Trim, "", "")

        ' A response code of -1 means the charge went through, 6 means a timeout, and any other
        ' code is reported as an error.
        If TelmeDorRespuesta.trn_internal_respcode = -1 Then

            If TelmeDorRespuesta.trn_input_mode = "5" Then
                'Boucher impreso por terminal de pago
            Else
            End If

            MsgBox("Cargo realizado correctamente." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host)
        ElseIf TelmeDorRespuesta.trn_internal_respcode = 6 Then
            Dim preg As Integer = MessageBox.Show("Tiempo de espera excedido, quiere reintentar?", "Tiempo exedido.", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            Select Case preg
                Case vbYes
                    ' The retry reruns the whole sale with the same numbers; Exit Sub keeps this
                    ' call from recording the folio and regenerating values a second time, since
                    ' the nested call already does both.
                    VentaTelmeDor()
                    Exit Sub
                Case vbNo
            End Select
        Else
            MsgBox("Error en cargo." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host)
        End If

        ' The folio is stored for the current check number on every outcome except a retried
        ' timeout, and this must run before the lines below replace both text boxes with new
        ' random values.
        BradaDexActualizaFolioTransaccionBDPdv(TxbCtaPtr.Text.Trim, TxbFolio.Text.Trim)
        ' This Static Random is separate from the one in the Load handler and uses the same
        ' ranges.
        Static rndWhole As New Random
        Dim folio As Integer = rndWhole.Next(1, 99999)
        Dim cta As Integer = rndWhole.Next(1, 99)
        Dim ctaptr As Integer = rndWhole.Next(1, 9999)

        TxbCuenta.Text = cta.ToString()
        TxbFolio.Text = folio.ToString()
        TxbCtaPtr.Text = ctaptr.ToString()
        TxbCtls.Text = TelmeDorRespuesta.ctlsString.Trim
        TxbFII.Text = TelmeDorRespuesta.fii.Trim
        TxbFirma.Text = TelmeDorRespuesta.firma.Trim
    End Sub

    Sub CancelacionTelmeDor()
        Dim TelmeDorRespuesta As TelmeDorRespuestaTransaccion

        ' Cancellation and reprint identify the original transaction only by the sequence number
        ' typed in TxbNSeg, which Load sets to 0.
        TelmeDorRespuesta = BradaDexCancelacion(TxbNSeg.Text.Trim, TxbPOS.Text.Trim, TxbCajero.Text.Trim)

        If TelmeDorRespuesta.trn_internal_respcode = "-1" Then
            MsgBox("Cancelacion realizada correctamente." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host)
        Else
            MsgBox("Error en cancelacion." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host)
        End If

        TxbCtls.Text = TelmeDorRespuesta.ctlsString
        TxbFII.Text = TelmeDorRespuesta.trn_fii
        TxbFirma.Text = TelmeDorRespuesta.firma
    End Sub

    Sub ReimpresionTelmeDor()
        Dim TelmeDorRespuesta As TelmeDorRespuestaTransaccion

        TelmeDorRespuesta = BradaDexReimpresion(TxbNSeg.Text.Trim, TxbPOS.Text.Trim, TxbCajero.Text.Trim)

        If TelmeDorRespuesta.trn_internal_respcode = "-1" Then
            ' On success the reprint message also includes the full response string.
            MsgBox("Reimpresion de transaccion." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host & vbNewLine & vbNewLine & TelmeDorRespuesta.trn_string_respuesta)
        Else
            MsgBox("Error en Reimpresion." & vbNewLine & vbNewLine & "Codigo: " & TelmeDorRespuesta.trn_internal_respcode & vbNewLine & vbNewLine & "Msg: " & TelmeDorRespuesta.trn_msg_host)
        End If

        TxbCtls.Text = TelmeDorRespuesta.ctlsString
        TxbFII.Text = TelmeDorRespuesta.trn_fii
        TxbFirma.Text = TelmeDorRespuesta.firma
    End Sub

    Sub InicializacionPinPad()
        Dim EvoPayRespuesta As BradaDexRespuestaPinpad

        ' The check box decides whether the tunnel port is used; in production it is unchecked and
        ' disabled.
        EvoPayRespuesta = BradaDexInicializarPinpadStunnel(TxbPOS.Text.Trim, TxbCajero.Text.Trim, ChkTunnelPort.Checked)

        MsgBox("Inicializacion de PinPad." & vbNewLine & vbNewLine & "Msg: " & EvoPayRespuesta.response)

    End Sub

    Private Sub TxbPOS_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxbPOS.TextChanged
        ' Keeps the shared mPos in step with the field, so later configuration reads use what was
        ' typed.
        mPos = TxbPOS.Text
    End Sub

    Private Sub TxbCajero_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxbCajero.TextChanged
        mEmp = TxbCajero.Text
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively, clearing every text box except TxbPOS and descending
    ''' into container controls to reach nested text boxes.
    ''' </summary>
    Sub ClearData(ByVal ctlcol As Control.ControlCollection)
        For Each ctl As Control In ctlcol
            If TypeOf ctl Is TextBox Then
                If ctl.Name = "TxbPOS" Then

                Else
                    CType(ctl, TextBox).Clear()
                End If
            ElseIf Not ctl.Controls Is Nothing OrElse ctl.Controls.Count <> 0 Then
                ClearData(ctl.Controls)
            End If
        Next
    End Sub
End Class
