<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Configuracion
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TxbIP = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbTimeout = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbNegocioPesos = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxbNegocioDolares = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxbSocketIP = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxbHTTPAddress = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxbTerminalCOM = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxbPuerto = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxbLlave = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbTerminalPesos = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxbTerminalDolares = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxbSocketPort = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxbHTTPPort = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxbPuerto_2 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxbIp_2 = New System.Windows.Forms.TextBox()
        Me.BtnGrabarConfiguracion = New System.Windows.Forms.Button()
        Me.BtnMostrarConfiguracion = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxbContraseña = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxbUsuario = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxbPuertoUpdate = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxbCashback = New System.Windows.Forms.TextBox()
        Me.BtnInicializarPinpad = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TxbTrama = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxbRespuesta = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.BtnLeerBD = New System.Windows.Forms.Button()
        Me.BtnGrabarBD = New System.Windows.Forms.Button()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TxbCajero = New System.Windows.Forms.TextBox()
        Me.BtnPrueba = New System.Windows.Forms.Button()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TxbTunnelTimeout = New System.Windows.Forms.TextBox()
        Me.lblEnv = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TxbInstancia = New System.Windows.Forms.TextBox()
        Me.CboAmb = New System.Windows.Forms.ComboBox()
        Me.BtnRestartStunnel = New System.Windows.Forms.Button()
        Me.BtnStopStunnel = New System.Windows.Forms.Button()
        Me.BtnStateStunnel = New System.Windows.Forms.Button()
        Me.ChkTunnelPort = New System.Windows.Forms.CheckBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.NudInitPort = New System.Windows.Forms.NumericUpDown()
        Me.NudVtasPort = New System.Windows.Forms.NumericUpDown()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TxbCvmLimit = New System.Windows.Forms.TextBox()
        Me.ChkDebug = New System.Windows.Forms.CheckBox()
        Me.btnSaveCfg = New System.Windows.Forms.Button()
        Me.BtnLabels = New System.Windows.Forms.Button()
        Me.cboPos = New System.Windows.Forms.ComboBox()
        CType(Me.NudInitPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NudVtasPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxbIP
        '
        Me.TxbIP.Location = New System.Drawing.Point(157, 80)
        Me.TxbIP.Name = "TxbIP"
        Me.TxbIP.Size = New System.Drawing.Size(100, 20)
        Me.TxbIP.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(126, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "IP:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(96, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "TIMEOUT:"
        '
        'TxbTimeout
        '
        Me.TxbTimeout.Location = New System.Drawing.Point(157, 106)
        Me.TxbTimeout.Name = "TxbTimeout"
        Me.TxbTimeout.Size = New System.Drawing.Size(100, 20)
        Me.TxbTimeout.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(24, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Negocio Pesos (484):"
        '
        'TxbNegocioPesos
        '
        Me.TxbNegocioPesos.Location = New System.Drawing.Point(157, 132)
        Me.TxbNegocioPesos.Name = "TxbNegocioPesos"
        Me.TxbNegocioPesos.Size = New System.Drawing.Size(100, 20)
        Me.TxbNegocioPesos.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 161)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(139, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Negocio Dolares (840):"
        '
        'TxbNegocioDolares
        '
        Me.TxbNegocioDolares.Location = New System.Drawing.Point(157, 158)
        Me.TxbNegocioDolares.Name = "TxbNegocioDolares"
        Me.TxbNegocioDolares.Size = New System.Drawing.Size(100, 20)
        Me.TxbNegocioDolares.TabIndex = 19
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(90, 187)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "SocketIP:"
        '
        'TxbSocketIP
        '
        Me.TxbSocketIP.Location = New System.Drawing.Point(157, 184)
        Me.TxbSocketIP.Name = "TxbSocketIP"
        Me.TxbSocketIP.Size = New System.Drawing.Size(100, 20)
        Me.TxbSocketIP.TabIndex = 21
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(66, 213)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 13)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "HTTP Address:"
        '
        'TxbHTTPAddress
        '
        Me.TxbHTTPAddress.Location = New System.Drawing.Point(157, 210)
        Me.TxbHTTPAddress.Name = "TxbHTTPAddress"
        Me.TxbHTTPAddress.Size = New System.Drawing.Size(100, 20)
        Me.TxbHTTPAddress.TabIndex = 23
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(78, 239)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Puerto COM:"
        '
        'TxbTerminalCOM
        '
        Me.TxbTerminalCOM.Location = New System.Drawing.Point(157, 236)
        Me.TxbTerminalCOM.Name = "TxbTerminalCOM"
        Me.TxbTerminalCOM.Size = New System.Drawing.Size(100, 20)
        Me.TxbTerminalCOM.TabIndex = 25
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(372, 86)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Puerto:"
        '
        'TxbPuerto
        '
        Me.TxbPuerto.Location = New System.Drawing.Point(427, 83)
        Me.TxbPuerto.Name = "TxbPuerto"
        Me.TxbPuerto.Size = New System.Drawing.Size(49, 20)
        Me.TxbPuerto.TabIndex = 29
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(378, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Llave:"
        '
        'TxbLlave
        '
        Me.TxbLlave.Location = New System.Drawing.Point(427, 109)
        Me.TxbLlave.Name = "TxbLlave"
        Me.TxbLlave.Size = New System.Drawing.Size(224, 20)
        Me.TxbLlave.TabIndex = 31
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(288, 138)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(133, 13)
        Me.Label11.TabIndex = 34
        Me.Label11.Text = "Terminal Pesos (484):"
        '
        'TxbTerminalPesos
        '
        Me.TxbTerminalPesos.Location = New System.Drawing.Point(427, 135)
        Me.TxbTerminalPesos.Name = "TxbTerminalPesos"
        Me.TxbTerminalPesos.Size = New System.Drawing.Size(100, 20)
        Me.TxbTerminalPesos.TabIndex = 33
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(276, 164)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(145, 13)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "Terminal Dolares (840):"
        '
        'TxbTerminalDolares
        '
        Me.TxbTerminalDolares.Location = New System.Drawing.Point(427, 161)
        Me.TxbTerminalDolares.Name = "TxbTerminalDolares"
        Me.TxbTerminalDolares.Size = New System.Drawing.Size(100, 20)
        Me.TxbTerminalDolares.TabIndex = 35
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(342, 190)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(79, 13)
        Me.Label13.TabIndex = 38
        Me.Label13.Text = "Socket Port:"
        '
        'TxbSocketPort
        '
        Me.TxbSocketPort.Location = New System.Drawing.Point(427, 187)
        Me.TxbSocketPort.Name = "TxbSocketPort"
        Me.TxbSocketPort.Size = New System.Drawing.Size(100, 20)
        Me.TxbSocketPort.TabIndex = 37
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(354, 216)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(67, 13)
        Me.Label14.TabIndex = 40
        Me.Label14.Text = "HTTP Port:"
        '
        'TxbHTTPPort
        '
        Me.TxbHTTPPort.Location = New System.Drawing.Point(427, 213)
        Me.TxbHTTPPort.Name = "TxbHTTPPort"
        Me.TxbHTTPPort.Size = New System.Drawing.Size(100, 20)
        Me.TxbHTTPPort.TabIndex = 39
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(165, 358)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 44
        Me.Label8.Text = "Port:"
        '
        'TxbPuerto_2
        '
        Me.TxbPuerto_2.Location = New System.Drawing.Point(208, 355)
        Me.TxbPuerto_2.Name = "TxbPuerto_2"
        Me.TxbPuerto_2.Size = New System.Drawing.Size(49, 20)
        Me.TxbPuerto_2.TabIndex = 43
        Me.TxbPuerto_2.Text = "11000"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(15, 358)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(25, 13)
        Me.Label15.TabIndex = 42
        Me.Label15.Text = "IP:"
        '
        'TxbIp_2
        '
        Me.TxbIp_2.Location = New System.Drawing.Point(46, 355)
        Me.TxbIp_2.Name = "TxbIp_2"
        Me.TxbIp_2.Size = New System.Drawing.Size(95, 20)
        Me.TxbIp_2.TabIndex = 41
        Me.TxbIp_2.Text = "127.0.0.1"
        '
        'BtnGrabarConfiguracion
        '
        Me.BtnGrabarConfiguracion.Location = New System.Drawing.Point(557, 33)
        Me.BtnGrabarConfiguracion.Name = "BtnGrabarConfiguracion"
        Me.BtnGrabarConfiguracion.Size = New System.Drawing.Size(94, 49)
        Me.BtnGrabarConfiguracion.TabIndex = 45
        Me.BtnGrabarConfiguracion.Text = "Grabar Configuracion Stunnel"
        Me.BtnGrabarConfiguracion.UseVisualStyleBackColor = True
        Me.BtnGrabarConfiguracion.Visible = False
        '
        'BtnMostrarConfiguracion
        '
        Me.BtnMostrarConfiguracion.Location = New System.Drawing.Point(556, 11)
        Me.BtnMostrarConfiguracion.Name = "BtnMostrarConfiguracion"
        Me.BtnMostrarConfiguracion.Size = New System.Drawing.Size(95, 49)
        Me.BtnMostrarConfiguracion.TabIndex = 46
        Me.BtnMostrarConfiguracion.Text = "Leer Configuracion Stunnel"
        Me.BtnMostrarConfiguracion.UseVisualStyleBackColor = True
        Me.BtnMostrarConfiguracion.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(78, 299)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 54
        Me.Label18.Text = "Contraseña:"
        '
        'TxbContraseña
        '
        Me.TxbContraseña.Location = New System.Drawing.Point(157, 296)
        Me.TxbContraseña.Name = "TxbContraseña"
        Me.TxbContraseña.Size = New System.Drawing.Size(100, 20)
        Me.TxbContraseña.TabIndex = 53
        Me.TxbContraseña.UseSystemPasswordChar = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(96, 273)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(55, 13)
        Me.Label19.TabIndex = 52
        Me.Label19.Text = "Usuario:"
        '
        'TxbUsuario
        '
        Me.TxbUsuario.Location = New System.Drawing.Point(157, 270)
        Me.TxbUsuario.Name = "TxbUsuario"
        Me.TxbUsuario.Size = New System.Drawing.Size(100, 20)
        Me.TxbUsuario.TabIndex = 51
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(330, 268)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(91, 13)
        Me.Label16.TabIndex = 58
        Me.Label16.Text = "Puerto_Update:"
        '
        'TxbPuertoUpdate
        '
        Me.TxbPuertoUpdate.Location = New System.Drawing.Point(427, 265)
        Me.TxbPuertoUpdate.Name = "TxbPuertoUpdate"
        Me.TxbPuertoUpdate.Size = New System.Drawing.Size(100, 20)
        Me.TxbPuertoUpdate.TabIndex = 57
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(360, 242)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 13)
        Me.Label17.TabIndex = 56
        Me.Label17.Text = "Cashback:"
        '
        'TxbCashback
        '
        Me.TxbCashback.Location = New System.Drawing.Point(427, 239)
        Me.TxbCashback.Name = "TxbCashback"
        Me.TxbCashback.Size = New System.Drawing.Size(100, 20)
        Me.TxbCashback.TabIndex = 55
        '
        'BtnInicializarPinpad
        '
        Me.BtnInicializarPinpad.Location = New System.Drawing.Point(564, 296)
        Me.BtnInicializarPinpad.Name = "BtnInicializarPinpad"
        Me.BtnInicializarPinpad.Size = New System.Drawing.Size(95, 49)
        Me.BtnInicializarPinpad.TabIndex = 59
        Me.BtnInicializarPinpad.Text = "Inicializar Pinpad Stunnel"
        Me.BtnInicializarPinpad.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(9, 420)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(43, 13)
        Me.Label20.TabIndex = 61
        Me.Label20.Text = "Trama:"
        '
        'TxbTrama
        '
        Me.TxbTrama.Location = New System.Drawing.Point(12, 436)
        Me.TxbTrama.Multiline = True
        Me.TxbTrama.Name = "TxbTrama"
        Me.TxbTrama.ReadOnly = True
        Me.TxbTrama.Size = New System.Drawing.Size(639, 87)
        Me.TxbTrama.TabIndex = 60
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(9, 528)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(67, 13)
        Me.Label21.TabIndex = 63
        Me.Label21.Text = "Respuesta:"
        '
        'TxbRespuesta
        '
        Me.TxbRespuesta.Location = New System.Drawing.Point(12, 544)
        Me.TxbRespuesta.Multiline = True
        Me.TxbRespuesta.Name = "TxbRespuesta"
        Me.TxbRespuesta.ReadOnly = True
        Me.TxbRespuesta.Size = New System.Drawing.Size(639, 109)
        Me.TxbRespuesta.TabIndex = 62
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(122, 47)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(85, 13)
        Me.Label22.TabIndex = 65
        Me.Label22.Text = "Terminal POS:"
        '
        'BtnLeerBD
        '
        Me.BtnLeerBD.Location = New System.Drawing.Point(270, 296)
        Me.BtnLeerBD.Name = "BtnLeerBD"
        Me.BtnLeerBD.Size = New System.Drawing.Size(95, 49)
        Me.BtnLeerBD.TabIndex = 67
        Me.BtnLeerBD.Text = "Leer Configuracion"
        Me.BtnLeerBD.UseVisualStyleBackColor = True
        '
        'BtnGrabarBD
        '
        Me.BtnGrabarBD.Location = New System.Drawing.Point(368, 296)
        Me.BtnGrabarBD.Name = "BtnGrabarBD"
        Me.BtnGrabarBD.Size = New System.Drawing.Size(95, 49)
        Me.BtnGrabarBD.TabIndex = 66
        Me.BtnGrabarBD.Text = "Grabar Configuracion"
        Me.BtnGrabarBD.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(555, 268)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(49, 13)
        Me.Label23.TabIndex = 82
        Me.Label23.Text = "Cajero:"
        Me.Label23.Visible = False
        '
        'TxbCajero
        '
        Me.TxbCajero.Location = New System.Drawing.Point(610, 265)
        Me.TxbCajero.Name = "TxbCajero"
        Me.TxbCajero.Size = New System.Drawing.Size(34, 20)
        Me.TxbCajero.TabIndex = 81
        Me.TxbCajero.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxbCajero.Visible = False
        '
        'BtnPrueba
        '
        Me.BtnPrueba.Location = New System.Drawing.Point(466, 296)
        Me.BtnPrueba.Name = "BtnPrueba"
        Me.BtnPrueba.Size = New System.Drawing.Size(95, 49)
        Me.BtnPrueba.TabIndex = 83
        Me.BtnPrueba.Text = "Pruebas / Manual"
        Me.BtnPrueba.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(60, 325)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(91, 13)
        Me.Label24.TabIndex = 85
        Me.Label24.Text = "Timeout Tunel:"
        '
        'TxbTunnelTimeout
        '
        Me.TxbTunnelTimeout.Location = New System.Drawing.Point(157, 322)
        Me.TxbTunnelTimeout.Name = "TxbTunnelTimeout"
        Me.TxbTunnelTimeout.Size = New System.Drawing.Size(100, 20)
        Me.TxbTunnelTimeout.TabIndex = 84
        '
        'lblEnv
        '
        Me.lblEnv.Location = New System.Drawing.Point(424, 44)
        Me.lblEnv.Name = "lblEnv"
        Me.lblEnv.Size = New System.Drawing.Size(175, 13)
        Me.lblEnv.TabIndex = 86
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Consolas", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(506, 656)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(145, 10)
        Me.Label25.TabIndex = 87
        Me.Label25.Text = "C:\SybeDex\Pdv\EvoCfg.dat"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(48, 17)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(103, 13)
        Me.Label26.TabIndex = 89
        Me.Label26.Text = "Instancia BDPdv:"
        '
        'TxbInstancia
        '
        Me.TxbInstancia.Location = New System.Drawing.Point(157, 14)
        Me.TxbInstancia.Name = "TxbInstancia"
        Me.TxbInstancia.Size = New System.Drawing.Size(237, 20)
        Me.TxbInstancia.TabIndex = 88
        '
        'CboAmb
        '
        Me.CboAmb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboAmb.FormattingEnabled = True
        Me.CboAmb.Items.AddRange(New Object() {"Produccion", "Pruebas"})
        Me.CboAmb.Location = New System.Drawing.Point(469, 14)
        Me.CboAmb.Name = "CboAmb"
        Me.CboAmb.Size = New System.Drawing.Size(100, 21)
        Me.CboAmb.TabIndex = 93
        '
        'BtnRestartStunnel
        '
        Me.BtnRestartStunnel.Location = New System.Drawing.Point(564, 352)
        Me.BtnRestartStunnel.Name = "BtnRestartStunnel"
        Me.BtnRestartStunnel.Size = New System.Drawing.Size(95, 49)
        Me.BtnRestartStunnel.TabIndex = 94
        Me.BtnRestartStunnel.Text = "Reiniciar Servicio Stunnel"
        Me.BtnRestartStunnel.UseVisualStyleBackColor = True
        '
        'BtnStopStunnel
        '
        Me.BtnStopStunnel.Location = New System.Drawing.Point(466, 351)
        Me.BtnStopStunnel.Name = "BtnStopStunnel"
        Me.BtnStopStunnel.Size = New System.Drawing.Size(95, 49)
        Me.BtnStopStunnel.TabIndex = 95
        Me.BtnStopStunnel.Text = "Detener Servicio Stunnel"
        Me.BtnStopStunnel.UseVisualStyleBackColor = True
        '
        'BtnStateStunnel
        '
        Me.BtnStateStunnel.Location = New System.Drawing.Point(368, 351)
        Me.BtnStateStunnel.Name = "BtnStateStunnel"
        Me.BtnStateStunnel.Size = New System.Drawing.Size(95, 49)
        Me.BtnStateStunnel.TabIndex = 96
        Me.BtnStateStunnel.Text = "Estado Servicio Stunnel"
        Me.BtnStateStunnel.UseVisualStyleBackColor = True
        '
        'ChkTunnelPort
        '
        Me.ChkTunnelPort.Location = New System.Drawing.Point(533, 135)
        Me.ChkTunnelPort.Name = "ChkTunnelPort"
        Me.ChkTunnelPort.Size = New System.Drawing.Size(126, 59)
        Me.ChkTunnelPort.TabIndex = 97
        Me.ChkTunnelPort.Text = "Modificar Puerto Stunnel p/pinpad en Testing"
        Me.ChkTunnelPort.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(537, 203)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(55, 13)
        Me.Label27.TabIndex = 99
        Me.Label27.Text = "InitPad:"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(543, 230)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(49, 13)
        Me.Label28.TabIndex = 101
        Me.Label28.Text = "Ventas:"
        '
        'NudInitPort
        '
        Me.NudInitPort.Enabled = False
        Me.NudInitPort.Location = New System.Drawing.Point(598, 200)
        Me.NudInitPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NudInitPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NudInitPort.Name = "NudInitPort"
        Me.NudInitPort.ReadOnly = True
        Me.NudInitPort.Size = New System.Drawing.Size(53, 20)
        Me.NudInitPort.TabIndex = 102
        Me.NudInitPort.Value = New Decimal(New Integer() {30171, 0, 0, 0})
        '
        'NudVtasPort
        '
        Me.NudVtasPort.Enabled = False
        Me.NudVtasPort.Location = New System.Drawing.Point(598, 228)
        Me.NudVtasPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NudVtasPort.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NudVtasPort.Name = "NudVtasPort"
        Me.NudVtasPort.ReadOnly = True
        Me.NudVtasPort.Size = New System.Drawing.Size(53, 20)
        Me.NudVtasPort.TabIndex = 103
        Me.NudVtasPort.Value = New Decimal(New Integer() {30173, 0, 0, 0})
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(67, 384)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(121, 13)
        Me.Label29.TabIndex = 105
        Me.Label29.Text = "Limite Contactless:"
        '
        'TxbCvmLimit
        '
        Me.TxbCvmLimit.Location = New System.Drawing.Point(194, 381)
        Me.TxbCvmLimit.Name = "TxbCvmLimit"
        Me.TxbCvmLimit.Size = New System.Drawing.Size(63, 20)
        Me.TxbCvmLimit.TabIndex = 104
        Me.TxbCvmLimit.Text = "250.00"
        Me.TxbCvmLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkDebug
        '
        Me.ChkDebug.AutoSize = True
        Me.ChkDebug.Location = New System.Drawing.Point(508, 85)
        Me.ChkDebug.Name = "ChkDebug"
        Me.ChkDebug.Size = New System.Drawing.Size(116, 17)
        Me.ChkDebug.TabIndex = 106
        Me.ChkDebug.Text = "Bitacoras Debug"
        Me.ChkDebug.UseVisualStyleBackColor = True
        '
        'btnSaveCfg
        '
        Me.btnSaveCfg.Location = New System.Drawing.Point(395, 14)
        Me.btnSaveCfg.Name = "btnSaveCfg"
        Me.btnSaveCfg.Size = New System.Drawing.Size(63, 21)
        Me.btnSaveCfg.TabIndex = 107
        Me.btnSaveCfg.Text = "Grabar"
        Me.btnSaveCfg.UseVisualStyleBackColor = True
        '
        'BtnLabels
        '
        Me.BtnLabels.Location = New System.Drawing.Point(270, 351)
        Me.BtnLabels.Name = "BtnLabels"
        Me.BtnLabels.Size = New System.Drawing.Size(95, 49)
        Me.BtnLabels.TabIndex = 108
        Me.BtnLabels.Text = "Etiquetas"
        Me.BtnLabels.UseVisualStyleBackColor = True
        '
        'cboPos
        '
        Me.cboPos.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboPos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPos.DropDownWidth = 150
        Me.cboPos.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPos.FormattingEnabled = True
        Me.cboPos.Items.AddRange(New Object() {"00 - Terminal 00"})
        Me.cboPos.Location = New System.Drawing.Point(213, 42)
        Me.cboPos.MaxDropDownItems = 10
        Me.cboPos.Name = "cboPos"
        Me.cboPos.Size = New System.Drawing.Size(44, 24)
        Me.cboPos.TabIndex = 110
        '
        'Configuracion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 671)
        Me.Controls.Add(Me.cboPos)
        Me.Controls.Add(Me.BtnLabels)
        Me.Controls.Add(Me.btnSaveCfg)
        Me.Controls.Add(Me.ChkDebug)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.TxbCvmLimit)
        Me.Controls.Add(Me.NudVtasPort)
        Me.Controls.Add(Me.NudInitPort)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.ChkTunnelPort)
        Me.Controls.Add(Me.BtnStateStunnel)
        Me.Controls.Add(Me.BtnStopStunnel)
        Me.Controls.Add(Me.BtnRestartStunnel)
        Me.Controls.Add(Me.CboAmb)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.TxbInstancia)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.lblEnv)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.TxbTunnelTimeout)
        Me.Controls.Add(Me.BtnPrueba)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.TxbCajero)
        Me.Controls.Add(Me.BtnLeerBD)
        Me.Controls.Add(Me.BtnGrabarBD)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.TxbRespuesta)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.TxbTrama)
        Me.Controls.Add(Me.BtnInicializarPinpad)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.TxbPuertoUpdate)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.TxbCashback)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.TxbContraseña)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.TxbUsuario)
        Me.Controls.Add(Me.BtnGrabarConfiguracion)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxbPuerto_2)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TxbIp_2)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TxbHTTPPort)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TxbSocketPort)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxbTerminalDolares)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxbTerminalPesos)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxbLlave)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxbPuerto)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxbTerminalCOM)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxbHTTPAddress)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxbSocketIP)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxbNegocioDolares)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxbNegocioPesos)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxbTimeout)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxbIP)
        Me.Controls.Add(Me.BtnMostrarConfiguracion)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Configuracion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuracion BradaDex"
        CType(Me.NudInitPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NudVtasPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxbIP As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxbTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxbNegocioPesos As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxbNegocioDolares As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxbSocketIP As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxbHTTPAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxbTerminalCOM As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxbPuerto As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxbLlave As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TxbTerminalPesos As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxbTerminalDolares As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TxbSocketPort As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TxbHTTPPort As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxbPuerto_2 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TxbIp_2 As System.Windows.Forms.TextBox
    Friend WithEvents BtnGrabarConfiguracion As System.Windows.Forms.Button
    Friend WithEvents BtnMostrarConfiguracion As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TxbContraseña As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TxbUsuario As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TxbPuertoUpdate As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TxbCashback As System.Windows.Forms.TextBox
    Friend WithEvents BtnInicializarPinpad As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TxbTrama As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TxbRespuesta As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents BtnLeerBD As System.Windows.Forms.Button
    Friend WithEvents BtnGrabarBD As System.Windows.Forms.Button
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TxbCajero As System.Windows.Forms.TextBox
    Friend WithEvents BtnPrueba As System.Windows.Forms.Button
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents TxbTunnelTimeout As System.Windows.Forms.TextBox
    Friend WithEvents lblEnv As Label
    Friend WithEvents Label25 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents TxbInstancia As TextBox
    Friend WithEvents CboAmb As ComboBox
    Friend WithEvents BtnRestartStunnel As Button
    Friend WithEvents BtnStopStunnel As Button
    Friend WithEvents BtnStateStunnel As Button
    Friend WithEvents ChkTunnelPort As CheckBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents NudInitPort As NumericUpDown
    Friend WithEvents NudVtasPort As NumericUpDown
    Friend WithEvents Label29 As Label
    Friend WithEvents TxbCvmLimit As TextBox
    Friend WithEvents ChkDebug As CheckBox
    Friend WithEvents btnSaveCfg As Button
    Friend WithEvents BtnLabels As Button
    Friend WithEvents cboPos As ComboBox
End Class
