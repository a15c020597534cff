' Edits per-terminal connection settings (addresses, ports, keys, timeouts, cashback, CVM limit,
' debug flag) for terminals 00 to 99. It moves them between the text boxes, the file in
' strDatFile, the BradaDex calls and the PdvEvoCfg table in BDPdv. Load takes terminal, SQL server
' and cashier from the command line or from LeerArchivoDat, fills the terminal list, reads that
' terminal's row and shows it. The buttons chain steps in a fixed order: the stunnel call runs
' first and leaves its request and reply in mStrTramaEnv and mStrTramaResp, which the following
' BDPdv save or read then shows. Module values such as mPos, modSvrSQL, mEmp, mTestEnv and the two
' ports are shared by every method and written to the file before most service and database calls,
' and a second part starts, stops and queries a local Windows service through svc.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.ServiceProcess
Imports JalveTec.BradaDex

Public Class Configuracion

    ''' <summary>
    ''' Created in Load with the service name and a 10-second TimeSpan; every Stunnel method goes
    ''' through it, so it must exist before StunnelState runs at the end of Load.
    ''' </summary>
    Private svc As WindowsServiceManager
    
    Private Sub Configuracion_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Clears every TextBox on the form, nested ones included, before any value is loaded.
        ClearData(Controls)
        svc = New WindowsServiceManager("stunnel", TimeSpan.FromSeconds(10))
        ' Argument 0 is the program path, so a count of 1 means no arguments and the values come
        ' from the file. With arguments, positions 1 to 3 set terminal, SQL server and cashier,
        ' and any further ones are ignored. Missing later ones keep their earlier value; for
        ' example, two arguments set only mPos.
        If Environment.GetCommandLineArgs.Count = 1 Then
            LeerArchivoDat()
        Else
            For i As Integer = 0 To Environment.GetCommandLineArgs.Count - 1
                Select Case i
                    Case 1
                        mPos = Environment.GetCommandLineArgs(i)
                    Case 2
                        modSvrSQL = Environment.GetCommandLineArgs(i)
                        ' The connection string is rebuilt whenever the server changes, here and
                        ' in TxbInstancia_TextChanged, so every query uses the latest server name.
                        modStrCnnBDPdv = "Server=" + modSvrSQL + ";uid=sa;pwd=YOUR_PASSWORD;database=BDPdv;Connection Timeout=10"
                    Case 3
                        mEmp = Environment.GetCommandLineArgs(i)
                End Select
            Next
        End If
        ' PdvEvoCfg must exist before CboLoad lists the configured terminals.
        BradaDex.RevisarBDPdv()
        loadData = True
        CboLoad()

        ' The terminal from the arguments or the file is selected while loadData is still True, so
        ' the handler neither reads it nor rewrites the file; LeerConfiguracion below reads it once.
        ' mPos takes the list's form, as in the handler: "2" becomes "02", and text that is no
        ' number selects "00".
        cboPos.SelectedIndex = CInt(Val(mPos))
        mPos = cboPos.SelectedIndex.ToString.PadLeft(2, "0"c)
        loadData = False
        ' Reads the selected terminal's row into ConfiguracionBradaDex; the boxes are filled from
        ' it only at the Variables_a_Txb call below.
        LeerConfiguracion()
        ' Assigning the box also runs TxbCajero_TextChanged, which copies the same text back into
        ' mEmp.
        TxbCajero.Text = mEmp
        ' NumericUpDown.Value throws if mInitPort or mVtasPort lie outside the control's Minimum
        ' to Maximum range.
        NudInitPort.Value = mInitPort
        NudVtasPort.Value = mVtasPort
        ' If the box shows no text while Value holds a number, the text is rebuilt from Value as a
        ' whole number, e.g. 8443 gives "8443".
        If String.IsNullOrEmpty(NudInitPort.Text) Then
            NudInitPort.Text = Convert.ToInt32(NudInitPort.Value).ToString()
        End If
        If String.IsNullOrEmpty(NudVtasPort.Text) Then
            NudVtasPort.Text = Convert.ToInt32(NudVtasPort.Value).ToString()
        End If
        ' If LeerConfiguracion returned early, ConfiguracionBradaDex still holds whatever that
        ' read returned, and that is what is shown.
        Variables_a_Txb(ConfiguracionBradaDex)
        TxbIp_2.Text = ConfiguracionBradaDex.IP_2
        TxbPuerto_2.Text = ConfiguracionBradaDex.Puerto_2
        TxbUsuario.Text = ConfiguracionBradaDex.Usuario
        TxbContraseña.Text = ConfiguracionBradaDex.Contraseña

        ' Raises TxbInstancia_TextChanged, which rebuilds modStrCnnBDPdv from the same server
        ' name.
        TxbInstancia.Text = modSvrSQL
        ' When the index changes this runs CboAmb_SelectedIndexChanged, which also shows or hides
        ' the test-only port, cashier and tunnel controls; mTestEnv must be a valid index of
        ' CboAmb.
        CboAmb.SelectedIndex = mTestEnv
        If mTestEnv = 0 Then
            BtnInicializarPinpad.Visible = False
            lblEnv.Text = "Ambiente de Produccion"
        Else
            BtnInicializarPinpad.Visible = True
            lblEnv.Text = "Ambiente de Pruebas"
        End If
        ' Queries the service once so the state button has its color when the form opens.
        StunnelState()
    End Sub

    ''' <summary>
    ''' Sends the values in the text boxes to BradaDex and keeps the returned request and reply in
    ''' mStrTramaEnv and mStrTramaResp, which GrabarConfiguracionBDPdv later shows.
    ''' </summary>
    Sub GrabarConfiguracionStunnel()
        ' Cleared first so frames from an earlier action are not carried into the database step.
        mStrTramaResp = String.Empty
        mStrTramaEnv = String.Empty
        ' The only place the NumericUpDown ports are copied into mInitPort and mVtasPort, so
        ' GrabaArchivoDat next saves what is on screen.
        mInitPort = NudInitPort.Value
        mVtasPort = NudVtasPort.Value
        GrabaArchivoDat()
        TxbRespuesta.Clear()
        TxbTrama.Clear()

        Dim ConfiguracionTxb As JalveTec = Txb_A_Variables()

        Dim ConfiguracionGrabada As JalveTec = BradaDex.BradaDexGrabarConfiguracionStunnel(ConfiguracionTxb)
        TxbRespuesta.Text = ConfiguracionGrabada.Response
        TxbTrama.Text = ConfiguracionGrabada.Trama
        mStrTramaResp = ConfiguracionGrabada.Response
        mStrTramaEnv = ConfiguracionGrabada.Trama

        ' The boxes get back the trimmed values that were sent, e.g. " 30 " shows as "30".
        TxbIp_2.Text = ConfiguracionTxb.IP_2
        TxbPuerto_2.Text = ConfiguracionTxb.Puerto_2
        TxbUsuario.Text = ConfiguracionTxb.Usuario
        TxbContraseña.Text = ConfiguracionTxb.Contraseña
        TxbTunnelTimeout.Text = ConfiguracionTxb.TunnelTimeout
    End Sub

    ''' <summary>
    ''' Asks BradaDex for the configuration and fills all boxes from it. It then overwrites the
    ''' tunnel fields from ConfiguracionBradaDex and the ports from the file. Any exception shows
    ''' its message and leaves the boxes as far as they got.
    ''' </summary>
    Sub LeerConfiguracionStunnel()
        TxbRespuesta.Clear()
        TxbTrama.Clear()
        Try
            ' Saves the current terminal, server, cashier, environment and ports to the file
            ' before the call.
            GrabaArchivoDat()
            Dim ConfiguracionLeida As JalveTec = BradaDex.BradaDexLeerConfiguracionStunnel
            Variables_a_Txb(ConfiguracionLeida)
            TxbRespuesta.Text = ConfiguracionLeida.Response
            TxbTrama.Text = ConfiguracionLeida.Trama
            mStrTramaResp = ConfiguracionLeida.Response
            mStrTramaEnv = ConfiguracionLeida.Trama

            ' These fields are filled from ConfiguracionBradaDex, not from ConfiguracionLeida.
            TxbIp_2.Text = ConfiguracionBradaDex.IP_2
            TxbPuerto_2.Text = ConfiguracionBradaDex.Puerto_2
            TxbUsuario.Text = ConfiguracionBradaDex.Usuario
            TxbContraseña.Text = ConfiguracionBradaDex.Contraseña
            TxbTunnelTimeout.Text = ConfiguracionBradaDex.TunnelTimeout

            ' Reloads the two ports from the file just written, then shows them.
            LeerArchivoDatPorts()
            NudInitPort.Value = mInitPort
            NudVtasPort.Value = mVtasPort
            If String.IsNullOrEmpty(NudInitPort.Text) Then
                NudInitPort.Text = Convert.ToInt32(NudInitPort.Value).ToString()
            End If
            If String.IsNullOrEmpty(NudVtasPort.Text) Then
                NudVtasPort.Text = Convert.ToInt32(NudVtasPort.Value).ToString()
            End If

        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the current terminal, the trimmed cashier and whether the tunnel ports apply. The
    ''' reply goes straight to the boxes and is not kept in mStrTramaResp.
    ''' </summary>
    Sub InicializarPinpadSTunnel()
        GrabaArchivoDat()
        TxbRespuesta.Clear()
        TxbTrama.Clear()

        Dim Response As BradaDexRespuestaPinpad = BradaDex.BradaDexInicializarPinpadStunnel(mPos, TxbCajero.Text.Trim(), ChkTunnelPort.Checked)
        TxbRespuesta.Text = Response.response
        TxbTrama.Text = Response.trama

        TxbIp_2.Text = ConfiguracionBradaDex.IP_2
        TxbPuerto_2.Text = ConfiguracionBradaDex.Puerto_2
        TxbUsuario.Text = ConfiguracionBradaDex.Usuario
        TxbContraseña.Text = ConfiguracionBradaDex.Contraseña
    End Sub

    ''' <summary>
    ''' Stores the boxes' values in PdvEvoCfg. For terminal "00" it writes the same values to "00"
    ''' and to every terminal listed in PdvPos; otherwise it writes only to mPos. Successful
    ''' terminals join listaConfiguradas so the list redraws them as configured.
    ''' </summary>
    Sub GrabarConfiguracionBDPdv()

        TxbTrama.Clear()
        ' Shows the frame left by GrabarConfiguracionStunnel, which BtnGrabarBD runs just before.
        TxbTrama.Text = mStrTramaEnv

        GrabaArchivoDat()

        Dim ConfiguracionTxb As JalveTec = Txb_A_Variables()
        If mPos = "00" Then
            Dim Correctas As Integer = 0
            Dim Erroneas As Integer = 0
            Dim ListaErrores As New List(Of String)
            Dim listaPos As New List(Of String)
            ' On a read error GetBdPdvPosDt returns an empty table, so only "00" is saved.
            Dim dt As DataTable = GetBdPdvPosDt()

            ' The "00" row is saved as well; LeerConfiguracionBDPdv falls back to it for terminals
            ' without their own row.
            listaPos.Add("00")

            For Each row As DataRow In dt.Rows
                ' The first column is the trimmed PdvPos_Cve; it is passed as stored and padded
                ' only when added to listaConfiguradas.
                Dim pos As String = row(0)
                listaPos.Add(pos)
            Next

            ' All terminals are written in one transaction; a failure on one is recorded and the
            ' rest continue.
            Dim resultados As List(Of BradaDexResultado) = BradaDexGrabarAllBDPdv(listaPos, ConfiguracionTxb)
            For Each resultado As BradaDexResultado In resultados
                If resultado.Exito Then
                    Correctas += 1
                    ' Padded so it matches the two-digit prefix that cboPos_DrawItem compares,
                    ' e.g. "7" becomes "07". A terminal can be added more than once, which
                    ' Contains tolerates.
                    listaConfiguradas.Add(resultado.Pos.PadLeft(2, "0"c))
                Else
                    Erroneas += 1
                    ListaErrores.Add(resultado.Pos)
                End If
            Next
            ' Example: "00" plus three PdvPos rows, one of them failing, gives "Datos de 3
            ' terminales grabados en BD correctamente!.", then the error line with 1 and that
            ' terminal's code.
            Dim mensaje As String = "Datos de " & Correctas & " terminales grabados en BD correctamente!."
            If Erroneas > 0 Then mensaje &= vbNewLine + vbNewLine + "Datos de " & Erroneas & " terminales grabados con error!!." + vbNewLine + String.Join(", ", ListaErrores.ToArray)

            TxbRespuesta.Text = mensaje
            ' Repaints the list so the new entries are drawn bold green.
            cboPos.Refresh()

        Else
            Dim GrabadaConfiguracionBDPdv As Boolean = BradaDex.BradaDexGrabarConfiguracionBDPdv(mPos, ConfiguracionTxb)
            If GrabadaConfiguracionBDPdv Then
                ' mStrTramaResp still holds the stunnel reply from the preceding step, so both
                ' appear together.
                TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Datos de terminal " & mPos & " grabados en BD correctamente!."
                listaConfiguradas.Add(mPos.PadLeft(2, "0"c))
                cboPos.Refresh()
            Else
                TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Error al grabar datos en BD!."
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the row for mPos into ConfiguracionBradaDex and shows it in the boxes. A POS of "9999"
    ''' is treated as a database access error and stops here.
    ''' </summary>
    Sub LeerConfiguracionBDPdv()
        TxbTrama.Clear()
        GrabaArchivoDat()
        ConfiguracionBradaDex = BradaDex.BradaDexLeerConfiguracionBDPdv(mPos)
        If ConfiguracionBradaDex.POS = "9999" Then
            MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' An empty POS means no row for this terminal, so the default row "00" is offered instead.
        ' If the user declines, the boxes keep their values while ConfiguracionBradaDex keeps the
        ' empty result.
        If ConfiguracionBradaDex.POS = "" Then
            Dim resultado As Integer = MessageBox.Show("Terminal " & mPos & " no tiene valores de configuracion, Quiere que se tomen los valores por defecto?.", "Configuracion no encontrada", MessageBoxButtons.YesNo)
            If resultado = DialogResult.Yes Then
                ' Only the default row is read here; mPos stays unchanged, so a later save writes
                ' these values under the selected terminal.
                ConfiguracionBradaDex = BradaDex.BradaDexLeerConfiguracionBDPdv("00")
                If ConfiguracionBradaDex.POS = "9999" Then
                    MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' With no default row either, it returns with nothing shown.
                If ConfiguracionBradaDex.POS = "" Then
                    Return
                Else
                    Variables_a_Txb(ConfiguracionBradaDex)
                    TxbTrama.Text = mStrTramaEnv
                    TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Datos de terminal por defecto en BD leidos correctamente!."
                End If
            End If
        Else
            Variables_a_Txb(ConfiguracionBradaDex)
            TxbTrama.Text = mStrTramaEnv
            TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Datos de terminal " & mPos & " en BD leidos correctamente!."
        End If
    End Sub

    Private Sub BtnPrueba_Click(sender As Object, e As EventArgs) Handles BtnPrueba.Click
        Dim frm As New Pruebas
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Same lookup and fallback as LeerConfiguracionBDPdv, but it neither writes the file nor fills
    ''' the boxes; Load calls it and fills the boxes itself afterwards.
    ''' </summary>
    Sub LeerConfiguracion()
        ConfiguracionBradaDex = BradaDex.BradaDexLeerConfiguracionBDPdv(mPos)
        If ConfiguracionBradaDex.POS = "9999" Then
            MessageBox.Show("Error accesando BDPdv, favor de revisar propiedades de conexion.", "Configuracion no encontrada", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        If ConfiguracionBradaDex.POS = "" Then
            Dim resultado As Integer = MessageBox.Show("Terminal " & mPos & " no tiene valores de configuracion, Quiere que se tomen los valores por defecto?.", "Configuracion no encontrada", MessageBoxButtons.YesNo)
            If resultado = DialogResult.Yes Then
                ConfiguracionBradaDex = BradaDex.BradaDexLeerConfiguracionBDPdv("00")
                If ConfiguracionBradaDex.POS = "" Then
                    Return
                Else
                    TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Datos de terminal por defecto en BD leidos correctamente!."
                End If
            End If
        Else
            TxbRespuesta.Text = mStrTramaResp + vbNewLine + vbNewLine + "Datos de terminal " & mPos & " en BD leidos correctamente!."
        End If
    End Sub

    Sub Variables_a_Txb(config As JalveTec)
        TxbHTTPAddress.Text = config.HTTP_Address
        TxbHTTPPort.Text = config.HTTP_Port
        TxbIP.Text = config.IP
        TxbLlave.Text = config.Llave
        TxbNegocioDolares.Text = config.NegocioDolares
        TxbNegocioPesos.Text = config.NegocioPesos
        TxbPuerto.Text = config.Puerto
        TxbTerminalCOM.Text = config.TerminalCOM
        TxbSocketIP.Text = config.SocketIP
        TxbSocketPort.Text = config.SocketPort
        TxbTerminalDolares.Text = config.TerminalDolares
        TxbTerminalPesos.Text = config.TerminalPesos
        TxbTimeout.Text = config.Timeout
        TxbCashback.Text = config.Cashback
        TxbPuertoUpdate.Text = config.Puerto_Update
        TxbTunnelTimeout.Text = config.TunnelTimeout
        TxbUsuario.Text = config.Usuario
        TxbContraseña.Text = config.Contraseña
        TxbIp_2.Text = config.IP_2
        TxbPuerto_2.Text = config.Puerto_2
        TxbCvmLimit.Text = config.CvmLimit
        ' Debug holds a CheckState number: 0 unchecked, 1 checked, 2 indeterminate.
        ' Txb_A_Variables writes it back the same way.
        ChkDebug.CheckState = Convert.ToInt32(config.Debug)
    End Sub

    ''' <summary>
    ''' All values are trimmed. TunnelTimeout and CvmLimit end up in Int and Decimal parameters in
    ''' BradaDexGrabarAllBDPdv, so they must hold numbers for that save to succeed.
    ''' </summary>
    Function Txb_A_Variables() As JalveTec
        Dim config As New JalveTec
        config.HTTP_Address = TxbHTTPAddress.Text.Trim()
        config.HTTP_Port = TxbHTTPPort.Text.Trim()
        config.IP = TxbIP.Text.Trim()
        config.Llave = TxbLlave.Text.Trim()
        config.NegocioDolares = TxbNegocioDolares.Text.Trim()
        config.NegocioPesos = TxbNegocioPesos.Text.Trim()
        config.Puerto = TxbPuerto.Text.Trim()
        config.TerminalCOM = TxbTerminalCOM.Text.Trim()
        config.SocketIP = TxbSocketIP.Text.Trim()
        config.SocketPort = TxbSocketPort.Text.Trim()
        config.TerminalDolares = TxbTerminalDolares.Text.Trim()
        config.TerminalPesos = TxbTerminalPesos.Text.Trim()
        config.Timeout = TxbTimeout.Text.Trim()
        config.Puerto_Update = TxbPuertoUpdate.Text.Trim()
        config.Cashback = TxbCashback.Text.Trim()
        config.Usuario = TxbUsuario.Text.Trim()
        config.Contraseña = TxbContraseña.Text.Trim()
        config.IP_2 = TxbIp_2.Text.Trim()
        config.Puerto_2 = TxbPuerto_2.Text.Trim()

        config.TunnelTimeout = TxbTunnelTimeout.Text.Trim()
        config.CvmLimit = TxbCvmLimit.Text.Trim()
        ' Stores the CheckState as its number (0, 1 or 2), which goes into the Int Debug parameter
        ' when saved.
        config.Debug = ChkDebug.CheckState
        Return config
    End Function

    ''' <summary>
    ''' Overwrites strDatFile with six lines in this fixed order: SQL server, terminal, cashier,
    ''' environment index, init port, sales port. Returns True on success; on an error it shows the
    ''' message and returns False, and callers go on either way.
    ''' </summary>
    Function GrabaArchivoDat()
        Try
            Dim objStreamWriter As New StreamWriter(strDatFile, False)
            objStreamWriter.WriteLine(modSvrSQL)
            objStreamWriter.WriteLine(mPos)
            objStreamWriter.WriteLine(mEmp)
            objStreamWriter.WriteLine(mTestEnv)
            objStreamWriter.WriteLine(mInitPort)
            objStreamWriter.WriteLine(mVtasPort)
            objStreamWriter.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    Private Sub BtnGrabarConfiguracion_Click(sender As Object, e As EventArgs) Handles BtnGrabarConfiguracion.Click
        GrabarConfiguracionStunnel()
    End Sub

    Private Sub BtnMostrarConfiguracion_Click(sender As Object, e As EventArgs) Handles BtnMostrarConfiguracion.Click
        LeerConfiguracionStunnel()
    End Sub

    Private Sub BtnInicializarPinpad_Click(sender As Object, e As EventArgs) Handles BtnInicializarPinpad.Click
        InicializarPinpadSTunnel()
    End Sub

    ''' <summary>
    ''' The stunnel save runs first because the BDPdv save shows its frame and puts its reply before
    ''' its own message. ToggleBusy only disables the three service buttons and sets the wait
    ''' cursor.
    ''' </summary>
    Private Sub BtnGrabarBD_Click(sender As Object, e As EventArgs) Handles BtnGrabarBD.Click
        ToggleBusy(True)
        GrabarConfiguracionStunnel()
        GrabarConfiguracionBDPdv()
        ToggleBusy(False)
    End Sub

    ''' <summary>
    ''' Same order for reading: the stunnel read fills the boxes, then the BDPdv read overwrites
    ''' them with the terminal's row when one is found.
    ''' </summary>
    Private Sub BtnLeerBD_Click(sender As Object, e As EventArgs) Handles BtnLeerBD.Click
        ToggleBusy(True)
        LeerConfiguracionStunnel()
        LeerConfiguracionBDPdv()
        ToggleBusy(False)

    End Sub

    ''' <summary>
    ''' Recursively clears each TextBox except TxbPOS. The children of every other control are
    ''' visited, so boxes inside panels or tabs are reached too.
    ''' </summary>
    Sub ClearData(ByVal ctlcol As Control.ControlCollection)
        For Each ctl As Control In ctlcol
            If TypeOf ctl Is TextBox Then
                If ctl.Name = "TxbPOS" Then Continue For
                DirectCast(ctl, TextBox).Clear()
            ElseIf (ctl.Controls IsNot Nothing) OrElse (ctl.Controls.Count <> 0) Then
                ClearData(ctl.Controls)
            End If
        Next
    End Sub

    Private Sub TxbPOS_TextChanged(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Keeps mEmp in step with the box so the next file write and pinpad call use the typed
    ''' cashier.
    ''' </summary>
    Private Sub TxbCajero_TextChanged(sender As Object, e As EventArgs) Handles TxbCajero.TextChanged
        mEmp = TxbCajero.Text
    End Sub

    ''' <summary>
    ''' Blocks typed keys other than numeric characters and control keys such as Backspace; the
    ''' TextChanged handler below removes anything that arrives by paste.
    ''' </summary>
    Private Sub TxbTunnelTimeout_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxbTunnelTimeout.KeyPress
        If Not Char.IsNumber(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Example: pasting "1a5" leaves "15", so the box holds only digits, which the Int
    ''' TunnelTimeout parameter needs.
    ''' </summary>
    Private Sub TxbTunnelTimeout_TextChanged(sender As Object, e As EventArgs) Handles TxbTunnelTimeout.TextChanged
        Dim rgx As New Regex("[^\d]")
        TxbTunnelTimeout.Text = rgx.Replace(TxbTunnelTimeout.Text, "")
    End Sub

    ''' <summary>
    ''' Runs on every keystroke, so the connection string follows the text as it is typed.
    ''' </summary>
    Private Sub TxbInstancia_TextChanged(sender As Object, e As EventArgs) Handles TxbInstancia.TextChanged
        modSvrSQL = TxbInstancia.Text
        modStrCnnBDPdv = "Server=" + modSvrSQL + ";uid=sa;pwd=YOUR_PASSWORD;database=BDPdv;Connection Timeout=10"
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs)
        LeerConfiguracionStunnel()
    End Sub

    ''' <summary>
    ''' Index 0 is production: pinpad initialisation and the test-only controls (tunnel-port check,
    ''' both ports, cashier and their labels) are hidden, and any other index shows them. mTestEnv
    ''' reaches the file on the next GrabaArchivoDat.
    ''' </summary>
    Private Sub CboAmb_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboAmb.SelectedIndexChanged
        mTestEnv = CboAmb.SelectedIndex
        If mTestEnv = 0 Then
            BtnInicializarPinpad.Visible = False
            ChkTunnelPort.Visible = False
            Label27.Visible = False
            NudInitPort.Visible = False
            NudVtasPort.Visible = False
            Label28.Visible = False
            Label23.Visible = False
            TxbCajero.Visible = False
            lblEnv.Text = "Ambiente de Produccion"
        Else
            BtnInicializarPinpad.Visible = True
            ChkTunnelPort.Visible = True
            Label27.Visible = True
            NudInitPort.Visible = True
            NudVtasPort.Visible = True
            Label28.Visible = True
            Label23.Visible = True
            TxbCajero.Visible = True
            lblEnv.Text = "Ambiente de Pruebas"
        End If
    End Sub

    ' Restart
    Private Sub BtnRestartStunnel_Click(sender As Object, e As EventArgs) _
        Handles BtnRestartStunnel.Click
        StunnelRestart()
    End Sub

    ' Stop
    Private Sub BtnStopStunnel_Click(sender As Object, e As EventArgs) _
        Handles BtnStopStunnel.Click
        StunnelStop()
    End Sub

    ' State (query)
    Private Sub BtnStateStunnel_Click(sender As Object, e As EventArgs) _
        Handles BtnStateStunnel.Click
        StunnelState()
    End Sub

    ''' <summary>
    ''' All three service methods follow one pattern. They disable the service buttons, show the
    ''' action in TxbTrama, call svc, then show its message and color the state button. Any
    ''' exception is shown and colors the button as unknown, and the buttons are re-enabled in every
    ''' case.
    ''' </summary>
    Public Sub StunnelRestart()
        Try
            ToggleBusy(True)
            TxbTrama.Text = "Procesando Stunnel (iniciar o reiniciar)..."
            TxbRespuesta.Clear()

            Dim result As ServiceActionResult = svc.StartOrRestart()

            TxbRespuesta.Text = result.Message
            SetEstadoColor(result.Status)
        Catch ex As Exception
            TxbRespuesta.Text = "Error inesperado: " & ex.Message
            SetEstadoColor(Nothing)
        Finally
            ToggleBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the service through svc with the same busy, message and color handling as
    ''' StunnelRestart.
    ''' </summary>
    Public Sub StunnelStop()
        Try
            ToggleBusy(True)
            TxbTrama.Text = "Deteniendo Stunnel..."
            TxbRespuesta.Clear()

            Dim result As ServiceActionResult = svc.Stop()

            TxbRespuesta.Text = result.Message
            SetEstadoColor(result.Status)
        Catch ex As Exception
            TxbRespuesta.Text = "Error inesperado: " & ex.Message
            SetEstadoColor(Nothing)
        Finally
            ToggleBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current state without changing it; Load and the state button call it.
    ''' </summary>
    Public Sub StunnelState()
        Try
            ToggleBusy(True)
            TxbTrama.Text = "Consultando estado de Stunnel..."
            TxbRespuesta.Clear()

            Dim result As ServiceActionResult = svc.Query()

            TxbRespuesta.Text = result.Message
            SetEstadoColor(result.Status)
        Catch ex As Exception
            TxbRespuesta.Text = "Error inesperado: " & ex.Message
            SetEstadoColor(Nothing)
        Finally
            ToggleBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Green means running and light coral means stopped. Khaki covers the pending states, any
    ''' other state, and Nothing, which the callers pass when the call failed.
    ''' </summary>
    Private Sub SetEstadoColor(status As ServiceControllerStatus?)
        If Not status.HasValue Then
            BtnStateStunnel.BackColor = Color.Khaki   ' estado desconocido / espera
            Return
        End If

        Select Case status.Value
            Case ServiceControllerStatus.Running
                BtnStateStunnel.BackColor = Color.LightGreen

            Case ServiceControllerStatus.Stopped
                BtnStateStunnel.BackColor = Color.LightCoral

            Case ServiceControllerStatus.StartPending,
                 ServiceControllerStatus.StopPending
                ' pending
                BtnStateStunnel.BackColor = Color.Khaki

            Case Else
                ' Paused/ContinuePending/PausePending u “Unknown”
                BtnStateStunnel.BackColor = Color.Khaki
        End Select
    End Sub

    ''' <summary>
    ''' Sets the wait cursor and disables the service buttons while busy; the other buttons stay
    ''' enabled.
    ''' </summary>
    Private Sub ToggleBusy(busy As Boolean)
        Me.Cursor = If(busy, Cursors.WaitCursor, Cursors.Default)
        BtnRestartStunnel.Enabled = Not busy
        BtnStopStunnel.Enabled = Not busy
        BtnStateStunnel.Enabled = Not busy
    End Sub

    ''' <summary>
    ''' The ports can be edited only while the box is checked; the same flag is passed to the pinpad
    ''' initialisation.
    ''' </summary>
    Private Sub ChkTunnelPort_CheckedChanged(sender As Object, e As EventArgs) Handles ChkTunnelPort.CheckedChanged
        NudInitPort.Enabled = ChkTunnelPort.Checked
        NudVtasPort.Enabled = ChkTunnelPort.Checked
        NudInitPort.ReadOnly = Not ChkTunnelPort.Checked
        NudVtasPort.ReadOnly = Not ChkTunnelPort.Checked
    End Sub

    Private Sub TxbTestPort_KeyPress(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TxbProdPort_KeyPress(sender As Object, e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Text is only rewritten when a non-digit is present, because the assignment raises
    ''' TextChanged again and the second pass then matches and stops. The caret goes to the end,
    ''' e.g. "80x8" becomes "808".
    ''' </summary>
    Private Sub TxbTestPort_TextChanged(sender As Object, e As EventArgs)
        Dim txtBox = CType(sender, TextBox)
        If Not Regex.IsMatch(txtBox.Text, "^\d*$") Then
            txtBox.Text = Regex.Replace(txtBox.Text, "[^\d]", "")
            txtBox.SelectionStart = txtBox.Text.Length
        End If
    End Sub

    Private Sub TxbProdPort_TextChanged(sender As Object, e As EventArgs)
        Dim txtBox = CType(sender, TextBox)
        If Not Regex.IsMatch(txtBox.Text, "^\d*$") Then
            txtBox.Text = Regex.Replace(txtBox.Text, "[^\d]", "")
            txtBox.SelectionStart = txtBox.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Accepts digits, control keys and at most one decimal point; the second check rejects a point
    ''' even when the first allowed it.
    ''' </summary>
    Private Sub TxbCvmLimit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxbCvmLimit.KeyPress
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "."c Then
            e.Handled = True
        End If

        ' No permitir otro punto si ya hay uno
        If e.KeyChar = "."c AndAlso CType(sender, TextBox).Text.Contains(".") Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Text that does not parse as Decimal, including empty text or a lone ".", shows a message and
    ''' keeps the user in the box. The parse uses the current culture's number format.
    ''' </summary>
    Private Sub TxbCvmLimit_Leave(sender As Object, e As EventArgs) Handles TxbCvmLimit.Leave
        Dim valor As Decimal
        If Not Decimal.TryParse(TxbCvmLimit.Text, valor) Then
            MessageBox.Show("Ingrese un número decimal válido.")
            TxbCvmLimit.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Writes the current module values only; ports typed in the NumericUpDowns reach them only
    ''' through GrabarConfiguracionStunnel.
    ''' </summary>
    Private Sub btnSaveCfg_Click(sender As Object, e As EventArgs) Handles btnSaveCfg.Click
        GrabaArchivoDat()
    End Sub

    Sub LeerConfiguracionesPdv()
        Dim configs As List(Of JalveTec) = BradaDex.BradaDexLeerConfiguracionesBDPdv()
        Dim cnt As Integer = configs.Count
    End Sub
    
    Sub LeerEvoCardex()
        Dim dt As DataTable = BradaDex.BradaDexLeerEvoCdxBDPdv()
        For Each row As DataRow In dt.Rows
        Next
    End Sub

    Private Sub BtnLabels_Click(sender As Object, e As EventArgs) Handles BtnLabels.Click
        Dim frm As New Labels
        frm.ShowDialog()
    End Sub

#Region "ComboPos"

    ''' <summary>
    ''' Two-digit terminal numbers that have a PdvEvoCfg row, drawn bold green by cboPos_DrawItem.
    ''' CboLoad fills it and successful saves extend it.
    ''' </summary>
    Private listaConfiguradas As New List(Of String)
    ''' <summary>
    ''' True while Load sets the first selection, so cboPos_SelectedIndexChanged does nothing then.
    ''' </summary>
    Private loadData As Boolean = False

    ''' <summary>
    ''' Fills 100 items so that item index equals terminal number: index 0 is "00 - Todas" and index
    ''' 7 is "07 - Terminal 07". Load and the selection handler rely on this to turn an index into
    ''' mPos. Any exception is swallowed, leaving whatever was already added.
    ''' </summary>
    Sub CboLoad()
        Try
            cboPos.Items.Clear()
            cboPos.Items.Add("00 - Todas")
            Dim cont As Integer = 1
            Do While cont < 100
                cboPos.Items.Add(cont.ToString.PadLeft(2, "0"c) & " - Terminal " & cont.ToString.PadLeft(2, "0"c))
                cont += 1
            Loop
            Dim dt As DataTable = GetEvoPosDt()
            listaConfiguradas.Clear()
            If dt IsNot Nothing Then
                For Each row As DataRow In dt.Rows
                    ' Padded to two digits, e.g. "7" becomes "07". A value of three or more
                    ' characters never matches, since the drawn prefix is two characters.
                    Dim pos As String = row.Item(0).ToString()
                    listaConfiguradas.Add(pos.PadLeft(2, "0"c))
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Index 12 becomes mPos "12"; that terminal's row is then read and shown.
    ''' </summary>
    Private Sub cboPos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPos.SelectedIndexChanged
        If loadData Then Return
        mPos = cboPos.SelectedIndex.ToString.PadLeft(2, "0"c)
        LeerConfiguracionBDPdv()
    End Sub

    ''' <summary>
    ''' Draws each item as its two-digit number followed by the rest of the text. Configured
    ''' terminals get a bold dark-green number and others an italic one in the normal color; "00" is
    ''' never marked.
    ''' </summary>
    Private Sub cboPos_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cboPos.DrawItem
        If e.Index < 0 Then Return
        Dim combo = CType(sender, ComboBox)
        Dim fullText As String = combo.Items(e.Index).ToString()
        ' Every item from CboLoad has at least two characters, which Substring(0, 2) needs.
        Dim parteNumero As String = fullText.Substring(0, 2).Trim()
        Dim parteNormal As String = fullText.Substring(2)

        Dim esConfigurada As Boolean = If(parteNumero = "00", False, listaConfiguradas.Contains(parteNumero))
        ' set colors
        e.DrawBackground()
        Dim gfx As Graphics = e.Graphics
        Dim colorNumero As Color
        Dim fontNumero As Font
        If esConfigurada Then
            fontNumero = New Font(combo.Font, FontStyle.Bold)
            colorNumero = Color.DarkGreen
        Else
            fontNumero = New Font(combo.Font, FontStyle.Italic)
            colorNumero = e.ForeColor
        End If
        Dim fontNormal As Font = combo.Font
        ' Measured so the rest of the text starts right after the number, in whichever font was
        ' chosen.
        Dim sizeNumero As SizeF = gfx.MeasureString(parteNumero, fontNumero)
        Using brushNumero As New SolidBrush(colorNumero)
            gfx.DrawString(parteNumero, fontNumero, brushNumero, e.Bounds.X, e.Bounds.Y)
        End Using
        Using brushBlack As New SolidBrush(e.ForeColor)
            gfx.DrawString(parteNormal, fontNormal, brushBlack, e.Bounds.X + sizeNumero.Width, e.Bounds.Y)
        End Using

        e.DrawFocusRectangle()
        ' Only the Font created above is disposed; combo.Font belongs to the control.
        fontNumero.Dispose()
    End Sub

    ''' <summary>
    ''' Returns PdvPos codes and descriptions in code order. On any error it shows a message and
    ''' returns an empty table, so callers can always loop over Rows.
    ''' </summary>
    Function GetBdPdvPosDt() As DataTable
        Dim dt As New DataTable
        Try
            Dim strSQL As String = "SELECT RTRIM(PdvPos_Cve) as Pos, RTRIM(PdvPos_Des) as Des FROM PdvPos ORDER BY PdvPos_Cve"
            Using cnn As New SqlConnection(modStrCnnBDPdv)
                Using cmd As New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                        ' Fill opens and closes the connection itself, and returning inside the
                        ' Using blocks still disposes them.
                        Return dt
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("Error leyendo Terminales de BdPdv - " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dt = New DataTable
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Same pattern as GetBdPdvPosDt, for the terminals that have a PdvEvoCfg row.
    ''' </summary>
    Function GetEvoPosDt() As DataTable
        Dim dt As New DataTable
        Try
            Dim strSQL As String = "SELECT RTRIM(PdvEvoCfg_POS) as Pos FROM PdvEvoCfg ORDER BY PdvEvoCfg_POS"
            Using cnn As New SqlConnection(modStrCnnBDPdv)
                Using cmd As New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                        Return dt
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show("Error leyendo Terminales de GlobalPayments - " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dt = New DataTable
        End Try
        Return dt
    End Function


    Public Function BradaDexGrabarAllBDPdv(listaPos As IEnumerable(Of String), config As JalveTec) As List(Of BradaDexResultado)
        Dim resultados As New List(Of BradaDexResultado)()

        Try
            BradaDex.RevisarBDPdv()

            Dim sql As String = "IF NOT EXISTS (SELECT * FROM PdvEvoCfg WHERE PdvEvoCfg_POS = @PdvEvoCfg_POS) " +
                                "BEGIN INSERT INTO PdvEvoCfg (PdvEvoCfg_POS, PdvEvoCfg_IP, PdvEvoCfg_Puerto, PdvEvoCfg_Timeout, PdvEvoCfg_Llave, " +
                                "PdvEvoCfg_NegocioPesos, PdvEvoCfg_NegocioDolares, PdvEvoCfg_TerminalPesos, PdvEvoCfg_TerminalDolares, PdvEvoCfg_SocketIP, " +
                                "PdvEvoCfg_SocketPort, PdvEvoCfg_HTTP_Address, PdvEvoCfg_HTTP_Port, PdvEvoCfg_TerminalCOM, PdvEvoCfg_Cashback, PdvEvoCfg_Puerto_Update, " +
                                "PdvEvoCfg_IP_2, PdvEvoCfg_Puerto_2, PdvEvoCfg_Usuario, PdvEvoCfg_Contraseña, PdvEvoCfg_TunnelTimeout, PdvEvoCfg_CvmLimit, PdvEvoCfg_Debug)" +
                                "VALUES (@PdvEvoCfg_POS, @PdvEvoCfg_IP, @PdvEvoCfg_Puerto, @PdvEvoCfg_Timeout, @PdvEvoCfg_Llave, " +
                                "@PdvEvoCfg_NegocioPesos, @PdvEvoCfg_NegocioDolares, @PdvEvoCfg_TerminalPesos, @PdvEvoCfg_TerminalDolares, @PdvEvoCfg_SocketIP, " +
                                "@PdvEvoCfg_SocketPort, @PdvEvoCfg_HTTP_Address, @PdvEvoCfg_HTTP_Port, @PdvEvoCfg_TerminalCOM, @PdvEvoCfg_Cashback, @PdvEvoCfg_Puerto_Update, " +
                                "@PdvEvoCfg_IP_2, @PdvEvoCfg_Puerto_2, @PdvEvoCfg_Usuario, @PdvEvoCfg_Contraseña, @PdvEvoCfg_TunnelTimeout, @PdvEvoCfg_CvmLimit, @PdvEvoCfg_Debug);SELECT 1; END " +
                                "ELSE " +
                                "BEGIN UPDATE PdvEvoCfg Set PdvEvoCfg_POS = @PdvEvoCfg_POS, PdvEvoCfg_IP = @PdvEvoCfg_IP, PdvEvoCfg_Puerto = @PdvEvoCfg_Puerto, " +
                                "PdvEvoCfg_Timeout = @PdvEvoCfg_Timeout, PdvEvoCfg_Llave = @PdvEvoCfg_Llave, PdvEvoCfg_NegocioPesos = @PdvEvoCfg_NegocioPesos, " +
                                "PdvEvoCfg_NegocioDolares = @PdvEvoCfg_NegocioDolares, PdvEvoCfg_TerminalPesos = @PdvEvoCfg_TerminalPesos, " +
                                "PdvEvoCfg_TerminalDolares = @PdvEvoCfg_TerminalDolares, PdvEvoCfg_SocketIP = @PdvEvoCfg_SocketIP, " +
                                "PdvEvoCfg_SocketPort = @PdvEvoCfg_SocketPort, PdvEvoCfg_HTTP_Address = @PdvEvoCfg_HTTP_Address, " +
                                "PdvEvoCfg_HTTP_Port = @PdvEvoCfg_HTTP_Port, PdvEvoCfg_TerminalCOM = @PdvEvoCfg_TerminalCOM, PdvEvoCfg_Cashback = @PdvEvoCfg_Cashback, " +
                                "PdvEvoCfg_Puerto_Update = @PdvEvoCfg_Puerto_Update, PdvEvoCfg_IP_2 = @PdvEvoCfg_IP_2, PdvEvoCfg_Puerto_2 = @PdvEvoCfg_Puerto_2, " +
                                "PdvEvoCfg_Usuario = @PdvEvoCfg_Usuario, PdvEvoCfg_Contraseña = @PdvEvoCfg_Contraseña, PdvEvoCfg_TunnelTimeout = @PdvEvoCfg_TunnelTimeout, PdvEvoCfg_CvmLimit = @PdvEvoCfg_CvmLimit, PdvEvoCfg_Debug = @PdvEvoCfg_Debug" +
                                " WHERE PdvEvoCfg_POS = @PdvEvoCfg_POS; SELECT 0; END"


            Using cnn As New SqlConnection(modStrCnnBDPdv)
                cnn.Open()

                ' One transaction for all terminals, so nothing is stored until Commit.
                Dim tran As SqlTransaction = cnn.BeginTransaction()
                Try
                    ' Usar un comando reusable fuera del bucle
                    Using cmd As New SqlCommand()
                        cmd.Connection = cnn
                        cmd.Transaction = tran
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = sql

                        ' Definir parámetros fuera del bucle
                        cmd.Parameters.Add("@PdvEvoCfg_Cashback", SqlDbType.VarChar).Value = config.Cashback
                        cmd.Parameters.Add("@PdvEvoCfg_Contraseña", SqlDbType.VarChar).Value = config.Contraseña
                        cmd.Parameters.Add("@PdvEvoCfg_HTTP_Address", SqlDbType.VarChar).Value = config.HTTP_Address
                        cmd.Parameters.Add("@PdvEvoCfg_HTTP_Port", SqlDbType.VarChar).Value = config.HTTP_Port
                        cmd.Parameters.Add("@PdvEvoCfg_IP", SqlDbType.VarChar).Value = config.IP
                        cmd.Parameters.Add("@PdvEvoCfg_IP_2", SqlDbType.VarChar).Value = config.IP_2
                        cmd.Parameters.Add("@PdvEvoCfg_Llave", SqlDbType.VarChar).Value = config.Llave
                        cmd.Parameters.Add("@PdvEvoCfg_NegocioDolares", SqlDbType.VarChar).Value = config.NegocioDolares
                        cmd.Parameters.Add("@PdvEvoCfg_NegocioPesos", SqlDbType.VarChar).Value = config.NegocioPesos
                        cmd.Parameters.Add("@PdvEvoCfg_Puerto", SqlDbType.VarChar).Value = config.Puerto
                        cmd.Parameters.Add("@PdvEvoCfg_Puerto_2", SqlDbType.VarChar).Value = config.Puerto_2
                        cmd.Parameters.Add("@PdvEvoCfg_Puerto_Update", SqlDbType.VarChar).Value = config.Puerto_Update
                        cmd.Parameters.Add("@PdvEvoCfg_SocketIP", SqlDbType.VarChar).Value = config.SocketIP
                        cmd.Parameters.Add("@PdvEvoCfg_SocketPort", SqlDbType.VarChar).Value = config.SocketPort
                        cmd.Parameters.Add("@PdvEvoCfg_TerminalCOM", SqlDbType.VarChar).Value = config.TerminalCOM
                        cmd.Parameters.Add("@PdvEvoCfg_TerminalDolares", SqlDbType.VarChar).Value = config.TerminalDolares
                        cmd.Parameters.Add("@PdvEvoCfg_TerminalPesos", SqlDbType.VarChar).Value = config.TerminalPesos
                        cmd.Parameters.Add("@PdvEvoCfg_Timeout", SqlDbType.VarChar).Value = config.Timeout
                        cmd.Parameters.Add("@PdvEvoCfg_Usuario", SqlDbType.VarChar).Value = config.Usuario
                        cmd.Parameters.Add("@PdvEvoCfg_TunnelTimeout", SqlDbType.Int).Value = config.TunnelTimeout
                        cmd.Parameters.Add("@PdvEvoCfg_CvmLimit", SqlDbType.Decimal).Value = config.CvmLimit
                        cmd.Parameters.Add("@PdvEvoCfg_Debug", SqlDbType.Int).Value = config.Debug

                        ' Agrega el parámetro para @PdvEvoCfg_POS sin asignarle valor aún
                        Dim posParam As SqlParameter = cmd.Parameters.Add("@PdvEvoCfg_POS", SqlDbType.VarChar)

                        ' Iteramos sobre cada pos en la lista y ejecutamos el comando
                        For Each pos As String In listaPos
                            Dim res As New BradaDexResultado()
                            res.Pos = pos
                            Try
                                ' An error here marks only this terminal as failed, and the loop
                                ' goes on to the next one.
                                posParam.Value = pos
                                cmd.ExecuteScalar() ' ExecuteScalar en lugar de ExecuteNonQuery
                                res.Exito = True

                            Catch ex As Exception
                                res.Exito = False
                                res.ErrorMensaje = ex.Message
                            End Try
                            resultados.Add(res)
                        Next
                    End Using

                    ' If Commit fails, nothing was saved, so the catch below replaces the loop's
                    ' entries with a failed one for every pos.
                    tran.Commit()
                Catch ex As Exception
                    Try
                        ' Rollback errors are ignored so the original exception's message is the
                        ' one reported.
                        tran.Rollback()
                    Catch
                    End Try
                    ' Results from the loop are discarded, and every terminal is reported as
                    ' failed with the same message.
                    resultados.Clear()

                    For Each pos As String In listaPos
                        Dim res As New BradaDexResultado()
                        res.Pos = pos
                        res.Exito = False
                        res.ErrorMensaje = ex.Message
                        resultados.Add(res)
                    Next
                End Try
            End Using

        Catch ex As Exception
            ' Fallo global (por ejemplo, al abrir la conexión)
            For Each pos As String In listaPos
                Dim res As New BradaDexResultado()
                res.Pos = pos
                res.Exito = False
                res.ErrorMensaje = ex.Message
                resultados.Add(res)
            Next
        End Try

        Return resultados
    End Function
#End Region

End Class
