' Holds plain data classes and a helper that drives a Windows service into a running state.
' JalveTec, TelmeDorRespuestaTransaccion and BradaDexRespuestaPinpad are auto-property bags with
' no logic. WindowsServiceManager opens a new ServiceController for each call, refreshes it, acts
' on the current status and waits with a fixed timeout. Every outcome, including any exception, is
' returned as a ServiceActionResult built through its Ok or Fail factory, so callers check Success
' rather than catching errors.
Imports System.ServiceProcess

''' <summary>
''' Only stores values and has no validation. Ports and Timeout are strings, so any consumer has to
''' parse them itself.
''' </summary>
Public Class JalveTec

    Public Property POS As String
    Public Property IP As String
    Public Property Puerto As String
    Public Property Timeout As String
    Public Property Llave As String
    Public Property NegocioPesos As String
    Public Property NegocioDolares As String
    Public Property TerminalPesos As String
    Public Property TerminalDolares As String
    Public Property SocketIP As String
    Public Property SocketPort As String
    Public Property HTTP_Address As String
    Public Property HTTP_Port As String
    Public Property TerminalCOM As String
    Public Property Cashback As String
    Public Property Puerto_Update As String
    Public Property Usuario As String
    Public Property Contraseña As String
    Public Property IP_2 As String
    Public Property Puerto_2 As String
    Public Property Response As String
    Public Property Trama As String
    ''' <summary>
    ''' TunnelTimeout, CvmLimit and Debug are the only non-string members and start at zero until
    ''' assigned. The string members start as Nothing.
    ''' </summary>
    Public Property TunnelTimeout As Integer
    Public Property CvmLimit As Decimal
    Public Property Debug As Decimal
    Public Property CtlsLabel As String
    Public Property FirmaChip As String
    Public Property FirmaCtls As String
    Public Property FirmaNormal As String
End Class

''' <summary>
''' Only stores values. Amounts are Decimal and several identifiers are Long, so they start at zero
''' when unset, while unset string fields stay Nothing.
''' </summary>
Public Class TelmeDorRespuestaTransaccion
    Public Property trn_internal_respcode As Integer
    Public Property trn_msg_host As String
    Public Property trn_reauths As String
    Public Property trn_id As Long
    Public Property trn_internal_mer_id As String
    Public Property trn_internal_ter_id As String
    Public Property trn_key As String
    Public Property trn_external_mer_id As String
    Public Property trn_external_ter_id As String
    Public Property trn_pro_id As String
    Public Property trn_amount As Decimal
    Public Property trn_tip_amount As Decimal
    Public Property trn_cashback_amount As Decimal
    Public Property trn_auth_code As String
    Public Property trn_aco_id As String
    Public Property trn_pro_name As String
    Public Property trn_qty_pay As Integer
    Public Property trn_bat_number_external As String
    Public Property trn_cardholder_name As String
    Public Property trn_host_date As String
    Public Property trn_host_hour As String
    Public Property trn_type_id As Long
    Public Property trn_subtype_id As Long
    Public Property trn_fechaTrans As String
    Public Property trn_input_mode As Integer
    Public Property mer_legend1 As String
    Public Property mer_legend2 As String
    Public Property mer_legend3 As String
    Public Property trn_pre_type As Integer
    Public Property trn_cur_id1 As Integer
    Public Property trn_string_respuesta As String
    Public Property trn_trama As String
    Public Property trn_referencia_1 As String
    Public Property trn_referencia_2 As String
    Public Property trn_referencia_3 As String
    Public Property trn_cur_id As String
    Public Property trn_fe As Integer
    Public Property trn_AID As String
    Public Property trn_assembly As String
    Public Property trn_fii As String
    Public Property trn_token_B5 As String
    Public Property trn_token_B6 As String
    Public Property trn_token_ER As String
    Public Property trn_token_ET As String
    Public Property trn_label As String
    Public Property trn_aprnam As String
    Public Property trn_emv_cryptogram As String


    Public Property documento As String
    Public Property documentoDesc As String
    Public Property fii As String
    Public Property ctlsString As String
    Public Property firma As String

End Class

