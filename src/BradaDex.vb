Imports System.IO
Imports System.Text.Encoding
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Diagnostics
Imports System.Data
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Reflection

Module BradaDex
    ''' <summary>
    ''' Read by LeerArchivoDat and LeerArchivoDatPorts, and created with defaults when missing.
    ''' </summary>
    Public strDatFile As String = "C:\SierraDocs\Pdv\EvoCfg.dat"
    ''' <summary>
    ''' Created only in the INIKEY port-switch path.
    ''' </summary>
    Private svcStunnel As WindowsServiceManager
    Private svcUPayService As WindowsServiceManager
    Public elapsedTime As Long
    ''' <summary>
    ''' mInitPort and mVtasPort below are replaced by the fifth and sixth lines of the .dat file.
    ''' </summary>
    Public mVtasPortDefault As String = "30173"
    Public mInitPort As String = "30171"
    Public mVtasPort As String = mVtasPortDefault
    ''' <summary>
    ''' Shared by every operation. BradaDexVenta reloads it for its POS on each sale;
    ''' cancellation, reprint, INIKEY, SHOWCONF and the TCP client use it as they find it, including
    ''' its credentials, endpoint and TunnelTimeout.
    ''' </summary>
    Public ConfiguracionBradaDex As New JalveTec

    ''' <summary>
    ''' Rewritten by CambiarPuertoStunnelConf when INIKEY switches ports.
    ''' </summary>
    Private confFilePath = "C:\PelviLor\RelaySinPantallas\StunnelIC2\stunnel.conf" ' Ajusta la ruta a tu archivo

    ''' <summary>
    ''' Invariant culture so amounts always go out with '.' as the decimal separator.
    ''' </summary>
    Private ci As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Set by each sale from the POS Debug column and read by the TCP client for TX/RX logging.
    ''' </summary>
    Private enableDebugv5 As Boolean = False

#Region "EVO"
    '''-------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Enviar trama de venta a servicio UPayService
    ''' </summary>
    ''' <param name="venta">Monto de venta sin propina</param>
    ''' <param name="propina">Monto de propina</param>
    ''' <param name="pos">POS</param>
    ''' <param name="cajero">Nombre del cajero</param>
    ''' <param name="cuenta">No de Cuenta</param>
    ''' <param name="ctaPtr">No de Ptr </param>
    ''' <param name="referencia1">String que guarda el concepto de venta </param>
    ''' <returns>RespuestaTransaccion: Clase con los datos que regresa el servicio despues de 
    ''' procesar la trama</returns>
    '''-------------------------------------------------------------------------------------------------
    Public Function BradaDexVenta(venta As Decimal, propina As Decimal, pos As String, cajero As String,
                                     cuenta As String, ctaPtr As Integer, Optional referencia1 As String = "",
                                     Optional referencia2 As String = "") As TelmeDorRespuestaTransaccion

        'Se declara el objeto donde se asignara la respuesta 
        Dim respuesta As New TelmeDorRespuestaTransaccion
        respuesta.trn_internal_respcode = 405
        Dim full_ref As String
        ' Example: "A" and "B" give "A,B". With the eight commas appended below, this is sent as
        ' "A,B,,,,,,,,".
        full_ref = referencia1 & "," & referencia2

        ' Replaces the module-level configuration with this POS's row. Later cancellations,
        ' reprints and key setups keep using it until the next sale or load. If the table check
        ' fails, the result has POS "9999" and no endpoint.
        ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv(pos)

        Try
            ' Declaración de variables
            Dim stDataEnvio As String  'String que acumula la trama
            Dim stResponse As String 'String que contendra la respuesta al final del metodo 

            'Si la referencia es igual a "" quiere decir que es una trama donde se manda la suma de la venta con la propina
            'Y el monto de la propina por separado
            If full_ref = "," Then
                ' Amounts are formatted with the invariant culture and keep their scale, so
                ' 125.50D is sent as "125.50", never "125,50". The tip travels in its own field.
                stDataEnvio = "dcs_form=T060S000" &
                    "|trn_cur_id1=484" &
                    "|trn_amount=" & venta.ToString(ci) &
                    "|trn_tip_amount=" & propina.ToString(ci) &
                    "|trn_usr_id=" & ConfiguracionBradaDex.Usuario &
                    "|trn_password=" & ConfiguracionBradaDex.Contraseña
            Else
                'Si referencia1 tiene algun valor quiere decir que la cuenta tiene de concepto un Pago de algun banco 
                'Se crea una trama donde se capturan los datos que pide el su servicio para los pagos
                'Independientemente de la cantidad de campos que pida el pin-pad, el servicio espera las 3 referencias
                full_ref = full_ref & ",,,,,,,," ' agregamos etiquetas para apartados futuros 
                stDataEnvio = "dcs_form=T060S000" &
                     "|trn_cur_id1=484" &
                     "|trn_amount=" & venta.ToString(ci) &
                     "|trn_tip_amount=" & propina.ToString(ci) &
                     "|trn_referencia_1=" & full_ref &
                     "|trn_usr_id=" & ConfiguracionBradaDex.Usuario &
                     "|trn_password=" & ConfiguracionBradaDex.Contraseña
            End If

            'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
            'Si la configuracion tiene en la Bandera de DEBUG el valor de 0 quiere decir que no queremos que haga el log del servicio
            'Comaramos que la prop sea 0 para hacer o no hacer el log del servicio BradaDex

            If ConfiguracionBradaDex.Debug = 0 Then
                ' enableDebugv5 is module-level and is set only here. TX/RX debug logging for
                ' cancellations, reprints and configuration calls follows the flag of the last
                ' sale.
                enableDebugv5 = False
            Else
                enableDebugv5 = True
            End If
            ' "000000" is passed as text to the Long parameter and converts to 0.
            LogInfo("Enviando  venta, total: " & venta & ", propina: " & propina & ", cajero: " & cajero & ", cuenta: " & cuenta & ", ptr: " & ctaPtr, pos, "T060S000", "000000")

            ' RespuestaAClase builds a new object, so the 405 set above is discarded. The code
            ' that follows comes only from the relay reply or from the client's synthetic error
            ' frame.
            stResponse = BradaDexStartClient(stDataEnvio, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
            'Convertimos la repuesta en una clase 
            respuesta = RespuestaAClase(stResponse)
            ' elapsedTime now holds this sale's round trip, set by the client call just above.
            LogInfo("Respuesta venta, total: " & venta & ", propina: " & propina & ", cajero: " & cajero & ", cuenta: " & cuenta & ", ptr: " & ctaPtr & ", " & respuesta.trn_msg_host, pos, "T060S000", elapsedTime)

            ' se agrega la respuesta y la trama al objeto 
            respuesta.trn_string_respuesta = stResponse
            respuesta.trn_trama = stDataEnvio
            ' The transaction writer checks this code: for T060S000 it stores the returned trn_id
            ' as the tracking number.
            respuesta.documento = "T060S000"
            respuesta.documentoDesc = BuscarDocumento("T060S000")

            '########################################################
            ' ################ Contruccion de firma #################
            '########################################################

            'Si el trn_internal_respcode es aprobado, se agrega la firma 
            If respuesta.trn_internal_respcode = -1 Then
                ' With both the cancellation and reprint flags False, the legend depends only on
                ' the input mode and trn_fe.
                respuesta.firma = GetSignatureText(respuesta.trn_input_mode, respuesta.trn_fe, venta + propina, False, False, ConfiguracionBradaDex.CvmLimit, ConfiguracionBradaDex.FirmaChip, ConfiguracionBradaDex.FirmaCtls, ConfiguracionBradaDex.FirmaNormal)

                'Valida si es tipo C directo y si se agrega el FII del cliente 
                If (respuesta.trn_input_mode = 5) And (Not String.IsNullOrEmpty(respuesta.trn_fii)) Then
                    ' Cleared in every other case, so the receipt fields are empty rather than
                    ' Nothing.
                    respuesta.fii = "FII: " + respuesta.trn_fii
                    respuesta.ctlsString = ConfiguracionBradaDex.CtlsLabel
                Else
                    respuesta.ctlsString = String.Empty
                    respuesta.fii = String.Empty
                End If
            Else
                respuesta.firma = String.Empty
                respuesta.ctlsString = String.Empty
                respuesta.fii = String.Empty
            End If

        Catch ex As Exception
            'Capturamos errores no controlados en la ejecucion 
            respuesta.trn_internal_respcode = 405
            ' Sales report 405 from this catch. Cancellation and reprint use 404, as does the
            ' client's synthetic frame.
            respuesta.trn_msg_host = "Error - " & ex.Message
            LogError(ex.Message, ex, pos, "T060S000", elapsedTime)

        End Try

        ' The attempt is recorded whatever the outcome, including after an exception. Folio stays
        ' 0 until BradaDexActualizaFolioTransaccionBDPdv sets it by CtaPtr.
        BradaDexGrabarTransaccionBDPdv(respuesta, pos, cajero, ,
                                          cuenta, ctaPtr, )

        Return respuesta
    End Function


    '''-------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Enviar trama de cancelacion a servicio UPayService
    ''' </summary>
    ''' <param name="noSeguimiento">No de seguimiento de la venta que se desea cancelar</param>
    ''' <param name="pos">POS</param>
    ''' <param name="cajero">Nombre del cajero</param>
    ''' <returns>RespuestaTransaccion: Clase con los datos que regresa el servicio despues de 
    ''' procesar la trama</returns>
    '''-------------------------------------------------------------------------------------------------
    Public Function BradaDexCancelacion(noSeguimiento As Long, pos As String, cajero As String)

        'Se declara el objeto donde se asignara la respuesta 
        Dim respuesta As New TelmeDorRespuestaTransaccion
        ' No configuration reload here: credentials, endpoint and timeout come from whatever was
        ' loaded last.
        respuesta.trn_internal_respcode = 405
        Try
            ' Declaración de variables
            Dim stDataEnvio As String  'String que acumula la trama
            Dim stResponse As String 'String que contendra la respuesta al final del metodo 

            ' trn_orig_id carries the tracking number of the sale being cancelled; no amount is
            ' sent.
            stDataEnvio = "dcs_form=T120S000" &
                     "|trn_cur_id1=484" &
                     "|trn_orig_id=" & noSeguimiento.ToString() &
                     "|trn_usr_id=" & ConfiguracionBradaDex.Usuario &
                     "|trn_password=" & ConfiguracionBradaDex.Contraseña


            'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
            LogInfo("Enviando cancelacion seguimiento: " & noSeguimiento.ToString(), pos, "T120S000", 0)
            stResponse = BradaDexStartClient(stDataEnvio, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
            'Convertimos la repuesta en una clase 
            respuesta = RespuestaAClase(stResponse)
            LogInfo("Respuesta cancelacion seguimiento: " & noSeguimiento.ToString() & ", " & respuesta.trn_msg_host, pos, "T120S000", elapsedTime)

            ' se agrega la respuesta y la trama al objeto 
            respuesta.trn_string_respuesta = stResponse
            respuesta.trn_trama = stDataEnvio
            respuesta.documento = "T120S000"
            respuesta.documentoDesc = BuscarDocumento("T120S000")
            '########################################################
            ' ################ Contruccion de firma #################
            '########################################################

            'Si el trn_internal_respcode es aprobado, se agrega la firma 
            If respuesta.trn_internal_respcode = -1 Then
                ' With amount 0 and isCancellation True, the result is always the signature line.
                respuesta.firma = GetSignatureText(respuesta.trn_input_mode, respuesta.trn_fe, 0, True, False, ConfiguracionBradaDex.CvmLimit, ConfiguracionBradaDex.FirmaChip, ConfiguracionBradaDex.FirmaCtls, ConfiguracionBradaDex.FirmaNormal)

                'Valida si es tipo C directo
                If (respuesta.trn_input_mode = 5) And (Not String.IsNullOrEmpty(respuesta.trn_fii)) Then
                    respuesta.ctlsString = ConfiguracionBradaDex.CtlsLabel
                Else
                    respuesta.ctlsString = String.Empty
                End If
            Else
                respuesta.firma = String.Empty
                respuesta.ctlsString = String.Empty
            End If

        Catch ex As Exception
            'Capturamos errores no controlados en la ejecucion 
            respuesta.trn_internal_respcode = 404
            respuesta.trn_msg_host = "Error - " & ex.Message
            LogError(ex.Message, ex, pos, "T120S000", elapsedTime)

        End Try
        ' For cancellations the tracking number is stored as passed in, which ties the row to the
        ' original sale.
        BradaDexGrabarTransaccionBDPdv(respuesta, pos, cajero, noSeguimiento,
                                          , , )
        Return respuesta
    End Function

    Public Function BradaDexReimpresion(noSeguimiento As Long, pos As String, cajero As String)

        'Se declara el objeto donde se asignara la respuesta 
        Dim respuesta As New TelmeDorRespuestaTransaccion
        respuesta.trn_internal_respcode = 405
        Try
            ' Declaración de variables
            Dim stDataEnvio As String  'String que acumula la trama
            Dim stResponse As String 'String que contendra la respuesta al final del metodo 

            ' PRINT is not a T0 form, so the client waits at most 1000 ms per read.
            stDataEnvio = "dcs_form=PRINT" &
                     "|trn_cur_id1=484" &
                     "|trn_orig_id=" & noSeguimiento.ToString() &
                     "|trn_usr_id=" & ConfiguracionBradaDex.Usuario &
                     "|trn_password=" & ConfiguracionBradaDex.Contraseña


            'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
            LogInfo("Enviando reimpresion seguimiento: " & noSeguimiento.ToString(), pos, "PRINT", 0)
            stResponse = BradaDexStartClient(stDataEnvio, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
            'Convertimos la repuesta en una clase 
            respuesta = RespuestaAClase(stResponse)
            LogInfo("Respuesta seguimiento: " & noSeguimiento.ToString() & ", " & respuesta.trn_msg_host, pos, "PRINT", elapsedTime)

            ' se agrega la respuesta y la trama al objeto 
            respuesta.trn_string_respuesta = stResponse
            respuesta.trn_trama = stDataEnvio
            respuesta.documento = "PRINT"
            respuesta.documentoDesc = BuscarDocumento("PRINT")

            '########################################################
            ' ################ Contruccion de firma #################
            '########################################################

            'Si el trn_internal_respcode es aprobado, se agrega la firma 
            If respuesta.trn_internal_respcode = -1 Then
                ' isReprint True always gives the signature line.
                respuesta.firma = GetSignatureText(respuesta.trn_input_mode, respuesta.trn_fe, 0, False, True, ConfiguracionBradaDex.CvmLimit, ConfiguracionBradaDex.FirmaChip, ConfiguracionBradaDex.FirmaCtls, ConfiguracionBradaDex.FirmaNormal)

                'Valida si es tipo C directo
                If (respuesta.trn_input_mode = 5) And (Not String.IsNullOrEmpty(respuesta.trn_fii)) Then
                    respuesta.ctlsString = ConfiguracionBradaDex.CtlsLabel
                Else
                    respuesta.ctlsString = String.Empty
                End If
            Else
                respuesta.firma = String.Empty
                respuesta.ctlsString = String.Empty
            End If

        Catch ex As Exception
            'Capturamos errores no controlados en la ejecucion 
            respuesta.trn_internal_respcode = 404
            respuesta.trn_msg_host = "Error - " & ex.Message
            LogError(ex.Message, ex, pos, "PRINT", elapsedTime)

        End Try
        ' For PRINT the writer replaces noSeguimiento with the trn_id from the reply before
        ' inserting.
        BradaDexGrabarTransaccionBDPdv(respuesta, pos, cajero, noSeguimiento,
                                          , , )
        Return respuesta
    End Function


    ''' <summary>
    ''' Sends INIKEY with the stored credentials. When mTestEnv is "1" and modPort is True, it
    ''' switches stunnel to mInitPort for the exchange, then back to mVtasPort, and restarts
    ''' upayservice; otherwise it only sends. The raw reply and frame are returned; the parsed
    ''' result is only stored in PdvEvoCdx.
    ''' </summary>
    Public Function BradaDexInicializarPinpadStunnel(pos As String, cajero As String, Optional modPort As Boolean = False) As BradaDexRespuestaPinpad

        Dim respuestaInicializacion As New BradaDexRespuestaPinpad
        Dim respuesta As New TelmeDorRespuestaTransaccion
        Dim response As String
        Dim trama As String
        If (mTestEnv = "1") And (modPort = True) Then
            ' The services are created only under this condition, and the blocks below use them
            ' only under the same condition, so they are never Nothing there.
            svcStunnel = New WindowsServiceManager("stunnel", TimeSpan.FromSeconds(10))
            svcUPayService = New WindowsServiceManager("upayservice", TimeSpan.FromSeconds(10))
        End If

        '1. Este archivo se usa:
        ' - para relay sin pantallas
        ' tcpclient y no se deimpacta en la venta relay
        '  ten en cuenta que el archivo es: StunnelIC2
        ' 2. Si deimpacta el camino de la venta, solo localhost
        ' 3. recio hace falta hacer un restar al servicio de stunel
        ' 4. Al inciar con el puerto de inicializacion, al final de la eje se cambia al eseperer.
        ' 5. Solo es sin pantallas.

        ' El objeto respuestainicializacion nos serivira para guardar y enviar 
        ' La trama que mandemos como parametro al SP de inicializacion


        'Creación y llenado de string con trama
        trama = "dcs_form=INIKEY" &
                     "|trn_usr_id=" & ConfiguracionBradaDex.Usuario &
                     "|trn_password=" & ConfiguracionBradaDex.Contraseña


        'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
        LogInfo("Inicializando pinpad", pos, "INIKEY")
        If (mTestEnv = "1") And (modPort = True) Then
            Try

                ' stunnel is stopped before the file is rewritten and started after it. Errors are
                ' ignored, and the key request is sent regardless.
                svcStunnel.Stop()
                ' mInitPort is a String and is converted to Integer for this call.
                CambiarPuertoStunnelConf(mInitPort)
                svcStunnel.StartOrRestart()

            Catch ex As Exception
            End Try
        Else
            ' Aqui se enviarian otros comandos si no es chica 
        End If
        ' INIKEY is not a T0 form, so each read waits up to 1000 ms within the TunnelTimeout
        ' budget.
        response = BradaDexStartClient(trama, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
        respuestaInicializacion.response = response
        respuestaInicializacion.trama = trama
        If (mTestEnv = "1") And (modPort = True) Then
            Try

                svcStunnel.Stop()

                ' The sales port is restored only after the reply has been read over the init
                ' port.
                CambiarPuertoStunnelConf(mVtasPort)
                svcStunnel.StartOrRestart()

            Catch ex As Exception
            End Try
            Try
                ' upayservice is restarted last, once stunnel is back on the sales port.
                svcUPayService.StartOrRestart()

            Catch ex As Exception
            End Try
        Else
            ' Aqui se enviarian otros comandos si no es chica 
        End If
        respuesta = RespuestaAClase(response)

        'Se llena objeto respuesta para guardar
        respuesta.trn_string_respuesta = response
        respuesta.trn_trama = trama
        respuesta.documento = "INIKEY"
        respuesta.documentoDesc = BuscarDocumento("INIKEY")

        BradaDexGrabarTransaccionBDPdv(respuesta, pos, cajero, , , , )
        LogInfo("Respuesta: " & respuesta.trn_msg_host, pos, "INIKEY", elapsedTime)
        Return respuestaInicializacion
    End Function


    ''' <summary>
    ''' Lee la configuración actual de Evo
    ''' </summary>
    Public Function BradaDexLeerConfiguracionStunnel() As JalveTec

        ' SHOWCONF sends no credentials. It uses the endpoint of the configuration loaded last and
        ' mPos for logging. On error the result is an empty configuration without Response or
        ' Trama.
        Dim respuestaConfiguracion As New JalveTec

        Try
            Dim trama As String
            Dim response As String

            'Creación y llenado de string con trama
            trama = "dcs_form=SHOWCONF"

            'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
            LogInfo("Inicializando pinpad", mPos, "SHOWCONF")
            response = BradaDexStartClient(trama, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
            respuestaConfiguracion = RespuestaConfiguracionAClase(response)

            'Se llena objeto respuesta para regresar 
            respuestaConfiguracion.Response = response
            respuestaConfiguracion.Trama = trama

            LogInfo("Respuesta: " & respuestaConfiguracion.Trama, mPos, "SHOWCONF", elapsedTime)
        Catch ex As Exception
            LogError(ex.Message, ex, mPos, "SHOWCONF", elapsedTime)
        End Try

        Return respuestaConfiguracion

    End Function

    ''' <summary>
    ''' Graba la configuracion para la operacion de EVO
    ''' </summary>
    ''' <param name="configuracionBradaDex">Configuracion del POS</param>
    ''' <returns></returns>
    Public Function BradaDexGrabarConfiguracionStunnel(ConfiguracionBradaDex As JalveTec) As JalveTec

        'Se declara un objeto de tipo JalveTec que sera donde se asignara las configuraciones que nos regrese el servicicio  
        Dim ConfiguracionGuardada As New JalveTec

        ' The parameter hides the module-level ConfiguracionBradaDex inside this method, so
        ' IP_2 and Puerto_2 come from the argument. The TCP client still takes TunnelTimeout from
        ' the module-level one. Values are inserted as-is and must not contain '|', the field
        ' separator.
        Try
            ' Declaración de variables
            Dim response As String  'String que acumula la trama
            Dim trama As String  'String que acumula la trama
            Dim puertoCom As String

            ' TerminalCOM holds only the number: "3" is sent as "COM3", and the reply parser
            ' strips "COM" again.
            puertoCom = "COM" & ConfiguracionBradaDex.TerminalCOM

            'Creación y llenado de string con trama
            trama = "dcs_form=UPDATECONF" & "|" _
                    & "HOST=" & ConfiguracionBradaDex.IP & "|" _
                    & "PORT=" & ConfiguracionBradaDex.Puerto & "|" _
                    & "TIMEOUT=" & ConfiguracionBradaDex.Timeout & "|" _
                    & "llave=" & ConfiguracionBradaDex.Llave & "|" _
                    & "mer_id=" & ConfiguracionBradaDex.NegocioPesos & "|" _
                    & "ter_id=" & ConfiguracionBradaDex.TerminalPesos & "|" _
                    & "merUSD_id=" & ConfiguracionBradaDex.NegocioDolares & "|" _
                    & "terUSD_id=" & ConfiguracionBradaDex.TerminalDolares & "|" _
                    & "puertoCom=" & puertoCom & "|" _
                    & "socketIp=" & ConfiguracionBradaDex.SocketIP & "|" _
                    & "socketPort=" & ConfiguracionBradaDex.SocketPort & "|" _
                    & "http_address=" & ConfiguracionBradaDex.HTTP_Address & "|" _
                    & "http_port=" & ConfiguracionBradaDex.HTTP_Port & "|" _
                    & "cashback=" & ConfiguracionBradaDex.Cashback

            'Metodo creado dentro de esta misma clase que nos hara el envio de la trama al servicio
            response = BradaDexStartClient(trama, ConfiguracionBradaDex.IP_2, ConfiguracionBradaDex.Puerto_2)
            ConfiguracionGuardada = RespuestaConfiguracionAClase(response)

            'Se llena objeto respuesta para regresar 
            ConfiguracionGuardada.Response = response
            ConfiguracionGuardada.Trama = trama
        Catch ex As Exception
            ' On error the result is an empty configuration; an empty Response tells the caller
            ' nothing was received.
            LogError(ex.Message, ex, mPos, "UPDATECONF", 0)
        End Try
        Return ConfiguracionGuardada
    End Function


    ''' <summary>
    ''' Every relay operation goes through here. The result is always a string, either the relay's
    ''' reply or the synthetic error frame.
    ''' </summary>
    Public Function BradaDexStartClient(data As String, ipHost As String, portHost As String) As String
        Dim response As String

        'start a TCP Conection 
        response = BradaDexStartClientv5(data, ipHost, portHost)

        Return response

    End Function

    Public Function BradaDexStartClientv5(data As String, ipHost As String, portHost As String) As String

        Dim response As String = ""
        Dim reqForm As String = ""
        Dim sw As Stopwatch
        ' The whole exchange shares one budget of TunnelTimeout milliseconds, measured by sw from
        ' before the connect. The PdvEvoCfg column defaults it to 65000. It comes from the
        ' module-level configuration, never from a configuration object passed to the caller.
        Dim timeoutMs = ConfiguracionBradaDex.TunnelTimeout

        sw = Stopwatch.StartNew()

        ' On any exception, including those the reader raises for an oversized reply or a missing
        ' dcs_form, the returned text is a synthetic frame. It carries trn_internal_respcode=404,
        ' the exception message as trn_msg_host, and the requested dcs_form, in the same layout
        ' RespuestaAClase parses.
        Try
            ' get and parse datacaptureform id for later compating response against it to make sure we did recive the right answer
            Try
                ' This parse only pulls dcs_form out of the outgoing frame, to choose the read
                ' timeout and to tag logs and error frames. Keys are matched ignoring case, and
                ' splitting at the first '=' keeps values that contain '='. If parsing fails,
                ' reqForm stays empty: the operation counts as non-interactive and logs carry no
                ' DCS tag.
                Dim dict As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim pairs = data.Split("|"c)

                For i = 0 To pairs.Length - 1
                    Dim pair = pairs(i).Split(New Char() {"="c}, 2)
                    If pair.Length = 2 Then
                        dict(pair(0).Trim()) = pair(1)
                    End If
                Next

                If dict.ContainsKey("dcs_form") Then
                    reqForm = dict("dcs_form")
                End If
            Catch ex As Exception
            End Try

            ' The length prefix counts itself: four digits plus the pipe add 5 to the frame
            ' length. A 120-character frame goes out as "0125|" followed by the frame, 125
            ' characters in all. PadLeft only widens, so a frame of 9995 characters or more gets a
            ' five-digit prefix. ASCII encoding below writes one byte per character, so the byte
            ' count still matches the prefix, but any character outside ASCII, such as ñ or an
            ' accented letter in a reference or password, is sent as '?'.
            Dim totalLen = data.Length + 5 ' xxxx.yyyy|  =  5 characters before data content
            Dim dataComposed = totalLen.ToString.PadLeft(4, "0"c) & "|" & data

            ' Then encode
            Dim bytesToSend As Byte() = ASCII.GetBytes(dataComposed)
            ' The relay password is logged masked.
            If enableDebugv5 Then
                LogDebug("[EVO] TX: " & Regex.Replace(dataComposed, "(\|trn_password=)[^|]*", "$1****"), mPos, reqForm, elapsedTime)
            End If

            Dim port As Integer
            ' A Puerto_2 that is empty or not numeric, as in a configuration that was never
            ' loaded, falls back to 11000, the same value the seed row stores.
            If Not Integer.TryParse(portHost, port) Then port = 11000
            Dim isInteractive As Boolean = IsInteractiveOperationv5(reqForm)
            Using client As New TcpClient()
                client.NoDelay = True
                ' TcpClient.Connect does not honour these timeouts, so an unreachable host waits
                ' for the system connect timeout. The stream ReadTimeout set below acts on the
                ' same socket and replaces this receive timeout with the short per-read value.
                client.ReceiveTimeout = timeoutMs
                client.SendTimeout = timeoutMs
                client.Connect(ipHost, port)

                Using networkStream As NetworkStream = client.GetStream()

                    ' Each Read blocks at most 1500 ms for transaction forms and 1000 ms for the
                    ' rest. An expired read surfaces as IOException and is treated as an empty
                    ' read. Because an empty read always takes at least this long, the reader's
                    ' 350 ms quiet check is already met after one expired read.
                    Dim subReadTimeoutMs As Integer
                    If isInteractive Then
                        subReadTimeoutMs = 1500 ' Cual es el mex que se da probar sin dia ft para transacciones con tarejtas y lctora sincronizada 
                    Else
                        subReadTimeoutMs = 1000
                    End If

                    networkStream.ReadTimeout = subReadTimeoutMs
                    ' The frame is written in a single call, so the write keeps the full budget.
                    networkStream.WriteTimeout = timeoutMs

                    networkStream.Write(bytesToSend, 0, bytesToSend.Length)
                    networkStream.Flush()

                    ' sw has been running since before the connect, so the reader's total limit
                    ' already includes connect and send time.
                    response = ReadFinalTransactionResponsev5(networkStream, timeoutMs, sw, reqForm)

                End Using
            End Using

        Catch ex As Exception
            ' Solo ponemos el insert y aviso, total status luego revisamos incosistencias
            response = "|Respuesta=trn_internal_respcode=404&trn_msg_host=" & ex.Message & "|dcs_form=" & reqForm & "|"
        Finally
            sw.Stop()
            ' elapsedTime is module-level and holds the duration of the most recent exchange,
            ' success or failure. Callers read it right after the call to log timings.
            elapsedTime = sw.ElapsedMilliseconds
            If enableDebugv5 Then
                Dim size = If(response IsNot Nothing, response.Length, 0)
                LogDebug("[EVO] RX done in " & elapsedTime.ToString & " ms, size=" & size.ToString & "|" & response, mPos, reqForm, elapsedTime)
            End If
        End Try
        sw.Stop()
        Return response
    End Function

    ''' <summary>
    ''' Polls DataAvailable instead of blocking. Returns as soon as a dcs_form value is closed by a
    ''' pipe. Otherwise it gives up after idleMs (200 by default) without new data, or when the
    ''' total budget runs out, and returns whatever arrived.
    ''' </summary>
    Private Function ReadResponseWithoutHeaderv5(ns As NetworkStream, totalTimeoutMs As Integer, sw As Stopwatch, Optional idleMs As Integer = 200) As String
        Dim ms As New MemoryStream()
        Dim buffer(8191) As Byte
        Dim lastDataTick As Long = -1

        While True
            If sw.ElapsedMilliseconds >= totalTimeoutMs Then Exit While
            Dim readNow As Integer = 0

            Try
                If ns.DataAvailable Then
                    readNow = ns.Read(buffer, 0, buffer.Length)
                Else
                    readNow = 0
                End If

            Catch ex As IOException
                readNow = 0
            End Try

            If readNow > 0 Then
                ms.Write(buffer, 0, readNow)
                ' Reset so the idle time is measured from the first empty poll after the latest
                ' data.
                lastDataTick = -1

                ' way to check dcs_form= header fast
                Dim s = Encoding.ASCII.GetString(ms.GetBuffer(), 0, CInt(ms.Length))
                Dim idx = s.IndexOf("|dcs_form=", StringComparison.OrdinalIgnoreCase)

                If idx >= 0 Then
                    ' The search starts past the pipe of "|dcs_form=", so it finds the pipe that
                    ' closes the value.
                    Dim nextPipe = s.IndexOf("|"c, idx + 1)

                    If nextPipe >= 0 Then
                        Return CleanupResponsev5(s)
                    End If
                End If
            Else
                If lastDataTick < 0 Then lastDataTick = sw.ElapsedMilliseconds
                ' With 50 ms pauses and the default idleMs of 200, about four empty polls in a row
                ' end the read.
                Thread.Sleep(50)
                If (sw.ElapsedMilliseconds - lastDataTick) >= idleMs Then Exit While
            End If

        End While

        Return CleanupResponsev5(Encoding.ASCII.GetString(ms.ToArray()))

    End Function

    ''' <summary>
    ''' Reads until a complete reply is seen or the budget runs out. The reply counts as final once
    ''' both "|Respuesta=" and "|dcs_form=" have appeared anywhere in the accumulated text. From
    ''' then on the loop ends as soon as 2048 or more bytes follow the dcs_form value, when the
    ''' relay stays quiet for 350 ms, or once 1500 ms have passed since the markers first appeared,
    ''' whichever comes first.
    ''' </summary>
    Private Function ReadFinalTransactionResponsev5(ns As NetworkStream,
                                                    totalTimeoutMs As Integer,
                                                    sw As Stopwatch,
                                                    requestedDcsForm As String) As String

        Dim ms As New MemoryStream()
        Dim buffer(8191) As Byte

        ' Parámetros de robustez
        Dim interChunkTimeoutMs As Integer = 350
        Dim postFinalGraceMs As Integer = 1500
        Dim finalMinLength As Integer = 2048
        ' 512 * 1024 = 524288 bytes. A reply that would pass this size raises IOException, which
        ' the caller turns into its synthetic 404 frame.
        Dim maxTotalBytes As Integer = 512 * 1024

        Dim response As String
        Dim hasRespuestaHeader As Boolean = False
        Dim hasDcsFormHeader As Boolean = False
        Dim lastAnyDataTick As Long = sw.ElapsedMilliseconds
        Dim firstFinalMarkerTick As Long = -1
        Dim finalPayloadLen As Integer = 0

        Do
            ' The budget is checked only between reads, so the last blocking read can overrun it
            ' by up to one per-read timeout, 1500 ms at most. A budget of 0 or less ends the loop
            ' before the first read, and the missing dcs_form check below then raises.
            If sw.ElapsedMilliseconds >= totalTimeoutMs Then Exit Do
            Dim readNow As Integer = 0

            Try
                ' Bloqueo del Stream hasta que llegue informacion 
                ' o hasta que pase el timeout de Sockets.
                readNow = ns.Read(buffer, 0, buffer.Length)

            Catch ex As IOException
                ' A read that hits the per-read timeout counts as zero bytes, the same as Read
                ' returning 0 when the relay closes the connection. The two cases are not told
                ' apart.
                readNow = 0
            End Try

            If readNow > 0 Then

                ' Checked before writing, so the buffer never grows past the limit.
                If ms.Length + readNow > maxTotalBytes Then
                    LogError("Respuesta inválida: excede límite esperado (512 KB).", Nothing, mPos, requestedDcsForm, sw.ElapsedMilliseconds)
                    Throw New IOException("Respuesta excede límite esperado (512 KB).")
                End If

                ms.Write(buffer, 0, readNow)
                lastAnyDataTick = sw.ElapsedMilliseconds

                ' The whole buffer is decoded again after every chunk, so a marker split across
                ' two chunks is still found on the next pass.
                Dim s = Encoding.ASCII.GetString(ms.GetBuffer(), 0, CInt(ms.Length))

                If Not hasRespuestaHeader AndAlso s.IndexOf("|Respuesta=", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    hasRespuestaHeader = True
                End If

                If Not hasDcsFormHeader AndAlso s.IndexOf("|dcs_form=", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    hasDcsFormHeader = True
                End If

                ' Un mensaje se considera finalizado cuando contine los Headers tipicos 
                ' |Respuesta y |dcdcs_form, y el longitud es mayor a el mímimo que se espera 
                ' en una transaccion en el entorno SierraposNew 
                ' ya que este ultimo contiene un PTR, a diferencia de SierraPrint 

                If hasRespuestaHeader AndAlso hasDcsFormHeader Then

                    ' Set only once, so the 1500 ms grace checked by the Loop Until condition runs
                    ' from the first time both markers were seen.
                    If firstFinalMarkerTick < 0 Then
                        firstFinalMarkerTick = sw.ElapsedMilliseconds
                    End If

                    If ms.Length > 0 Then
                        ' Only bytes after the pipe that closes the dcs_form value are counted.
                        ' For "|Respuesta=trn_id=7|dcs_form=T060S000|" followed by 3000 more bytes
                        ' the count is 3000 and the loop exits at once. When dcs_form closes the
                        ' reply the count is 0, and the exit depends on the quiet period or the
                        ' grace instead.
                        finalPayloadLen = CInt(ms.Length) - GetIndexAfterTokensv5(s)
                        If finalPayloadLen < 0 Then finalPayloadLen = 0
                    End If

                End If
                ' Siendo final podriamos regresar la respuesta sin esperar más 
                ' Recordar que el detector de final solo valida el relay comunicado, todavia no tenemos cancelación y reimpresion
                If hasRespuestaHeader AndAlso hasDcsFormHeader Then
                    If finalPayloadLen >= finalMinLength Then
                        ' mensaje robusto: salir inmediatamente
                        Exit Do
                    End If
                End If
            Else
                ' Si ya es Final 

                If hasRespuestaHeader AndAlso hasDcsFormHeader Then
                    ' Antes del final : SI el mensaje ya es final y hay timeouts despues del ultimo chunk, salimos 

                    If (sw.ElapsedMilliseconds - lastAnyDataTick) < interChunkTimeoutMs Then
                        ' Continue Do inside a Do...Loop Until jumps to the Until test. A zero
                        ' read within 350 ms of the last data therefore ends the loop only if the
                        ' 1500 ms grace has already run out; otherwise it reads again.
                        Continue Do
                    End If
                    ' recordar que este ciclo no se esta ejecutando, pues se detiene en Ns.Read de TcpClient
                    If firstFinalMarkerTick >= 0 AndAlso (sw.ElapsedMilliseconds - firstFinalMarkerTick) >= postFinalGraceMs Then
                        Exit Do
                    End If

                    ' Once the 350 ms quiet check above has passed, the loop ends whether or not
                    ' the grace period has elapsed.
                    Exit Do
                End If

                ' Ante del final, esperamos un chunk
                Thread.Sleep(50)
            End If

        Loop Until hasRespuestaHeader AndAlso hasDcsFormHeader AndAlso firstFinalMarkerTick >= 0 AndAlso (sw.ElapsedMilliseconds - firstFinalMarkerTick) >= postFinalGraceMs

        ' The ASCII decode turns every byte above 127 into '?'.
        response = Encoding.ASCII.GetString(ms.ToArray())
        response = CleanupResponsev5(response)

        ' Validación estricta de mensaje completo: debe tener dcs_form 
        Dim receivedDcsForm As String = ExtractFieldFastv5(response, "dcs_form")
        ' A reply without a dcs_form value is reported by exception, including an empty buffer
        ' after a timeout. The caller then returns its synthetic 404 frame rather than an empty or
        ' partial string.
        If String.IsNullOrEmpty(receivedDcsForm) Then
            LogError("Respuesta inválida: no se recibió dcs_form en la respuesta.", Nothing, mPos, requestedDcsForm, sw.ElapsedMilliseconds)
            Throw New IOException("Respuesta inválida: no se recibió dcs_form en la respuesta.")
        End If

        If Not String.IsNullOrEmpty(requestedDcsForm) Then
            Dim requestedFlow = requestedDcsForm.Trim().ToUpperInvariant()
            Dim receivedFlow = receivedDcsForm.Trim().ToUpperInvariant()

            ' Si ambos pertenecen al flujo transaccional
            If requestedFlow.StartsWith("T0") AndAlso receivedFlow.StartsWith("T0") Then
            End If

        End If

        Return response

    End Function


    ''' <summary>
    ''' Returns the index just after the pipe that closes the dcs_form value following the last
    ''' "|Respuesta=". Example: in "|Respuesta=x|dcs_form=T0|AB" (27 characters) it returns 25,
    ''' leaving 2 payload bytes. With no "|Respuesta=" it returns 0. With no dcs_form after it, it
    ''' returns the position of "|Respuesta=". With an unclosed value it returns the text length, so
    ''' the caller's payload count is 0.
    ''' </summary>
    Private Function GetIndexAfterTokensv5(s As String) As Integer
        If String.IsNullOrEmpty(s) Then Return 0
        Dim pRespuesta = s.LastIndexOf("|Respuesta=", StringComparison.OrdinalIgnoreCase)

        If pRespuesta < 0 Then Return 0

        Dim pDcsForm = s.IndexOf("|dcs_form=", pRespuesta, StringComparison.OrdinalIgnoreCase)

        If pDcsForm < 0 Then Return pRespuesta

        Dim valueStart = pDcsForm + "|dcs_form=".Length
        Dim endOfValue = s.IndexOf("|"c, valueStart)

        If endOfValue < 0 Then Return s.Length
        Return endOfValue + 1

    End Function

    ''' <summary>
    ''' Only picks the per-read timeout: True means 1500 ms, False 1000 ms. The input is trimmed and
    ''' upper-cased. Any form starting with "T0" counts, and so does "T120", which needs its own
    ''' check because it does not start with "T0". PRINT, INIKEY, SHOWCONF and UPDATECONF do not
    ''' count. Null or empty gives False.
    ''' </summary>
    Private Function IsInteractiveOperationv5(dcsForm As String) As Boolean

        If String.IsNullOrEmpty(dcsForm) Then Return False

        dcsForm = dcsForm.Trim().ToUpperInvariant()

        ' For now, clasiffication based on known dcsforms : T0XXS000 types 

        ' T060 -> Venta
        If dcsForm.StartsWith("T060") Then Return True
        ' T040 -> devolucion
        If dcsForm.StartsWith("T040") Then Return True

        ' T120 -> Reimprecion / Cancelacion
        If dcsForm.StartsWith("T120") Then Return True

        ' T0A0 -> Venkio 
        If dcsForm.StartsWith("T0A0") Then Return True

        ' Cualquer otra transaccion operada
        If dcsForm.StartsWith("T0") Then Return True

        ' SHOWCONF (UPDATECONF, SHOWCONF) y UPGRADE son procesos no interactivos - Inmediatos
        ' INIKEY - La exepcion es INIKEY, se considera nterativo la mayoria de las veces, pero 
        ' durante instalaciones no debe de ser considerado asi, para esto reducimos el timeout 
        Return False

    End Function

    ''' <summary>
    ''' Returns the value of the first "|key=" found, ignoring case, up to the next pipe or the end
    ''' of the text. The key must be preceded by a pipe, so a key at the very start of the text is
    ''' not found. Example: "|Respuesta=a=1|dcs_form=PRINT|" with key "dcs_form" gives "PRINT". A
    ''' missing key or empty text gives "".
    ''' </summary>
    Private Function ExtractFieldFastv5(payload As String, key As String) As String

        If String.IsNullOrEmpty(payload) Then Return ""
        Dim keyToken = "|" & key & "="
        Dim idxInicial = payload.IndexOf(keyToken, StringComparison.OrdinalIgnoreCase)
        If idxInicial < 0 Then Return ""

        idxInicial += keyToken.Length
        'Verifica la longitud 
        Dim idxFinal = payload.IndexOf("|"c, idxInicial)
        If idxFinal < 0 Then idxFinal = payload.Length

        'return string
        Return payload.Substring(idxInicial, idxFinal - idxInicial)

    End Function
    ''' <summary>
    ''' Removes every NUL character. Null or empty input comes back unchanged.
    ''' </summary>
    Private Function CleanupResponsev5(s As String) As String

        If String.IsNullOrEmpty(s) Then Return s

        s = s.Replace(ChrW(0).ToString(), String.Empty)

        Return s

    End Function


    'This method will check BDPDv, analysise the existence of a propper table structure
    Public Function RevisarBDPdv() As Boolean

        ' Called before every read and write in this module, so each call runs schema queries. It
        ' creates PdvEvoCfg with a seed row for POS '00', and PdvEvoCdx, when they are missing,
        ' then adds the later columns one by one. Any error returns False, which sends the readers
        ' to their fallback.
        ' Declared before Try so the catch can release them.
        Dim Conn As New SqlClient.SqlConnection
        Dim Cmd As New SqlClient.SqlCommand
        Try
            ' Creamos una nueva conexión a la Base de datos
            ' de pdv, con esta conexion revisaremos si eiste la tabla 
            ' de config evo y transacciones evo 
            ' Se le asigna la cadena de conexión a la conexión que creamos 
            Conn.ConnectionString = modStrCnnBDPdv
            ' Abre la conexión 
            Conn.Open()
            Cmd.Connection = Conn

            Dim query As String
            Dim dt As DataTable

            dt = Conn.GetSchema("Columns")

            ' A table of this name in any schema of BDPdv counts as present.
            If dt.Select("TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = " CREATE TABLE [PdvEvoCfg] (" & _
                    "    [PdvEvoCfg_POS] VARCHAR( 10 )," & _
                               "    [PdvEvoCfg_IP] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_Puerto] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_Timeout] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_Llave] VARCHAR ( 50 )," & _
                               "    [PdvEvoCfg_NegocioPesos] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_NegocioDolares] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_TerminalPesos] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_TerminalDolares] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_SocketIP] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_SocketPort] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_HTTP_Address] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_HTTP_Port] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_TerminalCOM] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_Cashback] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_Puerto_Update] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_IP_2] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_Puerto_2] VARCHAR ( 10 )," & _
                               "    [PdvEvoCfg_Usuario] VARCHAR ( 20 )," & _
                               "    [PdvEvoCfg_Contraseña] VARCHAR ( 20 )" & _
                               ") ;" & vbCrLf &
                               "INSERT INTO PdvEvoCfg (" &
                              "    PdvEvoCfg_POS," &
                              "    PdvEvoCfg_IP," &
                              "    PdvEvoCfg_Puerto," &
                              "    PdvEvoCfg_Timeout," &
                              "    PdvEvoCfg_Llave," &
                              "    PdvEvoCfg_NegocioPesos," &
                              "    PdvEvoCfg_NegocioDolares," &
                              "    PdvEvoCfg_TerminalPesos," &
                              "    PdvEvoCfg_TerminalDolares," &
                              "    PdvEvoCfg_SocketIP," &
                              "    PdvEvoCfg_SocketPort," &
                              "    PdvEvoCfg_HTTP_Address," &
                              "    PdvEvoCfg_HTTP_Port," &
                              "    PdvEvoCfg_TerminalCOM," &
                              "    PdvEvoCfg_Cashback," &
                              "    PdvEvoCfg_Puerto_Update," &
                              "    PdvEvoCfg_IP_2," &
                              "    PdvEvoCfg_Puerto_2," &
                              "    PdvEvoCfg_Usuario," &
                              "    PdvEvoCfg_Contraseña" &
                              ")" & "VALUES" & _
                              "    (" &
                              "    '00'," &
                              "    '127.0.0.1'," &
                              "    '30001'," &
                              "    '60000'," &
                              "    '12345678901234567890123456789012'," &
                              "    'QA000003'," &
                              "    'QA000003'," &
                              "    'QA000003-12'," &
                              "    'QA000003-12'," &
                              "    '127.0.0.1'," &
                              "    '11000'," &
                              "    '127.0.0.1'," &
                              "    '8081'," &
                              "    '5'," &
                              "    '0'," &
                              "    '30002'," &
                              "    '127.0.0.1'," &
                              "    '11000'," &
                              "    'qa000003-12'," &
                              "    'YOUR_PASSWORD'" &
                              "    );"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If

            ' The schema is read again after the create, so the next check sees the new table.
            dt = Conn.GetSchema("Columns")

            If dt.Select("TABLE_NAME = 'PdvEvoCdx'").Length = 0 Then
                query = "CREATE TABLE [PdvEvoCdx] ( " & _
                                "   [PdvEvoCdx_id] INT IDENTITY(1,1) NOT NULL," & _
                                "    [PdvEvoCdx_CtaPtr] INT," & _
                                "    [PdvEvoCdx_POS] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_Cajero] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_Cuenta] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_Folio] INT," & _
                                "    [PdvEvoCdx_NoSeguimiento] BIGINT," & _
                                "    [PdvEvoCdx_Fec] DATETIME DEFAULT getdate() NOT NULL," & _
                                "    [PdvEvoCdx_Doc] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_DocDes] VARCHAR ( 80 )," & _
                                "    [PdvEvoCdx_trn_internal_respcode] SMALLINT," & _
                                "    [PdvEvoCdx_trn_msg_host] TEXT," & _
                                "    [PdvEvoCdx_trn_reauths] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_id] BIGINT," & _
                                "    [PdvEvoCdx_trn_internal_mer_id] VARCHAR ( 16 )," & _
                                "    [PdvEvoCdx_trn_internal_ter_id] VARCHAR ( 16 )," & _
                                "    [PdvEvoCdx_trn_key] VARCHAR ( 12 )," & _
                                "    [PdvEvoCdx_trn_external_mer_id] VARCHAR ( 16 )," & _
                                "    [PdvEvoCdx_trn_external_ter_id] VARCHAR ( 16 )," & _
                                "    [PdvEvoCdx_trn_pro_id] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_amount] DECIMAL(10,4)," & _
                                "    [PdvEvoCdx_trn_tip_amount] DECIMAL(10,4)," & _
                                "    [PdvEvoCdx_trn_cashback_amount] DECIMAL(10,4)," & _
                                "    [PdvEvoCdx_trn_auth_code] VARCHAR ( 6 )," & _
                                "    [PdvEvoCdx_trn_aco_id] VARCHAR ( 20 )," & _
                                "    [PdvEvoCdx_trn_pro_name] VARCHAR ( 80 )," & _
                                "    [PdvEvoCdx_trn_qty_pay] INT," & _
                                "    [PdvEvoCdx_trn_bat_number_external] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_cardholder_name] VARCHAR ( 100 )," & _
                                "    [PdvEvoCdx_trn_host_date] VARCHAR ( 10 )," & _
                                "    [PdvEvoCdx_trn_host_hour] VARCHAR ( 8 )," & _
                                "    [PdvEvoCdx_trn_type_id] BIGINT," & _
                                "    [PdvEvoCdx_trn_subtype_id] BIGINT," & _
                                "    [PdvEvoCdx_trn_fechaTrans] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_input_mode] INT," & _
                                "    [PdvEvoCdx_mer_legend1] VARCHAR ( 80 )," & _
                                "    [PdvEvoCdx_mer_legend2] VARCHAR ( 80 )," & _
                                "    [PdvEvoCdx_mer_legend3] VARCHAR ( 80 )," & _
                                "    [PdvEvoCdx_trn_pre_type] INT," & _
                                "    [PdvEvoCdx_trn_cur_id1] INT," & _
                                "    [PdvEvoCdx_trn_referencia_1] VARCHAR ( 50 )," & _
                                "    [PdvEvoCdx_trn_referencia_2] VARCHAR ( 50 )," & _
                                "    [PdvEvoCdx_trn_referencia_3] VARCHAR ( 50 )," & _
                                "    [PdvEvoCdx_trn_cur_id] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_fe] INT," & _
                                "    [PdvEvoCdx_trn_AID] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_assembly] VARCHAR ( 30 )," & _
                                "    [PdvEvoCdx_trn_trama] TEXT" & _
                                " );"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()

            End If

            ' Checar y eventualmente agregar trn_string_respuesta a la PdvEvoCdx
            dt = Conn.GetSchema("Columns")
            ' This snapshot is taken after both tables exist. Every column check below uses it,
            ' and each ALTER adds only a column absent from it.
            If dt.Select("COLUMN_NAME = 'PdvEvoCdx_trn_string_respuesta' AND TABLE_NAME = 'PdvEvoCdx'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCdx] " & _
                        "ADD [PdvEvoCdx_trn_string_respuesta] TEXT;"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If

            ' Checar y eventualmente agregar trn_fii a la PdvEvoCdx
            If dt.Select("COLUMN_NAME = 'PdvEvoCdx_trn_fii' AND TABLE_NAME = 'PdvEvoCdx'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCdx] " & _
                        "ADD [PdvEvoCdx_trn_fii] VARCHAR ( 10 );"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If

            ' add a new column in PdvEvoCfg_ to store tunnel timeout
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_TunnelTimeout' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                ' NOT NULL with a default fills existing rows, so the readers can use Field(Of
                ' Integer) and Field(Of Decimal) on these columns without a null check.
                query = "ALTER TABLE [PdvEvoCfg] " & _
                        "ADD [PdvEvoCfg_TunnelTimeout] INT NOT NULL DEFAULT(65000);"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            ' add a new column in PdvEvoCfg_ to store cvm_limit to show legend in 
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_CvmLimit' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCfg] " & _
                        "ADD [PdvEvoCfg_CvmLimit] DECIMAL(10,2) NOT NULL DEFAULT(250.00);"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            ' add a new column in PdvEvoCfg_ to store the debug flag
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_Debug' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCfg] " & _
                        "ADD [PdvEvoCfg_Debug] INT NOT NULL DEFAULT(0);"

                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_CtlsLabel' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                ' WITH VALUES fills existing rows for this nullable column too. The Firma defaults
                ' keep their leading and trailing spaces, which Trim_Datatable preserves.
                query = "ALTER TABLE [PdvEvoCfg] " &
                        "ADD [PdvEvoCfg_CtlsLabel] " &
                        "VARCHAR(20) NULL " &
                        "CONSTRAINT DF_PdvEvoCfg_CtlsLabel DEFAULT('@ctls') WITH VALUES;"
                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_FirmaChip' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCfg] " &
                        "ADD [PdvEvoCfg_FirmaChip] " &
                        "VARCHAR(200) NULL " &
                        "CONSTRAINT DF_PdvEvoCfg_FirmaChip DEFAULT('    AUTORIZADO CON FIRMA ELECTRONICA    ') WITH VALUES;"
                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_FirmaCtls' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCfg] " &
                        "ADD [PdvEvoCfg_FirmaCtls] " &
                        "VARCHAR(200) NULL " &
                        "CONSTRAINT DF_PdvEvoCfg_FirmaCtls DEFAULT('             AUTORIZADO SIN FIRMA             ') WITH VALUES;"
                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If
            If dt.Select("COLUMN_NAME = 'PdvEvoCfg_FirmaNormal' AND TABLE_NAME = 'PdvEvoCfg'").Length = 0 Then
                query = "ALTER TABLE [PdvEvoCfg] " &
                        "ADD [PdvEvoCfg_FirmaNormal] " &
                        "VARCHAR(200) NULL " &
                        "CONSTRAINT DF_PdvEvoCfg_FirmaNormal DEFAULT('FIRMA:______________________________') WITH VALUES;"
                Cmd.CommandText = query
                Cmd.ExecuteNonQuery()
            End If

            Conn.Close()
            Conn.Dispose()
            Return True

        Catch ex As Exception

            LogError(ex.Message, ex, mPos, "RevisarBDPdv")
            Cmd.Dispose()
            Conn.Dispose()

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Obtiene la configuaración de EVO por POS
    ''' de la Base de Datos BDPDV
    ''' </summary>
    ''' <param name="strPOS">Terminal que se va a obtener  </param>
    '''  <returns>JalveTec: Clase con los datos de la configuracion</returns>
    Public Function BradaDexLeerConfiguracionBDPdv(strPOS As String) As JalveTec
        ' If the table check fails, the result has POS "9999". If no row matches, it is a new
        ' object with defaults. If several rows share the POS, the last one wins.
        Dim respuestaConfiguracion As New JalveTec

        Dim dtConfig As New DataTable
        If RevisarBDPdv() Then
            Try
                Dim strQuery As String

                Dim objDataRow As DataRow

                Dim tmpCondicionConfig As JalveTec

                strQuery = "SELECT * from PdvEvoCfg" & " " & "WHERE PdvEvoCfg_POS = @PdvEvoCfg_POS"
                Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                    Using oCmd As New SqlClient.SqlCommand(strQuery, oConn)
                        oCmd.CommandType = Data.CommandType.Text
                        ' A Nothing POS is sent as "", so the parameter always has a value.
                        oCmd.Parameters.Add("@PdvEvoCfg_POS", SqlDbType.VarChar).Value = If(strPOS, String.Empty)
                        Using oDA As New SqlClient.SqlDataAdapter(oCmd)
                            oDA.Fill(dtConfig)
                        End Using

                    End Using

                End Using

                ' Turns NULL text cells into "" and trims them, except the Firma columns. String
                ' fields are therefore never Nothing, and the legends keep their padding.
                dtConfig = Trim_Datatable(dtConfig)

                For Each objDataRow In dtConfig.Rows
                    tmpCondicionConfig = New JalveTec

                    tmpCondicionConfig.Cashback = objDataRow.Field(Of String)("PdvEvoCfg_Cashback")
                    tmpCondicionConfig.Contraseña = objDataRow.Field(Of String)("PdvEvoCfg_Contraseña")
                    tmpCondicionConfig.HTTP_Address = objDataRow.Field(Of String)("PdvEvoCfg_HTTP_Address")
                    tmpCondicionConfig.HTTP_Port = objDataRow.Field(Of String)("PdvEvoCfg_HTTP_Port")
                    tmpCondicionConfig.IP = objDataRow.Field(Of String)("PdvEvoCfg_IP")
                    tmpCondicionConfig.IP_2 = objDataRow.Field(Of String)("PdvEvoCfg_IP_2")
                    tmpCondicionConfig.Llave = objDataRow.Field(Of String)("PdvEvoCfg_Llave")
                    tmpCondicionConfig.NegocioDolares = objDataRow.Field(Of String)("PdvEvoCfg_NegocioDolares")
                    tmpCondicionConfig.NegocioPesos = objDataRow.Field(Of String)("PdvEvoCfg_NegocioPesos")
                    tmpCondicionConfig.POS = objDataRow.Field(Of String)("PdvEvoCfg_POS")
                    tmpCondicionConfig.Puerto = objDataRow.Field(Of String)("PdvEvoCfg_Puerto")
                    tmpCondicionConfig.Puerto_2 = objDataRow.Field(Of String)("PdvEvoCfg_Puerto_2")
                    tmpCondicionConfig.Puerto_Update = objDataRow.Field(Of String)("PdvEvoCfg_Puerto_Update")
                    tmpCondicionConfig.SocketIP = objDataRow.Field(Of String)("PdvEvoCfg_SocketIP")
                    tmpCondicionConfig.SocketPort = objDataRow.Field(Of String)("PdvEvoCfg_SocketPort")
                    tmpCondicionConfig.TerminalCOM = objDataRow.Field(Of String)("PdvEvoCfg_TerminalCOM")
                    tmpCondicionConfig.TerminalDolares = objDataRow.Field(Of String)("PdvEvoCfg_TerminalDolares")
                    tmpCondicionConfig.TerminalPesos = objDataRow.Field(Of String)("PdvEvoCfg_TerminalPesos")
                    tmpCondicionConfig.Timeout = objDataRow.Field(Of String)("PdvEvoCfg_Timeout")
                    tmpCondicionConfig.Usuario = objDataRow.Field(Of String)("PdvEvoCfg_Usuario")
                    ' These read the NOT NULL columns added by RevisarBDPdv.
                    tmpCondicionConfig.TunnelTimeout = objDataRow.Field(Of Integer)("PdvEvoCfg_TunnelTimeout")
                    tmpCondicionConfig.CvmLimit = objDataRow.Field(Of Decimal)("PdvEvoCfg_CvmLimit")
                    tmpCondicionConfig.Debug = (objDataRow.Field(Of Integer)("PdvEvoCfg_Debug"))
                    tmpCondicionConfig.CtlsLabel = objDataRow.Field(Of String)("PdvEvoCfg_CtlsLabel")
                    tmpCondicionConfig.FirmaChip = objDataRow.Field(Of String)("PdvEvoCfg_FirmaChip")
                    tmpCondicionConfig.FirmaCtls = objDataRow.Field(Of String)("PdvEvoCfg_FirmaCtls")
                    tmpCondicionConfig.FirmaNormal = objDataRow.Field(Of String)("PdvEvoCfg_FirmaNormal")

                    ' Assigned only after every field is read, so an error mid-row leaves the
                    ' earlier result in place.
                    respuestaConfiguracion = tmpCondicionConfig
                Next objDataRow

            Catch ex As Exception

                LogError(ex.Message, ex, mPos, "BradaDexLeerConfiguracionBDPdv")
            End Try
        Else
            Dim tmpCondicionConfig As New JalveTec

            tmpCondicionConfig.POS = "9999"
            respuestaConfiguracion = tmpCondicionConfig
        End If

        Return respuestaConfiguracion

    End Function

    ''' <summary>
    ''' Obtiene todas las configuaraciones de EVO 
    ''' de la Base de Datos BDPDV
    ''' </summary>
    ''' <returns>List[JalveTec]: Lista de todas las configuraciones grabadas </returns>
    Public Function BradaDexLeerConfiguracionesBDPdv() As List(Of JalveTec)
        Dim respuestaConfiguraciones As New List(Of JalveTec)

        Dim dtConfig As New DataTable
        Dim tmpCondicionConfig As JalveTec

        ' Same rules as the single-POS reader. The fallback list holds one entry with POS "9999".
        If RevisarBDPdv() Then
            Try
                Dim strQuery As String

                ' Se crea un objeto de tipo DataRo que sera donde se ira almacenando cada registro
                ' cuando lea el Data Table 
                Dim objDataRow As DataRow

                strQuery = "SELECT * from PdvEvoCfg ORDER BY" & " " & "PdvEvoCfg_POS ASC"
                Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                    Using oCmd As New SqlClient.SqlCommand(strQuery, oConn)
                        oCmd.CommandType = Data.CommandType.Text
                        Using oDA As New SqlClient.SqlDataAdapter(oCmd)
                            oDA.Fill(dtConfig)
                        End Using

                    End Using

                End Using

                dtConfig = Trim_Datatable(dtConfig)

                'Se hace un foreach por el datatable
                For Each objDataRow In dtConfig.Rows
                    tmpCondicionConfig = New JalveTec

                    tmpCondicionConfig.Cashback = objDataRow.Field(Of String)("PdvEvoCfg_Cashback")
                    tmpCondicionConfig.Contraseña = objDataRow.Field(Of String)("PdvEvoCfg_Contraseña")
                    tmpCondicionConfig.HTTP_Address = objDataRow.Field(Of String)("PdvEvoCfg_HTTP_Address")
                    tmpCondicionConfig.HTTP_Port = objDataRow.Field(Of String)("PdvEvoCfg_HTTP_Port")
                    tmpCondicionConfig.IP = objDataRow.Field(Of String)("PdvEvoCfg_IP")
                    tmpCondicionConfig.IP_2 = objDataRow.Field(Of String)("PdvEvoCfg_IP_2")
                    tmpCondicionConfig.Llave = objDataRow.Field(Of String)("PdvEvoCfg_Llave")
                    tmpCondicionConfig.NegocioDolares = objDataRow.Field(Of String)("PdvEvoCfg_NegocioDolares")
                    tmpCondicionConfig.NegocioPesos = objDataRow.Field(Of String)("PdvEvoCfg_NegocioPesos")
                    tmpCondicionConfig.POS = objDataRow.Field(Of String)("PdvEvoCfg_POS")
                    tmpCondicionConfig.Puerto = objDataRow.Field(Of String)("PdvEvoCfg_Puerto")
                    tmpCondicionConfig.Puerto_2 = objDataRow.Field(Of String)("PdvEvoCfg_Puerto_2")
                    tmpCondicionConfig.Puerto_Update = objDataRow.Field(Of String)("PdvEvoCfg_Puerto_Update")
                    tmpCondicionConfig.SocketIP = objDataRow.Field(Of String)("PdvEvoCfg_SocketIP")
                    tmpCondicionConfig.SocketPort = objDataRow.Field(Of String)("PdvEvoCfg_SocketPort")
                    tmpCondicionConfig.TerminalCOM = objDataRow.Field(Of String)("PdvEvoCfg_TerminalCOM")
                    tmpCondicionConfig.TerminalDolares = objDataRow.Field(Of String)("PdvEvoCfg_TerminalDolares")
                    tmpCondicionConfig.TerminalPesos = objDataRow.Field(Of String)("PdvEvoCfg_TerminalPesos")
                    tmpCondicionConfig.Timeout = objDataRow.Field(Of String)("PdvEvoCfg_Timeout")
                    tmpCondicionConfig.Usuario = objDataRow.Field(Of String)("PdvEvoCfg_Usuario")
                    tmpCondicionConfig.TunnelTimeout = objDataRow.Field(Of Integer)("PdvEvoCfg_TunnelTimeout")
                    tmpCondicionConfig.CvmLimit = objDataRow.Field(Of Decimal)("PdvEvoCfg_CvmLimit")
                    tmpCondicionConfig.Debug = (objDataRow.Field(Of Integer)("PdvEvoCfg_Debug"))
                    tmpCondicionConfig.CtlsLabel = objDataRow.Field(Of String)("PdvEvoCfg_CtlsLabel")
                    tmpCondicionConfig.FirmaChip = objDataRow.Field(Of String)("PdvEvoCfg_FirmaChip")
                    tmpCondicionConfig.FirmaCtls = objDataRow.Field(Of String)("PdvEvoCfg_FirmaCtls")
                    tmpCondicionConfig.FirmaNormal = objDataRow.Field(Of String)("PdvEvoCfg_FirmaNormal")

                    respuestaConfiguraciones.Add(tmpCondicionConfig)
                Next objDataRow

            Catch ex As Exception

                LogError(ex.Message, ex, mPos, "BradaDexLeerConfiguracionesBDPdv")
            End Try
        Else
            Dim tmpCondicionConfig2 As New JalveTec

            tmpCondicionConfig2.POS = "9999"
            respuestaConfiguraciones.Add(tmpCondicionConfig2)
        End If

        Return respuestaConfiguraciones

    End Function

    ''' <summary>
    ''' Graba la configuraciones EVO por POS
    ''' en la base de datos BDPdv
    ''' </summary>
    ''' <param name="stPOS">Terminal a grabar la configuracion</param>
    ''' <param name="config">Configuraciones del POS</param>
    ''' <returns></returns>
    Public Function BradaDexGrabarConfiguracionBDPdv(stPOS As String, config As JalveTec) As Boolean
        ' Upsert by POS: SELECT 1 after an insert, 0 after an update. CtlsLabel and the Firma
        ' columns are not written; an insert gets their column defaults and an update keeps the
        ' stored text.
        Try
            Dim resultado As Integer

            ' The return value is ignored. If the table check fails, the command itself fails and
            ' the method returns False.
            RevisarBDPdv()

            Dim strQuery As String

            strQuery = "IF NOT EXISTS (SELECT * FROM PdvEvoCfg WHERE PdvEvoCfg_POS = @PdvEvoCfg_POS) " &
                            "BEGIN " &
                                "INSERT INTO PdvEvoCfg " &
                                "(PdvEvoCfg_POS, " &
                                "PdvEvoCfg_IP, " &
                                "PdvEvoCfg_Puerto, " &
                                "PdvEvoCfg_Timeout, " &
                                "PdvEvoCfg_Llave, " &
                                "PdvEvoCfg_NegocioPesos, " &
                                "PdvEvoCfg_NegocioDolares, " &
                                "PdvEvoCfg_TerminalPesos, " &
                                "PdvEvoCfg_TerminalDolares, " &
                                "PdvEvoCfg_SocketIP, " &
                                "PdvEvoCfg_SocketPort, " &
                                "PdvEvoCfg_HTTP_Address, " &
                                "PdvEvoCfg_HTTP_Port, " &
                                "PdvEvoCfg_TerminalCOM, " &
                                "PdvEvoCfg_Cashback, " &
                                "PdvEvoCfg_Puerto_Update, " &
                                "PdvEvoCfg_IP_2, " &
                                "PdvEvoCfg_Puerto_2, " &
                                "PdvEvoCfg_Usuario, " &
                                "PdvEvoCfg_Contraseña, " &
                                "PdvEvoCfg_TunnelTimeout, " &
                                "PdvEvoCfg_CvmLimit, " &
                                "PdvEvoCfg_Debug)" &
                                "VALUES (" &
                                "@PdvEvoCfg_POS, " &
                                "@PdvEvoCfg_IP, " &
                                "@PdvEvoCfg_Puerto, " &
                                "@PdvEvoCfg_Timeout, " &
                                "@PdvEvoCfg_Llave, " &
                                "@PdvEvoCfg_NegocioPesos, " &
                                "@PdvEvoCfg_NegocioDolares, " &
                                "@PdvEvoCfg_TerminalPesos, " &
                                "@PdvEvoCfg_TerminalDolares, " &
                                "@PdvEvoCfg_SocketIP, " &
                                "@PdvEvoCfg_SocketPort, " &
                                "@PdvEvoCfg_HTTP_Address, " &
                                "@PdvEvoCfg_HTTP_Port, " &
                                "@PdvEvoCfg_TerminalCOM, " &
                                "@PdvEvoCfg_Cashback, " &
                                "@PdvEvoCfg_Puerto_Update, " &
                                "@PdvEvoCfg_IP_2, " &
                                "@PdvEvoCfg_Puerto_2, " &
                                "@PdvEvoCfg_Usuario, " &
                                "@PdvEvoCfg_Contraseña, " &
                                "@PdvEvoCfg_TunnelTimeout, " &
                                "@PdvEvoCfg_CvmLimit, " &
                                "@PdvEvoCfg_Debug);" &
                                "SELECT 1; " &
                            "END " &
                            "ELSE " &
                            "BEGIN " &
                                "UPDATE PdvEvoCfg Set " &
                                    "PdvEvoCfg_POS = @PdvEvoCfg_POS, " &
                                    "PdvEvoCfg_IP = @PdvEvoCfg_IP, " &
                                    "PdvEvoCfg_Puerto = @PdvEvoCfg_Puerto, " &
                                    "PdvEvoCfg_Timeout = @PdvEvoCfg_Timeout, " &
                                    "PdvEvoCfg_Llave = @PdvEvoCfg_Llave, " &
                                    "PdvEvoCfg_NegocioPesos = @PdvEvoCfg_NegocioPesos, " &
                                    "PdvEvoCfg_NegocioDolares = @PdvEvoCfg_NegocioDolares, " &
                                    "PdvEvoCfg_TerminalPesos = @PdvEvoCfg_TerminalPesos, " &
                                    "PdvEvoCfg_TerminalDolares = @PdvEvoCfg_TerminalDolares, " &
                                    "PdvEvoCfg_SocketIP = @PdvEvoCfg_SocketIP, " &
                                    "PdvEvoCfg_SocketPort = @PdvEvoCfg_SocketPort, " &
                                    "PdvEvoCfg_HTTP_Address = @PdvEvoCfg_HTTP_Address, " &
                                    "PdvEvoCfg_HTTP_Port = @PdvEvoCfg_HTTP_Port, " &
                                    "PdvEvoCfg_TerminalCOM = @PdvEvoCfg_TerminalCOM, " &
                                    "PdvEvoCfg_Cashback = @PdvEvoCfg_Cashback, " &
                                    "PdvEvoCfg_Puerto_Update = @PdvEvoCfg_Puerto_Update, " &
                                    "PdvEvoCfg_IP_2 = @PdvEvoCfg_IP_2, " &
                                    "PdvEvoCfg_Puerto_2 = @PdvEvoCfg_Puerto_2, " &
                                    "PdvEvoCfg_Usuario = @PdvEvoCfg_Usuario, " &
                                    "PdvEvoCfg_Contraseña = @PdvEvoCfg_Contraseña, " &
                                    "PdvEvoCfg_TunnelTimeout = @PdvEvoCfg_TunnelTimeout, " &
                                    "PdvEvoCfg_CvmLimit = @PdvEvoCfg_CvmLimit, " &
                                    "PdvEvoCfg_Debug = @PdvEvoCfg_Debug " &
                                    "WHERE PdvEvoCfg_POS = @PdvEvoCfg_POS; " &
                                    "SELECT 0; " &
                            "END"
            Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                Using oCmd As New SqlClient.SqlCommand()
                    With oCmd
                        .Connection = oConn
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                        ' Every string property must be non-Nothing. SqlClient rejects a parameter
                        ' whose Value is Nothing as not supplied, and the method then returns
                        ' False.
                        .Parameters.Add("@PdvEvoCfg_Cashback", SqlDbType.VarChar).Value = config.Cashback
                        .Parameters.Add("@PdvEvoCfg_Contraseña", SqlDbType.VarChar).Value = config.Contraseña
                        .Parameters.Add("@PdvEvoCfg_HTTP_Address", SqlDbType.VarChar).Value = config.HTTP_Address
                        .Parameters.Add("@PdvEvoCfg_HTTP_Port", SqlDbType.VarChar).Value = config.HTTP_Port
                        .Parameters.Add("@PdvEvoCfg_IP", SqlDbType.VarChar).Value = config.IP
                        .Parameters.Add("@PdvEvoCfg_IP_2", SqlDbType.VarChar).Value = config.IP_2
                        .Parameters.Add("@PdvEvoCfg_Llave", SqlDbType.VarChar).Value = config.Llave
                        .Parameters.Add("@PdvEvoCfg_NegocioDolares", SqlDbType.VarChar).Value = config.NegocioDolares
                        .Parameters.Add("@PdvEvoCfg_NegocioPesos", SqlDbType.VarChar).Value = config.NegocioPesos
                        ' The row key comes from stPOS, not config.POS.
                        .Parameters.Add("@PdvEvoCfg_POS", SqlDbType.VarChar).Value = stPOS
                        .Parameters.Add("@PdvEvoCfg_Puerto", SqlDbType.VarChar).Value = config.Puerto
                        .Parameters.Add("@PdvEvoCfg_Puerto_2", SqlDbType.VarChar).Value = config.Puerto_2
                        .Parameters.Add("@PdvEvoCfg_Puerto_Update", SqlDbType.VarChar).Value = config.Puerto_Update
                        .Parameters.Add("@PdvEvoCfg_SocketIP", SqlDbType.VarChar).Value = config.SocketIP
                        .Parameters.Add("@PdvEvoCfg_SocketPort", SqlDbType.VarChar).Value = config.SocketPort
                        .Parameters.Add("@PdvEvoCfg_TerminalCOM", SqlDbType.VarChar).Value = config.TerminalCOM
                        .Parameters.Add("@PdvEvoCfg_TerminalDolares", SqlDbType.VarChar).Value = config.TerminalDolares
                        .Parameters.Add("@PdvEvoCfg_TerminalPesos", SqlDbType.VarChar).Value = config.TerminalPesos
                        .Parameters.Add("@PdvEvoCfg_Timeout", SqlDbType.VarChar).Value = config.Timeout
                        .Parameters.Add("@PdvEvoCfg_Usuario", SqlDbType.VarChar).Value = config.Usuario
                        .Parameters.Add("@PdvEvoCfg_TunnelTimeout", SqlDbType.Int).Value = config.TunnelTimeout
                        .Parameters.Add("@PdvEvoCfg_CvmLimit", SqlDbType.Decimal).Value = config.CvmLimit
                        .Parameters.Add("@PdvEvoCfg_Debug", SqlDbType.Int).Value = config.Debug

                    End With

                    oConn.Open()
                    ' The 1 or 0 from the batch is converted to Integer.
                    resultado = oCmd.ExecuteScalar()
                    oCmd.Parameters.Clear()
                    If resultado = 0 Then
                        'Mensaje que se actulizo el registro
                    End If

                End Using
            End Using

            Return True
        Catch ex As Exception
            LogError(ex.Message, ex, mPos, "BradaDexGrabarConfiguracionBDPdv")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Graba la respuesta de una transacion 
    ''' en la base de datos BDPdv
    ''' </summary>
    ''' <param name="respEvo">Respuesta de la transaccion del servicio</param>
    ''' <param name="stPos">POS</param>
    ''' <param name="stCajero">Nombre del cajero</param>
    ''' <param name="intNoSeguimiento">No de seguimiento de la transacción</param>
    ''' <param name="stCuenta">No de la cuenta </param>
    ''' <param name="inCtaPtr">No de cuenta </param>
    ''' <param name="inFolio">Folio del Ticket  </param>
    ''' <remarks> Esta funcion se creo para que no siempre tengamos que llenar la respuesta de la transaccion y sea mas facil el llenado</remarks>

    Public Function BradaDexGrabarTransaccionBDPdv(respEvo As TelmeDorRespuestaTransaccion, stPos As String, stCajero As String,
                                  Optional intNoSeguimiento As Long = 0,
                                  Optional stCuenta As String = "",
                                  Optional inCtaPtr As Integer = 0,
                                  Optional inFolio As Integer = 0)

        ' Inserts one PdvEvoCdx row, then copies fields of respEvo into module-level receipt
        ' variables whether or not the insert worked. Callers read those variables after the call.
        Dim resultado As Boolean

        Try
            ' Return value ignored; a failed check shows up as a failed insert.
            RevisarBDPdv()
            Dim strQuery As String

            ' Sales and reprints store the trn_id returned by the relay as the tracking number.
            ' Cancellations keep the original id passed in.
            If respEvo.documento = "T060S000" Or respEvo.documento = "PRINT" Then
                intNoSeguimiento = respEvo.trn_id
            End If

            'Asignacion de los valore al query 
            strQuery = "INSERT INTO PdvEvoCdx ( " &
            "PdvEvoCdx_CtaPtr, " &
            "PdvEvoCdx_POS, " &
            "PdvEvoCdx_Cajero, " &
            "PdvEvoCdx_Cuenta, " &
            "PdvEvoCdx_Folio, " &
            "PdvEvoCdx_NoSeguimiento, " &
            "PdvEvoCdx_Fec, " &
            "PdvEvoCdx_trn_internal_respcode, " &
            "PdvEvoCdx_trn_msg_host, " &
            "PdvEvoCdx_trn_reauths, " &
            "PdvEvoCdx_trn_id, " &
            "PdvEvoCdx_trn_internal_ter_id, " &
            "PdvEvoCdx_trn_key, " &
            "PdvEvoCdx_trn_external_mer_id, " &
            "PdvEvoCdx_trn_external_ter_id, " &
            "PdvEvoCdx_trn_pro_id, " &
            "PdvEvoCdx_trn_amount, " &
            "PdvEvoCdx_trn_tip_amount, " &
            "PdvEvoCdx_trn_cashback_amount, " &
            "PdvEvoCdx_trn_auth_code, " &
            "PdvEvoCdx_trn_aco_id, " &
            "PdvEvoCdx_trn_pro_name, " &
            "PdvEvoCdx_trn_qty_pay, " &
            "PdvEvoCdx_trn_bat_number_external, " &
            "PdvEvoCdx_trn_cardholder_name, " &
            "PdvEvoCdx_trn_host_date, " &
            "PdvEvoCdx_trn_host_hour, " &
            "PdvEvoCdx_trn_fechaTrans, " &
            "PdvEvoCdx_trn_input_mode, " &
            "PdvEvoCdx_mer_legend1, " &
            "PdvEvoCdx_mer_legend2, " &
            "PdvEvoCdx_mer_legend3, " &
            "PdvEvoCdx_trn_pre_type, " &
            "PdvEvoCdx_trn_cur_id1, " &
            "PdvEvoCdx_trn_referencia_1, " &
            "PdvEvoCdx_trn_referencia_2, " &
            "PdvEvoCdx_trn_referencia_3, " &
            "PdvEvoCdx_trn_cur_id, " &
            "PdvEvoCdx_trn_fe, " &
            "PdvEvoCdx_trn_AID, " &
            "PdvEvoCdx_trn_assembly, " &
            "PdvEvoCdx_trn_trama, " &
            "PdvEvoCdx_trn_string_respuesta, " &
            "PdvEvoCdx_Doc, " &
            "PdvEvoCdx_DocDes, " &
            "PdvEvoCdx_trn_fii " &
            ") VALUES ( " &
            "@PdvEvoCdx_CtaPtr, " &
            "@PdvEvoCdx_POS, " &
            "@PdvEvoCdx_Cajero, " &
            "@PdvEvoCdx_Cuenta, " &
            "@PdvEvoCdx_Folio, " &
            "@PdvEvoCdx_NoSeguimiento, " &
            "@PdvEvoCdx_Fec, " &
            "@PdvEvoCdx_trn_internal_respcode, " &
            "@PdvEvoCdx_trn_msg_host, " &
            "@PdvEvoCdx_trn_reauths, " &
            "@PdvEvoCdx_trn_id, " &
            "@PdvEvoCdx_trn_internal_ter_id, " &
            "@PdvEvoCdx_trn_key, " &
            "@PdvEvoCdx_trn_external_mer_id, " &
            "@PdvEvoCdx_trn_external_ter_id, " &
            "@PdvEvoCdx_trn_pro_id, " &
            "@PdvEvoCdx_trn_amount, " &
            "@PdvEvoCdx_trn_tip_amount, " &
            "@PdvEvoCdx_trn_cashback_amount, " &
            "@PdvEvoCdx_trn_auth_code, " &
            "@PdvEvoCdx_trn_aco_id, " &
            "@PdvEvoCdx_trn_pro_name, " &
            "@PdvEvoCdx_trn_qty_pay, " &
            "@PdvEvoCdx_trn_bat_number_external, " &
            "@PdvEvoCdx_trn_cardholder_name, " &
            "@PdvEvoCdx_trn_host_date, " &
            "@PdvEvoCdx_trn_host_hour, " &
            "@PdvEvoCdx_trn_fechaTrans, " &
            "@PdvEvoCdx_trn_input_mode, " &
            "@PdvEvoCdx_mer_legend1, " &
            "@PdvEvoCdx_mer_legend2, " &
            "@PdvEvoCdx_mer_legend3, " &
            "@PdvEvoCdx_trn_pre_type, " &
            "@PdvEvoCdx_trn_cur_id1, " &
            "@PdvEvoCdx_trn_referencia_1, " &
            "@PdvEvoCdx_trn_referencia_2, " &
            "@PdvEvoCdx_trn_referencia_3, " &
            "@PdvEvoCdx_trn_cur_id, " &
            "@PdvEvoCdx_trn_fe, " &
            "@PdvEvoCdx_trn_AID, " &
            "@PdvEvoCdx_trn_assembly, " &
            "@PdvEvoCdx_trn_trama, " &
            "@PdvEvoCdx_trn_string_respuesta, " &
            "@PdvEvoCdx_Doc, " &
            "@PdvEvoCdx_DocDes, " &
            "@PdvEvoCdx_trn_fii " &
            ")"


            Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                Using oCmd As New SqlClient.SqlCommand()

                    With oCmd
                        .Connection = oConn
                        .CommandType = CommandType.Text
                        .CommandText = strQuery

                        .Parameters.Add("@PdvEvoCdx_CtaPtr", SqlDbType.Int).Value = inCtaPtr
                        .Parameters.Add("@PdvEvoCdx_Folio", SqlDbType.Int).Value = inFolio
                        .Parameters.Add("@PdvEvoCdx_Doc", SqlDbType.VarChar).Value = respEvo.documento
                        .Parameters.Add("@PdvEvoCdx_DocDes", SqlDbType.VarChar).Value = respEvo.documentoDesc

                        .Parameters.Add("@PdvEvoCdx_POS", SqlDbType.VarChar).Value = stPos
                        .Parameters.Add("@PdvEvoCdx_Cajero", SqlDbType.VarChar).Value = stCajero
                        .Parameters.Add("@PdvEvoCdx_Cuenta", SqlDbType.VarChar).Value = stCuenta

                        .Parameters.Add("@PdvEvoCdx_NoSeguimiento", SqlDbType.BigInt).Value = intNoSeguimiento
                        ' DateTime.Now from the local clock is used instead of the column default.
                        .Parameters.Add("@PdvEvoCdx_Fec", SqlDbType.DateTime).Value = DateTime.Now


                        .Parameters.Add("@PdvEvoCdx_mer_legend1", SqlDbType.VarChar).Value = respEvo.mer_legend1
                        .Parameters.Add("@PdvEvoCdx_mer_legend2", SqlDbType.VarChar).Value = respEvo.mer_legend2
                        .Parameters.Add("@PdvEvoCdx_mer_legend3", SqlDbType.VarChar).Value = respEvo.mer_legend3
                        .Parameters.Add("@PdvEvoCdx_trn_aco_id", SqlDbType.VarChar).Value = respEvo.trn_aco_id
                        ' DECIMAL(10,4) holds at most 999999.9999. A larger amount fails the
                        ' insert, which is logged and returns False.
                        .Parameters.Add("@PdvEvoCdx_trn_amount", SqlDbType.Decimal).Value = respEvo.trn_amount
                        .Parameters.Add("@PdvEvoCdx_trn_auth_code", SqlDbType.VarChar).Value = respEvo.trn_auth_code
                        .Parameters.Add("@PdvEvoCdx_trn_bat_number_external", SqlDbType.VarChar).Value = respEvo.trn_bat_number_external
                        .Parameters.Add("@PdvEvoCdx_trn_cardholder_name", SqlDbType.VarChar).Value = respEvo.trn_cardholder_name
                        .Parameters.Add("@PdvEvoCdx_trn_cashback_amount", SqlDbType.Decimal).Value = respEvo.trn_cashback_amount
                        .Parameters.Add("@PdvEvoCdx_trn_cur_id1", SqlDbType.Int).Value = respEvo.trn_cur_id1
                        .Parameters.Add("@PdvEvoCdx_trn_external_mer_id", SqlDbType.VarChar).Value = respEvo.trn_external_mer_id
                        .Parameters.Add("@PdvEvoCdx_trn_external_ter_id", SqlDbType.VarChar).Value = respEvo.trn_external_ter_id
                        .Parameters.Add("@PdvEvoCdx_trn_fechaTrans", SqlDbType.VarChar).Value = respEvo.trn_fechaTrans
                        .Parameters.Add("@PdvEvoCdx_trn_host_date", SqlDbType.VarChar).Value = respEvo.trn_host_date
                        .Parameters.Add("@PdvEvoCdx_trn_host_hour", SqlDbType.VarChar).Value = respEvo.trn_host_hour
                        .Parameters.Add("@PdvEvoCdx_trn_type_id", SqlDbType.BigInt).Value = respEvo.trn_type_id
                        .Parameters.Add("@PdvEvoCdx_trn_subtype_id", SqlDbType.BigInt).Value = respEvo.trn_subtype_id
                        .Parameters.Add("@PdvEvoCdx_trn_id", SqlDbType.BigInt).Value = respEvo.trn_id
                        .Parameters.Add("@PdvEvoCdx_trn_input_mode", SqlDbType.Int).Value = respEvo.trn_input_mode
                        ' The column is SMALLINT, so a code outside -32768..32767 fails the
                        ' insert.
                        .Parameters.Add("@PdvEvoCdx_trn_internal_respcode", SqlDbType.SmallInt).Value = respEvo.trn_internal_respcode
                        .Parameters.Add("@PdvEvoCdx_trn_internal_mer_id", SqlDbType.VarChar).Value = respEvo.trn_internal_mer_id
                        .Parameters.Add("@PdvEvoCdx_trn_internal_ter_id", SqlDbType.VarChar).Value = respEvo.trn_internal_ter_id
                        .Parameters.Add("@PdvEvoCdx_trn_key", SqlDbType.VarChar).Value = respEvo.trn_key
                        .Parameters.Add("@PdvEvoCdx_trn_msg_host", SqlDbType.Text).Value = respEvo.trn_msg_host
                        .Parameters.Add("@PdvEvoCdx_trn_pre_type", SqlDbType.Int).Value = respEvo.trn_pre_type
                        .Parameters.Add("@PdvEvoCdx_trn_pro_id", SqlDbType.VarChar).Value = respEvo.trn_pro_id
                        .Parameters.Add("@PdvEvoCdx_trn_pro_name", SqlDbType.VarChar).Value = respEvo.trn_pro_name
                        .Parameters.Add("@PdvEvoCdx_trn_qty_pay", SqlDbType.Int).Value = respEvo.trn_qty_pay
                        .Parameters.Add("@PdvEvoCdx_trn_reauths", SqlDbType.VarChar).Value = respEvo.trn_reauths
                        .Parameters.Add("@PdvEvoCdx_trn_string_respuesta", SqlDbType.Text).Value = respEvo.trn_string_respuesta
                        .Parameters.Add("@PdvEvoCdx_trn_tip_amount", SqlDbType.Decimal).Value = respEvo.trn_tip_amount
                        .Parameters.Add("@PdvEvoCdx_trn_trama", SqlDbType.Text).Value = respEvo.trn_trama
                        .Parameters.Add("@PdvEvoCdx_trn_referencia_1", SqlDbType.Text).Value = respEvo.trn_referencia_1
                        .Parameters.Add("@PdvEvoCdx_trn_referencia_2", SqlDbType.Text).Value = respEvo.trn_referencia_2
                        .Parameters.Add("@PdvEvoCdx_trn_referencia_3", SqlDbType.Text).Value = respEvo.trn_referencia_3
                        .Parameters.Add("@PdvEvoCdx_trn_cur_id", SqlDbType.Text).Value = respEvo.trn_cur_id
                        .Parameters.Add("@PdvEvoCdx_trn_fe", SqlDbType.Int).Value = respEvo.trn_fe
                        .Parameters.Add("@PdvEvoCdx_trn_AID", SqlDbType.Text).Value = respEvo.trn_AID
                        .Parameters.Add("@PdvEvoCdx_trn_assembly", SqlDbType.Text).Value = respEvo.trn_assembly
                        .Parameters.Add("@PdvEvoCdx_trn_fii", SqlDbType.Text).Value = respEvo.trn_fii
                    End With

                    oConn.Open()
                    oCmd.ExecuteNonQuery()
                    oCmd.Parameters.Clear()


                End Using
            End Using

            resultado = True
        Catch ex As Exception
            LogError(ex.Message, ex, mPos, "BradaDexGrabarTransaccionBDPdv")

            resultado = False
        End Try

        ' Each copy has its own Try, so one failed conversion does not stop the rest.
        Try

            mNumTc = respEvo.trn_aco_id

        Catch ex As Exception

            mNumTc = ""

        End Try

        ' Masks from the left up to the first '*'. Example: "123456******7890" becomes
        ' "************7890". Text with no '*' is masked entirely, and text starting with '*' is
        ' left as is.
        For i = 1 To Len(mNumTc)

            If (Mid(mNumTc, i, 1) = "*") Then

                Exit For

            Else

                ' The Mid statement replaces one character in place, so the length is unchanged.
                Mid(mNumTc, i, 1) = "*"

            End If

        Next i

        Try

            mCodAut = respEvo.trn_auth_code

        Catch ex As Exception

            mCodAut = ""

        End Try

        Try

            mNomTc = respEvo.trn_cardholder_name

        Catch ex As Exception

            mNomTc = ""

        End Try

        Try

            mNomBco = respEvo.trn_pro_name

        Catch ex As Exception

            mNomBco = ""

        End Try

        Try

            ' The amount printed is the sale plus the tip.
            mdecImpTc = respEvo.trn_amount + respEvo.trn_tip_amount

        Catch ex As Exception

            mdecImpTc = 0

        End Try

        Try

            mdecAmtTc = respEvo.trn_amount

        Catch ex As Exception

            mdecAmtTc = 0

        End Try

        Try

            mdecTipTc = respEvo.trn_tip_amount

        Catch ex As Exception

            mdecTipTc = 0

        End Try

        Try

            mNeg_Leyend1 = respEvo.mer_legend1

        Catch ex As Exception

            mNeg_Leyend1 = ""

        End Try

        Try

            mDirCom_Leyend2 = respEvo.mer_legend2

        Catch ex As Exception

            mDirCom_Leyend2 = ""

        End Try

        Try

            mDirCom2_Leyend3 = respEvo.mer_legend3

        Catch ex As Exception

            mDirCom2_Leyend3 = ""

        End Try

        Try

            mNeg_Id = respEvo.trn_external_mer_id

        Catch ex As Exception

            mNeg_Id = ""

        End Try

        Try

            mTer_id = respEvo.trn_external_ter_id

        Catch ex As Exception

            mTer_id = ""

        End Try

        Try

            mFec_Host = respEvo.trn_host_date & " " & respEvo.trn_host_hour

        Catch ex As Exception

            mFec_Host = ""

        End Try

        Try

            mLab_label = respEvo.trn_label

        Catch ex As Exception

            mLab_label = ""

        End Try

        Try

            mCre_aprnam = respEvo.trn_aprnam

        Catch ex As Exception

            mCre_aprnam = ""

        End Try

        Try

            mArqc_arqc = respEvo.trn_emv_cryptogram

        Catch ex As Exception

            mArqc_arqc = ""

        End Try

        Try

            mAid_aid = respEvo.trn_AID

        Catch ex As Exception

            mAid_aid = ""

        End Try

        Try

            mSeg = respEvo.trn_id

        Catch ex As Exception

            mSeg = ""

        End Try

        Try

            mComNor = respEvo.trn_qty_pay

        Catch ex As Exception

            mComNor = ""

        End Try
        Try

            mTerInt = respEvo.trn_internal_ter_id

        Catch ex As Exception

            mTerInt = ""

        End Try
        Try

            mTrnFe = respEvo.trn_fe

        Catch ex As Exception

            mTrnFe = 0

        End Try
        Try

            ' Same source as mTerInt.
            mintTerId = respEvo.trn_internal_ter_id

        Catch ex As Exception

            mintTerId = ""

        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Actualiza el Folio de la transaccion 
    ''' </summary>
    ''' <param name="inPtr">No de ptr a actulizar </param>
    ''' <param name="inFolio">Folio del Ticket  </param>
    ''' <returns></returns>
    Public Function BradaDexActualizaFolioTransaccionBDPdv(inPtr As Integer, inFolio As Integer)
        Try
            RevisarBDPdv()

            Dim strQuery As String

            ' Updates every row with this CtaPtr, including failed attempts and other documents
            ' for the same account pointer.
            strQuery = "UPDATE PdvEvoCdx SET PdvEvoCdx_Folio = @PdvEvoCdx_Folio WHERE PdvEvoCdx_CtaPtr = @PdvEvoCdx_CtaPtr "


            Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                Using oCmd As New SqlClient.SqlCommand()

                    With oCmd
                        .Connection = oConn
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                        .Parameters.Add("@PdvEvoCdx_CtaPtr", SqlDbType.Int).Value = inPtr
                        .Parameters.Add("@PdvEvoCdx_Folio", SqlDbType.Int).Value = inFolio
                    End With

                    oConn.Open()
                    oCmd.ExecuteNonQuery()
                    oCmd.Parameters.Clear()

                End Using
            End Using

            Return True
        Catch ex As Exception
            LogError(ex.Message, ex, mPos, "BradaDexActualizaFolioTransaccionBDPdv")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obtiene las transacciones de la Base de Datos BDPdv
    ''' </summary>
    ''' <returns>DataTable: Todas las transacciones grabadas </returns>
    Public Function BradaDexLeerEvoCdxBDPdv() As DataTable
        Dim dt As New DataTable

        If RevisarBDPdv() Then
            Try
                Dim strQuery As String

                strQuery = "SELECT * from PdvEvoCdx" & " " & "ORDER BY PdvEvoCdx_Id ASC"
                Using oConn As New SqlClient.SqlConnection(modStrCnnBDPdv)
                    Using oCmd As New SqlClient.SqlCommand(strQuery, oConn)
                        oCmd.CommandType = Data.CommandType.Text
                        Using oDA As New SqlClient.SqlDataAdapter(oCmd)
                            oDA.Fill(dt)
                        End Using

                    End Using

                End Using

                ' Strips the prefix: "PdvEvoCdx_trn_id" becomes "trn_id" and "PdvEvoCdx_id"
                ' becomes "id". If the table check fails, the table comes back empty.
                dt = Trim_Datatable(dt, True, "PdvEvoCdx_")


            Catch ex As Exception

                LogError(ex.Message, ex, mPos, "BradaDexLeerEvoCdxBDPdv")

            End Try
        End If
        Return dt

    End Function

    ''' <summary>
    ''' Trim a el datatable
    ''' </summary>
    ''' <param name="dt">Datatable al que se le hara el trim</param>
    ''' <param name="trm">Parametro de si se le quita el prefijo a cada una de las columnas</param>
    ''' <param name="trimString">Prefijo a eliminar de las columnas</param>
    ''' <returns></returns>

    Friend Function Trim_Datatable(ByVal dt As DataTable, Optional ByVal trm As Boolean = False, Optional ByVal trimString As String = "") As DataTable

        ' Si no hay datatable no hacemos nada, regresamos por donde llego
        If dt Is Nothing Then
            Return Nothing
        End If

        ' Maneja valores nulos. 
        ' Para que no tengamos problemas al comparar
        If trimString Is Nothing Then
            trimString = ""
        Else
            trimString = trimString.Trim()
        End If

        ' The prefix is removed only at the start and case-insensitively. A name equal to the
        ' prefix, or one whose stripped form already exists, is left unchanged.
        If trm AndAlso trimString <> "" Then


            For Each column As DataColumn In dt.Columns
                Dim name As String = column.ColumnName
                If name.Length > trimString.Length AndAlso _
                 name.ToLower().StartsWith(trimString.ToLower()) Then
                    Dim stripped As String = name.Substring(trimString.Length)
                    If stripped.Length > 0 AndAlso Not dt.Columns.Contains(stripped) Then
                        column.ColumnName = stripped
                    End If
                End If
            Next
        End If

        ' Precalcula que columnas son "string" y cuales particularmente deben elimininar espacios
        Dim stringColumns As New List(Of DataColumn)()
        Dim preserveSpaceCols As New Dictionary(Of DataColumn, Boolean)()


        For Each col As DataColumn In dt.Columns
            If Object.ReferenceEquals(col.DataType, GetType(String)) Then
                'Guardamos la columna String
                stringColumns.Add(col)

                ' The preserve test runs after renaming, so it matches Firma columns only while
                ' they still carry the PdvEvoCfg_ prefix.
                Dim lowerName As String = col.ColumnName.ToLower()

                ' Agrgamos si es una columna que debe preservar espacios
                Dim preserveSpace As Boolean = lowerName.StartsWith("pdvevocfg_firma")

                preserveSpaceCols.Add(col, preserveSpace)
            End If
        Next


        ' Sólo trabajar en filas y columnas string-relevantes (Solo columnas que son string)
        For Each row As DataRow In dt.Rows
            For Each col As DataColumn In stringColumns
                If row.IsNull(col) Then
                    ' NULL becomes "" in every text column, Firma columns included.
                    row(col) = ""
                ElseIf Not preserveSpaceCols(col) Then
                    Dim strValue As String = TryCast(row(col), String)
                    If strValue IsNot Nothing Then
                        row(col) = strValue.Trim()
                    End If
                End If
            Next
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Removes trimString anywhere in the name, case-sensitively, without checking for an existing
    ''' column of the new name; a clash raises DuplicateNameException. A null table is not handled
    ''' here.
    ''' </summary>
    Friend Function Trim_Datatable_v1(ByVal dt As DataTable, Optional ByVal trm As Boolean = False, Optional ByVal trimString As String = "") As DataTable
        If trm Then
            For Each column As DataColumn In dt.Columns
                Dim columnName As String = column.ColumnName
                columnName = columnName.Replace(trimString, "")
                column.ColumnName = columnName
            Next
        End If


        For Each row As DataRow In dt.Rows
            For Each column As DataColumn In dt.Columns
                If Not column.DataType Is System.Type.GetType("System.String") Then
                    Continue For
                ElseIf IsDBNull(row(column.ColumnName)) Then
                    row(column.ColumnName) = ""
                Else
                    ' Ya vienen con espacios los datos necesarios
                    If column.ColumnName.ToLower().StartsWith("pdvevocfg_firma") Then
                        Continue For
                    End If
                    row(column.ColumnName) = row(column.ColumnName).trim
                End If
            Next
        Next

        Return dt

    End Function

    ''' <summary>
    ''' Convierte una respuesta de Bradadex a una clase TelmeDorRespuestaTransaccion
    ''' </summary>
    ''' <param name="stRespuesta">Respuesta del servicio Bradadex</param>
    ''' <returns></returns>
    Public Function RespuestaAClase(stRespuesta As String) As TelmeDorRespuestaTransaccion
        ' A fresh object each call, so nothing the caller set beforehand survives.
        Dim ParametrosBradadex As New TelmeDorRespuestaTransaccion

        ' Se rodea todo el bloque por un Try Catch para capturar
        ' algun error no manejado en la asignacion de variables, y poder regresar
        ' la clase de Respuesta de Transaccion con los errores pertinentes.
        ' EN vez de regresar un nothing
        Try

            'Se parte la trama devuelta por UpayInst.dll que tiene un formato como el siguiente:
            '"|Respuesta=trn_internal_respcode=300&trn_msg_host=Aprobada|dcs_form=T060S000|" 
            Dim stMiembros() As String
            ' The reply is split on pipes only to find the dcs_form token. Only a token starting
            ' with lowercase "dcs_form" is recognised.
            stMiembros = stRespuesta.Split("|")

            Dim diccionarioMiembros As New Dictionary(Of String, String)

            For Each stMiembro As String In stMiembros
                Try
                    'Se sabe que el formato siempre es inicio el nombre del parametro y despues un 
                    '"=" y por ultimo el valor de ese parametro; si es dcs_form
                    'se asigna este parametro al Dictionary de Miembros
                    If stMiembro.StartsWith("dcs_form") Then
                        ' Takes the text between the first and second '='. If several tokens
                        ' match, the last one wins.
                        diccionarioMiembros(stMiembro.Split("=")(0).ToLower()) = stMiembro.Split("=")(1)
                    End If
                Catch ex As Exception

                    'Se hace caso omiso si encontramos un error 

                End Try

            Next

            'Se revisa que el Diccionario de miembros tenga dcs_form
            Dim dcs_form As String

            If diccionarioMiembros.ContainsKey("dcs_form") Then
                dcs_form = diccionarioMiembros("dcs_form")
            Else
                ' Without dcs_form the object returns before the string normalisation below, so
                ' its fields stay as the class initialises them.
                Return ParametrosBradadex
            End If

            ' Example: "|Respuesta=trn_internal_respcode=-1&trn_id=42|dcs_form=T060S000|" becomes
            ' "trn_internal_respcode=-1&trn_id=42". The dcs_form part is removed only with its
            ' closing pipe; without it, that text stays attached to the last value.
            stRespuesta = stRespuesta.Replace("|Respuesta=", "")
            stRespuesta = stRespuesta.Replace("|dcs_form=" & dcs_form & "|", "")

            'Se separan la cadenas de la trama devuelta al string miembro
            'Estos miembros tendran valores con formato "=", donde se separa
            '"parametro=valor", el parametro a la izquierda y el valor a la derecha de este signo
            Dim miembros() As String
            ' '&' separates the fields, so values must not contain it.
            miembros = stRespuesta.Split("&")

            'Se crea un Dictionary de nombre parametros, en donde se pondran despues del split de los miembros 
            Dim diccionario As New Dictionary(Of String, String)
            For Each miembro As String In miembros

                ' Se rodea el bloque de asignaciones por seccion de Try Catch
                ' porque si alguna propiedad esta malformada no detendra 
                ' todas las asignaciones que se esten realizando
                Try

                    Dim dato() As String
                    ' Split at the first '=' only, so a value keeps any later '='. Keys are
                    ' lower-cased, which is why trn_fechaTrans is looked up as "trn_fechatrans"
                    ' and trn_AID as "trn_aid". A repeated key keeps its last value.
                    dato = miembro.Split(New Char() {"="c}, 2)

                    If dato.Length = 2 Then
                        diccionario(dato(0).ToLower()) = dato(1)
                    End If

                Catch ex As Exception
                End Try

            Next

            If diccionario.ContainsKey("trn_internal_respcode") Then
                Dim trn_internal_respcode As String = diccionario("trn_internal_respcode")

                ' TryParse writes 0 when the text is not a number, so an unreadable code becomes
                ' 0. The same holds for every Integer and Long field below.
                Integer.TryParse(trn_internal_respcode, ParametrosBradadex.trn_internal_respcode)
            End If

            If diccionario.ContainsKey("trn_msg_host") Then
                ParametrosBradadex.trn_msg_host = diccionario("trn_msg_host")
            End If

            If diccionario.ContainsKey("trn_reauths") Then
                ParametrosBradadex.trn_reauths = diccionario("trn_reauths")
            End If

            If diccionario.ContainsKey("trn_id") Then
                Dim trn_id As String = diccionario("trn_id")
                Long.TryParse(trn_id, ParametrosBradadex.trn_id)
            End If

            If diccionario.ContainsKey("trn_internal_mer_id") Then
                ParametrosBradadex.trn_internal_mer_id = diccionario("trn_internal_mer_id")
            End If
            If diccionario.ContainsKey("trn_internal_ter_id") Then
                ParametrosBradadex.trn_internal_ter_id = diccionario("trn_internal_ter_id")
            End If
            If diccionario.ContainsKey("trn_key") Then
                ParametrosBradadex.trn_key = diccionario("trn_key")
            End If
            If diccionario.ContainsKey("trn_external_mer_id") Then
                ParametrosBradadex.trn_external_mer_id = diccionario("trn_external_mer_id")
            End If
            If diccionario.ContainsKey("trn_external_ter_id") Then
                ParametrosBradadex.trn_external_ter_id = diccionario("trn_external_ter_id")
            End If
            If diccionario.ContainsKey("trn_pro_id") Then
                ParametrosBradadex.trn_pro_id = diccionario("trn_pro_id")
            End If

            Dim decimalTemp As Decimal

            If diccionario.ContainsKey("trn_amount") Then
                ' Amounts are parsed with the invariant culture, so "125.50" reads as 125.50 on
                ' any machine. An unparseable amount leaves the field untouched instead of writing
                ' 0.
                If Decimal.TryParse(diccionario("trn_amount"), NumberStyles.Any, CultureInfo.InvariantCulture, decimalTemp) Then
                    ParametrosBradadex.trn_amount = decimalTemp
                End If
            End If
            If diccionario.ContainsKey("trn_tip_amount") Then
                If Decimal.TryParse(diccionario("trn_tip_amount"), NumberStyles.Any, CultureInfo.InvariantCulture, decimalTemp) Then
                    ParametrosBradadex.trn_tip_amount = decimalTemp
                End If
            End If
            If diccionario.ContainsKey("trn_cashback_amount") Then
                If Decimal.TryParse(diccionario("trn_cashback_amount"), NumberStyles.Any, CultureInfo.InvariantCulture, decimalTemp) Then
                    ParametrosBradadex.trn_cashback_amount = decimalTemp
                End If
            End If

            If diccionario.ContainsKey("trn_auth_code") Then
                ParametrosBradadex.trn_auth_code = diccionario("trn_auth_code")
            End If
            If diccionario.ContainsKey("trn_aco_id") Then
                ParametrosBradadex.trn_aco_id = diccionario("trn_aco_id")
            End If
            If diccionario.ContainsKey("trn_pro_name") Then
                ParametrosBradadex.trn_pro_name = diccionario("trn_pro_name")
            End If

            If diccionario.ContainsKey("trn_qty_pay") Then
                Dim trn_qty_pay As String = diccionario("trn_qty_pay")
                Integer.TryParse(trn_qty_pay, ParametrosBradadex.trn_qty_pay)
            End If

            If diccionario.ContainsKey("trn_bat_number_external") Then
                ParametrosBradadex.trn_bat_number_external = diccionario("trn_bat_number_external")
            End If
            If diccionario.ContainsKey("trn_cardholder_name") Then
                ParametrosBradadex.trn_cardholder_name = diccionario("trn_cardholder_name")
            End If
            If diccionario.ContainsKey("trn_host_date") Then
                ParametrosBradadex.trn_host_date = diccionario("trn_host_date")
            End If
            If diccionario.ContainsKey("trn_host_hour") Then
                ParametrosBradadex.trn_host_hour = diccionario("trn_host_hour")
            End If
            If diccionario.ContainsKey("trn_type_id") Then
                Dim trn_type_id As String = diccionario("trn_type_id")
                Long.TryParse(trn_type_id, ParametrosBradadex.trn_type_id)
            End If

            If diccionario.ContainsKey("trn_subtype_id") Then
                Dim trn_subtype_id As String = diccionario("trn_subtype_id")
                Long.TryParse(trn_subtype_id, ParametrosBradadex.trn_subtype_id)
            End If
            If diccionario.ContainsKey("trn_fechatrans") Then
                ParametrosBradadex.trn_fechaTrans = diccionario("trn_fechatrans")
            End If
            If diccionario.ContainsKey("trn_input_mode") Then
                Dim trn_input_mode As String = diccionario("trn_input_mode")
                Integer.TryParse(trn_input_mode, ParametrosBradadex.trn_input_mode)
            End If
            If diccionario.ContainsKey("mer_legend1") Then
                ParametrosBradadex.mer_legend1 = diccionario("mer_legend1")
            End If
            If diccionario.ContainsKey("mer_legend2") Then
                ParametrosBradadex.mer_legend2 = diccionario("mer_legend2")
            End If
            If diccionario.ContainsKey("mer_legend3") Then
                ParametrosBradadex.mer_legend3 = diccionario("mer_legend3")
            End If

            If diccionario.ContainsKey("trn_pre_type") Then
                Dim trn_pre_type As String = diccionario("trn_pre_type")
                Integer.TryParse(trn_pre_type, ParametrosBradadex.trn_pre_type)
            End If

            If diccionario.ContainsKey("trn_cur_id1") Then
                Dim trn_cur_id1 As String = diccionario("trn_cur_id1")
                Integer.TryParse(trn_cur_id1, ParametrosBradadex.trn_cur_id1)
            End If

            If diccionario.ContainsKey("trn_referencia_1") Then
                ParametrosBradadex.trn_referencia_1 = diccionario("trn_referencia_1")
            End If

            If diccionario.ContainsKey("trn_referencia_2") Then
                ParametrosBradadex.trn_referencia_2 = diccionario("trn_referencia_2")
            End If

            If diccionario.ContainsKey("trn_referencia_3") Then
                ParametrosBradadex.trn_referencia_3 = diccionario("trn_referencia_3")
            End If
            If diccionario.ContainsKey("trn_cur_id") Then
                ParametrosBradadex.trn_cur_id = diccionario("trn_cur_id")
            End If
            If diccionario.ContainsKey("trn_fe") Then
                Dim trn_fe As String = diccionario("trn_fe")
                Integer.TryParse(trn_fe, ParametrosBradadex.trn_fe)
            End If
            If diccionario.ContainsKey("trn_aid") Then
                ParametrosBradadex.trn_AID = diccionario("trn_aid")
            End If
            If diccionario.ContainsKey("trn_assembly") Then
                ParametrosBradadex.trn_assembly = diccionario("trn_assembly")
            End If
            If diccionario.ContainsKey("trn_fii") Then
                ParametrosBradadex.trn_fii = diccionario("trn_fii")
            End If
            If diccionario.ContainsKey("trn_token_b5") Then
                ParametrosBradadex.trn_token_B5 = diccionario("trn_token_b5")
            End If
            If diccionario.ContainsKey("trn_token_b6") Then
                ParametrosBradadex.trn_token_B6 = diccionario("trn_token_b6")
            End If
            If diccionario.ContainsKey("trn_token_er") Then
                ParametrosBradadex.trn_token_ER = diccionario("trn_token_er")
            End If
            If diccionario.ContainsKey("trn_token_et") Then
                ParametrosBradadex.trn_token_ET = diccionario("trn_token_et")
            End If
            If diccionario.ContainsKey("trn_label") Then
                ParametrosBradadex.trn_label = diccionario("trn_label")
            End If
            If diccionario.ContainsKey("trn_aprnam") Then
                ParametrosBradadex.trn_aprnam = diccionario("trn_aprnam")
            End If
            If diccionario.ContainsKey("trn_emv_cryptogram") Then
                ParametrosBradadex.trn_emv_cryptogram = diccionario("trn_emv_cryptogram")
            End If


            ' Revisión de los elemementos que no se llenaron con los respectivos datos, pero pueden resultar necesarios
            ' se esta volteando que nada salga emptry cuando pide algo sin señhal y viceversa  
            ' Nota: Aqui se revisan variables importantes sin valor, para estos se defien un valor Esta parte se registró ya que se exsitio esta necesidad en el caso de cancelación 
            ' ver si es nescecario, que lo deberia de ser 

            ' Todas la propiedades tipo String que sean nulas les asignaremos un valor de String Empty (Por ahora haremos esto generico para el resto de los numeros mas adelnate se tomará otra decisión)
            Dim properties As PropertyInfo() = GetType(TelmeDorRespuestaTransaccion).GetProperties()

            For Each [property] In properties
                Dim propertyValue = [property].GetValue(ParametrosBradadex, Nothing)
                ' Nothing and "" both compare equal to Nothing here, so every string property ends
                ' up non-null. The PdvEvoCdx insert needs that, since SqlClient treats a parameter
                ' whose Value is Nothing as not supplied.
                If [property].PropertyType Is GetType(String) AndAlso propertyValue = Nothing Then
                    [property].SetValue(ParametrosBradadex, String.Empty, Nothing)
                End If
            Next


        Catch ex As Exception
            ' Existe alguna exepcion no previsa/controlada, se construye y retorna
            ' la repsusta con la menor cantidad posible de información de la trama original
            ParametrosBradadex.trn_internal_respcode = 404
            ' An unexpected error returns 404 with the exception message, plus whatever fields
            ' were already filled.
            ParametrosBradadex.trn_msg_host = "Error - " & ex.Message
        End Try

        Return ParametrosBradadex
    End Function

    ''' <summary>
    ''' Convierte la respuesta de configuracion a una clase JalveTec
    ''' </summary>
    ''' <param name="stRespuesta">Respuesta de la configuracion</param>
    ''' <returns></returns>
    Public Function RespuestaConfiguracionAClase(stRespuesta As String) As JalveTec

        ' Creamos un nuevo objeto respuesta
        Dim respuesta As New JalveTec

        'Se rodea el bloque con un Try-Catch para detectar cualquier excepcion 
        Try

            'Formato de repuesta: |Respuesta=trn_internal_respcode=300&trn_msg_host=Aprobada|dcs_form=T060S000|
            Dim miembros() As String

            'Eliminamos los posibles elementos no deseados de la respuesta 

            stRespuesta = stRespuesta.Replace("|Respuesta=", "")
            ' Only the UPDATECONF and SHOWCONF tails are removed; any other dcs_form stays
            ' attached to the last value.
            stRespuesta = stRespuesta.Replace("|dcs_form=UPDATECONF|", "")
            stRespuesta = stRespuesta.Replace("|dcs_form=SHOWCONF|", "")

            'Separamos los miembros (Pares: llave, valor) de la cadena de respuesta
            miembros = stRespuesta.Split("&")

            'Se crea un Dictionary de nombre parametros, en donde se pondran despues del split de los miembros 
            Dim diccionario As New Dictionary(Of String, String)

            'Se recorre el array de miembros
            For Each miembro As String In miembros
                'Se rodea el bloque con un Try-Catch para seguir en el ciclo en caso de existir una propiedad malformada
                Try
                    Dim dato() As String
                    dato = miembro.Split(New Char() {"="c}, 2)

                    If dato.Length = 2 Then
                        diccionario(dato(0).ToLower()) = dato(1)
                    End If

                Catch ex As Exception

                End Try
            Next

            'Asignamos las propiedades leidas a la respuesta
            If diccionario.ContainsKey("cashback") Then
                respuesta.Cashback = diccionario("cashback")
            End If
            If diccionario.ContainsKey("contraseña") Then
                respuesta.Contraseña = diccionario("contraseña")
            End If
            If diccionario.ContainsKey("http_address") Then
                respuesta.HTTP_Address = diccionario("http_address")
            End If
            If diccionario.ContainsKey("http_port") Then
                respuesta.HTTP_Port = diccionario("http_port")
            End If
            If diccionario.ContainsKey("ip") Then
                respuesta.IP = diccionario("ip")
            End If
            If diccionario.ContainsKey("ip_2") Then
                respuesta.IP_2 = diccionario("ip_2")
            End If
            If diccionario.ContainsKey("llave") Then
                respuesta.Llave = diccionario("llave")
            End If
            ' The relay names the peso pair negocio1/terminal1 and the dollar pair
            ' negocio2/terminal2. UPDATECONF sends them as mer_id/ter_id and merUSD_id/terUSD_id.
            If diccionario.ContainsKey("negocio2") Then
                respuesta.NegocioDolares = diccionario("negocio2")
            End If
            If diccionario.ContainsKey("negocio1") Then
                respuesta.NegocioPesos = diccionario("negocio1")
            End If
            If diccionario.ContainsKey("puerto") Then
                respuesta.Puerto = diccionario("puerto")
            End If
            If diccionario.ContainsKey("puerto_update") Then
                respuesta.Puerto_Update = diccionario("puerto_update")
            End If
            If diccionario.ContainsKey("puerto_2") Then
                respuesta.Puerto_2 = diccionario("puerto_2")
            End If
            If diccionario.ContainsKey("socketip") Then
                respuesta.SocketIP = diccionario("socketip")
            End If
            If diccionario.ContainsKey("socketport") Then
                respuesta.SocketPort = diccionario("socketport")
            End If
            ' Replace removes every "COM", so "COM3" becomes "3", matching the prefix added before
            ' UPDATECONF.
            If diccionario.ContainsKey("puertocom") Then
                'Quitamos los 3 caracteres COM que anexa EVO
                respuesta.TerminalCOM = diccionario("puertocom").Replace("COM", "")
            End If
            If diccionario.ContainsKey("terminal2") Then
                respuesta.TerminalDolares = diccionario("terminal2")
            End If
            If diccionario.ContainsKey("terminal1") Then
                respuesta.TerminalPesos = diccionario("terminal1")
            End If
            If diccionario.ContainsKey("timeout") Then
                respuesta.Timeout = diccionario("timeout")
            End If
            If diccionario.ContainsKey("usuario") Then
                respuesta.Usuario = diccionario("usuario")
            End If

            ' Revisión de los elemementos que no se llenaron con los respectivos datos, pero pueden resultar necesarios
            ' se esta volteando que nada salga emptry cuando pide algo sin señhal y viceversa  
            ' Nota: Aqui se revisan variables importantes sin valor, para estos se defien un valor Esta parte se registró ya que se exsitio esta necesidad en el caso de cancelación 
            ' ver si es nescecario, que lo deberia de ser 

            ' Todas la propiedades tipo String que sean nulas les asignaremos un valor de String Empty (Por ahora haremos esto generico para el resto de los numeros mas adelante se tomará otra decisión)
            Dim properties As PropertyInfo() = GetType(JalveTec).GetProperties()
            ' Same normalisation as in RespuestaAClase. Fields the reply does not carry, such as
            ' TunnelTimeout or CvmLimit, keep whatever the class sets.
            For Each [property] In properties
                Dim propertyValue = [property].GetValue(respuesta, Nothing)
                If [property].PropertyType Is GetType(String) AndAlso propertyValue = Nothing Then
                    [property].SetValue(respuesta, String.Empty, Nothing)
                End If
            Next
        Catch ex As Exception
        End Try

        ' An exception during parsing returns a partly filled object with no error mark.
        Return respuesta
    End Function

    ''' <summary>
    ''' Imprime lenyendas de acuerdo al documento
    ''' </summary>
    ''' <param name="stDcs_form">Tipo de documento </param>
    Public Function BuscarDocumento(stDcs_form As String) As String
        ' Matching is exact and case-sensitive. An unknown form returns "No Encontrado", so the
        ' description column is never left empty.
        Dim stDocumento As String = String.Empty
        Try
            Dim diccDocumentos As New Dictionary(Of String, String)

            'Diccionario de documentos (el Key es dcs_form y Value nombre de documento)
            diccDocumentos.Add("SHOWCONF", "Mostrar Configuración")
            diccDocumentos.Add("UPDATECONF", "Actualizar Configuración")
            diccDocumentos.Add("INIKEY", "Inicialización de Llaves")
            diccDocumentos.Add("T060S000", "Venta")
            diccDocumentos.Add("PRINT", "Reimpresión")
            diccDocumentos.Add("T120S000", "Cancelación")
            diccDocumentos.Add("T040S000", "Devolución")
            diccDocumentos.Add("T028S003", "Check In")
            diccDocumentos.Add("T028S004", "Reautorización")
            diccDocumentos.Add("T056S003", "Check Out")
            diccDocumentos.Add("T120S003", "Ajuste de Check Out")
            diccDocumentos.Add("T120S002", "Cancelación de Check In")
            diccDocumentos.Add("T056S001", "Salida Express")
            diccDocumentos.Add("T028S005", "Cambio de No. Huésped/Contrato/Folio del Check In/Deposito Adelantado")
            diccDocumentos.Add("T060S001", "No Show")
            diccDocumentos.Add("T120S001", "Ajuste de Venta")

            If diccDocumentos.ContainsKey(stDcs_form) Then
                stDocumento = diccDocumentos(stDcs_form)
            Else
                stDocumento = "No Encontrado"
            End If
        Catch ex As Exception

            stDocumento = "BusquedaDoc - " & ex.Message
        End Try
        Return stDocumento
    End Function

    Public Function CambiarPuertoStunnelConf(ByVal nuevoPuerto As Integer) As Boolean
        Dim respuesta As Boolean = False
        Try
            ' 1. Leer el contenido completo del archivo
            Dim contenidoConf As String = File.ReadAllText(confFilePath)

            ' 2. Definir una expresión regular para capturar el puerto
            ' Esta expresión es un poco más compleja: 
            '   (?<=\[CAPITULOX\][^\[]*?connect\s*=\s*\d+\.\d+\.\d+\.\d+:)  : Lookbehind - busca "connect" precedido por ":" justo después de la IP (se asume formato IP:PUERTO), sin pasar a la siguiente sección
            '   (\d+) : Captura el puerto (un grupo de dígitos)
            Dim patronPuerto As String = "(?<=\[CAPITULOX\][^\[]*?connect\s*=\s*\d+\.\d+\.\d+\.\d+:)\d+"

            ' 3. Realizar el reemplazo usando Regex.Replace
            ' El parámetro RegexOptions.IgnoreCase se incluye para que la coincidencia sea insensible a mayúsculas/minúsculas,
            ' y RegexOptions.Singleline se usa para que el punto (.) pueda coincidir con saltos de línea (aunque en este caso, gracias a [^\[]*?, no sería estrictamente necesario).
            contenidoConf = Regex.Replace(contenidoConf, patronPuerto, nuevoPuerto.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)

            ' 4. Escribir el contenido modificado de regreso al archivo
            File.WriteAllText(confFilePath, contenidoConf)

            respuesta = True
        Catch ex As Exception

            respuesta = False
        End Try
        Return respuesta
    End Function
    ''' <summary>
    ''' The .dat file holds one value per line: SQL server, POS, mEmp, the test flag compared with
    ''' "1", the init port and the sales port. The first three lines must exist; a missing one falls
    ''' into the outer catch, shows the message and returns False. The last three fall back to 0,
    ''' 30171 and 30173. An empty first line selects the local SQLEXPRESS instance on port 1433.
    ''' </summary>
    Public Function LeerArchivoDat() As Boolean

        'Verificamos si excite el archivo
        If File.Exists(strDatFile) Then

            'Si existe el archivo, intentamos leerlo
            Try

                ' Abrir, leer el texto.
                Dim allLines() As String = File.ReadAllLines(strDatFile)

                If allLines(0) = String.Empty Then
                    allLines(0) = Dns.GetHostName() & "\SQLEXPRESS,1433"
                End If
                modSvrSQL = allLines(0)
                mPos = allLines(1)
                mEmp = allLines(2)
                ' Built before the optional lines are read, so a missing flag or port line never
                ' blocks database access.
                modStrCnnBDPdv = "Server=" & modSvrSQL & ";uid=sa;pwd=YOUR_PASSWORD;database=BDPdv;Connection Timeout=10"
                Try
                    mTestEnv = allLines(3)

                Catch ex As Exception
                    'Quiere decir que no existe la bandera y ya sea valor
                    ' lo llenamos con un default 
                    mTestEnv = 0

                End Try
                Try
                    mInitPort = allLines(4)

                Catch ex As Exception
                    'Quiere decir que no existe la bandera y ya sea valor
                    ' lo llenamos con un default 
                    mInitPort = 30171

                End Try
                Try
                    mVtasPort = allLines(5)

                Catch ex As Exception
                    'Quiere decir que no existe la bandera y ya sea valor
                    ' lo llenamos con un default 
                    mVtasPort = mVtasPortDefault

                End Try


                Return True

            Catch E As Exception

                MsgBox(E.Message)
                Return False
            End Try

        Else

            'Si no existe el archivo, creamos uno con datos genericos 
            Try
                ' A missing file is created with defaults and then read back through the same
                ' steps. POS is "01" here, but "05" in LeerArchivoDatPorts.
                Dim datFile As StreamWriter = New StreamWriter(strDatFile, False)
                datFile.WriteLine(Dns.GetHostName() & "\SQLEXPRESS,1433")
                datFile.WriteLine("01")
                datFile.WriteLine("1071")
                datFile.WriteLine("0")
                datFile.WriteLine("30171")
                datFile.WriteLine(mVtasPortDefault)
                datFile.Close()
            Catch E As Exception
                MsgBox(E.Message)
                Return False
            End Try


            Try
                'Open the File to read it back.
                Dim allLines() As String = File.ReadAllLines(strDatFile)

                If allLines(0) = String.Empty Then
                    allLines(0) = Dns.GetHostName() & "\SQLEXPRESS,1433"
                End If
                modSvrSQL = allLines(0)
                mPos = allLines(1)
                mEmp = allLines(2)
                mTestEnv = allLines(3)
                mInitPort = allLines(4)
                mVtasPort = allLines(5)
                modStrCnnBDPdv = "Server=" & modSvrSQL & ";uid=sa;pwd=YOUR_PASSWORD;database=BDPdv;Connection Timeout=10"

                Return True
            Catch E As Exception
                MsgBox(E.Message)
                Return False
            End Try

        End If
    End Function

    ''' <summary>
    ''' With an existing file, only the two ports are refreshed and the other globals are kept. When
    ''' the file has to be created, every value is read back, with POS "05".
    ''' </summary>
    Public Function LeerArchivoDatPorts() As Boolean

        'Verificamos si excite el archivo
        If File.Exists(strDatFile) Then

            'Si existe el archivo, intentamos leerlo
            Try

                ' Abrir, leer el texto.
                Dim allLines() As String = File.ReadAllLines(strDatFile)


                Try
                    mInitPort = allLines(4)

                Catch ex As Exception
                    'Quiere decir que no existe la bandera y ya sea valor
                    ' lo llenamos con un default 
                    mInitPort = 30171

                End Try
                Try
                    mVtasPort = allLines(5)

                Catch ex As Exception
                    'Quiere decir que no existe la bandera y ya sea valor
                    ' lo llenamos con un default 
                    mVtasPort = mVtasPortDefault

                End Try


                Return True

            Catch E As Exception

                MsgBox(E.Message)
                Return False
            End Try

        Else

            'Si no existe el archivo, creamos uno con datos genericos 
            Try
                Dim datFile As StreamWriter = New StreamWriter(strDatFile, False)
                datFile.WriteLine(Dns.GetHostName() & "\SQLEXPRESS,1433")
                datFile.WriteLine("05")
                datFile.WriteLine("1071")
                datFile.WriteLine("0")
                datFile.WriteLine("30171")
                datFile.WriteLine(mVtasPortDefault)
                datFile.Close()
            Catch E As Exception
                MsgBox(E.Message)
                Return False
            End Try


            Try
                'Open the File to read it back.
                Dim allLines() As String = File.ReadAllLines(strDatFile)

                If allLines(0) = String.Empty Then
                    allLines(0) = Dns.GetHostName() & "\SQLEXPRESS,1433"
                End If
                modSvrSQL = allLines(0)
                mPos = allLines(1)
                mEmp = allLines(2)
                mTestEnv = allLines(3)
                mInitPort = allLines(4)
                mVtasPort = allLines(5)
                modStrCnnBDPdv = "Server=" & modSvrSQL & ";uid=sa;pwd=YOUR_PASSWORD;database=BDPdv;Connection Timeout=10"

                Return True
            Catch E As Exception
                MsgBox(E.Message)
                Return False
            End Try

        End If
    End Function

#End Region

    ''' <summary>
    ''' Obtiene el valor de Cliente Signature especificado para
    ''' propositos de aprobacion manual 
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSignatureText(trnInputMode As Integer,
                                     trnFe As Integer, amount As Decimal,
                                     isCancellation As Boolean, isReprint As Boolean,
                                     cvmLimit As Decimal,
                                     firmaChip As String, firmaCtls As String, firmaNormal As String) As String
        ' These defaults match the column defaults added in RevisarBDPdv, so an empty configured
        ' text prints the same legend, padding included.
        Dim FIRMA_DEFAULT_CHIP As String = "    AUTORIZADO CON FIRMA ELECTRONICA    "
        Dim FIRMA_DEFAULT_CTLS As String = "             AUTORIZADO SIN FIRMA             "
        Dim FIRMA_DEFAULT_NORMAL As String = "FIRMA:______________________________"

        If String.IsNullOrEmpty(firmaChip) Then firmaChip = FIRMA_DEFAULT_CHIP
        If String.IsNullOrEmpty(firmaCtls) Then firmaCtls = FIRMA_DEFAULT_CTLS
        If String.IsNullOrEmpty(firmaNormal) Then firmaNormal = FIRMA_DEFAULT_NORMAL

        ' Las reimpresiones y cancelaciones siempre llevaran firma.
        If isReprint Then Return firmaNormal
        ' Cancellations and reprints return the signature line before the input mode is looked at.
        If isCancellation Then Return firmaNormal

        ' Modes 1, 2 and any unlisted mode give the signature line, 5 gives the contactless text,
        ' and 7 gives the chip text only when trnFe is 1.
        Select Case trnInputMode

            Case 1, 2
                ' No es tarjeta chip, banda o c presente
                Return firmaNormal

            Case 5 ' Cuando es contactless
                ' chips (usan la misma lógica de mobile/ Sin firma)
                Return firmaCtls

            ' Example: mode 7 with trnFe 0 prints the signature line.
            Case 7
                ' Mobiles  (usan la misma lógica)
                If trnFe = 1 Then
                    '   ¿Es el caso de EMV/C?
                    Return firmaChip
                Else
                    ' Artificio
                    Return firmaNormal
                End If
            Case Else
                Return firmaNormal
        End Select

    End Function

#Region "Logging"

    ' Directorio del log
    Private LOG_DIR As String = "C:\SierraDocs\Pdv\BradaDex"
    Private LOG_FILE_PREFIX As String = "BradaDex"
    ''' <summary>
    ''' 5 * 1024 * 1024 = 5,242,880 bytes. A daily file that reaches this size is renamed before the
    ''' next line is appended.
    ''' </summary>
    Private LOG_MAX_BYTES As Long = 5 * 1024 * 1024
    ''' <summary>
    ''' One lock serialises directory changes, rotation and writes across threads.
    ''' </summary>
    Private ReadOnly _logSync As New Object()

    ''' <summary>
    ''' An empty path is ignored. A failed directory creation is ignored too, and the next write
    ''' tries again through EnsureFolder.
    ''' </summary>
    Public Sub SetLogDirectory(directoryPath As String)
        If String.IsNullOrEmpty(directoryPath) Then Return
        SyncLock _logSync
            LOG_DIR = directoryPath
            Try
                If Not Directory.Exists(LOG_DIR) Then
                    Directory.CreateDirectory(LOG_DIR)
                End If
            Catch
            End Try
        End SyncLock
    End Sub

    Public Sub LogInfo(message As String, Optional pos As String = Nothing, Optional dcs As String = Nothing, Optional elapsedMs As Long = -1)
        LogWrite(" INFO", message, pos, dcs, elapsedMs)
    End Sub

    Public Sub LogWarn(message As String, Optional pos As String = Nothing, Optional dcs As String = Nothing, Optional elapsedMs As Long = -1)
        LogWrite(" WARN", message, pos, dcs, elapsedMs)
    End Sub

    ''' <summary>
    ''' Appends the exception type, message and full ToString with the stack, plus the inner
    ''' exception's type and message, all on one line after sanitising.
    ''' </summary>
    Public Sub LogError(message As String, Optional ex As Exception = Nothing, Optional pos As String = Nothing, Optional dcs As String = Nothing, Optional elapsedMs As Long = -1)
        Dim emsg As String = message
        If ex IsNot Nothing Then
            Try
                emsg &= " | EX=" & ex.GetType().FullName & ": " & ex.Message & " | " & ex.ToString()
                If ex.InnerException IsNot Nothing Then
                    emsg &= " | INNER=" & ex.InnerException.GetType().FullName & ": " & ex.InnerException.Message
                End If
            Catch
            End Try
        End If
        LogWrite("ERROR", emsg, pos, dcs, elapsedMs)
    End Sub

    Public Sub LogDebug(message As String, Optional pos As String = Nothing, Optional dcs As String = Nothing, Optional elapsedMs As Long = -1)
        LogWrite("DEBUG", message, pos, dcs, elapsedMs)
    End Sub

    ''' <summary>
    ''' Line layout: "yyyy-MM-dd HH:mm:ss.fff|
    ''' INFO|BradaDex|TID=9|POS=01|DCS=T060S000|ms=001,234|text". Levels keep their
    ''' five-character width (" INFO", " WARN"). POS, DCS and ms are left out when empty or
    ''' negative.
    ''' </summary>
    Private Sub LogWrite(level As String, message As String, Optional pos As String = Nothing, Optional dcs As String = Nothing, Optional elapsedMs As Long = -1)
        If level Is Nothing Then level = " INFO"
        If message Is Nothing Then message = ""

        Dim ahora As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        Dim tid As Integer = Thread.CurrentThread.ManagedThreadId

        Dim sb As New StringBuilder(256)
        sb.Append(ahora).Append("|").Append(level.ToUpperInvariant()).Append("|BradaDex")
        sb.Append("|TID=").Append(tid.ToString())

        If Not String.IsNullOrEmpty(pos) Then sb.Append("|POS=").Append(SanitizeKV(pos))
        If Not String.IsNullOrEmpty(dcs) Then sb.Append("|DCS=").Append(SanitizeKV(dcs))
        ' N0 uses the current culture's group separator, so 1234 ms prints as "1,234" or "1.234"
        ' and pads to "001,234". A value of a million or more is longer than seven characters and
        ' is not cut.
        If elapsedMs >= 0 Then sb.Append("|ms=").Append(elapsedMs.ToString("N0").PadLeft(7, "0"c))

        sb.Append("|").Append(SanitizeMsg(message))

        Dim line As String = sb.ToString()
        Try
            SyncLock _logSync
                EnsureFolder()
                Dim logPath As String = CurrentLogPath()
                RotateIfNeeded(logPath)
                ' FileShare.ReadWrite lets other processes read the log while it is open. Any
                ' write failure is swallowed, so logging never raises into payment code. A new
                ' file starts with a UTF-8 byte order mark, since the writer emits it at position
                ' 0.
                Using fs As New FileStream(logPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite),
                      sw As New StreamWriter(fs, System.Text.Encoding.UTF8)
                    sw.WriteLine(line)
                    sw.Flush()
                End Using
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' One file per local date, BradaDex-yyyyMMdd.log, so a new file starts at midnight.
    ''' </summary>
    Private Function CurrentLogPath() As String
        Dim fecha As String = DateTime.Now.ToString("yyyyMMdd")
        Return Path.Combine(LOG_DIR, LOG_FILE_PREFIX & "-" & fecha & ".log")
    End Function

    Private Sub EnsureFolder()
        If Not Directory.Exists(LOG_DIR) Then Directory.CreateDirectory(LOG_DIR)
    End Sub

    Private Sub RotateIfNeeded(filePath As String)
        Try
            If Not File.Exists(filePath) Then Return
            Dim fi As New FileInfo(filePath)
            If fi.Length < LOG_MAX_BYTES Then Return

            ' The rotated name adds the time, BradaDex-yyyyMMdd-HHmmss.log. If two rotations
            ' fall in the same second, the move fails on the existing name, the error is ignored,
            ' and lines keep going to the current file.
            Dim hhmmss As String = DateTime.Now.ToString("HHmmss")
            Dim rotated As String = Path.Combine(LOG_DIR, Path.GetFileNameWithoutExtension(filePath) &
                                                 "-" & hhmmss & Path.GetExtension(filePath))
            File.Move(filePath, rotated)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Up to three attempts 25 ms apart; after the third failure the line is dropped.
    ''' </summary>
    Private Sub SafeAppendLine(filePath As String, line As String)
        Dim intentos As Integer = 0
        Do
            intentos += 1
            Try
                Using fs As New FileStream(filePath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite),
              sw As New StreamWriter(fs, System.Text.Encoding.UTF8)
                    sw.WriteLine(line)
                    sw.Flush()
                End Using
                Exit Do
            Catch
                If intentos >= 3 Then Exit Do
                Thread.Sleep(25)
            End Try
        Loop
    End Sub

    Private Function SanitizeKV(s As String) As String
        If s Is Nothing Then Return ""
        ' The pipe separates fields in the log line, so it becomes '/' in POS and DCS values and
        ' '¦' in the message. CR and LF become spaces so each entry stays on one line.
        Return s.Replace("|", "/").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Private Function SanitizeMsg(s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace("|", "¦").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

#End Region

End Module
