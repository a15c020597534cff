' Form that shows and edits four label and signature texts kept in the PdvEvoCfg table of BDPdv.
' LoadData runs on form Load and on Button1; it reads the configuration for mPos into the shared
' ConfiguracionBradaDex and copies its four texts into the text boxes. Button2 calls SaveData,
' which writes the four boxes back with a single UPDATE and then calls LoadData so the boxes show
' what was stored.
Imports System.Data.SqlClient

Public Class Labels

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        LoadData()
    End Sub

    Private Sub Labels_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadData()
    End Sub

    Public Sub LoadData()

        ConfiguracionBradaDex = BradaDexLeerConfiguracionBDPdv(mPos)
        ' A POS of "9999" is the read-failure marker. An empty POS falls through both branches and
        ' leaves the boxes unchanged.
        If ConfiguracionBradaDex.POS = "9999" Then
            MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            If ConfiguracionBradaDex.POS <> "" Then
                TxbCtls.Text = ConfiguracionBradaDex.CtlsLabel.TrimEnd
                TxbFirmaChip.Text = ConfiguracionBradaDex.FirmaChip.TrimEnd
                TxbFirmaCtls.Text = ConfiguracionBradaDex.FirmaCtls.TrimEnd
                TxbFirmaNormal.Text = ConfiguracionBradaDex.FirmaNormal.TrimEnd
            End If
        End If
    End Sub


    Public Sub SaveData()

        ' There is no WHERE clause, so every row of PdvEvoCfg receives the same four values.
        Dim SqlStr = "UPDATE PdvEvoCfg Set PdvEvoCfg_CtlsLabel = @PdvEvoCfg_CtlsLabel, " & _
        "PdvEvoCfg_FirmaChip = @PdvEvoCfg_FirmaChip, " & _
        "PdvEvoCfg_FirmaCtls = @PdvEvoCfg_FirmaCtls, " & _
        "PdvEvoCfg_FirmaNormal = @PdvEvoCfg_FirmaNormal"

        Dim Ret As Integer

        Try
            Using Cnn As New SqlConnection(modStrCnnBDPdv)
                Using Cmm As New SqlCommand
                    With Cmm
                        .Connection = Cnn
                        .CommandType = CommandType.Text
                        .CommandText = SqlStr
                        ' TrimEnd here matches the TrimEnd on load, so trailing spaces never reach
                        ' the database or come back from it.
                        .Parameters.Add("@PdvEvoCfg_CtlsLabel", SqlDbType.VarChar).Value = TxbCtls.Text.TrimEnd
                        .Parameters.Add("@PdvEvoCfg_FirmaChip", SqlDbType.VarChar).Value = TxbFirmaChip.Text.TrimEnd
                        .Parameters.Add("@PdvEvoCfg_FirmaCtls", SqlDbType.VarChar).Value = TxbFirmaCtls.Text.TrimEnd
                        .Parameters.Add("@PdvEvoCfg_FirmaNormal", SqlDbType.VarChar).Value = TxbFirmaNormal.Text.TrimEnd
                    End With
                    Cnn.Open()
                    Ret = Cmm.ExecuteScalar
                    Cmm.Parameters.Clear()
                End Using
            End Using
            MessageBox.Show("Datos grabados en BD correctamente!.", "Configuracion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading shows the stored values, or the "9999" error if the read fails.
            LoadData()

        Catch Ex As Exception
            ' Any failure lands here, including a connection failure, the 10-second timeout or an
            ' SQL error. No reload follows, so the boxes keep the user's unsaved edits.
            MessageBox.Show("Error al grabar datos en BD!." & vbCrLf & vbCrLf & Ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        SaveData()
    End Sub

End Class