''' <summary>
''' Two string fields with no behaviour of their own.
''' </summary>
Public Class BradaDexRespuestaPinpad
    Public Property response As String
    Public Property trama As String
End Class

''' <summary>
''' Resultado de la operación de servicio.
''' </summary>
Public NotInheritable Class ServiceActionResult
    ''' <summary>
    ''' All three properties are read-only, so a result cannot change after one of the factories
    ''' creates it.
    ''' </summary>
    Public ReadOnly Property Success As Boolean
    Public ReadOnly Property Message As String
    ''' <summary>
    ''' Nullable because the manager passes Nothing when an exception stopped it from reading the
    ''' service status.
    ''' </summary>
    Public ReadOnly Property Status As ServiceControllerStatus?

    ''' <summary>
    ''' Private, so Ok and Fail are the only ways to build a result and Success always matches the
    ''' factory used.
    ''' </summary>
    Private Sub New(success As Boolean, message As String, status As ServiceControllerStatus?)
        ' Writes the compiler-generated backing fields of the read-only auto-properties, which is
        ' allowed only inside the class.
        Me._Success = success
        Me._Message = message
        Me._Status = status
    End Sub

    Public Shared Function Ok(message As String, status As ServiceControllerStatus?) As ServiceActionResult
        Return New ServiceActionResult(True, message, status)
    End Function

    Public Shared Function Fail(message As String, status As ServiceControllerStatus?) As ServiceActionResult
        Return New ServiceActionResult(False, message, status)
    End Function
End Class

