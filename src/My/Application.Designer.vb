Option Strict On
Option Explicit On


Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Configuracion is the start form: it reads the command line (terminal, SQL Server
        ''' instance, cashier) or EvoCfg.dat.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JalveTec.Configuracion
        End Sub
    End Class
End Namespace
