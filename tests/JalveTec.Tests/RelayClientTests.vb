Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The relay client every relay job goes through.
''' </summary>
Public Class RelayClientTests

    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    <Fact>
    Public Sub WhenNothingListens_TheReplyIsTheSynthetic404Frame()
        ' Binding to port 0 and stopping at once yields a local port on which nothing listens.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' A 2000 ms TunnelTimeout keeps the failed attempt short.
        ConfiguracionBradaDex = New JalveTec With {.TunnelTimeout = 2000}

        ' The failed connection comes back as a reply frame with code 404 and the sent dcs_form
        ' echoed at the end, and RespuestaAClase parses it like any reply.
        Dim reply As String = BradaDexStartClientv5("dcs_form=SHOWCONF", "127.0.0.1", port.ToString())

        Assert.StartsWith("|Respuesta=trn_internal_respcode=404&trn_msg_host=", reply)
        Assert.EndsWith("|dcs_form=SHOWCONF|", reply)
        Assert.Equal(404, RespuestaAClase(reply).trn_internal_respcode)
    End Sub

End Class