''' <summary>
''' Administra un servicio de Windows y lo deja listo para trabajar
''' (inicia o reinicia). Incluye utilitarios de apoyo.
''' </summary>
Public NotInheritable Class WindowsServiceManager
    Implements IDisposable

    Private ReadOnly _serviceName As String
    ''' <summary>
    ''' Applied to each WaitForStatus call separately. A restart waits twice, so it can take up to
    ''' about twice this value.
    ''' </summary>
    Private ReadOnly _timeout As TimeSpan

    ''' <summary>
    ''' Crea una instancia del administrador.
    ''' </summary>
    ''' <param name="serviceName">Nombre del servicio (ServiceName de Windows).</param>
    Public Sub New(serviceName As String)
        ' With this overload each wait is limited to 10 seconds, so a restart can block for
        ' roughly 20 seconds.
        Me.New(serviceName, TimeSpan.FromSeconds(10))
    End Sub

    ''' <summary>
    ''' Crea una instancia del administrador con un timeout personalizado.
    ''' </summary>
    Public Sub New(serviceName As String, timeout As TimeSpan)
        _serviceName = serviceName
        _timeout = timeout
    End Sub

    ''' <summary>
    ''' Each operation gets its own controller inside a Using block, so no handle is kept between
    ''' calls.
    ''' </summary>
    Private Function CreateController() As ServiceController
        Return New ServiceController(_serviceName)
    End Function

    ''' <summary>
    ''' Garantiza que el servicio termine en estado "Running".
    ''' Si está detenido -> lo inicia.
    ''' Si está corriendo -> lo reinicia.
    ''' </summary>
    Public Function StartOrRestart() As ServiceActionResult
        Try
            Using sc As ServiceController = CreateController()
                ' Refresh makes Status read the live state instead of a cached value.
                sc.Refresh()

                ' Maps the live state to an action: Stopped is started, Running and Paused are
                ' stopped and then started, pending states are rejected, and anything else is
                ' reported as a failure.
                Select Case sc.Status
                    Case ServiceControllerStatus.Stopped
                        sc.Start()
                        ' If Running is not reached in time, WaitForStatus throws a timeout
                        ' exception, which the outer Catch turns into Fail with a Nothing status.
                        sc.WaitForStatus(ServiceControllerStatus.Running, _timeout)
                        ' Refreshes again so the returned Status is the state after the wait, not
                        ' the one read before it.
                        sc.Refresh()
                        Return ServiceActionResult.Ok("Servicio iniciado con éxito.", sc.Status)

                    ' Transitional states are not waited on. The caller gets a Fail and is
                    ' expected to call again later.
                    Case ServiceControllerStatus.StartPending,
                         ServiceControllerStatus.StopPending,
                         ServiceControllerStatus.ContinuePending,
                         ServiceControllerStatus.PausePending
                        Return ServiceActionResult.Fail($"El servicio está cambiando de estado ({sc.Status}). Intenta de nuevo en unos segundos.", sc.Status)

                    Case ServiceControllerStatus.Running
                        ' Checked first so the method returns a clear Fail instead of relying on
                        ' Stop to throw for a service that refuses to stop.
                        If sc.CanStop = False Then
                            Return ServiceActionResult.Fail("El servicio no permite detenerse (CanStop = False).", sc.Status)
                        End If
                        sc.Stop()
                        ' Start is issued only after the stop has fully finished. Starting while
                        ' the service is still StopPending would fail.
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, _timeout)
                        sc.Refresh()
                        sc.Start()
                        sc.WaitForStatus(ServiceControllerStatus.Running, _timeout)
                        sc.Refresh()
                        Return ServiceActionResult.Ok("Servicio reiniciado con éxito.", sc.Status)

                    ' A paused service is not resumed with Continue. It gets the same full
                    ' stop-then-start sequence as a running one.
                    Case ServiceControllerStatus.Paused
                        If sc.CanStop = False Then
                            Return ServiceActionResult.Fail("El servicio está en Pausa y no admite detenerse.", sc.Status)
                        End If
                        sc.Stop()
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, _timeout)
                        sc.Refresh()
                        sc.Start()
                        sc.WaitForStatus(ServiceControllerStatus.Running, _timeout)
                        sc.Refresh()
                        Return ServiceActionResult.Ok("Servicio reiniciado desde Pausa con éxito.", sc.Status)

                    ' Handles any status value not covered by the cases above.
                    Case Else
                        Return ServiceActionResult.Fail($"Estado no manejado: {sc.Status}", sc.Status)
                End Select
            End Using
        Catch ex As Exception
            ' Any exception, for example a missing service, lack of permission or a wait timeout,
            ' becomes a Fail whose Status is Nothing.
            Return ServiceActionResult.Fail($"Error al manejar el servicio: {ex.Message}", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Detiene el servicio si está corriendo. Si ya está detenido, devuelve éxito.
    ''' </summary>
    Public Function [Stop]() As ServiceActionResult
        Try
            Using sc As ServiceController = CreateController()
                sc.Refresh()
                ' Only the Running state triggers a stop. Paused or pending services go to the
                ' Else branch and get Ok with their current status, for example Ok with Status =
                ' Paused.
                If sc.Status = ServiceControllerStatus.Running Then
                    If sc.CanStop = False Then
                        Return ServiceActionResult.Fail("El servicio no permite detenerse (CanStop = False).", sc.Status)
                    End If
                    sc.Stop()
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, _timeout)
                    sc.Refresh()
                    Return ServiceActionResult.Ok("Servicio detenido con éxito.", sc.Status)
                Else
                    Return ServiceActionResult.Ok("El servicio no está en ejecución.", sc.Status)
                End If
            End Using
        Catch ex As Exception
            Return ServiceActionResult.Fail($"Error al detener el servicio: {ex.Message}", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Devuelve una descripción legible del estado actual del servicio.
    ''' </summary>
    Public Function Query() As ServiceActionResult
        Try
            Using sc As ServiceController = CreateController()
                sc.Refresh()
                ' Builds a two-line message such as "Estado actual: Iniciado" followed by "Puede
                ' detenerse: Sí". It always returns Ok unless reading the status throws.
                Dim statusText As String = StatusToText(sc.Status)
                Dim canStop As String = If(sc.CanStop, "Sí", "No")
                Dim message As String = $"Estado actual: {statusText}{Environment.NewLine}Puede detenerse: {canStop}"
                Return ServiceActionResult.Ok(message, sc.Status)
            End Using
        Catch ex As Exception
            Return ServiceActionResult.Fail($"Error al consultar el estado: {ex.Message}", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Convierte el enumerado a un texto legible.
    ''' </summary>
    Public Shared Function StatusToText(status As ServiceControllerStatus) As String
        ' Shared, so it can be used without a manager. Values without a Spanish label fall back to
        ' the enum member name.
        Select Case status
            Case ServiceControllerStatus.Running : Return "Iniciado"
            Case ServiceControllerStatus.Stopped : Return "Detenido"
            Case ServiceControllerStatus.Paused : Return "Pausado"
            Case ServiceControllerStatus.StartPending : Return "Iniciando (StartPending)"
            Case ServiceControllerStatus.StopPending : Return "Deteniendo (StopPending)"
            Case ServiceControllerStatus.ContinuePending : Return "Reanudando (ContinuePending)"
            Case ServiceControllerStatus.PausePending : Return "Pausando (PausePending)"
            Case Else : Return status.ToString()
        End Select
    End Function

    ''' <summary>
    ''' Left empty because every controller is created and disposed within a single method call.
    ''' Implementing IDisposable still lets callers wrap the manager in Using.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Nada que liberar actualmente.
    End Sub
End Class
