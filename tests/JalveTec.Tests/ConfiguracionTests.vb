Imports System.Drawing

''' <summary>
''' The start form as the program opens it and its stunnel buttons.
''' </summary>
Public Class ConfiguracionTests

    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    <Fact>
    Public Sub TheStartFormLoadsTerminal00AndControlsStunnel()
        File.Delete(strDatFile)
        Using form As New Configuracion
            form.Show()

            ' The runner's first argument stands where the terminal does; it is no number, so "00".
            Assert.Equal("00", mPos)
            Assert.Equal(0, form.cboPos.SelectedIndex)
            Assert.False(File.Exists(strDatFile))
            Assert.Equal("127.0.0.1", form.TxbIp_2.Text)
            Assert.Equal("11000", form.TxbPuerto_2.Text)
            Assert.Equal("Ambiente de Produccion", form.lblEnv.Text)
            Assert.StartsWith("Estado actual: ", form.TxbRespuesta.Text)

            form.StunnelStop()
            Assert.Equal(Color.LightCoral, form.BtnStateStunnel.BackColor)
            form.StunnelRestart()
            Assert.Equal("Servicio iniciado con éxito.", form.TxbRespuesta.Text)
            Assert.Equal(Color.LightGreen, form.BtnStateStunnel.BackColor)
        End Using
    End Sub

End Class
