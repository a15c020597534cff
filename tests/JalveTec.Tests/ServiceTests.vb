Imports System.ServiceProcess

''' <summary>
''' The stunnel and upayservice services and the port switch of the pinpad key load.
''' </summary>
Public Class ServiceTests

    ' Where the program keeps stunnel.conf; MONO_IOMAP=all puts it below the folder the tests run in.
    Private Const ConfFolder As String = "C:/PelviLor/RelaySinPantallas/StunnelIC2"
    Private Const ConfFile As String = "C:\PelviLor\RelaySinPantallas\StunnelIC2\stunnel.conf"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Prepare resets the shared module state and the
    ''' current folder before every test.
    ''' </summary>
    Public Sub New()
        TestEnvironment.Prepare()
        ' The test files are written straight into ConfFile, so its folder must already exist or
        ' WriteAllText would fail.
        Directory.CreateDirectory(ConfFolder)
    End Sub

    <Fact>
    Public Sub StartOrRestartStopAndQueryReportTheServiceState()
        Dim svc As New WindowsServiceManager("stunnel", TimeSpan.FromSeconds(2))
        ' Only the status is checked here, because the message depends on whether the service was
        ' already running.
        Assert.Equal(ServiceControllerStatus.Running, svc.StartOrRestart().Status)

        Dim stopped As ServiceActionResult = svc.Stop()
        Assert.Equal("Servicio detenido con éxito.", stopped.Message)
        Assert.Equal(ServiceControllerStatus.Stopped, stopped.Status)
        ' Stopping a stopped service is reported with its own message rather than as a second
        ' success.
        Assert.Equal("El servicio no está en ejecución.", svc.Stop().Message)
        Assert.Equal("Estado actual: Detenido" & Environment.NewLine & "Puede detenerse: No", svc.Query().Message)

        Dim started As ServiceActionResult = svc.StartOrRestart()
        Assert.Equal("Servicio iniciado con éxito.", started.Message)
        Assert.Equal(ServiceControllerStatus.Running, started.Status)
        ' Since the service was just started, this call restarts it.
        Assert.Equal("Servicio reiniciado con éxito.", svc.StartOrRestart().Message)
        Assert.Equal("Estado actual: Iniciado" & Environment.NewLine & "Puede detenerse: Sí", svc.Query().Message)
    End Sub

    <Fact>
    Public Sub AnUnknownServiceFailsWithNoState()
        ' Query gives a result with Success False and a null status instead of throwing.
        Dim result As ServiceActionResult = New WindowsServiceManager("noexiste").Query()

        Assert.False(result.Success)
        Assert.Null(result.Status)
        Assert.StartsWith("Error al consultar el estado: ", result.Message)
    End Sub

    <Fact>
    Public Sub CambiarPuertoStunnelConf_ChangesOnlyTheCapituloXConnectPort()
        ' There are three sections with connect lines, so the check catches any edit outside
        ' CAPITULOX.
        File.WriteAllText(ConfFile, "[OTRO]" & vbLf & "connect = 10.0.0.1:1111" & vbLf &
                          "[CAPITULOX]" & vbLf & "client = yes" & vbLf & "connect = 127.0.0.1:30173" & vbLf &
                          "[ULTIMO]" & vbLf & "connect = 10.0.0.2:2222" & vbLf)

        Assert.True(CambiarPuertoStunnelConf(30171))

        ' Only 30173 changes to 30171; the other sections and the vbLf line endings must be left
        ' exactly as they were.
        Assert.Equal("[OTRO]" & vbLf & "connect = 10.0.0.1:1111" & vbLf &
                     "[CAPITULOX]" & vbLf & "client = yes" & vbLf & "connect = 127.0.0.1:30171" & vbLf &
                     "[ULTIMO]" & vbLf & "connect = 10.0.0.2:2222" & vbLf, File.ReadAllText(ConfFile))
    End Sub

    <Fact>
    Public Sub TheKeyLoadInTestsPutsStunnelBackOnTheSalesPortWithBothServicesRunning()
        File.WriteAllText(ConfFile, "[CAPITULOX]" & vbLf & "connect = 127.0.0.1:1" & vbLf)
        mTestEnv = 1
        mInitPort = "30171"
        mVtasPort = "30173"
        ' upayservice is stopped first, so the Running check at the end shows that the key load
        ' started it again.
        Call New WindowsServiceManager("upayservice").Stop()

        BradaDexInicializarPinpadStunnel("01", "1071", True)

        Assert.Equal("[CAPITULOX]" & vbLf & "connect = 127.0.0.1:30173" & vbLf, File.ReadAllText(ConfFile))
        Assert.Equal(ServiceControllerStatus.Running, New WindowsServiceManager("stunnel").Query().Status)
        Assert.Equal(ServiceControllerStatus.Running, New WindowsServiceManager("upayservice").Query().Status)
    End Sub

End Class
