' Stand-in for System.ServiceProcess.ServiceController, built in its place off Windows: under Mono
' every member of the real one throws NotImplementedException, and there is no service control
' manager to ask. It is not a service manager: it keeps the state of the services installed beside
' the payment relay while the process runs, each starting Running as an installed service does.
Imports System.Diagnostics
Imports System.Threading

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Implements IDisposable

        ' The services installed with the payment relay, and their states.
        Private Shared ReadOnly States As New Dictionary(Of String, ServiceControllerStatus)(StringComparer.OrdinalIgnoreCase) From {
            {"stunnel", ServiceControllerStatus.Running},
            {"upayservice", ServiceControllerStatus.Running}}

        Private ReadOnly _name As String
        Private _status As ServiceControllerStatus?

        Public Sub New(name As String)
            _name = name
        End Sub

        ''' <summary>
        ''' The state read by the last Refresh, as the real controller caches it.
        ''' </summary>
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not _status.HasValue Then Refresh()
                Return _status.Value
            End Get
        End Property

        Public ReadOnly Property CanStop As Boolean
            Get
                Return Status = ServiceControllerStatus.Running OrElse Status = ServiceControllerStatus.Paused
            End Get
        End Property

        Public Sub Refresh()
            SyncLock States
                If Not States.ContainsKey(_name) Then
                    Throw New InvalidOperationException("Service " & _name & " was not found on computer '.'.")
                End If
                _status = States(_name)
            End SyncLock
        End Sub

        Public Sub Start()
            Change("start", ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
        End Sub

        Public Sub [Stop]()
            Change("stop", ServiceControllerStatus.Stopped, ServiceControllerStatus.Running, ServiceControllerStatus.Paused)
        End Sub

        Private Sub Change(action As String, target As ServiceControllerStatus, ParamArray allowedFrom As ServiceControllerStatus())
            SyncLock States
                Refresh()
                If Array.IndexOf(allowedFrom, _status.Value) < 0 Then
                    Throw New InvalidOperationException("Cannot " & action & " service " & _name & " on computer '.'.")
                End If
                States(_name) = target
            End SyncLock
        End Sub

        Public Sub WaitForStatus(desiredStatus As ServiceControllerStatus, timeout As TimeSpan)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do
                Refresh()
                If _status.Value = desiredStatus Then Return
                If sw.Elapsed >= timeout Then
                    Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                End If
                Thread.Sleep(100)
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
