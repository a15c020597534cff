<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Pruebas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a la clase base del formulario para limpiar la lista de componentes.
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
        Me.BtnConfiguracion = New System.Windows.Forms.Button()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxbContraseña = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxbUsuario = New System.Windows.Forms.TextBox()
        Me.BtnVenta = New System.Windows.Forms.Button()
        Me.BtnCancelacion = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxbPuerto_2 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxbIp_2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxbPropina = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbMonto = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbNSeg = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxbRef1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxbRef2 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TxbPOS = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxbCuenta = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxbCajero = New System.Windows.Forms.TextBox()
        Me.BtnReimpresion = New System.Windows.Forms.Button()
        Me.BtnInit = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxbCtaPtr = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxbFolio = New System.Windows.Forms.TextBox()
        Me.lblEnv = New System.Windows.Forms.Label()
        Me.ChkTunnelPort = New System.Windows.Forms.CheckBox()
        Me.TxbFirma = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbFII = New System.Windows.Forms.TextBox()
        Me.TxbCtls = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'BtnConfiguracion
        '
        Me.BtnConfiguracion.Location = New System.Drawing.Point(286, 113)
        Me.BtnConfiguracion.Name = "BtnConfiguracion"
        Me.BtnConfiguracion.Size = New System.Drawing.Size(65, 37)
        Me.BtnConfiguracion.TabIndex = 0
        Me.BtnConfiguracion.Text = "Config"
        Me.BtnConfiguracion.UseVisualStyleBackColor = True
        Me.BtnConfiguracion.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(247, 90)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "Contraseña:"
        '
        'TxbContraseña
        '
        Me.TxbContraseña.Location = New System.Drawing.Point(324, 87)
        Me.TxbContraseña.Name = "TxbContraseña"
        Me.TxbContraseña.Size = New System.Drawing.Size(100, 20)
        Me.TxbContraseña.TabIndex = 57
        Me.TxbContraseña.UseSystemPasswordChar = True
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(265, 64)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(55, 13)
        Me.Label19.TabIndex = 56
        Me.Label19.Text = "Usuario:"
        '
        'TxbUsuario
        '
        Me.TxbUsuario.Location = New System.Drawing.Point(324, 61)
        Me.TxbUsuario.Name = "TxbUsuario"
        Me.TxbUsuario.Size = New System.Drawing.Size(100, 20)
        Me.TxbUsuario.TabIndex = 55
        '
        'BtnVenta
        '
        Me.BtnVenta.Location = New System.Drawing.Point(100, 258)
        Me.BtnVenta.Name = "BtnVenta"
        Me.BtnVenta.Size = New System.Drawing.Size(102, 31)
        Me.BtnVenta.TabIndex = 59
        Me.BtnVenta.Text = "Venta"
        Me.BtnVenta.UseVisualStyleBackColor = True
        '
        'BtnCancelacion
        '
        Me.BtnCancelacion.Location = New System.Drawing.Point(342, 258)
        Me.BtnCancelacion.Name = "BtnCancelacion"
        Me.BtnCancelacion.Size = New System.Drawing.Size(82, 31)
        Me.BtnCancelacion.TabIndex = 60
        Me.BtnCancelacion.Text = "Cancelacion"
        Me.BtnCancelacion.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(283, 38)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 64
        Me.Label8.Text = "Port:"
        '
        'TxbPuerto_2
        '
        Me.TxbPuerto_2.Location = New System.Drawing.Point(326, 35)
        Me.TxbPuerto_2.Name = "TxbPuerto_2"
        Me.TxbPuerto_2.Size = New System.Drawing.Size(49, 20)
        Me.TxbPuerto_2.TabIndex = 63
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(295, 12)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(25, 13)
        Me.Label15.TabIndex = 62
        Me.Label15.Text = "IP:"
        '
        'TxbIp_2
        '
        Me.TxbIp_2.Location = New System.Drawing.Point(329, 9)
        Me.TxbIp_2.Name = "TxbIp_2"
        Me.TxbIp_2.Size = New System.Drawing.Size(95, 20)
        Me.TxbIp_2.TabIndex = 61
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(81, 173)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 68
        Me.Label1.Text = "Propina:"
        '
        'TxbPropina
        '
        Me.TxbPropina.Location = New System.Drawing.Point(142, 170)
        Me.TxbPropina.Name = "TxbPropina"
        Me.TxbPropina.Size = New System.Drawing.Size(60, 20)
        Me.TxbPropina.TabIndex = 67
        Me.TxbPropina.Text = "0"
        Me.TxbPropina.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(93, 148)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 66
        Me.Label2.Text = "Monto:"
        '
        'TxbMonto
        '
        Me.TxbMonto.Location = New System.Drawing.Point(142, 144)
        Me.TxbMonto.Name = "TxbMonto"
        Me.TxbMonto.Size = New System.Drawing.Size(60, 20)
        Me.TxbMonto.TabIndex = 65
        Me.TxbMonto.Text = "0"
        Me.TxbMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(239, 230)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 13)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "N. Seguimiento:"
        '
        'TxbNSeg
        '
        Me.TxbNSeg.Location = New System.Drawing.Point(340, 227)
        Me.TxbNSeg.Name = "TxbNSeg"
        Me.TxbNSeg.Size = New System.Drawing.Size(84, 20)
        Me.TxbNSeg.TabIndex = 69
        Me.TxbNSeg.Text = "0"
        Me.TxbNSeg.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 199)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 72
        Me.Label4.Text = "Referencia 1:"
        '
        'TxbRef1
        '
        Me.TxbRef1.Location = New System.Drawing.Point(100, 196)
        Me.TxbRef1.Name = "TxbRef1"
        Me.TxbRef1.Size = New System.Drawing.Size(102, 20)
        Me.TxbRef1.TabIndex = 71
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 225)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 13)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "Referencia 2:"
        '
        'TxbRef2
        '
        Me.TxbRef2.Location = New System.Drawing.Point(100, 222)
        Me.TxbRef2.Name = "TxbRef2"
        Me.TxbRef2.Size = New System.Drawing.Size(102, 20)
        Me.TxbRef2.TabIndex = 73
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(62, 12)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(85, 13)
        Me.Label22.TabIndex = 76
        Me.Label22.Text = "Terminal POS:"
        '
        'TxbPOS
        '
        Me.TxbPOS.Location = New System.Drawing.Point(153, 9)
        Me.TxbPOS.Name = "TxbPOS"
        Me.TxbPOS.Size = New System.Drawing.Size(28, 20)
        Me.TxbPOS.TabIndex = 75
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(98, 58)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Cuenta:"
        '
        'TxbCuenta
        '
        Me.TxbCuenta.Location = New System.Drawing.Point(153, 55)
        Me.TxbCuenta.Name = "TxbCuenta"
        Me.TxbCuenta.Size = New System.Drawing.Size(49, 20)
        Me.TxbCuenta.TabIndex = 77
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(98, 35)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 13)
        Me.Label7.TabIndex = 80
        Me.Label7.Text = "Cajero:"
        '
        'TxbCajero
        '
        Me.TxbCajero.Location = New System.Drawing.Point(153, 32)
        Me.TxbCajero.Name = "TxbCajero"
        Me.TxbCajero.Size = New System.Drawing.Size(49, 20)
        Me.TxbCajero.TabIndex = 79
        '
        'BtnReimpresion
        '
        Me.BtnReimpresion.Location = New System.Drawing.Point(254, 258)
        Me.BtnReimpresion.Name = "BtnReimpresion"
        Me.BtnReimpresion.Size = New System.Drawing.Size(82, 31)
        Me.BtnReimpresion.TabIndex = 81
        Me.BtnReimpresion.Text = "Reimpresion"
        Me.BtnReimpresion.UseVisualStyleBackColor = True
        '
        'BtnInit
        '
        Me.BtnInit.Location = New System.Drawing.Point(359, 113)
        Me.BtnInit.Name = "BtnInit"
        Me.BtnInit.Size = New System.Drawing.Size(65, 37)
        Me.BtnInit.TabIndex = 82
        Me.BtnInit.Text = "Init PinPad"
        Me.BtnInit.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(74, 81)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 84
        Me.Label9.Text = "PTR Cuenta:"
        '
        'TxbCtaPtr
        '
        Me.TxbCtaPtr.Location = New System.Drawing.Point(153, 78)
        Me.TxbCtaPtr.Name = "TxbCtaPtr"
        Me.TxbCtaPtr.Size = New System.Drawing.Size(49, 20)
        Me.TxbCtaPtr.TabIndex = 83
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(104, 104)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 86
        Me.Label10.Text = "Folio:"
        '
        'TxbFolio
        '
        Me.TxbFolio.Location = New System.Drawing.Point(153, 101)
        Me.TxbFolio.Name = "TxbFolio"
        Me.TxbFolio.Size = New System.Drawing.Size(49, 20)
        Me.TxbFolio.TabIndex = 85
        '
        'lblEnv
        '
        Me.lblEnv.Location = New System.Drawing.Point(242, 200)
        Me.lblEnv.Name = "lblEnv"
        Me.lblEnv.Size = New System.Drawing.Size(182, 13)
        Me.lblEnv.TabIndex = 87
        '
        'ChkTunnelPort
        '
        Me.ChkTunnelPort.Location = New System.Drawing.Point(242, 154)
        Me.ChkTunnelPort.Name = "ChkTunnelPort"
        Me.ChkTunnelPort.Size = New System.Drawing.Size(182, 36)
        Me.ChkTunnelPort.TabIndex = 98
        Me.ChkTunnelPort.Text = "Modificar Puerto Stunnel p/init pinpad en Testing"
        Me.ChkTunnelPort.UseVisualStyleBackColor = True
        '
        'TxbFirma
        '
        Me.TxbFirma.Location = New System.Drawing.Point(65, 299)
        Me.TxbFirma.Name = "TxbFirma"
        Me.TxbFirma.Size = New System.Drawing.Size(190, 20)
        Me.TxbFirma.TabIndex = 99
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(16, 302)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(43, 13)
        Me.Label11.TabIndex = 100
        Me.Label11.Text = "Firma:"
        '
        'TxbFII
        '
        Me.TxbFII.Location = New System.Drawing.Point(261, 299)
        Me.TxbFII.Name = "TxbFII"
        Me.TxbFII.Size = New System.Drawing.Size(102, 20)
        Me.TxbFII.TabIndex = 101
        '
        'TxbCtls
        '
        Me.TxbCtls.Location = New System.Drawing.Point(369, 299)
        Me.TxbCtls.Name = "TxbCtls"
        Me.TxbCtls.Size = New System.Drawing.Size(55, 20)
        Me.TxbCtls.TabIndex = 103
        '
        'Pruebas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 331)
        Me.Controls.Add(Me.TxbCtls)
        Me.Controls.Add(Me.TxbFII)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxbFirma)
        Me.Controls.Add(Me.ChkTunnelPort)
        Me.Controls.Add(Me.lblEnv)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxbFolio)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxbCtaPtr)
        Me.Controls.Add(Me.BtnInit)
        Me.Controls.Add(Me.BtnReimpresion)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxbCajero)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxbCuenta)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.TxbPOS)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxbRef2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxbRef1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxbNSeg)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxbPropina)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxbMonto)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxbPuerto_2)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.TxbIp_2)
        Me.Controls.Add(Me.BtnCancelacion)
        Me.Controls.Add(Me.BtnVenta)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.TxbContraseña)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.TxbUsuario)
        Me.Controls.Add(Me.BtnConfiguracion)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "Pruebas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Principal"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnConfiguracion As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TxbContraseña As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TxbUsuario As System.Windows.Forms.TextBox
    Friend WithEvents BtnVenta As System.Windows.Forms.Button
    Friend WithEvents BtnCancelacion As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxbPuerto_2 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TxbIp_2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxbPropina As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxbMonto As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxbNSeg As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxbRef1 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxbRef2 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TxbPOS As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxbCuenta As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxbCajero As System.Windows.Forms.TextBox
    Friend WithEvents BtnReimpresion As System.Windows.Forms.Button
    Friend WithEvents BtnInit As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxbCtaPtr As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxbFolio As System.Windows.Forms.TextBox
    Friend WithEvents lblEnv As System.Windows.Forms.Label
    Friend WithEvents ChkTunnelPort As System.Windows.Forms.CheckBox
    Friend WithEvents TxbFirma As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TxbFII As System.Windows.Forms.TextBox
    Friend WithEvents TxbCtls As System.Windows.Forms.TextBox
End Class
